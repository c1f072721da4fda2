' Keeps the device table in the database and its list views in step: it sets and clears the
' reprogramming flag DX_S2, writes single device columns and change stamps, classifies device
' types and formats status and time strings for display. Every write builds an SQL update text and
' hands it to SQL_ExecUpdateStatement, and a False from that makes the function exit with its
' default False. ChooseDevices_lv shares the module array xdevice with its callers: it reads
' entries 1 to TaggedDevices and marks the ones left unselected with DeviceTypDesc = "cancel".
' Set_DevStat decodes a four-character hex status into two adjacent list view subitems, using
' DoorContactMFS for type "12".
Option Strict Off
Option Explicit On

Imports els4.ELS4_FCT
Imports els4.els_4

Partial Module DEVICE1
    ''' <summary>
    ''' Read from index 1 up to the count passed to ChooseDevices_lv, so index 0 is not shown there;
    ''' after the dialog, entries the user left unselected carry DeviceTypDesc = "cancel".
    ''' </summary>
    Public xdevice() As CONSTS.DeviceType
    ''' <summary>
    ''' When nonzero, a 1-based position into the four-character bin4 string of the high nibble of
    ''' the first status byte for type "12"; when zero, the whole bit string is shown instead.
    ''' </summary>
    Public DoorContactMFS As Integer
    ''' <summary>
    ''' Sets the width of the device number column in ChooseDevices_lv at 7 pixels per character
    ''' with a minimum of 80, e.g. 15 gives 105.
    ''' </summary>
    Public LeserNrLen As Integer
    Public IsRS232IPConfig As Boolean
    ''' <summary>
    ''' Declared with upper bound 79, so it holds 80 strings, indexes 0 to 79.
    ''' </summary>
    Public xDeviceTypen(79) As String


    'Flag markiert Datensatz in der Datenbank, um anzuzeigen, dass diese
    'VDevice_Rechte auf den Handhelds neu programmiert werden müssen.
    '
    'Originalfunktion prozeduren.lcmWrite_ProgFlag()
    '
    Public Function Write_ProgFlag(ByVal StammNr As Integer, ByVal DeviceList As String, ByVal DoCommit As Boolean) As Boolean
        Dim wSql As String
        Dim Success As Boolean
        Dim Dummy As Boolean
        Dim OK As Boolean


        '08.01.2014: wenn sowohl 'programmieren' als auch 'löschen' entfallen kann die VDevice_Rechte auf der HH-Nr darin vorkommen,
        'der Datensatz ist damit nicht als Programmier-Kandidat berücksichtigt oder ausgeschlossen

        wSql = using1S("update # set DX_S2=1 ", "quadalin.Devices")
        ' With intelligent transfer mode and a positive StammNr, only devices from DeviceList that
        ' have VDevice_Rechte rows for that StammNr are flagged, and of those only the ones with
        ' ST_S2 null or a type outside the quoted list; otherwise every device in DeviceList is
        ' flagged.
        If (PRO_TRSMODE_INTELLIGENT And (StammNr > 0)) Then
            Dim TableSelect As String
            TableSelect = using2S("select DeviceNr from # where StammNr=#", "quadalin.VDevice_Rechte", CStr(StammNr))
            ' DeviceList goes into the SQL text as it is, so it must be a non-empty
            ' comma-separated list of device numbers.
            TableSelect = TableSelect & using1S(" and DeviceNr in (#)", DeviceList)
            TableSelect = TableSelect & using1S(" and (ST_S2 is null or not DeviceTyp in (#))", "'21','22','36','3F','41','49','4B','4D','4F'")
            ' The whole subselect becomes the IN list, so a row is updated only if its DeviceNr is
            ' among the rows the query returns.
            wSql = wSql & using1S("where DeviceNr in (#)", TableSelect)
        Else
            wSql = wSql & using1S("where DeviceNr in (#)", DeviceList)
        End If

        OK = SQL_ExecUpdateStatement(TBL_LESER, "", "", wSql, 100, Dummy, "", -1, DoCommit)
        ' Exit Function leaves the result at its default False, so True comes back only after the
        ' update went through.
        If Not OK Then Exit Function

        Success = True

        Write_ProgFlag = Success

    End Function

    'Löscht das Flag, welches die Handhelds zur Neuprogrammierung markiert.
    '
    'Originalfunktion prozeduren.lcmClear_ProgFlag()
    '
    Public Function Clear_ProgFlag(ByVal DeviceList As String, ByVal DoCommit As Boolean) As Boolean
        Dim wSql As String
        Dim Success As Boolean
        Dim Dummy As Boolean
        Dim OK As Boolean

        ' Resets DX_S2 to 0 for every device in the list, with none of the StammNr or type
        ' filtering that Write_ProgFlag applies when setting it.
        wSql = using1S("update # set DX_S2=0 ", "quadalin.Devices")
        wSql = wSql & using1S("where DeviceNr in (#)", DeviceList)

        OK = SQL_ExecUpdateStatement(TBL_LESER, "", "", wSql, 0, Dummy, "", -1, DoCommit)
        If Not OK Then Exit Function

        Success = True

        Clear_ProgFlag = Success

    End Function

    'Ergänzt die Leserart um Klassenbezeichnung,
    'außer bei 08,09,21,22,36,3E,3F,41,42,49,4B,4D,4F
    '
    'Originalfunktion prozeduren.lcmCheck_XL()
    '
    Public Function Check_XL(ByVal DeviceTyp As String, ByVal dTypDesc As String, ByVal MaxTransponder As String) As String
        'prüfen ob transponder und class
        Dim bTC As Boolean

        ' Values are compared as exact strings, so only "2000" and "3000" count; anything else
        ' returns the description unchanged.
        bTC = (MaxTransponder = "2000") Or (MaxTransponder = "3000")

        If bTC Then

            Select Case DeviceTyp
                Case "08", "09"
                    Check_XL = dTypDesc
                Case "21", "22"
                    Check_XL = dTypDesc
                Case "36", "3E", "3F"
                    Check_XL = dTypDesc
                Case "41", "42", "49", "4B", "4D", "4F"
                    Check_XL = dTypDesc
                Case Else
                    ' Every type not named in the cases above gets LG(986) appended after a space,
                    ' e.g. type "12" with "3000" gives dTypDesc & " " & LG(986).
                    Check_XL = dTypDesc & " " & LG(986)
            End Select
        Else
            Check_XL = dTypDesc
        End If

    End Function


    Public Sub Is_Xxx_Device(ByVal DeviceNr As Integer, ByRef deviceX As CONSTS.DeviceXType, ByRef DbError As Boolean)
        Dim DeviceTyp As String
        Dim Where As String
        'auf korrekten Wert oder rowcount testen
        Dim dummy As Boolean
        ' The flags are reset first so that on a database error or an unknown type all three stay
        ' False.
        deviceX.IsProgramerDevice = False
        deviceX.IsModemDevice = False
        deviceX.IsAreaDevice = False

        ' Für M1 kann auch eine Bereichsnr eingesetzt werden. Deshalb Unterscheidung von Modemnr und Bereichsnr ermitteln
        Where = "where DeviceNr in (select HandheldNr from quadalin.Device_Zuordnung where DeviceNr=" & DeviceNr & ")"
        ' Looks up the type of the handheld assigned to DeviceNr through Device_Zuordnung, not the
        ' type of DeviceNr itself.
        DeviceTyp = Get_Field("quadalin.Devices", "DeviceTyp", Where, dummy, False)
        DbError = dummy
        ' The error is passed out through DbError, and the flags stay False.
        If dummy Then Exit Sub

        ' Types 04 to 09 count as programmer, 0A and 0B as modem, FF as area; any other type
        ' leaves all three flags False.
        Select Case DeviceTyp
            Case "04", "05", "06", "07", "08", "09"
                deviceX.IsProgramerDevice = True
            Case "0A", "0B"
                deviceX.IsModemDevice = True
            Case "FF"
                deviceX.IsAreaDevice = True
        End Select
    End Sub

    '----------------------------------
    ' Leser Attribute ändern
    '   DeviceTyp, 
    '   DeviceNr,
    '   xfield, 
    '   xset (Wert mit Delimiter '), 
    '   journal
    '   uid = BedienerUName
    '----------------------------------
    Public Function Update_DeviceFeldX(ByVal DeviceTyp As String,
                                       ByVal DeviceNr As Integer,
                                       ByVal xfield As String,
                                       ByVal xset As String,
                                       ByVal journal As String,
                                       ByVal uid As String,
                                       ByVal DoCommit As Boolean) As Boolean
        Dim MandantNr As Integer
        Dim MandantErr As Boolean
        Dim TableName As String
        Dim Where As String
        Dim Sql As String
        Dim DBwErr As Boolean
        Dim Success As Boolean
        Dim Dummy As Boolean
        Dim KeyID As String
        Dim mFld As String

        ' Where-String
        TableName = "quadalin.Devices"
        Where = "where DeviceNr=" & DeviceNr

        ' The mandant is looked up before any SQL is built; if that fails the function returns
        ' False and nothing is written.
        MandantNr = Get_Device_Mandant(DeviceNr, MandantErr)
        If MandantErr Then Exit Function

        ' The literal text "null" sets the column to SQL NULL; any other value goes through AddHk
        ' before it is placed after the equals sign.
        If xset = "null" Then
            mFld = using1S("#=null", xfield)
        Else
            mFld = using2S("#=#", xfield, AddHk(xset))
        End If
        Sql = using2S("update # set # ", TableName, mFld)
        Sql = Sql & Where

        KeyID = Get_LeserName20(DeviceNr) & " : "

        ' Despite its name, DBwErr holds the success result of the update.
        DBwErr = SQL_ExecUpdateStatement(TBL_LESER, DeviceTyp, KeyID & journal, Sql, 0, Dummy, uid, MandantNr, DoCommit)
        If Not DBwErr Then Exit Function
        Success = True

        Update_DeviceFeldX = Success

    End Function
    Public Function UpdateX_DeviceFeldX(ByVal DeviceNr As Integer,
                                        ByVal xfield As String,
                                        ByVal xset As String,
                                        ByVal DoCommit As Boolean) As Boolean
        Dim TableName As String
        Dim Where As String
        Dim Sql As String
        Dim DBwErr As Boolean
        Dim Success As Boolean
        Dim Dummy As Boolean
        Dim mFld As String
        ' Where-String
        TableName = "quadalin.Devices"
        ' Unlike Update_DeviceFeldX, it takes its where clause from WhereDeviceNr, does no mandant
        ' lookup and passes an empty type, journal and user with mandant -1.
        Where = WhereDeviceNr(DeviceNr)


        If xset = "null" Then
            mFld = using1S("#=null", xfield)
        Else
            mFld = using2S("#=#", xfield, AddHk(xset))
        End If

        Sql = using2S("update # set # ", TableName, mFld)
        Sql = Sql & Where

        DBwErr = SQL_ExecUpdateStatement(TBL_LESER,
                                          "",
                                          "",
                                          Sql,
                                          0,
                                          Dummy,
                                          "",
                                          -1,
                                          DoCommit)
        If Not DBwErr Then Exit Function
        Success = True

        UpdateX_DeviceFeldX = Success

    End Function

    '----------------------------------
    ' Leser Daten aktualisieren
    '   DeviceTyp,
    '   DeviceNr d.h. Stammnummer
    '   journal (wird für history verwendet)
    '   uid = BedienerUName
    '----------------------------------
    Public Function Update_DeviceAenderung(ByVal DeviceTyp As String, ByVal DeviceNr As String, ByVal journal As String, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim Where As String
        Dim selField As String
        Dim Sql As String
        Dim DBwErr As Boolean
        Dim Success As Boolean
        Dim Dummy As Boolean

        ' Select-String
        Where = "quadalin.Devices"

        ' Felder für den Update der Tabelle wie Datum=jetzt und Bediener
        selField = "LetzteAenderung_am=now(*),"
        ' Only the first 20 characters of uid are stored as the editing user.
        selField = selField & "LetzteAenderung_von=" & AddHk(Mid(uid, 1, 20))

        Sql = using2S("update # set # ", Where, selField)
        ' DeviceNr is a String joined into the SQL text as it is, so it must hold digits only.
        Sql = Sql & "where DeviceNr=" & DeviceNr

        ' Here the caller supplies the mandant number, while Update_DeviceFeldX looks it up from
        ' the device.
        DBwErr = SQL_ExecUpdateStatement(TBL_LESER, DeviceTyp, journal, Sql, 0, Dummy, uid, MandantNr, DoCommit)
        If Not DBwErr Then Exit Function
        Success = True

        Update_DeviceAenderung = Success

    End Function

    '----------------------------------------------
    ' Teile Datenfeld in Unterfelder
    '   s       - Datenfeld mit ';' Delimiter
    '   dTyp    - Lesertyp
    '   return  - ein lesbarer String
    '----------------------------------------------
    Public Function SplitField(ByVal s As String, ByVal dTyp As String) As String
        Dim x0() As String
        Dim i As Integer
        Dim s1 As String

        ' Empty input returns an empty string before any splitting.
        If (s = "") Then SplitField = "" : Exit Function
        x0 = Split(s, ";", -1, CompareMethod.Text)
        'Lesertyp=11 Sperrzeiten werden nach diesem Schema aufgeteilt
        'SptagVon;SptagBis;Spgrund
        '01-05-2008  08:30:00;01-05-2008  14:00:00;kein Programmintervall
        If dTyp = "11" And UBound(x0) = 2 Then
            ' For type 11 with exactly three parts, the first two form a bracketed time span and
            ' the third follows after a space: "a;b;c" gives "(a-b) c", ";;c" gives "c" and "a;b;"
            ' gives "(a-b)".
            If x0(0) = "" And x0(1) = "" Then
                ' beide leer
                If x0(2) = "" Then SplitField = "" Else SplitField = x0(2)
            Else
                s1 = "(" & x0(0) & "-" & x0(1) & ")"
                If x0(2) <> "" Then s1 = s1 & " " & x0(2)
                SplitField = s1
            End If
            Exit Function
        End If
        s1 = ""
        ' In every other case the parts are joined with single spaces and trimmed, so an empty
        ' middle part leaves two spaces: "a;;b" gives "a  b".
        For i = LBound(x0) To UBound(x0)
            s1 = s1 & x0(i) & " "
        Next
        SplitField = Trim(s1)
    End Function

    '-----------------------------------------------------------------------------------
    ' Dialog zur Auswahl mehrerer Leser
    ' es wird die virtuelle Device-Tabelle verwendet
    ' input:    TaggedDevices: Anzahl der markierten Devices
    '           HelpID:  normalerweise Optionsfeldnr für die aufrufende Funktion
    '           C1, C2:  'Dialog Title', 'Dialog Label'
    '           SelectMax: Anzahl Devices die selektiert werden dürfen, 0=keine selektiert, -1=alle
    '           DisplayArea: 1 wenn Bereichsleser, 2 wenn zugeordnete Leser gezeigt werden sollen
    '           DisplayProg, zeigt Prog-Flag an
    '------------------------------------------------------------------------------------
    Public Function ChooseDevices_lv(ByVal TaggedDevices As Integer,
                                     ByVal HelpID As Integer,
                                     ByVal C1 As String,
                                     ByVal C2 As String,
                                     ByVal SelectMax As Integer,
                                     ByVal DisplayArea As Integer,
                                     ByVal DisplayProg As Boolean) As Integer
        Dim i As Integer
        Dim DbError As Boolean
        Dim i1 As Integer
        Dim spi As Integer
        Dim nCnt As Integer
        Dim DLG As DialogResult
        Dim fLeserDlg3 As lvselF
        Dim x As Integer
        Dim CatchFirstSelect As Boolean
        Dim FirstSelect As String
        Dim AreaProgFlag As Boolean
        Dim itmX As ListViewItem

        ' Any SelectMax other than 0 enables preselection, -1 for all rows and a positive value
        ' for that many leading rows.
        CatchFirstSelect = (SelectMax <> 0)

        FirstSelect = ""

        fLeserDlg3 = New lvselF
        With fLeserDlg3
            .Text = C1
            .frmSelect.Text = C2
        End With

        With fLeserDlg3.lvSelect
            'Image-List wird für alle Listviews gebraucht, die in einer Form benutzt werden
            .SmallIcons = els4F.imgSmallIcons

            If DisplayArea = 1 Then
                'Bereichsnr
                .ColumnHeaders.Add(LG(1049), 140)
                ' In area mode there are only two fixed columns, area name and number, so the
                ' optional columns start at subitem 2 instead of 3.
                .ColumnHeaders.Add(LG(226), MaxI(80, LeserNrLen * 7), HorizontalAlignment.Center)
            Else
                'bereichsbezeichnung, nr
                .ColumnHeaders.Add(LG(255), 140)
                .ColumnHeaders.Add(leser, MaxI(80, LeserNrLen * 7), HorizontalAlignment.Center)
                .ColumnHeaders.Add(LG(169), 50, HorizontalAlignment.Center)
            End If
            If DisplayArea = 2 Then .ColumnHeaders.Add(LG(1040), 100)
            If ShowMandant Then .ColumnHeaders.Add(LG(291), 47, HorizontalAlignment.Center)
            If DisplayProg Then .ColumnHeaders.Add("<!>", 40, HorizontalAlignment.Center)
            .FitColumnWidth0(0, 140)

            'Namen sammeln
            For i = 1 To TaggedDevices
                Dim imageIdx As Integer
                Dim itmIndex As Integer
                Dim itmID As String
                ' The key has the form "D-" & type & "-" & number and is used again below to bring
                ' the last preselected row into view.
                itmID = "D-" & xdevice(i).DeviceTyp.Value & "-" & xdevice(i).DeviceNr
                imageIdx = IconIdx_Device(xdevice(i).DeviceTyp.Value)
                itmX = .ListItems.Add(itmID, xdevice(i).DeviceDesc, imageIdx)
                itmIndex = itmX.Index                           'für add subItem verwenden

                ' The Tag keeps the array index as text, so after the dialog each row maps back to
                ' its xdevice entry.
                itmX.Tag = CStr(i)
                If xdevice(i).DeviceMndt = 0 Then
                    ' Devices with mandant 0 are drawn in the QBColor(1) colour.
                    itmX.ForeColor = ColorTranslator.FromOle(QBColor(1))
                End If

                ' x tracks the subitem column in the same order as the headers, e.g. DisplayArea 2
                ' with mandant and prog columns gives 1 LeserNr, 2 DeviceNr, 3 assigned reader, 4
                ' mandant, 5 flag.
                x = 1
                .xSubItems(itmIndex, x) = xdevice(i).LeserNr  'leserbezeichnung
                If DisplayArea <> 1 Then
                    x = 2
                    .xSubItems(itmIndex, x) = xdevice(i).DeviceNr  'leserart bzw bereichsnr
                End If
                If DisplayArea = 2 Then        'reader
                    incrI(x, 1)
                    .xSubItems(itmIndex, x) = xdevice(i).ZuoDeviceDesc
                End If
                If ShowMandant Then
                    incrI(x, 1)
                    .xSubItems(itmIndex, x) = xdevice(i).DeviceMndt
                End If
                If DisplayProg Then
                    incrI(x, 1)
                    If DisplayArea = 1 Then
                        ' In area mode the flag is read from the database for each row; on an
                        ' error the function returns 0 before the dialog is shown.
                        AreaProgFlag = AREA1.Get_AreaProgFlag(xdevice(i).DeviceNr, DbError)
                        If DbError Then Exit Function

                        If AreaProgFlag Then
                            .xSubItems(itmIndex, x) = "<!>"
                        Else
                            .xSubItems(itmIndex, x) = ""
                        End If
                    ElseIf xdevice(i).ProgFlag = 1 Then
                        .xSubItems(itmIndex, x) = "<!>"
                    Else
                        .xSubItems(itmIndex, x) = ""
                    End If
                End If
                ' With SelectMax 2 the first two rows are selected, and FirstSelect takes the key
                ' of the second, the row where the count reaches 2; later rows are not selected.
                If CatchFirstSelect Then
                    If SelectMax = -1 Then      'alle selektieren
                        itmX.Selected = True
                    Else
                        If .SelectCount < SelectMax Then
                            itmX.Selected = True
                        End If
                        If FirstSelect = "" Then
                            If .SelectCount = SelectMax Then
                                FirstSelect = itmID
                            End If
                        End If
                    End If
                End If
            Next i

            ' When there was no counted preselection but the list has a single row, that row is
            ' selected.
            If FirstSelect <> "" Then
                .SelectKeyItem(FirstSelect, False, True, True)
            ElseIf .ListItems.Count = 1 Then
                .ListItems(0).Selected = True
            End If
        End With
        fLeserDlg3.HelpContextID = HelpID

        DLG = fLeserDlg3.ShowDialog()

        'wait until ESC was handled
        DoEvents(False)

        ' Any result other than OK returns 0 and leaves xdevice untouched.
        If DLG <> DialogResult.OK Then
            fLeserDlg3.Unload()
            fLeserDlg3 = Nothing
            Exit Function
        End If

        With fLeserDlg3.lvSelect
            ' Selected rows are counted for the result, while unselected rows find their array
            ' entry through the Tag and are marked "cancel".
            For i1 = 0 To .ListItems.Count - 1
                If .ListItems(i1).Selected Then
                    incrI(nCnt, 1)
                Else
                    spi = valI(CStr(.ListItems(i1).Tag))
                    xdevice(spi).DeviceTypDesc = "cancel"
                End If
            Next i1
        End With
        fLeserDlg3.Unload()
        fLeserDlg3 = Nothing

        ChooseDevices_lv = nCnt
    End Function


    Public Sub Set_DevStat(ByVal DeviceTyp As String,
                           ByVal stat As String,
                           ByVal itmX As ListViewItem,
                           ByVal StatusIdx As Integer)
        Dim s1 As String
        Dim DbError As Boolean
        Dim TAReLL As Integer
        Dim sValue As Boolean
        Dim h As String
        Dim DoDeviceCore As Boolean
        Dim l As Integer
        Dim b As Integer
        Dim w1 As String
        Dim w2 As String
        Dim Level As Integer
        Dim Percent As Integer
        Dim i As Integer

        ' Only types for which Device_IsOnline2Device holds and whose status is exactly four
        ' characters long are decoded; TAReLL serves here as that length.
        If Device_IsOnline2Device(DeviceTyp, False) Then
            TAReLL = 4
            sValue = (Len(stat) = TAReLL)
        Else
            sValue = False
        End If

        If sValue Then
            '   Status ist HexString
            For i = 1 To TAReLL
                s1 = Mid$(stat, i, 1)
                If (s1 >= "0") And (s1 <= "9") Then
                    'true
                ElseIf (s1 >= "A") And (s1 <= "F") Then
                    'true
                Else
                    sValue = False
                    Exit For
                End If
            Next
        End If

        ' A status that is not decoded is shown as it is, except for type 14, which gets LG(351).
        If Not sValue Then
            Select Case DeviceTyp
                Case "14"
                    itmX.SubItems(StatusIdx).Text = LG(351)
                Case Else
                    itmX.SubItems(StatusIdx).Text = stat
            End Select
            Exit Sub
        End If

        DoDeviceCore = True

        ' The first two hex digits become l and the last two b, e.g. "8101" gives l = 129 and b =
        ' 1.
        l = valHexStrI(Mid$(stat, 1, 2))
        b = valHexStrI(Mid$(stat, 3, 2))
        Select Case DeviceTyp
            Case "11" 'LSU Bereich
                ' For type 11, bit 0 of l chooses between LG(282) and LG(283) and bit 0 of b
                ' chooses between LG(280) and LG(279) in the next column.
                If (l And &H1) = 0 Then
                    itmX.SubItems(StatusIdx).Text = LG(283)
                Else
                    itmX.SubItems(StatusIdx).Text = LG(282)
                End If
                If (b And &H1) = 0 Then
                    itmX.SubItems(StatusIdx + 1).Text = LG(279)
                Else
                    itmX.SubItems(StatusIdx + 1).Text = LG(280)
                End If
                DoDeviceCore = False

            Case "12"
                ' The high nibble of l is turned into four binary characters; with DoorContactMFS
                ' = 2 the second character alone decides between LG(282) and LG(283).
                h = bin4(l \ &H10)
                If DoorContactMFS Then
                    If Mid$(h, DoorContactMFS, 1) = "0" Then itmX.SubItems(StatusIdx).Text = LG(282) Else itmX.SubItems(StatusIdx).Text = LG(283)
                Else
                    itmX.SubItems(StatusIdx).Text = using1S(LG(278), h)
                End If
                ' The low three bits of b: 0 gives LG(279), 1 gives LG(280), and any other value
                ' is shown in binary through LG(281).
                Select Case (b And &H7)
                    Case 0
                        itmX.SubItems(StatusIdx + 1).Text = LG(279)
                    Case 1
                        itmX.SubItems(StatusIdx + 1).Text = LG(280)
                    Case Else
                        itmX.SubItems(StatusIdx + 1).Text = using1S(LG(281), bin4(b And &H7))
                End Select
                DoDeviceCore = False

            Case "13" 'LSU Hof
                If (l And &H1) = 0 Then
                    itmX.SubItems(StatusIdx).Text = LG(283)
                Else
                    itmX.SubItems(StatusIdx).Text = LG(282)
                End If
                DoDeviceCore = False

            Case "15", "32", "34", "36", "3C", "3E", "3F"
                ' These types show all of l through bin4revers, and the second column is left
                ' unchanged.
                h = bin4revers(l)
                itmX.SubItems(StatusIdx).Text = using1S(LG(278), h)
                DoDeviceCore = False
            Case "16"
                Dim xField As String = "DX_S1"
                Dim xposFlag As Integer
                xposFlag = 6
                ' The DeviceNr for the lookup is taken from the item name, from character 6 onward
                ' or from character 3 if the name is shorter than 10 characters.
                If Len(itmX.Name) < 10 Then xposFlag = 3
                Dim xWhere As String = "where DeviceNr=" & Mid$(itmX.Name, xposFlag)
                s1 = Get_Field("quadalin.Devices", xField, xWhere, DbError, False)
                ' On a database error the subitems are left as they were.
                If DbError Then Exit Sub
                TAReLL = valI(s1)
                ' Bit 0 of DX_S1 inverts the reading of bit 0 of l: LG(282) when the two bits
                ' differ, LG(283) when they match.
                sValue = ((TAReLL And &H1) = 0)
                If (l And &H1) = 1 Then
                    If sValue Then
                        itmX.SubItems(StatusIdx).Text = LG(282)
                    Else
                        itmX.SubItems(StatusIdx).Text = LG(283)
                    End If
                Else
                    If sValue Then
                        itmX.SubItems(StatusIdx).Text = LG(283)
                    Else
                        itmX.SubItems(StatusIdx).Text = LG(282)
                    End If
                End If
                DoDeviceCore = False

            Case "18"
                ' Bits 0 and 1 of l: neither set shows dots, bit 0 gives LG(282), only bit 1 gives
                ' LG(283); bits 2 and 3 likewise give dots, LG(280) for bit 2 and LG(279) for bit
                ' 3 alone.
                If (l And &H3) = 0 Then
                    itmX.SubItems(StatusIdx).Text = ".........."
                ElseIf (l And &H1) = 1 Then
                    itmX.SubItems(StatusIdx).Text = LG(282)
                Else
                    itmX.SubItems(StatusIdx).Text = LG(283)
                End If
                If (l And &HC) = 0 Then
                    itmX.SubItems(StatusIdx + 1).Text = ".........."
                ElseIf (l And &H4) = &H4 Then
                    itmX.SubItems(StatusIdx + 1).Text = LG(280)
                Else
                    itmX.SubItems(StatusIdx + 1).Text = LG(279)
                End If
                DoDeviceCore = False
            Case "22", "4B", "4F"
                ' A byte of 255 shows LG(351); otherwise bits 4, 5 and 0 of b form a pattern, e.g.
                ' b = &H11 gives "10--1---".
                If b = 255 Then
                    w2 = LG(351)
                Else
                    If (b And &H10) = 0 Then w1 = "0" Else w1 = "1"
                    If (b And &H20) = 0 Then w1 &= "0" Else w1 &= "1"
                    If (b And &H1) = 0 Then w1 &= "--0" Else w1 &= "--1"
                    w2 = w1 & "---"
                End If
                If l = 255 Then
                    w1 = LG(351)
                Else
                    ' The top two bits of l give a level from 0 to 3 and the low six bits a
                    ' percentage, e.g. l = &H5F gives level 1 and (31*100)\63 = 49, while l = &H3F
                    ' gives level 0 and 100.
                    Level = (l And &HC0) \ &H40
                    Percent = ((l And &H3F) * 100) \ 63
                    If Level = 0 AndAlso Percent >= 50 Then
                        w1 = LG(1468) & ": " & LG(9)
                    ElseIf Level = 0 Then
                        w1 = Format2(LG(1468), LG(9))
                    Else
                        ' A nonzero level is shown as that many "!" characters passed through
                        ' AddHdLR.
                        w1 = LG(1468) & ": " & AddHdLR(StringS("!", Level))
                    End If
                End If
                itmX.SubItems(StatusIdx).Text = w2
                itmX.SubItems(StatusIdx + 1).Text = w1
                DoDeviceCore = False
            Case Else
        End Select

        ' Only types without a case above reach here: they show the raw status and "????" in the
        ' next column.
        If Not DoDeviceCore Then
        Else
            itmX.SubItems(StatusIdx).Text = stat
            itmX.SubItems(StatusIdx + 1).Text = "????"
        End If
    End Sub

End Module
