' Takes the PRO I/O settings from the deviceF form, checks them, and stores any changed values in
' the database. It then programs individual devices through a fixed series of Send_DalbeVio
' exchanges. Each form control's Tag holds the last value saved, so a setting is written and
' logged only when its text differs from its Tag. The values saved by Check_PRO_IO_Config8_deviceF
' (DX_I4, DXOD_S1, DXOD_S2) are read back by Config_PRO_IO when it builds the device buffers. Each
' Config_ routine starts ELS_4.xTimer2 with (800, 1) before sending anything and then polls it
' with (0, 2) until it completes, keeping the UI alive with DoEvents.
Partial Module SPS1

    ''' <summary>
    ''' Returns True only when every range check and every database write succeeds; any failure
    ''' jumps to EXITSUB and leaves the False default. DXI4 returns the concatenated hex string.
    ''' DXOD_S1 and DXOD_S2 return the values written when those blocks run. IO_changed is shared
    ''' with the caller, so the generic change record is logged only once.
    ''' </summary>
    Public Function Check_PRO_IO_Config8_deviceF(ByVal IsProBSDevice As Boolean, ByVal IsBslDevice As Boolean, ByRef DXI4 As String, ByRef DXOD_S1 As Integer, ByRef DXOD_S2 As Integer, ByRef IO_changed As Boolean) As Boolean

        'default
        Check_PRO_IO_Config8_deviceF = False


        ' Index 0 is the config list index, 1 and 2 are txtEdit(9) and txtEdit(10), and 3 is the
        ' LP mode flag; chgd records which of them differ from their Tag.
        Dim txt(3) As String
        Dim chgd(3) As Boolean
        Dim SPS_Temp As Integer
        Dim i As Short
        Dim msg1 As String
        Dim checkok As Boolean

        Dim a As Boolean
        Dim msg2 As String
        Dim LD_Summertime As Integer
        Dim msg3 As String
        Dim LD_Officetime As Integer

        '---Mdt prüfen
        DXI4 = ""


        With deviceF

            'SPS I4 bit0_1
            txt(0) = .cbSPSConfig.ListIndex
            ' The list index is compared as a string with the Tag, so the Tag must hold the same
            ' string form.
            chgd(0) = (txt(0) <> CStr(CType(.cbSPSConfig, Control).Tag))
            '
            'SPS I4 bit2_3_4_5_6
            For i = 1 To 2
                ' The loop reads txtEdit(9) and txtEdit(10); the offset 8 + i must stay in step
                ' with the Tag loop further down.
                txt(i) = Trim(.txtEdit(8 + i).Text)
                chgd(i) = (txt(i) <> CStr(.txtEdit(8 + i).Tag))
                ' Only edited fields are range-checked; an unchanged value is taken as it stands.
                If chgd(i) Then
                    SPS_Temp = ELS4_FCT.valI(txt(i))
                    ' An entry above MAX_SPS_OEM_ACM switches to the switch tab, focuses the
                    ' field, beeps and returns False before any Tag or database value is touched.
                    If SPS_Temp > MAX_SPS_OEM_ACM Then
                        .TabX.SelectedTab = ._TabX_Switch
                        xSetFocus(.txtEdit(8 + i), False)
                        ELS4_FCT.BeepZ()
                        GoTo EXITSUB
                    End If
                End If
            Next

            'SPS I4 bit7
            txt(3) = CStr(ELS4_FCT.CBoolToAbsI(.chkLPMode.Checked) * 2)
            ' The check box value is turned into a number by CBoolToAbsI and doubled; it is
            ' compared with its Tag as a string, like the other fields.
            chgd(3) = (txt(3) <> CStr(.chkLPMode.Tag))

            'ProBsl => automatische SPS Zuordnungen
            If IsBslDevice = True Then
                ' For BSL devices, list indexes 2 and 3 are stored as codes 3 and 4 and need an
                ' office time from 1 to MAX_SPS_OEM_ACM. Any other index sets LD_Officetime to
                ' MAX_SPS_OEM_ACM. For example, index 2 with office text "0" fails the check and
                ' aborts.
                Select Case txt(0)
                    Case "2" '3+4
                        txt(0) = "3"
                        LD_Officetime = ELS4_FCT.valI(.txtOfficeZE.Text)
                        If LD_Officetime < 1 OrElse LD_Officetime > MAX_SPS_OEM_ACM Then
                            .TabX.SelectedTab = ._TabX_Switch
                            xSetFocus(.txtOfficeZE, False)
                            ELS4_FCT.BeepZ()
                            GoTo EXITSUB
                        End If
                    Case "3" '3+4 + Wochentag = Sonntag
                        txt(0) = "4"
                        LD_Officetime = ELS4_FCT.valI(.txtOfficeZE.Text)
                        If LD_Officetime < 1 OrElse LD_Officetime > MAX_SPS_OEM_ACM Then
                            .TabX.SelectedTab = ._TabX_Switch
                            xSetFocus(.txtOfficeZE, False)
                            ELS4_FCT.BeepZ()
                            GoTo EXITSUB
                        End If
                    Case Else
                        LD_Officetime = MAX_SPS_OEM_ACM
                End Select
            End If

            '---Mdt
            CType(.cbSPSConfig, Control).Tag = txt(0)
            ' DXI4 is built by running each of the four txt entries through ByteStringToHex and
            ' appending them in order: config, both edit fields, then the LP flag.
            DXI4 = ByteStringToHex(txt(0))

            For i = 1 To 2
                .txtEdit(8 + i).Tag = txt(i)
                DXI4 = DXI4 & ByteStringToHex(txt(i))
            Next

            .chkLPMode.Tag = txt(3)
            DXI4 = DXI4 & ByteStringToHex(txt(3))
            ' SPS_Temp is reused here; it now holds DXI4 parsed as hex, and that number is what
            ' gets stored in DX_I4.
            SPS_Temp = ELS4_FCT.valHexStrI(DXI4)


            ' The database update runs when at least one of the four fields changed.
            a = (chgd(0) Or chgd(1) Or chgd(2) Or chgd(3))

            If a = True Then
                msg2 = ""
                ' The log text names only the changed fields, joined by AddByComma, and is
                ' inserted into the LG(494) template through Format2.
                If chgd(0) Then msg2 = LG(1172) & "=" & txt(0)
                If chgd(1) Then msg2 = AddByComma(msg2, LG(1450) & "=" & txt(1))
                If chgd(2) Then msg2 = AddByComma(msg2, LG(1451) & "=" & txt(2))
                If chgd(3) Then msg2 = AddByComma(msg2, LG(1449) & "=" & txt(3))
                msg1 = Format2(LG(494), msg2)

                If Update_DeviceFeldX(ELS_4.device.DeviceTyp.Value, ELS_4.device.DeviceNr, "DX_I4", CStr(SPS_Temp), msg1, ELS_4.bediener, True) = False Then GoTo EXITSUB

                ' The generic change record is written once per session: after the first
                ' successful log IO_changed is True, so later calls skip it.
                If IO_changed = False Then
                    If Update_DeviceAenderung(ELS_4.device.DeviceTyp.Value, CStr(ELS_4.device.DeviceNr), "", ELS_4.bediener, -1, True) = False Then GoTo EXITSUB
                    IO_changed = True
                End If
            End If


            'Battparams
            LD_Summertime = .cbBattDepassiv.ListIndex
            ' ListIndex -1 (nothing selected) skips the whole battery block, and DXOD_S1 keeps
            ' whatever the caller passed in.
            If LD_Summertime >= 0 Then

                ' List index 1 to 4 maps to 0 to 3; for example, index 3 gives DXOD_S1 = 2. Index
                ' 0 or anything above 4 gives 255. Config_PRO_IO accepts only 0 to 3 from DXOD_S1
                ' when it picks a battery slice, so 255 leads to its default parameters.
                Select Case LD_Summertime
                    Case 1 To 4
                        DXOD_S1 = (LD_Summertime - 1)
                    Case Else
                        DXOD_S1 = 255
                End Select

                ' The Tag holds the list index, not the mapped DXOD_S1 value, so the comparison is
                ' index against index.
                If CStr(LD_Summertime) <> CStr(CType(.cbBattDepassiv, Control).Tag) Then
                    checkok = Write_DeviceOtherData(ELS_4.device.DeviceNr, 200, "DXOD_S1", CStr(DXOD_S1))
                    If checkok = False Then GoTo EXITSUB
                    ' The Tag is updated only after Write_DeviceOtherData succeeds, so a failed
                    ' write is retried on the next save.
                    CType(.cbBattDepassiv, Control).Tag = CStr(LD_Summertime)
                    a = True
                Else
                    a = False
                End If

                If a = True Then
                    '"Batt.-Param. Sparbetrieb"
                    msg3 = LG(1551) & "=" & LD_Summertime
                    msg2 = Get_LeserName20(ELS_4.device.DeviceNr) & " : "
                    msg2 = msg2 & Format2(LG(494), msg3)

                    ' Unlike the I4 record, this log carries the reader name, the message text and
                    ' DeviceMndt. It sets IO_changed whatever its earlier value.
                    If Update_DeviceAenderung(ELS_4.device.DeviceTyp.Value, CStr(ELS_4.device.DeviceNr), msg2, ELS_4.bediener, ELS_4.device.DeviceMndt, True) = False Then GoTo EXITSUB
                    IO_changed = True
                End If

            End If
            '
            If (IsBslDevice = True) Then
                ' Empty office text skips this block, and DXOD_S2 is left unchanged.
                If .txtOfficeZE.Text = "" Then
                Else
                    ' LD_Officetime comes from the BSL block above: the checked entry for list
                    ' index 2 or 3, otherwise MAX_SPS_OEM_ACM. For example, index 0 with office
                    ' text "5" writes MAX_SPS_OEM_ACM, not 5.
                    DXOD_S2 = LD_Officetime
                    If CStr(LD_Officetime) <> CStr(CType(.txtOfficeZE, Control).Tag) Then
                        checkok = Write_DeviceOtherData(ELS_4.device.DeviceNr, 200, "DXOD_S2", CStr(DXOD_S2))
                        If checkok = False Then GoTo EXITSUB
                        CType(.txtOfficeZE, Control).Tag = CStr(LD_Officetime)
                        a = True
                    Else
                        a = False
                    End If

                    If a = True Then
                        ' The label is built by filling the LG(1556) template with LG(119); the
                        ' value is then appended after "=".
                        msg2 = Format2(LG(1556), LG(119))
                        msg3 = msg2 & "=" & CStr(LD_Officetime)
                        msg2 = Get_LeserName20(ELS_4.device.DeviceNr) & " : "
                        msg2 = msg2 & Format2(LG(494), msg3)

                        If Update_DeviceAenderung(ELS_4.device.DeviceTyp.Value, CStr(ELS_4.device.DeviceNr), msg2, ELS_4.bediener, ELS_4.device.DeviceMndt, True) = False Then GoTo EXITSUB
                        IO_changed = True
                    End If
                End If
            End If
        End With

        Return True
EXITSUB:
    End Function


#Region "weitere Config's"


    ''' <summary>
    ''' Programs one PRO device step by step. It reads DX_S4 and DX_I4, sends the init byte and then
    ''' the 24-character identity buffer, and queries and stores the version. It reads the EEPROM
    ''' block and rewrites it only if it differs, and does the same for the battery parameters on
    ''' some types. If something relevant changed, it finishes with a save command.
    ''' </summary>
    Public Sub Config_PRO_IO(ByVal dIdx As Integer, ByVal TaggedDevices As Integer,
                              ByVal lblProgdevInfo As Label, ByVal pbProgdev As ProgressBar, ByRef DbError As Boolean)


        Dim MDT_Buf As String
        Dim OD_S1_Buf As String
        Dim OD_S2_Buf As String
        Dim Init_Buf As String
        Dim EE_Buf As String
        Dim hyperTerm As Boolean
        Dim ndx As Integer

        Dim Load_ProLadeMdt As Boolean
        Dim Chk_ProOEM_Config As Boolean
        Dim LD_Toggled As Boolean
        Dim temp1 As Integer
        Dim progIDX As Integer
        Dim cbuf As String
        Dim PRSTR As String = ""

        Dim O_Table As String
        Dim O_xField As String
        Dim strWhere As String
        Dim O_txt As String
        Dim msg1 As String
        Dim DX_Version As Integer
        Dim GROUP_ID As Integer
        Dim sGroupID As String
        Dim BattParam As String
        Dim BattTemp As Integer

        cbuf = ""
        hyperTerm = False


        ' The device type sets two flags. Load_ProLadeMdt decides whether the init buffer carries
        ' the address data, and Chk_ProOEM_Config chooses the OEM path over the battery path.
        ' Types 40 and 42 set neither flag, and unknown types exit before anything is sent.
        Select Case xdevice(dIdx).DeviceTyp.Value
            Case "20" 'ProTrafo ohne SPS
                Chk_ProOEM_Config = True
                progIDX = dIdx
            Case "21", "22" 'ProTrafoCab, ProTrafoCab S60
                Load_ProLadeMdt = True
                Chk_ProOEM_Config = True
                progIDX = dIdx
            Case "40", "42" 'ProStep i4
                progIDX = dIdx
            Case "41", "49", "4B", "4D", "4F" 'ProStep HIC light
                Load_ProLadeMdt = True
                progIDX = dIdx
            Case Else
                GoTo EXITSUB
        End Select

        '---HW/Typ-Version
        O_Table = "quadalin.Devices"
        O_xField = "DX_S4"
        strWhere = DEVICE2.WhereDeviceNr(DEVICE1.xdevice(progIDX).DeviceNr)
        ndx = ELS_4.Get_Result(O_Table, O_xField, strWhere, DbError)
        If DbError Then GoTo EXITSUB

        ' A zero DX_S4 result is replaced by the fixed value 1280 before it is formatted into the
        ' first 4 characters of the EEPROM buffer.
        If ndx = 0 Then
            ndx = 1280
        End If


        OD_S2_Buf = ELS4_FCT.hex0(ndx, 4)

        '---MDT
        O_Table = "quadalin.Devices"
        O_xField = "DX_I4"
        strWhere = DEVICE2.WhereDeviceNr(DEVICE1.xdevice(progIDX).DeviceNr)
        ndx = ELS_4.Get_Result(O_Table, O_xField, strWhere, DbError)
        If DbError Then GoTo EXITSUB
        ' Formatted as 8 characters; its first two characters are the config code that the OEM
        ' check below tests for "03" or "04".
        MDT_Buf = ELS4_FCT.hex0(ndx, 8)


        'Finish-Verfahren Info zum Start vormerken:
        O_txt = DEVICE1.LeserName(DEVICE1.xdevice(progIDX).DeviceNr, DEVICE1.xdevice(progIDX).LeserNr, _
        DEVICE1.xdevice(progIDX).DeviceDesc, DEVICE1.xdevice(progIDX).DeviceTyp.Value) & vbCrLf

        msg1 = ELS_4.LG(494) & " .........." 'Progammieren
        lblProgdevInfo.Text = O_txt & msg1
        pbProgdev.Value = 0
        ' The bar advances three times: after the init send, before the version query, and at the
        ' very end.
        pbProgdev.Maximum = 3

        '---Wartezeit ProgTstart
        ELS4_FCT.pause(100)
        ELS_4.xTimer2(800, 1)

        'Initialisiertung ProDevice
        cbuf = "H8°"
        ' Address 1 gets a one-byte mode code of 1 (indexed), 2 (intelligent) or 0 (otherwise).
        ' Init_Buf is held back for the write to address 12. Every variant is 24 characters long:
        ' 6+10+8, 6+6+4+8, or 24.
        DC.dalbevio.Set_EpromAddr(1, -1)
        If (PRO_TRSMODE_INDIZIERT And Load_ProLadeMdt) Then
            Init_Buf = ELS4_FCT.str0(ANLAGEN_NR, 6) & StringS(UCase("f"), 10) & ELS4_FCT.hex0(OBJECT_PWD, 8)
            DC.dalbevio.Set_EpromHexBuf(ELS4_FCT.hex0(1, 2))

        ElseIf (PRO_TRSMODE_INTELLIGENT And Load_ProLadeMdt) Then

            'GruppeIdx BestimmenREF
            GROUP_ID = DEVICE2.PRO_GetGroupID(DEVICE1.xdevice(progIDX).DeviceNr, DbError)
            If DbError Then GoTo EXITSUB
            ' The stored group ID is sent zero-based; group 1 becomes hex0(0, 4).
            sGroupID = ELS4_FCT.hex0(GROUP_ID - 1, 4)

            Init_Buf = ELS4_FCT.str0(ANLAGEN_NR, 6) & ELS4_FCT.str0(DEVICE1.xdevice(progIDX).DeviceNr, 6) & sGroupID & ELS4_FCT.hex0(OBJECT_PWD, 8)
            DC.dalbevio.Set_EpromHexBuf(ELS4_FCT.hex0(2, 2))

        Else
            Init_Buf = ELS4_FCT.StringS(UCase("f"), 24)
            DC.dalbevio.Set_EpromHexBuf(ELS4_FCT.hex0(0, 2))
        End If

        ' Each failed send marks the device's DeviceTypDesc as "error" and stops, leaving DbError
        ' untouched so the caller can tell link errors from database errors.
        If DC.Send_DalbeVio(DEVICE1.xdevice(progIDX).IP_Adresse, DEVICE1.xdevice(progIDX).IP_Port, DEVICE1.xdevice(progIDX).DeviceTyp.Value, DEVICE1.xdevice(progIDX).DeviceSNr.Value, DEVICE1.xdevice(progIDX).DeviceDesc, _
                      cbuf, -1, 2, hyperTerm, PRSTR) = False Then xdevice(progIDX).DeviceTypDesc = "error" : GoTo EXITSUB

        pbProgdev.Value = pbProgdev.Value + 1

        '---Mdt
        cbuf = "U8°"
        DC.dalbevio.Set_EpromAddr(12, -1)
        DC.dalbevio.Set_EpromHexBuf(Init_Buf)
        If DC.Send_DalbeVio(DEVICE1.xdevice(progIDX).IP_Adresse, DEVICE1.xdevice(progIDX).IP_Port, DEVICE1.xdevice(progIDX).DeviceTyp.Value, DEVICE1.xdevice(progIDX).DeviceSNr.Value, DEVICE1.xdevice(progIDX).DeviceDesc, _
                      cbuf, -1, 2, hyperTerm, PRSTR) = False Then xdevice(progIDX).DeviceTypDesc = "error" : GoTo EXITSUB


        'GekMdt VERSION
        pbProgdev.Value = pbProgdev.Value + 1
        cbuf = "Q"
        DC.dalbevio.Set_EpromAddr(0, -1)
        If DC.Send_DalbeVio(DEVICE1.xdevice(progIDX).IP_Adresse, DEVICE1.xdevice(progIDX).IP_Port, DEVICE1.xdevice(progIDX).DeviceTyp.Value, DEVICE1.xdevice(progIDX).DeviceSNr.Value, DEVICE1.xdevice(progIDX).DeviceDesc, _
                      cbuf, -1, 2, hyperTerm, PRSTR) = False Then xdevice(progIDX).DeviceTypDesc = "error" : GoTo EXITSUB

        ' The version is taken from characters 2 and 4 of the reply; for example, a reply
        ' beginning "x3y3" gives "33", which is 33.
        DX_Version = ELS4_FCT.valI(Mid(PRSTR, 2, 1) & Mid(PRSTR, 4, 1))


        '---Database DX_Version pflegen
        If DEVICE2.UpdateDxVersion(DEVICE1.xdevice(progIDX).DeviceNr, DX_Version) = False Then DbError = True : GoTo EXITSUB

        '---SPS OEM-Zugriff ohne Schreibrecht
        OD_S1_Buf = "FF"
        ' OD_S1_Buf stays "FF" unless the device is an OEM type reporting version 33 or later.
        If (Chk_ProOEM_Config AndAlso DX_Version >= 33) Then

            Select Case Mid(MDT_Buf, 1, 2)
                Case "03", "04" 'Büro-Zeit Autostart
                    sGroupID = ""
                    ' DXOD_S2 is read with a default of "32". Values 1 to 31 are used as they are,
                    ' and anything else, including the default, becomes MAX_SPS_OEM_ACM.
                    If DEVICE1.Get_DeviceOtherData(DEVICE1.xdevice(progIDX).DeviceNr, 200, "DXOD_S2", sGroupID, "32") = False Then DbError = True : GoTo EXITSUB
                    temp1 = ELS4_FCT.valI(sGroupID)
                    Select Case temp1
                        Case 1 To 31
                            OD_S1_Buf = ELS4_FCT.hex0(temp1, 2)
                        Case Else
                            OD_S1_Buf = ELS4_FCT.hex0(MAX_SPS_OEM_ACM, 2)
                    End Select

                Case Else
                    OD_S1_Buf = ELS4_FCT.hex0(MAX_SPS_OEM_ACM, 2)
            End Select

        End If

        'Daten vom Prog-Device lesen: aktuellen Wert auslesen, um Write vorzunehmen
        cbuf = "R8°"
        ' The current EEPROM block is read into PRSTR so that the write below happens only when
        ' its contents differ.
        DC.dalbevio.Set_EpromAddr(0, -1)
        If DC.Send_DalbeVio(DEVICE1.xdevice(progIDX).IP_Adresse, DEVICE1.xdevice(progIDX).IP_Port, DEVICE1.xdevice(progIDX).DeviceTyp.Value, DEVICE1.xdevice(progIDX).DeviceSNr.Value, DEVICE1.xdevice(progIDX).DeviceDesc, _
                      cbuf, -1, 2, hyperTerm, PRSTR) = False Then xdevice(progIDX).DeviceTypDesc = "error" : GoTo EXITSUB

        ' The layout is OD_S2_Buf (4), MDT_Buf (8), OD_S1_Buf (2) and 10 F characters. Characters
        ' 11-12 are therefore the last two of MDT_Buf, and only a change there sets LD_Toggled.
        EE_Buf = OD_S2_Buf & MDT_Buf & OD_S1_Buf & ELS4_FCT.StringS(UCase("f"), 10)


        If (PRSTR <> EE_Buf) Then
            'Daten an Prog-Device senden
            If (Mid$(PRSTR, 11, 2) <> Mid$(EE_Buf, 11, 2)) Then LD_Toggled = True

            'Save EE-buffer
            cbuf = "Q8°"
            DC.dalbevio.Set_EpromAddr(12, -1)
            DC.dalbevio.Set_EpromHexBuf(EE_Buf)

            If DC.Send_DalbeVio(DEVICE1.xdevice(progIDX).IP_Adresse, DEVICE1.xdevice(progIDX).IP_Port, DEVICE1.xdevice(progIDX).DeviceTyp.Value, DEVICE1.xdevice(progIDX).DeviceSNr.Value, DEVICE1.xdevice(progIDX).DeviceDesc, _
                          cbuf, -1, 2, hyperTerm, PRSTR) = False Then xdevice(progIDX).DeviceTypDesc = "error" : GoTo EXITSUB

        End If


        'PRO Battparams
        If (Not Chk_ProOEM_Config) AndAlso (DX_Version >= 25) Then
            BattParam = ""
            If DEVICE1.Get_DeviceOtherData(DEVICE1.xdevice(progIDX).DeviceNr, 200, "DXOD_S1", BattParam, "0") = False Then DbError = True : GoTo EXITSUB
            BattTemp = ELS4_FCT.valI(BattParam)

            Select Case BattTemp
                Case 0 To 3
                    MDT_Buf = Mid$(BattDepassivParams4, 1 + (BattTemp * 12), 12)
                Case Else
                    MDT_Buf = "001000000000"
            End Select

            'INIT
            ndx = 129
            cbuf = "D8"
            DC.dalbevio.Set_EpromAddr(6, -1)
            If DC.Send_DalbeVio(DEVICE1.xdevice(progIDX).IP_Adresse, DEVICE1.xdevice(progIDX).IP_Port, DEVICE1.xdevice(progIDX).DeviceTyp.Value, DEVICE1.xdevice(progIDX).DeviceSNr.Value, DEVICE1.xdevice(progIDX).DeviceDesc, cbuf, ndx, 2, hyperTerm, PRSTR) = False Then xdevice(progIDX).DeviceTypDesc = "error" : GoTo EXITSUB

            ' The parameters are written only when the read-back differs; the write sets
            ' LD_Toggled so that the save command follows.
            If PRSTR <> MDT_Buf Then

                cbuf = "C8"

                DC.dalbevio.Set_EpromAddr(6, -1)
                DC.dalbevio.Set_EpromHexBuf(MDT_Buf)

                If DC.Send_DalbeVio(DEVICE1.xdevice(progIDX).IP_Adresse, DEVICE1.xdevice(progIDX).IP_Port, DEVICE1.xdevice(progIDX).DeviceTyp.Value, DEVICE1.xdevice(progIDX).DeviceSNr.Value, DEVICE1.xdevice(progIDX).DeviceDesc, cbuf, ndx, 2, hyperTerm, PRSTR) = False Then xdevice(progIDX).DeviceTypDesc = "error" : GoTo EXITSUB
                LD_Toggled = True

            End If
        End If


        ' The "X" command and the 3000 pause run only after a change to MDT characters 11-12 or to
        ' the battery parameters.
        If LD_Toggled = True Then
            'Mdt geendert => Save
            cbuf = "X"
            DC.dalbevio.Set_EpromAddr(0, -1)
            If DC.Send_DalbeVio(DEVICE1.xdevice(progIDX).IP_Adresse, DEVICE1.xdevice(progIDX).IP_Port, DEVICE1.xdevice(progIDX).DeviceTyp.Value, DEVICE1.xdevice(progIDX).DeviceSNr.Value, DEVICE1.xdevice(progIDX).DeviceDesc, _
                          cbuf, -1, 2, hyperTerm, PRSTR) = False Then xdevice(progIDX).DeviceTypDesc = "error" : GoTo EXITSUB

            ELS4_FCT.pause(3000)

        End If
        pbProgdev.Value = pbProgdev.Value + 1

        '---Wartezeit ProgT  +Stopp
        Do Until ELS_4.xTimer2(0, 2) = True
            ELS4_FCT.DoEvents(True)
        Loop
' Reached on success and on failure alike; callers tell them apart through DbError and
' DeviceTypDesc.
EXITSUB:
    End Sub

    ''' <summary>
    ''' Programs an Astro compact (type 3C) in two sends: mode byte 1 to address 1, then the
    ''' customer buffer to address 12. The progress bar has two steps.
    ''' </summary>
    Public Sub Config_ACM3C(ByVal dIdx As Integer, ByVal TaggedDevices As Integer,
                             ByVal lblProgdevInfo As Label, ByVal pbProgdev As ProgressBar, ByRef DbError As Boolean)

        Dim cbuf As String
        Dim progIDX As Integer
        Dim O_txt As String
        Dim msg1 As String
        Dim Bx As String
        Dim PRSTR As String = ""

        cbuf = ""

        Select Case xdevice(dIdx).DeviceTyp.Value
            Case "3C" 'Astro compact
                progIDX = dIdx

            Case Else
                ' Returns before the timer is started, so an unsupported type causes no wait.
                Exit Sub
        End Select

        'Finish-Verfahren Info zum Start vormerken:
        O_txt = DEVICE1.LeserName(DEVICE1.xdevice(progIDX).DeviceNr, DEVICE1.xdevice(progIDX).LeserNr, _
                                  DEVICE1.xdevice(progIDX).DeviceDesc, DEVICE1.xdevice(progIDX).DeviceTyp.Value) & vbCrLf
        msg1 = ELS_4.LG(494) & " .........." 'Progammieren
        lblProgdevInfo.Text = O_txt & msg1

        pbProgdev.Value = 0
        pbProgdev.Maximum = 2

        '---Wartezeit ProgTstart
        ELS4_FCT.pause(100)
        ELS_4.xTimer2(800, 1)

        '---Init
        cbuf = "J8³"
        DC.dalbevio.Set_EpromAddr(1, -1)
        DC.dalbevio.Set_EpromHexBuf(ELS4_FCT.hex0(1, 2))
        If DC.Send_DalbeVio(DEVICE1.xdevice(progIDX).IP_Adresse, DEVICE1.xdevice(progIDX).IP_Port, DEVICE1.xdevice(progIDX).DeviceTyp.Value, DEVICE1.xdevice(progIDX).DeviceSNr.Value, DEVICE1.xdevice(progIDX).DeviceDesc, _
                          cbuf, -1, 2, False, PRSTR) = False Then xdevice(progIDX).DeviceTypDesc = "error" : GoTo EXITSUB

        pbProgdev.Value = pbProgdev.Value + 1


        'CustomerName
        Bx = "00" & PTG_CUSTOM_DATA & StringS(UCase("f"), 18)
        cbuf = "M8³"
        DC.dalbevio.Set_EpromAddr(12, -1)
        DC.dalbevio.Set_EpromHexBuf(Bx)
        If DC.Send_DalbeVio(DEVICE1.xdevice(progIDX).IP_Adresse, DEVICE1.xdevice(progIDX).IP_Port, DEVICE1.xdevice(progIDX).DeviceTyp.Value, DEVICE1.xdevice(progIDX).DeviceSNr.Value, DEVICE1.xdevice(progIDX).DeviceDesc, _
                      cbuf, -1, 2, False, PRSTR) = False Then xdevice(progIDX).DeviceTypDesc = "error" : GoTo EXITSUB

        pbProgdev.Value = pbProgdev.Value + 1
        '---Wartezeit ProgT  +Stopp
        Do Until ELS_4.xTimer2(0, 2) = True
            ELS4_FCT.DoEvents(True)
        Loop
EXITSUB:
    End Sub

    ''' <summary>
    ''' Programs types 36, 3E and 3F: an init byte, a 24-character identity buffer at address 12,
    ''' and, for 3E and 3F in intelligent mode, a block of time data.
    ''' </summary>
    Public Sub Config_ACM3(ByVal dIdx As Integer, ByVal TaggedDevices As Integer,
                            ByVal lblProgdevInfo As Label, ByVal pbProgdev As ProgressBar, ByRef DbError As Boolean)


        Dim cbuf As String
        Dim hyperTerm As Boolean
        Dim LD_Officetime_Buf As String
        Dim progIDX As Integer
        Dim msg1 As String
        Dim Chk_TimeData As Boolean


        Dim ndx, step1_TimeData As Integer
        Dim IsType3E As Boolean
        Dim IsType3F As Boolean
        Dim sGroupID As String

        Dim strWhere As String
        Dim O_xField As String
        Dim O_txt As String
        Dim PRSTR As String = ""


        cbuf = ""
        hyperTerm = False

        Select Case xdevice(dIdx).DeviceTyp.Value
            Case "36", "3E", "3F"
                progIDX = dIdx
                IsType3E = (xdevice(progIDX).DeviceTyp.Value = "3E")
                IsType3F = (xdevice(progIDX).DeviceTyp.Value = "3F")
            Case Else
                GoTo EXITSUB
        End Select

        ' Chk_TimeData can become True only in intelligent mode and only for 3E or 3F; in every
        ' other case it stays False.
        If PRO_TRSMODE_INTELLIGENT Then
            If IsType3E OrElse IsType3F Then
                step1_TimeData = 1
            Else
                step1_TimeData = 0
            End If

            Chk_TimeData = (step1_TimeData = 1)

        End If

        'Finish-Verfahren Info zum Start vormerken:
        O_txt = DEVICE1.LeserName(DEVICE1.xdevice(progIDX).DeviceNr, DEVICE1.xdevice(progIDX).LeserNr, _
        DEVICE1.xdevice(progIDX).DeviceDesc, DEVICE1.xdevice(progIDX).DeviceTyp.Value) & vbCrLf

        'Progammieren
        msg1 = ELS_4.LG(494) & " .........."
        lblProgdevInfo.Text = O_txt & msg1

        pbProgdev.Value = 0
        ' Two steps, plus one when time data is sent; for example, 3E in intelligent mode gives a
        ' maximum of 3.
        pbProgdev.Maximum = 2 + ELS4_FCT.CBoolToAbsI(Chk_TimeData)


        '---Wartezeit ProgTstart
        ELS4_FCT.pause(100)
        ELS_4.xTimer2(800, 1)

        'Init
        cbuf = "J8³"
        DC.dalbevio.Set_EpromAddr(1, -1)

        ' In intelligent mode, 3E and 3F use the indexed layout with mode byte 0, while type 36
        ' gets the group-ID layout with mode byte 2. Every variant is 24 characters.
        If PRO_TRSMODE_INDIZIERT Then
            LD_Officetime_Buf = ELS4_FCT.str0(ANLAGEN_NR, 6) & "FFFFFFFFFF" & ELS4_FCT.hex0(OBJECT_PWD, 8)
            DC.dalbevio.Set_EpromHexBuf(ELS4_FCT.hex0(1, 2))

        ElseIf PRO_TRSMODE_INTELLIGENT Then

            If IsType3E Or IsType3F Then
                LD_Officetime_Buf = ELS4_FCT.str0(ANLAGEN_NR, 6) & "FFFFFFFFFF" & ELS4_FCT.hex0(OBJECT_PWD, 8)

                DC.dalbevio.Set_EpromHexBuf(ELS4_FCT.hex0(0, 2))
            Else
                ndx = DEVICE2.PRO_GetGroupID(DEVICE1.xdevice(progIDX).DeviceNr, DbError)
                If DbError Then GoTo EXITSUB
                sGroupID = ELS4_FCT.hex0(ndx - 1, 4)
                LD_Officetime_Buf = ELS4_FCT.str0(ANLAGEN_NR, 6) & ELS4_FCT.str0(DEVICE1.xdevice(progIDX).DeviceNr, 6) & sGroupID & ELS4_FCT.hex0(OBJECT_PWD, 8)
                DC.dalbevio.Set_EpromHexBuf(ELS4_FCT.hex0(2, 2))
            End If

        Else
            'EEProm initial setzen
            LD_Officetime_Buf = ELS4_FCT.StringS(UCase("f"), 24)
            DC.dalbevio.Set_EpromHexBuf(ELS4_FCT.hex0(0, 2))
        End If
        If DC.Send_DalbeVio(DEVICE1.xdevice(progIDX).IP_Adresse, DEVICE1.xdevice(progIDX).IP_Port, DEVICE1.xdevice(progIDX).DeviceTyp.Value, DEVICE1.xdevice(progIDX).DeviceSNr.Value, DEVICE1.xdevice(progIDX).DeviceDesc, _
                      cbuf, -1, 2, hyperTerm, PRSTR) = False Then xdevice(progIDX).DeviceTypDesc = "error" : GoTo EXITSUB
        pbProgdev.Value = pbProgdev.Value + 1


        cbuf = "M8³"
        DC.dalbevio.Set_EpromAddr(12, -1)
        DC.dalbevio.Set_EpromHexBuf(LD_Officetime_Buf)
        If DC.Send_DalbeVio(DEVICE1.xdevice(progIDX).IP_Adresse, DEVICE1.xdevice(progIDX).IP_Port, DEVICE1.xdevice(progIDX).DeviceTyp.Value, DEVICE1.xdevice(progIDX).DeviceSNr.Value, DEVICE1.xdevice(progIDX).DeviceDesc, _
                      cbuf, -1, 2, hyperTerm, PRSTR) = False Then xdevice(progIDX).DeviceTypDesc = "error" : GoTo EXITSUB

        pbProgdev.Value = pbProgdev.Value + 1


        'Summer-/Wintertime
        If Chk_TimeData = False Then

        Else
            ' The time data comes from the Beschreibung field of the input row Eingang = -123 for
            ' this device.
            strWhere = DEVICE2.WhereDeviceNr(xdevice(progIDX).DeviceNr) & " and Eingang=-123"
            O_xField = "Beschreibung"
            If IsType3E Then
                O_txt = Get_Field("quadalin.IO_Device_InputDesc", O_xField, strWhere, DbError, False)
                If DbError Then GoTo EXITSUB
                ' Type 3E expects exactly 6 characters at address 3; any other length is replaced
                ' by the fixed default.
                If Len(O_txt) <> 6 Then O_txt = "001732"

                'INIT
                DC.dalbevio.Set_EpromAddr(3, -1)
                DC.dalbevio.Set_EpromHexBuf(O_txt)

            Else
                Dim O_txt1 As String
                O_txt1 = Get_Field("quadalin.IO_Device_InputDesc", O_xField, strWhere, DbError, False)
                If DbError Then GoTo EXITSUB
                ' Type 3F expects exactly 40 characters at address 20; the default is the same 8
                ' characters repeated five times.
                If Len(O_txt1) <> 40 Then O_txt1 = "0017320100173201001732010017320100173201"

                'INIT
                DC.dalbevio.Set_EpromAddr(20, -1)
                DC.dalbevio.Set_EpromHexBuf(O_txt1)
            End If
            cbuf = "3³"
            ' One send serves both branches, because the address and buffer were set in the branch
            ' above.
            If DC.Send_DalbeVio(DEVICE1.xdevice(progIDX).IP_Adresse, DEVICE1.xdevice(progIDX).IP_Port, DEVICE1.xdevice(progIDX).DeviceTyp.Value, DEVICE1.xdevice(progIDX).DeviceSNr.Value, DEVICE1.xdevice(progIDX).DeviceDesc, _
                          cbuf, -1, 2, hyperTerm, PRSTR) = False Then xdevice(progIDX).DeviceTypDesc = "error" : GoTo EXITSUB

            pbProgdev.Value = pbProgdev.Value + 1
        End If

        Do Until ELS_4.xTimer2(0, 2) = True
            ELS4_FCT.DoEvents(True)
        Loop

EXITSUB:
    End Sub

#End Region

End Module
