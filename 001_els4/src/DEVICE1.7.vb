' Registers a new device or reopens an existing one, and is driven by one call to Insert_Device
' that either receives a fixed device type or lets the user pick one in the shared selectF dialog.
' The type list is built from feature flags and a reader limit and read from
' quadalin.Device_Typen. The serial number is then fixed, numbered or asked for in geraetenrF, and
' quadalin.VDevices is checked for an existing entry. A new device is either created and linked to
' its handheld inside a commit/rollback sequence, or handed to deviceF through the shared device
' record. The mandant checks can also move an unassigned existing device to the current mandant.
Option Strict Off
Option Explicit On

Imports skctrl4.ctrl_lv
Imports skwcomm4.COMM1

Partial Module DEVICE1

    ''' <summary>
    ''' Returns True only when one of the deviceF dialogs was opened for the new or found device;
    ''' every abort, cancel or error path, and the path that moves a device between mandants,
    ''' returns False.
    ''' </summary>
    Function Insert_Device(ByVal xHandheldNr As String, ByVal xDeviceTyp As String) As Boolean
        'xHandheldNr = Nummer des Handhelds, an den der Leser angeschlossen wird; ansonsten ""
        'xDeviceTyp  = Typ des Gerätes (als string); xDeviceTyp bzw. xHandheldNr  muß angegeben werden
        Dim xB, B As Boolean
        Dim result As DialogResult
        Dim i, xHandheldMandantNr, xNr, xCount, ix1 As Integer
        Dim xDTyp, xSNr, xHelp As String
        Dim xDevTypText, xDevSel2 As String
        Dim xOption, N1, xHDTyp, xModemTypes As String
        Dim Anz, xMaxXXX, xMax, xMaxMandanten As Integer
        Dim xUpdate, xMandUpdate, xAccessPtG, xMore, xCancel As Boolean
        Dim xAnz2 As Integer
        Dim xLineNr, xDeviceNr, xHandheldXGeraetNr, xStartGruppenNr, xStopGruppenNr As Integer
        Dim SelX(,) As String
        Dim xwtfix, xHAENDLER_VERSION As Boolean
        Dim xTable, xAction, xFields, xWhere, xOrder As String
        Dim xPTgDevices() As String
        Dim xHandheld As ZuoDeviceType = Nothing
        Dim xZuordUpdate As Boolean
        Dim SelectForm As selectF
        Dim xModemGeraet As Boolean
        Dim ModemUpdate As Boolean
        Dim ly2 As ListViewItem

        'xDeviceTyp ist entweder explizit angegeben oder wird aus xHandheldNr ermittelt
        'ist xDeviceTyp ungültig -> Fehler

        'xDeviceTyp xHandheldNr
        '-----------------------
        '<>"" <>""     nicht möglich
        '""   <>""     xDeviceTyp aus xHandheldNr ermitteln
        '<>""   ""     xDeviceTyp kann, muß aber nicht explizit angegeben werden
        '""     ""     nicht möglich

        Insert_Device = False

        ' xHandheld is a structure that later receives the handheld's number, type and flags, so
        ' it is initialized before any field is set.
        xHandheld.Initialize()
        xSNr = ""
        xDevTypText = ""
        xHDTyp = ""
        xModemTypes = ""

        els4F.lv12_Unselect(False)

        ' Quotes are stripped and the list is split on commas, so "'11','3C'" yields the elements
        ' 11 and 3C; an empty xDeviceTyp yields a single empty element that matches no case.
        xPTgDevices = Split(Replace(xDeviceTyp, "'", "", 1, -1, CompareMethod.Text), ",", -1, CompareMethod.Text)
        For i = 0 To UBound(xPTgDevices)
            Select Case xPTgDevices(i)
                ' The loop exits after the first element that is one of these types, so the count
                ' of existing devices of these types is read and checked at most once.
                Case "11", "12", "13", "14", "15", "16", "18", "20", "21", "22", "32", "34", "36", "3C", "3E", "3F", "40", "41", "42", "49", "4B", "4D", "4F" 'old VS
                    xCount = Get_Count("quadalin.Devices", using1S("where DeviceTyp in (#)", "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'"), 0, B)
                    If B Then GoTo ex
                    ' At or above MAX_LESER, a HAENDLER_VERSION build only sets xHAENDLER_VERSION,
                    ' which later keeps types 11 to 49 out of the offered list; other builds show
                    ' the limit message and abort.
                    If xCount >= MAX_LESER Then
                        If HAENDLER_VERSION Then
                            xHAENDLER_VERSION = True
                        Else
                            xOption = LG(298) & vbNewLine
                            xOption = xOption & using1I(LG(299), MAX_LESER)
                            MsgBox1(xOption, MsgBoxStyle.Information, "")
                            GoTo ex
                        End If
                    End If
                    Exit For
            End Select
        Next

        ' With mandant selection active and a numeric handheld number, a handheld that still has
        ' mandant 0 and is of type 0A, 0B or FF is rejected with an error message before any
        ' dialog opens.
        If mandant.MandantSel AndAlso IsNumeric(xHandheldNr) Then
            'xHandheld kann nur Mitglied von 'xMandantNr' sein
            xHandheldMandantNr = Get_Device_Mandant(valI(xHandheldNr), B)
            If B Then GoTo ex
            If xHandheldMandantNr = 0 Then
                'aber noch nichts zugeordnet
                xOption = Get_DeviceTyp(xHandheldNr, B)
                If B Then GoTo ex
                Select Case xOption
                    Case "0A", "0B", "FF" 'xHandheld ist ein Server oder ein Server-Modem
                        'Standalone-Server
                        MandantDeviceErrInfo(xOption, xHandheldNr, LG(1101), B)
                        GoTo ex
                End Select
            End If
        End If

        ' A length of 0 lets the user pick from every type the flags enable; exactly 2 characters
        ' is a single fixed type and skips the selection dialog; any other length is taken as a
        ' quoted list and becomes the offered set itself.
        Select Case Len(xDeviceTyp)
            Case 0
                xwtfix = True
            Case 2
                xwtfix = False

            Case Else 'Devicetyp = Deskint, Modem
                xwtfix = True
                xHDTyp = xDeviceTyp

        End Select

        If xwtfix Then
            'xDeviceTyp fixieren
            If xHDTyp <> "" Then
                ' xOption becomes the contents of the SQL "in (...)" list, so it must stay a
                ' comma-separated list of quoted type codes.
                xOption = xHDTyp
            Else
                If AUSSENSTELLEN Then
                    ' The modem types are read only when AUSSENSTELLEN is set, and they are added
                    ' to the list further down under the same flag.
                    xModemTypes = MODEM1.Get_ModemTypes(B)
                    If B Then GoTo ex
                End If
                xOption = ""
                If XXX_PG1_DEVICES Then
                    xOption = AddByComma(xOption, AddHk("04"))
                    If UserIsQuadalin Then xOption = AddByComma(xOption, AddHk("05"))
                End If
                If XXX_V10_DEVICES Then
                    xOption = AddByComma(xOption, AddHk("06"))
                    If UserIsQuadalin Then xOption = AddByComma(xOption, AddHk("07"))
                End If
                If XXX_PDA_DEVICES Then
                    xOption = AddByComma(xOption, AddHk("08"))
                    If UserIsQuadalin Then xOption = AddByComma(xOption, AddHk("09"))
                End If
                If XXX_BUT_LESER Then
                    xOption = AddByComma(xOption, AddHk("0E"))
                End If
                If XXX_ACM_LESER Then
                    xOption = AddByComma(xOption, AddHk("31"))
                End If
                If AUSSENSTELLEN Then
                    xOption = AddByComma(xOption, xModemTypes)
                End If
                ' When the reader limit was reached in a HAENDLER_VERSION build, none of these
                ' types is offered.
                If Not xHAENDLER_VERSION Then
                    xOption = AddByComma(xOption, "'11','12','13'")
                    If XXX_V10_DEVICES Then xOption = AddByComma(xOption, "'14'")
                    If XXX_OEM_DEVICES Then xOption = AddByComma(xOption, "'15'")
                    If XXX_BUT_DEVICES Then xOption = AddByComma(xOption, "'16'")
                    If XXX_PTG_DEVICES Then xOption = AddByComma(xOption, "'18'")
                    If XXX_ACM_DEVICES Then xOption = AddByComma(xOption, "'32'")
                    If XXX_PRO_DEVICES Then xOption = AddByComma(xOption, "'49'") : xOption = AddByComma(xOption, "'21'")
                End If
            End If

            ' Room for 20 rows of 2 columns; the columns follow the xFields order from index 1, so
            ' SelX(i, 1) is DeviceTyp and SelX(i, 2) is Beschreibung, and xAnz2 receives the
            ' number of rows read.
            xNr = 20
            xMax = 2
            ReDim SelX(xNr, xMax)

            xTable = "quadalin.Device_Typen"
            xFields = "DeviceTyp,Beschreibung"
            xWhere = using1S("where DeviceTyp in (#)", xOption)
            xOrder = "order by DeviceTyp"
            xB = ReadXRowsXFields(xTable, xFields, xWhere, xOrder, xMax, xNr, SelX, 100, xAnz2, xMore, 0, 0)
            If Not xB Then
                SelX = Nothing
                GoTo ex
            End If

            ' An empty handheld number and the markers X0 and X1 give a generic title suffix. A
            ' real handheld number adds its description and its type, and a handheld of type 0A or
            ' 0B sets xModemGeraet, which hides types 21 and 49 below.
            Select Case xHandheldNr
                Case "", "X0", "X1"
                    xDevSel2 = " ..." 'neues Gerät oder Leser im Handheld
                Case Else
                    N1 = Get_DeviceDesc(xHandheldNr, B)
                    If B Then
                        SelX = Nothing
                        GoTo ex
                    End If
                    xDevSel2 = using1S(" <#>", N1)
                    xAction = Get_DeviceTyp(xHandheldNr, B)
                    If B Then
                        SelX = Nothing
                        GoTo ex
                    End If
                    Select Case xAction
                        Case "0A", "0B" 'xHandheld ist eine Telefonbox
                            xModemGeraet = True
                    End Select
            End Select

            SelectForm = selectF
            ' The title is chosen by the first listed quoted type found in xDeviceTyp; an empty
            ' xDeviceTyp always falls through to the generic LG(300) title.
            If InStr(1, xDeviceTyp, AddHk("04"), CompareMethod.Text) > 0 Then
                SelectForm.Text = LG(1059) & xDevSel2
            ElseIf InStr(1, xDeviceTyp, AddHk("05"), CompareMethod.Text) > 0 Then
                SelectForm.Text = LG(1059) & xDevSel2
            ElseIf InStr(1, xDeviceTyp, AddHk("06"), CompareMethod.Text) > 0 Then
                SelectForm.Text = LG(1059) & xDevSel2
            ElseIf InStr(1, xDeviceTyp, AddHk("07"), CompareMethod.Text) > 0 Then
                SelectForm.Text = LG(1059) & xDevSel2
            ElseIf InStr(1, xDeviceTyp, AddHk("08"), CompareMethod.Text) > 0 Then
                SelectForm.Text = LG(1059) & xDevSel2
            ElseIf InStr(1, xDeviceTyp, AddHk("09"), CompareMethod.Text) > 0 Then
                SelectForm.Text = LG(1059) & xDevSel2
            ElseIf InStr(1, xDeviceTyp, AddHk("0A"), CompareMethod.Text) > 0 Then
                SelectForm.Text = LG(1074) & xDevSel2 'Telefonmodem 0A
            ElseIf InStr(1, xDeviceTyp, AddHk("0B"), CompareMethod.Text) > 0 Then
                SelectForm.Text = LG(1074) & xDevSel2 'Telefonmodem 0B
            ElseIf InStr(1, xDeviceTyp, AddHk("FF"), CompareMethod.Text) > 0 Then
                SelectForm.Text = LG(1045) & xDevSel2
            Else
                SelectForm.Text = LG(300) & xDevSel2 'Gerätetyp
            End If
            SelectForm.lblSelect.Text = LG(301)
            SelectForm.lvSelect.Clear(True)
            SelectForm.lvSelect.ColumnHeaders.Add(LG(302), CPixelsX(3085), HorizontalAlignment.Left)
            SelectForm.lvSelect.ColumnHeaders.Add(LG(303), CPixelsX(1725), HorizontalAlignment.Left)
            SelectForm.lvSelect.MultiSelect = False
            SelectForm = Nothing

            ' xMaxMandanten is passed as the third argument of ListItems.Add, and only rows with a
            ' value of 2 or more are added. Unlisted types get 2 and stay in the list, while 21
            ' and 49 get 0 and are dropped under a 0A/0B handheld.
            For i = 1 To xAnz2
                Select Case SelX(i, 1)
                    Case "04", "05", "06", "07"
                        xMaxMandanten = 4
                    Case "08", "09"
                        xMaxMandanten = 18
                    Case "0A", "0B"
                        xMaxMandanten = 7
                    Case "0E"
                        xMaxMandanten = 19
                    Case "11"
                        xMaxMandanten = 3
                    Case "12"
                        xMaxMandanten = 6
                    Case "13"
                        xMaxMandanten = 10
                    Case "14"
                        xMaxMandanten = 11
                    Case "15"
                        xMaxMandanten = 17
                    Case "16"
                        xMaxMandanten = 19
                    Case "18"
                        xMaxMandanten = 24
                    Case "21"
                        If xModemGeraet Then
                            xMaxMandanten = 0
                        Else
                            xMaxMandanten = 35
                        End If
                    Case "31"
                        xMaxMandanten = 30
                    Case "32"
                        xMaxMandanten = 30
                    Case "3C"
                        xMaxMandanten = 30
                    Case "3E"
                        xMaxMandanten = 30
                    Case "3F"
                        xMaxMandanten = 34
                    Case "49"
                        If xModemGeraet Then
                            xMaxMandanten = 0
                        Else
                            xMaxMandanten = 33
                        End If
                    Case Else
                        xMaxMandanten = 2
                End Select

                ' Each row's key is "gtyp-" plus the type code, for example "gtyp-31". The
                ' selection code below relies on this prefix length when it reads the type back
                ' from the key.
                If xMaxMandanten >= 2 Then
                    xHelp = using1S("gtyp-#", SelX(i, 1))
                    ly2 = selectF.lvSelect.ListItems.Add(xHelp, SelX(i, 2), xMaxMandanten)
                    ly2.SubItems.Add(SelX(i, 1))
                    ' Type 0E adds a second row keyed "gtyp-0E16". After it is added, ly2 points
                    ' to that extra row, so the following sub-item changes act on it.
                    If SelX(i, 1) = "0E" Then
                        xHelp = using1S("gtyp-#", "0E16")
                        ly2 = selectF.lvSelect.ListItems.Add(xHelp, SelX(i, 2) & " -> " & xDeviceTypen(22), xMaxMandanten) 'Spezialfall ...
                        ly2.SubItems.Add(Format2("0E", "16"))
                    End If
                    ' For these types the visible type column is replaced by "...", so after
                    ' selection the real code must be taken from the item key instead of the
                    ' sub-item.
                    Select Case SelX(i, 1)
                        Case "31", "32", "21", "49"
                            ly2.SubItems(1).Text = "..."
                    End Select
                    If SelX(i, 1) = "31" Then
                        ly2.Text = Format2(LG(1549), xDeviceTypen(49)) 'ACM (12000)
                    End If
                End If
            Next
            SelX = Nothing

            selectF.HelpContextID = 4210
            result = selectF.ShowDialog()
            DoEvents(False)
            ' Any result other than OK, such as closing or cancelling the dialog, ends the
            ' function with False.
            If result <> Windows.Forms.DialogResult.OK Then GoTo ex

            xDTyp = ""
            With selectF.lvSelect
                ' Only the first selected item is used, because MultiSelect was switched off and
                ' every branch leaves the loop.
                For i = 0 To .ListItems.Count - 1
                    If .ListItems(i).Selected Then
                        xDTyp = selectF.lvSelect.ListItems(i).SubItems(1).Text
                        xDevTypText = selectF.lvSelect.ListItems(i).Text
                        ' The extra 0E row, recognized by the sub-item "0E (16)", keeps type 0E
                        ' but takes its description from xDeviceTypen(14). The plain 0E row
                        ' instead gets the fixed serial number FFFFFFFF, which skips the
                        ' serial-number dialog.
                        If xDTyp = "0E (16)" Then 'Spezialfall ...
                            xDTyp = "0E"
                            xDevTypText = xDeviceTypen(14)
                        ElseIf xDTyp = "0E" Then
                            xSNr = "FFFFFFFF"
                        ElseIf xDTyp <> "..." Then
                            Exit For
                        Else
                            ' A "..." sub-item means the code is read from the key: for "gtyp-49",
                            ' Mid from position 6 with length 2 gives "49".
                            xDTyp = Mid(selectF.lvSelect.ListItems(i).Name, 6, 2)
                            Exit For
                        End If
                        Exit For
                    End If
                Next i
            End With
            If xDTyp = "" Then
                MsgBoxDbg("Internal error (DeviceTyp) in 'Insert_Device()'", MsgBoxStyle.Exclamation, "")
                GoTo ex
            End If
        Else
            ' A fixed two-character type is used as given, and only its description is read.
            xDTyp = xDeviceTyp
            xDevTypText = Get_DeviceTypDesc(xDeviceTyp, B)
            If B Then GoTo ex
        End If

        Select Case xDTyp
            Case "0A", "0B", "FF" 'ServerModem
                ' Server and modem types are numbered automatically: the highest existing serial
                ' number of that type plus 1, for example 41 becomes 42, passed to str0 with width
                ' 8.
                Anz = Get_Result("quadalin.Devices", "max(DeviceSerienNr)", using1S("where DeviceTyp='#'", xDTyp), B)
                If B Then GoTo ex
                Anz += 1
                xSNr = str0(Anz, 8)
            ' Type 09 likewise receives a fixed serial number, so neither 05, 07 nor 09 opens the
            ' serial-number dialog.
            Case "05", "07" 'feste Seriennummer, da eine Seriennummer <> 'FFFFFFFF' in diesen Fällen zwar toleriert, aber nicht aktzeptiert wird (wegen: Double entry due to wrong VersionInfo!)
                xSNr = "FFFFFFFF"
            Case "09"
                xSNr = "04072322"
        End Select

        ' When no serial number was fixed above, geraetenrF collects it through the shared device
        ' record. Type and serial number are then read back from that record, because the dialog
        ' may change both.
        If xSNr = "" Then
            device.DeviceTyp.Value = xDTyp
            device.DeviceTypDesc = xDevTypText
            device.DeviceSNr.Value = ""
            If ELSLINE_ONLINE2 Then
                ' CInt(True) is -1 in VB, so Math.Abs turns the comparison into 1 for the X1
                ' marker and 0 for everything else.
                device.OnlineStatus = Math.Abs(CInt(xHandheldNr = "X1"))
            Else
                device.OnlineStatus = 0
            End If

            result = geraetenrF.ShowDialog()
            DoEvents(False)
            geraetenrF.Unload()
            If result <> Windows.Forms.DialogResult.OK Then GoTo ex
            xDTyp = device.DeviceTyp.Value
            xSNr = device.DeviceSNr.Value
        End If

        ' One row of six columns in xFields order: 1 DT_Beschreibung, 2 Beschreibung, 3 DeviceNr,
        ' 4 DeviceTyp, 5 MandantNr, 6 LeserNr.
        xNr = 1
        xMax = 6
        ReDim SelX(xNr, xMax)

        xTable = "quadalin.VDevices"
        xFields = "DT_Beschreibung,Beschreibung,DeviceNr,DeviceTyp,MandantNr,LeserNr"
        ' Type 18 on a multi-line installation with more than one line is matched by serial number
        ' with the fifth character as a wildcard, so any sub-slot of the same serial number counts
        ' as existing.
        xAccessPtG = xDTyp = "18" And (LINE1.MultiLine And LINE1.xLineCount > 1)
        If xAccessPtG Then
            ' The fifth character is replaced by the LIKE wildcard "_", for example 12345678
            ' becomes 1234_678; embedded quotes are doubled before the values go into the SQL
            ' text.
            xHelp = Mid(xSNr, 1, 4) & "_" & Mid(xSNr, 6)
            xWhere = using2S("where DeviceTyp='#' and DeviceSerienNr like '#'", Replace(xDTyp, "'", "''"), Replace(xHelp, "'", "''"))
            xOrder = "order by DeviceSerienNr"
        Else
            xWhere = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", Replace(xDTyp, "'", "''"), Replace(xSNr, "'", "''"))
            xOrder = ""
        End If
        xB = ReadXRowsXFields(xTable, xFields, xWhere, xOrder, xMax, xNr, SelX, 100, xAnz2, xMore, 0, 0)
        If Not xB Then
            SelX = Nothing
            GoTo ex
        End If

        ' A row found means the type and serial number are already registered, so the user is
        ' never offered a duplicate insert; what happens next depends on the mandant and on the
        ' type-18 slot case.
        If xAnz2 > 0 Then
            xOption = SelX(1, 1) & ": " & using2S("#.#", xDTyp, xSNr)
            If MANDANTEN_VERSION AndAlso Not ShowMandant Then
                ' Only when the found device belongs to another mandant; a device already in the
                ' current mandant goes straight to the slot or edit handling below.
                If SelX(1, 5) <> CStr(mandant.MandantNr) Then
                    'Das Gerät ist noch keinem Mandanten zugeordnet
                    If HAENDLER_VERSION And SelX(1, 5) = "0" Then
                        ix1 = valI(SelX(1, 3))
                        ' xB becomes True only when exactly one VMandantenDevice row links this
                        ' device to the current mandant. In that case the move offer is skipped
                        ' and processing continues with the slot or edit handling.
                        xB = Get_Count("quadalin.VMandantenDevice", "where DeviceNr=" & ix1 & " and MandantNr=" & mandant.MandantNr, 0, B) = 1
                        If B Then
                            SelX = Nothing
                            GoTo ex
                        End If
                        If xB = False Then
                            xOption = using2S(LG(883), xOption, SelX(1, 2)) 'Das Gerät "#1" soll von Mandant 0 zu Mandant #2 verschoben werden.
                            xOption = xOption & vbNewLine & LG(884)
                            ' After confirmation the tree is switched first, then the device and,
                            ' if present, its linked handheld with mandant 0 are added to the
                            ' current mandant, and the lists are refreshed. Whether or not the
                            ' user confirms, the function ends afterwards with False.
                            If MsgBox1(xOption, MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                If DEFAULT_ELS_VERSION Then
                                    els4F.Select_tv1("tvlv-geraet", True, False)
                                Else
                                    els4F.Select_tv1("tvlv-area", True, False)
                                End If
                                If Insert_MandantenDevice(ix1, mandant.MandantNr, True, ModemUpdate) Then
                                    xMandUpdate = True
                                    If ModemUpdate AndAlso DEFAULT_ELS_VERSION Then xZuordUpdate = True
                                    'evtl. zugeordneten ServerModem auch anhaengen
                                    Get_Device_Zuordnung(ix1, xHandheld, B)
                                    If B Then
                                        SelX = Nothing
                                        GoTo ex
                                    End If
                                    ' The linked device is added to the mandant only when a link
                                    ' exists (DeviceNr above 0) and it still has mandant 0.
                                    If xHandheld.DeviceNr > 0 AndAlso xHandheld.MandantNr = 0 Then
                                        If Insert_MandantenDevice(xHandheld.DeviceNr, mandant.MandantNr, True, ModemUpdate) Then
                                            If ModemUpdate AndAlso DEFAULT_ELS_VERSION Then
                                                Insert_Device_lv12(els4F.lv1, els4F.lv2, xHandheld.DeviceNr, False)
                                            End If
                                        End If
                                    End If
                                    If xZuordUpdate Then
                                        Insert_Device_lv12(els4F.lv1, els4F.lv2, ix1, True)
                                        els4F.lv2.DoClick(True)
                                    ElseIf xMandUpdate Then
                                        Search_Device(ix1, True)
                                    End If
                                End If
                            End If
                            SelX = Nothing
                            GoTo ex
                        End If
                    Else
                        ' A device owned by another mandant cannot be taken over here; the message
                        ' tells the user to finish the registration instead, and the function
                        ' ends.
                        xOption = using2S(LG(304), xOption, SelX(1, 2)) 'Das Gerät "#1" ist schon dem Mandanten "#2" zugeordnet.
                        xOption = xOption & vbNewLine & LG(305) 'Eine nochmalige Zuordnung ist deshalb nicht möglich; schließen Sie die Anmeldung bitte ab.
                        MsgBox1(xOption, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly)
                        SelX = Nothing
                        GoTo ex
                    End If
                End If
            End If

            ' Sub-slots 1 to 8 are tried in the fifth serial-number character. xMaxXXX keeps the
            ' first free slot and xCount the number taken. For example, with slots 1 and 2 in use,
            ' xMaxXXX is 3 and xCount is 2.
            If xAccessPtG Then
                'bei X0,X1 fehlt immer xHandheldNr
                xMaxXXX = 0
                xCount = 0
                xFields = "DeviceSerienNr"
                For i = 1 To 8
                    xHelp = Mid(xSNr, 1, 4) & i & Mid(xSNr, 6)
                    xWhere = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", Replace(xDTyp, "'", "''"), Replace(xHelp, "'", "''"))
                    xHelp = Get_Field(xTable, xFields, xWhere, B, False)
                    If B Then
                        SelX = Nothing
                        GoTo ex
                    End If
                    If xHelp = "" Then
                        If xMaxXXX = 0 Then xMaxXXX = i
                    Else
                        xCount += 1
                    End If
                Next
                ' The value derived from characters 7 and 8 of the serial number is shown together
                ' with the count of taken slots in the LG(1290) message.
                xNr = valHexStrB(Mid(xSNr, 7, 2))
                xOption = using2I(LG(1290), xNr, xCount)
                If xMaxXXX > 0 Then
                    xOption = xOption & vbNewLine & LG(1291)
                    If MsgBox1(xOption, MsgBoxStyle.Information Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then
                        SelX = Nothing
                        GoTo ex
                    End If
                    ' On confirmation, the fifth character is overwritten with the free slot
                    ' number, and the code continues to create the device with that serial number.
                    Mid(xSNr, 5, 1) = CStr(xMaxXXX)
                Else
                    ' All eight slots taken: the message is shown without a choice and the
                    ' function ends.
                    MsgBox1(xOption, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly)
                    SelX = Nothing
                    GoTo ex
                End If
            Else
                ' For any other existing device, the user may open it in deviceF in update mode
                ' with its number, type and line number; declining ends the function.
                xOption = using2S(LG(306), xOption, Format2(SelX(1, 2), SelX(1, 6)))
                xOption = xOption & vbNewLine & LG(307)
                If MsgBox1(xOption, MsgBoxStyle.Information Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then
                    SelX = Nothing
                    GoTo ex
                End If
                deviceF.Tag = "update"
                device.DeviceNr = valI(SelX(1, 3))
                device.DeviceTyp.Value = SelX(1, 4)
                SelX = Nothing

                device.LineNr = LINE1.Get_LineNr(device.DeviceNr, B)
                If B Then GoTo ex
                deviceF.ShowDialog()
                pause(100)
                xUpdate = True
                GoTo ex
            End If
        End If
        SelX = Nothing

        ' A handheld number or X0/X1 marker means a new registration that, for reader types, is
        ' created here and linked automatically.
        If xHandheldNr <> "" Then
            'Neu-Anmeldung & automatische Zuordnung an 'xHandheldNr'
            Select Case xDTyp
                Case "04", "05", "06", "07", "08", "09", "FF"
                    xLineNr = 0
                Case "0A", "0B"
                    xLineNr = LINE1.Select_LineNr(0, xDTyp, xSNr, B, xCancel)
                    If (B Or xCancel) Then GoTo ex
                ' Reader types are created directly. X0 and X1 use the current mandant with the
                ' values 0 or 1 for xHandheldXGeraetNr, and only X1 asks for a line. A real
                ' handheld supplies its own mandant and type flags and triggers the link step.
                Case Else
                    xZuordUpdate = False
                    Select Case xHandheldNr
                        Case "X0"
                            xHandheldMandantNr = mandant.MandantNr
                            xHandheldXGeraetNr = 0
                            xLineNr = 0
                        Case "X1"
                            xHandheldMandantNr = mandant.MandantNr
                            xHandheldXGeraetNr = 1
                            xLineNr = LINE1.Select_LineNr(0, xDTyp, xSNr, B, xCancel)
                            If (B Or xCancel) Then GoTo ex
                        Case Else
                            ' With ShowMandant the new device takes the handheld's own mandant;
                            ' otherwise it takes the currently selected one.
                            If ShowMandant Then
                                xHandheldMandantNr = Get_Device_Mandant(valI(xHandheldNr), B)
                                If B Then GoTo ex
                            Else
                                xHandheldMandantNr = mandant.MandantNr
                            End If
                            xHandheld.DeviceNr = valI(xHandheldNr)
                            xHandheld.DeviceTyp.Value = Get_DeviceTyp(xHandheldNr, B)
                            If B Then GoTo ex
                            Select Case xHandheld.DeviceTyp.Value
                                Case "04", "05", "06", "07"
                                    xHandheld.IsProgramer = True
                                    xLineNr = 0
                                Case "08", "09"
                                    xHandheld.IsProgramer = True
                                    xLineNr = 0
                                Case "0A", "0B"
                                    xHandheld.IsModem = True
                                    xLineNr = 0
                                Case "0E", "31", "33", "35", "3D"
                                    xLineNr = 0
                                Case "FF"
                                    xHandheld.IsArea = True
                                    xLineNr = 0
                                Case Else
                                    xLineNr = 0
                            End Select
                            xZuordUpdate = True
                    End Select

                    ' Insert, online command, link and list update run before Commit. A failure in
                    ' the insert, the link or the commit calls Rollback, so the device is never
                    ' committed without its link.
                    If Insert_Device_Dummy(xDTyp, xSNr, LG(201), xHandheldXGeraetNr, bediener, xHandheldMandantNr, xLineNr, xDeviceNr, False) = False Then
                        Rollback()
                        GoTo ex
                    End If
                    Send_OnlineCmd("RD", xDeviceNr, 0, "null", False, 0, False)
                    If xZuordUpdate Then
                        'device<->handheld & handheld<->device
                        'device & handheld sind bereits vorhanden (keine Dummies!)
                        If Insert_Device_Zuordnung(valI(xHandheldNr), xDeviceNr, bediener, xHandheldMandantNr, False, xStartGruppenNr, xStopGruppenNr) = False Then
                            Rollback()
                            GoTo ex
                        End If
                    End If

                    Insert_Device_lv12(els4F.lv1, els4F.lv2, xDeviceNr, True)
                    If Commit() = False Then
                        Rollback()
                        GoTo ex
                    End If
                    ' The group range comes from the link step; when no link was made, both values
                    ' remain 0.
                    RechteAenderungenAnzeigen(xStartGruppenNr, 0, xStopGruppenNr)
            End Select

            ' The just-created device is opened in deviceF in update mode with its new number,
            ' type and line number.
            deviceF.Tag = "update"
            device.DeviceNr = xDeviceNr
            device.DeviceTyp.Value = xDTyp
            device.LineNr = xLineNr
            deviceF.ShowDialog()
            pause(100)
            xUpdate = True
        Else
            Select Case xDTyp
                Case "0A", "0B"
                    xLineNr = LINE1.Select_LineNr(0, xDTyp, xSNr, B, xCancel)
                    If (B Or xCancel) Then GoTo ex
                Case Else
                    xLineNr = 0
            End Select
            If xDTyp = "18" Then
                ' Only type 18 gets a reader number, derived from the serial number by
                ' Build_PtgLeserNr; every other type gets an empty one.
                device.LeserNr = LINE1.Build_PtgLeserNr(xSNr)
            Else
                device.LeserNr = ""
            End If
            ' DeviceNr 0 and the "insert" tag tell deviceF that the device does not exist yet.
            ' Type, serial number, description, transponder limit and holiday calendar are preset
            ' from the chosen type.
            device.DeviceNr = 0
            device.DeviceTyp.Value = xDTyp
            device.DeviceSNr.Value = xSNr
            device.DeviceTypDesc = xDevTypText
            device.Max_Transponder = Get_MaxTransponder_Typ(xDTyp)
            device.FTagKalenderNr = Get_Default_FTagKalenderNr(xDTyp)
            device.LineNr = xLineNr
            deviceF.Tag = "insert"
            deviceF.ShowDialog()
            pause(100)
            xUpdate = True
        End If

' Every abort jumps here, so the result is whatever xUpdate holds at that point; it is False
' unless a deviceF dialog was shown.
ex:
        Insert_Device = xUpdate
    End Function

End Module
