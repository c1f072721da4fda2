' Prepares the device dialog each time it is shown. It clears the per-device flags and classifies
' the device by its two-character DeviceTyp code. It then either loads the stored record
' ("update") or builds a default record ("insert") into the shared array ar, indexed 1 to 36
' through the *_IDX constants. The later steps read ar and the type flags to fill, show, enable or
' lock controls, and several of them copy values back into ELS_4.device. Each optional tab page
' keeps its show flag in its Tag as "1" or "0"; only at the end are the pages after the first
' removed and re-added from those tags in a fixed order. A failed read or lookup jumps to
' EndWithError, which aborts the dialog instead of leaving it half filled.
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class deviceF
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Control flow relies on GoTo. A failure in the update read, the area group check or
    ''' Is_Xxx_Device jumps to EndWithError, while the normal path ends at the Exit Sub just above
    ''' that label. Me.Tag is compared as the strings "update" and "insert". Any value other than
    ''' "update" takes the insert branch for building the record, but it counts as neither mode
    ''' where the code tests for "insert" by name.
    ''' </summary>
    Private Sub deviceF_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim FTKO As Integer
        Dim B As Boolean
        Dim R As Boolean
        Dim PtgOk As Boolean
        Dim Failed As Boolean
        Dim ReadFlag As Boolean
        Dim RecNum As Integer
        Dim i As Integer
        Dim I1 As Integer
        Dim Nr As Integer
        Dim aRow As String
        Dim DHBit As Integer
        Dim GroupID As Integer
        Dim txt As String
        Dim DeviceImage As Integer
        Dim DeviceBitmap As System.Drawing.Bitmap
        Dim Ticks As String
        Dim SFlag As String
        Dim F As Short
        Dim Dn As String
        Dim DxC As String
        Dim ttxt As String
        Dim T As Short
        Dim FX(,) As String
        Dim Parts() As String

        My.Forms.els4F.MousePointer = CONSTS.VB6FormMousePointerConstants.vbDefault

        ' Activating stays True for the whole setup and is cleared only after the tab pages have
        ' been rebuilt. Both exit paths clear it. The mouse pointer set here is reset to vbDefault
        ' on both exits as well.
        Activating = True
        MousePointer = FTKL_IDX
        SelectOnly = False
        ActiveOnLoad = False
        ' Each type flag is cleared first because the same form instance can be shown again for
        ' another device. The Select Case below only ever sets these flags to True, so without
        ' this reset a flag from an earlier device would carry over.
        deviceX.IsZuoDevice = False
        deviceX.IsProgramer = False
        deviceX.IsModem = False
        deviceX.IsArea = False
        deviceX.IsProgramerDevice = False
        deviceX.IsModemDevice = False
        deviceX.IsAreaDevice = False
        EnableDoorButton = False
        CancelRequest = False
        ' Labels 4 and 5 and the version button get their usual captions here because the modem
        ' branch below replaces them. Resetting them on every showing keeps a previous modem
        ' device's captions from remaining.
        lblEdit(4).Text = ELS_4.LG(207) & " :"
        lblEdit(5).Text = ELS_4.LG(208) & " :"
        _lblEdit_6.ForeColor = Color.Green
        _lblEdit_6.Height = 16
        cmdGetVersion.Text = ELS_4.LG(239)
        ' Button captions are restored from the text kept in each control's Tag. The generic
        ' terminal branch later builds on the same Tag text for cmdGetCard.
        cmdOpenDoor.Text = CStr(cmdOpenDoor.Tag)
        cmdGetCard.Text = CStr(cmdGetCard.Tag)
        ' These fields start hidden. They are switched on only in the type branches that use them
        ' ("11" and the two PRO groups) and, for the holiday calendar combo and its label, in the
        ' later calendar section.
        lblEdit(Z_BD_IDX).Visible = False
        txtEdit(DXS1_IDX).Visible = False
        lblEdit(SP_L_IDX).Visible = False
        cbALen.Visible = False
        cbILen.Visible = False
        lblEdit(SP_E_IDX).Visible = False
        cbFTagKalender.Visible = False
        OutOfFieldWarnDone = False
        ' The device list gets its tooltip and context menu by default. The handheld branch
        ' removes both again outside the default version.
        lstDevice.ToolTipText = ELS4_FCT.TTText(ELS_4.LG(250))
        ToolTip1.SetToolTip(lstDevice, lstDevice.ToolTipText)
        lstDevice.ContextMenuStrip = cmsZuo
        lblEdit(7).Visible = True
        lstDevice.Enabled = True
        ' DeviceHistoryOk only affects the colour of lblEdit(2) near the end. The modem and area
        ' branches replace this DBA-based default with a different user check.
        DeviceHistoryOk = ELS_4.UserIsDBA
        MandantChangedCB = False
        IsMfsDevice = False
        IsV10Device = False
        IsOemDevice = False
        IsButDevice = False
        IsButlerReader = False
        IsTyp04Hheld = False
        IsTyp06Hheld = False
        IsTyp08Hheld = False
        IsPtgDevice = False
        IsAcmReader = False
        IsAcmDevice = False
        ButShortDistance = False
        IsAcm1Device = False
        IsAcm2Device = False
        IsAcm3Device = False
        IsAcm3CDevice = False
        IsAcm3EDevice = False
        IsAcm3FDevice = False
        IsProDevice = False
        IsProOnline = False
        IsProBSDevice = False
        IsBslDevice = False
        IsBslOnline = False

        ' B is the edit right, taken from bit value 4 of the second ZUGRIFFSRECHT entry of USER1.
        ' Without it a loaded record is shown view-only through SelectOnly. B also gates
        ' cmdConfigSPS and the ZMLE configuration button further down.
        B = (USER1.ZUGRIFFSRECHT(2) And 4) > 0

        cmdConfigIPDevice.Enabled = True
        chkRS232IPConfig.Enabled = True
        chkRS232IPConfig.CheckState = CheckState.Unchecked
        cbIPDevice.Enabled = True

        cmdRFIO.Text = ".........."
        cmdRFIO.Visible = False

        ' The tab tags act as show flags that are read when the pages are rebuilt at the end; only
        ' "1" adds a page. The Mandant page needs ShowMandant with direct-connect mode off, and
        ' CBoolToAbsS gives the tag string that is later compared with "1".
        _TabX_Prop.Tag = "1"
        _TabX_Hheld.Tag = "0"
        _TabX_Other.Tag = "0"
        _TabX_Switch.Tag = "0"
        _TabX_EreigSP.Tag = "0"
        _TabX_IP.Tag = "0"
        _TabX_Mndt.Tag = CBoolToAbsS(ELS_4.ShowMandant And ELS_4.directconnectF_active = False)

        ' Type codes are two-character hex strings. "04" to "09" set the Hheld flags, "0A"/"0B"
        ' mark a modem, "0E" and "31"/"33"/"35" are reader-only types, and "FF" is an area. Every
        ' other code is handled as a terminal with its own nested cases. DeviceImage picks the
        ' icon index in the parent form's image lists, and -1 means no icon.
        Select Case ELS_4.device.DeviceTyp.Value

            Case "04", "05", "06", "07", "08", "09"
                If ELS_4.device.DeviceTyp.Value = "04" Or ELS_4.device.DeviceTyp.Value = "05" Then
                    IsTyp04Hheld = True
                    DeviceImage = 4

                ElseIf ELS_4.device.DeviceTyp.Value = "06" Or ELS_4.device.DeviceTyp.Value = "07" Then
                    IsTyp06Hheld = True
                    DeviceImage = 4

                ElseIf ELS_4.device.DeviceTyp.Value = "08" Or ELS_4.device.DeviceTyp.Value = "09" Then
                    IsTyp08Hheld = True
                    DeviceImage = 40

                Else
                    DeviceImage = -1

                End If

                ' IsZuoDevice drives much of the later branching. It selects the assigned-device
                ' list instead of Get_ZuoDevices, gives zero-filled event defaults on insert,
                ' hides the event-group boxes and the event tab, and changes the IP tab rule.
                deviceX.IsZuoDevice = True
                deviceX.IsProgramer = True
                ' Outside the default version these types get other captions, and the device list
                ' loses its tooltip and context menu.
                If ELS_4.DEFAULT_ELS_VERSION Then
                    _TabX_Hheld.Text = ELS_4.RemoveShortCut(ELS_4.LG(36)) & "..."
                    lblEdit(7).Text = ELS_4.LG(195) & " :"
                Else
                    _TabX_Hheld.Text = ELS_4.RemoveShortCut(ELS_4.LG(530)) & "..."
                    lblEdit(7).Text = ELS_4.LG(67) & " :"
                    lstDevice.ToolTipText = ""
                    ToolTip1.SetToolTip(lstDevice, "")
                    lstDevice.ContextMenuStrip = Nothing
                End If
                lstDevice.Visible = True
                ' GetCardVisible is built up through several conditions. It is applied to
                ' cmdGetCard only near the end, after the online-status, handheld-slot and demo
                ' checks.
                GetCardVisible = (CType(Me.Tag, String) = "update")
                cmdGetDevices.Visible = (CType(Me.Tag, String) = "update")
                cmdGetDateTime.Visible = True
                cmdSetDateTime.Visible = True
                lblEdit(5).Visible = True
                txtEdit(4).Visible = True
                ' Resetting the handheld is offered only to a DBA, and not in the demo version or
                ' while a Mandant is selected.
                cmdSetHhNull.Visible = ELS_4.UserIsDBA And (Not (ELS_4.DEMO_VERSION Or ELS_4.mandant.MandantSel))

            Case "0A", "0B"
                DeviceImage = DXI1_IDX
                deviceX.IsZuoDevice = True
                deviceX.IsModem = True
                DeviceHistoryOk = ELS_4.UserIsQuadalin
                lblEdit(7).Text = ELS_4.LG(195) & " :"
                lstDevice.Visible = True
                _TabX_Hheld.Text = ELS_4.RemoveShortCut(ELS_4.LG(36)) & "..."
                lblEdit(4).Text = ELS_4.LG(817) & " :"
                lblEdit(5).Text = ELS_4.LG(818) & " :"
                cmdGetVersion.Text = ELS_4.LG(819)
                cmdGetDateTime.Visible = False
                cmdSetDateTime.Visible = False
                lblEdit(5).Visible = True ' Last Data Transfer
                txtEdit(4).Visible = True ' Last Data Transfer

            Case "0E"
                ' Reader-only types reset the handheld setting of DC.dalbevio to (0, 0) before the
                ' form is filled. They also hide the date/time buttons and the last-transfer
                ' fields.
                DC.dalbevio.Set_HandheldDevice(0, 0)
                DeviceImage = 43 ' BU
                IsButlerReader = True
                GetCardVisible = (CType(Me.Tag, String) = "update")
                cmdGetDateTime.Visible = False
                cmdSetDateTime.Visible = False
                lblEdit(5).Visible = False ' Last Data Transfer
                txtEdit(4).Visible = False ' Last Data Transfer

            Case "31", "33", "35"       ' ACMs
                DC.dalbevio.Set_HandheldDevice(0, 0)
                DeviceImage = 57
                IsAcmReader = True
                GetCardVisible = (CType(Me.Tag, String) = "update")
                ' cmdTrsProg is touched only when the card button may show and one of the PRO
                ' transfer modes is on. In that case "33" and "35" show it and "31" hides it;
                ' otherwise its visibility is left as it was.
                If GetCardVisible Then
                    If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then
                        Select Case (ELS_4.device.DeviceTyp.Value)
                            Case "33", "35"
                                cmdTrsProg.Visible = True
                            Case Else
                                cmdTrsProg.Visible = False
                        End Select
                    End If
                End If
                cmdGetDateTime.Visible = False
                cmdSetDateTime.Visible = False
                lblEdit(5).Visible = False ' Last Data Transfer
                txtEdit(4).Visible = False ' Last Data Transfer

            ' An area is a Zuo device with IsArea set. It has no date/time buttons and no
            ' last-transfer fields, and later its master-data controls and version fields are
            ' hidden too.
            Case "FF" ' Area

                DeviceImage = DXC2_IDX
                deviceX.IsZuoDevice = True
                deviceX.IsArea = True
                DeviceHistoryOk = ELS_4.UserIsQuadalin
                lblEdit(7).Text = ELS_4.LG(195) & " :"
                lstDevice.Visible = True
                _TabX_Hheld.Text = ELS_4.RemoveShortCut(ELS_4.LG(36)) & "..."
                cmdGetDateTime.Visible = False
                cmdSetDateTime.Visible = False
                lblEdit(5).Visible = False ' Last Data Transfer
                txtEdit(4).Visible = False ' Last Data Transfer

            Case Else

                lblEdit(7).Text = ELS_4.LG(196) & " :"
                cbHandheld.Visible = True
                _TabX_Hheld.Text = ELS_4.RemoveShortCut(ELS_4.LG(197))
                ' For terminals the card button needs USE_AREA_ZUO as well as update mode. The
                ' type cases below narrow it further.
                GetCardVisible = USE_AREA_ZUO And (CType(Me.Tag, String) = "update")

                ' The listed codes keep the plain Tag caption. Any other terminal code gets the
                ' LG(FTKL_IDX) suffix and also loses the card button while direct-connect mode is
                ' active.
                Select Case (ELS_4.device.DeviceTyp.Value)
                    Case "15"
                        cmdGetCard.Text = CStr(cmdGetCard.Tag)
                    Case "16"
                        cmdGetCard.Text = CStr(cmdGetCard.Tag)
                    Case "32"
                        cmdGetCard.Text = CStr(cmdGetCard.Tag)
                    Case "34"
                        cmdGetCard.Text = CStr(cmdGetCard.Tag)
                    Case "36", "3C", "3E", "3F"
                        cmdGetCard.Text = CStr(cmdGetCard.Tag)

                    Case Else
                        cmdGetCard.Text = CStr(cmdGetCard.Tag) & " " & ELS_4.LG(FTKL_IDX)
                        GetCardVisible = GetCardVisible And (ELS_4.directconnectF_active = False)
                End Select
                cmdOpenDoor.Visible = True

                ' Most terminal types show the door button only when DC.IRDongle2 is 0 and drop
                ' the card button while ELSLINE_ONLINE2 is on. "14" never shows the door button,
                ' "18" always shows it but never the card button, and the PRO groups show it only
                ' while ELSLINE_ONLINE2 is on.
                Select Case (ELS_4.device.DeviceTyp.Value)
                    Case "11"
                        DeviceImage = 3
                        lblEdit(Z_BD_IDX).Visible = True
                        txtEdit(DXS1_IDX).Visible = True
                        lblEdit(SP_L_IDX).Visible = True
                        cbALen.Visible = True
                        cbILen.Visible = True

                    Case "12"
                        DeviceImage = 6
                        IsMfsDevice = True

                    Case "13"
                        DeviceImage = DXI4_IDX

                    Case "14" ' ITM V10
                        DeviceImage = DXT2_IDX
                        cmdOpenDoor.Visible = False   ' Can't open V10 device
                        IsV10Device = True

                    Case "15"
                        DeviceImage = 38
                        cmdOpenDoor.Visible = (DC.IRDongle2 = 0)
                        GetCardVisible = GetCardVisible And (ELS_4.ELSLINE_ONLINE2 = False)
                        IsOemDevice = True

                    Case "16"
                        DeviceImage = 43
                        cmdOpenDoor.Visible = (DC.IRDongle2 = 0)
                        GetCardVisible = GetCardVisible And (ELS_4.ELSLINE_ONLINE2 = False)
                        IsButDevice = True

                    Case "18"
                        DeviceImage = 48
                        cmdOpenDoor.Visible = True
                        GetCardVisible = False
                        IsPtgDevice = True

                    Case "32"
                        DeviceImage = 57
                        cmdOpenDoor.Visible = (DC.IRDongle2 = 0)
                        GetCardVisible = GetCardVisible And (ELS_4.ELSLINE_ONLINE2 = False)
                        IsAcmDevice = True
                        IsAcm1Device = True

                    Case "34"
                        DeviceImage = 57
                        cmdOpenDoor.Visible = (DC.IRDongle2 = 0)
                        GetCardVisible = GetCardVisible And (ELS_4.ELSLINE_ONLINE2 = False)
                        IsAcmDevice = True
                        IsAcm2Device = True

                    Case "36"
                        DeviceImage = 57
                        cmdOpenDoor.Visible = (DC.IRDongle2 = 0)
                        GetCardVisible = GetCardVisible And (ELS_4.ELSLINE_ONLINE2 = False)
                        IsAcmDevice = True
                        IsAcm3Device = True

                    Case "3C"
                        DeviceImage = 57
                        cmdOpenDoor.Visible = (DC.IRDongle2 = 0)
                        GetCardVisible = GetCardVisible And (ELS_4.ELSLINE_ONLINE2 = False)
                        ' The ACM flags add up. "36", "3C", "3E" and "3F" all set IsAcm3Device
                        ' together with their own flag, so every later test on IsAcm3Device also
                        ' covers these codes.
                        IsAcmDevice = True
                        IsAcm3Device = True
                        IsAcm3CDevice = True

                    Case "3E"
                        DeviceImage = 57
                        cmdOpenDoor.Visible = (DC.IRDongle2 = 0)
                        GetCardVisible = GetCardVisible And (ELS_4.ELSLINE_ONLINE2 = False)
                        cmdRFIO.Text = "Contoso ACM Terminal" & vbCrLf & ELS_4.LG(494) & ": " & ELS_4.LG(1172)
                        IsAcmDevice = True
                        IsAcm3Device = True
                        IsAcm3EDevice = True

                    Case "3F"
                        DeviceImage = 67
                        cmdOpenDoor.Visible = (DC.IRDongle2 = 0)
                        GetCardVisible = GetCardVisible And (ELS_4.ELSLINE_ONLINE2 = False)
                        cmdRFIO.Text = "Contoso ITT" & vbCrLf & ELS_4.LG(494) & ": " & ELS_4.LG(1172)
                        ' "3F" cannot use the RS-232 route for IP configuration, so that checkbox
                        ' stays disabled even in edit mode.
                        chkRS232IPConfig.Enabled = False
                        IsAcmDevice = True
                        IsAcm3Device = True
                        IsAcm3FDevice = True

                    Case "20", "21", "22" ' PRO BSL
                        DeviceImage = 69
                        lblEdit(Z_BD_IDX).Visible = True
                        txtEdit(DXS1_IDX).Visible = True
                        cmdOpenDoor.Visible = ELS_4.ELSLINE_ONLINE2
                        GetCardVisible = GetCardVisible And (ELS_4.ELSLINE_ONLINE2 = False) And (ELS_4.directconnectF_active = False)
                        IsBslDevice = True
                        IsProDevice = True
                        cmdGetVersion.Text = ELS_4.LG(239) & " / " & ELS_4.LG(1468) & " ?" ' PRO: Devices/Geräte
                        ' Only "22" in this group is marked online. IsProOnline later changes the
                        ' version caption, the IP-device choice, and whether cbAK and the door
                        ' button depend on RFNetManagerParaOk.
                        Select Case (ELS_4.device.DeviceTyp.Value)
                            Case "22" ' RF NetManager
                                cmdRFIO.Text = "Contoso RF NetManager" & vbCrLf & ELS_4.LG(494) & ": " & ELS_4.LG(1172)
                                IsBslOnline = True
                                IsProOnline = True
                        End Select

                    Case "40", "41", "42", "49", "4B", "4D", "4F" ' PRO BS/PS
                        DeviceImage = 63
                        lblEdit(Z_BD_IDX).Visible = True
                        txtEdit(DXS1_IDX).Visible = True
                        lblEdit(SP_L_IDX).Visible = True
                        cbALen.Visible = True
                        cbILen.Visible = True
                        cmdOpenDoor.Visible = ELS_4.ELSLINE_ONLINE2
                        GetCardVisible = GetCardVisible And (ELS_4.ELSLINE_ONLINE2 = False) And (ELS_4.directconnectF_active = False)
                        IsProDevice = True
                        cmdGetVersion.Text = ELS_4.LG(239) & " / " & ELS_4.LG(1468) & " ?" ' PRO: Devices/Geräte
                        ' "4B" and "4F" are the online codes here, and "4D" and "4F" set
                        ' IsProBSDevice. So "4F" gets both flags, and with them the ZMLE button on
                        ' update.
                        Select Case (ELS_4.device.DeviceTyp.Value)
                            Case "4B", "4F" ' RF NetManager
                                cmdRFIO.Text = "Contoso RF NetManager" & vbCrLf & ELS_4.LG(494) & ": " & ELS_4.LG(1172)
                                IsProOnline = True
                        End Select
                        Select Case (ELS_4.device.DeviceTyp.Value)
                            Case "4D", "4F"
                                IsProBSDevice = True
                        End Select

                    Case Else

                        ' An unknown terminal code still gets the generic terminal setup, but no
                        ' icon.
                        DeviceImage = -1

                End Select

                ' The date/time buttons and the last-transfer fields hide for any terminal while
                ' ELSLINE_ONLINE2 is on, and always for the PTG type "18".
                cmdGetDateTime.Visible = Not (ELS_4.ELSLINE_ONLINE2 Or IsPtgDevice)
                cmdSetDateTime.Visible = Not (ELS_4.ELSLINE_ONLINE2 Or IsPtgDevice)
                lblEdit(5).Visible = Not (ELS_4.ELSLINE_ONLINE2 Or IsPtgDevice)
                txtEdit(4).Visible = Not (ELS_4.ELSLINE_ONLINE2 Or IsPtgDevice)
        End Select

        ' Get deviceData
        If CType(Me.Tag, String) = "update" Then ' update

            txtEdit(0).Text = ELS_4.device.DeviceNr
            ' FX is sized (1, 36): row 1 receives the record and columns 1 to 36 the fields, which
            ' matches the 36 slots of ar. Dn "*" asks for all fields of xview for the one device
            ' number, and RecNum returns how many rows were found.
            i = 1
            I1 = 36
            ReDim FX(i, I1)
            Dn = "*"
            DxC = "where DeviceNr=" & txtEdit(0).Text
            ttxt = ""
            R = ReadXRowsXFields(xview, Dn, DxC, ttxt, I1, i, FX, 100, RecNum, ReadFlag, 0, 0)
            If R = False Then
                GoTo EndWithError
            Else
                ' A read that succeeds but finds no row is fatal too. The message names the view
                ' and the device number, and then the dialog aborts.
                If RecNum = 0 Then
                    MsgBoxDbg(xview & "." & using1S(ELS_4.LG(198), txtEdit(0).Text), MsgBoxStyle.Exclamation, "")
                    GoTo EndWithError
                End If
                ' ar is 1-based like the fields, so slot 0 stays empty. FX is released once its
                ' row has been copied.
                ReDim ar(36)
                For F = 1 To 36
                    ar(F) = FX(1, F)
                Next
                FX = Nothing
                lblLastChanged.Text = DateTimeDbToGr(ar(AEAM_IDX)) & vbCrLf & ar(AEVO_IDX)

                ' Field 36 holds the device's Mandant number. The insert branch fills the same
                ' slot from the current Mandant, so both modes leave DeviceMandant and ar(36) in
                ' step.
                DeviceMandant = valI(ar(36))

                ' set modes
                If SelectOnly = False Then SelectOnly = (B = False)
                ' SelectOnly was cleared at the start, so here it simply becomes the lack of the
                ' edit right B. In that mode each editable control is disabled and given the same
                ' locked background colour, cmdOk is disabled, and its Tag becomes "cancel".
                If SelectOnly Then
                    txtEdit(1).Enabled = False
                    txtEdit(7).Enabled = False
                    txtEdit(5).Enabled = False
                    txtEdit(6).Enabled = False
                    txtEdit(DXS3_IDX).Enabled = False
                    txtEdit(16).Enabled = False
                    txtEdit(1).BackColor = ColorTranslator.FromOle(&HC0FFFF)
                    txtEdit(7).BackColor = ColorTranslator.FromOle(&HC0FFFF)
                    txtEdit(5).BackColor = ColorTranslator.FromOle(&HC0FFFF)
                    txtEdit(6).BackColor = ColorTranslator.FromOle(&HC0FFFF)
                    txtEdit(DXS3_IDX).BackColor = ColorTranslator.FromOle(&HC0FFFF)
                    txtEdit(16).BackColor = ColorTranslator.FromOle(&HC0FFFF)
                    txtEdit(DXS1_IDX).Enabled = False
                    cbALen.Enabled = False
                    cbILen.Enabled = False
                    txtEdit(DXS1_IDX).BackColor = ColorTranslator.FromOle(&HC0FFFF)
                    cbALen.BackColor = ColorTranslator.FromOle(&HC0FFFF)
                    cbILen.BackColor = ColorTranslator.FromOle(&HC0FFFF)
                    cbFTagKalender.Enabled = False
                    cbFTagKalender.BackColor = ColorTranslator.FromOle(&HC0FFFF)
                    lstDevice.Enabled = False
                    lstDevice.BackColor = ColorTranslator.FromOle(&HC0FFFF)
                    chkLPMode.Enabled = False
                    cbSPSConfig.Enabled = False
                    cbSPSConfig.BackColor = ColorTranslator.FromOle(&HC0FFFF)
                    For I1 = 1 To 4
                        chkOnlineCardread(I1 - 1).BackColor = ColorTranslator.FromOle(&HC0FFFF)
                        chkOnlineCardread(I1 - 1).Enabled = False
                    Next
                    cmdConfigTTyp2.Enabled = False
                    cbGoTime.Enabled = False
                    cbOutOfField.Enabled = False
                    chkShortDistance.BackColor = ColorTranslator.FromOle(&HC0FFFF)
                    chkShortDistance.Enabled = False
                    For Nr = 0 To 4
                        chkEventGroup(Nr).BackColor = ColorTranslator.FromOle(&HC0FFFF)
                        chkEventGroup(Nr).Enabled = False
                    Next
                    lstSpEreig.BackColor = ColorTranslator.FromOle(&HC0FFFF)
                    lstSpEreig.Enabled = False
                    cmdConfigIPDevice.Enabled = False
                    chkRS232IPConfig.Enabled = False
                    cbIPDevice.BackColor = ColorTranslator.FromOle(&HC0FFFF)
                    cbIPDevice.Enabled = False
                    cmdOk.Enabled = False
                    cmdOk.Tag = "cancel"

                    ' The header text names the record ar(8). It uses different phrases for
                    ' viewing and for editing and, for areas and modems, passes an extra kind word
                    ' through using2S.
                    If deviceX.IsArea Then
                        lblAction.Text = using2S(ELS_4.LG(997), ELS_4.LG(1040), ar(8))    ' Area

                    ElseIf deviceX.IsModem Then
                        lblAction.Text = using2S(ELS_4.LG(997), ELS_4.LG(1072), ar(8))    '  Modem

                    Else
                        lblAction.Text = using1S(ELS_4.LG(199), ar(8))

                    End If
                Else
                    If deviceX.IsArea Then
                        lblAction.Text = using2S(ELS_4.LG(998), ELS_4.LG(1040), ar(8))    '  Area

                    ElseIf deviceX.IsModem Then
                        lblAction.Text = using2S(ELS_4.LG(998), ELS_4.LG(1072), ar(8))    ' Modem

                    Else
                        lblAction.Text = using1S(ELS_4.LG(200), ar(8))

                    End If
                End If

                ' The stored serial number replaces the one held in ELS_4.device, so the shared
                ' device object matches the loaded record.
                ELS_4.device.DeviceSNr.Value = ar(4)

                '-------------------------------------------------------------------------------------
                If PRO_TRSMODE_INTELLIGENT Then
                    ' In intelligent PRO transfer mode, an area with a positive field 16 is
                    ' checked with AreaHasValidGroupID. A failed check aborts the dialog, and a
                    ' valid group switches the area to icon 65. Field 16 is also shown as the
                    ' group ID label further down.
                    If deviceX.IsArea Then ' FF = Quadalin Area
                        If valI(ar(16)) > 0 Then ' Update PRO terminal
                            R = AreaHasValidGroupID(ELS_4.device.DeviceNr, Failed)
                            If Failed Then GoTo EndWithError
                            If R Then DeviceImage = 65 ' PRO Quadalin Area
                        End If
                    End If
                End If
            End If
        Else   ' insert

            ' On insert the record is built from ELS_4.device and fixed defaults. The new device
            ' has no number yet (ar(1) empty), is offline (STAT "0"), and belongs to the current
            ' Mandant. The literal "null" marks empty fields, which the modem code later compares
            ' against.
            DeviceMandant = ELS_4.mandant.MandantNr

            ReDim ar(36)
            ar(1) = ""
            ar(2) = ELS_4.device.DeviceTyp.Value
            ar(3) = ELS_4.device.DeviceTypDesc
            ar(4) = ELS_4.device.DeviceSNr.Value
            ar(5) = ELS_4.device.LeserNr
            ar(6) = ""                            ' IP-Adresse
            ar(7) = "0"                           ' IP-Port
            ar(8) = ELS_4.LG(201)   ' D-Name
            ar(9) = CStr(ELS_4.device.LineNr)
            ar(MTRA_IDX) = CStr(ELS_4.device.Max_Transponder)
            ar(FTKL_IDX) = CStr(ELS_4.device.FTagKalenderNr)
            ar(DXS0_IDX) = "0"
            ' This depends on the type Select Case above having already set IsButDevice.
            If IsButDevice Then
                ar(DXS1_IDX) = "81"
            Else
                ar(DXS1_IDX) = "0"
            End If

            ar(14) = "null"
            ar(DXS3_IDX) = "null"
            ar(16) = "null"
            ' These two slots hold the integer forms of the subnet mask and gateway. They are
            ' turned into dotted text later with IPF.LongToIP.
            ar(DXI1_IDX) = "-256"
            ar(DXI2_IDX) = "0"

            ar(DXI3_IDX) = "0"      ' SPS_ConfigNr
            ar(DXI4_IDX) = "null"   ' Event_Switch

            ar(DXD1_IDX) = "null"
            ar(DXD2_IDX) = "null"
            ar(DXT1_IDX) = "null"
            ar(DXT2_IDX) = "null"
            ar(DXC1_IDX) = "null"

            ar(DXC2_IDX) = "null"
            ar(DXC3_IDX) = "null"
            ar(DXC4_IDX) = "null"
            ar(STAT_IDX) = "0"
            ar(ZE_B_IDX) = "0"                             ' K/G
            ar(Z_BD_IDX) = ""

            ' SP_L holds 16 flag characters and SP_E holds 256. A new non-Zuo device gets all "1",
            ' so its five event-group boxes start checked and its 16th flag shows neither picSF
            ' tooltip. Zuo devices get all "0".
            If deviceX.IsZuoDevice Then
                ar(SP_L_IDX) = StringS("0", 16)
                ar(SP_E_IDX) = StringS("0", 256)
            Else
                ar(SP_L_IDX) = StringS("1", 16)
                ar(SP_E_IDX) = StringS("1", 256)
            End If

            ar(AEAM_IDX) = ""
            ar(AEVO_IDX) = ""
            ar(36) = CStr(DeviceMandant)

            If deviceX.IsArea Then
                lblAction.Text = ELS_4.LG(1046)
            Else
                lblAction.Text = ELS_4.LG(202)
            End If
            ' Two lines of dots, each DXC1_IDX characters long, stand in for the change date and
            ' author until the record is saved.
            lblLastChanged.Text = StringS(".", DXC1_IDX) & vbCrLf & StringS(".", DXC1_IDX)
            txtEdit(0).Text = ar(1)

        End If

        ' SetdeviceData to fields of controls

        If DeviceImage = -1 Then
            pic.Image = Nothing
            Icon = Nothing
        Else
            pic.Image = els4F.imgLargeIcons.Images(DeviceImage)
            DeviceBitmap = CType(els4F.imgSmallIcons.Images(DeviceImage), System.Drawing.Bitmap)
            Icon = IconOfBitmap(DeviceBitmap)
        End If

        ' The shared device object is synced from ar in both modes. On insert it therefore gets an
        ' empty IP address, port "0" and the default name.
        ELS_4.device.IP_Adresse = ar(6)
        ELS_4.device.IP_Port = ar(7)
        ELS_4.device.LeserNr = ar(5)
        ELS_4.device.DeviceDesc = ar(8)
        ELS_4.device.DeviceMndt = DeviceMandant

        ' The Mandant combo is matched by item data. If no item matches, the selection is left as
        ' it was.
        If ELS_4.ShowMandant Then
            With cbMandant
                For Nr = 0 To .Items.Count - 1
                    If VB6.GetItemData(cbMandant, Nr) = DeviceMandant Then
                        .SelectedIndex = Nr
                        Exit For
                    End If
                Next
            End With
        End If

        ' When the ALen/ILen fields are in use on update, DXC2 holds "ALen;ILen;text". For
        ' example, "8;4;12" has UBound 2: "8" and "4" select the two combos (with -1 passed to
        ' Select_cb), and "12" goes into the DXS1 box. A BSL device whose value does not split
        ' into three parts gets the whole string in the box, and anything else is ignored.
        If txtEdit(DXS1_IDX).Visible Then
            If CType(Me.Tag, String) = "update" Then
                If ar(DXC2_IDX) <> "" Then
                    Parts = Split(ar(DXC2_IDX), ";", -1, CompareMethod.Text)
                    If UBound(Parts) = 2 Then
                        Select_cb(cbALen, Parts(0), -1)
                        Select_cb(cbILen, Parts(1), -1)
                        txtEdit(DXS1_IDX).Text = Parts(2)
                    ElseIf IsBslDevice Then
                        txtEdit(DXS1_IDX).Text = ar(DXC2_IDX)
                    End If
                End If
            End If
        End If

        '-------------------------------------------------------------------------------------
        If ELS_4.directconnectF_active Then ar(STAT_IDX) = "1"
        '-------------------------------------------------------------------------------------

        ActiveOnLoad = (ar(STAT_IDX) = "1")
        ELS_4.device.OnlineStatus = ActiveOnLoad

        ' With EXTERN_KOMGEH on, a terminal's reader number is limited to three characters of the
        ' KEY_IZ kind, and a stored non-numeric value is shown as empty. Otherwise any key is
        ' accepted, up to DXI4_IDX characters, and the stored text is shown unchanged.
        If ELS_4.EXTERN_KOMGEH And Not (deviceX.IsZuoDevice Or IsButlerReader Or IsAcmReader) Then
            CType(txtEdit(7), skctrl4.ctrl_txt).KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KEY_IZ
            txtEdit(7).MaxLength = 3

            If IsNumeric(ar(5)) Then
                txtEdit(7).Text = ar(5)
            Else
                txtEdit(7).Text = ""
            End If
        Else
            CType(txtEdit(7), skctrl4.ctrl_txt).KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KEY_IALL
            txtEdit(7).MaxLength = DXI4_IDX
            txtEdit(7).Text = ar(5)
        End If

        ' cbKomGeh shows when either the global or the device KomGeh setting is on and the device
        ' is neither a Zuo nor a reader-only type. The item whose item data, as text, equals the
        ' stored ZE_B value is selected; if none matches, nothing is selected.
        R = ELS_4.KOMGEH Or DeviceKomGeh
        If R Then R = Not (deviceX.IsZuoDevice Or IsButlerReader Or IsAcmReader)
        lblEdit(ZE_B_IDX).Visible = R
        cbKomGeh.Visible = R
        cbKomGeh.SelectedIndex = -1
        If R Then
            With cbKomGeh
                For Nr = 0 To .Items.Count - 1
                    If CStr(VB6.GetItemData(cbKomGeh, Nr)) = ar(ZE_B_IDX) Then
                        .SelectedIndex = Nr
                        Exit For
                    End If
                Next
                .Enabled = Not (ELS_4.DEMO_VERSION Or SelectOnly)
                If .Enabled Then
                    .BackColor = ColorTranslator.FromOle(&HF0FFFF)
                Else
                    .BackColor = ColorTranslator.FromOle(&HC0FFFF)
                End If
            End With
        End If

        If (deviceX.IsZuoDevice Or IsButlerReader Or IsAcmReader) = False Then

            ' Is_Xxx_Device fills the *Device flags of deviceX for this device number. The code
            ' below reads IsModemDevice, IsProgramerDevice and IsAreaDevice from it, and a failed
            ' lookup aborts the dialog.
            Is_Xxx_Device(ELS_4.device.DeviceNr, deviceX, Failed)
            If Failed Then GoTo EndWithError

            If deviceX.IsModemDevice Then
                _TabX_Hheld.Text = ELS_4.RemoveShortCut(ELS_4.LG(812))
            ElseIf ELS_4.USE_AREA_ZUO Then
                _TabX_Hheld.Text = ELS_4.RemoveShortCut(ELS_4.LG(1041))
            End If
            If ELS_4.ELSLINE_ONLINE2 Then
                If IsProOnline Then
                    cmdGetVersion.Text = ELS_4.LG(839) & " / " & ELS_4.LG(1468) & " ?"
                Else
                    cmdGetVersion.Text = ELS_4.LG(839)
                End If
            End If

            ' A device with a Mandant cannot change it while deviceX reports it as a programmer,
            ' area or modem device.
            If ELS_4.ShowMandant Then
                If DeviceMandant > 0 Then
                    cbMandant.Enabled = (deviceX.IsProgramerDevice Or deviceX.IsAreaDevice Or deviceX.IsModemDevice) = False
                End If
            End If
        End If

        ' For the listed terminal types the first entry of cbAK is reworded: devices that are
        ' online, modem devices and devices on a numbered line get LG(248), and the rest get
        ' LG(385). The line number appears in the label only when LINE1 has more than one line;
        ' for example, LineNr 2 with three lines gives "ELS4 LINE2 - ...". Unlisted types get the
        ' label's Tag text back.
        If ELS_4.ELSLINE_ONLINE2 Then
            Select Case (ELS_4.device.DeviceTyp.Value)

                Case "0A", "0B", "11", "12", "13", "14", "15", "16", "18", "20", "21", "22", "32", "34", "36", "3C", "3E", "3F", "40", "41", "42", "49", "4B", "4D", "4F"

                    txt = "ELS4 LINE - " & ELS_4.LG(68) & " :"
                    lblEdit(3).Text = txt

                    If ActiveOnLoad Or deviceX.IsModemDevice Or ELS_4.device.LineNr > 0 Then
                        If ELS_4.device.LineNr > 0 And LINE1.xLineCount > 1 Then
                            txt = "ELS4 LINE" & CStr(ELS_4.device.LineNr) & " - " & ELS_4.LG(68) & " :"
                            lblEdit(3).Text = txt
                        End If
                        VB6.SetItemString(cbAK, 0, ELS_4.LG(248))
                    Else
                        VB6.SetItemString(cbAK, 0, ELS_4.LG(385))
                    End If

                Case Else

                    lblEdit(3).Text = CStr(lblEdit(3).Tag)
                    VB6.SetItemString(cbAK, 0, ELS_4.LG(248))

            End Select
        End If


        '---------------------------------------------------------------------------------------------
        ' fill device domain modules
        '---------------------------------------------------------------------------------------------
        ' module FTagKalender
        '-----------------------
        FTKO = valI(ar(FTKL_IDX))
        ' The calendar combo is filled first and then matched by item data against the stored
        ' calendar number FTKO. If no item matches, the selection is left as it was.
        FEIERTAG1.Get_FTagKalender_cb(cbFTagKalender)
        With cbFTagKalender
            For Nr = 0 To .Items.Count - 1
                If VB6.GetItemData(cbFTagKalender, Nr) = FTKO Then
                    .SelectedIndex = Nr
                    Exit For
                End If
            Next
        End With

        ' Handheld types and "18" always show the calendar. For terminals, R decides: modem
        ' devices show it; otherwise the default version needs the device online and not an
        ' assigned programmer, while other versions only need it online. Failing that, a line
        ' number other than "0" in ar(9) also shows it. When R is False, txtEdit(14) shows a hint
        ' text instead.
        Select Case (ELS_4.device.DeviceTyp.Value)
            Case "04", "05", "06", "07", "08", "09", "18"
                lblEdit(SP_E_IDX).Visible = True
                cbFTagKalender.Visible = True
                cbFTagKalender.Enabled = (SelectOnly = False)
            Case "11", "12", "13", "14", "15", "16", "20", "21", "22", "32", "34", "36", "3C", "3E", "3F", "40", "41", "42", "49", "4B", "4D", "4F"
                R = deviceX.IsModemDevice
                If R = False Then
                    If ELS_4.DEFAULT_ELS_VERSION Then
                        R = Not (deviceX.IsProgramerDevice) And (ActiveOnLoad = True)
                    Else
                        R = ActiveOnLoad
                    End If
                End If
                If R = False Then R = (ar(9) <> "0")
                lblEdit(SP_E_IDX).Visible = True
                cbFTagKalender.Visible = R
                cbFTagKalender.Enabled = (SelectOnly = False)
                txtEdit(14).Text = " -> " & ELS_4.LG(561) & " ..."
                txtEdit(14).Visible = Not (R)
        End Select

        '-------------------------------------------
        If SelectOnly = False Then
            ' The reader number is locked only for a PTG device whose stored number is non-empty
            ' and equals the value Build_PtgLeserNr derives from its serial. For any other device
            ' IsPtgDevice And PtgOk is False, so the field stays editable.
            PtgOk = (txtEdit(7).Text = LINE1.Build_PtgLeserNr(ar(4)))
            If (ar(5) = "") OrElse ((IsPtgDevice And PtgOk) = False) Then
                txtEdit(7).Enabled = True
                txtEdit(7).BackColor = ColorTranslator.FromOle(&HF0FFFF)
            Else
                txtEdit(7).Enabled = False
                txtEdit(7).BackColor = ColorTranslator.FromOle(&HC0FFFF)
            End If
        End If


        ' Reader-only types have no status label and no reader-number field. Zuo devices use
        ' LG(226) as the status caption, and all others use the label's Tag text.
        R = True
        If IsButlerReader Or IsAcmReader Then R = False
        lblEdit(STAT_IDX).Visible = R
        txtEdit(7).Visible = R
        If deviceX.IsZuoDevice = True Then
            lblEdit(STAT_IDX).Text = ELS_4.LG(226) & " :"
        Else
            lblEdit(STAT_IDX).Text = CStr(lblEdit(STAT_IDX).Tag)
        End If

        ' Areas have no version fields, and neither do PTG devices while the line is offline.
        If deviceX.IsArea Or (IsPtgDevice And ELS_4.ELSLINE_ONLINE2 = False) Then
            lblEdit(4).Visible = False
            txtEdit(3).Visible = False
            cmdGetVersion.Visible = False
        Else
            lblEdit(4).Visible = True
            txtEdit(3).Visible = True
            cmdGetVersion.Visible = True
        End If

        '-----

        lblGroupID.Visible = False
        lblGroupID.Text = ""


        ' The group label is visible only for areas in intelligent transfer mode on update. A
        ' positive field 16 is printed through LG(1375); zero or below shows dots.
        If CType(Me.Tag, String) = "update" Then
            If PRO_TRSMODE_INTELLIGENT Then
                If ELS_4.device.DeviceTyp.Value = "FF" Then ' Area
                    GroupID = valI(ar(16))
                    lblGroupID.Visible = True
                    If GroupID > 0 Then
                        lblGroupID.Text = "(" & using1I(ELS_4.LG(1375), valI(ar(16))) & ")"
                    Else
                        lblGroupID.Text = ".........."
                    End If
                End If
            End If
        End If

        ' do collected controls in Frame MasterData ?
        lblEdit(3).Visible = (deviceX.IsArea = False)
        ' Areas hide the online combo, the device number and the type field, so focus later moves
        ' to txtEdit(1).
        cbAK.Visible = (deviceX.IsArea = False)
        lblEdit(0).Visible = (deviceX.IsArea = False)
        txtEdit(0).Visible = (deviceX.IsArea = False)
        lblEdit(2).Visible = (deviceX.IsArea = False)
        txtEdit(2).Visible = (deviceX.IsArea = False)

        '-----------------------------------------------------------------
        ' Enable display of different pages
        '-----------------------------------------------------------------

        If ELS_4.directconnectF_active Then _TabX_Hheld.Tag = "0" : GoTo HH_Ok

        '-------------------------------------------
        Select Case (ELS_4.device.DeviceTyp.Value)
            ' This Select is reached only outside direct-connect mode. "06"/"07" show the handheld
            ' tab only for a DBA or in the default version, and "06"/"07" outside the default
            ' version also hide the device list. For other terminals the tab allows later
            ' assignment unless the type is reader-only; it needs USE_AREA_ZUO or an offline
            ' device.
            Case "04", "05", "08", "09"
                _TabX_Hheld.Tag = "1"

            Case "06", "07"
                ' display only under DBA or for Default version
                _TabX_Hheld.Tag = CBoolToAbsS(ELS_4.UserIsDBA Or ELS_4.DEFAULT_ELS_VERSION)
                lblEdit(7).Visible = ELS_4.DEFAULT_ELS_VERSION
                lstDevice.Visible = ELS_4.DEFAULT_ELS_VERSION
                cmdGetDevices.Visible = False

            Case "0A", "0B"

                _TabX_Hheld.Tag = "1"

            Case Else
                ' ermöglicht nachträgliche Zuordnung von Geräten :
                _TabX_Hheld.Tag = CBoolToAbsS(IsButlerReader = False And IsAcmReader = False And (ELS_4.USE_AREA_ZUO Or ActiveOnLoad = False))

        End Select

' Direct-connect mode jumps here with the handheld tab already hidden.
HH_Ok:

        '-------------------------------------------
        R = ELS_4.ELSDB_ONLINE1 And (ActiveOnLoad Or deviceX.IsModemDevice Or IsButDevice)
        ' The second tab is a candidate only when ELSDB_ONLINE1 is set and the device is online, a
        ' modem device or a BUT device. Inside, each type either sets its captions or sets R to
        ' False, and whatever R ends as becomes the tab's flag.
        If R Then

            chkOnlineCardread(0).Visible = True
            chkOnlineCardread(1).Visible = True
            chkOnlineCardread(2).Visible = False
            chkOnlineCardread(3).Visible = False
            chkShortDistance.Visible = False

            Select Case (ELS_4.device.DeviceTyp.Value)
                Case "08", "09" ' Butler TTY21
                    _TabX_Other.Text = ELS_4.RemoveShortCut(ELS_4.LG(1181))
                    lblOnlineCardread.Text = ELS_4.LG(1184)
                    ' When DC.IRDongle1 is set and no IP address is stored, both the tab and the
                    ' label get the LG(1177) suffix.
                    If DC.IRDongle1 > 0 And ar(6) = "" Then
                        _TabX_Other.Text = _TabX_Other.Text & " (" & ELS_4.LG(1177) & ")"
                        lblOnlineCardread.Text = lblOnlineCardread.Text & " (" & ELS_4.LG(1177) & ")"
                    End If
                    chkOnlineCardread(0).Visible = False
                    chkOnlineCardread(1).Visible = False
                    cmdConfigTTyp2.Text = ELS_4.LG(1183)

                Case "11" ' ID-60
                    _TabX_Other.Text = ELS_4.RemoveShortCut(ELS_4.LG(791))
                    lblOnlineCardread.Text = CType(lblOnlineCardread.Tag, String)
                    chkOnlineCardread(0).Text = CType(chkOnlineCardread(0).Tag, String)
                    chkOnlineCardread(1).Text = CType(chkOnlineCardread(1).Tag, String)
                    cmdConfigTTyp2.Text = CType(cmdConfigTTyp2.Tag, String)

                Case "13"
                    _TabX_Other.Text = ELS_4.RemoveShortCut(ELS_4.LG(976))
                    lblOnlineCardread.Text = ELS_4.LG(977)
                    chkOnlineCardread(0).Text = ELS_4.LG(978)
                    chkOnlineCardread(1).Visible = False
                    cmdConfigTTyp2.Text = ELS_4.LG(979)

                Case "15" ' OEM
                    If DC.IRDongle2 > 0 And ELS_4.ELSLINE_ONLINE2 = False Then
                        _TabX_Other.Text = ELS_4.RemoveShortCut(ELS_4.LG(1182))
                        lblOnlineCardread.Text = using1S(ELS_4.LG(1186), AddChr34(xDeviceTypen(DXD1_IDX)))
                        chkOnlineCardread(0).Visible = False
                        chkOnlineCardread(1).Visible = False
                        cmdConfigTTyp2.Text = using1S(ELS_4.LG(1185), xDeviceTypen(DXD1_IDX))
                    Else
                        R = False
                    End If

                ' For "16", all four card-read boxes are used and the reduced-range box appears
                ' when ButShortDistanceOk or IsButV21 allows it. Its caption follows xLG_DB, and
                ' it stays editable only while the line is offline. The go-time and out-of-field
                ' combos are shown too, with the latter editable only by a DBA.
                Case "16" ' BU-RF
                    _TabX_Other.Text = ELS_4.LG(1237) & " / " & ELS_4.LG(84)
                    lblOnlineCardread.Text = ELS_4.LG(1238)
                    chkOnlineCardread(0).Text = ELS_4.LG(1239)
                    chkOnlineCardread(1).Text = ELS_4.LG(1240)
                    chkOnlineCardread(2).Text = ELS_4.LG(1241) ' 1. Stelle "Lese-Reichweit" wird hier reserviert, aber noch nicht belegt !
                    chkOnlineCardread(2).Visible = True
                    chkOnlineCardread(3).Text = ELS_4.LG(1242)
                    chkOnlineCardread(3).Visible = True
                    If ELS_4.xLG_DB = 1 Then
                        chkShortDistance.Text = "Reduzierte Lese-Reichweite"
                    Else
                        chkShortDistance.Text = "Reduced reading range"
                    End If
                    ButShortDistance = ButShortDistanceOk Or IsButV21(CStr(ELS_4.device.DeviceNr))
                    chkShortDistance.Visible = ButShortDistance
                    chkShortDistance.Enabled = (ELS_4.ELSLINE_ONLINE2 = False)
                    lblEdit(AEAM_IDX).Visible = True
                    lblEdit(AEVO_IDX).Visible = True
                    cbGoTime.Visible = True
                    cbOutOfField.Visible = True
                    cbGoTime.Enabled = True
                    cbOutOfField.Enabled = ELS_4.UserIsDBA
                    cmdConfigTTyp2.Text = ELS_4.LG(494) & " -> " & xDeviceTypen(DXD2_IDX)

                Case "32", "34", "36", "3C", "3E", "3F"
                    If DC.IRDongle2 > 0 And ELS_4.ELSLINE_ONLINE2 = False Then
                        _TabX_Other.Text = ELS_4.RemoveShortCut(ELS_4.LG(1182))
                        lblOnlineCardread.Text = using1S(ELS_4.LG(1186), AddChr34(xDeviceTypen(52)))
                        chkOnlineCardread(0).Visible = False
                        chkOnlineCardread(1).Visible = False
                        cmdConfigTTyp2.Text = using1S(ELS_4.LG(1185), xDeviceTypen(52))
                    Else
                        R = False
                    End If

                ' For PRO types with no IP address while the line is offline, a zero DC.IRDongle2
                ' is switched to 1 and written to the ini file under Settings/DeviceXX_IRDongle.
                ' So for them the check just after always passes. The label and button name entry
                ' SP_E_IDX of xDeviceTypen for icon 69 (the BSL group) and entry 73 otherwise.
                Case "20", "21", "22", "40", "41", "42", "49", "4B", "4D", "4F" ' PRO
                    If ELS_4.ELSLINE_ONLINE2 = False Then
                        If ar(6) = "" Then
                            If DC.IRDongle2 = 0 Then
                                DC.IRDongle2 = 1
                                WriteIniString(ELS_4.ELS4_Inifile, "Settings", "DeviceXX_IRDongle", CStr(DC.IRDongle2))
                            End If
                        End If
                    End If
                    If DC.IRDongle2 > 0 And ELS_4.ELSLINE_ONLINE2 = False Then
                        If ar(6) = "" Then
                            _TabX_Other.Text = ELS_4.RemoveShortCut(ELS_4.LG(1182))
                            If DeviceImage = 69 Then
                                lblOnlineCardread.Text = using1S(ELS_4.LG(1186), AddChr34(xDeviceTypen(SP_E_IDX)))
                            Else
                                lblOnlineCardread.Text = using1S(ELS_4.LG(1186), AddChr34(xDeviceTypen(73)))
                            End If
                            chkOnlineCardread(0).Visible = False
                            chkOnlineCardread(1).Visible = False
                            If DeviceImage = 69 Then
                                cmdConfigTTyp2.Text = using1S(ELS_4.LG(1185), xDeviceTypen(SP_E_IDX))
                            Else
                                cmdConfigTTyp2.Text = using1S(ELS_4.LG(1185), xDeviceTypen(73))
                            End If
                        Else
                            R = False
                        End If
                    Else
                        R = False
                    End If
                Case Else
                    R = False
            End Select
        End If

        _TabX_Other.Tag = CBoolToAbsS(R)

        ' The configuration button on that tab needs the tab, an online device, edit mode and a
        ' device that is not a modem device.
        cmdConfigTTyp2.Enabled = (R And ActiveOnLoad And (SelectOnly Or deviceX.IsModemDevice) = False)

        '----------------------
        If IsMfsDevice Or IsOemDevice Or IsPtgDevice Or IsAcmDevice Or IsProDevice Then
            ' cmdLoadSPS appears only for a DBA on update with the Mfs, Oem or Acm flag.
            ' cmdConfigSPS is narrowed step by step: not view-only or demo, then the edit right B,
            ' then online. With the line offline it must also not be a modem device.
            cmdLoadSPS.Visible = (ELS_4.UserIsDBA And (IsMfsDevice Or IsOemDevice Or IsAcmDevice) And CType(Me.Tag, String) = "update")
            cmdConfigSPS.Enabled = (SelectOnly Or ELS_4.DEMO_VERSION) = False
            If cmdConfigSPS.Enabled Then cmdConfigSPS.Enabled = B
            If cmdConfigSPS.Enabled Then
                If ELS_4.ELSLINE_ONLINE2 Then
                    cmdConfigSPS.Enabled = ActiveOnLoad
                Else
                    cmdConfigSPS.Enabled = (ActiveOnLoad And deviceX.IsModemDevice = False)
                End If
            End If
            ' PTG and PRO devices configure through an xDeviceTypen entry instead of the SPS
            ' combo. For "3E"/"3F" the caption indexes xDeviceTypen by the hex type code, so "3E"
            ' gives valHexStrI 62 and "3F" gives 63.
            If IsPtgDevice Then
                _TabX_Switch.Text = ELS_4.LG(494)
                lblEdit(FTKL_IDX).Visible = False
                cbSPSConfig.Visible = False
                cmdConfigSPS.Text = ELS_4.LG(494) & " -> " & xDeviceTypen(DXT2_IDX)
            ElseIf IsProDevice Then
                _TabX_Switch.Text = ELS_4.LG(494)
                lblEdit(FTKL_IDX).Visible = False
                cbSPSConfig.Visible = False
                If DeviceImage = 69 Then
                    cmdConfigSPS.Text = ELS_4.LG(494) & " -> " & xDeviceTypen(SP_E_IDX)
                Else
                    cmdConfigSPS.Text = ELS_4.LG(494) & " -> " & xDeviceTypen(73)
                End If
            Else
                _TabX_Switch.Text = ELS_4.RemoveShortCut(ELS_4.LG(229))
                lblEdit(FTKL_IDX).Text = ELS_4.LG(212) & " :"
                lblEdit(FTKL_IDX).Visible = True
                cbSPSConfig.Visible = True
                cmdConfigSPS.Text = ELS_4.LG(246)
                If IsAcm3EDevice OrElse IsAcm3FDevice Then
                    _TabX_Switch.Text = _TabX_Switch.Text & " / " & ELS_4.LG(494)
                    cmdConfigSPS.Text = ELS_4.LG(212) & " -> " & xDeviceTypen(valHexStrI(ELS_4.device.DeviceTyp.Value))
                End If
            End If
            _TabX_Switch.Tag = "1"
        Else
            _TabX_Switch.Tag = "0"
        End If
        '-------------------------------------------------------------------------------------
        R = (deviceX.IsZuoDevice Or IsButlerReader Or IsAcmReader) = False
        _TabX_EreigSP.Tag = CBoolToAbsS((R) And (ELS_4.directconnectF_active = False))

        ' OEM, BUT and ACM devices offer card reading only while online. A Typ08 handheld drops it
        ' once the value in DXS3 reaches 40, and the demo version never shows the button.
        If (IsOemDevice Or IsButDevice Or IsAcmDevice) And ActiveOnLoad = False Then GetCardVisible = False

        If GetCardVisible Then
            If IsTyp08Hheld Then
                If valI(ar(DXS3_IDX)) >= 40 Then GetCardVisible = False
            End If
        End If
        cmdGetCard.Visible = GetCardVisible And (ELS_4.DEMO_VERSION = False)

        '-------------------------------------------------------------------------------------
        R = (B And (IsOemDevice Or (IsAcmDevice And (IsAcm3FDevice = False))) And CType(Me.Tag, String) = "update")
        cmdConfZMLE.Visible = R
        If R Then
            If IsAcmDevice Then
                cmdConfZMLE.Text = ELS_4.LG(1334) & " ..."
            Else
                cmdConfZMLE.Text = ELS_4.LG(1276) & " ..."
            End If
        Else
            If IsProBSDevice Then
                R = B And (CType(Me.Tag, String) = "update")
                cmdConfZMLE.Visible = R
                If R Then
                    cmdConfZMLE.Text = ELS_4.LG(1368) & " ..."
                End If
            End If
        End If
        '------------------------------------
        ' Read deviceData and set fields
        '------------------------------------
        _TabX_IP.Text = ELS_4.LG(1296)
        Me.Refresh()

        '-------------------------------------------------------------------------------------
        txtEdit(1).Text = ar(8)
        If ELS_4.UserIsDBA Then
            ' A DBA sees the type code and serial appended through the pattern " (#.#)" filled
            ' from ar(2) and ar(4). Other users get a different label and the type description
            ' only.
            txtEdit(2).Text = ar(3) & using2S(" (#.#)", ar(2), ar(4))
        Else
            lblEdit(2).Text = ELS_4.LG(256) & " :"
            txtEdit(2).Text = ar(3)
        End If

        ' DHBit is read from DXS1. Each of the four card-read boxes is checked when DHBit has any
        ' bit in common with the square of the matching xBit entry.
        DHBit = valI(ar(DXS1_IDX))
        For T = 1 To 4
            chkOnlineCardread(T - 1).CheckState = CCheckBoxState(CBoolToAbsI((DHBit And (xBit(T - 1) * xBit(T - 1))) > 0))
        Next T

        ' For "16", DXC2 holds "GoTime;OutOfField". An empty value selects the defaults of 6 and 1
        ' SekPkt, and a value that does not split into exactly two parts, such as the insert
        ' default "null", leaves both combos unchanged. Bit &H80 of DHBit is the short-distance
        ' flag, so DHBit 129 (&H81) checks it.
        If ELS_4.device.DeviceTyp.Value = "16" Then

            If ar(DXC2_IDX) = "" Then
                Select_cb(cbGoTime, "6 " & ELS_4.SekPkt, 5)          '" Sek/Pkt
                Select_cb(cbOutOfField, "1 " & ELS_4.SekPkt, 0)          '" Sek/Pkt
            Else
                Parts = Split(ar(DXC2_IDX), ";", -1, CompareMethod.Text)
                If UBound(Parts) = 1 Then
                    Select_cb(cbGoTime, Parts(0), 5)
                    Select_cb(cbOutOfField, Parts(1), 0)
                End If
            End If

            chkShortDistance.CheckState = CCheckBoxState(CBoolToAbsI((DHBit And &H80) = &H80))

        End If


        txtEdit(3).Tag = ar(MTRA_IDX)
        txtEdit(5).Text = ar(6)          ' IP-Adresse
        txtEdit(6).Text = ar(7)          ' IP-Port

        ' IP-Parameters convert from VARCHAR[4] to String
        txtEdit(DXS3_IDX).Text = IPF.LongToIP(valI(ar(DXI1_IDX)))
        ar(DXI1_IDX) = txtEdit(DXS3_IDX).Text
        txtEdit(16).Text = IPF.LongToIP(valI(ar(DXI2_IDX)))
        ar(DXI2_IDX) = txtEdit(16).Text

        ELS_4.device.IP_SubnetMask = txtEdit(DXS3_IDX).Text
        ELS_4.device.IP_Gateway = txtEdit(16).Text

        ' DXC3 is read only when it has at least 14 characters. Characters 3 to 10 give the serial
        ' number. The version is made from the two-hex-digit groups at the positions FTKL_IDX and
        ' DXS1_IDX, each converted with valHexStrI and joined with a dot. The first line names the
        ' online kind from IsProOnline and IsAcm3FDevice.
        If Len(ar(DXC3_IDX)) < 14 Then
            lblEdit(39).Text = ""
        Else
            If IsProOnline Then
                txt = "Contoso RF NetManager"
            Else
                If IsAcm3FDevice Then
                    txt = "Contoso ITT (NetManager)"
                Else
                    txt = "Contoso NetManager"
                End If
            End If
            txt = txt & vbCrLf & ELS_4.LG(290) & ": " & Mid(ar(DXC3_IDX), 3, 8)         ' SerNr
            txt = txt & vbCrLf & ELS_4.LG(207) & ": " & CStr(valHexStrI(Mid(ar(DXC3_IDX), FTKL_IDX, 2))) & "." & CStr(valHexStrI(Mid(ar(DXC3_IDX), DXS1_IDX, 2))) ' FW-Version

            ' DXI3 holds a packed date/time as an 8-digit hex string. If its third and fourth
            ' digits are "00" they become "??". The output is the first four digits, a tick code
            ' ("05" when DXC3 starts with "C1", else "01"), and the value of the last four digits
            ' through str0 with width 5. For example, aRow "1A00002C" yields "1A??", "01", then
            ' str0 of 44.
            Nr = valI(ar(DXI3_IDX))    ' date/time
            If Nr <> 0 Then
                If IsAcm3FDevice = False Then
                    aRow = hex0(Nr, 8)
                    If Mid(aRow, 3, 2) = "00" Then Mid(aRow, 3, 2) = "??"
                    txt = txt & vbCrLf & ELS_4.LG(1333) & ": "
                    Select Case (Mid(ar(DXC3_IDX), 1, 2))
                        Case "C1" ' BSL online
                            Ticks = "05"
                        Case Else
                            Ticks = "01"
                    End Select
                    txt = txt & Mid(aRow, 1, 4) & Ticks & str0(valHexStrI(Mid(aRow, 5, 4)), 5)
                End If
            End If
            lblEdit(39).Text = txt

        End If


        '-------------------------------------------------------------------------------------
        ' lstSpEreig must be filled first, due to relation to chkEventGroup, which calls Get_Event_Status()
        If IsMfsDevice Or IsOemDevice Or IsAcmDevice Then
            ' For Mfs, Oem and Acm devices Get_SPS_Config loads the switch configuration. Other
            ' devices reset SPS_ConfigNr to 0 and load the PTG or PRO I/O configuration when they
            ' are of that kind.
            Get_SPS_Config()
        Else
            SPS_ConfigNr = 0
            If IsPtgDevice Then
                Get_PTG_IO_Config()
            ElseIf IsProDevice Then
                Get_PRO_IO_Config()
            End If
        End If

        picSF.Visible = False

        If deviceX.IsZuoDevice = False Then

            ' The first five SP_L flags drive the event-group boxes, and box 4 is hidden for V10
            ' devices.
            For Nr = 1 To 5
                Select Case (Nr)
                    Case 4
                        chkEventGroup(Nr - 1).Visible = (IsV10Device = False)
                End Select
                chkEventGroup(Nr - 1).CheckState = CCheckBoxState(CBoolToAbsI(Mid(ar(SP_L_IDX), Nr, 1) = "1"))
            Next

            ' For ACM3 and PRO devices the 16th SP_L flag chooses the picSF tooltip: "0" and "F"
            ' each show picSF with a different text, and any other value keeps it hidden.
            If IsAcm3Device OrElse IsProDevice Then
                SFlag = Mid(ar(SP_L_IDX), 16, 1)
                Select Case (SFlag)
                    Case "0"
                        picSF.Visible = True
                        ToolTip1.SetToolTip(picSF, ELS4_FCT.TTText(Format2(ELS_4.LG(1540), ELS_4.LG(1542))))
                    Case "F"
                        picSF.Visible = True
                        ToolTip1.SetToolTip(picSF, ELS4_FCT.TTText(Format2(ELS_4.LG(1540), ELS_4.LG(1541))))
                End Select
            End If
        End If

        ' ZuoDev is cleared here, so the DeviceNr > 0 tests below pass only when the non-Zuo
        ' branch stores an assigned device through Get_ZuoDevices.
        ZuoDev.DeviceNr = 0

        If deviceX.IsZuoDevice Then
            ' A Zuo device shows the IP tab when an address is stored, when it is a Typ08
            ' handheld, or when it is a modem and DisplayIPSettings is on. Its Mandant can change
            ' only while no devices are assigned, and its serial only while it is offline and has
            ' none assigned.
            _TabX_IP.Tag = CBoolToAbsS(ar(6) <> "")
            If CStr(_TabX_IP.Tag) <> "1" Then _TabX_IP.Tag = CBoolToAbsS(IsTyp08Hheld Or (DisplayIPSettings And deviceX.IsModem))
            Get_Zugeordnete_Geraete(True)
            cbAK.Enabled = (ELS_4.DEMO_VERSION Or SelectOnly) = False
            cbHandheld.Enabled = False
            cbMandant.Enabled = (lstDevice.ListCount = 0)
            EditSerialNrEnabled = ((CBool((ActiveOnLoad))) = False) And (lstDevice.ListCount = 0)
        Else
            '----------------------
            ' Current active Controller may change it's device-number in data base, while project is running !!!
            ' Don't lock or freeze this program !

            Get_ZuoDevices()
            ' R says the device may be switched online here. It needs a database online or the
            ' device already online, ZuoDev must report neither a programmer nor a modem, and the
            ' type must not be reader-only. The same R, together with DisplayIPSettings or a
            ' stored address, decides the IP tab.
            R = ELS_4.ELSDB_ONLINE1 Or ActiveOnLoad

            If R Then R = (ZuoDev.IsProgramer Or ZuoDev.IsModem) = False

            If R Then R = (IsButlerReader Or IsAcmReader) = False

            If ELS_4.directconnectF_active Then
                _TabX_IP.Tag = "0"
            Else
                _TabX_IP.Tag = CBoolToAbsS(((R) And DisplayIPSettings) Or (ar(6) <> ""))
            End If

            ' The door button follows cbAK, except that with the line online the device must
            ' already be online. cbHandheld is locked while the device can be toggled and is
            ' online, and in view-only mode.
            cbAK.Enabled = (((R) And (SelectOnly = False)))
            EnableDoorButton = cbAK.Enabled
            If EnableDoorButton = True Then EnableDoorButton = Not (ELS_4.ELSLINE_ONLINE2) Or ActiveOnLoad

            cbHandheld.Enabled = ((cbAK.Enabled And ActiveOnLoad) Or SelectOnly) = False
            If ELS_4.DEFAULT_ELS_VERSION Then
                ' In the default version the serial can be edited only for an offline device whose
                ' handheld combo is on its first entry. Other versions only require the device to
                ' be offline.
                EditSerialNrEnabled = ((CBool((ActiveOnLoad))) = False) And (cbHandheld.SelectedIndex = 0)
            Else
                EditSerialNrEnabled = ((CBool((ActiveOnLoad))) = False)
            End If

            If ELS_4.ShowMandant Then

                ' A device with a Mandant may still change it when it is assigned to a Zuo device
                ' that has no Mandant. A device without one is unlocked only when assigned to an
                ' area or modem that has a Mandant.
                If DeviceMandant > 0 Then
                    If Not cbMandant.Enabled Then
                        If ZuoDev.DeviceNr > 0 Then
                            cbMandant.Enabled = (ZuoDev.MandantNr = 0) ' if Device belongs to allready selected Mandant, the Device can't be unset
                        End If
                    End If
                Else
                    If ZuoDev.DeviceNr > 0 Then
                        If (ZuoDev.IsArea Or ZuoDev.IsModem) Then
                            cbMandant.Enabled = (ZuoDev.MandantNr > 0)
                        End If
                    End If
                End If
            End If
        End If

        If SelectOnly = False Then
            ' In direct-connect mode the online combo is always locked. An online PRO device shows
            ' the door button only when RFNetManagerParaOk succeeds.
            If ELS_4.directconnectF_active Then ' Directconnect
                cbAK.Enabled = False
                If IsProOnline Then _
                    cmdOpenDoor.Visible = RFNetManagerParaOk()
            Else
                ' A locked online combo is reopened for non-modem devices when USE_AREA_ZUO is set
                ' or the type is reader-only. For an offline PRO device with the line online, it
                ' is allowed only when the device is PRO online and RFNetManagerParaOk succeeds.
                If cbAK.Enabled = False Then
                    If deviceX.IsModemDevice = False Then _
                    cbAK.Enabled = (USE_AREA_ZUO Or IsButlerReader Or IsAcmReader)
                End If

                If cbAK.Enabled Then ' Online

                    If IsProDevice Then
                        If ActiveOnLoad = False Then
                            If ELS_4.ELSLINE_ONLINE2 Then _
                                cbAK.Enabled = IsProOnline And RFNetManagerParaOk()
                        End If
                        cmdOpenDoor.Visible = IsProOnline And RFNetManagerParaOk()
                    End If

                End If
            End If

            If cbHandheld.Enabled = False Then
                cbHandheld.Enabled = (ELS_4.USE_AREA_ZUO)
            End If

        End If '(SelectOnly = False)

        ' With area assignment and a selected Mandant, the handheld combo needs the device to have
        ' a Mandant of its own.
        If cbHandheld.Enabled Then
            If ELS_4.USE_AREA_ZUO Then
                If ELS_4.mandant.MandantSel Then cbHandheld.Enabled = (DeviceMandant > 0)
            End If
        End If

        '-------------------------------------------------------------------------------------
        If EditSerialNrEnabled Then
            ' Serial editing also needs a DBA and must not be demo, insert mode or PTG. When
            ' allowed, txtEdit(2) turns into an editable 8-digit hex field preloaded with the
            ' stored serial.
            EditSerialNrEnabled = (ELS_4.UserIsDBA = True) And (Not (ELS_4.DEMO_VERSION Or CType(Me.Tag, String) = "insert" Or IsPtgDevice))
            If EditSerialNrEnabled Then
                lblEdit(2).Text = ELS_4.LG(290) & " :"
                txtEdit(2).BackColor = ColorTranslator.FromOle(&HF0FFFF)
                txtEdit(2).ReadOnly = False
                txtEdit(2).TabStop = True
                txtEdit(2).MaxLength = 8
                CType(txtEdit(2), skctrl4.ctrl_txt).HexLength = 8
                txtEdit(2).Text = ar(4)
                CType(txtEdit(2), skctrl4.ctrl_txt).KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KEY_IX
            End If
        End If


        '-------------------------------------------------------------------------------------
        If cbAK.Enabled Then  ' Online ===========================================
            cbAK.BackColor = SystemColors.Window
        Else
            cbAK.BackColor = ColorTranslator.FromOle(&HC0FFFF)
        End If
        If cbHandheld.Enabled Then
            cbHandheld.BackColor = SystemColors.Window
        Else
            cbHandheld.BackColor = ColorTranslator.FromOle(&HC0FFFF)
        End If
        '-------------------------------------------------------------------------------------
        cbAK.SelectedIndex = Math.Abs(CInt(ActiveOnLoad))
        ' Modems reuse txtEdit(3) and txtEdit(4) for the DXC2 job count and the DXT2 last job,
        ' skipping values that are "null".
        If deviceX.IsModem Then

            If ar(DXC2_IDX) <> "null" Then txtEdit(3).Text = ar(DXC2_IDX)         ' Long Jobs
            If ar(DXT2_IDX) <> "null" Then txtEdit(4).Text = DateTimeDbToGr(ar(DXT2_IDX)) ' Last Job
        End If

        If DeviceHistoryOk = True Then
            lblEdit(2).ForeColor = ColorTranslator.FromOle(&H800000)
        Else
            lblEdit(2).ForeColor = ColorTranslator.FromOle(-2147483630)
        End If

        '-------------------------------------------------------------------------------------

        cbIPDevice.Items.Clear()
        cbIPDevice.Items.Add(New VB6.ListBoxItem("<" & ELS_4.LG(1297) & ">", CInt(0)))

        If Not (deviceX.IsModemDevice And ar(6) = "") Then
            If IsTyp08Hheld Then
                cbIPDevice.Items.Add(New VB6.ListBoxItem(ELS_4.LG(1298), CInt(1)))

            Else
                If deviceX.IsModem = False Then
                    If IsAcm3FDevice Then
                        cbIPDevice.Items.Add(New VB6.ListBoxItem("Contoso ITT (NetManager)", CInt(2)))
                    ElseIf IsAcm3Device Then
                        cbIPDevice.Items.Add(New VB6.ListBoxItem("Contoso NetManager", CInt(2)))
                    ElseIf IsProOnline Then
                        cbIPDevice.Items.Add(New VB6.ListBoxItem("Contoso RF NetManager", CInt(4)))
                    Else
                        If (IsPtgDevice = False And IsProDevice = False) Then
                            cbIPDevice.Items.Add(New VB6.ListBoxItem("Contoso NetManager", CInt(2)))
                        End If
                        If IsProDevice = False Then cbIPDevice.Items.Add(New VB6.ListBoxItem(Format2(ELS_4.LG(231), "Contoso NetManager"), CInt(3)))
                    End If
                End If
                If (IsAcm3Device Or IsProDevice) = False Then _
                cbIPDevice.Items.Add(New VB6.ListBoxItem(ELS_4.LG(231), CInt(1)))
            End If
        End If

        DHBit = valI(ar(DXS0_IDX))
        If DHBit = 0 Then
            If ar(6) <> "" Then DHBit = 1
        End If
        With cbIPDevice
            For Nr = 0 To .Items.Count - 1
                If VB6.GetItemData(cbIPDevice, Nr) = DHBit Then
                    If Nr = 0 Then
                        .SelectedIndex = Nr
                    Else
                        If cbIPDevice.ListCount = 2 Then
                            .SelectedIndex = 1
                        Else
                            txt = cbIPDevice.List(Nr)
                            While cbIPDevice.ListCount > 1
                                .Items.RemoveAt(1)
                            End While
                            cbIPDevice.AddItem(txt, 1)
                            cbIPDevice.ItemData(1) = DHBit
                            .SelectedIndex = 1
                        End If
                    End If
                    Exit For
                End If
            Next
            If .SelectedIndex = -1 Then _
            .SelectedIndex = 0
        End With

        ' The selected index is kept in the combo's Tag as text.
        cbIPDevice.Tag = CType(cbIPDevice.SelectedIndex, String)


        ' Errors are ignored only while the old pages are removed. The first page always stays.
        On Error Resume Next

        While TabX.TabPages.Count > 1
            TabX.TabPages.RemoveAt(1)
        End While

        On Error GoTo 0

        ' Pages are re-added in a fixed order from their tags, so a page's position depends only
        ' on which of the pages before it are shown.
        If CType(_TabX_Hheld.Tag, String) = "1" Then _
        TabX.TabPages.Add(_TabX_Hheld)
        If CType(_TabX_Other.Tag, String) = "1" Then _
        TabX.TabPages.Add(_TabX_Other)
        If CType(_TabX_Switch.Tag, String) = "1" Then _
        TabX.TabPages.Add(_TabX_Switch)
        If CType(_TabX_EreigSP.Tag, String) = "1" Then _
        TabX.TabPages.Add(_TabX_EreigSP)
        If CType(_TabX_IP.Tag, String) = "1" Then _
        TabX.TabPages.Add(_TabX_IP)
        If CType(_TabX_Mndt.Tag, String) = "1" Then _
        TabX.TabPages.Add(_TabX_Mndt)

        ' On insert with Mandants shown, the dialog opens on the Mandant page.
        If ELS_4.ShowMandant Then
            If CType(Me.Tag, String) = "insert" Then
                TabX.SelectedTab = _TabX_Mndt
            End If
        End If

        '----------------------------------------------------------------------
        Activating = False
        '----------------------------------------------------------------------

        If deviceX.IsZuoDevice And ELS_4.ShowMandant Then
            ' The assigned-device list is read a second time with False once Activating is
            ' cleared, for Zuo devices when Mandants are shown.
            Get_Zugeordnete_Geraete(False)
        End If

        MousePointer = CONSTS.VB6FormMousePointerConstants.vbDefault

        If CType(Me.Tag, String) = "insert" Then
            ' Setup standard values

            If deviceX.IsProgramer Or IsButlerReader Or IsAcmReader Then
                ' A new programmer or reader-only device starts with the online combo on index 1.
                cbAK.SelectedIndex = 1
            End If

        End If

        ' Focus goes to txtEdit(0), or to txtEdit(1) when the number field is hidden for an area.
        F = CBoolToAbsI(txtEdit(0).Visible = False)
        ZuoDeviceCBEnabled = cbHandheld.Enabled
        xSetFocus(txtEdit(F), False)
        UnloadMode = CONSTS.UnloadModeEnum.ulUser

        Exit Sub

EndWithError:

        ' The error exit releases FX, restores the pointer and sets DialogResult to Abort and the
        ' unload mode to cancel. The setup state is left as far as it got.
        FX = Nothing

        MousePointer = CONSTS.VB6FormMousePointerConstants.vbDefault
        DialogResult = System.Windows.Forms.DialogResult.Abort
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel

        Activating = False

    End Sub
End Class
