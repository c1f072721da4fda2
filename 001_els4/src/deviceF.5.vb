' Writes the selected configuration to the connected device when the configure button is clicked.
' It first checks that a list entry is selected and that the hex images kept in the lblSPS tags
' have the lengths each device family expects. It then runs device-side count queries and a
' per-family check routine, which supplies the values and input strings used later. Next it
' patches those images and sends them as commands through Send_DalbeVio. Before each send,
' DC.dalbevio.Set_EpromAddr and Set_EpromHexBuf set the address and payload. Every abort and the
' normal end pass through the Send_Config_Beendigung label, which re-enables the buttons and
' resets the pointer.
Option Strict Off
Option Explicit On

Partial Friend Class deviceF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Character positions and byte counts used with Mid and as the first argument of
    ''' Set_EpromAddr; DXS0_IDX also serves as the 12-character slice width into
    ''' BattDepassivParams4.
    ''' </summary>
    Private Const DXS0_IDX As Integer = 12
    Private Const DXS1_IDX As Integer = 13
    Private Const DXT2_IDX As Integer = 24
    Private Const ZE_B_IDX As Integer = 30
    Private Const AEAM_IDX As Integer = 34
    Private Const AEVO_IDX As Integer = 35

    Private Sub cmdConfigSPS_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdConfigSPS.Click
        Dim cmd As String
        Dim ec_isbasic As Boolean
        Dim gx2 As String, e60 As String, ptg_inp As String, pro_inp1_ As String, pro_inp2_ As String
        Dim sp_txt As String, AN_TR2 As String, JL As String
        Dim Anz As Integer, n As Integer, l8 As Integer, lx As Integer, ohsp As String, PRO_GROUP_ID As Integer, PRO_GROUP_ID_AsAscii As String
        Dim ok As Boolean, rc As Boolean, k As Integer, mtra As String
        Dim i As Short, ic_w As Short, sda As Boolean
        Dim inpstr As String, mt_dbl(3) As Boolean, sps_val(4) As Integer, sps_new(4) As Integer, xg4 As Boolean
        Dim BUB1 As Integer, PRO_IO_Config1 As Integer, L_x As Integer
        Dim sps_MTxln As Integer()

        'Grundrundeinstellungen zuerst
        gx2 = ""
        ptg_inp = ""
        pro_inp1_ = ""
        pro_inp2_ = ""
        ' -1 marks these as not set; the PRO check may fill them, and the later PRO sends use them
        ' only when they are 0 or more.
        BUB1 = -1
        PRO_IO_Config1 = -1

        ' The Switch tab is brought forward and messages are pumped so it is visible before
        ' validation moves focus.
        If TabX.TabPages.Item(TabX.SelectedIndex).Name <> _TabX_Switch.Name Then
            TabX.SelectedTab = _TabX_Switch
            ELS4_FCT.DoEvents(False)
        End If

        ELS4_FCT.xSetFocus(TabX, False)
        ' With nothing selected, an empty list gets an explanatory message and a filled list only
        ' a beep; either way nothing is sent.
        If cbSPSConfig.SelectedIndex = -1 Then
            If cbSPSConfig.Items.Count = 0 Then
                ELS4_FCT.MsgBox1(ELS_4.LG(161), MsgBoxStyle.Exclamation, "")
            Else
                ELS4_FCT.BeepZ()
            End If
            ELS4_FCT.xSetFocus(cbSPSConfig, False)
            Exit Sub
        End If

        'prüfen, ob lbSPS values ok

        If IsOemDevice Then
            ' Each family needs its stored hex images at fixed lengths; a mismatch aborts before
            ' any button is disabled, so no cleanup is needed here. PTG and PRO devices skip this
            ' check.
            If Len(lblSPS.Item(0).Tag) < 60 Then
                ELS4_FCT.MsgBoxDbg(ELS_4.LG(162), MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If
        ElseIf IsPtgDevice Then
        ElseIf IsAcm1Device Then
            If (Len(lblSPS.Item(0).Tag) = 0) Or Len(lblSPS.Item(1).Tag) <> 66 Or Len(lblSPS.Item(2).Tag) <> 4 Then
                ELS4_FCT.MsgBoxDbg(ELS_4.LG(162), MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If
        ElseIf IsAcm2Device Then
            If (Len(lblSPS.Item(0).Tag) = 0) Or Len(lblSPS.Item(1).Tag) <> 34 Or Len(lblSPS.Item(2).Tag) <> 4 Then
                ELS4_FCT.MsgBoxDbg(ELS_4.LG(162), MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If
        ElseIf IsAcm3Device Then
            If (Len(lblSPS.Item(0).Tag) = 0) Or Len(lblSPS.Item(1).Tag) <> 34 Or Len(lblSPS.Item(2).Tag) <> 4 Then
                ELS4_FCT.MsgBoxDbg(ELS_4.LG(162), MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If
        ElseIf IsProDevice Then
        Else

            ' Default family: tags 0 to 2 must hold 18, 168 and 168 hex characters, which become
            ' 9, 84 and 84 bytes when sent further down.
            sps_MTxln = New Integer() {18, 168, 168}
            For i = 0 To 2
                If Len(CStr(lblSPS.Item(i).Tag)) <> sps_MTxln(i) Then
                    ELS4_FCT.MsgBoxDbg(ELS_4.LG(162), MsgBoxStyle.Exclamation, "")
                    Exit Sub
                End If
            Next i
        End If

        ' Pointer value 13 and the disabled buttons stay in place until the end label restores
        ' them on every exit path below.
        MousePointer = 13
        cmdLoadSPS.Enabled = False
        cmdConfigSPS.Enabled = False

        Buttons_Enable(False, True, True)

        If (ELS_4.DEFAULT_ELS_VERSION = True) Then
            ' ec_isbasic selects the short path that sends one online "CS" command instead of
            ' writing the images directly; which controls decide it depends on
            ' DEFAULT_ELS_VERSION.
            ec_isbasic = (ELS_4.ELSLINE_ONLINE2) And (ActiveOnLoad) And (cbHandheld.SelectedIndex = 0)
        Else
            ec_isbasic = (ELS_4.ELSLINE_ONLINE2) And (cbAK.SelectedIndex = 1)
        End If

        If (IsAcmDevice And (Not ec_isbasic)) Then
            Dim pz_ic1 As Integer
            ' Tag 3 holds a required count; characters 3 to 4 of the S8X reply, read as hex, give
            ' the device's count. For example, a reply whose third and fourth characters are "05"
            ' gives k = 5, and a required count of 7 aborts with a message.
            pz_ic1 = valI(CStr(lblSPS.Item(3).Tag))
            If pz_ic1 > 0 Then
                If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), "S8X", -1, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung
                k = valHexStrB(Mid(gx2, 3, 2))
                If k < pz_ic1 Then

                    mtra = LG(1334) & "(" & CStr(k) & ") < " & CStr(pz_ic1) & Space(10)
                    gx2 = using1S(LG(772), mtra) & vbNewLine
                    gx2 = gx2 & LG(1262)
                    ELS4_FCT.MsgBox1(gx2, MsgBoxStyle.Exclamation, "")
                    GoTo Send_Config_Beendigung
                End If
            End If
        End If
        'Prüfen, ob Bedienschritte (S8x) oder mehr als beim Schreiben ausgegeben werden

        If (IsOemDevice And (Not ec_isbasic)) Then
            Dim oemp_Anz As Integer
            Dim pz_ic_p70 As Integer
            Dim sb1 As String
            Dim ss As String
            oemp_Anz = valI(CStr(lblSPS.Item(3).Tag))
            pz_ic_p70 = valI(CStr(lblSPS.Item(7).Tag))
            If (oemp_Anz > 0) Or (pz_ic_p70 > 0) Then
                ' A "Q" reply starting with "V1" aborts at once and shows that reply. Otherwise
                ' S8X is queried, ten characters from position 5 go to Check_OEMConfigOk, and a
                ' failed check aborts showing those characters.
                If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), "Q", -1, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung

                ok = Microsoft.VisualBasic.Left(gx2, 2) = "V1"
                ss = LG(207) & ": " & gx2

                If Not ok Then
                    If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), "S8X", -1, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung
                    sb1 = Mid(gx2, 5, 10)
                    ok = Not Check_OEMConfigOk(sb1, oemp_Anz, pz_ic_p70)
                    ss = LG(494) & ": " & AddHdLR(InsertDots(sb1))
                End If
                If ok Then
                    gx2 = using1S(LG(772), LG(1276)) & vbNewLine & ss & vbNewLine & vbNewLine
                    gx2 = gx2 & LG(1262)
                    ELS4_FCT.MsgBox1(gx2, MsgBoxStyle.Exclamation, "")
                    GoTo Send_Config_Beendigung
                End If
            End If
        End If

        If (IsPtgDevice) Then
            ' ptg_inp, pro_inp1_, pro_inp2_, BUB1, PRO_IO_Config1, sps_val and sda are passed to
            ' these checks and their values are read afterwards by the send steps. ok = True on
            ' failure keeps the end label from putting focus on the button.
            If (Not Check_PTG_IO_Config_deviceF(ptg_inp, sda)) Then
                ok = True
                GoTo Send_Config_Beendigung
            End If
        ElseIf (IsProDevice) Then
            If Not Check_PRO_IO_Config4_deviceF(pro_inp1_, sda) Then
                ok = True
                GoTo Send_Config_Beendigung
            End If
            If Not Check_PRO_IO_Config8_deviceF(IsProBSDevice, IsBslDevice, pro_inp2_, BUB1, PRO_IO_Config1, sda) Then
                ok = True
                GoTo Send_Config_Beendigung
            End If

        Else
            If Not Check_SPS_Config_deviceF(ELS_4.device.DeviceTyp.Value, SPS_ConfigNr, sps_val, sda) Then
                ok = True
                GoTo Send_Config_Beendigung
            End If

            ' When sda is set, the event-group checkbox handler is run again for item 4 with a
            ' fresh EventArgs.
            If sda Then
                Call chkEventGroup_CheckStateChanged(chkEventGroup.Item(4), New System.EventArgs())
            End If

        End If

        If ec_isbasic Then
            ' Short path: after a successful "CS" the code waits one second; no image is written
            ' and no journal entry is made here.
            If ONLINE.Send_OnlineCmd("CS", ELS_4.device.DeviceNr, 0, "null", True, 0, False) Then
                Call ELS4_FCT.pause(1000)
            End If

        Else
            If (IsOemDevice = True) Or (IsAcmDevice = True) Then

                If IsOemDevice Then
                    ' OEM: each enabled edit box 8 to 11 puts its value into the tag-0 image as
                    ' four hex characters from IntStringToHexLoHi, at fixed positions (&H2B and
                    ' &H33 are 43 and 51). Box 12 adds a two-character value at FTKL_IDX.
                    ohsp = CStr(lblSPS.Item(0).Tag)
                    For n = 0 To 3
                        If txtEdit.Item(8 + n).Enabled Then
                            JL = IntStringToHexLoHi(CStr(sps_val(n)))
                            Select Case n
                                Case 0
                                    Mid(ohsp, DXC3_IDX, 4) = JL
                                Case 1
                                    Mid(ohsp, AEVO_IDX, 4) = JL
                                Case 2
                                    Mid(ohsp, &H2BS, 4) = JL
                                Case 3
                                    Mid(ohsp, &H33S, 4) = JL
                            End Select
                        End If
                    Next n
                    n = 4
                    If txtEdit.Item(8 + n).Enabled Then
                        sp_txt = hex0(sps_val(n), 2)
                        Mid(ohsp, FTKL_IDX, 2) = sp_txt
                    End If
                Else
                    ohsp = CStr(lblSPS.Item(0).Tag)
                    For n = 0 To 3
                        ' ACM: tag 2 is a flag string; a "1" at position n+1 divides that value by
                        ' 10 with integer division. For example, 257 becomes 25. After the loop n
                        ' is 4, so the fifth value is copied unscaled.
                        mt_dbl(n) = Mid(CStr(lblSPS.Item(2).Tag), n + 1, 1) = "1"
                        If (mt_dbl(n) = True) Then
                            sps_new(n) = sps_val(n) \ 10
                        Else
                            sps_new(n) = sps_val(n)
                        End If
                    Next n

                    sps_new(n) = sps_val(n)
                End If

                'Freigeben des FLASH-Sektors
                e60 = "60"
                DC.dalbevio.Set_EpromAddr(1, 0)
                DC.dalbevio.Set_EpromHexBuf(e60)
                If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), "F8", -1, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung
                ' The image goes out in 128-character (64-byte) F8 blocks, with the remainder as
                ' the last block. For example, 300 characters give Anz = 2 and l8 = 44, so Anz
                ' becomes 3 and the blocks are 128, 128 and 44. 256 characters give two full
                ' blocks because l8 is reset to 128.
                Anz = Len(ohsp) \ 128
                l8 = Len(ohsp) Mod 128
                If l8 = 0 Then
                    l8 = 128
                Else
                    Anz = Anz + 1
                End If

                For n = 1 To Anz
                    lx = (n - 1) * 128 + 1
                    If n = Anz Then
                        cmd = Mid(ohsp, lx, l8)
                    Else
                        cmd = Mid(ohsp, lx, 128)
                    End If
                    ' Byte count is half the chunk length and the byte offset is (lx - 1) \ 2, so
                    ' the blocks above land at offsets 0, 64 and 128.
                    DC.dalbevio.Set_EpromAddr(CByte(Len(cmd) \ 2), (lx - 1) \ 2)
                    DC.dalbevio.Set_EpromHexBuf(cmd)
                    If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), "F8", -1, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung
                Next n

                If IsAcmDevice Then
                    For n = 0 To 4
                        ' ACM: five T8 sends of three bytes each, made of the index as two hex
                        ' digits and the value as four. For example, index 1 with value 25 gives
                        ' "010019".
                        cmd = hex0(n, 2) & hex0(sps_new(n), 4)
                        DC.dalbevio.Set_EpromAddr(3, -1)
                        DC.dalbevio.Set_EpromHexBuf(cmd)
                        If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), "T8", -1, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung
                    Next n
                End If

                'Verriegelung des Bausteins
                e60 = "61"
                DC.dalbevio.Set_EpromAddr(1, 0)
                DC.dalbevio.Set_EpromHexBuf(e60)
                If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), "F8", -1, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung

                If IsAcmDevice Then
                    ' Tag 4 is converted to hex and sent with Q8 using SP_L_IDX as the count,
                    ' followed by a plain "X" command.
                    e60 = StringToHex2x(CStr(lblSPS.Item(4).Tag), False)

                    DC.dalbevio.Set_EpromAddr(SP_L_IDX, -1)
                    DC.dalbevio.Set_EpromHexBuf(e60)
                    If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), "Q8", -1, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung
                    If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), "X", -1, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung
                End If

                If IsAcm3Device Then
                    ' J8 carries one mode byte: 01 for indexed, 02 for intelligent on non-E/F ACM3
                    ' devices, and 00 otherwise. Every AN_TR2 variant is 24 hex characters,
                    ' matching the 12-byte count DXS0_IDX given to M8.
                    cmd = "J8" & "³"
                    DC.dalbevio.Set_EpromAddr(1, -1)
                    If PRO_TRSMODE_INDIZIERT = True Then
                        AN_TR2 = Str0(ANLAGEN_NR, 6) & "FFFFFFFFFF" & hex0(OBJECT_PWD, 8)
                        DC.dalbevio.Set_EpromHexBuf(hex0(1, 2))
                    ElseIf PRO_TRSMODE_INTELLIGENT = True Then
                        If (IsAcm3EDevice) Or (IsAcm3FDevice) Then
                            AN_TR2 = Str0(ANLAGEN_NR, 6) & "FFFFFFFFFF" & hex0(OBJECT_PWD, 8)
                            DC.dalbevio.Set_EpromHexBuf(hex0(0, 2))
                        Else
                            ' A set rc aborts. The group ID is sent minus one as four hex digits,
                            ' so group 1 becomes "0000".
                            PRO_GROUP_ID = PRO_GetGroupID(ELS_4.device.DeviceNr, rc)
                            If rc Then GoTo Send_Config_Beendigung
                            PRO_GROUP_ID_AsAscii = hex0(PRO_GROUP_ID - 1, 4)
                            AN_TR2 = Str0(ANLAGEN_NR, 6) & Str0(ELS_4.device.DeviceNr, 6) & PRO_GROUP_ID_AsAscii & hex0(OBJECT_PWD, 8)
                            DC.dalbevio.Set_EpromHexBuf(hex0(2, 2))
                        End If
                    Else
                        AN_TR2 = StringS(UCase("f"), 24)
                        DC.dalbevio.Set_EpromHexBuf(hex0(0, 2))
                    End If
                    If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), cmd, -1, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung

                    cmd = "M8" & "³"
                    DC.dalbevio.Set_EpromAddr(DXS0_IDX, -1)
                    DC.dalbevio.Set_EpromHexBuf(CStr(AN_TR2))
                    If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), cmd, -1, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung
                End If

            ElseIf (IsPtgDevice) Then

                cmd = "F8"
                DC.dalbevio.Set_EpromAddr(CByte(Len(ptg_inp) \ 2), -1)
                DC.dalbevio.Set_EpromHexBuf(CStr(ptg_inp))
                If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), cmd, -1, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung

            ElseIf (IsProDevice) Then

                ' Types "20", "40" and "42" always take the last branch: mode byte 00 and 24 F
                ' characters, whatever mode flags are set.
                Select Case ELS_4.device.DeviceTyp.Value
                    Case "20", "40", "42"
                        xg4 = False
                    Case Else
                        xg4 = True
                End Select
                cmd = "H8" & "°"
                DC.dalbevio.Set_EpromAddr(1, -1)
                If (ELS_4.PRO_TRSMODE_INDIZIERT) And (xg4) Then
                    DC.dalbevio.Set_EpromHexBuf(hex0(1, 2))
                    AN_TR2 = Str0(ANLAGEN_NR, 6) & StringS(UCase("f"), 10) & hex0(OBJECT_PWD, 8)
                ElseIf (ELS_4.PRO_TRSMODE_INTELLIGENT) And (xg4) Then
                    DC.dalbevio.Set_EpromHexBuf(hex0(2, 2))
                    PRO_GROUP_ID = PRO_GetGroupID(ELS_4.device.DeviceNr, rc)
                    If rc Then GoTo Send_Config_Beendigung
                    PRO_GROUP_ID_AsAscii = hex0(PRO_GROUP_ID - 1, 4)
                    AN_TR2 = Str0(ANLAGEN_NR, 6) & Str0(ELS_4.device.DeviceNr, 6) & PRO_GROUP_ID_AsAscii & hex0(OBJECT_PWD, 8)
                Else
                    DC.dalbevio.Set_EpromHexBuf(hex0(0, 2))
                    AN_TR2 = StringS(UCase("f"), 24)
                End If
                If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), cmd, -1, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung

                cmd = "U8" & "°"
                DC.dalbevio.Set_EpromAddr(DXS0_IDX, -1)
                DC.dalbevio.Set_EpromHexBuf(CStr(AN_TR2))
                If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), cmd, -1, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung

                ' Both tails are 12 characters, either the config byte plus 10 F or 12 F, so the
                ' Q8 payload length does not depend on PRO_IO_Config1.
                cmd = "Q8" & "°"
                DC.dalbevio.Set_EpromAddr(DXS0_IDX, -1)
                If PRO_IO_Config1 >= 0 Then
                    DC.dalbevio.Set_EpromHexBuf(pro_inp1_ & pro_inp2_ & hex0(PRO_IO_Config1, 2) & StringS(UCase("f"), 10))
                Else
                    DC.dalbevio.Set_EpromHexBuf(pro_inp1_ & pro_inp2_ & StringS(UCase("f"), 12))
                End If
                If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), cmd, -1, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung

                ' BUB1 0 to 3 selects a 12-character slice starting at 1 + BUB1 * 12, so BUB1 = 2
                ' reads characters 25 to 36. The current value is read with D8, and C8 plus "X"
                ' are sent only when the reply differs.
                If BUB1 >= 0 Then
                    Select Case BUB1
                        Case 0, 1, 2, 3
                            inpstr = Mid(BattDepassivParams4, 1 + BUB1 * DXS0_IDX, DXS0_IDX)
                        Case Else
                            inpstr = "001000000000"
                    End Select
                    L_x = 129
                    cmd = "D8"
                    DC.dalbevio.Set_EpromAddr(6, -1)
                    If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), cmd, L_x, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung

                    If gx2 <> inpstr Then
                        cmd = "C8"
                        DC.dalbevio.Set_EpromAddr(6, -1)
                        DC.dalbevio.Set_EpromHexBuf(inpstr)
                        If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), cmd, L_x, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung

                        cmd = "X"
                        DC.dalbevio.Set_EpromAddr(0, -1)
                        If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), cmd, -1, 2, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung
                    End If
                End If

            Else
                ' Default family: tags 0, 1 and 2 are sent in that order, tag 0 with F8 and the
                ' others with G8. Enabled values enter tag 0 byte-swapped; for example, 300 gives
                ' "012C" and is stored as "2C01". The fifth value goes as two hex characters at
                ' position 17.
                For ic_w = 0 To 2
                    ohsp = CStr(lblSPS.Item(ic_w).Tag)
                    If ic_w = 0 Then
                        For n = 0 To 3
                            If txtEdit.Item(8 + n).Enabled Then
                                JL = hex0(sps_val(n), 4)
                                Mid(ohsp, n * 4 + 1, 2) = Microsoft.VisualBasic.Right(JL, 2)
                                Mid(ohsp, n * 4 + 3, 2) = Microsoft.VisualBasic.Left(JL, 2)
                            End If
                        Next n
                        n = 4
                        If txtEdit.Item(8 + n).Enabled Then
                            sp_txt = hex0(sps_val(n), 2)
                            Mid(ohsp, n * 4 + 1, 2) = sp_txt
                        End If
                        cmd = "F8"
                    Else
                        cmd = "G8"
                    End If

                    ' The whole tag goes in one send, with a byte count of half its length.
                    DC.dalbevio.Set_EpromAddr(CByte(Len(ohsp) \ 2), -1)
                    DC.dalbevio.Set_EpromHexBuf(CStr(ohsp))
                    If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), cmd, -1, 0, deviceX.IsProgramer, gx2) Then GoTo Send_Config_Beendigung
                Next ic_w

            End If

            ' PTG and PRO devices only get a message. Other families also get a journal entry
            ' holding the device name and the trimmed configuration name cut to at most 30
            ' characters.
            If (IsPtgDevice) Or (IsProDevice) Then
                ELS4_FCT.MsgBox1(ELS_4.LG(790), MsgBoxStyle.Information, "")
            Else
                ohsp = LTrim(cbSPSConfig.Text)
                gx2 = fmStrL(CStr(ohsp), MinI(Len(ohsp), 30))
                ohsp = using1S(LG(247), gx2)
                JL = DEVICE1.lesername20(ELS_4.device.DeviceNr, ar(5), ar(8), ar(2)) & " : " & ohsp
                Write_Journal("U", TBL_LESER, "", JL, bediener, device.DeviceMndt, True)
                ELS4_FCT.MsgBox1(ELS_4.LG(163), MsgBoxStyle.Information, "")
            End If
        End If

' Every abort and the normal end arrive here. Focus returns to the configure button only when ok
' is False.
Send_Config_Beendigung:
        Buttons_Enable(True, True, True)
        cmdConfigSPS.Enabled = True
        cmdLoadSPS.Enabled = True
        cmdOk.Enabled = True
        If Not (ok) Then ELS4_FCT.xSetFocus(cmdConfigSPS, False)
        MousePointer = 0

    End Sub
End Class
