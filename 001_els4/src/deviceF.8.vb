' Part of a form class that runs device requests from buttons: reading a date/time, collecting the
' devices a handheld reports, querying a version, loading an SPS configuration and confirming the
' form. The device scan decodes fixed-length records from repeated Send_DalbeVio calls. It
' registers unknown devices, updates stored settings and reassigns devices to the current
' handheld, then commits everything once at the end. The handlers share the MousePointer value as
' a busy marker, which cmdLoadSPS_Click checks before it starts. They also share CancelRequest and
' the Buttons_Enable state, and they switch TabX to the tab they act on before working.
Option Strict Off
Option Explicit On

Partial Friend Class deviceF
	Inherits System.Windows.Forms.Form

    Private Const Z_BD_IDX As Integer = 31


	''' <summary>
	''' Sends request "E" with index -1. On success it shows the first DXT2_IDX characters of the
	''' reply and, beside them, the value from ELS_4.Get_Wt_DateTime. Both fields are cleared first,
	''' so a failed request leaves them empty.
	''' </summary>
	Private Sub cmdGetDateTime_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGetDateTime.Click
		Dim dummy As String
		Dim DC_result As String = ""
		MousePointer = FTKL_IDX
		_lblEdit_5.Text = ELS_4.LG(208) & " :"
		_lblEdit_6.ForeColor = System.Drawing.Color.Green
		_lblEdit_6.Height = 16
		_txtEdit_4.ForeColor = System.Drawing.SystemColors.WindowText
		Buttons_Enable(False, True, True)
		txtEdit(4).Text = ""
		lblEdit(6).Text = ""
        Call ELS4_FCT.DoEvents(False)
        ' The last argument receives the reply text. The fields are filled only when the call
        ' returns True.
        If Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), "E", -1, 0, deviceX.IsProgramer, DC_result) Then
            txtEdit(4).Text = " " & Mid$(DC_result, 1, DXT2_IDX)
            dummy = ELS_4.Get_Wt_DateTime()
            lblEdit(6).Text = " " & dummy
        End If
        Buttons_Enable(True, True, True)
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Reads the device records reported by the current handheld block by block. Each device is
    ''' looked up in the database, inserted after user confirmation if unknown, and has its reported
    ''' settings applied. It is then assigned to this handheld unless another handheld or mandant
    ''' holds it. All writes stay pending until the single Commit at Ende.
    ''' </summary>
    Private Sub cmdGetDevices_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGetDevices.Click
        Dim i As Integer
        Dim DC_result As String
        Dim HandheldAnzahl As Integer
        Dim msg As MsgBoxResult
        Dim ok As Boolean
        Dim j As Integer
        Dim DeviceTyp As String
        Dim LeserX As String
        Dim WithoutGroup As Boolean
        Dim Fehler As Boolean
        Dim wrongMandant As Integer
        Dim Erlaubt As Boolean
        Dim MandantNr As Integer
        Dim hx_nr, DeviceBez, DeviceDesc, BedienerId As String
        Dim hNr, NrHex As String
        Dim NTyp, NBit, DevNr As Integer
        Dim dtType As String
        Dim xx As String
        Dim AssignedDevices As Integer
        Dim HHDevices As Integer
        Dim RDSET(3) As String
        Dim zx As Integer
        Dim TMax As Integer
        Dim RDSetCheck As Integer
        Dim NprerefixTypZM As Integer
        Dim ProConf1 As String
        Dim ProConf2 As String
        Dim zuoDev As CONSTS.ZuoDeviceType
        Dim ZMConf As String
        Dim ZM_Changed As Boolean
        Dim RD_Changed As Boolean
        Dim Pro_Changed As Boolean
        Dim TMax_Changed As Boolean
        Dim InsCnt As Integer
        Dim AssignDeleteCnt_OK, AssignDeleteCnt_DEF As Integer
        Dim AssignInsCnt As Integer
        Dim inserted As Boolean
        Dim FehlerCnt_OK As Integer
        Dim lv2_reloaded As Boolean
        Dim MandantText, StatusText, AssignmentText As String
        Dim ok_msg As String
        Dim ZMConfRD As String
        Dim dummy As String
        Dim aType As Byte
        Dim wrong_MandantNr As String
        Dim handheldVersion As Integer
        Dim ver04Bediener As String
        Dim AllConfirmToInsertDevices As Boolean
        Dim AllDenyToInsertDevices As Boolean

        ' zuoDev is filled by Get_Device_Zuordnung for each device in the default version, and set
        ' directly otherwise.
        zuoDev = New CONSTS.ZuoDeviceType
        zuoDev.Initialize()
        DC_result = ""
        LeserX = ""
        DeviceDesc = ""
        wrong_MandantNr = ""

        MousePointer = DXS1_IDX
        If TabX.TabPages(TabX.SelectedIndex).Name <> _TabX_Hheld.Name Then
            TabX.SelectedTab = _TabX_Hheld
            Call ELS4_FCT.DoEvents(False)
        End If
        ' Reset before the scan. The request loop tests it before and after each request.
        CancelRequest = False
        Call Buttons_Enable(False, True, True)
        TabX.Enabled = False
        ' Outside the default version, lstDevice is the result list and is rebuilt from scratch.
        If Not DEFAULT_ELS_VERSION Then
            lstDevice.Clear()
        End If
        ' From here on, handheldVersion holds the length of one device record in the reply, and
        ' dtType holds the matching request code.
        If IsTyp04Hheld Then
            dtType = "Q"
            If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), dtType, -1, 0, deviceX.IsProgramer, wrong_MandantNr) Then
                GoTo Ende1
            End If
            ' The "Q" reply is read into wrong_MandantNr only as scratch. Its 2nd and 4th
            ' characters are combined and compared with ZE_B_IDX to choose between 6-byte and
            ' 5-byte records.
            dummy = Mid$(wrong_MandantNr, 2, 1) & Mid$(wrong_MandantNr, 4, 1)
            If valB(dummy) >= ZE_B_IDX Then
                handheldVersion = 6
                dtType = "P8X"
            Else
                handheldVersion = 5
                dtType = "B8"
            End If
        ElseIf IsTyp08Hheld Then
            If Not Get_HandheldVersion2(ELS_4.device.DeviceNr, handheldVersion) Then
                GoTo Ende1
            End If
            ' Example: a reported version of 43 selects 65-byte records with request "A8", while
            ' 44 or higher selects 75-byte records with request "7".
            If handheldVersion < 44 Then
                handheldVersion = 65
                dtType = "A8"
            Else
                handheldVersion = 75
                dtType = "7"
            End If
        Else
            handheldVersion = 5
            dtType = "B8"
        End If
        ' Passed to the CheckAndUpdate* calls below together with the device type code.
        DeviceTyp = Mid$(ELS_4.device.DeviceDesc, 1, DXI4_IDX)
        i = -1
        ' Block index i runs 0, 1, 2 and so on. The loop ends on cancel, on a failed request, on
        ' an empty reply, or on a reply that is not a whole number of records. An empty reply ends
        ' it with ok still True.
        Do
            If CancelRequest Then Exit Do
            i = i + 1
            ok = Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), dtType, i, 0, deviceX.IsProgramer, DC_result)
            If CancelRequest Or Not ok Then Exit Do
            HandheldAnzahl = Len(DC_result)
            If HandheldAnzahl = 0 Then Exit Do
            ' Example: with 65-byte records, a 130-character reply holds two devices. A
            ' 131-character reply sets ok to False, which suppresses the final summary.
            If HandheldAnzahl Mod handheldVersion <> 0 Then
                Call MsgBoxDbg(using1I("GET_DEVICES: MOD-#-ERROR", handheldVersion), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "")
                ok = False
                Exit Do
            End If
            For j = 1 To HandheldAnzahl Step handheldVersion
                HHDevices = HHDevices + 1
                ' The first byte of a record is the device type code as two hex digits. The next
                ' four bytes form the eight-hex-digit device number. For example, type byte 21
                ' gives "15", and DeviceBez becomes "15." followed by those eight digits.
                dummy = hex0(Asc(Mid$(DC_result, j, 1)), 2)
                hNr = AddHk(dummy)
                NrHex = ""
                For zx = 1 To 4
                    NrHex = NrHex & hex0(Asc(Mid$(DC_result, j + zx, 1)), 2)
                Next zx
                hx_nr = AddHk(NrHex)
                DeviceBez = dummy & "." & NrHex
                ' Per-record values are reset so nothing carries over from the previous record.
                ' The values -1, 255 and "" mean the record did not supply that item, and the
                ' later update calls are skipped for them.
                BedienerId = ""
                aType = 255
                TMax = -1
                RDSetCheck = -1
                ZMConf = ""
                NprerefixTypZM = -1
                System.Array.Clear(RDSET, 0, RDSET.Length)
                ProConf1 = ""
                ProConf2 = ""

                ' 6-byte records carry only the aType byte after the number. The transfer maximum
                ' TMax is derived from aType and, for aType 8, from the type code.
                If handheldVersion = 6 Then
                    aType = Asc(Mid$(DC_result, j + 5, 1))
                    Select Case aType
                        Case 8
                            Select Case dummy
                                Case "11", "13"
                                    TMax = 500
                                Case "12"
                                    TMax = 1000
                            End Select
                        Case 50
                            TMax = 3000
                    End Select
                ElseIf handheldVersion = 65 OrElse handheldVersion = 75 Then
                    BedienerId = DATABASE.CheckSql(Mid$(DC_result, j + 5, 40), True)
                    aType = Asc(Mid$(DC_result, j + 45, 1))
                    Select Case dummy
                        Case "11", "13"
                            If aType = 8 Then
                                TMax = 500
                            ElseIf aType = 50 Then
                                TMax = 3000
                            End If
                        Case "12"
                            If aType = 8 Then
                                TMax = 1000
                            ElseIf aType = 50 Then
                                TMax = 3000
                            End If
                        Case "15"
                            If aType = 3 Then
                                TMax = 1000
                            ElseIf aType = 63 Then
                                TMax = 3000
                            End If

                            ' Five bytes from offset 47 become ten hex digits, which
                            ' ZMConf10ToLong turns into RDSetCheck. ZMConf keeps ten bytes from
                            ' offset 45 in hex form.
                            ZMConfRD = hex0(Asc(Mid$(DC_result, j + 47, 1)), 2)
                            For zx = 1 To 4
                                ZMConfRD = ZMConfRD & hex0(Asc(Mid$(DC_result, j + 47 + zx, 1)), 2)
                            Next zx
                            RDSetCheck = ZMConf10ToLong(ZMConfRD)

                            ZMConf = StringToHex2x(Mid$(DC_result, j + 45, 10), False)

                        ' Type 16 supplies no extra settings here. Only its aType-independent
                        ' steps below apply.
                        Case "16"

                        Case "20", "21", "22"
                            ' ProConf1 is used later only when its length is 40, which matches 20
                            ' bytes at two hex digits each. ProConf2 exists only in 75-byte
                            ' records.
                            ProConf1 = StringToHex2x(Mid$(DC_result, j + 45, 20), False)
                            If handheldVersion = 75 Then
                                ProConf2 = StringToHex2x(Mid$(DC_result, j + 65, 10), False)
                            End If

                        ' The byte at offset 46 gives NprerefixTypZM, followed by three 5-byte
                        ' blocks at offsets 47, 52 and 57.
                        Case "32", "34"
                            TMax = 1000
                            NprerefixTypZM = Asc(Mid$(DC_result, j + 46, 1))
                            RDSET(1) = StringToHex2x(Mid$(DC_result, j + 47, 5), False)
                            RDSET(2) = StringToHex2x(Mid$(DC_result, j + 52, 5), False)
                            RDSET(3) = StringToHex2x(Mid$(DC_result, j + 57, 5), False)

                        Case "36"
                            If PRO_TRSMODE_INTELLIGENT Then
                                TMax = 300
                            Else
                                TMax = 3000
                            End If
                            RDSET(1) = StringToHex2x(Mid$(DC_result, j + 45, 5), False)
                            RDSET(2) = StringToHex2x(Mid$(DC_result, j + 50, 5), False)
                            RDSET(3) = StringToHex2x(Mid$(DC_result, j + 55, 5), False)
                            NprerefixTypZM = 0
                            ' Type 36 has no count byte, so the count is derived instead. For
                            ' example, if only the first block differs from ten "F" characters,
                            ' NprerefixTypZM is 1.
                            If RDSET(1) <> StringS(UCase("f"), 10) Then NprerefixTypZM = NprerefixTypZM + 1
                            If RDSET(2) <> StringS(UCase("f"), 10) Then NprerefixTypZM = NprerefixTypZM + 1
                            If RDSET(3) <> StringS(UCase("f"), 10) Then NprerefixTypZM = NprerefixTypZM + 1

                        Case "40", "41", "42", "49", "4B", "4D", "4F"
                            ProConf1 = StringToHex2x(Mid$(DC_result, j + 45, 20), False)
                            If handheldVersion = 75 Then
                                ProConf2 = StringToHex2x(Mid$(DC_result, j + 65, 10), False)
                            End If
                    End Select
                End If

                ' Unlisted type codes get a warning and are skipped. They are still counted in
                ' HHDevices, because that count was raised before decoding.
                Select Case dummy
                    Case "11", "12", "13", "15", "16", "20", "21", "22", "32", "34", "36", "40", "41", "42", "49", "4B", "4D", "4F"
                    Case Else
                        Call MsgBoxDbg(using1S(ELS_4.LG(170), Format2(hNr, hx_nr)), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "")
                        Continue For
                End Select
                ' A known device returns True here, and DevNr, LeserX, DeviceDesc, NTyp and NBit
                ' are filled. Its stored settings are then brought in line with the record.
                If DEVICE1.Get_DeviceInfo("", hNr, hx_nr, DevNr, LeserX, DeviceDesc, NTyp, NBit) Then
                    inserted = True
                    If IsTyp08Hheld Then
                        ' The ZM, RD and Pro settings are applied only for type-08 handhelds. Each
                        ' *_Changed flag reports a pending change, so a scan with no inserts can
                        ' still be committed at Ende.
                        If dummy = "15" AndAlso RDSetCheck <> -1 AndAlso Not CheckAndUpdateZMConf(dummy, DevNr, RDSetCheck, ZMConf, DeviceTyp, False, ZM_Changed) Then
                            Fehler = True
                            GoTo Ende
                        End If
                        Select Case dummy
                            Case "32", "34", "36"
                                If NprerefixTypZM <> 0 AndAlso Not CheckAndUpdateRDConf(dummy, DevNr, NBit, NprerefixTypZM, RDSET, DeviceTyp, False, RD_Changed) Then
                                    Fehler = True
                                    GoTo Ende
                                End If
                        End Select
                        If ProConf1.Length = 40 AndAlso Not CheckAndUpdateProConf(dummy, DevNr, NBit, ProConf1, ProConf2, DeviceTyp, False, Pro_Changed) Then
                            Fehler = True
                            GoTo Ende
                        End If
                    End If
                    If TMax <> -1 Then
                        If Not DEVICE1.CheckAndUpdateMaxTrsp(dummy, DevNr, TMax, False, TMax_Changed) Then
                            Fehler = True
                            GoTo Ende
                        End If
                    End If
                Else
                    ' An unknown device is described by its type and number. For type-08 handhelds
                    ' the operator ID from the record is added.
                    If IsTyp08Hheld Then
                        DeviceDesc = DeviceBez & " " & AddHdLR(BedienerId)
                    Else
                        DeviceDesc = DeviceBez
                    End If

                    ' Once the user has answered yes-to-all or no-to-all, no further questions are
                    ' asked. msg then keeps that answer for the test below.
                    If Not (AllConfirmToInsertDevices Or AllDenyToInsertDevices) Then
                        ver04Bediener = DEVICE1.Get_DeviceTypDesc(dummy, Fehler)
                        If Fehler Then
                            GoTo Ende
                        End If
                        ' Example: TMax 3000 for type 15 appends " XL". Types starting with "4",
                        ' and type 36, never get it.
                        If TMax = 3000 AndAlso Mid$(dummy, 1, 1) <> "4" Then
                            Select Case dummy
                                Case "36", "3E", "3F"
                                Case Else
                                    ver04Bediener = ver04Bediener & " XL"
                            End Select
                        End If
                        ver04Bediener = using2S(LG(166), ar(8), ver04Bediener & " " & DeviceDesc) & vbNewLine
                        ver04Bediener = ver04Bediener & ELS_4.LG(1034) & vbNewLine & vbNewLine
                        ver04Bediener = ver04Bediener & ELS_4.LG(1035)
                        ' A result of 8 sets yes-to-all, and Cancel sets no-to-all. Any other
                        ' result applies only to this device.
                        msg = MsgBox4(ver04Bediener)
                        AllConfirmToInsertDevices = (msg = 8)
                        If Not AllConfirmToInsertDevices Then
                            AllDenyToInsertDevices = (msg = MsgBoxResult.Cancel)
                        End If
                    End If

                    If AllConfirmToInsertDevices Or msg = MsgBoxResult.Yes Then
                        If Not DEVICE1.Insert_Device_Dummy(hNr, hx_nr, BedienerId, 0, ELS_4.bediener, Get_MandantNr_cb(cbMandant), 0, DevNr, False) Then
                            Fehler = True
                            GoTo Ende
                        End If
                        ' The row is read back to obtain the new DevNr and reader details. If this
                        ' fails, the scan stops at Ende.
                        If Not DEVICE1.Get_DeviceInfo("", hNr, hx_nr, DevNr, LeserX, DeviceDesc, NTyp, NBit) Then
                            Call MsgBoxDbg(using1S(LG(165), DeviceBez), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "")
                            Fehler = True
                            GoTo Ende
                        End If
                        InsCnt = InsCnt + 1
                        If IsTyp08Hheld Then
                            If dummy = "15" AndAlso RDSetCheck <> -1 AndAlso Not CheckAndUpdateZMConf(dummy, DevNr, RDSetCheck, ZMConf, DeviceTyp, False, ZM_Changed) Then
                                Fehler = True
                                GoTo Ende
                            End If
                            Select Case dummy
                                Case "32", "34", "36"
                                    If NprerefixTypZM <> 0 AndAlso Not CheckAndUpdateRDConf(dummy, DevNr, NBit, NprerefixTypZM, RDSET, DeviceTyp, False, RD_Changed) Then
                                        Fehler = True
                                        GoTo Ende
                                    End If
                            End Select
                            If ProConf1.Length = 40 AndAlso Not CheckAndUpdateProConf(dummy, DevNr, NBit, ProConf1, ProConf2, DeviceTyp, False, Pro_Changed) Then
                                Fehler = True
                                GoTo Ende
                            End If
                        End If
                        If TMax <> -1 AndAlso Not DEVICE1.CheckAndUpdateMaxTrsp(dummy, DevNr, TMax, False, TMax_Changed) Then
                            Fehler = True
                            GoTo Ende
                        End If
                        inserted = True
                    Else
                        ' Declined devices are only listed by their bare identifier and are not
                        ' assigned.
                        inserted = False
                        If Not DEFAULT_ELS_VERSION Then
                            lstDevice.AddItem(DeviceBez)
                        End If
                    End If
                End If

                If Not inserted Then
                    Continue For
                End If

                ' In the default version, WithoutGroup is True when the device already has an
                ' assignment row. Otherwise the device is treated as already belonging to this
                ' handheld.
                If DEFAULT_ELS_VERSION Then
                    Call HANDHELD1.Get_Device_Zuordnung(DevNr, zuoDev, Fehler)
                    If Fehler Then
                        GoTo Ende
                    Else
                        WithoutGroup = (zuoDev.DeviceNr > 0)
                    End If
                Else
                    zuoDev.DeviceNr = ELS_4.device.DeviceNr
                    WithoutGroup = False
                End If
                MandantNr = Get_Device_Mandant(DevNr, Fehler)
                If Fehler Then
                    GoTo Ende
                Else
                    ' A device already on this handheld is only checked against the selected
                    ' mandant. A mismatch counts in wrongMandant and keeps it out of lstDevice.
                    If zuoDev.DeviceNr = ELS_4.device.DeviceNr Then
                        Erlaubt = True

                        If ELS_4.mandant.MandantSel Then
                            If MandantNr <> ELS_4.mandant.MandantNr Then
                                wrongMandant = wrongMandant + 1
                                Erlaubt = False
                            End If
                        End If

                        If Not DEFAULT_ELS_VERSION Then
                            If Erlaubt Then
                                If LeserX = "" Then
                                    ver04Bediener = Format2(DeviceDesc, LG(169) & ": " & DevNr)
                                Else
                                    ver04Bediener = Format2(DeviceDesc, ELS_4.leser & ": " & LeserX)
                                End If
                                lstDevice.AddItem(ver04Bediener)
                            End If
                        End If
                    Else
                        ' Devices held elsewhere are left untouched and counted in AssignedDevices
                        ' when their status is 1 or their mandant differs from a non-zero
                        ' DeviceMandant. Otherwise they are moved to this handheld.
                        If DEVICE1.Get_Device_Status(DevNr, Fehler) = 1 Then
                            AssignedDevices = AssignedDevices + 1
                            ver04Bediener = using2S(LG(166), ar(8), DEVICE1.LeserName(DevNr, LeserX, DeviceDesc, ar(2))) & " "
                            ver04Bediener = ver04Bediener & LG(167)
                            MsgBox1(ver04Bediener, MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "")
                        Else
                            If Not (DeviceMandant = 0) And Not (MandantNr = DeviceMandant) Then
                                AssignedDevices = AssignedDevices + 1
                                ver04Bediener = using2S(LG(166), ar(8), DEVICE1.LeserName(DevNr, LeserX, DeviceDesc, ar(2))) & " "
                                ver04Bediener = ver04Bediener & LG(168)
                                Call MsgBox1(ver04Bediener, MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "")
                            Else
                                ' The old assignment is removed before the new one is inserted.
                                ' Both are still uncommitted.
                                If WithoutGroup Then
                                    If Not DEVICE1.Delete_Device_Zuordnung(DevNr, "", -1, False, AssignDeleteCnt_DEF) Then
                                        Fehler = True
                                        GoTo Ende
                                    End If
                                End If

                                If Not DEVICE1.Insert_Device_Zuordnung(ELS_4.device.DeviceNr, DevNr, ELS_4.bediener, Get_MandantNr_cb(cbMandant), False, AssignDeleteCnt_OK, AssignInsCnt) Then
                                    Fehler = True
                                    ' If the insert fails after a delete, everything is rolled
                                    ' back and the list is reloaded. Ende is skipped so the delete
                                    ' is not committed on its own.
                                    If WithoutGroup Then
                                        Call Rollback()
                                        Call Get_Zugeordnete_Geraete(True)
                                        GoTo Ende1
                                    End If
                                    GoTo Ende
                                Else
                                    ' Counts successful reassignments. It feeds both the commit
                                    ' decision and the mandant line of the summary.
                                    FehlerCnt_OK = FehlerCnt_OK + 1
                                End If
                            End If
                        End If
                    End If
                End If
            Next j
        Loop

' Also reached after an error. Work counted so far is still committed there, and only the summary
' is skipped.
Ende:
        ' One Commit covers all inserts and assignment changes. After it, the default version
        ' reloads the assigned-device view, and reloads the lv1/lv2 trees as well when devices
        ' were inserted.
        If InsCnt > 0 Or FehlerCnt_OK > 0 Or AssignDeleteCnt_DEF > 0 Or AssignDeleteCnt_OK > 0 Or AssignInsCnt > 0 Then
            If Commit() Then
                If DEFAULT_ELS_VERSION Then
                    Call Get_Zugeordnete_Geraete(True)
                    lv2_reloaded = True
                End If
                If InsCnt > 0 AndAlso DEFAULT_ELS_VERSION Then

                    xx = "tvlv-geraet_HX_" & ELS_4.device.DeviceTyp.Value & "_" & ELS_4.device.DeviceNr
                    Call HANDHELD1.Get_Handheld_DevicesShort_lv1(ELS_4.device.DeviceNr, xx, els4F.lv1)
                    Call DEVICE1.Get_Devices_lv2(ELS_4.device.DeviceNr, els4F.lv2, False)

                End If
                Call GRUPPE1.RechteAenderungenAnzeigen(AssignDeleteCnt_OK, AssignDeleteCnt_DEF, AssignInsCnt)
            Else
                ' A failed commit discards everything, resets the displayed list and leaves
                ' without a summary.
                Call Rollback()
                If DEFAULT_ELS_VERSION Then
                    Call Get_Zugeordnete_Geraete(True)
                Else
                    lstDevice.Clear()
                End If
                GoTo Ende1
            End If
        Else
            ' With no inserts or assignments, settings updates alone are committed here.
            If TMax_Changed Or ZM_Changed Or RD_Changed Or Pro_Changed Then
                If Not Commit() Then
                    Call Rollback()
                End If
            End If
        End If

        ' lstDevice.ListCount selects the singular text for exactly one entry and the counted text
        ' otherwise.
        If Not DEFAULT_ELS_VERSION Then
            If lstDevice.ListCount = 1 Then
                ver04Bediener = ELS_4.LG(953)
            Else
                ver04Bediener = using1I(ELS_4.LG(954), lstDevice.ListCount)
            End If
            lblEdit(7).Text = CStr(lblEdit(7).Tag) & vbNewLine & ver04Bediener
        End If

        If Not ok Or CancelRequest Or Fehler Then
            GoTo Ende1
        End If
        ' Each summary part is chosen by its count, as 0, 1 or more. For example, HHDevices = 3
        ' formats LG(173) with 3. Empty parts are left out of ok_msg.
        Select Case HHDevices
            Case 0
                ok_msg = LG(171)
            Case 1
                ok_msg = LG(172)
            Case Else
                ok_msg = using1I(LG(173), HHDevices)
        End Select

        Select Case FehlerCnt_OK
            Case 0
                MandantText = ""
            Case 1
                MandantText = LG(174)
            Case Else
                MandantText = using1I(LG(175), FehlerCnt_OK)
        End Select

        Select Case AssignedDevices
            Case 0
                StatusText = ""
            Case 1
                StatusText = LG(176)
            Case Else
                StatusText = using1I(LG(177), AssignedDevices)
        End Select
        Select Case wrongMandant
            Case 0
                AssignmentText = ""
            Case 1
                AssignmentText = LG(881)
            Case Else
                AssignmentText = using1I(LG(882), wrongMandant)
        End Select

        If MandantText <> "" Then
            ok_msg = ok_msg & vbNewLine & MandantText
        End If
        If StatusText <> "" Then
            ok_msg = ok_msg & vbNewLine & StatusText
        End If
        If AssignmentText <> "" Then
            ok_msg = ok_msg & vbNewLine & AssignmentText
        End If

        Call MsgBox1(ok_msg, MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "")

' Common exit for every path. It re-enables the tab and buttons and restores the pointer.
Ende1:
        TabX.Enabled = True
        ' Focus moves to lstDevice only when the commit reloaded the assigned-device view.
        If lv2_reloaded Then
            Call xSetFocus(lstDevice, False)
        End If
        Call Buttons_Enable(True, True, True)
        MousePointer = 0
    End Sub


    ''' <summary>
    ''' Modem devices open modemparaF modally, with the device number passed through its Tag. Other
    ''' devices run Get_Version directly.
    ''' </summary>
    Private Sub cmdGetVersion_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGetVersion.Click
        MousePointer = FTKL_IDX
        If deviceX.IsModem Then
            modemparaF.Tag = CStr(ELS_4.device.DeviceNr)
            modemparaF.ShowDialog()
            Call ELS4_FCT.DoEvents(False)
            modemparaF.Unload()
        Else
            Get_Version()
        End If
        MousePointer = 0
    End Sub

    Private Sub cmdLoadSPS_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLoadSPS.Click
        ' Keeps its value between clicks. It is passed to Load_SPS_Config_deviceF each time.
        Static myConfig As String
        Dim ret_val As Boolean
        Dim ID As Integer
        ' A non-zero pointer means another request is still running, so the click only beeps.
        If MousePointer <> 0 Then
            BeepZ()
            Exit Sub
        End If

        If TabX.TabPages(TabX.SelectedIndex).Name <> _TabX_Switch.Name Then
            TabX.SelectedTab = _TabX_Switch
            Call ELS4_FCT.DoEvents(False)
        End If
        Call xSetFocus(TabX, False)
        ' The combo box is refreshed only on success, using the ID returned by the load.
        ret_val = Load_SPS_Config_deviceF(ELS_4.device.DeviceTyp.Value, ID, myConfig)
        If ret_val Then
            Call Get_SPS_Config_cb(ELS_4.device.DeviceTyp.Value, ID, cbSPSConfig)
        End If

        Call xSetFocus(cmdLoadSPS, False)

    End Sub


    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        ' Guards against a second click re-entering cmdOkX_Click while the first one is still
        ' running.
        Static OK_EditVar As Boolean

        If OK_EditVar Then Exit Sub
        OK_EditVar = True

        ' The current tab is recorded before cmdOkX_Click runs.
        LastTabIndex = TabX.SelectedIndex

        Call cmdOkX_Click()

        OK_EditVar = False

    End Sub

End Class
