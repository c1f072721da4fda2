' Edits the up to four zones (areas) of one access-control line. They are stored as sections
' AREA_01 to AREA_04 plus a shared AREA_XX section in LINE_Inifile, and Stamm_OtherData rows and
' the journal are kept in step. On load the form logs the user in, reads the line's access devices
' from VDevices into xDevice and inserts the zone alarm event numbers. It then parses the ini into
' the shared AreaCtrl_* arrays and into each device's ausgZeit per area. Choosing an area spreads
' the devices over three lists (in, out, free) and fills the alarm, time and trigger fields, with
' stored values in each control's Tag and edited ones in Text. Saving writes only changed keys,
' removes rows of readers that left a list, re-reads the ini and journals; deleting blanks the
' section, deletes the area's rows and journals that.
Option Strict Off
Option Explicit On

Imports System
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Area numbers run from 1 to 4 throughout: cbArea index n stands for area n+1, and the AreaCtrl_*
''' arrays and ausgZeit are indexed by the area number. xMousePointer doubles as a busy flag that
''' keeps the buttons and closing blocked while a save, delete or sub-form is running.
''' </summary>
Friend Class areaconfigF
	Inherits System.Windows.Forms.Form
	
	' über diese Config-Maske werden unter Stamm_OtherData die Zonen-Einstellungen festgelegt.
	'  STOD_I1 = Area. STOD_C1 = Device-Liste. STOD_I2 = konfigurierte Aufenthaltsdauer in Minuten
    '******************************************************************************************
    '  Maske: areaconfig.frm (enthält Menüpunkte unter Stammdaten/Zoneneinstellungen)
    '  Tabellen: VDevices, Stamm_OtherData, Ereignis_Nummern, Log
    '******************************************************************************************
    Const ICON_KNAUFZYL As Integer = 2
    Const ICON_STG_MFS As Integer = 3
    Const ICON_LESE_EINHEIT As Integer = 4
    Const ICON_STG_OEM As Integer = 5
    Const ICON_STG_BUT As Integer = 6
    Const ICON_PTG_RDR As Integer = 7
    Const ICON_STG_ACM As Integer = 8
    Const ICON_ZYL_PRO As Integer = 9
    Const ICON_BSL_PRO As Integer = 10
    Const ICON_UNDEF As Integer = 11
    Const ICON_STOP As Integer = 12

    Const ELS4_LINE_TITLE As String = "ELS4 LINE"
    ' Variable
    Private f1 As findlvF
    Private f2 As findlvF
    Private f3 As findlvF
	''' <summary>
	''' Backing store for xMousePointer; 0 means idle, and the handlers treat any value above 0 as
	''' an operation still in progress.
	''' </summary>
	Private FrmMousePtr As Integer
    Private StopStartLineInfo As Boolean    ' Parameter ist schon (oder muß neu) gestartet

    ''' <summary>
    ''' Setting this records the busy state and changes the cursor together: 0 gives the default
    ''' cursor, 11 the wait cursor and 13 the app-starting cursor. Any other value raises run-time
    ''' error 5, after FrmMousePtr has already been stored.
    ''' </summary>
    Private Property xMousePointer() As Integer
        Get
            xMousePointer = FrmMousePtr
        End Get
        Set(ByVal Value As Integer)
            FrmMousePtr = Value
            Select Case FrmMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5) ' 5 = Invalid procedure call or argument
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Reads MandantNr for the current xLineNr from quadalin.Lines. DbError is set by Get_Field, and
    ''' the result goes through valI.
    ''' </summary>
    Private Function Get_LineMndt(ByRef DbError As Boolean) As Integer
        '---------------------------------------------------------
        'Get_LineMndt = Mandantnummer, DbError= False if OK
        '---------------------------------------------------------
        Dim xret As Integer

        Dim xGetFields As String = "MandantNr"
        Dim xwhere As String = "where LineNr=" & xLineNr
        xret = valI(Get_Field("quadalin.Lines", xGetFields, xwhere, DbError))
        Return xret
    End Function

    ''' <summary>
    ''' Writes one "U" journal entry for area xarea under bediener, with lg(198) plus the area
    ''' number as value text and the area's description as detail. The description comes from
    ''' AreaCtrl_AreaDesc, so cmdOk calls this after ReadAreaInOutDevices to log the new name. If
    ''' the client number of the line cannot be read it returns False without writing; otherwise it
    ''' returns Write_Journal's result.
    ''' </summary>
    Private Function Journalize_AreaChange(ByVal xarea As Integer) As Boolean
        '--------------------------------------------------------------------
        ' Änderungen von Zonen-Einstellungen jornalisieren
        ' - Tabelle log für: Änderung der Zoneneinstellungen durch: Username
        '--------------------------------------------------------------------
        Dim DbError As Boolean
        Dim xdesc As String = AreaCtrl_AreaDesc(xarea)

        Dim xswerte As String
        Dim xiret As Boolean
        Dim xlogMndt As Integer = Get_LineMndt(DbError)
        If DbError Then Exit Function
        xswerte = lg(198) & ": " & xarea

        xiret = Write_Journal("U", xswerte, xdesc, bediener, xlogMndt, False)
        Journalize_AreaChange = xiret
    End Function

    ''' <summary>
    ''' Same as Journalize_AreaChange but with journal type "D". DeleteArea calls it before the ini
    ''' is re-read, so AreaCtrl_AreaDesc still holds the deleted area's old description for the
    ''' entry.
    ''' </summary>
    Private Function Journalize_AreaDelete(ByVal xarea As Integer) As Boolean
        '--------------------------------------------------------------------
        ' Löschen von Zonen-Einstellungen jornalisieren
        ' - Tabelle log für: Löschung von Zoneneinstellungen durch: Username
        '--------------------------------------------------------------------
        Dim DbError As Boolean
        Dim xdesc As String = AreaCtrl_AreaDesc(xarea)

        Dim xswerte As String
        Dim xiret As Boolean
        Dim xlogMndt As Integer = Get_LineMndt(DbError)
        If DbError Then Exit Function
        xswerte = lg(198) & ": " & xarea
        xiret = Write_Journal("D", xswerte, xdesc, bediener, xlogMndt, False)
        Journalize_AreaDelete = xiret
    End Function

    ''' <summary>
    ''' True when a window titled ELS4_LINE_TITLE plus the line number is found; FormClosing uses
    ''' this to decide whether to tell the user that the running line has to be restarted. The
    ''' handle returned in xhwnd is not used.
    ''' </summary>
    Private Function LineXActive() As Boolean
        Dim xWinTitel As String = ELS4_LINE_TITLE & xLineNr
        Dim xhwnd As Integer
        LineXActive = FindWindowByEnum(xWinTitel, xhwnd, False)
    End Function

    ''' <summary>
    ''' Adds event numbers 227 to 231 for the zone alarms (double access, double exit, stay exceeded
    ''' and the two person-count triggers) to Ereignis_Nummern. Each gets German, English, Dutch and
    ''' French texts, English in the remaining four text columns, and 'SYS' as author. The inserts
    ''' run one after another, and the first that reports failure ends the function with False,
    ''' which makes areaconfigF_Load close the form; True comes back only when all five succeed.
    ''' </summary>
    Private Function InsertNewAlarmEvents() As Boolean
        '---------------------------------------------------
        ' neue Ereignis_Nummern-Sätze (Alarme) einfügen
        '---------------------------------------------------
        Dim DbError As Boolean

        Dim xret As Boolean
        Dim xsql As String
        Dim xTable As String = "quadalin.Ereignis_Nummern"
        xsql = "insert into " & xTable & " values("
        xsql = xsql & "227,'Doppelter Zutritt','Double access','Dubbel ingaan','Double accès',"
        xsql = xsql & "'Double access','Double access','Double access','Double access',"
        xsql = xsql & "3,2,now(*),'SYS')"
        xret = SQL_ExecInsertStatement(xTable, "", xsql, -193, DbError, "", -1, True)
        If Not xret Then Exit Function
        xsql = "insert into " & xTable & " values("
        xsql = xsql & "228,'Doppelter Austritt','Double exit','Dubbel uitgaan','Double départ',"
        xsql = xsql & "'Double exit','Double exit','Double exit','Double exit',"
        xsql = xsql & "3,2,now(*),'SYS')"
        xret = SQL_ExecInsertStatement(xTable, "", xsql, -193, DbError, "", -1, True)
        If Not xret Then Exit Function
        xsql = "insert into " & xTable & " values("
        xsql = xsql & "229,'Aufenthaltsdauer überschritten','Duration of stay exceeded','Tijdsduur verblijf overschreden','Durée du séjour est excéder',"
        xsql = xsql & "'Duration of stay exceeded','Duration of stay exceeded','Duration of stay exceeded','Duration of stay exceeded',"
        xsql = xsql & "3,2,now(*),'SYS')"
        xret = SQL_ExecInsertStatement(xTable, "", xsql, -193, DbError, "", -1, True)
        If Not xret Then Exit Function
        xsql = "insert into " & xTable & " values("
        xsql = xsql & "230,'Trigger(+): Personenanzahl','Trigger(+): Number of persons','Trigger(+): Personen','Trigger(+): Personnes',"
        xsql = xsql & "'Trigger(+): Number of persons','Trigger(+): Number of persons','Trigger(+): Number of persons','Trigger(+): Number of persons',"
        xsql = xsql & "3,2,now(*),'SYS')"
        xret = SQL_ExecInsertStatement(xTable, "", xsql, -193, DbError, "", -1, True)
        If Not xret Then Exit Function
        xsql = "insert into " & xTable & " values("
        xsql = xsql & "231,'Trigger(--): Personenanzahl','Trigger(--): Number of persons','Trigger(--): Personen','Trigger(--): Personnes',"
        xsql = xsql & "'Trigger(--): Number of persons','Trigger(--): Number of persons','Trigger(--): Number of persons','Trigger(--): Number of persons',"
        xsql = xsql & "3,2,now(*),'SYS')"
        xret = SQL_ExecInsertStatement(xTable, "", xsql, -193, DbError, "", -1, True)
        If Not xret Then Exit Function
        InsertNewAlarmEvents = True
    End Function

    ''' <summary>
    ''' Removes the Stamm_OtherData rows of area xarea whose STOD_C1 is in the area's current
    ''' AreaCtrl_ReaderList, then journals the delete and commits. If journaling fails the delete is
    ''' rolled back and False returned. The reader list comes from the last ReadAreaInOutDevices, so
    ''' cmdDel has to call this before re-reading the ini; afterwards the list would be "''" and no
    ''' row would match.
    ''' </summary>
    Private Function DeleteArea(ByVal xarea As Integer) As Boolean
        '----------------------------------------------------------------------------
        ' allen Satz aus Tabelle Stamm_OtherData löschen, wenn Bereich gelöscht:
        ' - STOD_I1=xarea
        ' - STOD_C1=devliste
        ' Falls erfolgreich: Journalize Löschung
        '----------------------------------------------------------------------------
        Dim DbError As Boolean
        Dim xret As Boolean

        Dim xsql As String
        Dim xTable As String = "quadalin.Stamm_OtherData"

        xsql = "delete from " & xTable
        xsql = xsql & " where (STOD_I1=" & xarea & ")"
        xsql = xsql & " and (STOD_C1 in (" & AreaCtrl_ReaderList(xarea) & "))"
        xret = SQL_ExecDeleteStatement(xTable, "", xsql, 100, DbError, "", -1, False)
        ' A failed delete returns False at once, with no journal entry and no commit.
        If Not xret Then Exit Function

        xret = Journalize_AreaDelete(xarea)
        If Not xret Then
            Rollback()
            Exit Function
        End If

        DeleteArea = Commit()
    End Function

    ''' <summary>
    ''' Turns a comma-separated device list from the ini into AddHk-quoted items for an SQL IN
    ''' clause: "10015,10012" becomes AddHk("10015") &amp; "," &amp; AddHk("10012"). An empty input
    ''' gives "''", so the IN clause is never empty. Items are neither trimmed nor checked, so
    ''' "10015, 10012" hands " 10012" to AddHk.
    ''' </summary>
    Private Function AddListHK(ByVal sx As String) As String
        '--------------------------------------------------------------------
        ' Konvertiere z.B.: "10015,10012" --> "'DSNR-10015','DSNR-10012'"
        ' das ist der Initialwert bevor eine Area_XX Sektion geändert wird
        '--------------------------------------------------------------------
        Dim i As Integer
        Dim sy As String
        Dim s() As String
        sy = ""
        If sx = "" Then
            AddListHK = "''"
        Else
            s = Split(sx, ",", -1, CompareMethod.Text)
            For i = 0 To UBound(s)
                If i = 0 Then
                    sy = AddHk(s(0))
                Else
                    sy = sy & "," & AddHk(s(i))
                End If
            Next i
            AddListHK = sy
        End If
    End Function

    ''' <summary>
    ''' Deletes the Stamm_OtherData rows of area xarea for readers that were in InListBefore but are
    ''' missing from InListNow, and commits. Example: before "10015,10012" and now "10012" removes
    ''' only the rows for 10015. An empty before-list means nothing can have been removed and
    ''' returns True; an empty now-list returns False without deleting. No journal entry is written
    ''' here.
    ''' </summary>
    Private Function DeleteAreaDeviceList(ByVal xarea As Integer, ByVal InListBefore As String, ByVal InListNow As String) As Boolean
        '-----------------------------------------------------------------------------------
        ' Löschen Sätze in Tabelle Stamm_OtherData welche nicht mehr in der device-list sind
        ' - InListBefore = ini-device-Liste vorher
        ' - InListNow = ini-device-Liste nachher
        '-----------------------------------------------------------------------------------
        Dim DbError As Boolean
        ' Was fehlt Beforeliste gegenüber Nowliste
        If InListBefore = "" Then
            ' es fehlt nichts
            DeleteAreaDeviceList = True
            Exit Function
        End If
        If InListNow = "" Then Exit Function
        Dim xret As Boolean

        Dim sBefore As String
        Dim sNow As String
        Dim xsql As String
        Dim xTable As String = "quadalin.Stamm_OtherData"

        xsql = "delete from " & xTable
        ' Both lists are quoted the same way AreaCtrl_ReaderList is built, with AddHk per device
        ' number, so STOD_C1 is compared against the same format in every delete and update.
        sBefore = AddListHK(InListBefore)
        sNow = AddListHK(InListNow)

        xsql = xsql & " where (STOD_I1=" & xarea & ")"
        xsql = xsql & " and (STOD_C1 in (" & sBefore & "))"
        xsql = xsql & " and not (STOD_C1 in (" & sNow & "))"
        xret = SQL_ExecDeleteStatement(xTable, "", xsql, 100, DbError, "", -1, False)
        If Not xret Then Exit Function

        ' keine Journalisierung, da dies in Journalize_xxCHange erfolgt
        DeleteAreaDeviceList = Commit()
    End Function

    ''' <summary>
    ''' Minuten is the limit in minutes, as the line server keeps it in STOD_I2: "01:30" (saved
    ''' as "0130") arrives as 90. It is -2 when there is no limit. Rows holding 0 or a
    ''' negative STOD_I2 keep their value. After a full read, an area without readers holds "''",
    ''' which passes the empty check.
    ''' </summary>
    Private Sub UpdateMinuten(ByVal xarea As Integer, ByVal Minuten As Integer)
        '---------------------------------------------------------------
        ' Updaten der konfigurierten Aufenthaltsdauer in Minuten
        ' weil durch bereichslesungen in stammdaten-anzeigen sind 
        ' dort die Daten evt. nicht mehr gültig.
        '---------------------------------------------------------------
        If AreaCtrl_ReaderList(xarea) = "" Then Exit Sub
        Dim DbError As Boolean
        Dim xret As Boolean
        Dim xsql As String
        ' One statement updates all of this area's reader rows through the same reader list that
        ' DeleteArea uses. Example: area 2 with readers 10015 and 10012 and Minuten 90 sets
        ' STOD_I2=90 on those rows. The result of the update is not checked.
        xsql = "update quadalin.Stamm_OtherData set STOD_I2=" & Minuten
        xsql = xsql & " where (STOD_I1=" & xarea & ") and (STOD_I2 >0)"
        xsql = xsql & " and (STOD_C1 in (" & AreaCtrl_ReaderList(xarea) & "))"
        xret = SQL_ExecUpdateStatement("quadalin.Stamm_OtherData", "", xsql, 100, DbError, "", -1, True)
    End Sub

    ''' <summary>
    ''' Rebuilds all zone state from the ini: cbArea captions, txtXXDesc, every AreaCtrl_* array,
    ''' AreaCtrl_AreaCount and each device's ausgZeit per area. It needs xDevice and ActiveDevices
    ''' from ReadDevices, because ini reader numbers are only kept when they match a loaded device.
    ''' ausgZeit(area) ends as the stay in minutes (or -2) for an in-reader, -1 for an out-reader
    ''' and 0 for a reader the area does not use; cbArea_SelectedIndexChanged sorts devices into
    ''' lists by exactly these values.
    ''' </summary>
    Private Sub ReadAreaInOutDevices()
        '----------------------------------------------------------------
        ' Lesen aller Leser für: Raum, ein- und ausgehend
        ' in global vars: AREA_xx (xx=1 bis MAXAREA, z.Zt=4)
        '     - AreaCtrl_AreaDesc(MAXAREA)
        '     - kein Leser = ""
        '     - FreieReaderliste = "Leser1,Leser2,Leser3"  z.B.: "45000,45100,45200"
        '----------------------------------------------------------------
        Dim xArea As Integer
        Dim xt As String
        Dim xItem As Integer
        Dim DSNrx() As String
        Dim AreaDevTagged As Boolean
        Dim x As Integer, i As Integer, Minuten As Integer
        Dim x2 As String
        Dim IniDevStr As String

        For x = 0 To 3
            ' Captions are reset to "1 : " through "4 : " first, so an area skipped below keeps a
            ' caption without a description.
            VB6.SetItemString(cbArea, x, x + 1 & " : ")
        Next x
        txtXXDesc.Text = ""
        txtDesc.Text = ""
        ' AREA_XX Hauptsektion
        AreaCtrl_AreaCount = 0
        ' Everything is cleared before any early exit, so a missing device list or main
        ' description leaves every area looking unconfigured. Cleared string entries are Nothing,
        ' which VB compares as equal to "".
        Array.Clear(AreaCtrl_AreaDesc, 0, AreaCtrl_AreaDesc.Length)
        Array.Clear(AreaCtrl_Minutes, 0, AreaCtrl_Minutes.Length)
        Array.Clear(AreaCtrl_TriggerMode, 0, AreaCtrl_TriggerMode.Length)
        Array.Clear(AreaCtrl_TriggerPersons, 0, AreaCtrl_TriggerPersons.Length)
        Array.Clear(AreaCtrl_DoubleAccess, 0, AreaCtrl_DoubleAccess.Length)
        Array.Clear(AreaCtrl_TimeOver, 0, AreaCtrl_TimeOver.Length)
        Array.Clear(AreaCtrl_IfTriggered, 0, AreaCtrl_IfTriggered.Length)
        Array.Clear(AreaCtrl_DoubleAccessTZone, 0, AreaCtrl_DoubleAccessTZone.Length)
        Array.Clear(AreaCtrl_TimeOverTZone, 0, AreaCtrl_TimeOverTZone.Length)
        Array.Clear(AreaCtrl_IfTriggeredTZone, 0, AreaCtrl_IfTriggeredTZone.Length)
        Array.Clear(AreaCtrl_ReaderList, 0, AreaCtrl_ReaderList.Length)
        ' Array-Device.ausgzeit() immer mit ="0" initialisieren
        For xItem = 1 To ActiveDevices
            ' Every device starts as free in every area; only readers named in an area's
            ' InDeviceID or OutDeviceID get a non-zero value.
            Array.Clear(xDevice(xItem).ausgZeit, 0, xDevice(xItem).ausgZeit.Length)
        Next xItem
        ' With no devices nothing could match below; exiting here also skips the "''" placeholder
        ' at NextArea, so the reader lists stay cleared.
        If ActiveDevices = 0 Then Exit Sub

        ' Description der ganzen Maske lesen: "Sektion: AREA_XX"
        xt = "AREA_XX"
        Dim xs As String = "AreaControlMainDescription"
        Dim x1 As String = SearchIniString(LINE_Inifile, xt, xs, "")
        ' Without a main description no area is read at all. cmdDel clears this key once the last
        ' area is deleted, and cmdOk refuses to save without it.
        If x1 = "" Then Exit Sub
        Dim xStr As String
        xStr = CheckSql(x1)
        txtXXDesc.Text = xStr

        ' areas 1..n auslesen
        ' Sektion "AREA_xx"  n=MAXAREA
        For xArea = 1 To 4
            ' The section name is built with str0(xArea, 2), the same call cmdOk and cmdDel use,
            ' so reading and writing address the same section.
            xt = "AREA_" & str0(xArea, 2)

            AreaDevTagged = False
            xs = "AreaDescription"
            x1 = SearchIniString(LINE_Inifile, xt, xs, "")
            If x1 = "" Then GoTo NextArea
            ' "+++" is the description cmdDel writes for a deleted area.
            If x1 = "+++" Then GoTo NextArea

            xStr = CheckSql(x1)
            AreaCtrl_AreaDesc(xArea) = xStr
            VB6.SetItemString(cbArea, xArea - 1, xArea & " : " & xStr)

            xs = "AlarmDoubleAccess"
            x1 = SearchIniString(LINE_Inifile, xt, xs, "")
            ' Only the exact text "1" counts as on; cmdOk stores CStr of the check state, which
            ' gives "1" for Checked.
            AreaCtrl_DoubleAccess(xArea) = (x1 = "1")
            xs = "AlarmTimeOver"
            x1 = SearchIniString(LINE_Inifile, xt, xs, "")
            AreaCtrl_TimeOver(xArea) = (x1 = "1")
            xs = "AlarmIfTriggered"
            x1 = SearchIniString(LINE_Inifile, xt, xs, "")
            AreaCtrl_IfTriggered(xArea) = (x1 = "1")

            xs = "AlarmDoubleAccessTZone"
            x1 = SearchIniString(LINE_Inifile, xt, xs, "")
            ' Time-zone values are signed: a negative number marks the zone as inverted, as
            ' cbArea_SelectedIndexChanged shows it and cmdOk writes it.
            AreaCtrl_DoubleAccessTZone(xArea) = valI(x1)
            xs = "AlarmTimeOverTZone"
            x1 = SearchIniString(LINE_Inifile, xt, xs, "")
            AreaCtrl_TimeOverTZone(xArea) = valI(x1)
            xs = "AlarmIfTriggeredTZone"
            x1 = SearchIniString(LINE_Inifile, xt, xs, "")
            AreaCtrl_IfTriggeredTZone(xArea) = valI(x1)

            ' Siehe / beachte im Config-Programm "areaconfig.frm", die Behandlung des Strings x2 (Minuten)
            ' und somit auch die Funktion-Anpassung von AREACTRL.FRM
            xs = "TimeDuration"
            ' TimeDuration holds hhmm digits without the colon. An empty, non-numeric or
            ' longer-than-four-character value leaves Minuten at 0, so the in-readers of such an
            ' area get ausgZeit 0 and are shown as free.
            x1 = SearchIniString(LINE_Inifile, xt, xs, "")
            Minuten = 0
            If (x1 <> "") AndAlso (IsNumeric(x1) And Len(x1) <= 4) Then
                i = valI(x1)
                ' -2 means no stay limit: AreaCtrl_Minutes stays 0, which selects the no-limit
                ' option in the display, while in-readers are tagged -2, still distinct from free
                ' (0) and out (-1).
                If i = -2 Then
                    AreaCtrl_Minutes(xArea) = 0
                    Minuten = -2
                Else
                    ' Out-of-range values are clamped before splitting: "-5" becomes 1, one
                    ' minute, and "3000" becomes 2000, that is 20 hours or 1200 minutes.
                    If i < 1 Then
                        i = 1
                    ElseIf i > 2000 Then
                        i = 2000
                    End If
                    x1 = str0(i, 4)
                    ' The first two digits are taken as hours and the last two as minutes: "1230"
                    ' gives 12 * 60 + 30 = 750. Minute digits above 59 are simply added, so "1275"
                    ' gives 795.
                    x = valI(Mid(x1, 1, 2))
                    Minuten = valI(Mid(x1, 3, 2))
                    Minuten = Minuten + (x * 60)
                    AreaCtrl_Minutes(xArea) = Minuten
                End If
            End If
            xs = "TriggerPersons"
            x2 = SearchIniString(LINE_Inifile, xt, xs, "")
            'berechnen
            If x2 = "" Then x2 = "-1"
            If Microsoft.VisualBasic.Left(x2, 1) = "<" Then
                AreaCtrl_TriggerMode(xArea) = 1
                AreaCtrl_TriggerPersons(xArea) = valI(Mid(x2, 2))
            ElseIf Microsoft.VisualBasic.Left(x2, 1) = ">" Then
                AreaCtrl_TriggerMode(xArea) = 2
                AreaCtrl_TriggerPersons(xArea) = valI(Mid(x2, 2))
            Else
                AreaCtrl_TriggerMode(xArea) = 0
                AreaCtrl_TriggerPersons(xArea) = valI(x2)
            End If

            ' --- Eingehende Leser in DeviceList ---
            ' STOD_C1= Leser die in diese Area rein gehen: !!! Anzeige aktualisieren -> DBUpdate() in ReadDbAos() !!!
            ' STOD_I2= konfigurierte Aufenthaltsdauer in Minuten
            xs = "InDeviceID"
            IniDevStr = SearchIniString(LINE_Inifile, xt, xs, "")
            If IniDevStr <> "" Then
                DSNrx = Split(IniDevStr, ",", -1, CompareMethod.Text) ' Split() is 0-based
                For x = 0 To UBound(DSNrx)
                    ' Only five-character numeric entries are matched against the loaded devices
                    ' by DeviceNr; entries for devices that were not loaded are dropped. A matched
                    ' in-reader gets this area's Minuten and is appended, quoted by AddHk, to the
                    ' reader list used by DeleteArea and UpdateMinuten.
                    If IsNumeric(DSNrx(x)) AndAlso Len(DSNrx(x)) = 5 Then
                        For xItem = 1 To ActiveDevices
                            If xDevice(xItem).DeviceNr = valI(DSNrx(x)) Then
                                xDevice(xItem).ausgZeit(xArea) = Minuten
                                AreaCtrl_ReaderList(xArea) = AddByComma1(AreaCtrl_ReaderList(xArea), AddHk(CStr(xDevice(xItem).DeviceNr)))
                                AreaDevTagged = True
                                Exit For
                            End If
                        Next xItem
                    End If
                Next x
            End If
            ' --- Ausgehende Leser in DeviceList ---
            ' STOD_C1= Leser die aus dieser Area heraus gehen:  !!! Anzeige aktualisieren -> DBUpdate() in ReadDbAos() !!!
            xs = "OutDeviceID"
            IniDevStr = SearchIniString(LINE_Inifile, xt, xs, "")
            If IniDevStr <> "" Then
                DSNrx = Split(IniDevStr, ",", -1, CompareMethod.Text) ' Split() is 0-based
                For x = 0 To UBound(DSNrx)
                    ' Out-readers are handled after in-readers, so a device listed in both ends
                    ' with ausgZeit -1 and is shown as an out-reader.
                    If IsNumeric(DSNrx(x)) AndAlso Len(DSNrx(x)) = 5 Then
                        For xItem = 1 To ActiveDevices
                            If xDevice(xItem).DeviceNr = valI(DSNrx(x)) Then
                                ' Minuten -1 = ausgehender-Leser im Gegensatz zu Minuten 0 = freier Leser.
                                ' Anzeige: eingehender-Leser: +Minuten, ausgehender-Leser: -Minuten, freier-Leser: -
                                xDevice(xItem).ausgZeit(xArea) = -1
                                AreaCtrl_ReaderList(xArea) = AddByComma1(AreaCtrl_ReaderList(xArea), AddHk(CStr(xDevice(xItem).DeviceNr)))
                                AreaDevTagged = True
                                Exit For
                            End If
                        Next xItem
                    End If
                Next x
            End If
            ' Areas are visited in ascending order, so AreaCount ends as the highest area number
            ' with at least one matched reader, not the number of such areas: readers only in
            ' areas 1 and 3 give 3.
            If AreaDevTagged Then
                AreaCtrl_AreaCount = xArea
            End If
NextArea:
            ' The "''" placeholder keeps the IN clauses in DeleteArea and UpdateMinuten valid SQL
            ' for areas without readers.
            If AreaCtrl_ReaderList(xArea) = "" Then AreaCtrl_ReaderList(xArea) = "''"
        Next xArea ' n for loops
    End Sub


    ''' <summary>
    ''' Loads the current line's access devices of the listed type codes from VDevices into
    ''' xDevice(1..n) and sets ActiveDevices to n. It counts first to size the buffer, then reads
    ''' rows with eight fields in the order of xGetFields. With no rows it returns True and leaves
    ''' ActiveDevices and xDevice as they were; a failed read returns False, which makes
    ''' areaconfigF_Load close the form.
    ''' </summary>
    Private Function ReadDevices() As Boolean
        Dim xItem As Integer
        Dim xrow, xrowmax As Integer
        Dim DbRecordStore(,) As String
        Dim DbError, xReadFlag, exitok As Boolean
        Dim XFieldMax As Integer

        '-------------------------------------------------------
        ' Daten aus Tabelle VDevices lesen: device-decription
        '-------------------------------------------------------
        Dim xTable As String = "quadalin.VDevices"
        Dim xGetFields As String = "DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr,TCP_HostAdresse,TCP_HostPort,Beschreibung"
        ' nur Zutritt Terminal Typ16 und Series6E
        Dim xWhere As String = USINGX.using2S("where LineNr=# and DeviceTyp in (#)", CStr(xLineNr), "'11','12','13','15','16','18','22','32','34','36','3C','3E','3F','4B','4F'")
        Dim xOrderBy As String = ""
        xrowmax = Get_Count(xTable, xWhere, 0, DbError)
        If xrowmax = 0 Then
            ReadDevices = True
            Exit Function
        End If

        XFieldMax = 8
        ' Rows and fields are used from index 1, so row 0 and column 0 of the buffer stay empty.
        ReDim DbRecordStore(xrowmax, XFieldMax)
        Dim ask As Boolean = ReadXRowsXFields(xTable, xGetFields, xWhere, xOrderBy, XFieldMax, xrowmax, DbRecordStore, 100, xReadFlag, xrow, DbError, 0)
        If Not ask Then
            DbRecordStore = Nothing
            Exit Function
        End If
        If xrow = 0 Then
            DbRecordStore = Nothing
            ReadDevices = True
            Exit Function
        End If

        ' Devices live at 1..xrow, matching the 1-based device loops elsewhere; xDevice(0) stays
        ' unused.
        ReDim xDevice(xrow)
        For xItem = 1 To xrow
            xDevice(xItem).Initialize()
            xDevice(xItem).DeviceNr = valI(DbRecordStore(xItem, 1))
            xDevice(xItem).DeviceTyp.Value = str0S(DbRecordStore(xItem, 2), 2)
            xDevice(xItem).DeviceTypDesc = DbRecordStore(xItem, 3)
            xDevice(xItem).DeviceSNr.Value = str0S(DbRecordStore(xItem, 4), 8)
            xDevice(xItem).LeserNr = DbRecordStore(xItem, 5)
            xDevice(xItem).IP_Adresse = DbRecordStore(xItem, 6)
            xDevice(xItem).Port = DbRecordStore(xItem, 7)
            xDevice(xItem).DeviceDesc = DbRecordStore(xItem, 8)
        Next xItem
        DbRecordStore = Nothing
        ActiveDevices = xrow
        exitok = True

        ReadDevices = exitok
    End Function

    ''' <summary>
    ''' Moves every selected item from lvSrc to lvDst, keeping key, text, icon and the device number
    ''' in sub-item 1, which cmdOk reads to build the ini lists. Each source item is removed after
    ''' its copy is added, which also drops it from SelectedItems, so the loop ends when none is
    ''' left. Moved items end up selected in the target. On a run-time error a message names the
    ''' method and the error, and items not yet moved stay in lvSrc.
    ''' </summary>
    Private Sub MoveSelListItems(ByVal lvSrc As skctrl4.ctrl_lv, ByVal lvDst As skctrl4.ctrl_lv)
        Dim liNew As ListViewItem
        Dim liSel As ListViewItem
        On Error GoTo Err_del
        Do While lvSrc.SelectedItems.Count
            liSel = lvSrc.SelectedItems(0)
            liNew = lvDst.ListItems.Add(liSel.Name, liSel.Text, liSel.ImageIndex)
            ' The added item may already carry sub-items; the device number then overwrites
            ' sub-item 1, otherwise it is inserted at position 1.
            If liNew.SubItems.Count > 1 Then
                liNew.SubItems(1).Text = liSel.SubItems(1).Text
            Else
                liNew.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, liSel.SubItems(1).Text))
            End If
            If Not liNew.Selected Then
                liNew.Selected = True
            End If
            lvSrc.ListItems.RemoveAt(liSel.Index)
        Loop
Exit_del:
        Exit Sub
Err_del:
        Dim xs As String = "Function: " & Me.Name & ".MoveSelListItems()" & vbNewLine
        xs = xs & lg(145) & ": " & Err.Number & vbNewLine
        xs = xs & Err.Description
        MsgBox(xs, MsgBoxStyle.Exclamation)
        Resume Exit_del
    End Sub

    ''' <summary>
    ''' Shows area ix (SelectedIndex + 1): the three device lists and the alarm, time-zone, stay and
    ''' trigger fields. Each field's Tag gets the stored value and its Text a copy, so the check-box
    ''' handlers can restore a value when an alarm is switched back on. cmdOk and cmdDel call this
    ''' again after re-reading the ini.
    ''' </summary>
    Private Sub cbArea_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbArea.SelectedIndexChanged
        '--------------------------------------------------------------------------------------------
        ' in ComboBox wurde ausgewählt:     Area, 1..n
        '--------------------------------------------------------------------------------------------
        Dim ix As Integer = Me.cbArea.SelectedIndex + 1

        Dim xStr As String
        Dim xItem As Integer
        Dim i As Short
        Dim xIcon As Integer
        Dim li As ListViewItem

        ' The move buttons start disabled because all three lists are rebuilt with nothing
        ' selected; the list click handlers enable them again.
        For i = 0 To 3
            cmdDevZuo(i).Enabled = False
        Next i
        txtDesc.Text = AreaCtrl_AreaDesc(ix)
        lv1.Clear(False)
        lv2.Clear(False)
        lv3.Clear(False)

        ' Device-Liste aktualisieren
        ' lv1 & lv2 & lv3 + Image
        For xItem = 1 To ActiveDevices
            Select Case xDevice(xItem).DeviceTyp.Value
                Case "11" : xIcon = ICON_KNAUFZYL
                Case "12" : xIcon = ICON_STG_MFS
                Case "13" : xIcon = ICON_LESE_EINHEIT
                Case "15" : xIcon = ICON_STG_OEM ' FNLI-Schacht Leser
                Case "16" : xIcon = ICON_STG_BUT ' FNLI-io/Schacht IDR-Leser Leser
                Case "18" : xIcon = ICON_PTG_RDR ' Leser PTP
                Case "22" : xIcon = ICON_BSL_PRO ' Lesekonsole BSLine Professional
                Case "32" : xIcon = ICON_STG_ACM
                Case "34" : xIcon = ICON_STG_ACM
                Case "36", "3C", "3E", "3F" : xIcon = ICON_STG_ACM
                Case "4B" : xIcon = ICON_ZYL_PRO
                Case "4F" : xIcon = ICON_ZYL_PRO
                Case Else : xIcon = ICON_UNDEF
            End Select
            xStr = "DSNR-" & xDevice(xItem).DeviceNr
            li = Nothing
            ' ausgZeit(ix) decides the list: -1 goes to out (lv2), 0 to free (lv3), and any other
            ' value to in (lv1), which includes positive minutes and -2 for no limit. The key is
            ' "DSNR-" plus the device number, and sub-item 1 holds the number itself.
            If xDevice(xItem).ausgZeit(ix) = -1 Then
                ' Device for output
                li = lv2.ListItems.Add(xStr, xDevice(xItem).DeviceDesc, xIcon)
                If li.SubItems.Count > 1 Then
                    li.SubItems(1).Text = xDevice(xItem).DeviceNr
                Else
                    li.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, xDevice(xItem).DeviceNr))
                End If
            Else
                If xDevice(xItem).ausgZeit(ix) = 0 Then
                    ' Device for not used
                    li = lv3.ListItems.Add(xStr, xDevice(xItem).DeviceDesc, xIcon)
                    If li.SubItems.Count > 1 Then
                        li.SubItems(1).Text = xDevice(xItem).DeviceNr
                    Else
                        li.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, xDevice(xItem).DeviceNr))
                    End If
                Else
                    ' Device for input
                    li = lv1.ListItems.Add(xStr, xDevice(xItem).DeviceDesc, xIcon)
                    If li.SubItems.Count > 1 Then
                        li.SubItems(1).Text = xDevice(xItem).DeviceNr
                    Else
                        li.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, xDevice(xItem).DeviceNr))
                    End If
                End If
            End If
            If li IsNot Nothing Then
                If li.Index = 1 Then
                    ' dieser Code muß außerhalb des neu erzeugten ListItems !!!!
                    li.Selected = False
                End If
            End If
        Next xItem

        ' Tag = next Conditionnal-Statement == ursprüngliche Werte der LESERLISTE
        ' Text = next Conditionnal-Statement == neuce Werte der LESERLISTE
        If ((txtDesc.Text = "") And (AreaCtrl_Minutes(ix) = 0)) Then
            chkAlarmDoubleAccess.Tag = "0"
            chkAlarmTimeOver.Tag = "1"
            chkAlarmIfTriggered.Tag = "0"
            For i = 0 To 2
                txtTZone(i).Tag = ""
                chkTZInvers(i).Tag = "0"
            Next i
            ' Anzeige der Zeiten:    "00:00" - "999:99"
            txtTime.Tag = "00:00"
            txtCount.Tag = ""
            For i = 0 To 2
                txtTZone(i).Text = txtTZone(i).Tag
                chkTZInvers(i).CheckState = CCheckBoxState(valI(chkTZInvers(i).Tag))
            Next i
            txtTime.Text = txtTime.Tag
            txtCount.Text = txtCount.Tag
            chkAlarmDoubleAccess.CheckState = CCheckBoxState(valI(chkAlarmDoubleAccess.Tag))
            chkAlarmTimeOver.CheckState = CCheckBoxState(valI(chkAlarmTimeOver.Tag))
            chkAlarmIfTriggered.CheckState = CCheckBoxState(valI(chkAlarmIfTriggered.Tag))
            ' Setting Checked to the value it already has raises no CheckedChanged, so the handler
            ' is called directly to apply the time-over state.
            If Me.optTime(1).Checked Then
                optTime_CheckedChanged(Me.optTime.Item(1), New System.EventArgs())
            Else
                Me.optTime(1).Checked = True
            End If
        Else
            ' Disabled Anzeige
            txtTime.Tag = hhmm60(AreaCtrl_Minutes(ix))
            ' StatusBar/Zooneneinstellung auslesen 
            If AreaCtrl_TriggerMode(ix) = 1 Then
                txtCount.Tag = "<" & AreaCtrl_TriggerPersons(ix)
            ElseIf AreaCtrl_TriggerMode(ix) = 2 Then
                txtCount.Tag = ">" & AreaCtrl_TriggerPersons(ix)
            ElseIf AreaCtrl_TriggerPersons(ix) = -1 Then
                txtCount.Tag = ""
            Else
                txtCount.Tag = CStr(AreaCtrl_TriggerPersons(ix))
            End If
            ' CInt(True) is -1 in VB, so Math.Abs turns the Boolean into "1" or "0" for
            ' CCheckBoxState.
            chkAlarmDoubleAccess.Tag = CStr(Math.Abs(CInt(AreaCtrl_DoubleAccess(ix))))
            chkAlarmTimeOver.Tag = CStr(Math.Abs(CInt(AreaCtrl_TimeOver(ix))))
            chkAlarmIfTriggered.Tag = CStr(Math.Abs(CInt(AreaCtrl_IfTriggered(ix))))

            ' A zone of 0 shows as an empty field; otherwise the absolute value is shown and the
            ' sign goes to the matching inverse box below. Example: a stored -5 shows "5" with
            ' chkTZInvers checked.
            If AreaCtrl_DoubleAccessTZone(ix) = 0 Then
                txtTZone(0).Tag = ""
            Else
                txtTZone(0).Tag = CStr(Math.Abs(AreaCtrl_DoubleAccessTZone(ix)))
            End If
            If AreaCtrl_TimeOverTZone(ix) = 0 Then
                txtTZone(1).Tag = ""
            Else
                txtTZone(1).Tag = CStr(Math.Abs(AreaCtrl_TimeOverTZone(ix)))
            End If
            If AreaCtrl_IfTriggeredTZone(ix) = 0 Then
                txtTZone(2).Tag = ""
            Else
                txtTZone(2).Tag = CStr(Math.Abs(AreaCtrl_IfTriggeredTZone(ix)))
            End If

            chkTZInvers(0).Tag = CStr(Math.Abs(CInt(AreaCtrl_DoubleAccessTZone(ix) < 0)))
            chkTZInvers(1).Tag = CStr(Math.Abs(CInt(AreaCtrl_TimeOverTZone(ix) < 0)))
            chkTZInvers(2).Tag = CStr(Math.Abs(CInt(AreaCtrl_IfTriggeredTZone(ix) < 0)))

            For i = 0 To 2
                txtTZone(i).Text = txtTZone(i).Tag
                chkTZInvers(i).CheckState = CCheckBoxState(valI(chkTZInvers(i).Tag))
            Next i
            txtTime.Text = txtTime.Tag
            txtCount.Text = txtCount.Tag
            chkAlarmDoubleAccess.CheckState = CCheckBoxState(valI(chkAlarmDoubleAccess.Tag))
            chkAlarmTimeOver.CheckState = CCheckBoxState(valI(chkAlarmTimeOver.Tag))
            chkAlarmIfTriggered.CheckState = CCheckBoxState(valI(chkAlarmIfTriggered.Tag))
            ' Minutes of 0 here means no positive limit was read, for example TimeDuration -2, so
            ' the no-limit option is selected; otherwise the timed option. Either way the handler
            ' is called directly when the option is already checked.
            If AreaCtrl_Minutes(ix) = 0 Then
                If optTime(0).Checked Then
                    optTime_CheckedChanged(Me.optTime.Item(0), New System.EventArgs())
                Else
                    Me.optTime(0).Checked = True
                End If
            Else
                If optTime(1).Checked Then
                    optTime_CheckedChanged(Me.optTime.Item(1), New System.EventArgs())
                Else
                    Me.optTime(1).Checked = True
                End If
            End If
        End If
        ' The CheckState assignments above raise no CheckStateChanged when the state is unchanged,
        ' so the three handlers are run here to bring the time-zone fields in line with the boxes.
        chkAlarmDoubleAccess_CheckStateChanged(Me.chkAlarmDoubleAccess, New System.EventArgs())
        chkAlarmTimeOver_CheckStateChanged(Me.chkAlarmTimeOver, New System.EventArgs())
        chkAlarmIfTriggered_CheckStateChanged(Me.chkAlarmIfTriggered, New System.EventArgs())
        li = Nothing
    End Sub

    ''' <summary>
    ''' Ties time-zone field 0 and its inverse box to the double-access alarm. When the alarm is on,
    ''' both are enabled and restored from their Tags; when it is off, the zone is emptied, both are
    ''' disabled and inverse is cleared, so cmdOk then writes zone 0.
    ''' </summary>
    Private Sub chkAlarmDoubleAccess_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAlarmDoubleAccess.CheckStateChanged
        Dim Index As Short = 0
        If Me.chkAlarmDoubleAccess.CheckState <> CheckState.Unchecked Then
            txtTZone(Index).Text = txtTZone(Index).Tag
            txtTZone(Index).Enabled = True
            txtTZone(Index).BackColor = ColorTranslator.FromOle(&HF0FFFF)
            chkTZInvers(Index).Enabled = True
            chkTZInvers(Index).CheckState = CCheckBoxState(valI(chkTZInvers(Index).Tag))
        Else
            txtTZone(Index).Text = ""
            txtTZone(Index).Enabled = False
            txtTZone(Index).BackColor = frmAlarm.BackColor
            chkTZInvers(Index).Enabled = False
            chkTZInvers(Index).CheckState = CheckState.Unchecked
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for time-zone field 1 and the time-over alarm; choosing the no-limit option
    ''' unchecks this alarm and so disables the zone as well.
    ''' </summary>
    Private Sub chkAlarmTimeOver_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAlarmTimeOver.CheckStateChanged
        Dim Index As Short = 1
        If Me.chkAlarmTimeOver.CheckState <> CheckState.Unchecked Then
            txtTZone(Index).Text = txtTZone(Index).Tag
            txtTZone(Index).Enabled = True
            txtTZone(Index).BackColor = ColorTranslator.FromOle(&HF0FFFF)
            chkTZInvers(Index).Enabled = True
            chkTZInvers(Index).CheckState = CCheckBoxState(valI(chkTZInvers(Index).Tag))
        Else
            txtTZone(Index).Text = ""
            txtTZone(Index).Enabled = False
            txtTZone(Index).BackColor = frmAlarm.BackColor
            chkTZInvers(Index).Enabled = False
            chkTZInvers(Index).CheckState = CheckState.Unchecked
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for time-zone field 2 and the person-count alarm; cmdOk also requires a count
    ''' while this alarm is on.
    ''' </summary>
    Private Sub chkAlarmIfTriggered_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAlarmIfTriggered.CheckStateChanged
        Dim Index As Short = 2
        If Me.chkAlarmIfTriggered.CheckState <> CheckState.Unchecked Then
            txtTZone(Index).Text = txtTZone(Index).Tag
            txtTZone(Index).Enabled = True
            txtTZone(Index).BackColor = ColorTranslator.FromOle(&HF0FFFF)
            chkTZInvers(Index).Enabled = True
            chkTZInvers(Index).CheckState = CCheckBoxState(valI(chkTZInvers(Index).Tag))
        Else
            txtTZone(Index).Text = ""
            txtTZone(Index).Enabled = False
            txtTZone(Index).BackColor = frmAlarm.BackColor
            chkTZInvers(Index).Enabled = False
            chkTZInvers(Index).CheckState = CheckState.Unchecked
        End If
    End Sub

    ''' <summary>
    ''' The button index decides the move: 0 free to in, 1 in to free, 2 free to out, 3 out to free.
    ''' Readers pass between in and out only through the free list. Afterwards the click handlers
    ''' recompute which buttons are enabled from the remaining selections.
    ''' </summary>
    Private Sub cmdDevZuo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDevZuo.Click
        Dim Index As Short = cmdDevZuo.GetIndex(CType(eventSender, System.Windows.Forms.Button))

        If Index = 0 Then
            MoveSelListItems(lv3, lv1)
        ElseIf Index = 1 Then
            MoveSelListItems(lv1, lv3)
        ElseIf Index = 2 Then
            MoveSelListItems(lv3, lv2)
        ElseIf Index = 3 Then
            MoveSelListItems(lv2, lv3)
        End If
        lv1_Click()
        lv2_Click()
        lv3_Click()
    End Sub

    ''' <summary>
    ''' Validates the form, then writes each changed key of the main section and of the selected
    ''' area's section. On any change it re-reads the ini, redisplays the area, flags the line for a
    ''' restart notice and journals the change. A failed check sets focus on the offending control,
    ''' beeps and leaves without waiting. Otherwise the method waits at Exit_Sub for the timer
    ''' started before the writes, and the busy flag keeps other buttons and closing blocked until
    ''' it returns to 0.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim ix As Integer
        Dim GotChanges As Boolean
        Dim xkey As String
        Dim xSect As String
        Dim xIniX As String ' IniFile Value1
        Dim xIniY As String ' IniFile Value2

        Dim xStr As String
        Dim Time As String
        Dim xAlarm As Integer
        Dim TZone(2) As Integer
        Dim xItem As Integer

        ' A value above 0 means another operation is still running, possibly inside its DoEvents
        ' wait loop.
        If xMousePointer > 0 Then
            Beep()
            Exit Sub
        End If
        xMousePointer = 11
        Time = ""

        xStr = Trim(txtXXDesc.Text)
        ' The box gets the CheckSql text back, while the empty test uses the trimmed original.
        txtXXDesc.Text = CheckSql(xStr)
        If xStr = "" Then
            xSetFocus(txtXXDesc)
            Beep()
            GoTo Exit_Err
        End If
        xStr = Trim(txtDesc.Text)
        txtDesc.Text = xStr
        If xStr = "" Then
            xSetFocus(txtDesc)
            Beep()
            GoTo Exit_Err
        End If
        ' An area needs at least one in-reader and one out-reader.
        If lv1.ListItems.Count = 0 Then
            xSetFocus(lv1)
            Beep()
            GoTo Exit_Err
        End If
        If lv2.ListItems.Count = 0 Then
            xSetFocus(lv2)
            Beep()
            GoTo Exit_Err
        End If

        If optTime(1).Checked Then
            ' Only the first colon is removed: "01:30" becomes "0130", whose value 130 passes;
            ' "00:00" (0) and "25:00" (2500) fail, so the bound 2000 stands for 20:00. Time stays
            ' "" when the no-limit option is chosen.
            Time = Replace(txtTime.Text, ":", "", 1, 1, CompareMethod.Text)
            If Not IsNumeric(Time) Or (Val(Time) = 0) Or (Val(Time) > 2000) Then
                xSetFocus(txtTime)
                Beep()
                GoTo Exit_Err
            End If
        End If
        If chkAlarmDoubleAccess.CheckState <> CheckState.Unchecked Then
            TZone(0) = valI(txtTZone(0).Text)
            ' Zones run from 0 to 31, where 0 means none; an inverted zone needs a number, so
            ' inverse with 0 is refused. Alarms that are unchecked leave their TZone at 0.
            If (TZone(0) > 31) Or ((chkTZInvers(0).CheckState = CheckState.Checked) And (TZone(0) = 0)) Then
                xSetFocus(txtTZone(0))
                Beep()
                GoTo Exit_Err
            End If
        End If
        If chkAlarmTimeOver.CheckState <> CheckState.Unchecked Then
            TZone(1) = valI(txtTZone(1).Text)
            If (TZone(1) > 31) Or ((chkTZInvers(1).CheckState = CheckState.Checked) And (TZone(1) = 0)) Then
                xSetFocus(txtTZone(1))
                Beep()
                GoTo Exit_Err
            End If
        End If
        If chkAlarmIfTriggered.CheckState <> CheckState.Unchecked Then
            TZone(2) = valI(txtTZone(2).Text)
            If (TZone(2) > 31) Or ((chkTZInvers(2).CheckState = CheckState.Checked) And (TZone(2) = 0)) Then
                xSetFocus(txtTZone(2))
                Beep()
                GoTo Exit_Err
            End If
        End If
        ' The person-count alarm needs a threshold in txtCount.
        If chkAlarmIfTriggered.CheckState <> CheckState.Unchecked Then
            ' georderte Personenanzahl-Grenzwert zur Auslösung des Triggers
            If txtCount.Text = "" Then
                xSetFocus(txtCount)
                Beep()
                GoTo Exit_Err
            End If
        End If
        If txtCount.Text <> "" Then
            ' A prefixed count must be 0 or more and is rewritten from the prefix and valI's
            ' result; a plain count may be -1 or more and is rewritten from valI's result.
            If (Microsoft.VisualBasic.Left(txtCount.Text, 1) = "<") Or (Microsoft.VisualBasic.Left(txtCount.Text, 1) = ">") Then
                xAlarm = valI(Mid(txtCount.Text, 2))
                If xAlarm < 0 Then
                    xSetFocus(txtCount)
                    Beep()
                    GoTo Exit_Err
                End If
                txtCount.Text = Microsoft.VisualBasic.Left(txtCount.Text, 1) & xAlarm
            Else
                xAlarm = valI(txtCount.Text)
                If xAlarm < -1 Then
                    xSetFocus(txtCount)
                    Beep()
                    GoTo Exit_Err
                End If
                txtCount.Text = CStr(xAlarm)
            End If
        End If
        ' device-lists formatieren
        '
        ' ---------------------------------- Update Stamm_OtherData
        '      -- DBUpdate() wird in ReadDbAos() gelesen
        '           alte map-Werte (Ini-file) vergleichen mit neuen (vom Form)
        '           nicht mehr vorhandene de-mappen
        xTimer1(500, 1)
        ix = Me.cbArea.SelectedIndex + 1

        xSect = "AREA_XX"
        xkey = "AreaControlMainDescription"
        ' Descriptions are stored in quotes, and both sides are quoted before comparing, so an
        ' unchanged text is not rewritten.
        xIniX = """" & txtXXDesc.Text & """"
        xIniY = """" & SearchIniString(LINE_Inifile, xSect, xkey, "") & """"
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xSect = "AREA_" & str0(ix, 2)
        xkey = "AreaDescription"
        xIniX = """" & txtDesc.Text & """"
        xIniY = """" & SearchIniString(LINE_Inifile, xSect, xkey, "") & """"
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xkey = "InDeviceID"
        ' The list is rebuilt from sub-item 1 in display order, so a different order alone counts
        ' as a change. lv1 and lv2 passed the non-empty checks above, so xStr is always set here.
        For xItem = 0 To lv1.ListItems.Count - 1
            If xItem = 0 Then
                xStr = lv1.ListItems.Item(xItem).SubItems(1).Text
            Else
                xStr = xStr & "," & lv1.ListItems.Item(xItem).SubItems(1).Text
            End If
        Next xItem
        xIniX = xStr
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
            ' Rows of readers removed from this list are deleted right after the ini write; the
            ' ini keeps the new value whatever the delete returns.
            DeleteAreaDeviceList(ix, xIniY, xIniX)
        End If
        xkey = "OutDeviceID"
        For xItem = 0 To lv2.ListItems.Count - 1
            If xItem = 0 Then
                xStr = lv2.ListItems.Item(xItem).SubItems(1).Text
            Else
                xStr = xStr & "," & lv2.ListItems.Item(xItem).SubItems(1).Text
            End If
        Next xItem
        xIniX = xStr
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
            DeleteAreaDeviceList(ix, xIniY, xIniX)
        End If
        xkey = "AlarmDoubleAccess"
        ' CStr of a CheckState gives its number, "1" for Checked, which is the text
        ' ReadAreaInOutDevices tests for.
        xIniX = CStr(chkAlarmDoubleAccess.CheckState)
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xkey = "AlarmTimeOver"
        xIniX = CStr(chkAlarmTimeOver.CheckState)
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xkey = "AlarmIfTriggered"
        xIniX = CStr(chkAlarmIfTriggered.CheckState)
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If

        xkey = "AlarmDoubleAccessTZone"
        ' The inverse flag is folded into the sign: zone 5 inverted is stored as "-5".
        If chkTZInvers(0).CheckState <> CheckState.Unchecked Then
            xIniX = "-" & TZone(0)
        Else
            xIniX = CStr(TZone(0))
        End If
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xkey = "AlarmTimeOverTZone"
        If chkTZInvers(1).CheckState <> CheckState.Unchecked Then
            xIniX = "-" & TZone(1)
        Else
            xIniX = CStr(TZone(1))
        End If
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xkey = "AlarmIfTriggeredTZone"
        If chkTZInvers(2).CheckState <> CheckState.Unchecked Then
            xIniX = "-" & TZone(2)
        Else
            xIniX = CStr(TZone(2))
        End If
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xkey = "TimeDuration"
        ' No limit is stored as "-2"; otherwise the colon-free digits, for example "0130".
        If optTime(0).Checked Then
            xIniX = "-2"
        Else
            xIniX = Time
        End If
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
            ' UpdateMinuten receives the hhmm digits as minutes: 90 for "0130", -2 stays -2.
            UpdateMinuten(ix, (valI(xIniX) \ 100) * 60 + (valI(xIniX) Mod 100))
        End If
        xkey = "TriggerPersons"
        ' An empty count is stored as "-1", which ReadAreaInOutDevices reads back as mode 0 with
        ' -1 persons.
        If txtCount.Text = "" Then
            xIniX = "-1" ' Eingang-Sperren
        Else
            xIniX = txtCount.Text
        End If
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        ' With nothing changed, re-reading and journaling are skipped, but the wait at Exit_Sub
        ' still runs.
        If Not GotChanges Then GoTo Exit_Sub
        ' Re-reading before the redisplay and the journal entry makes the lists, the AreaCtrl_*
        ' arrays and the logged description reflect what was just written.
        ReadAreaInOutDevices()
        cbArea_SelectedIndexChanged(Me.cbArea, New System.EventArgs())
        Me.StopStartLineInfo = True
        ' The journal result is not checked; the ini and database changes stay in place either
        ' way.
        Journalize_AreaChange(ix)
        GoTo Exit_Sub
cont:
        System.Windows.Forms.Application.DoEvents()
Exit_Sub:
        ' Polls xTimer1 with DoEvents until it reports done; the busy flag is cleared only after
        ' that.
        If Not xTimer1(0, 2) Then GoTo cont
Exit_Err:
        xMousePointer = 0
        Exit Sub
    End Sub

    ''' <summary>
    ''' Resets the selected area's section to the deleted state: "+++" description, empty reader
    ''' lists, alarms and zones 0, TimeDuration 0 and TriggerPersons -1. If anything changed it
    ''' deletes the area's Stamm_OtherData rows, re-reads the ini and redisplays. An area that has a
    ''' description must be confirmed first, with No as the default button.
    ''' </summary>
    Private Sub cmdDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDel.Click
        Dim ix As Integer
        Dim GotChanges As Boolean
        Dim xkey As String
        Dim xSect As String
        Dim xIniX As String ' IniFile Value1
        Dim xIniY As String ' IniFile Value2
        Dim xmsg As String

        If xMousePointer > 0 Then
            Beep()
            Exit Sub
        End If
        xMousePointer = 11

        xTimer1(500, 1)
        ix = Me.cbArea.SelectedIndex + 1
        If AreaCtrl_AreaDesc(ix) <> "" Then
            Dim s As String = lg(198) & " " & ix
            xmsg = USINGX.using2S(lg(222), s, AreaCtrl_AreaDesc(ix))
            ' Answering No leaves before any write and without waiting for the timer.
            If MsgBox(xmsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) <> MsgBoxResult.Yes Then
                GoTo Exit_Err
            End If
        End If

        xSect = "AREA_" & str0(ix, 2)
        xkey = "AreaDescription"
        ' Written in quotes like the other descriptions; ReadAreaInOutDevices skips an area whose
        ' description is "+++".
        xIniX = """+++"""
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xkey = "InDeviceID"
        xIniX = ""
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xkey = "OutDeviceID"
        xIniX = ""
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xkey = "TimeDuration"
        xIniX = "0"
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xkey = "TriggerPersons"
        xIniX = "-1"
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xkey = "AlarmDoubleAccess"
        xIniX = "0"
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xkey = "AlarmTimeOver"
        xIniX = "0"
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xkey = "AlarmIfTriggered"
        xIniX = "0"
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xkey = "AlarmDoubleAccessTZone"
        xIniX = "0"
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xkey = "AlarmTimeOverTZone"
        xIniX = "0"
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If
        xkey = "AlarmIfTriggeredTZone"
        xIniX = "0"
        xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
        If xIniX <> xIniY Then
            GotChanges = True
            WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
        End If

        ' An area already in the deleted state has nothing left to remove from the database.
        If Not GotChanges Then GoTo Exit_Sub

        ' DeleteArea runs before ReadAreaInOutDevices so it still sees the area's old reader list.
        If DeleteArea(ix) Then
            ReadAreaInOutDevices()

            ' When no area keeps a description the loop ends with ix = 5 and the main description
            ' is cleared as well; ix is reused here and no longer holds the deleted area.
            For ix = 1 To 4
                If AreaCtrl_AreaDesc(ix) <> "" Then Exit For
            Next ix
            If ix = 5 Then
                xkey = "AreaControlMainDescription"
                xIniX = ""
                xSect = "AREA_XX"
                xIniY = SearchIniString(LINE_Inifile, xSect, xkey, "")
                If xIniX <> xIniY Then
                    WriteIniString(LINE_Inifile, xSect, xkey, xIniX)
                    txtXXDesc.Text = ""
                End If
            End If
            ' Notwendig, weil: located.chooseObj.configurationFormUnload
            cbArea_SelectedIndexChanged(Me.cbArea, New System.EventArgs())
            Me.StopStartLineInfo = True
        End If
        GoTo Exit_Sub
cont:
        System.Windows.Forms.Application.DoEvents()
Exit_Sub:
        If Not xTimer1(0, 2) Then
            GoTo cont
        End If
        ' Reached after the wait on every path except a declined confirmation, so the restart
        ' notice is flagged even when nothing changed.
        Me.StopStartLineInfo = True
Exit_Err:
        xMousePointer = 0
        Exit Sub
    End Sub

    ''' <summary>
    ''' Closing is refused while busy; FormClosing checks the same flag for the other ways of
    ''' closing.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        If xMousePointer > 0 Then
            Beep()
            Exit Sub
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens aufenthaltF modally for the selected area, passing the area number as text in its Tag,
    ''' and unloads it once it is closed. The busy flag is held in the meantime.
    ''' </summary>
    Private Sub cmdShow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShow.Click
        Dim frm As aufenthaltF
        Dim ix As Integer

        If xMousePointer > 0 Then
            Beep()
            Exit Sub
        End If
        xMousePointer = 11
        frm = New aufenthaltF
        ix = Me.cbArea.SelectedIndex + 1
        frm.Tag = CStr(ix) ' Area
        VB6.ShowForm(frm, 1, Me)
        frm.Unload()
        frm = Nothing
        xMousePointer = 0
    End Sub


    ''' <summary>
    ''' Enables lv1's move-to-free button only while something in lv1 is selected.
    ''' </summary>
    Private Sub lv1_Click() Handles lv1.ClickX
        cmdDevZuo(1).Enabled = (lv1.SelectCount > 0)
    End Sub

    ''' <summary>
    ''' Double-clicking moves the selected in-readers back to the free list.
    ''' </summary>
    Private Sub lv1_DblClick() Handles lv1.DblClick
        cmdDevZuo_Click(Me.cmdDevZuo(1), New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Each list uses its own find variable; findlvF_loaded is reported back as True after Find_lv.
    ''' </summary>
    Private Sub lv1_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lv1.xStartFind
        Call Find_lv(Me, f1, Me.lv1, FindNext)
        findlvF_loaded = True
    End Sub


    ''' <summary>
    ''' Enables lv2's move-to-free button only while something in lv2 is selected.
    ''' </summary>
    Private Sub lv2_Click() Handles lv2.ClickX
        cmdDevZuo(3).Enabled = (lv2.SelectCount > 0)
    End Sub

    ''' <summary>
    ''' Double-clicking moves the selected out-readers back to the free list.
    ''' </summary>
    Private Sub lv2_DblClick() Handles lv2.DblClick
        cmdDevZuo_Click(Me.cmdDevZuo(3), New System.EventArgs())
    End Sub

    Private Sub lv2_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lv2.xStartFind
        Call Find_lv(Me, f2, Me.lv2, FindNext)
        findlvF_loaded = True
    End Sub


    ''' <summary>
    ''' Free readers can go to either list, so both assign buttons follow lv3's selection.
    ''' </summary>
    Private Sub lv3_Click() Handles lv3.ClickX
        cmdDevZuo(0).Enabled = (lv3.SelectCount > 0)
        cmdDevZuo(2).Enabled = cmdDevZuo(0).Enabled
    End Sub

    ''' <summary>
    ''' Double-clicking a free reader makes it an in-reader; out-readers are assigned only through
    ''' the button.
    ''' </summary>
    Private Sub lv3_DblClick() Handles lv3.DblClick
        cmdDevZuo_Click(Me.cmdDevZuo(0), New System.EventArgs())
    End Sub

    Private Sub lv3_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lv3.xStartFind
        Call Find_lv(Me, f3, Me.lv3, FindNext)
        findlvF_loaded = True
    End Sub

    ''' <summary>
    ''' F1 opens the contents of the help file chosen in areaconfigF_Load; any error from ShowHelp
    ''' is ignored.
    ''' </summary>
    Private Sub areaconfigF_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' F1... main.vb, Form_KeyUp(KeyCode As Integer, Shift As Integer)
        If (e.KeyCode = Keys.F1) Then
            If AppHelpFile <> "" Then
                On Error Resume Next
                Help.ShowHelp(Me, AppHelpFile, HelpNavigator.TableOfContents)
                On Error GoTo 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' The Static flag limits this to the first time the form is shown. Focus goes to the main
    ''' description while it is empty, otherwise to the area choice.
    ''' </summary>
    Private Sub areaconfigF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        Static yet As Boolean
        If yet Then Exit Sub
        yet = True

        If txtXXDesc.Text = "" Then
            xSetFocus(Me.txtXXDesc)
        Else
            xSetFocus(Me.cbArea)
        End If
    End Sub

    ''' <summary>
    ''' A successful login comes first; cancelling it stops the database connection and closes the
    ''' form. Then labels and lists are set up, configuration values read, devices loaded, alarm
    ''' events inserted and the ini parsed, and any failure closes the form. The order matters:
    ''' ReadAreaInOutDevices matches ini reader numbers against the devices from ReadDevices, and
    ''' setting cbArea.SelectedIndex last fires the display of area 1.
    ''' </summary>
    Private Sub areaconfigF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim res As Boolean
        Dim DialogResult As Boolean
        Dim xhelp As String
        Dim i As Short

        ' Login
        Dim frm As loginF
        frm = New loginF
        DialogResult = (frm.ShowDialog() = System.Windows.Forms.DialogResult.OK)
        frm.Dispose()
        frm = Nothing
        If Not DialogResult Then
            Stop_els4db()
            Me.Close()
            Exit Sub
        End If
        Me.Text = AppTitle

        ' Initialisieren
        Me.frmXX.Text = ""
        Me.frmXX.BackColor = SystemColors.Control
        lblXXDesc.Text = lg(199) & ": "
        txtXXDesc.Text = ""

        lblArea.Text = lg(198) & ": "
        ' Placeholder items; ReadAreaInOutDevices overwrites their texts with "n : description".
        cbArea.Items.Add("1")
        cbArea.Items.Add("2")
        cbArea.Items.Add("3")
        cbArea.Items.Add("4")

        lblDesc.Text = lg(200) & ": "
        txtDesc.Text = ""

        lblInReader.Text = "  " & lg(202) & " :"
        lv1.SmallIcons = Me.imgSmallIcons
        lv1.MultiSelect = True ' True = Select>  1 Item
        With lv1.ColumnHeaders
            .Add(lg(201), CPixelsX(1885))
            .Add(lg(91), CPixelsX(660), HorizontalAlignment.Center)
        End With
        lv1.FitColumnWidth1(1, 1885)

        lblOutReader.Text = "  " & lg(203) & " :"
        lv2.SmallIcons = Me.imgSmallIcons
        lv2.MultiSelect = True ' True = Select>  1 Item
        With lv2.ColumnHeaders
            .Add(lg(201), CPixelsX(1885))
            .Add(lg(91), CPixelsX(660), HorizontalAlignment.Center)
        End With
        lv2.FitColumnWidth1(1, 1885)

        lblFreeReader.Text = "  " & lg(204) & " :"
        lv3.SmallIcons = Me.imgSmallIcons
        lv3.MultiSelect = True ' True = Select>  1 Item
        With lv3.ColumnHeaders
            .Add(lg(201), CPixelsX(1885))
            .Add(lg(91), CPixelsX(660), HorizontalAlignment.Center)
        End With
        lv3.FitColumnWidth1(1, 1885)

        ' The move buttons carry no text and are told apart by tooltips, with 0 and 2 sharing one
        ' text and 1 and 3 another; all start disabled until a list selection enables them.
        For i = 0 To 3
            cmdDevZuo(i).Text = ""
        Next i
        ToolTip1.SetToolTip(cmdDevZuo.Item(0), " " + lg(205) + " ")
        ToolTip1.SetToolTip(cmdDevZuo.Item(1), " " + lg(206) + " ")
        ToolTip1.SetToolTip(cmdDevZuo.Item(2), " " + lg(205) + " ")
        ToolTip1.SetToolTip(cmdDevZuo.Item(3), " " + lg(206) + " ")
        For i = 0 To 3
            cmdDevZuo(i).Enabled = False
        Next i

        frmFrames.Text = ""
        Me.frmAlarm.ForeColor = ColorTranslator.FromOle(&HC00000)
        frmAlarm.Text = " " & lg(215) + " ..."
        Me.frmAlarm.BackColor = SystemColors.Control
        Me.chkAlarmDoubleAccess.Text = lg(216) ' " falsche Bereichstür öffnen"
        Me.chkAlarmTimeOver.Text = lg(217) ' "Aufenthaltsdauer überschritten"
        Me.chkAlarmIfTriggered.Text = lg(218) ' " bei unter/überschreiten der Personenanzahl"
        For i = 0 To 2
            lblTZone(i).Text = ">>> " + lg(165) + ": "
            txtTZone(i).Text = ""
            chkTZInvers(i).Text = lg(219)
        Next i

        Me.frmTime.ForeColor = ColorTranslator.FromOle(&HC00000)
        frmTime.Text = " " & lg(209) + " "
        frmTime.BackColor = SystemColors.Control
        optTime(0).Text = lg(207)
        optTime(1).Text = lg(208)
        lblTime.Text = lg(210) & ": "
        txtTime.Text = "00:00"
        lblTimeInfo.Text = lg(211)

        optTime(1).Checked = True
        
        Me.frmCount.ForeColor = ColorTranslator.FromOle(&HC00000)
        frmCount.Text = " " & lg(212) + " "
        frmCount.BackColor = SystemColors.Control
        lblCount.Text = lg(213) & ": "
        txtCount.Text = ""
        lblCountInfo.Text = lg(214)


        frmButtons.Text = ""
        frmButtons.BackColor = SystemColors.Control
        Me.cmdDel.Text = "&" & lg(221)
        Me.cmdOk.Text = "&" & lg(220)
        Me.cmdShow.Text = "&" & lg(18) + " ..."
        Me.cmdEsc.Text = "&" & lg(223)

        ' Read Einstellungen
        karte = Read_VarConfig("C1", res)
        ' A True res from Read_VarConfig closes the form; empty values fall back to lg texts.
        If res Then
            Me.Close()
            Exit Sub
        End If
        If karte = "" Then karte = lg(171)
        leser = Read_VarConfig("C2", res)
        If res Then
            Me.Close()
            Exit Sub
        End If
        If leser = "" Then leser = lg(2)

        If Not ReadDevices() Then
            Me.Close()
            Exit Sub
        End If
        If Not InsertNewAlarmEvents() Then
            Me.Close()
            Exit Sub
        End If
        ReadAreaInOutDevices()
        ' Moving SelectedIndex from -1 to 0 raises SelectedIndexChanged, which fills the lists and
        ' fields for area 1.
        cbArea.SelectedIndex = 0
        ' The help file depends on xLG_PG; AppHelpFile stays empty when the file is missing, and
        ' then F1 does nothing.
        If xLG_PG = 1 Then
            xhelp = AppDir & "areacfg-gr.chm"
        Else
            xhelp = AppDir & "areacfg-uk.chm" ' Compiled Help Manual
        End If
        AppHelpFile = ""
        If FileExists(xhelp, False) Then AppHelpFile = xhelp
    End Sub

    ''' <summary>
    ''' Cancels closing while busy. Otherwise it clears the lists, unloads the find forms,
    ''' disconnects the user and stops the database. If a save or delete ran and the line program's
    ''' window is open, it tells the user to restart it.
    ''' </summary>
    Private Sub areaconfigF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Überprüfen ob noch findlvF active ist
        If xMousePointer > 0 Then
            Beep()
            eventArgs.Cancel = True
            Exit Sub
        End If

        lv1.Clear(True)
        Call UnloadFindForm(f1)
        lv2.Clear(True)
        Call UnloadFindForm(f2)
        lv3.Clear(True)
        Call UnloadFindForm(f3)

        DisconnectUser()
        Stop_els4db()
        ' ++++++++++++++++++++++++++++++++++
        ' Wenn Parameter geändert, dann LineX neustarten
        If StopStartLineInfo Then
            If LineXActive() Then
                Dim xmsg As String
                Dim xWinTitel As String = ELS4_LINE_TITLE & xLineNr
                xmsg = USINGX.using1S(lg(231), xWinTitel) & "!"
                Dim xwidth As Integer = TextWidth(lv1, xmsg)
                Dim xchar As String
                ' The rule line starts at 60 underscores and grows until it is at least as wide as
                ' the message in lv1's font, then gets ten spaces, so the message sits between two
                ' lines of about its own width.
                xchar = StringS("_", 60)
                Do While TextWidth(lv1, xchar) < xwidth
                    xchar = xchar & "_"
                Loop
                xchar = xchar & Space(10)
                MsgBox(xchar & vbNewLine & vbNewLine & xmsg & vbNewLine & xchar, MsgBoxStyle.Information)
            End If
        End If
    End Sub

    Private Sub areaconfigF_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub

    ''' <summary>
    ''' Index 0 is the no-limit option: the time-over alarm and the time box are disabled and
    ''' cleared, and the box shows a marker text that cmdOk does not read, since it uses txtTime
    ''' only for index 1. Index 1 restores the alarm and the time from their Tags. Only the option
    ''' becoming checked acts, so each switch is handled once rather than for both buttons;
    ''' afterwards the time-over zone field is brought in line with the alarm.
    ''' </summary>
    Private Sub optTime_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optTime.CheckedChanged
        Dim optTimeItem As System.Windows.Forms.RadioButton = CType(eventSender, System.Windows.Forms.RadioButton)
        Dim Index As Short = optTime.GetIndex(CType(eventSender, System.Windows.Forms.RadioButton))
        If optTimeItem.Checked Then
            If Index = 0 Then
                chkAlarmTimeOver.Enabled = False
                chkAlarmTimeOver.CheckState = CheckState.Unchecked
                txtTime.Enabled = False
                txtTime.Text = "00:00  '@" ' optTime_0 = "nicht concolidieren"
            Else
                chkAlarmTimeOver.Enabled = True
                If chkAlarmTimeOver.Tag = "1" Then
                    chkAlarmTimeOver.CheckState = CheckState.Checked
                Else
                    chkAlarmTimeOver.CheckState = CheckState.Unchecked
                End If
                txtTime.Enabled = True
                txtTime.Text = txtTime.Tag
            End If
            chkAlarmTimeOver_CheckStateChanged(Me.chkAlarmTimeOver, New System.EventArgs())
        End If
    End Sub


    ''' <summary>
    ''' Lets through backspace, minus, digits, "&lt;" and "&gt;", which covers counts such as "-1",
    ''' "&lt;5" and "&gt;12"; any other key is cancelled by setting KeyAscii to 0. Order and
    ''' repetition of these characters are not checked here; cmdOk validates the value.
    ''' </summary>
    Private Sub txtCount_KeyPressX(ByRef KeyAscii As Integer) Handles txtCount.KeyPressX
        ' numeric inputs ok.
        Const BACKSPACE As Integer = 8, MINUS As Integer = 45
        Const Key_0 As Integer = 48, Key_9 As Integer = 57
        Const KEY_LT As Integer = 60, KEY_GT As Integer = 62
        Select Case KeyAscii
            Case BACKSPACE : Case MINUS
            Case Key_0 To Key_9
            Case KEY_LT : Case KEY_GT
            Case Else : Beep() : KeyAscii = 0
        End Select
    End Sub

    ''' <summary>
    ''' Only digits and backspace reach the box, so a zone cannot be typed as negative; inversion
    ''' comes only from chkTZInvers.
    ''' </summary>
    Private Sub txtTZone_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTZone.KeyPress
        Dim Index As Short = txtTZone.GetIndex(CType(sender, System.Windows.Forms.TextBox))
        Select Case Asc(e.KeyChar)
            Case 8
                ' Backspace
            Case 48 To 57
                ' keep
            Case Else
                Beep()
                e.Handled = True
        End Select
    End Sub

End Class
