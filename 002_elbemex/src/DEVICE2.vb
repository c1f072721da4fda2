Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility.VB6
Imports skctrl4
Imports skwcomm4
Imports hli2odbc4
Module DEVICE2
    '--------------------------------------------------------------------------------------
    '
    '   Typen für Bereiche
    '
    '--------------------------------------------------------------------------------------
    Private Enum alStatEnum
        ''' <summary>
        ''' Each value picks a two-letter status code in the remote host messages. In format 1,
        ''' Send_RemoteHostSX uses DZ, DA, ZA, TA, TZ, LZ and LA, and Send_RemoteHostDX uses OF and
        ''' ON. In format 2, Send_RemoteHostSX uses T+, T-, P+, P-, P0 and A?, and alStammReset and
        ''' alHostAlive are handled only there; any other value makes the sender return without
        ''' sending.
        ''' </summary>
        alDoubleAccess = 1
        alDoubleExit = 2
        alTimeOver = 3
        alTriggerOn = 4
        alTriggerOff = 5
        alDeviceOffline = 6
        alDeviceOnline = 7
        alStammEntry = 8
        alStammExit = 9
        alStammReset = 10
        alHostAlive = 11
    End Enum
    ''' <summary>
    ''' One configured alarm receiver. An empty rIPAddr means nothing is configured, and every
    ''' sender checks it before sending. xFormat is 1 for IPFormat_RSL5 and 2 for IPFormat_PCNT, the
    ''' latter accepted only for the IfTriggered host. HostOk matters for format 2 alone:
    ''' Send_RemoteHostSX drops format 2 messages while it is False and stores the result of each
    ''' send in it.
    ''' </summary>
    Private Structure RemoteHostType
        Dim rIPAddr As String
        Dim rPort As Integer
        Dim xFormat As Integer
        Dim HostOk As Boolean
    End Structure
    ''' <summary>
    ''' KEY_UPDATE and KEY_INSERT are put into the find form's Tag by Find_lv to tell a repeated
    ''' search from a new one.
    ''' </summary>
    Public Const KEY_UPDATE As String = "update"
    Public Const KEY_INSERT As String = "insert"
    Public Const KEY_NOTHING As String = "Key_nothing"
    Public Const KEY_CANCEL As String = "cancel"
    's. online1
    Public Const INISEC_AREA_XX As String = "AREA_XX"
    ''' <summary>
    ''' Area sections are named AREA_ followed by str0 of the area number with width 2, for areas 1
    ''' to 4; the AREA_XX section holds only the main description, which switches area control on.
    ''' </summary>
    Public Const INISEC_AREA As String = "AREA_"
    Public Const INI_AreaControlMainDescription As String = "AreaControlMainDescription"
    Public Const INI_AreaDescription As String = "AreaDescription"
    ''' <summary>
    ''' An AreaDescription equal to this marker leaves that area slot unused, exactly like a missing
    ''' description.
    ''' </summary>
    Public Const INIENTRY_NOAREA As String = "+++"
    Public Const INI_InDeviceID As String = "InDeviceID"
    Public Const INI_OutDeviceID As String = "OutDeviceID"
    Public Const INI_TimeDuration As String = "TimeDuration"
    Public Const INI_TriggerPersons As String = "TriggerPersons"
    Public Const INI_AlarmDoubleAccess As String = "AlarmDoubleAccess"
    Public Const INI_AlarmTimeOver As String = "AlarmTimeOver"
    Public Const INI_AlarmIfTriggered As String = "AlarmIfTriggered"
    Public Const INI_AlarmDoubleAccessTZone As String = "AlarmDoubleAccessTZone"
    Public Const INI_AlarmTimeOverTZone As String = "AlarmTimeOverTZone"
    Public Const INI_AlarmIfTriggeredTZone As String = "AlarmIfTriggeredTZone"
    ''' <summary>
    ''' The four remote host entries use the form address:port:format, as in the sample inside
    ''' CheckForAreaInOutDevices; anything not split into exactly three parts is reported as an INI
    ''' error.
    ''' </summary>
    Private Const INI_AlarmDoubleAccessRemoteHost As String = "AlarmDoubleAccessRemoteHost"
    Private Const INI_AlarmTimeOverRemoteHost As String = "AlarmTimeOverRemoteHost"
    Private Const INI_AlarmIfTriggeredRemoteHost As String = "AlarmIfTriggeredRemoteHost"
    Private Const INI_AlarmNoConnectionRemoteHost As String = "AlarmNoConnectionRemoteHost"
    Private Const IPFormat_RSL5 As String = "RSL5"
    Private Const IPFormat_PCNT As String = "PCNT"
    '-----------------------------------------------------------------------------------------
    '
    '   Liste aller aktiven Bereiche (AREA)
    '
    '-----------------------------------------------------------------------------------------
    Public AreaCtrl_AreaCount As Integer
    ''' <summary>
    ''' The arrays are declared with upper bound 4, so area numbers 1 to 4 index them directly and
    ''' index 0 stays unused. AreaCtrl_Minutes holds the overstay limit in minutes, with 0 for an
    ''' area whose TimeDuration is -2 (no limit).
    ''' </summary>
    Public AreaCtrl_AreaDesc(4) As String
    Public AreaCtrl_Minutes(4) As Integer
    ''' <summary>
    ''' A threshold below 0 switches the person-count trigger off for the area. The three TZone
    ''' arrays hold time zone numbers for Check_TimezoneActive, where 0 means no time restriction.
    ''' </summary>
    Public AreaCtrl_TriggerPersons(4) As Integer
    Public AreaCtrl_DoubleAccessTZone(4) As Integer
    Public AreaCtrl_TimeOverTZone(4) As Integer
    Public AreaCtrl_IfTriggeredTZone(4) As Integer
    '
    Public AreaCtrl_DoubleAccess(4) As Boolean
    Public AreaCtrl_TimeOver(4) As Boolean
    Public AreaCtrl_IfTriggered(4) As Boolean
    ''' <summary>
    ''' 0 fires when the count equals AreaCtrl_TriggerPersons, 1 when it is below it (INI prefix
    ''' "&lt;"), and 2 when it is above it (INI prefix "&gt;").
    ''' </summary>
    Public AreaCtrl_TriggerMode(4) As Byte
    '
    Private AreaCtrl_DoubleAccessRemoteHost(4) As RemoteHostType
    Private AreaCtrl_TimeOverRemoteHost(4) As RemoteHostType
    Private AreaCtrl_IfTriggeredRemoteHost(4) As RemoteHostType
    Private AreaCtrl_NoConnectionRemoteHost(4) As RemoteHostType
    '
    Public AreaCtrl_ReaderList(4) As String
    Private AreaCtrl_ReaderListAll As String
    ''' <summary>
    ''' Persons currently counted as inside each area; it is mirrored into status bar item 2 + area.
    ''' </summary>
    Private AreaCtrl_TrspCount(4) As Integer
    '-----------------------------------------------------------------------------------------
    '
    '   Meldungen an Remote-Host
    '
    '-----------------------------------------------------------------------------------------
    Public Sub Check_SendNoConnectionRemoteHostDX(EreignisNr As Integer, EreignisInfo As String, ByRef xdev As CONFIG.DeviceType)
        ' Event 257 is sent as alDeviceOffline and event 258 as alDeviceOnline; all other event
        ' numbers are ignored.
        If Not (EreignisNr = 257 Or EreignisNr = 258) Then Exit Sub
        ' Events whose info text contains either of the two bracketed NetManager markers are not
        ' forwarded.
        If InStr(1, EreignisInfo, "[DOM NetManager]", CompareMethod.Text) > 0 Then Exit Sub
        If InStr(1, EreignisInfo, "[DOM RF NetManager]", CompareMethod.Text) > 0 Then Exit Sub
        '
        For i As Integer = 1 To AreaCtrl_AreaCount
            ' The device is relevant when it is an in reader or an out reader of the area; one
            ' message is sent per such area.
            If xdev.eingang(i) = True Or xdev.ausgang(i) = True Then
                If AreaCtrl_NoConnectionRemoteHost(i).rIPAddr <> "" Then
                    If EreignisNr = 257 Then
                        Send_RemoteHostDX(i, alStatEnum.alDeviceOffline, xdev.DeviceDesc, AreaCtrl_NoConnectionRemoteHost(i))
                    Else
                        Send_RemoteHostDX(i, alStatEnum.alDeviceOnline, xdev.DeviceDesc, AreaCtrl_NoConnectionRemoteHost(i))
                    End If
                End If

            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds a format 1 message about a device (not a person) and sends it to the given host. Any
    ''' other format is dropped silently, as is any status other than offline or online.
    ''' </summary>
    Private Sub Send_RemoteHostDX(xarea As Integer, alStat As alStatEnum, DeviceDesc As String, ByRef RemoteHost As RemoteHostType)
        Dim xEreignis As String
        Dim xEventValues As String
        Dim xEventValues_a As String
        Dim xDatum As String
        Dim xLeser As String
        Dim xLine As String
        Dim xStat As String
        Dim xDevice As CONFIG.DeviceType
        Dim xres As Boolean
        Dim xAnz As Integer
        Dim xErrMsg As String
        Dim xStat1 As String
        '
        xDevice = New CONFIG.DeviceType
        xDevice.Initialize()
        '
        xErrMsg = ""
        '
        Select Case RemoteHost.xFormat
            Case 1
                ' The B field is the area number through str0 with width 2, and the D field joins
                ' DateToLong with TimeToLong through str0 with width 6. The N field is the device
                ' description, cut to 40 characters.
                xEreignis = str0(xarea, 2)
                xDatum = CStr(DateToLong()) & str0(TimeToLong(), 6)
                xLeser = DeviceDesc
                If Len(xLeser) > 40 Then
                    xStat1 = Mid(xLeser, 1, 40)
                    xLeser = xStat1
                End If
                If alStat = alStatEnum.alDeviceOffline Then
                    xStat = "OF"
                ElseIf alStat = alStatEnum.alDeviceOnline Then
                    xStat = "ON"
                Else
                    Exit Sub
                End If
                xLine = str0(xLineNr, 2)
                ' The message starts with "@FFFF!". The four F characters are only a placeholder
                ' for the length, which is written over them once the full text is known.
                xEventValues = "@FFFF!" & xStat & ":L" & xLine & ":B" & xEreignis & ":D" & xDatum & ":N" & xLeser & ";"
                ' The length counts everything after "@FFFF", that is from "!" through the closing
                ' ";". For example, a 60-character message gets the value 55.
                xAnz = Len(xEventValues) - 5
                xEventValues_a = hex0(xAnz, 4)
                ' The Mid statement overwrites characters 2 to 5 in place and never changes the
                ' string length, so hex0 is asked for exactly four characters.
                Mid(xEventValues, 2, 4) = xEventValues_a
                '
                'Devices schicken
                xDevice.DeviceDesc = RemoteHost.rIPAddr
                xDevice.DeviceTyp.Value = StringS(UCase("f"), 2)
                xDevice.DeviceSNr.Value = StringS(UCase("f"), 8)
                xDevice.IP_Adresse = RemoteHost.rIPAddr
                xDevice.Port = CStr(RemoteHost.rPort)
                '
                xEventValues_a = StrHexAscii(xEventValues)
                dalbevio.Set_EpromAddr(Len(xEventValues_a) \ 2, -1)
                dalbevio.Set_EpromHexBuf(xEventValues_a)
                xres = Send_DalbeVio(xDevice, ">", -1, 3, xErrMsg, True)
                ' A failed send is logged once with lg(145), the message text and host:port; there
                ' is no retry.
                If xres = False Then
                    xErrMsg = lg(145) & ": " & xEventValues & " -> " & RemoteHost.rIPAddr & ":" & CStr(RemoteHost.rPort)
                    onlineF.AddToText(xErrMsg, 12, False, True)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Builds and sends a person- or area-related message in format 1 or format 2. The send at the
    ''' end is shared by both formats, and its result is kept in HostOk, which gates later format 2
    ''' messages.
    ''' </summary>
    Private Sub Send_RemoteHostSX(xarea As Integer, alStat As alStatEnum, StammNr As Integer, ByRef RemoteHost As RemoteHostType, Optional erDatum As String = "")
        Dim xEreignis As String
        Dim xStammNr As String
        Dim xEventValues As String
        Dim xEventValues_a As String
        Dim xTrspCount As String
        Dim xDatum As String
        Dim xLeser As String
        Dim xLine As String
        Dim xLeserKN As String
        Dim xStat As String
        Dim xDevice As CONFIG.DeviceType
        Dim xres As Boolean
        Dim xAnz As Integer
        Dim xErrMsg As String
        Dim xH As Boolean
        Dim xStat1 As String
        '
        xDevice = New CONFIG.DeviceType
        xDevice.Initialize()
        '
        xLeserKN = ""
        xErrMsg = ""

        Select Case RemoteHost.xFormat
            Case 1
                xEreignis = str0(xarea, 2)
                xDatum = CStr(DateToLong()) & str0(TimeToLong(), 6)
                ' Get_NameVorname reports through xH; when it is set, nothing is sent.
                xLeser = Get_NameVorname(StammNr, xH)
                If xH Then Exit Sub
                If Len(xLeser) > 40 Then
                    xStat1 = Mid(xLeser, 1, 40)
                    xLeser = xStat1
                End If
                If alStat = alStatEnum.alDoubleAccess Then
                    xStat = "DZ"
                ElseIf alStat = alStatEnum.alDoubleExit Then
                    xStat = "DA"
                ElseIf alStat = alStatEnum.alTimeOver Then
                    xStat = "ZA"
                ElseIf alStat = alStatEnum.alTriggerOn Then
                    xStat = "TA"
                ElseIf alStat = alStatEnum.alTriggerOff Then
                    xStat = "TZ"
                ElseIf alStat = alStatEnum.alStammEntry Then
                    xStat = "LZ"
                ElseIf alStat = alStatEnum.alStammExit Then
                    xStat = "LA"
                Else
                    Exit Sub
                End If
                xLine = str0(xLineNr, 2)
                xEventValues = "@FFFF!" & xStat & ":L" & xLine & ":B" & xEreignis & ":D" & xDatum & ":N" & xLeser & ";"
                xAnz = Len(xEventValues) - 5
                xEventValues_a = hex0(xAnz, 4)
                Mid(xEventValues, 2, 4) = xEventValues_a
            Case 2
                ' While the area's IfTriggered host is marked as not reachable, format 2 messages
                ' are dropped. Check_StammAreaDuration sets the flag again when it resets and
                ' rebuilds the remote counter.
                If AreaCtrl_IfTriggeredRemoteHost(xarea).HostOk = False Then Exit Sub
                'System Trigger change (rInfo with event)
                xEreignis = str0(xarea, 2)
                ' A 19-character erDatum in the form "yyyy-mm-dd hh:mm:ss" is cut down to the 14
                ' digits yyyymmddhhmmss by taking the digit groups around the separators. Only the
                ' counter replay in Check_StammAreaDuration passes a date; all other calls use the
                ' current date and time.
                If Len(erDatum) = 19 Then
                    xDatum = Mid(erDatum, 1, 4) & Mid(erDatum, 6, 2) & Mid(erDatum, 9, 2)
                    xDatum = xDatum & Mid(erDatum, 12, 2) & Mid(erDatum, 15, 2) & Mid(erDatum, 18, 2)
                Else
                    xDatum = CStr(DateToLong()) & str0(TimeToLong(), 6)
                End If
                ' A real person supplies name and card number through Get_NameVornameKarte. Calls
                ' with StammNr 0 (reset, alive check, trigger without a person) use the area
                ' description and leave the K field empty.
                If StammNr > 0 Then
                    xLeser = Get_NameVornameKarte(StammNr, xLeserKN, xH)
                    If xH Then Exit Sub
                Else
                    xLeser = AreaCtrl_AreaDesc(xarea)
                    xLeserKN = ""
                End If
                ' Format 2 allows 60 characters in the N field, against 40 in format 1.
                If Len(xLeser) > 60 Then
                    xStat1 = Mid(xLeser, 1, 60)
                    xLeser = xStat1
                End If
                ' The Z field carries the current area counter through str0 with width 5. P0
                ' forces it to 0, because the reset is sent before the counter is rebuilt on the
                ' remote side.
                xTrspCount = str0(AreaCtrl_TrspCount(xarea), 5)
                If alStat = alStatEnum.alTriggerOn Then
                    xStat = "T+"
                ElseIf alStat = alStatEnum.alTriggerOff Then
                    xStat = "T-"
                ElseIf alStat = alStatEnum.alStammEntry Then
                    xStat = "P+"
                ElseIf alStat = alStatEnum.alStammExit Then
                    xStat = "P-"
                ElseIf alStat = alStatEnum.alStammReset Then
                    xStat = "P0"
                    xTrspCount = str0(0, 5)
                ElseIf alStat = alStatEnum.alHostAlive Then
                    xStat = "A?"
                Else
                    Exit Sub
                End If
                xLine = str0(xLineNr, 2)
                xStammNr = str0(StammNr, 6)
                ' Format 2 adds the count (Z), the person number through str0 with width 6 (S) and
                ' the card text (K) between the date and the name.
                xEventValues = "@FFFF!" & xStat & ":L" & xLine & ":B" & xEreignis & ":D" & xDatum _
                & ":Z" & xTrspCount & ":S" & xStammNr & ":K" & xLeserKN & ":N" & xLeser & ";"
                xAnz = Len(xEventValues) - 5
                xEventValues_a = hex0(xAnz, 4)
                Mid(xEventValues, 2, 4) = xEventValues_a
            Case Else
                Exit Sub
        End Select

        'Devices schicken
        xDevice.DeviceDesc = RemoteHost.rIPAddr
        xDevice.DeviceTyp.Value = StringS(UCase("f"), 2)
        xDevice.DeviceSNr.Value = StringS(UCase("f"), 8)
        xDevice.IP_Adresse = RemoteHost.rIPAddr
        xDevice.Port = CStr(RemoteHost.rPort)
        '
        xEventValues_a = StrHexAscii(xEventValues)
        dalbevio.Set_EpromAddr(Len(xEventValues_a) \ 2, -1)
        dalbevio.Set_EpromHexBuf(xEventValues_a)
        xres = Send_DalbeVio(xDevice, ">", -1, 3, xErrMsg, True)
        ' The outcome is stored in the area's IfTriggered host entry, whichever host was passed
        ' in; this is the flag the format 2 gate reads. So after one failed send, format 2
        ' messages for that area stay suspended until the flag is set again.
        AreaCtrl_IfTriggeredRemoteHost(xarea).HostOk = xres
        If xres = False Then
            ' Only format 1 failures are logged; format 2 failures show up only through HostOk.
            If RemoteHost.xFormat = 1 Then
                xErrMsg = lg(145) & ": " & xEventValues & " -> " & RemoteHost.rIPAddr & ":" & CStr(RemoteHost.rPort)
                onlineF.AddToText(xErrMsg, 12, False, True)
            End If
        End If
        '
    End Sub
    '-----------------------------------------------------------------------------------------
    '
    '   XSetFocus
    '
    '-----------------------------------------------------------------------------------------
    Public Sub xSetFocus(ctrl As Control)
        ' Errors from Focus, for example on a hidden or disabled control, are swallowed, so
        ' callers can use this without checks.
        On Error GoTo xxerr
        ctrl.Focus()
xxout:
        Exit Sub
xxerr:
        Resume xxout
    End Sub
    '-----------------------------------------------------------------------------------------
    '
    '   VB Find SUCHFUNKTION
    '
    '-----------------------------------------------------------------------------------------
    Public Sub UnloadFindForm(f As findlvF)
        ' Does nothing when no find form exists yet.
        If f IsNot Nothing Then
            f.Unload()
            f = Nothing
        End If
    End Sub
    '-----------------------------------------------------------------------------------------
    '
    '   VB Find SUCHFUNKTION
    '
    '-----------------------------------------------------------------------------------------
    Public findF_Active As Boolean
    ''' <summary>
    ''' Opens the list view search dialog, or repeats the last search when FindNext is set, using
    ''' one find form per caller kept in fx.
    ''' </summary>
    Public Sub Find_lv(f As Form, ByRef fx As findlvF, lvX As ctrl_lv, ByRef FindNext As Boolean)
        Dim eActivated As Boolean
        ' The form is created lazily and placed under the list view: the form's Left plus the
        ' list's Left, and 44 below the list's bottom edge. FindNext is forced False here, so a
        ' new form opens the dialog first.
        If fx Is Nothing Then
            fx = New findlvF
            '...set lv
            fx.Set_ListView(lvX)
            fx.Set_ParentData(f.Left + lvX.Left, f.Top + lvX.Top + lvX.Height + 44, f.Text)
            FindNext = False
        End If
        ' A repeat search runs cmdSearchX directly with the KEY_UPDATE tag and shows no dialog.
        If FindNext Then
            fx.Tag = KEY_UPDATE
            fx.cmdSearchX()
        Else
            findF_Active = True 'Eintragbar / Focus kann nicht auf Ereignisfeld gesetzt werden.!
            '...insert
            If lvX.DisableBackColorAutoSet = False Then
                lvX.DisableBackColorAutoSet = True
                eActivated = True
            End If
            fx.Tag = KEY_INSERT
            ' ShowDialog blocks until the search form closes, so the flags after it are reset only
            ' then.
            fx.ShowDialog()
            If eActivated Then
                lvX.DisableBackColorAutoSet = False
            End If
            findF_Active = False
        End If
    End Sub
    '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Public Function Get_LongDate() As String
        ' If Format raises an error, nothing is assigned to the result.
        On Error Resume Next
        Get_LongDate = Format(Today, "Long Date")
        On Error GoTo 0
    End Function
    '-----------------------------------------------------------------------------------------
    '
    '   Sekunden + Minuten berechnen
    '
    '-----------------------------------------------------------------------------------------
    Public Function SelectSecondsToNow(ByVal d As String) As Integer
        ' The difference is taken against the database's current time (first 19 characters of
        ' XDtDb), so it is positive when d lies in the past.
        Dim DatFrom As String
        Dim n As Integer
        '
        DatFrom = Mid(WSQLLINE.XDtDb(False), 1, 19)
        n = SelectSecondsToSeconds(d, DatFrom)
        SelectSecondsToNow = n
    End Function
    ''' <summary>
    ''' Minutes from d to the database's current time; positive for past values.
    ''' </summary>
    Public Function SelectMinutesToNow(ByVal d As String) As Integer
        Dim DatFrom As String
        Dim n As Integer
        '
        DatFrom = Mid(WSQLLINE.XDtDb(False), 1, 19)
        n = SelectMinutesToMinutes(d, DatFrom)
        SelectMinutesToNow = n
    End Function
    '
    Public Function SelectMinutesToHour2(ByVal d As String) As Integer
        Dim HhMi As String
        Dim n As Integer
        '
        HhMi = DateToDB() & " 02:00:00"
        n = SelectMinutesToMinutes(d, HhMi)
        SelectMinutesToHour2 = n
    End Function
    '
    Public Function SelectSecondsToSeconds(ByVal d1 As String, ByVal d2 As String) As Integer
        Dim cmd As String
        Dim n As Integer
        Dim hasFROM As String
        Dim ormsg As Boolean
        '
        hasFROM = ""
        If USE_MSSQL Then
            cmd = using2S("datediff(second, convert(datetime,'#',120), convert(datetime,'#',120))", d1, d2)
        ElseIf USE_FBSQL Then
            ' In Firebird, subtracting two timestamps gives days, so the result is scaled by
            ' 1440×60. It is negated because d1 − d2 is computed. rdb$database is the one-row
            ' table a Firebird scalar select needs as FROM.
            hasFROM = "rdb$database"
            cmd = using2S("-cast(((cast('#' as timestamp) - cast('#' as timestamp)) * 1440 * 60) as integer)", d1, d2)
        Else
            cmd = using2S("seconds('#','#')", d1, d2)
        End If
        n = Get_Result(hasFROM, cmd, "", ormsg)
        SelectSecondsToSeconds = n
    End Function
    '
    Public Function SelectMinutesToMinutes(ByVal d1 As String, ByVal d2 As String) As Integer
        Dim cmd As String
        Dim n As Integer
        Dim hasFROM As String
        Dim ormsg As Boolean
        '
        hasFROM = ""
        If USE_MSSQL Then
            cmd = using2S("datediff(minute, convert(datetime,'#',120), convert(datetime,'#',120))", d1, d2)
        ElseIf USE_FBSQL Then
            hasFROM = "rdb$database"
            ' Days times 1440 give minutes; the minus sign turns d1 − d2 into d2 − d1.
            cmd = using2S("-cast(((cast('#' as timestamp) - cast('#' as timestamp)) * 1440) as integer)", d1, d2)
        Else
            cmd = using2S("minutes('#','#')", d1, d2)
        End If
        n = Get_Result(hasFROM, cmd, "", ormsg)
        SelectMinutesToMinutes = n
    End Function
    '-----------------------------------------------------------------------------------------
    '
    '   IniFile Fehler anzeige
    '
    '-----------------------------------------------------------------------------------------
    Public Sub DisplayIniFileError(ByVal Inifile As String, _
                                   ByVal xSection As String, ByVal xItem As String, _
                                   ByVal xItemIs As String)

        Dim x As String
        Dim xx As String

        x = using1S(lg(148), Inifile)
        onlineF.AddToText(x, 4, False, False)
        If xItemIs = "" Then
            x = vbTab & using2S(lg(149), xItem, xSection)
        Else
            xx = xItem & "=" & xItemIs
            If xLG_PG = 1 Then
                x = vbTab & using2S("Eintrag: '#' im Abschnitt: '[#]' ist nicht ok.!", xx, xSection)
            Else
                x = vbTab & using2S("Item: '#' in section: '[#]' not ok.!", xx, xSection)
            End If
        End If
        onlineF.AddToText(x, 12, False, False)
    End Sub
    '-----------------------------------------------------------------------------------------
    '
    '   LST Datei aufbereiten
    '
    '-----------------------------------------------------------------------------------------
    Public ShowAreaTrspListIdx As Integer
    ''' <summary>
    ''' Writes the list of persons inside an area to a text file and opens it in Notepad.
    ''' </summary>
    Public Sub ShowAreaTrspList(xarea As Integer)
        Dim XF As Integer
        Dim LFILE As String
        Dim xdummy As String
        Dim xHhMi As String
        '
        LFILE = AppDir & using1I("AUFENTHALT#.TXT", xarea)
        On Error GoTo xxerr1
        '
        XF = FreeFile()
        FileOpen(XF, LFILE, OpenMode.Output)
        PrintLine(XF, "  " & StringS("-", 75))
        PrintLine(XF, "  " & onlineF.Text)
        PrintLine(XF, "  " & Get_LongDate() & " - " & lg(177) & ": " & Mid(TimeString, 1, 5))
        PrintLine(XF, "  " & StringS("-", 75))
        ' Print leaves the line open, so an area with a limit gets " (hm60 of the limit)"
        ' appended; without a limit only the line break follows.
        Print(XF, "  " & lg(198) & ": " & AreaCtrl_AreaDesc(xarea))
        If AreaCtrl_Minutes(xarea) <> 0 Then
            xHhMi = hm60(AreaCtrl_Minutes(xarea))
            PrintLine(XF, " (" & xHhMi & ")")
        Else
            Print(XF, vbCrLf)
        End If
        PrintLine(XF, "  " & StringS("-", 75))

        ' Besides printing, this also recounts AreaCtrl_TrspCount for the area and evaluates its
        ' trigger.
        Print_StammAreaTrsp(XF, xarea)

        PrintLine(XF, "  " & StringS("-", 75))
        FileClose(XF)
        ' Notepad errors get their own handler and message; the file is already closed at this
        ' point.
        On Error GoTo xxerr2
        ' Shell with Wait True and a timeout of 1000 waits at most one second for Notepad before
        ' returning.
        Shell("Notepad.exe " & LFILE, AppWinStyle.NormalFocus, True, 1000)
xxout:
        Exit Sub
xxerr1:
        ' XF is still 0 when the error occurs before FreeFile, and then there is nothing to close.
        If XF <> 0 Then FileClose(XF)
        xdummy = LFILE & vbCrLf & vbCrLf & lg(145) & ": " & CStr(Err.Number) & vbCrLf & Err.Description
        MsgBox1(xdummy, MsgBoxStyle.Exclamation)
        Resume xxout
xxerr2:
        xdummy = using2S(lg(4), CStr(Err.Number), "Notepad.exe") & vbCrLf
        xdummy = xdummy & "(" & Err.Description & ")"
        MsgBox1(xdummy, MsgBoxStyle.Exclamation)
        Resume xxout
    End Sub
    ''' <summary>
    ''' Prints one line per person inside the area (time, card name, time spent) and recounts the
    ''' area counter on the way.
    ''' </summary>
    Private Sub Print_StammAreaTrsp(XF As Integer, xarea As Integer)
        Dim xdate As String
        Dim dH As Integer
        Dim dM As Integer
        Dim dH1 As Integer
        Dim dSecs As Integer
        Dim dMins2 As Integer
        Dim Msg As String
        Dim TrspZeit As String
        Dim LastWasEntry As Boolean
        Dim LastWasExit As Boolean
        Dim LetzteAenderung_am As String
        Dim r As Boolean
        Dim oErr As Boolean
        Dim Cnt As Integer
        Dim xsql As String
        Dim xValues(,) As String
        Dim RowC, FldC As Integer
        Dim iRow As Integer
        Dim NoMoreRows As Boolean
        Dim KdT As Integer
        Dim StammNr2 As Integer
        Dim xName As New FixedLengthString(46)
        '
        xsql = "quadalin.Stamm_OtherData"
        LetzteAenderung_am = "StammNr,STOD_I2,STOD_T1,STOD_C2"
        xdate = using1I("where (STOD_I1=#)", xarea)
        ' A row counts as inside when STOD_I2 is positive (entered with a limit in minutes) or -2
        ' (entered without a limit, or the overstay alarm is already raised); -1 rows are exits
        ' and are left out.
        xdate = xdate & " and ((STOD_I2 >0) or (STOD_I2 = -2))"
        xdate = xdate & " and (STOD_C1 in (" & AreaCtrl_ReaderList(xarea) & "))"
        Msg = "order by STOD_T1,STOD_C2"
        '
        Cnt = Get_Count(xsql, xdate, 0, oErr)
        ' On a count error the counter stays as it was, but the status bar item is still rewritten
        ' below.
        If oErr = False Then
            AreaCtrl_TrspCount(xarea) = 0
            If Cnt <> 0 Then
                FldC = 4
                ' ReDim with (Cnt, FldC) gives rows 1..Cnt and columns 1..FldC for
                ' ReadXRowsXFields; index 0 is not read by the loop.
                ReDim xValues(Cnt, FldC)
                r = ReadXRowsXFields(xsql, LetzteAenderung_am, xdate, Msg, FldC, Cnt, xValues, 100, oErr, RowC, NoMoreRows, 0)
                If r = False Then GoTo xxout
                '
                For iRow = 1 To RowC
                    KdT = valI(xValues(iRow, 1))
                    StammNr2 = valI(xValues(iRow, 2))
                    TrspZeit = Mid(xValues(iRow, 3), 1, 19)
                    ' STOD_C2 holds '2A' or '2B' for entries made in hour 02 of the October switch
                    ' day, written by InsertOrUpdateAreaControl, and tells the first pass of that
                    ' hour from the repeated one.
                    LastWasEntry = xValues(iRow, 4) = "2A"
                    LastWasExit = xValues(iRow, 4) = "2B"
                    incrI(AreaCtrl_TrspCount(xarea), 1)
                    xName.Value = Get_KartenName(KdT)
                    xdate = DateTimeDbToGr(TrspZeit, False)
                    Print(XF, "  " & xdate & " - " & xName.Value & " -")
                    '
                    dSecs = SelectMinutesToNow(TrspZeit)
                    '
                    Msg = ""
                    If HandleSummerTime Then
                        ' On the March switch day, once summer time is active, an entry made
                        ' before 02:00 shows an extra hour of wall clock time. For example, entry
                        ' at 01:30 and now 03:10 gives 100, corrected to 40.
                        If LastSundayInMarch Then
                            If SummertimeSwitchedOn = False Then
                                ' If the switch has not been seen yet, a current hour above 2 is
                                ' taken as proof that it already happened.
                                dH1 = valI(Mid(TimeString, 1, 2))
                                SummertimeSwitchedOn = dH1 > 2
                            End If
                            dMins2 = SelectMinutesToHour2(TrspZeit)
                            If dMins2 > 0 Then
                                If SummertimeSwitchedOn Then
                                    dSecs = dSecs - 60
                                    If xLG_PG = 1 Then
                                        Msg = " <SZ!>"
                                    Else
                                        Msg = " <DST!>"
                                    End If
                                End If
                            End If
                        ElseIf LastSundayInOctober Then
                            If SummertimeSwitchedOff = False Then
                                dH1 = valI(Mid(TimeString, 1, 2))
                                SummertimeSwitchedOff = dH1 > 2
                            End If
                            dMins2 = SelectMinutesToHour2(TrspZeit)
                            If dMins2 > 0 Then
                                If SummertimeSwitchedOff Then
                                    dSecs = dSecs + 60
                                    If xLG_PG = 1 Then
                                        Msg = " <SZ!>"
                                    Else
                                        Msg = " <DST!>"
                                    End If
                                End If
                            ElseIf dMins2 > -60 Then
                                If SummertimeSwitchedOff Then
                                    If LastWasEntry Then
                                        dSecs = dSecs + 60
                                        If xLG_PG = 1 Then
                                            Msg = " <SZ!><2A>"
                                        Else
                                            Msg = " <SZ!><2A>"
                                        End If
                                    ElseIf LastWasExit Then
                                        If xLG_PG = 1 Then
                                            Msg = " <SZ!><2B>"
                                        Else
                                            Msg = " <SZ!><2B>"
                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If
                    ' Hours and minutes of the stay. For example, 135 prints as "  2h:15m", with
                    ' hours padded to three columns by the branches below.
                    dH = dSecs \ 60
                    dM = dSecs Mod 60
                    'Print-Area
                    If dH < 10 Then
                        Print(XF, "  " & CStr(dH))
                    ElseIf dH < 100 Then
                        Print(XF, " " & CStr(dH))
                    Else
                        Print(XF, CStr(dH))
                    End If
                    Print(XF, "h:" & str0(dM, 2) & "m")
                    If Msg <> "" Then
                        Print(XF, Msg)
                    End If
                    ' " <!>" marks a stay at or above the area's limit; areas without a limit get
                    ' no mark.
                    If AreaCtrl_Minutes(xarea) <> 0 Then
                        If dSecs >= AreaCtrl_Minutes(xarea) Then
                            Print(XF, " <!>")
                        End If
                    End If
                    Print(XF, vbCrLf)
                Next
            End If
            '
            'Check bei Count 0
            '
            Check_TriggerPersons(-1, xarea, 0, 0, False)
            '
xxout:
            xValues = Nothing
        End If
        '
        onlineF.stb2.Items(2 + xarea).Text = CStr(AreaCtrl_TrspCount(xarea))
        xValues = Nothing
    End Sub
    '-----------------------------------------------------------------------------------------
    '
    '   Transponder Popup anzeigen
    '
    '-----------------------------------------------------------------------------------------
    Public stammF_Count As Integer
    ''' <summary>
    ''' Opens an alarm window for a person or an area. Positive Minuten values are overstay limits;
    ''' the callers pass -7 for a reached threshold, -8 for a double entry and -9 for a double exit.
    ''' </summary>
    Private Sub StartPopup(StammNr As Integer, xarea As Integer, Minuten As Integer, erDatum As String, StammDesc As String)
        Dim F As Form
        Dim Cnt As Integer
        Dim xmin As String
        Dim xdummy As String
        '
        If stammF_Count > 99 Then
            onlineF.AddToText(StringS("-", 70), 0, False, True)
            If xLG_PG = 1 Then
                xdummy = using2S("FEHLER: Alarmfenster (# - #).!", DateTimeDbToGr(erDatum, False), StammDesc)
                onlineF.AddToText(xdummy, 12, False, True)
                onlineF.AddToText("Mehr als 99 Alarmfenster werden bereits angezeigt.!", 12, False, True)
            Else
                xdummy = using2S("ERROR: Alarm window (# - #).!", DateTimeDbToGr(erDatum, False), StammDesc)
                onlineF.AddToText(xdummy, 12, False, True)
                onlineF.AddToText("More than 99 alarm windows are already displayed.!", 12, False, True)
            End If
            onlineF.AddToText(StringS("-", 70), 0, False, True)
            Exit Sub
        End If
        '
        Cnt = stammF_Count
        F = New stammF
        ' The minutes field is four characters wide either way: "-" plus three characters for
        ' negative codes, four characters otherwise. This keeps the Tag layout fixed: 6 characters
        ' person, 2 area, 4 minutes, then erDatum and the description.
        If Minuten < 0 Then
            xmin = "-" & str0(Math.Abs(Minuten), 3)
        Else
            xmin = str0(Minuten, 4)
        End If
        F.Tag = str0(StammNr, 6) & str0(xarea, 2) & xmin & erDatum & StammDesc
        F.Show()
        '
        Call xTimer3(5 * 1000, 1)
        While stammF_Count = Cnt
            Application.DoEvents()
            If xTimer3(0, 2) Then Exit While
        End While
        '
        Beep()
        Application.DoEvents()
    End Sub
    '-----------------------------------------------------------------------------------------
    '
    '   Auf Ereignis-Historie Schreiben - xDevice
    '
    '-----------------------------------------------------------------------------------------
    Private Function Write_EventX(EreignisNr As Integer, ByRef EreignisInfo As String) As Boolean
        Dim xdevice As CONFIG.DeviceType
        Dim rc As Boolean
        '
        xdevice = New CONFIG.DeviceType
        xdevice.Initialize()
        xdevice.DeviceNr = 0
        xdevice.DeviceTyp.Value = StringS("F", 2)
        xdevice.DeviceSNr.Value = StringS("F", 8)
        xdevice.DeviceDesc = ".........."
        rc = Write_HistoryX(xdevice, EreignisNr, AddHk(EreignisInfo), 0, False, True, "")
        Write_EventX = rc
    End Function
    '-----------------------------------------------------------------------------------------
    '
    '   Auf Ereignis-Historie Schreiben
    '
    '-----------------------------------------------------------------------------------------
    Private Function Write_Event(EreignisNr As Integer, DeviceNr As Integer, _
                                ByVal StammNr As Integer, _
                                ByVal AreaDesc As String, ByVal erDatumXX As String) As Boolean
        Dim StammDesc As String
        Dim STDesc As String
        Dim DeviceIdx As Integer
        Dim rc As Boolean
        Dim H As Boolean
        '
        DeviceIdx = Get_DeviceIndex(DeviceNr)
        ' An unknown device counts as success so callers carry on. A failed name lookup (H set)
        ' leaves the default False, which callers treat as a reason to stop.
        If DeviceIdx = 0 Then
            'Device nicht bekannt. Übergehen
            Return True
        End If
        '
        'Name (Vorname)
        StammDesc = Get_NameVorname(StammNr, H)
        If H Then Exit Function
        '
        'Leername kürzen (bei 40 Zeichen)
        If Len(StammDesc) > 38 Then
            STDesc = Mid(StammDesc, 1, 36) & ".."
            StammDesc = STDesc
        End If
        'Bereichname kürzen (bei 40 Zeichen)
        If Len(AreaDesc) > 38 Then
            STDesc = Mid(AreaDesc, 1, 36) & ".."
        Else
            STDesc = AreaDesc
        End If
        StammDesc = Format2(StammDesc, STDesc)
        StammDesc = AddHk(StammDesc)
        rc = Write_HistoryX(xDevice(DeviceIdx), EreignisNr, StammDesc, StammNr, False, True, erDatumXX)
        Write_Event = rc
    End Function
    '-----------------------------------------------------------------------------------------
    '
    '   Letzten Sonntag in März
    '
    '-----------------------------------------------------------------------------------------
    Public LastSundayInMarch As Boolean
    Public LastSundayInOctober As Boolean
    Public SummertimeSwitchedOn As Boolean
    Public SummertimeSwitchedOff As Boolean
    Public SZInfoMessageDone As Boolean
    '
    Public Function IsLastSundayInMarch() As Boolean
        Dim w As Integer
        Dim msg As String
        Dim d As Integer
        Dim m As Integer
        '
        w = Weekday(Now, FirstDayOfWeek.Monday)
        If w <> 7 Then Exit Function
        msg = DateString
        m = valI(Mid(msg, 1, 2))
        If m <> 3 Then Exit Function
        d = valI(Mid(msg, 4, 2))
        If d < 25 Then Exit Function
        IsLastSundayInMarch = True
    End Function
    ''' <summary>
    ''' Same check for October, which also has 31 days, so a Sunday from day 25 on is the last
    ''' Sunday.
    ''' </summary>
    Public Function IsLastSundayInOctober() As Boolean
        Dim w As Integer
        Dim msg As String
        Dim d As Integer
        Dim m As Integer
        '
        w = Weekday(Now, FirstDayOfWeek.Monday)
        If w <> 7 Then Exit Function
        msg = DateString
        m = valI(Mid(msg, 1, 2))
        If m <> 10 Then Exit Function
        d = valI(Mid(msg, 4, 2))
        If d < 25 Then Exit Function
        IsLastSundayInOctober = True
    End Function
    '-----------------------------------------------------------------------------------------
    '
    '  Short-Array in String umwandeln (bis zum ersten 0-Wert)
    '
    '-----------------------------------------------------------------------------------------
    Public Function ShortArrayToString(ByRef iArray() As Short, ByVal iSize As Integer) As String
        Dim condiByte As Byte
        Dim i As Integer
        Dim resultString As String
        '
        resultString = ""
        For i = 0 To iSize
            If iArray(i) = 0 Then Exit For
            condiByte = valB(CStr(iArray(i)))
            resultString = resultString & Chr(condiByte)
        Next
        ShortArrayToString = resultString
    End Function
    '-----------------------------------------------------------------------------------------
    '
    '   Sommerzeitvariabeln
    '
    '-----------------------------------------------------------------------------------------
    Public HandleSummerTime As Boolean
    '
    Public RunningHour2A As Boolean
    Public RunningHour2B As Boolean
    Public LineStartedInHour2 As Boolean
    '
    '-----------------------------------------------------------------------------------------
    '
    '   Stammeinträge updaten (die 2A Einträge) der ersten Stunde nach dem Sommer-/Winterwechsel
    '
    '-----------------------------------------------------------------------------------------
    Private Function UpdateTodayHour2A() As Boolean
        Dim xdate As String
        Dim xsql As String
        Dim D1 As String
        Dim D2 As String
        Dim oErr As Boolean
        '
        If AreaCtrl_ReaderListAll = "" Then UpdateTodayHour2A = True : Exit Function
        'heutiger Tag ohne Zeit
        xdate = DateToDB()
        '
        xsql = "update quadalin.Stamm_OtherData set STOD_C2='2A'"
        xsql = xsql & " where (STOD_I1 in (1,2,3,4)) and (STOD_I2 >0)"
        D1 = Convert_DateTime(xdate & " 02:00:00")
        D2 = Convert_DateTime(xdate & " 02:59:59")
        xsql = xsql & " and " & using2S("(STOD_T1 between # and #)", D1, D2)
        xsql = xsql & " and (STOD_C1 in (" & AreaCtrl_ReaderListAll & "))"
        '
        UpdateTodayHour2A = SQL_ExecUpdateStatement("quadalin.Stamm_OtherData", _
                                                "", xsql, 100, oErr, "", -1, True)
    End Function
    '-----------------------------------------------------------------------------------------
    '
    '   Stamm Areas and Duration
    '
    '-----------------------------------------------------------------------------------------
    Private Sub Check_PersonsCounterInfo()
        If AreaCtrl_AreaCount = 0 Then
            Exit Sub
        End If
        For xarea As Integer = 1 To AreaCtrl_AreaCount
            If AreaCtrl_IfTriggeredRemoteHost(xarea).rIPAddr <> "" Then
                If AreaCtrl_IfTriggeredRemoteHost(xarea).xFormat = 2 Then
                    AreaCtrl_IfTriggeredRemoteHost(xarea).HostOk = True
                    'Person-Counter auf 0 setzen
                    Send_RemoteHostSX(xarea, alStatEnum.alStammReset, 0, AreaCtrl_IfTriggeredRemoteHost(xarea))
                    AreaCtrl_IfTriggeredRemoteHost(xarea).HostOk = False
                End If

            End If
        Next
    End Sub
    '
    Public Sub Check_StammAreaDuration(InitSummertime As Boolean)
        ' Static, so kept between calls. DstChanged makes the next call set SendDateTime, and
        ' LastRunTime keeps the database time of the previous call for jump detection.
        Static DstChanged As Boolean
        Static LastRunTime As String
        Dim xdate As String
        Dim xHH As String
        Dim xMsg As String
        Dim Msg As String
        Dim dMinSo As Integer
        Dim xAreas As String = ""
        Dim xarea As Integer
        '
        'Restart
        If HandleSummerTime Then
            If DstChanged Then
                SendDateTime = True
                DstChanged = False
            End If
            If LastRunTime <> "" Then
                ' A jump of about an hour between two calls shows the clock change. For example,
                ' previous call 01:59 and now 03:00 gives 61, accepted on the last Sunday of March
                ' during 03:00-03:04. Previous 02:59 and now 02:00 gives -59, accepted on the last
                ' Sunday of October during 02:00-02:04.
                dMinSo = SelectMinutesToNow(LastRunTime)
                If dMinSo <> 1 Then
                    If dMinSo > 50 And dMinSo < 70 Then
                        If IsLastSundayInMarch() Then
                            xHH = Mid(TimeString, 1, 5)
                            Select Case xHH
                                Case "03:00", "03:01", "03:02", "03:03", "03:04"
                                    onlineF.AddToText(lg(247), 2, False, True)
                                    SummertimeSwitchedOn = True
                                    DstChanged = True
                                Case Else
                                    'nicht prüfen. Es gibt im System verschiedene Überprüfungen
                            End Select
                        End If
                    ElseIf dMinSo > -70 And dMinSo < -50 Then
                        'nur die ersten 5 Minuten prüfen
                        If IsLastSundayInOctober() Then
                            xHH = Mid(TimeString, 1, 5)
                            Select Case xHH
                                Case "02:00", "02:01", "02:02", "02:03", "02:04"
                                    onlineF.AddToText(lg(248), 2, False, True)
                                    SummertimeSwitchedOff = True
                                    DstChanged = True
                                Case Else
                                    'nicht prüfen. Es gibt im System verschiedene Überprüfungen
                            End Select
                        End If
                    End If
                End If
            End If
        End If
        ' xHH takes hh:mm from characters 12 to 16 of the database date and time string.
        LastRunTime = WSQLLINE.DateTimeToDB()
        '
        xHH = Mid(LastRunTime, 12, 5)
        '
        If InitSummertime Then
            Dim tz As System.TimeZone
            Dim d As System.Globalization.DaylightTime
            Dim dtS As DateTime
            Dim dtE As DateTime
            Dim dtN As String
            '
            tz = System.TimeZone.CurrentTimeZone
            d = tz.GetDaylightChanges(Now.Year)
            dtS = d.Start
            dtE = d.End
            dtN = tz.DaylightName
            If dtS.Month = 3 AndAlso dtS.Hour = 2 Then
                If dtE.Month = 10 AndAlso dtE.Hour = 3 Then
                    xMsg = using1S(lg(244), dtN)
                    onlineF.AddToText(vbTab & xMsg, 2, False, False)
                    HandleSummerTime = True
                End If
            End If
            If HandleSummerTime Then
                Dim xSS As Integer
                Dim xMM As Integer
                '
                xSS = valI(Mid(xHH, 1, 2))
                xMM = valI(Mid(xHH, 4, 2))
                ' A start after hour 02 on the March day means the switch has already happened. On
                ' the October day, a start within hour 02 is ambiguous (LineStartedInHour2), and a
                ' later start means the fallback is done.
                If IsLastSundayInMarch() Then
                    LastSundayInMarch = True
                    If xSS > 2 Then
                        SummertimeSwitchedOn = True
                        xMsg = lg(247)
                        onlineF.AddToText(vbTab & xMsg, 4, False, False)
                    End If
                ElseIf IsLastSundayInOctober() Then
                    LastSundayInOctober = True
                    If xSS = 2 Then
                        LineStartedInHour2 = True
                    ElseIf xSS > 2 Then
                        SummertimeSwitchedOff = True
                        xMsg = lg(248)
                        onlineF.AddToText(vbTab & xMsg, 4, False, False)
                    End If
                    ' For starts at or after 02:00 on the October day, xMM is turned into minutes
                    ' relative to 03:00. For example, 02:30 gives 30 + (2 − 3)×60 = -30, and 03:10
                    ' gives 10. Any area whose limit is above that value is warned about, with a
                    ' beep and a 5-second pause per area.
                    If xSS >= 2 Then
                        ' um xSS 2 - 3 uhr
                        If AreaCtrl_AreaCount > 0 Then
                            xMM = xMM + ((xSS - 3) * 60)
                            For xarea = 1 To AreaCtrl_AreaCount
                                If AreaCtrl_Minutes(xarea) <> 0 Then
                                    If xMM < AreaCtrl_Minutes(xarea) Then
                                        If xLG_PG = 1 Then
                                            xMsg = using2S("Startzeit: # kann falsche Resultate bei Kontroll-Bereich: # erzeugen. <!>", xHH, AreaCtrl_AreaDesc(xarea))
                                        Else
                                            xMsg = using2S("Start time: # may produce wrong results on Control Area: #. <!>", xHH, AreaCtrl_AreaDesc(xarea))
                                        End If
                                        onlineF.AddToText(vbTab & xMsg, 12, False, True)
                                        Beep()
                                        pause(5000)
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
                '
            End If
        End If
        If HandleSummerTime Then
            Select Case xHH
                ' Shows the notice once during 01:55-01:59. March shows 60 minus the minute (01:57
                ' gives 3), October 120 minus the minute (01:57 gives 63). The day flag is also
                ' set here for a process that was already running at midnight.
                Case "01:55", "01:56", "01:57", "01:58", "01:59"
                    If IsLastSundayInMarch() Then
                        If SZInfoMessageDone = False Then
                            dMinSo = 60 - valI(Mid(xHH, 4, 2))
                            Msg = using1I(lg(245), dMinSo)
                            onlineF.AddToText(Msg, 2, False, True)
                            SZInfoMessageDone = True
                            LastSundayInMarch = True
                        End If
                    ElseIf IsLastSundayInOctober() Then
                        If SZInfoMessageDone = False Then
                            dMinSo = 120 - valI(Mid(xHH, 4, 2))
                            Msg = using1I(lg(246), dMinSo)
                            onlineF.AddToText(Msg, 2, False, True)
                            SZInfoMessageDone = True
                            LastSundayInOctober = True
                        End If
                    End If
                Case Else
                    ' On the October day, each call within hour 02 decides whether this is the
                    ' first pass (2A) or the repeated one (2B) from the switch flag. A process
                    ' that started inside hour 02 marks today's hour 02 rows as 2A once the switch
                    ' is known.
                    If LastSundayInOctober Then
                        If Mid(xHH, 1, 2) = "02" Then
                            If SZInfoMessageDone Then
                                If SummertimeSwitchedOff Then
                                    RunningHour2A = False
                                    RunningHour2B = True
                                Else
                                    RunningHour2A = True
                                    RunningHour2B = False
                                End If
                            Else
                                If SummertimeSwitchedOff Then
                                    If LineStartedInHour2 = True And RunningHour2B = False Then
                                        UpdateTodayHour2A()
                                        RunningHour2A = False
                                        RunningHour2B = True
                                    End If
                                End If
                            End If
                        Else
                            ' Outside hour 02 and the 03:00-03:04 window, the hour flags and the
                            ' notice flag are cleared on every call.
                            Select Case xHH
                                Case "03:00", "03:01", "03:02", "03:03", "03:04"
                                Case Else
                                    RunningHour2A = False
                                    RunningHour2B = False
                                    SZInfoMessageDone = False
                            End Select
                        End If
                    End If
            End Select
        End If
        '
        If InitSummertime Then
            Check_PersonsCounterInfo()
            Exit Sub
        End If
        If AreaCtrl_AreaCount = 0 Then Exit Sub
        Dim dIdx As Integer
        Dim clearArea(4) As Boolean
        Dim hostReset(4) As Boolean
        ' An area is recounted only when no online device with a nonzero ausgZeit for it still
        ' lacks bit value 8 in LowHighLevelDone; Check_TriggerPersons uses the same test. When
        ' NoMoreEventsAvailable is set, all areas are recounted.
        If NoMoreEventsAvailable Then
            For xarea = 1 To AreaCtrl_AreaCount
                clearArea(xarea) = True
            Next
        Else
            For xarea = 1 To AreaCtrl_AreaCount
                clearArea(xarea) = True
                For dIdx = 1 To ActiveDevices
                    If DEVICE1.xDevice(dIdx).OnlineStatus = -1 Then
                        'Device ist Online
                        If DEVICE1.xDevice(dIdx).ausgZeit(xarea) <> 0 Then
                            'freigabe ist heute ok
                            If (DEVICE1.xDevice(dIdx).LowHighLevelDone And 8) = 0 Then
                                'low-high level ist weder für eingang noch ausgang durchgeführt
                                clearArea(xarea) = False
                                Exit For
                            End If
                        End If
                    End If
                Next
            Next
        End If
        '
        'daraus array 
        For xarea = 1 To AreaCtrl_AreaCount
            If clearArea(xarea) Then
                If xAreas = "" Then
                    xAreas = CStr(xarea)
                Else
                    xAreas = xAreas & "," & CStr(xarea)
                End If
                'info allways
                If AreaCtrl_IfTriggeredRemoteHost(xarea).rIPAddr <> "" Then
                    If AreaCtrl_IfTriggeredRemoteHost(xarea).xFormat = 2 Then
                        If AreaCtrl_IfTriggeredRemoteHost(xarea).HostOk = False Then
                            AreaCtrl_IfTriggeredRemoteHost(xarea).HostOk = True
                            'Person-Counter auf 0 setzen
                            Send_RemoteHostSX(xarea, alStatEnum.alStammReset, 0, AreaCtrl_IfTriggeredRemoteHost(xarea))
                            If AreaCtrl_IfTriggeredRemoteHost(xarea).HostOk = True Then
                                hostReset(xarea) = True
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Nothing is recounted when every area still waits for its readers.
        If xAreas = "" Then Exit Sub
        '
        'Bereichscounter löschen
        For xarea = 1 To AreaCtrl_AreaCount
            ' Counters of recounted areas start from 0 and are rebuilt from the rows read below.
            If clearArea(xarea) Then AreaCtrl_TrspCount(xarea) = 0
        Next
        '
        'Neu setzen
        Dim xValues(,) As String
        Dim RowC, FldC As Integer
        Dim Cnt As Integer
        Dim r As Boolean
        Dim oErr As Boolean
        Dim iRow As Integer
        Dim NoMoreRows As Boolean
        Dim KdT As Integer
        Dim xMinuten As Integer
        Dim TRspZeit As String
        Dim LeserEinAus As Integer
        Dim DbError As Boolean
        Dim Trigger As Boolean
        Dim ParentData As String
        Dim Msg1 As String
        Dim Msg2 As String
        Dim LetzteAenderung_am As String
        Dim RecordsChanged As Boolean
        Dim xNow As String
        Dim x As Integer
        Dim t As Integer
        Dim xTZone As Integer
        Dim dZeit As Integer
        Dim dBerechneZeit As Integer
        Dim Hour2Minutes As Integer
        Dim dHH As Integer
        Dim LastWasEntry As Boolean
        Dim LastWasExit As Boolean
        '
        LetzteAenderung_am = "quadalin.Stamm_OtherData"
        ParentData = "StammNr,STOD_I1,STOD_I2,STOD_T1,STOD_C1,STOD_C2"
        Msg2 = ""
        ' One query covers all recounted areas; rows with an area number outside 1 to 4 are
        ' skipped in the loop.
        Msg1 = using1S("where (STOD_I1 in (#))", xAreas)
        Msg1 = Msg1 & " and ((STOD_I2 >0) or (STOD_I2 = -2))"
        Msg1 = Msg1 & " and (STOD_C1 in (" & AreaCtrl_ReaderListAll & "))"
        '
        Cnt = Get_Count(LetzteAenderung_am, Msg1, 0, DbError)
        If DbError = False Then
            If Cnt <> 0 Then
                FldC = 6
                ReDim xValues(Cnt, FldC)
                r = ReadXRowsXFields(LetzteAenderung_am, ParentData, Msg1, Msg2, FldC, Cnt, xValues, 100, oErr, RowC, NoMoreRows, 0)
                If r = False Then GoTo xxout
                '
                For iRow = 1 To RowC
                    KdT = valI(xValues(iRow, 1))
                    xarea = valI(xValues(iRow, 2))
                    xMinuten = valI(xValues(iRow, 3))
                    TRspZeit = Mid(xValues(iRow, 4), 1, 19)
                    LeserEinAus = valI(xValues(iRow, 5))
                    LastWasEntry = xValues(iRow, 6) = "2A"
                    LastWasExit = xValues(iRow, 6) = "2B"
                    Select Case xarea
                        Case 1, 2, 3, 4
                            incrI(AreaCtrl_TrspCount(xarea), 1)
                        Case Else
                            Continue For
                    End Select
                    ' Rows at -2 are counted but not checked for overstay. Raising the alarm
                    ' rewrites the row to -2 through InsertOrUpdateAreaControl, so each stay
                    ' raises the alarm once.
                    If xMinuten <> -2 Then
                        Msg = AreaCtrl_AreaDesc(xarea)
                        'jetzige Zeit minus die Zeit des Eintrags
                        dMinSo = SelectMinutesToNow(TRspZeit)
                        '
                        If HandleSummerTime Then
                            If LastSundayInMarch Then
                                If SummertimeSwitchedOn = False Then
                                    dHH = valI(Mid(TimeString, 1, 2))
                                    SummertimeSwitchedOn = dHH > 2
                                End If
                                '
                                Hour2Minutes = SelectMinutesToHour2(TRspZeit)
                                '
                                If Hour2Minutes > 0 Then
                                    If SummertimeSwitchedOn Then
                                        dMinSo = dMinSo - 60
                                    End If
                                End If
                            ElseIf LastSundayInOctober Then
                                If SummertimeSwitchedOff = False Then
                                    dHH = valI(Mid(TimeString, 1, 2))
                                    SummertimeSwitchedOff = dHH > 2
                                End If
                                Hour2Minutes = SelectMinutesToHour2(TRspZeit)
                                'gerade jetzt 02:00 Uhr ist = 0 min.
                                If Hour2Minutes > 0 Then
                                    If SummertimeSwitchedOff Then
                                        dMinSo = dMinSo + 60
                                    End If
                                ElseIf Hour2Minutes > -60 Then
                                    If SummertimeSwitchedOff Then
                                        If LastWasEntry Then
                                            dMinSo = dMinSo + 60
                                        ElseIf LastWasExit Then
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' For example, a limit of 90 and an entry 95 minutes ago raise the alarm;
                        ' the log shows the limit as t:x through str0, here 01:30.
                        If dMinSo >= xMinuten Then
                            xdate = Get_KartenName(KdT)
                            t = xMinuten \ 60
                            x = xMinuten Mod 60
                            xMsg = lg(177) & ": >>> "
                            xMsg = xMsg & str0(t, 2) & ":" & str0(x, 2) & " <<< "
                            xMsg = xMsg & DateTimeDbToGr(TRspZeit, False) & "  >>> "
                            xMsg = xMsg & Msg & " - " & xdate
                            onlineF.AddToText(xMsg, 12, False, True)
                            ' Event 229 is written for the reader stored in STOD_C1. A failure
                            ' leaves the loop without commit and without the trigger evaluation.
                            If Write_Event(229, LeserEinAus, KdT, Msg, "") = False Then GoTo xxout
                            xNow = Left(XDtDb(False), 19)
                            ' dIdx -1 sets STOD_I2 to -2 and keeps the stored time and reader.
                            If InsertOrUpdateAreaControl(xNow, -1, xarea, LeserEinAus, KdT, -1) = False Then GoTo xxout

                            RecordsChanged = True
                            ' The popup opens only when the area's overstay flag is set and its
                            ' optional time zone is active; otherwise a log line names the zone.
                            If AreaCtrl_TimeOver(xarea) = True Then
                                'Anzeige-PopUp
                                Trigger = True
                                xTZone = AreaCtrl_TimeOverTZone(xarea)
                                If xTZone <> 0 Then
                                    dBerechneZeit = TimeToSeconds(dZeit)
                                    Trigger = Check_TimezoneActive(xTZone, dZeit)
                                End If
                                '
                                If Trigger = True Then
                                    StartPopup(KdT, xarea, xMinuten, xNow, xdate)
                                Else
                                    xMsg = lg(215) & " >>> " & lg(165) & ": " & CStr(xTZone)
                                    xMsg = using1S(lg(94), xMsg)
                                    onlineF.AddToText(xMsg, 2, False, True)
                                End If
                            End If
                            ' The ZA message goes to the TimeOver host whether or not a popup was
                            ' shown.
                            If AreaCtrl_TimeOverRemoteHost(xarea).rIPAddr <> "" Then
                                Send_RemoteHostSX(xarea, alStatEnum.alTimeOver, KdT, AreaCtrl_TimeOverRemoteHost(xarea))
                            End If
                        End If
                    End If
                    ' After a successful reset, each present person is sent again as P+ with the
                    ' original entry time, which rebuilds the remote counter.
                    If hostReset(xarea) AndAlso AreaCtrl_IfTriggeredRemoteHost(xarea).rIPAddr <> "" Then
                        If AreaCtrl_IfTriggeredRemoteHost(xarea).xFormat = 2 Then
                            Send_RemoteHostSX(xarea, alStatEnum.alStammEntry, KdT, AreaCtrl_IfTriggeredRemoteHost(xarea), TRspZeit)
                        End If
                    End If
                Next
                ' One commit covers all rows changed in the loop; a failed commit only beeps.
                If RecordsChanged = True Then
                    If Commit() = False Then
                        Beep()
                    End If
                End If
            End If
            '
            For xarea = 1 To AreaCtrl_AreaCount
                ' The trigger is evaluated after the recount. The alive message is sent unless the
                ' host was just reset and replayed in this run.
                Check_TriggerPersons(-1, xarea, 0, 0, Not hostReset(xarea))
            Next
xxout:
            xValues = Nothing
        End If
        ' All four status items are refreshed, including those of areas that were not recounted.
        For x = 1 To 4
            onlineF.stb2.Items(2 + x).Text = CStr(AreaCtrl_TrspCount(x))
        Next
        '
        xValues = Nothing
    End Sub
    '-----------------------------------------------------------------------------------------
    '
    '   Bereiche prüfen..
    '
    '-----------------------------------------------------------------------------------------
    Public Function CheckForAreaInOutDevices(DeviceCnt As Integer, ShowInfo As Boolean) As Boolean
        Dim NoConnectionPort As Integer
        Dim NoConnectionRemoteIP As String
        Dim AlarmNoConnectionRemoteHost As String
        '
        Dim TimeOverPort As Integer
        Dim TimeOverRemoteIP As String
        Dim AlarmTimeOverRemoteHost As String
        '
        Dim DoubleAccessPort As Integer
        Dim DoubleAccessRemoteIP As String
        Dim AlarmDoubleAccessRemoteHost As String
        '
        Dim TriggerPort As Integer
        Dim TriggerRemoteIP As String
        Dim AlarmTriggerRemoteHost As String
        Dim xMode As String
        '
        Dim i As Integer
        '
        'Zeitberechnungen
        Dim t As Integer
        Dim h As Integer
        Dim tORm As Integer
        '
        Dim xdevice As Integer
        Dim iad As String
        Dim ei As String
        Dim xval As String
        Dim key As String
        Dim a As String
        Dim s As String
        Dim t1 As String
        Dim t2 As String
        '
        Dim xT As String
        Dim ns() As String
        Dim x As Boolean
        Dim x1 As String
        Dim xI As Integer

        Dim rH As IP_FCT = Nothing
        '
        '...data
        AreaCtrl_AreaCount = 0
        Array.Clear(AreaCtrl_AreaDesc, 0, AreaCtrl_AreaDesc.Length)
        Array.Clear(AreaCtrl_Minutes, 0, AreaCtrl_Minutes.Length)
        Array.Clear(AreaCtrl_TriggerMode, 0, AreaCtrl_TriggerMode.Length)
        '
        ' -1 (no trigger, as for an empty TriggerPersons) for an area left out, e.g. deleted ('+++')
        For i = 0 To UBound(AreaCtrl_TriggerPersons) : AreaCtrl_TriggerPersons(i) = -1 : Next
        Array.Clear(AreaCtrl_DoubleAccess, 0, AreaCtrl_DoubleAccess.Length)
        Array.Clear(AreaCtrl_TimeOver, 0, AreaCtrl_TimeOver.Length)
        Array.Clear(AreaCtrl_IfTriggered, 0, AreaCtrl_IfTriggered.Length)
        '
        Array.Clear(AreaCtrl_DoubleAccessTZone, 0, AreaCtrl_DoubleAccessTZone.Length)
        Array.Clear(AreaCtrl_TimeOverTZone, 0, AreaCtrl_TimeOverTZone.Length)
        Array.Clear(AreaCtrl_IfTriggeredTZone, 0, AreaCtrl_IfTriggeredTZone.Length)
        '
        Array.Clear(AreaCtrl_DoubleAccessRemoteHost, 0, AreaCtrl_DoubleAccessRemoteHost.Length)
        Array.Clear(AreaCtrl_TimeOverRemoteHost, 0, AreaCtrl_TimeOverRemoteHost.Length)
        Array.Clear(AreaCtrl_IfTriggeredRemoteHost, 0, AreaCtrl_IfTriggeredRemoteHost.Length)
        Array.Clear(AreaCtrl_NoConnectionRemoteHost, 0, AreaCtrl_NoConnectionRemoteHost.Length)
        '
        Array.Clear(AreaCtrl_ReaderList, 0, AreaCtrl_ReaderList.Length)
        AreaCtrl_ReaderListAll = ""

        ' Without devices only the cleared state remains.
        If DeviceCnt = 0 Then
            Return True
        End If
        '-----------------------------------------------------------------------------------------
        '
        '   Reset
        '
        '-----------------------------------------------------------------------------------------
        For xdevice = 1 To DeviceCnt
            Array.Clear(DEVICE1.xDevice(xdevice).eingang, 0, DEVICE1.xDevice(xdevice).eingang.Length)
            Array.Clear(DEVICE1.xDevice(xdevice).ausgang, 0, DEVICE1.xDevice(xdevice).ausgang.Length)
            Array.Clear(DEVICE1.xDevice(xdevice).ausgZeit, 0, DEVICE1.xDevice(xdevice).ausgZeit.Length)
        Next

        key = INISEC_AREA_XX
        s = INI_AreaControlMainDescription
        ' Without a main description, area control is off and the function ends with everything
        ' cleared; the status bar items are not touched in that case.
        a = SearchIniString(LINE_Inifile, key, s, "")
        If a = "" Then Return True
        xval = WSQLLINE.CheckSql(a)
        If ShowInfo Then
            onlineF.AddToText(vbTab & xval, 2, False, False)
        Else
            If DebugOn Then
                onlineF.AddToText(vbTab & xval, 5, False, False)
            End If
        End If
        'INISEC_AREA
        For i = 1 To 4
            key = INISEC_AREA & str0(i, 2)
            xT = ""
            x = False
            s = INI_AreaDescription
            a = SearchIniString(LINE_Inifile, key, s, "")
            If a = "" Then GoTo xxx
            If a = INIENTRY_NOAREA Then GoTo xxx

            xval = WSQLLINE.CheckSql(a)
            AreaCtrl_AreaDesc(i) = xval
            '
            s = INI_AlarmDoubleAccess
            a = SearchIniString(LINE_Inifile, key, s, "")
            ' The three alarm flags are set only by exactly "1".
            AreaCtrl_DoubleAccess(i) = a = "1"

            s = INI_AlarmTimeOver
            a = SearchIniString(LINE_Inifile, key, s, "")
            AreaCtrl_TimeOver(i) = a = "1"

            s = INI_AlarmIfTriggered
            a = SearchIniString(LINE_Inifile, key, s, "")
            AreaCtrl_IfTriggered(i) = a = "1"

            s = INI_AlarmDoubleAccessTZone
            a = SearchIniString(LINE_Inifile, key, s, "")
            AreaCtrl_DoubleAccessTZone(i) = valI(a)

            s = INI_AlarmTimeOverTZone
            a = SearchIniString(LINE_Inifile, key, s, "")
            AreaCtrl_TimeOverTZone(i) = valI(a)

            s = INI_AlarmIfTriggeredTZone
            a = SearchIniString(LINE_Inifile, key, s, "")
            AreaCtrl_IfTriggeredTZone(i) = valI(a)
            '
            '...duration
            s = INI_TimeDuration
            ' TimeDuration is required. When it is empty, not numeric or longer than 4 characters,
            ' it is reported, and the rest of the area (trigger, hosts, readers) is skipped, so
            ' the area does not count.
            t1 = SearchIniString(LINE_Inifile, key, s, "")
            If t1 = "" Then
                DisplayIniFileError(LINE_Inifile, key, s, t1)
            ElseIf Not IsNumeric(t1) Or Len(t1) > 4 Then
                DisplayIniFileError(LINE_Inifile, key, s, t1)
            Else
                xI = valI(t1)
                ' -2 means no limit: AreaCtrl_Minutes stays 0, and tORm = -2 becomes the ausgZeit
                ' of the in readers and so the STOD_I2 of their entries.
                If xI = -2 Then
                    AreaCtrl_Minutes(i) = 0
                    x1 = xval & " - " & lg(210) & ": 00:00"
                    h = 0
                    tORm = -2
                Else
                    ' The value is clamped to 1..2000 and read as hhmm. For example, 1230 gives
                    ' 12×60 + 30 = 750, 1075 gives 600 + 75 = 675 (the minute part is not limited
                    ' to 59), and 2000 gives 1200.
                    If xI < 1 Then
                        xI = 1
                    ElseIf xI > 2000 Then
                        xI = 2000
                    End If
                    'hhmm: Stunden und Minuten getrennt
                    t1 = str0(xI, 4)
                    h = valI(Mid(t1, 1, 2))
                    tORm = valI(Mid(t1, 3, 2))
                    tORm = tORm + (h * 60)
                    AreaCtrl_Minutes(i) = tORm
                    x1 = xval & " - " & lg(210) & ": " & hm60(tORm)
                End If
                'now s,a,xval are used to generate additional infos
                s = INI_TriggerPersons
                ' An empty TriggerPersons becomes -1, which switches the trigger off. For example,
                ' "<5" gives mode 1 with 5, ">10" mode 2 with 10, and "3" mode 0, firing at
                ' exactly 3. An invalid value is reported and skips the rest of the area.
                t2 = SearchIniString(LINE_Inifile, key, s, "")
                a = t2
                If a = "" Then a = "-1"
                If Left(a, 1) = "<" Then
                    AreaCtrl_TriggerMode(i) = 1
                    a = Mid(a, 2)
                ElseIf Left(a, 1) = ">" Then
                    AreaCtrl_TriggerMode(i) = 2
                    a = Mid(a, 2)
                Else
                    AreaCtrl_TriggerMode(i) = 0
                End If

                If Not IsNumeric(a) Or Len(a) > 4 Then
                    DisplayIniFileError(LINE_Inifile, key, s, a)
                Else
                    AreaCtrl_TriggerPersons(i) = valI(a)
                    If AreaCtrl_TriggerPersons(i) >= 0 Then
                        x1 = x1 & " / " & lg(213) & " " & t2 & " " & lg(214)
                    End If
                    If ShowInfo Then
                        onlineF.AddToText(vbTab & x1, 1, False, False)
                    Else
                        If DebugOn Then
                            onlineF.AddToText(vbTab & x1, 5, False, False)
                        End If
                    End If
                    '
                    'remote host
                    '
                    'DoubleAccessRemoteHost=127.0.0.1:40002:RSL5
                    '
                    DoubleAccessRemoteIP = ""
                    ' Each remote host entry must split into address, numeric port and format
                    ' name. The address is resolved through Get_RemoteIP. Only IPFormat_RSL5 is
                    ' accepted for this host, and an empty result or a port outside 1..32767 is
                    ' reported.
                    DoubleAccessPort = 0
                    s = INI_AlarmDoubleAccessRemoteHost
                    AlarmDoubleAccessRemoteHost = SearchIniString(LINE_Inifile, key, s, "")
                    If AlarmDoubleAccessRemoteHost <> "" Then
                        ns = Split(AlarmDoubleAccessRemoteHost, ":", -1, CompareMethod.Text)
                        If UBound(ns) = 2 Then
                            If rH Is Nothing Then rH = New IP_FCT
                            t1 = ns(0)
                            DoubleAccessRemoteIP = rH.Get_RemoteIP(t1, 0)
                            If DoubleAccessRemoteIP <> "" Then
                                t1 = ns(1)
                                If IsNumeric(t1) Then
                                    DoubleAccessPort = valI(t1)
                                    t1 = ns(2)
                                    Select Case t1
                                        Case IPFormat_RSL5
                                            AreaCtrl_DoubleAccessRemoteHost(i).rIPAddr = DoubleAccessRemoteIP
                                            AreaCtrl_DoubleAccessRemoteHost(i).rPort = DoubleAccessPort
                                            AreaCtrl_DoubleAccessRemoteHost(i).xFormat = 1
                                        Case Else
                                            DoubleAccessRemoteIP = ""
                                    End Select
                                    If DoubleAccessRemoteIP <> "" Then
                                        'lg(224) Trspt
                                        'lg(226) Doppelzutritt / Doppelaustritt
                                        AlarmDoubleAccessRemoteHost = xval & " - " & lg(224) & " / " & lg(226)
                                        AlarmDoubleAccessRemoteHost = AlarmDoubleAccessRemoteHost & " -> Alarm an Host:"
                                        AlarmDoubleAccessRemoteHost = AlarmDoubleAccessRemoteHost & DoubleAccessRemoteIP & " - Port: " & CStr(DoubleAccessPort) & " "
                                        AlarmDoubleAccessRemoteHost = AlarmDoubleAccessRemoteHost & "(" & ns(2) & ")"
                                        If ShowInfo Then
                                            onlineF.AddToText(vbTab & AlarmDoubleAccessRemoteHost, 1, False, False)
                                        Else
                                            If DebugOn Then
                                                onlineF.AddToText(vbTab & AlarmDoubleAccessRemoteHost, 5, False, False)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If DoubleAccessRemoteIP = "" Or DoubleAccessPort < 1 Or DoubleAccessPort > 32767 Then
                            DisplayIniFileError(LINE_Inifile, key, s, AlarmDoubleAccessRemoteHost)
                        End If
                    End If

                    'TimeOverRemoteHost
                    '
                    TimeOverRemoteIP = ""
                    TimeOverPort = 0
                    s = INI_AlarmTimeOverRemoteHost
                    AlarmTimeOverRemoteHost = SearchIniString(LINE_Inifile, key, s, "")
                    If AlarmTimeOverRemoteHost <> "" Then
                        ns = Split(AlarmTimeOverRemoteHost, ":", -1, CompareMethod.Text)
                        If UBound(ns) = 2 Then
                            If rH Is Nothing Then rH = New IP_FCT
                            t1 = ns(0)
                            TimeOverRemoteIP = rH.Get_RemoteIP(t1, 0)
                            If TimeOverRemoteIP <> "" Then
                                t1 = ns(1)
                                If IsNumeric(t1) Then
                                    TimeOverPort = valI(t1)
                                    t1 = ns(2)
                                    Select Case t1
                                        Case IPFormat_RSL5
                                            AreaCtrl_TimeOverRemoteHost(i).rIPAddr = TimeOverRemoteIP
                                            AreaCtrl_TimeOverRemoteHost(i).rPort = TimeOverPort
                                            AreaCtrl_TimeOverRemoteHost(i).xFormat = 1
                                        Case Else
                                            TimeOverRemoteIP = ""
                                    End Select
                                    If TimeOverRemoteIP <> "" Then
                                        'lg(209) Aufenthalt länger als
                                        AlarmTimeOverRemoteHost = xval & " - " & lg(209) & " > "
                                        AlarmTimeOverRemoteHost = AlarmTimeOverRemoteHost & hm60(AreaCtrl_Minutes(i)) & " -> Alarm an Host:"
                                        AlarmTimeOverRemoteHost = AlarmTimeOverRemoteHost & TimeOverRemoteIP & " - Port: " & CStr(TimeOverPort) & " "
                                        AlarmTimeOverRemoteHost = AlarmTimeOverRemoteHost & "(" & ns(2) & ")"
                                        If ShowInfo Then
                                            onlineF.AddToText(vbTab & AlarmTimeOverRemoteHost, 1, False, False)
                                        Else
                                            If DebugOn Then
                                                onlineF.AddToText(vbTab & AlarmTimeOverRemoteHost, 5, False, False)
                                            End If
                                        End If
                                        AlarmTimeOverRemoteHost = xval & " - Lesung erfolgt: Zutritt / Austritt"
                                        AlarmTimeOverRemoteHost = AlarmTimeOverRemoteHost & " -> Alarm an Host:"
                                        AlarmTimeOverRemoteHost = AlarmTimeOverRemoteHost & TimeOverRemoteIP & " - Port: " & CStr(TimeOverPort) & " "
                                        AlarmTimeOverRemoteHost = AlarmTimeOverRemoteHost & "(" & ns(2) & ")"
                                        If ShowInfo Then
                                            onlineF.AddToText(vbTab & AlarmTimeOverRemoteHost, 1, False, False)
                                        Else
                                            If DebugOn Then
                                                onlineF.AddToText(vbTab & AlarmTimeOverRemoteHost, 5, False, False)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If TimeOverRemoteIP = "" Or TimeOverPort < 1 Or TimeOverPort > 32767 Then
                            DisplayIniFileError(LINE_Inifile, key, s, AlarmTimeOverRemoteHost)
                        End If
                    End If

                    'IfTriggeredRemoteHost
                    '
                    TriggerRemoteIP = ""
                    TriggerPort = 0
                    ' The IfTriggered host also accepts IPFormat_PCNT, which becomes format 2 and
                    ' is listed as info rather than alarm.
                    s = INI_AlarmIfTriggeredRemoteHost
                    AlarmTriggerRemoteHost = SearchIniString(LINE_Inifile, key, s, "")
                    If AlarmTriggerRemoteHost <> "" Then
                        ns = Split(AlarmTriggerRemoteHost, ":", -1, CompareMethod.Text)
                        If UBound(ns) = 2 Then
                            If rH Is Nothing Then rH = New IP_FCT
                            t1 = ns(0)
                            TriggerRemoteIP = rH.Get_RemoteIP(t1, 0)
                            If TriggerRemoteIP <> "" Then
                                t1 = ns(1)
                                If IsNumeric(t1) Then
                                    TriggerPort = valI(t1)
                                    t1 = ns(2)
                                    Select Case t1
                                        Case IPFormat_RSL5
                                            AreaCtrl_IfTriggeredRemoteHost(i).rIPAddr = TriggerRemoteIP
                                            AreaCtrl_IfTriggeredRemoteHost(i).rPort = TriggerPort
                                            AreaCtrl_IfTriggeredRemoteHost(i).xFormat = 1
                                        Case IPFormat_PCNT
                                            'IPFormat_PCNT (Format 2) IfChanged
                                            AreaCtrl_IfTriggeredRemoteHost(i).rIPAddr = TriggerRemoteIP
                                            AreaCtrl_IfTriggeredRemoteHost(i).rPort = TriggerPort
                                            AreaCtrl_IfTriggeredRemoteHost(i).xFormat = 2
                                        Case Else
                                            TriggerRemoteIP = ""
                                    End Select
                                    If TriggerRemoteIP <> "" Then
                                        If AreaCtrl_TriggerMode(i) = 1 Then
                                            xMode = "<"
                                        ElseIf AreaCtrl_TriggerMode(i) = 2 Then
                                            xMode = ">"
                                        Else
                                            xMode = ""
                                        End If
                                        If t1 = IPFormat_PCNT Then
                                            'lg(214) Info
                                            AlarmTriggerRemoteHost = xval & " - " & lg(214)
                                            AlarmTriggerRemoteHost = AlarmTriggerRemoteHost & " -> Info -> Host:"
                                        Else
                                            'lg(212) Trigger-Anzahl
                                            AlarmTriggerRemoteHost = xval & " - " & lg(212) & " " & xMode & CStr(AreaCtrl_TriggerPersons(i))
                                            AlarmTriggerRemoteHost = AlarmTriggerRemoteHost & " -> Alarm an Host:"
                                        End If

                                        AlarmTriggerRemoteHost = AlarmTriggerRemoteHost & TriggerRemoteIP & " - Port: " & CStr(TriggerPort) & " "
                                        AlarmTriggerRemoteHost = AlarmTriggerRemoteHost & "(" & ns(2) & ")"
                                        If ShowInfo Then
                                            onlineF.AddToText(vbTab & AlarmTriggerRemoteHost, 1, False, False)
                                        Else
                                            If DebugOn Then
                                                onlineF.AddToText(vbTab & AlarmTriggerRemoteHost, 5, False, False)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If TriggerRemoteIP = "" Or TriggerPort < 1 Or TriggerPort > 32767 Then
                            DisplayIniFileError(LINE_Inifile, key, s, AlarmTriggerRemoteHost)
                        End If
                    End If
                    '
                    'NoConnectionHost
                    '
                    NoConnectionRemoteIP = ""
                    NoConnectionPort = 0
                    s = INI_AlarmNoConnectionRemoteHost
                    AlarmNoConnectionRemoteHost = SearchIniString(LINE_Inifile, key, s, "")
                    If AlarmNoConnectionRemoteHost <> "" Then
                        ns = Split(AlarmNoConnectionRemoteHost, ":", -1, CompareMethod.Text)
                        If UBound(ns) = 2 Then
                            If rH Is Nothing Then rH = New IP_FCT
                            t1 = ns(0)
                            NoConnectionRemoteIP = rH.Get_RemoteIP(t1, 0)
                            If NoConnectionRemoteIP <> "" Then
                                t1 = ns(1)
                                If IsNumeric(t1) Then
                                    NoConnectionPort = valI(t1)
                                    t1 = ns(2)
                                    Select Case t1
                                        Case IPFormat_RSL5
                                            AreaCtrl_NoConnectionRemoteHost(i).rIPAddr = NoConnectionRemoteIP
                                            AreaCtrl_NoConnectionRemoteHost(i).rPort = NoConnectionPort
                                            AreaCtrl_NoConnectionRemoteHost(i).xFormat = 1
                                        Case Else
                                            NoConnectionRemoteIP = ""
                                    End Select
                                    If NoConnectionRemoteIP <> "" Then
                                        '
                                        'lg(96) "DeviceOffline"
                                        AlarmNoConnectionRemoteHost = xval & " - " & using1S(lg(96), leser)
                                        AlarmNoConnectionRemoteHost = AlarmNoConnectionRemoteHost & " -> Alarm an Host:"
                                        AlarmNoConnectionRemoteHost = AlarmNoConnectionRemoteHost & NoConnectionRemoteIP & " - Port: " & CStr(NoConnectionPort) & " "
                                        AlarmNoConnectionRemoteHost = AlarmNoConnectionRemoteHost & "(" & ns(2) & ")"
                                        If ShowInfo Then
                                            onlineF.AddToText(vbTab & AlarmNoConnectionRemoteHost, 1, False, False)
                                        Else
                                            If DebugOn Then
                                                onlineF.AddToText(vbTab & AlarmNoConnectionRemoteHost, 5, False, False)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If NoConnectionRemoteIP = "" Or NoConnectionPort < 1 Or NoConnectionPort > 32767 Then
                            DisplayIniFileError(LINE_Inifile, key, s, AlarmNoConnectionRemoteHost)
                        End If
                    End If
                    '
                    'EingangsDeviceID
                    s = INI_InDeviceID
                    ei = SearchIniString(LINE_Inifile, key, s, "")
                    If ei <> "" Then
                        iad = ei
                        ns = Split(iad, ",", -1, CompareMethod.Text)
                        For t = 0 To UBound(ns)
                            If IsNumeric(ns(t)) Then
                                If Len(ns(t)) = 5 Then
                                    For xdevice = 1 To DeviceCnt
                                        If DEVICE1.xDevice(xdevice).DeviceNr = valI(ns(t)) Then
                                            'set freigabeZeit  (hh:mm)
                                            DEVICE1.xDevice(xdevice).ausgZeit(i) = tORm
                                            '
                                            If xT = "" Then
                                                xT = (xval & " - " & CStr(Chr(185)) & lg(178) & ": " & DEVICE1.LeserNameX(DEVICE1.xDevice(xdevice)))
                                            Else
                                                xT = xT & " - " & (DEVICE1.LeserNameX(DEVICE1.xDevice(xdevice)))
                                            End If
                                            ' After system start, CheckForMsg is set to 2, with
                                            ' bit value 1 added for device types 11, 12 and 13.
                                            If SystemStart = False Then
                                                'prüfen, ob ausgZeit Fehler ausgelöst werden soll
                                                DEVICE1.xDevice(xdevice).CheckForMsg = 2
                                                Select Case DEVICE1.xDevice(xdevice).DeviceTyp.Value
                                                    Case "11", "12", "13"
                                                        'set FehlerMeldung erst nach initialisierung
                                                        DEVICE1.xDevice(xdevice).CheckForMsg = DEVICE1.xDevice(xdevice).CheckForMsg Or 1
                                                End Select
                                            End If
                                            DEVICE1.xDevice(xdevice).eingang(i) = True
                                            AreaCtrl_ReaderList(i) = AddByComma1(AreaCtrl_ReaderList(i), AddHk(CStr(DEVICE1.xDevice(xdevice).DeviceNr)))

                                            x = True
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End If
                    If xT <> "" Then
                        If ShowInfo Then
                            onlineF.AddToText(vbTab & xT, 0, False, False)
                        Else
                            If DebugOn Then
                                onlineF.AddToText(vbTab & xT, 5, False, False)
                            End If
                        End If
                    End If
                    '...out device
                    x1 = ""
                    s = INI_OutDeviceID
                    ei = SearchIniString(LINE_Inifile, key, s, "")
                    If ei <> "" Then
                        iad = ei
                        ns = Split(iad, ",", -1, CompareMethod.Text)
                        For t = 0 To UBound(ns)
                            If IsNumeric(ns(t)) Then
                                If Len(ns(t)) = 5 Then
                                    For xdevice = 1 To DeviceCnt
                                        If DEVICE1.xDevice(xdevice).DeviceNr = valI(ns(t)) Then
                                            'set freigabeZeit (hh:mm)
                                            DEVICE1.xDevice(xdevice).ausgZeit(i) = -1
                                            If x1 = "" Then
                                                x1 = (xval & " - " & CStr(Chr(178)) & lg(179) & ": " & _
                                                    DEVICE1.LeserNameX(DEVICE1.xDevice(xdevice)))
                                            Else
                                                x1 = x1 & " - " & (DEVICE1.LeserNameX(DEVICE1.xDevice(xdevice)))
                                            End If
                                            If SystemStart = False Then
                                                'prüfen, ob ausgZeit Fehler ausgelöst werden soll
                                                DEVICE1.xDevice(xdevice).CheckForMsg = 2
                                                Select Case DEVICE1.xDevice(xdevice).DeviceTyp.Value
                                                    'Ausgang Leser
                                                    Case "11", "12", "13"
                                                        'set FehlerMeldung erst nach initialisierung
                                                        DEVICE1.xDevice(xdevice).CheckForMsg = DEVICE1.xDevice(xdevice).CheckForMsg Or 1
                                                End Select
                                            End If
                                            DEVICE1.xDevice(xdevice).ausgang(i) = True
                                            AreaCtrl_ReaderList(i) = AddByComma1(AreaCtrl_ReaderList(i), AddHk(CStr(DEVICE1.xDevice(xdevice).DeviceNr)))

                                            x = True
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End If
                    If x1 <> "" Then
                        If ShowInfo Then
                            onlineF.AddToText(vbTab & x1, 0, False, False)
                        Else
                            If DebugOn Then
                                onlineF.AddToText(vbTab & x1, 5, False, False)
                            End If
                        End If
                    End If
                    '
                    If x Then
                        AreaCtrl_AreaCount = i
                    End If
                End If
            End If
xxx:
        Next
        'geht nur statisch
        For xdevice = 1 To 4
            onlineF.stb2.Items(2 + xdevice).Visible = xdevice <= AreaCtrl_AreaCount
            If onlineF.stb2.Items(2 + xdevice).Visible Then
                onlineF.stb2.Items(2 + xdevice).ToolTipText = " " & lg(198) & " " & CStr(xdevice) & ": " & AreaCtrl_AreaDesc(xdevice) & " "
            End If
        Next
        ' Empty reader lists become '' so every "in (...)" clause stays valid; non-empty lists are
        ' joined into AreaCtrl_ReaderListAll.
        For i = 1 To 4
            If AreaCtrl_ReaderList(i) = "" Then
                AreaCtrl_ReaderList(i) = "''"
            Else
                AreaCtrl_ReaderListAll = AddByComma1(AreaCtrl_ReaderListAll, AreaCtrl_ReaderList(i))
            End If
        Next
        '
        If Not rH Is Nothing Then rH = Nothing
        Return True
    End Function
    '-----------------------------------------------------------------------------------------
    '
    '   Area Control..
    '
    '-----------------------------------------------------------------------------------------
    Private Sub Get_CtrlArea_LastAccessDevice(xarea As Integer, TriggeredNow As Boolean, _
            ByRef erDatumXX As String, ByRef DeviceNr As Integer, ByRef StammNr As Integer, _
            ByRef DbError As Boolean)
        Dim r As Boolean
        Dim oErr As Boolean
        Dim xsql As String
        Dim ParentData As String
        Dim Msg2 As String
        Dim Cnt As Integer
        Dim xValues(,) As String
        Dim RowC, FldC As Integer
        Dim Nomore As Boolean
        Dim allRd As Boolean
        Dim onlyTrue As Boolean
        Dim xmsg As String
        '
        'Letzten Leser / Datum ermitteln
        erDatumXX = ""
        DeviceNr = 0
        StammNr = 0
        allRd = False
        onlyTrue = False
        ' Mode 1 ("<") just triggered looks at exits, because a leaving person lowered the count,
        ' and when released at entries. Mode 2 is the reverse. Mode 0 with threshold 0 behaves
        ' like mode 1; other mode 0 cases accept both.
        If AreaCtrl_TriggerMode(xarea) = 1 Then
            If TriggeredNow Then
                allRd = True
            Else
                onlyTrue = True
            End If
        ElseIf AreaCtrl_TriggerMode(xarea) = 2 Then
            If TriggeredNow Then
                onlyTrue = True
            Else
                allRd = True
            End If
        Else
            If AreaCtrl_TriggerPersons(xarea) = 0 Then
                If TriggeredNow Then
                    allRd = True
                Else
                    onlyTrue = True
                End If
            Else
                onlyTrue = True
                allRd = True
            End If
        End If
        '...last reader 
        xsql = "quadalin.Stamm_OtherData"
        ParentData = "StammNr,STOD_T1,STOD_C1"
        xmsg = using1I("where (STOD_I1=#)", xarea)
        Msg2 = "order by STOD_T1 desc"
        ' Both flags accept any row with STOD_I2 <> 0. onlyTrue alone means persons inside
        ' (positive or -2), and allRd alone means exits (-1).
        If onlyTrue And allRd Then
            xmsg = xmsg & " and (STOD_I2 <> 0)"
        ElseIf onlyTrue Then
            xmsg = xmsg & " and ((STOD_I2 >0) or (STOD_I2 = -2))"
        Else
            xmsg = xmsg & " and (STOD_I2 = -1)"
        End If
        xmsg = xmsg & " and (STOD_C1 in (" & AreaCtrl_ReaderList(xarea) & "))"
        ' Only the newest row is read, because of the descending order by STOD_T1.
        Cnt = 1
        FldC = 3
        ReDim xValues(Cnt, FldC)
        r = ReadXRowsXFields(xsql, ParentData, xmsg, Msg2, FldC, Cnt, xValues, 100, oErr, RowC, Nomore, 0)
        If r = False Then DbError = True : GoTo xxout
        If RowC > 0 Then
            erDatumXX = xValues(1, 2)
            DeviceNr = valI(xValues(1, 3))
            StammNr = valI(xValues(1, 1))
        End If
xxout:
        xValues = Nothing
    End Sub
    '
    Private Sub Check_TriggerPersons(dIdx As Integer, xarea As Integer, DeviceNr As Integer, StammNr As Integer, SendHostAlive As Boolean)
        Dim DbError As Boolean
        Dim IAO As String = ""
        Dim WithoutDateAndAction As Boolean
        Dim xDev As Integer
        Dim IsChanged As Boolean
        Dim AreaName As String
        Dim xTimer As Integer
        Dim t As Integer
        Dim bX1 As String
        Dim bX2 As Boolean
        Dim v As String
        Dim h As String
        Dim zzone As Integer
        '
        'keine area freigabe
        If AreaCtrl_TriggerPersons(xarea) < 0 Then
            CType(onlineF.stb2.Items(2 + xarea), ToolStripStatusLabel).BorderStyle = Border3DStyle.SunkenOuter
            Exit Sub
        End If
        '
        For xDev = 1 To ActiveDevices
            If xDevice(xDev).OnlineStatus = -1 Then
                'Device ist Online
                If xDevice(xDev).ausgZeit(xarea) <> 0 Then
                    'freigabe ist heute ok
                    If (xDevice(xDev).LowHighLevelDone And 8) = 0 Then
                        'low-high level ist weder für eingang noch ausgang durchgeführt
                        CType(onlineF.stb2.Items(2 + xarea), ToolStripStatusLabel).BorderStyle = Border3DStyle.Adjust
                        Exit Sub
                    End If
                End If
            End If
        Next
        '
        'Unabhängig von Entrance / Exit
        'Trigger Counter Update
        '
        '...Quick alarm without database access..
        If AreaCtrl_IfTriggeredRemoteHost(xarea).rIPAddr <> "" Then
            If AreaCtrl_IfTriggeredRemoteHost(xarea).xFormat = 2 Then
                If DeviceNr > 0 And StammNr > 0 And dIdx > 0 Then
                    'info entrance
                    If xDevice(dIdx).eingang(xarea) = True Then
                        Send_RemoteHostSX(xarea, alStatEnum.alStammEntry, StammNr, AreaCtrl_IfTriggeredRemoteHost(xarea))
                    Else
                        Send_RemoteHostSX(xarea, alStatEnum.alStammExit, StammNr, AreaCtrl_IfTriggeredRemoteHost(xarea))
                    End If
                ElseIf SendHostAlive Then
                    Send_RemoteHostSX(xarea, alStatEnum.alHostAlive, StammNr, AreaCtrl_IfTriggeredRemoteHost(xarea))
                End If
            End If
        End If
        '
        If AreaCtrl_TriggerMode(xarea) = 1 Then
            IsChanged = AreaCtrl_TrspCount(xarea) < AreaCtrl_TriggerPersons(xarea)
            bX1 = "<"
        ElseIf AreaCtrl_TriggerMode(xarea) = 2 Then
            IsChanged = AreaCtrl_TrspCount(xarea) > AreaCtrl_TriggerPersons(xarea)
            bX1 = ">"
        Else
            IsChanged = AreaCtrl_TrspCount(xarea) = AreaCtrl_TriggerPersons(xarea)
            bX1 = ""
        End If
        bX2 = False
        AreaName = AreaCtrl_AreaDesc(xarea) & " - "
        If IsChanged Then
            ' Tag "1" means already triggered, so nothing is repeated; the per-reading host
            ' message above has already been sent.
            If CStr(onlineF.stb2.Items(2 + xarea).Tag) = "1" Then GoTo xxout
            onlineF.AddToText(AreaName & lg(229), 2, False, False)
            ' With no state since start (Tag empty), the last stored state comes from the
            ' AreaNTriggerPersons setting. If it was already "1", the trigger acts only when a
            ' popup is wanted; any other stored value acts normally.
            If CStr(onlineF.stb2.Items(2 + xarea).Tag) = "" Then
                'Letzter Aufruf
                h = using1I("Area#TriggerPersons", xarea)
                v = GetSetting(AppTitle, "Settings", h, "")
                Select Case v
                    Case "0"
                        'Bei Trigger-Erreicht - Bereich immer neu laden
                        bX2 = True
                    Case "1"
                        If AreaCtrl_IfTriggered(xarea) = True Then
                            bX2 = True
                        Else
                            If DebugOn Then
                                AreaName = vbTab & "Action=0 - LastTriggerState=1"
                                onlineF.AddToText(AreaName, 5, True, False)
                            End If
                        End If
                    Case Else
                        bX2 = True
                End Select
            Else
                bX2 = True
            End If
            If bX2 Then
                AreaName = AreaCtrl_AreaDesc(xarea)
                ' The history entry 230 names the current reading when there is one, otherwise the
                ' newest matching row, and otherwise a device-less entry. A failure returns before
                ' the Tag is set, so the next call tries again.
                If DeviceNr > 0 And StammNr > 0 Then
                    If Write_Event(230, DeviceNr, StammNr, AreaName, "") = False Then Exit Sub
                Else
                    Get_CtrlArea_LastAccessDevice(xarea, True, IAO, DeviceNr, StammNr, DbError)
                    If DbError Then Exit Sub
                    If DeviceNr > 0 And StammNr > 0 Then
                        If Write_Event(230, DeviceNr, StammNr, AreaName, IAO) = False Then Exit Sub
                    Else
                        If Write_EventX(230, AreaName) = False Then Exit Sub
                    End If
                End If
                '
                If AreaCtrl_IfTriggered(xarea) = True Then
                    WithoutDateAndAction = True
                    zzone = AreaCtrl_IfTriggeredTZone(xarea)
                    If zzone <> 0 Then
                        xTimer = TimeToSeconds(t)
                        WithoutDateAndAction = Check_TimezoneActive(zzone, t)
                    End If
                    If WithoutDateAndAction Then
                        IAO = Left(XDtDb(False), 19)
                        h = CStr(AreaCtrl_TriggerPersons(xarea))
                        v = "(" & lg(213) & " " & bX1 & h & " " & lg(214) & ")"
                        StartPopup(0, xarea, -7, IAO, v)
                    Else
                        v = lg(215) & " >>> " & lg(165) & ": " & CStr(zzone)
                        h = using1S(lg(94), v)
                        onlineF.AddToText(h, 2, False, True)
                    End If
                End If
                ' T+ goes to the IfTriggered host in both formats; format 2 still passes through
                ' the HostOk gate.
                If AreaCtrl_IfTriggeredRemoteHost(xarea).rIPAddr <> "" Then
                    Send_RemoteHostSX(xarea, alStatEnum.alTriggerOn, StammNr, AreaCtrl_IfTriggeredRemoteHost(xarea))
                End If
            End If
            '
            onlineF.stb2.Items(2 + xarea).Tag = "1"
            CType(onlineF.stb2.Items(2 + xarea), ToolStripStatusLabel).BorderStyle = Border3DStyle.RaisedInner
        Else
            ' Tag "0" means already released, so nothing is repeated.
            If CStr(onlineF.stb2.Items(2 + xarea).Tag) = "0" Then GoTo xxout
            '
            onlineF.AddToText(AreaName & lg(230), 2, False, False)
            ' With no state since start, a stored "0" means the released state was already
            ' handled, and no event is written.
            If CStr(onlineF.stb2.Items(2 + xarea).Tag) = "" Then
                'Letzter Aufruf
                h = using1I("Area#TriggerPersons", xarea)
                v = GetSetting(AppTitle, "Settings", h, "")
                Select Case v
                    Case "0"
                        If DebugOn Then
                            AreaName = vbTab & "Action=0 - LastTriggerState=0"
                            onlineF.AddToText(AreaName, 5, True, False)
                        End If
                    Case "1"
                        bX2 = True
                    Case Else
                        bX2 = True
                End Select
            Else
                bX2 = True
            End If
            ' The release writes history entry 231 from the same three sources as the trigger, and
            ' sends T- to the IfTriggered host.
            If bX2 Then
                AreaName = AreaCtrl_AreaDesc(xarea)
                If DeviceNr > 0 And StammNr > 0 Then
                    If Write_Event(231, DeviceNr, StammNr, AreaName, "") = False Then Exit Sub
                Else
                    Get_CtrlArea_LastAccessDevice(xarea, False, IAO, DeviceNr, StammNr, DbError)
                    If DbError Then Exit Sub
                    If DeviceNr > 0 And StammNr > 0 Then
                        If Write_Event(231, DeviceNr, StammNr, AreaName, IAO) = False Then Exit Sub
                    Else
                        If Write_EventX(231, AreaName) = False Then Exit Sub
                    End If
                End If
                If AreaCtrl_IfTriggeredRemoteHost(xarea).rIPAddr <> "" Then
                    Send_RemoteHostSX(xarea, alStatEnum.alTriggerOff, StammNr, AreaCtrl_IfTriggeredRemoteHost(xarea))
                End If
            End If
            '
            onlineF.stb2.Items(2 + xarea).Tag = "0"
            CType(onlineF.stb2.Items(2 + xarea), ToolStripStatusLabel).BorderStyle = Border3DStyle.SunkenOuter
        End If
xxout:
    End Sub
    '
    Private Function Check_TimezoneActive(zzone As Integer, Minuten As Integer) As Boolean
        Dim dayofweek As Integer
        Dim TZoneNr As Integer
        '
        If zzone < -31 Or zzone > 31 Then
            Return True
        End If
        '
        TZoneNr = 1
        '
        If KDS_MIO.IsFerienActive(TZoneNr) Then
            dayofweek = 7
        ElseIf KDS_MIO.IsFeiertagActive(TZoneNr) Then
            dayofweek = 7
        Else
            dayofweek = Weekday(Now, FirstDayOfWeek.Monday)
        End If
        If zzone < 0 Then
            zzone = Math.Abs(zzone)
            Return Not KDS_MIO.IsZZoneActive(zzone, dayofweek, Minuten)
        End If
        Return KDS_MIO.IsZZoneActive(zzone, dayofweek, Minuten)
    End Function
    '-----------------------------------------------------------------------------------------
    '
    '   Area Control .. update
    '
    '-----------------------------------------------------------------------------------------
    Public Function InsertOrUpdateAreaControl(erDatum As String, dIdx As Integer, xarea As Integer, DeviceNr As Integer, StammNr As Integer, StammMndt As Integer) As Boolean
        Dim StammeinDaten As String
        Dim r As Boolean
        Dim xdevicenr As String
        Dim xsql As String
        Dim Msg1 As String
        Dim Msg2 As String
        Dim Cnt As Integer
        Dim RowC As Integer
        Dim FldC As Integer
        Dim xValues(,) As String
        Dim t1 As Integer
        Dim t2 As Integer
        Dim xmsg As String
        Dim is_txt As Boolean
        Dim erDatumXX As String
        Dim is_ok As Boolean
        Dim xZeit As Integer
        Dim rNotFound As Boolean
        Dim dMin As Integer
        Dim oErr As Boolean
        Dim xHH As String
        Dim InHour2B As Boolean
        Dim zzone As Integer
        Dim dZeit As Integer
        Dim dBerechneZeit As Integer
        Dim IAO As String
        '
        InsertOrUpdateAreaControl = False
        '
        'dIdx = -1: Aufruf ohne Geraet
        is_ok = dIdx = -1
        If is_ok Then
            xZeit = -2
        Else
            '
            'Info an Remote-Host
            If AreaCtrl_TimeOverRemoteHost(xarea).rIPAddr <> "" Then
                If DEVICE1.xDevice(dIdx).eingang(xarea) = True Then
                    Send_RemoteHostSX(xarea, alStatEnum.alStammEntry, StammNr, AreaCtrl_TimeOverRemoteHost(xarea))
                Else
                    Send_RemoteHostSX(xarea, alStatEnum.alStammExit, StammNr, AreaCtrl_TimeOverRemoteHost(xarea))
                End If
            End If
            '
            '...time diff now
            xZeit = DEVICE1.xDevice(dIdx).ausgZeit(xarea)
            dMin = SelectMinutesToNow(erDatum)
            ' Events older than 7×24×60 = 10080 minutes are skipped without error. Events more
            ' than 5 minutes in the future are warned about but still processed.
            If dMin > 7 * 24 * 60 Then
                'älter als eine Woche
                GoTo xxdone
            ElseIf dMin < 0 Then
                If dMin < (-5) Then
                    Msg1 = DateTimeDbToGr(erDatum, False)
                    If xLG_PG = 1 Then
                        Msg2 = using1S("Ereignisdatum: # liegt in der Zukunft, bitte prüfen. <!>", Msg1)
                    Else
                        Msg2 = using1S("Event date: # is a future date, please check. <!>", Msg1)
                    End If
                    Beep()
                    onlineF.AddToText(vbTab & Msg2, 12, False, True)
                End If
            End If
        End If
        '
        'Gibt es den Stammsatz schon
        StammeinDaten = CStr(StammNr)
        '
        xdevicenr = ""
        xsql = "quadalin.Stamm_OtherData"
        Msg1 = "STOD_T1,STOD_I2"
        Msg2 = ""
        ' At most one row is read: the person's row in this area, limited to the area's readers.
        xmsg = using2S("where (StammNr=#) and (STOD_I1=#)", StammeinDaten, CStr(xarea))
        xmsg = xmsg & " and (STOD_C1 in (" & AreaCtrl_ReaderList(xarea) & "))"
        Cnt = 1
        FldC = 2
        ReDim xValues(Cnt, FldC)
        r = ReadXRowsXFields(xsql, Msg1, xmsg, Msg2, FldC, Cnt, xValues, 100, oErr, RowC, rNotFound, 0)
        If r = False Then GoTo xxout
        'kontrolle
        If RowC > 0 Then
            erDatumXX = xValues(1, 1)
            t2 = valI(xValues(1, 2))

            ' t1 is the number of minutes from the stored time to this event; it is negative when
            ' the stored row is newer than the event.
            t1 = SelectMinutesToMinutes(erDatumXX, erDatum)
            If t1 < 0 Then
                'summertime
                If HandleSummerTime And LastSundayInOctober Then
                    If RunningHour2B = True Then
                        xHH = Mid(erDatum, 12, 2)
                        If xHH = "02" Then
                            InHour2B = True
                        End If
                    End If
                End If
                ' For a recent event (at most 10 minutes old) whose stored time lies in the
                ' future, beyond 5 minutes or at all during 2B, the stored time is ignored and t1
                ' = 1. For example, a row 8 minutes ahead gives -8, so the row is overwritten.
                ' Otherwise a negative t1 leaves the row unchanged.
                dMin = SelectMinutesToNow(erDatum)
                If dMin <= 10 Then
                    dMin = SelectMinutesToNow(erDatumXX)
                    If InHour2B Then
                        is_txt = (dMin >= 0)
                    Else
                        is_txt = (dMin >= (-5))
                    End If
                    If is_txt = False Then
                        If DebugOn Then
                            Msg2 = xarea & " : "
                            Msg2 = Msg2 & using1I("Zeit in Datenbank (letzte Freigabe) ist # Minuten grösser als die Systemzeit.!", Math.Abs(t1))
                            onlineF.AddToText(Msg2, 13, True, False)
                            Msg2 = ("!!! Zeit in Datenbank wird ignoriert. !!!")
                            onlineF.AddToText(Msg2, 13, True, False)
                        End If
                        t1 = 1
                    End If
                End If
            End If
            ' An exit in the same minute as the stored entry, at a reader that still lacks bit
            ' value 8, is not written, because the events are not yet current.
            If t1 >= 0 Then
                is_txt = True
                If is_ok Then
                    'Minuten brauchen nicht upgedatet zu werden
                ElseIf xZeit = -1 Then
                    If t1 = 0 Then
                        If (DEVICE1.xDevice(dIdx).LowHighLevelDone And 8) = 0 Then
                            is_txt = False
                        End If
                    End If
                End If
                If is_txt = False Then
                    If DebugOn Then
                        Msg2 = xarea & " : "
                        Msg2 = Msg2 & using2I("Minuten werden nicht auf: # gesetzt - Differenz zur letzten Freigabe: # Minute(n)", xZeit, t1)
                        onlineF.AddToText(Msg2, 13, True, False)
                        Msg2 = ("!!! Ereignisse sind noch nicht aktuell. !!!")
                        onlineF.AddToText(Msg2, 13, True, False)
                    End If
                Else
                    If is_ok = False Then
                        ' Double access is checked only for readers that have bit value 8. An
                        ' entry while the stored state is not -1 (so -2 counts as inside) gives
                        ' event 227, popup -8 and DZ. An exit while the stored state is -1 gives
                        ' event 228, popup -9 and DA.
                        If ((DEVICE1.xDevice(dIdx).LowHighLevelDone And 8) = 8) Then
                            'Leser Berechtigung
                            If xZeit <> -1 Then
                                If t2 <> -1 Then
                                    Msg1 = Get_KartenName20(StammNr) & " - "
                                    Msg1 = Msg1 & using1S(lg(225), AreaCtrl_AreaDesc(xarea))
                                    onlineF.AddToText(Msg1, 12, False, True)
                                    If Write_Event(227, DeviceNr, StammNr, AreaCtrl_AreaDesc(xarea), "") = False Then GoTo xxout
                                    If AreaCtrl_DoubleAccess(xarea) = True Then
                                        is_txt = True
                                        zzone = AreaCtrl_DoubleAccessTZone(xarea)
                                        If zzone <> 0 Then
                                            dBerechneZeit = TimeToSeconds(dZeit)
                                            is_txt = Check_TimezoneActive(zzone, dZeit)
                                        End If
                                        If is_txt Then
                                            IAO = Get_KartenName(StammNr)
                                            StartPopup(StammNr, xarea, -8, erDatum, IAO)
                                        Else
                                            Msg1 = lg(215) & " >>> " & lg(165) & ": " & CStr(zzone)
                                            Msg2 = using1S(lg(94), Msg1)
                                            onlineF.AddToText(Msg2, 2, False, True)
                                        End If
                                    End If
                                    '
                                    'Info an Remote-Host
                                    If AreaCtrl_DoubleAccessRemoteHost(xarea).rIPAddr <> "" Then
                                        Send_RemoteHostSX(xarea, alStatEnum.alDoubleAccess, StammNr, AreaCtrl_DoubleAccessRemoteHost(xarea))
                                    End If
                                End If
                            Else
                                If t2 = -1 Then
                                    Msg1 = Get_KartenName20(StammNr) & " - "
                                    Msg1 = Msg1 & using1S(lg(227), AreaCtrl_AreaDesc(xarea))
                                    onlineF.AddToText(Msg1, 12, False, True)
                                    If Write_Event(228, DeviceNr, StammNr, AreaCtrl_AreaDesc(xarea), "") = False Then GoTo xxout
                                    If AreaCtrl_DoubleAccess(xarea) = True Then
                                        is_txt = True
                                        zzone = AreaCtrl_DoubleAccessTZone(xarea)
                                        If zzone <> 0 Then
                                            dBerechneZeit = TimeToSeconds(dZeit)
                                            is_txt = Check_TimezoneActive(zzone, dZeit)
                                        End If
                                        If is_txt Then
                                            IAO = Get_KartenName(StammNr)
                                            StartPopup(StammNr, xarea, -9, erDatum, IAO)
                                        Else
                                            Msg1 = lg(215) & " >>> " & lg(165) & ": " & CStr(zzone)
                                            Msg2 = using1S(lg(94), Msg1)
                                            onlineF.AddToText(Msg2, 2, False, True)
                                        End If
                                    End If
                                    '
                                    'Info an Remote-Host
                                    If AreaCtrl_DoubleAccessRemoteHost(xarea).rIPAddr <> "" Then
                                        Send_RemoteHostSX(xarea, alStatEnum.alDoubleExit, StammNr, AreaCtrl_DoubleAccessRemoteHost(xarea))
                                    End If
                                End If
                            End If
                        End If
                    End If
                    'timeover
                    Msg1 = "update " & xsql & " set "
                    Msg1 = Msg1 & "STOD_I2=" & CStr(xZeit) & ","
                    If is_ok = False Then
                        xdevicenr = CStr(DEVICE1.xDevice(dIdx).DeviceNr)
                        Msg1 = Msg1 & "STOD_T1=" & Convert_DateTime(erDatum) & ","
                        Msg1 = Msg1 & "STOD_C1=" & AddHk(xdevicenr) & ","
                    End If
                    '
                    Msg2 = "null"
                    If is_ok = False Then
                        If HandleSummerTime And LastSundayInOctober Then
                            If RunningHour2A = True Or RunningHour2B = True Then
                                xHH = Mid(erDatum, 12, 2)
                                If xHH = "02" Then
                                    If RunningHour2A Then
                                        Msg2 = "'2A'"
                                    Else
                                        Msg2 = "'2B'"
                                    End If
                                End If
                            End If
                        End If
                    End If
                    Msg1 = Msg1 & "STOD_C2=" & Msg2 & ","
                    Msg1 = Msg1 & "LetzteAenderung_am=now(*),"
                    Msg1 = Msg1 & "LetzteAenderung_von='<elsline>'"
                    If StammMndt >= 0 Then
                        Msg1 = Msg1 & ",MandantNr=" & CStr(StammMndt)
                    End If
                    Msg1 = Msg1 & (" ") & xmsg
                    r = SQL_ExecUpdateStatement(xsql, "", Msg1, 0, oErr, "", -1, False)
                    If r = False Then GoTo xxout
                    If DebugOn Then
                        Msg2 = xarea & " : "
                        Msg2 = Msg2 & using2I("Setzte Minuten auf: # - Differenz zur letzten Freigabe: # Minute(n)", xZeit, t1)
                        onlineF.AddToText(Msg2, 13, True, False)
                    End If
                    ' The counter changes only once counting has run (numeric status text) and the
                    ' state actually changes. For example, -1 to 90 adds 1, 90 to -1 or -2 to -1
                    ' subtracts 1, and -2 to 90 keeps it, because -2 rows are already counted.
                    If IsNumeric(onlineF.stb2.Items(2 + xarea).Text) Then
                        If xZeit <> t2 Then
                            If is_ok = False Then
                                Select Case xZeit
                                    Case -1
                                        incrI(AreaCtrl_TrspCount(xarea), -1)
                                    Case Else
                                        If t2 <> -2 Then
                                            incrI(AreaCtrl_TrspCount(xarea), 1)
                                        End If
                                End Select
                                If AreaCtrl_TrspCount(xarea) >= 0 Then
                                    onlineF.stb2.Items(2 + xarea).Text = CStr(AreaCtrl_TrspCount(xarea))
                                End If
                                Check_TriggerPersons(dIdx, xarea, DeviceNr, StammNr, False)
                            End If
                        End If
                    End If
                End If
            Else
                If DebugOn Then
                    Msg2 = xarea & " : "
                    Msg2 = Msg2 & using2I("Minuten werden nicht auf: # gesetzt - Differenz zur letzten Freigabe: # Minute(n)", xZeit, t1)
                    onlineF.AddToText(Msg2, 13, True, False)
                    Msg2 = ("!!! Differenz ist negativ. !!!")
                    onlineF.AddToText(Msg2, 13, True, False)
                End If
            End If
        Else
            'neuer Eintrag

            'summertime
            xdevicenr = CStr(DEVICE1.xDevice(dIdx).DeviceNr)
            ' The insert is positional: person, area, state, null, time, reader, 2A/2B marker,
            ' change time, the '<elsline>' marker and client number (negative becomes 0). The
            ' value order must match the table's columns.
            Msg2 = "null"
            If HandleSummerTime And LastSundayInOctober Then
                If RunningHour2A = True Or RunningHour2B = True Then
                    xHH = Mid(erDatum, 12, 2)
                    If xHH = "02" Then
                        If RunningHour2A Then
                            Msg2 = "'2A'"
                        Else
                            Msg2 = "'2B'"
                        End If
                    End If
                End If
            End If
            Msg1 = "insert into " & xsql & " values ("
            Msg1 = Msg1 & CStr(StammNr) & ","
            Msg1 = Msg1 & CStr(xarea) & ","
            Msg1 = Msg1 & CStr(xZeit) & ","
            Msg1 = Msg1 & "null" & ","
            Msg1 = Msg1 & Convert_DateTime(erDatum) & ","
            Msg1 = Msg1 & AddHk(xdevicenr) & ","
            Msg1 = Msg1 & Msg2 & ","
            Msg1 = Msg1 & "now(*),'<elsline>'" & ","
            If StammMndt < 0 Then StammMndt = 0
            Msg1 = Msg1 & CStr(StammMndt) & ")"
            '
            r = SQL_ExecInsertStatement(xsql, "", Msg1, 0, oErr, "", -1, False)
            If r = False Then GoTo xxout
            If DebugOn Then
                Msg2 = xarea & " : "
                Msg2 = Msg2 & ("Setzte Minuten auf: " & CStr(xZeit) & " - <Neueintrag>")
                onlineF.AddToText(Msg2, 13, True, False)
            End If
            ' A first row created by an exit does not raise the counter, but the trigger is still
            ' evaluated.
            If IsNumeric(onlineF.stb2.Items(2 + xarea).Text) Then
                If xZeit <> -1 Then
                    incrI(AreaCtrl_TrspCount(xarea), 1)
                End If
                If AreaCtrl_TrspCount(xarea) >= 0 Then
                    onlineF.stb2.Items(2 + xarea).Text = CStr(AreaCtrl_TrspCount(xarea))
                End If
                Check_TriggerPersons(dIdx, xarea, DeviceNr, StammNr, False)
            End If

        End If
' Skipped old events also end here with True; database failures jump past this to xxout and keep
' False.
xxdone:
        InsertOrUpdateAreaControl = True
xxout:
        xValues = Nothing
    End Function
    '-----------------------------------------------------------------------------------------
    ' <
    '-----------------------------------------------------------------------------------------
    Public Function CheckIsRandomDevice(DeviceNr As Integer) As Boolean
        Dim s1 As String
        Dim as1 As String
        Dim Msg As String
        '
        '...RandomDevice = 1
        s1 = CStr(DeviceNr)
        as1 = "RandomDevice"
        Msg = SearchIniString(LINE_Inifile, s1, as1, "0")
        CheckIsRandomDevice = Msg = "1"
    End Function
    '
    Public Sub RandomizeDevice(dIdx As Integer, StammTyp As String, ByRef DestDeviceNr As Integer, EreignisNr As Integer, StammNrFound As Boolean)
        Dim xexit As Boolean
        Dim rtxt As String
        Dim ostart As String
        Dim rVal As Integer
        Dim StartVal As Single
        Dim rInt As Integer
        Dim iniSec As String
        Dim iniKey As String
        Dim Msg As String
        '
        DestDeviceNr = 0
        '
        '   Random Data
        '
        iniSec = CStr(DEVICE1.xDevice(dIdx).DeviceNr)
        ' Unknown persons go on only for event h96. Events h128 and h129 skip the random draw and
        ' go straight to the destination lookup, and all other events end here. Known persons
        ' always go through the random draw.
        If StammNrFound = False Then
            Select Case EreignisNr
                Case HISTORY.HistoryNumberEnum.h96_anlageLeserAbgelehnt
                Case HISTORY.HistoryNumberEnum.h128_leseVorgangAbgelehnt,
                     HISTORY.HistoryNumberEnum.h129_leseVorgangAbgelehntFunk
                    xexit = True
                Case Else
                    Exit Sub
            End Select
        End If
        If xexit Then
            '
            '3,129     Lesevorgang abgelehnt (RF)                           Leser hinter oder vor einer Schleuse
            '0,128     Lesevorgang abgelehnt von Anlage          Zylinderprog.fehl     USB-Leser
            '
            'kein random für diese ereignise
            If DebugOn Then
                onlineF.AddToText("Zufallszahl wird ignoriert.", 13, True, False)
            End If
        Else
            ' Except for event 96, the person type needs RandomStammtyp plus its last character
            ' set to "1"; "0" means no redirection, and anything else is reported.
            If EreignisNr <> 96 Then
                iniKey = "RandomStammtyp" & Right(StammTyp, 1)
                Msg = SearchIniString(LINE_Inifile, iniSec, iniKey, "")
                rtxt = Msg
                If rtxt = "" Then
                    DisplayIniFileError(LINE_Inifile, iniSec, iniKey, Msg)
                    Exit Sub
                ElseIf rtxt = "0" Then
                    'Nix random mit diesem Stammtyp
                    Exit Sub
                ElseIf rtxt <> "1" Then
                    DisplayIniFileError(LINE_Inifile, iniSec, iniKey, Msg)
                    Exit Sub
                End If
            End If
            '
            '   RANDOM
            If DEVICE1.xDevice(dIdx).IO_Description = "" Then
                iniKey = "RandomInterval"
                Msg = SearchIniString(LINE_Inifile, iniSec, iniKey, "")
                ostart = Msg
                If ostart = "" Then
                    DisplayIniFileError(LINE_Inifile, iniSec, iniKey, Msg)
                    Exit Sub
                ElseIf ostart = "-1" Then
                    If xLG_PG = 1 Then
                        onlineF.AddToText("Test-Modus (Zufallszahl)", 13, False, False)
                    Else
                        onlineF.AddToText("Test mode (Random number)", 13, False, False)
                    End If
                    GoTo xxdest
                ElseIf Not IsNumeric(Msg) Or Len(Msg) > 2 Then
                    DisplayIniFileError(LINE_Inifile, iniSec, iniKey, Msg)
                    Exit Sub
                Else
                    rInt = valI(Msg)
                    ' rInt must lie in 4..64, and rVal is drawn from 1..rInt and drawn again if it
                    ' equals the last position kept in Wochentag. For example, rInt 8 and rVal 3
                    ' give "00100000", so the third reading of the block is redirected.
                    If rInt < 4 Or rInt > 64 Then
                        DisplayIniFileError(LINE_Inifile, iniSec, iniKey, Msg)
                        Exit Sub
                    End If
                    StartVal = rInt
40:                 rVal = Int(Rnd() * StartVal)
                    rVal = rVal + 1
                    If DEVICE1.xDevice(dIdx).Wochentag = rVal Then
                        GoTo 40
                    End If
                    DEVICE1.xDevice(dIdx).Wochentag = rVal
                    If DebugOn Then
                        onlineF.AddToText(using2I("Zufallszahl aus 1..# = #", rInt, rVal), 13, True, False)
                    End If
                    'fill
                    DEVICE1.xDevice(dIdx).IO_Description = StringS("0", rInt)
                    Mid(DEVICE1.xDevice(dIdx).IO_Description, rVal, 1) = "1"
                End If
            End If
            ' Each reading takes the first character off the queue, and only a "1" leads to the
            ' destination.
            xexit = Mid(DEVICE1.xDevice(dIdx).IO_Description, 1, 1) = "1"
            Msg = Mid(DEVICE1.xDevice(dIdx).IO_Description, 2)
            DEVICE1.xDevice(dIdx).IO_Description = Msg
            '
            If xexit = False Then Exit Sub
        End If
' The destination must be a 5-character number; otherwise it is reported and DestDeviceNr stays 0.
xxdest:
        iniKey = "RandomDestDeviceID"
        Msg = SearchIniString(LINE_Inifile, iniSec, iniKey, "")
        ostart = Msg
        If ostart = "" Then
            DisplayIniFileError(LINE_Inifile, iniSec, iniKey, Msg)
            Exit Sub
        ElseIf Not IsNumeric(Msg) Or Not Len(Msg) = 5 Then
            DisplayIniFileError(LINE_Inifile, iniSec, iniKey, Msg)
            Exit Sub
        Else
            DestDeviceNr = valI(Msg)
        End If
    End Sub
    '-----------------------------------------------------------------------------------------
    ' <
    '-----------------------------------------------------------------------------------------
    Public Function CheckIsVisitor1DayDevice(DeviceNr As Integer) As Boolean
        Dim s1 As String
        Dim as1 As String
        Dim Msg As String
        '
        '...Visitor1DayDevice = 1
        s1 = CStr(DeviceNr)
        as1 = "Visitor1DayDevice"
        Msg = SearchIniString(LINE_Inifile, s1, as1, "0")
        CheckIsVisitor1DayDevice = Msg = "1"
    End Function
    '-----------------------------------------------------------------------------------------
    ' <
    '-----------------------------------------------------------------------------------------
    Public Function Validate1DayStamm(erDatum As String, DeviceNr As Integer, StammNr As Integer, StammTyp As String, StammMndt As Integer) As Boolean
        Dim xok As Boolean
        Dim xH As Boolean
        Dim r As Boolean
        Dim rNotFound As Boolean
        Dim XX2 As String
        Dim XX3 As String
        Dim Msg As String
        Dim Msg1 As String
        Dim Msg2 As String
        Dim t As Integer
        Dim is1 As String
        Dim is2 As Integer
        Dim h As Integer
        Dim hhmm As String
        '
        'okay prüfung
        is1 = CStr(DeviceNr)
        ' The event date is compared as yyyymmdd with xActualDate, so readings from another day
        ' return False.
        Msg = Mid(erDatum, 1, 4) & Mid(erDatum, 6, 2) & Mid(erDatum, 9, 2)
        t = valI(Msg)
        If t <> xActualDate Then Exit Function
        '...Gast
        Msg2 = "VisitorStammtyp" & Right(StammTyp, 1)
        Msg = SearchIniString(LINE_Inifile, is1, Msg2, "")
        If Msg = "" Then
            DisplayIniFileError(LINE_Inifile, is1, Msg2, Msg)
            Exit Function
        ElseIf Msg = "0" Then
            Exit Function
        ElseIf Msg <> "1" Then
            DisplayIniFileError(LINE_Inifile, is1, Msg2, Msg)
            Exit Function
        End If
        ' The event time as hhmm, for example 14:30 gives 1430. VisitorValidTimeEnds uses the same
        ' form, for example 1800, and later readings return False.
        Msg2 = Mid(erDatum, 12, 2) & Mid(erDatum, 15, 2)
        is2 = valI(Msg2)
        '
        'validTimeEnds
        Msg2 = "VisitorValidTimeEnds"
        Msg = SearchIniString(LINE_Inifile, is1, Msg2, "")
        If Msg = "" Then
            DisplayIniFileError(LINE_Inifile, is1, Msg2, Msg)
            Exit Function
        ElseIf Not IsNumeric(Msg) Or Len(Msg) > 4 Then
            DisplayIniFileError(LINE_Inifile, is1, Msg2, Msg)
            Exit Function
        End If
        h = valI(Msg)
        '...immer validTimeEnds stunde
        If h < is2 Then Exit Function
        'GOOD
        xok = Check_Stamm_Gueltig(StammNr, xH)
        If xok = True Then Exit Function
        hhmm = str0(h, 4)
        ' The end is the event's date part including the space, plus hh:mm:59 from the setting.
        ' For example, 1800 gives "yyyy-mm-dd 18:00:59", and IsDate rejects values such as 2500.
        XX3 = Mid(erDatum, 1, 11) & Mid(hhmm, 1, 2) & ":" & Mid(hhmm, 3, 2) & ":59"
        If Not IsDate(XX3) Then
            DisplayIniFileError(LINE_Inifile, is1, Msg2, Msg)
            Exit Function
        End If
        '
        Msg1 = Get_KartenName20(StammNr) & " :  " & using1I(lg(66), 0)
        ' The card is unblocked and made valid from now until the end time; on success Counter60
        ' is set.
        XX2 = "update quadalin.Stamms"
        XX2 = XX2 & " set gesperrt=0,"
        XX2 = XX2 & ("gu_von_aktivieren=1")
        XX2 = XX2 & ",gueltig_von=now(*)"
        XX2 = XX2 & ",gueltig_bis=" & AddHk(XX3)
        XX2 = XX2 & ",LetzteAenderung_am=now(*)"
        XX2 = XX2 & ",LetzteAenderung_von=" & AddHk(VALID_LESER)
        XX2 = XX2 & " where StammNr=" & CStr(StammNr)
        r = SQL_ExecUpdateStatement(TBL_STAMMSATZ, Msg1, XX2, 0, rNotFound, VALID_LESER, StammMndt, False)
        If r = True Then
            Counter60 = True
            Validate1DayStamm = True
        End If
    End Function
End Module
