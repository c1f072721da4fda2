' Partial form code that keeps the device dialog's buttons, edit fields and lists consistent with
' the selected device options, the device type flags and the user's access rights. Most handlers
' return at once while Activating or Deactivating is set, so values written while the form is
' loading do not start cascades, clear fields or show prompts. Buttons_Enable holds the main
' enable rules and runs again on every cbAK change. Other handlers keep pairs of combos or check
' boxes consistent, fill lstSpEreig with events per event group, or fill default address values
' when an IP device type is picked.
Option Strict Off
Option Explicit On

Imports DalvoBex.SocketComm
Imports DalvoBex.ErrCode
Imports DalvoBex.PasswordCoding
Imports DalvoBex.FileDecoding
Imports skwcomm4.Buffer


Imports skControls4
Imports SKRFN4
Imports skwsock4
Imports skwdev4
Imports HLI2ODBC4
Imports skwdbase4.sk_DBAdapter
Imports System.Data.SqlClient
Imports skJetEng4

Partial Friend Class deviceF
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' xbool is the requested state, narrowed to True only when the two key fields still equal
    ''' ar(DX0_IDX) and ar(DX1_IDX), the form Tag is "update", neither DEMO_VERSION nor SelectOnly
    ''' is set, and cbAK is at index 1. WrkBool keeps the caller's original request for the buttons
    ''' that depend on it alone. Example: request True, keys unchanged, update mode, cbAK at 0 gives
    ''' device buttons off but cmdConfZMLE and cmdLoadSPS on.
    ''' </summary>
    Private Sub Buttons_Enable(ByVal xbool As Boolean, ByVal IncludeCmdOk As Boolean, ByVal IncludeCmdGetCard As Boolean)
        ' xVersion stays False unless the keys match and the mode allows updates while cbAK is not
        ' at 1, on an ELSLINE_ONLINE2 modem device.
        Dim xVersion, WrkBool As Boolean

        WrkBool = xbool
        If xbool Then
            xbool = ((txtEdit(DLG_TYP_IDX).Text = ar(DX0_IDX)) And (txtEdit(XG0_NR_IDX).Text = ar(DX1_IDX)))
            If xbool Then xbool = ((CStr(Me.Tag) = "update") And Not (DEMO_VERSION Or SelectOnly))
            If xbool Then
                xbool = (cbAK.SelectedIndex = 1) '(ComboElement was online device before)
                If Not xbool Then '(ie. Click on ComboElement1 changed index from 0 to 1 or from 1 to 0)
                    xVersion = False
                    If ELSLINE_ONLINE2 And (IsModemDevice) Then xVersion = True
                End If
            End If
        End If
        cmdOpenDoor.Enabled = xbool And EnableDoorButton

        cmdGetVersion.Enabled = xbool
        ' The fallback to xVersion applies only when enabling was requested, so a modem device can
        ' still query its version while cbAK is at index 0.
        If Not cmdGetVersion.Enabled Then
            If WrkBool Then
                cmdGetVersion.Enabled = xVersion
            End If
        End If
        cmdGetDateTime.Enabled = xbool
        cmdSetDateTime.Enabled = xbool
        cmdConfZMLE.Enabled = WrkBool 'Frei konfigurierbare rs232 Zeichen werden nicht vom Gerät nach ELS_4 übertragen
        cmdLoadSPS.Enabled = WrkBool
        ' cmdGetCard starts disabled and is enabled by the first of the five els4F.mStamm_Typen
        ' entries (0 to 4) that exists, is enabled and has the ZRSET bit in the user's right at
        ' MTRA_IDX + type. Exit For stops later types from overriding that result.
        If GetCardVisible Then
            Dim sTyp As Short
            cmdGetCard.Enabled = False
            If Not SelectOnly Then
                ' With IncludeCmdGetCard False the rights check runs even when disabling was
                ' requested; the cbAK handler passes False here.
                If WrkBool Or Not IncludeCmdGetCard Then
                    For sTyp = 0 To 4
                        If els4F.mStamm_Typen(sTyp) IsNot Nothing AndAlso els4F.mStamm_Typen(sTyp).Enabled Then
                            If (USER1.ZUGRIFFSRECHT(MTRA_IDX + sTyp) And ZRSET) > 0 Then
                                ' Even with the right present, cbAK at index 0 keeps the button
                                ' off for any of the listed device kinds.
                                cmdGetCard.Enabled = Not ((cbAK.SelectedIndex = 0) And (IsProgramer Or IsButlerReader Or IsOemDevice Or IsButDevice Or IsAcmReader Or IsAcmDevice Or IsProDevice))
                                Exit For
                            End If
                        End If
                    Next sTyp
                End If
            End If
        End If
        cmdTrsProg.Enabled = xbool
        ' Needs both the narrowed state and the ZRSET bit in the user's right at ZOA_GER_IDX.
        cmdGetDevices.Enabled = (xbool And (USER1.ZUGRIFFSRECHT(ZOA_GER_IDX) And ZRSET) > 0)
        cmdSetHhNull.Enabled = xbool
        ' On ELSLINE_ONLINE2 both configuration buttons also need ActiveOnLoad; otherwise modem
        ' devices are excluded instead.
        If ELSLINE_ONLINE2 Then
            cmdConfigTTyp2.Enabled = (xbool And ActiveOnLoad)
        Else
            cmdConfigTTyp2.Enabled = (xbool And Not IsModemDevice)
        End If
        If ELSLINE_ONLINE2 Then
            cmdConfigSPS.Enabled = (xbool And ActiveOnLoad)
        Else
            cmdConfigSPS.Enabled = (xbool And Not IsModemDevice)
        End If

        ' cmdOk is left unchanged unless IncludeCmdOk is set; then it also needs the Tag "ok".
        If IncludeCmdOk Then cmdOk.Enabled = (WrkBool And (CStr(cmdOk.Tag) = "ok"))
    End Sub
	Private Sub cbAK_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbAK.SelectedIndexChanged
		
		If cbHandheld.Visible Then
            ' Resetting cbHandheld to 0 raises its handler, which changes nothing at index 0, so
            ' the two combos do not bounce between each other.
            If (cbAK.SelectedIndex = 1) AndAlso Not USE_AREA_ZUO Then
                If (cbHandheld.SelectedIndex <> 0) Then cbHandheld.SelectedIndex = 0
            End If
        End If

        ' Re-evaluates the buttons with enabling requested and cmdOk and the cmdGetCard rights
        ' gate left open to the rules above.
        Call Buttons_Enable(True, False, False)
        ' During loading the IP configuration controls keep the state the loader gave them.
        If Not (Activating Or Deactivating) Then
            cmdConfigIPDevice.Enabled = (ActiveOnLoad And (cbAK.SelectedIndex = 1))
            ' The RS232 option follows the IP configuration button, except on IsAcm3FDevice.
            chkRS232IPConfig.Enabled = (cmdConfigIPDevice.Enabled And Not IsAcm3FDevice)

        End If
    End Sub
    Private Sub cbALen_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cbALen.KeyDown
        Dim bShift As Boolean = e.Shift
        Dim bCtrl As Boolean = e.Control
        Dim bAlt As Boolean = e.Alt
        Dim bDelete As Boolean = (e.KeyCode = System.Windows.Forms.Keys.Delete)
        ' bNoFkt is True only when none of Shift, Control or Alt is held.
        Dim bNoFkt As Boolean = Not (bShift Or bCtrl Or bAlt)

        If cbALen.Enabled Then
            ' A plain Delete clears the selection to -1, giving the user a way to empty the combo;
            ' ignored while the combo is disabled.
            If bDelete And bNoFkt Then cbALen.SelectedIndex = -1
        End If
    End Sub
	Private Sub cbHandheld_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbHandheld.SelectedIndexChanged
		If Activating Or Deactivating Then Exit Sub
		' Any handheld choice above 0 forces cbAK back to 0, but only with DEFAULT_ELS_VERSION;
		' the cbAK handler then runs Buttons_Enable again.
		If (cbHandheld.SelectedIndex > 0) Then
            If (cbAK.SelectedIndex <> 0) Then
                If DEFAULT_ELS_VERSION Then cbAK.SelectedIndex = 0
            End If
        End If
	End Sub
    Private Sub cbILen_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cbILen.KeyDown
        Dim bShift As Boolean = e.Shift
        Dim bCtrl As Boolean = e.Control
        Dim bAlt As Boolean = e.Alt
        Dim bDelete As Boolean = (e.KeyCode = System.Windows.Forms.Keys.Delete)
        Dim bNoFkt As Boolean = Not (bShift Or bCtrl Or bAlt)

        If cbILen.Enabled Then
            ' Same plain-Delete rule as cbALen: the selection is cleared to -1 only without
            ' modifiers and only while enabled.
            If bDelete And bNoFkt Then cbILen.SelectedIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when ar(DXS0_IDX) is "4", ar(DXC3_IDX) is exactly 46 characters long and
    ''' ar(DXC1_IDX) is SP_L_IDX characters long; any other case ends the function without Return,
    ''' giving the Boolean default False.
    ''' </summary>
    Private Function RFNetManagerParaOk() As Boolean
        If (ar(DXS0_IDX) = "4") Then
            If (Len(ar(DXC3_IDX)) = 46) Then
                If (Len(ar(DXC1_IDX)) = SP_L_IDX) Then
                    Return True
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Item data of the selected entry as an integer; index 0 or no selection (-1) ends without
    ''' Return and yields 0, so the first entry acts like number 0.
    ''' </summary>
    Private Function cbIPDeviceItemData() As Integer
        If cbIPDevice.SelectedIndex > 0 Then
            Return valI(CStr(Compatibility.VB6.GetItemData(cbIPDevice, cbIPDevice.SelectedIndex)))
        End If
    End Function
    Private Sub cbIPDevice_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbIPDevice.SelectedIndexChanged
        Dim tLogNr As Integer = cbIPDeviceItemData()
        ' Item data 2, 3 or 4 mark a network device; 4 also gets its own caption for the
        ' configuration button.
        Dim Is_Net_Device As Boolean = ((tLogNr = 2) Or (tLogNr = 3) Or (tLogNr = 4))

        If (tLogNr = 4) Then
            cmdConfigIPDevice.Text = LG(494) & " - SOLTEDOR RF NetManager"
        ElseIf IsAcm3FDevice Then
            cmdConfigIPDevice.Text = LG(494) & " - SOLTEDOR ITT (NetManager)"
        Else
            cmdConfigIPDevice.Text = LG(494) & " - SOLTEDOR NetManager"
        End If

        ' In select-only mode only the visibility of the network fields follows the choice;
        ' nothing is enabled, cleared or filled.
        If SelectOnly Then
            lblEdit(37).Visible = Is_Net_Device
            lblEdit(38).Visible = Is_Net_Device
            lblEdit(39).Visible = Is_Net_Device
            txtEdit(DXS3_IDX).Visible = Is_Net_Device
            txtEdit(16).Visible = Is_Net_Device
            Exit Sub
        End If

        Select Case tLogNr
            Case 0
                txtEdit(5).Enabled = False
                txtEdit(6).Enabled = False
                lblEdit(37).Visible = False
                lblEdit(38).Visible = False
                lblEdit(39).Visible = False
                txtEdit(DXS3_IDX).Visible = False
                txtEdit(16).Visible = False
                cmdConfigIPDevice.Visible = False
                chkRS232IPConfig.Visible = False
                ' Field texts are cleared only on user changes, so values loaded while the form is
                ' loading survive.
                If Not (Activating Or Deactivating) Then
                    txtEdit(5).Text = ""
                    txtEdit(6).Text = "0"
                End If
                ' For ACM 1 to 3 devices on ELSLINE_ONLINE2 with a line number above 0, choosing 0
                ' locks cbIPDevice; this only ever disables it, never re-enables.
                If IsAcm1Device Or IsAcm2Device Or IsAcm3Device Then
                    If cbIPDevice.Enabled Then cbIPDevice.Enabled = Not (ELSLINE_ONLINE2 And device.LineNr > 0)
                End If
            Case Else
                txtEdit(5).Enabled = True
                txtEdit(6).Enabled = True
                txtEdit(DXS3_IDX).Enabled = True
                txtEdit(16).Enabled = True

                lblEdit(37).Visible = Is_Net_Device
                lblEdit(38).Visible = Is_Net_Device
                lblEdit(39).Visible = Is_Net_Device
                txtEdit(DXS3_IDX).Visible = Is_Net_Device
                txtEdit(16).Visible = Is_Net_Device
                cmdConfigIPDevice.Visible = Is_Net_Device
                chkRS232IPConfig.Visible = Is_Net_Device
                If IsTyp08Hheld Then
                    'konfig von LOGM_IP, LOGM_PORT sind sichtbar, Gerät ist automatisch aktiviert
                    txtEdit(5).Enabled = True
                    txtEdit(6).Enabled = True
                ElseIf Is_Net_Device Then
                    ' bAuto is True when both ar(DXC3_IDX) and ar(6) hold text; then the address
                    ' fields are locked and the combo may lock as in case 0.
                    Dim bAuto As Boolean = ((ar(DXC3_IDX) <> "") And (ar(6) <> ""))
                    txtEdit(5).Enabled = Not bAuto
                    txtEdit(6).Enabled = False
                    txtEdit(DXS3_IDX).Enabled = Not bAuto
                    txtEdit(16).Enabled = Not bAuto
                    If cbIPDevice.Enabled Then cbIPDevice.Enabled = Not (ELSLINE_ONLINE2 And bAuto And device.LineNr > 0)
                End If
                If Not (Activating Or Deactivating) Then
                    ' txtEdit(5) is filled only when empty, preferring ar(6) and falling back to
                    ' "LocalHost" for IsTyp08Hheld.
                    If (txtEdit(5).Text = "") Then
                        If (ar(6) <> "") Then
                            txtEdit(5).Text = ar(6)
                        ElseIf (IsTyp08Hheld) Then
                            txtEdit(5).Text = "LocalHost"
                        End If

                    End If
                    ' txtEdit(6) is always overwritten. Example: choosing an entry with item data
                    ' 3 on a non-Typ08 device gives a network device, so it becomes 10002; item
                    ' data 1 gives 8000.
                    If IsTyp08Hheld Then
                        txtEdit(6).Text = CStr(18018)
                    ElseIf Is_Net_Device Then
                        txtEdit(6).Text = CStr(10002)
                    Else
                        txtEdit(6).Text = CStr(8000)
                    End If
                End If
        End Select
    End Sub
	Private Sub cbMandant_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbMandant.SelectedIndexChanged
        Dim wMandantNr As Integer
		
		If (Activating Or Deactivating) Then Exit Sub
		
		' MandantChangedCB records whether the chosen entry's item data differs from
		' DeviceMandant; while it does, the handheld combo is disabled when ZuoDeviceCBEnabled.
		wMandantNr = Compatibility.VB6.GetItemData(cbMandant, cbMandant.SelectedIndex)
		MandantChangedCB = (wMandantNr <> DeviceMandant)
        If ZuoDeviceCBEnabled Then cbHandheld.Enabled = Not (MandantChangedCB)
		' Reloads the related device lists for the new choice, by a different routine depending on
		' IsZuoDevice.
		If (IsZuoDevice) Then
            Get_Zugeordnete_Geraete(False)
        Else
			Get_ZuoDevices()
		End If
	End Sub
	
	Private Sub cbOutOfField_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbOutOfField.SelectedIndexChanged
		Dim szMsg, szTag As String
		Dim ret As MsgBoxResult
		
		If (Activating Or Deactivating) Then Exit Sub
		
		' Index 0 needs no confirmation; any other index asks once per form, as tracked by
		' OutOfFieldWarnDone.
		If (cbOutOfField.SelectedIndex = 0) Then
			'OK
		ElseIf Not (OutOfFieldWarnDone) Then 
			szMsg = LG(1243)
			szTag = LG(1244) & vbCrLf & vbCrLf
			szMsg = szMsg & szTag
			szTag = LG(1245)
			szMsg = szMsg & szTag
			ret = MsgBox1(szMsg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "")
			If (ret = MsgBoxResult.No) Then
				' Answering No resets to index 0, which re-enters this handler and passes through
				' the first branch without a prompt.
				cbOutOfField.SelectedIndex = 0
			Else
				OutOfFieldWarnDone = True
			End If
		End If
    End Sub

    Private Sub cbSPSConfig_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbSPSConfig.SelectedIndexChanged
        If (Activating Or Deactivating) Then Exit Sub
        ' BSL devices only show the office fields for index 2 or 3; other non-Pro devices reload
        ' the configuration for the chosen entry's item data; Pro devices that are not BSL get
        ' nothing here.
        If IsBslDevice Then
            Dim bOn As Boolean = (cbSPSConfig.SelectedIndex = 2) Or (cbSPSConfig.SelectedIndex = 3)
            lblOfficeZE.Visible = bOn
            txtOfficeZE.Visible = bOn
        Else
            If Not IsProDevice Then
                Dim newid As Integer = Compatibility.VB6.GetItemData(cbSPSConfig, cbSPSConfig.SelectedIndex)
                SPS1.Get_SPS_Config_deviceF(device.DeviceTyp.Value, newid, SPS_ConfigNr, device.DeviceNr)
            End If
        End If
	End Sub
	Private Sub cbSPSConfig_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cbSPSConfig.KeyDown
		' Keys modifier flags are Shift &H10000, Control &H20000 and Alt &H40000, so integer
		' division leaves 1, 2 or 4. Example: Ctrl+Delete gives KeyData &H2002E, and &H2002E \
		' &H10000 = 2, which sets bCtrl.
		Dim Shift As Integer = eventArgs.KeyData \ &H10000
		Dim KeyCode As Integer = eventArgs.KeyCode
		
		Dim bShift, bCtrl, bAlt, bNoFkt, bDelete As Boolean
		bDelete = (KeyCode = System.Windows.Forms.Keys.Delete)
		bShift = ((Shift And 1) > 0)
		bCtrl = ((Shift And 2) > 0)
		bAlt = ((Shift And 4) > 0)
		bNoFkt = Not (bShift Or bCtrl Or bAlt)
		
		' Only a DBA pressing plain Delete on a selected entry with SPS_ConfigNr above 0 gets
		' here.
		If UserIsDBA And bDelete And bNoFkt Then
			If (cbSPSConfig.SelectedIndex >= 0) Then
				If (SPS_ConfigNr <= 0) Then Exit Sub
				tsmZuo_Insert.Visible = False
				' Delete stays enabled only for a saved device (DeviceNr above 0) with bit 8 in
				' the user's right at index 2.
				tsmZuo_Delete.Enabled = ((device.DeviceNr > 0) And ((USER1.ZUGRIFFSRECHT(2) And 8) > 0))
				' The follow-up runs from the Timer1 tick with menuSEL set to "2", not directly in
				' this key handler.
				menuSEL.Value = "2"
				Timer1.Interval = MTRA_IDX
				Timer1.Enabled = True
			End If
		End If
	End Sub
    Private Sub chkEventGroup_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkEventGroup.CheckStateChanged
        ' Checking a group adds every event whose xLogNr equals the group index and that suits the
        ' device; unchecking removes that group's entries from lstSpEreig again.
        Dim Index As Short = chkEventGroup.GetIndex(eventSender)
        Dim ELement2_Index, xIdx, TestNr As Integer
        Dim OK_for_Testing As Boolean
        ' Read once here for the check of events 174 and 175.
        Dim xSp_ErCfgCapacity As Integer = valI(ar(DXS3_IDX))
        Dim ELement2 As CheckedListBox = Me.lstSpEreig

        If chkEventGroup(Index).CheckState = System.Windows.Forms.CheckState.Checked Then
            For TestNr = 0 To 255
                If xLogNr(TestNr) = Index Then
                    OK_for_Testing = False
                    ' Cases 4 and 9 are empty and leave the event excluded; any number not listed
                    ' is allowed for every device.
                    Select Case TestNr
                        Case 0 : OK_for_Testing = (device.DeviceTyp.Value = "11")
                        Case 1, 2 : OK_for_Testing = (IsV10Device Or IsOemDevice Or IsButDevice Or IsAcmDevice Or IsProDevice)
                        Case 3 : OK_for_Testing = (IsV10Device Or IsOemDevice Or IsAcmDevice Or IsProDevice)
                        Case 4
                        Case 5, 6 : OK_for_Testing = (IsButDevice)
                        Case 9
                        Case 10, 11, 12 : OK_for_Testing = (IsOemDevice Or IsButDevice Or IsAcmDevice Or IsProDevice)
                        Case 13 : OK_for_Testing = (IsButDevice)
                        Case 14 : OK_for_Testing = (IsOemDevice)
                        Case 15 : OK_for_Testing = (IsOemDevice Or IsAcmDevice)
                        Case 16, 17 : OK_for_Testing = Not IsPtgDevice
                        Case 18, 19 : OK_for_Testing = (IsProDevice)
                        Case 20 : OK_for_Testing = (IsProDevice And Not IsBslDevice)
                        Case 21, 22 : OK_for_Testing = (IsProDevice)
                        Case 23, 24 : OK_for_Testing = (IsAcm3Device Or IsProDevice)
                        Case 25 : OK_for_Testing = (IsProOnline)
                        Case 26 : OK_for_Testing = (IsAcm3Device Or IsProDevice)
                        Case 27 : OK_for_Testing = (IsAcm3EDevice Or IsAcm3FDevice) 'AreaStartEnd
                        Case 28, 29 : OK_for_Testing = False
                        Case 30 : OK_for_Testing = (IsBslDevice)
                        Case 32, 33 : OK_for_Testing = False
                        Case 34 : OK_for_Testing = Not (IsV10Device Or IsPtgDevice Or IsAcm3CDevice)
                        Case 35 : OK_for_Testing = (device.DeviceTyp.Value = "11")
                        Case 49 : OK_for_Testing = Not (IsButDevice Or IsPtgDevice)
                        Case 50, 51 : OK_for_Testing = (IsButDevice)
                        Case 52 : OK_for_Testing = (IsAcmDevice Or IsProDevice)
                        Case 64 : OK_for_Testing = Not IsPtgDevice
                        Case 65, 66, 67 : OK_for_Testing = (IsButDevice)
                        Case 68 : OK_for_Testing = (IsButDevice Or IsProDevice)
                        Case 69 : OK_for_Testing = (IsButDevice And DO_DEBUGMODE)
                        Case 70 : OK_for_Testing = (IsButDevice)
                        Case 71 : OK_for_Testing = (IsButDevice And DO_DEBUGMODE)
                        Case 72, 73 : OK_for_Testing = ((IsButDevice And DO_DEBUGMODE) Or IsProDevice)
                        Case 80 : OK_for_Testing = ((device.DeviceTyp.Value = "11") Or IsOemDevice Or IsButDevice Or IsPtgDevice Or IsAcmDevice Or IsProOnline)
                        Case 81 : OK_for_Testing = ((device.DeviceTyp.Value = "11") Or IsButDevice)
                        Case 82 : OK_for_Testing = (IsOemDevice Or IsPtgDevice Or IsAcmDevice Or IsProOnline)
                        Case 83 : OK_for_Testing = (IsButDevice Or IsOemDevice Or IsPtgDevice Or IsAcmDevice Or IsProOnline)
                        ' Event 96 on type "13" is allowed outright; on an MFS device with
                        ' SPS_ConfigNr above 0, 96 to 103 are added here with the lblSPS caption
                        ' at TestNr - 96 appended, then OK_for_Testing is cleared so the plain
                        ' entry below is not added a second time.
                        Case 96 To 103
                            If (TestNr = 96) And (device.DeviceTyp.Value = "13") Then
                                OK_for_Testing = True
                            Else
                                OK_for_Testing = IsMfsDevice
                                If OK_for_Testing AndAlso (SPS_ConfigNr > 0) Then
                                    ELement2_Index = ELement2.Items.Add(xEventDesc(TestNr) & " - " & lblSPS(TestNr - 96).Text)
                                    ELement2.SetItemChecked(ELement2_Index, (Mid(ar(SP_E_IDX), TestNr + 1, 1) = "1"))
                                    Compatibility.VB6.SetItemData(Me.lstSpEreig, ELement2_Index, (Index * 256) + TestNr)
                                    OK_for_Testing = False
                                End If
                            End If
                        Case 104, 105 : OK_for_Testing = (IsOemDevice Or IsAcmDevice)
                        ' Event 128 is allowed on any non-V10 device; 129 to 131 also need type
                        ' "11".
                        Case 128 To 131
                            OK_for_Testing = Not IsV10Device
                            If OK_for_Testing Then
                                If TestNr > 128 Then OK_for_Testing = (device.DeviceTyp.Value = "11")
                            End If
                        Case 132, 133 : OK_for_Testing = (IsV10Device)
                        Case 144 : OK_for_Testing = ((device.DeviceTyp.Value = "11") Or IsMfsDevice Or (device.DeviceTyp.Value = "13"))
                        Case 145 : OK_for_Testing = Not (IsOemDevice Or IsButDevice Or IsPtgDevice Or IsAcmDevice Or IsProDevice)
                        Case 146, 147 : OK_for_Testing = (IsV10Device Or IsOemDevice Or IsButDevice Or IsPtgDevice Or IsAcmDevice Or IsProDevice)
                        Case 148 : OK_for_Testing = (IsButDevice)
                        Case 149 : OK_for_Testing = ((IsOemDevice Or IsAcmDevice Or IsProDevice) And Not IsAcm3CDevice)
                        Case 150 : OK_for_Testing = (IsAcmDevice And PassControlOk)
                        Case 151 : OK_for_Testing = (PRO_TRSMODE_INTELLIGENT AndAlso (IsAcm3Device Or IsProDevice))
                        Case 160, 161 : OK_for_Testing = False
                        Case 162 : OK_for_Testing = Not (IsV10Device Or IsPtgDevice)
                        Case 163 : OK_for_Testing = (IsOemDevice Or IsPtgDevice Or IsAcmDevice Or IsProOnline)
                        Case 164 : OK_for_Testing = ((IsOemDevice Or IsAcmDevice) And Not IsAcm3CDevice)
                        Case 165 : OK_for_Testing = (IsProDevice)
                        Case 166 : OK_for_Testing = (PRO_TRSMODE_INTELLIGENT AndAlso (IsAcm3Device Or IsProDevice))
                        Case 167 : OK_for_Testing = (IsProBSDevice)
                        Case 168 : OK_for_Testing = (IsProDevice)
                        ' Events 174 and 175 also need the capacity from ar(DXS3_IDX) to be at
                        ' least SP_E_IDX.
                        Case 174, 175 : OK_for_Testing = (IsBslDevice And (xSp_ErCfgCapacity >= SP_E_IDX))
                        Case 176, 177
                            OK_for_Testing = ((device.DeviceTyp.Value = "13") Or IsOemDevice Or IsButDevice Or IsAcmDevice Or IsProDevice)
                            If OK_for_Testing Then OK_for_Testing = Not IsAcm3CDevice
                        Case 178 : OK_for_Testing = Not (IsV10Device Or IsPtgDevice Or IsAcm3CDevice)
                        Case 179, 180 : OK_for_Testing = Not (IsV10Device Or IsPtgDevice Or IsAcm3CDevice)
                        Case 181, 182 : OK_for_Testing = (device.DeviceTyp.Value = "13")
                        Case 183, 184
                            OK_for_Testing = ((device.DeviceTyp.Value = "13") Or IsOemDevice Or IsButDevice Or IsAcmDevice Or IsProDevice)
                            If OK_for_Testing Then OK_for_Testing = Not IsAcm3CDevice
                        Case 192, 193 : OK_for_Testing = ((device.DeviceTyp.Value = "11") Or IsMfsDevice Or IsPtgDevice)
                        Case 194, 195 : OK_for_Testing = (IsMfsDevice Or (device.DeviceTyp.Value = "13") Or IsOemDevice Or IsAcmDevice)
                        Case 196, 197 : OK_for_Testing = (IsMfsDevice)
                        Case 198 : OK_for_Testing = (IsV10Device)
                        Case 201, 202
                            OK_for_Testing = (IsV10Device Or IsOemDevice Or IsButDevice Or IsAcmDevice Or IsProDevice)
                            If OK_for_Testing Then OK_for_Testing = Not IsAcm3CDevice
                        Case 203
                            OK_for_Testing = (IsOemDevice Or IsButDevice Or IsAcmDevice Or IsProDevice)
                            If OK_for_Testing Then OK_for_Testing = Not IsAcm3CDevice
                        Case 204, 205 : OK_for_Testing = (IsProOnline)
                        Case 206 : OK_for_Testing = (IsProOnline And Not IsBslDevice)
                        Case 207 : OK_for_Testing = (IsBslOnline)
                        Case 210, 211 : OK_for_Testing = (IsProOnline)
                        Case 218, 219 : OK_for_Testing = (IsAcm2Device Or IsAcm3Device)
                        Case 220 : OK_for_Testing = (IsAcmDevice Or IsProBSDevice)
                        Case 221 : OK_for_Testing = (IsAcmDevice)
                        Case 233 : OK_for_Testing = (IsPtgDevice)
                        Case 234 : OK_for_Testing = (IsPtgDevice Or IsAcm3CDevice)
                        Case 237 : OK_for_Testing = (IsPtgDevice)
                        Case 240, 241, 242, 243 : OK_for_Testing = (IsPtgDevice)
                        Case 248 : OK_for_Testing = (IsPtgDevice)
                        Case 249 : OK_for_Testing = (IsPtgDevice Or IsAcm3CDevice)
                        Case 250 : OK_for_Testing = ((IsPtgDevice Or IsAcm3CDevice) And PassControlOk)
                        Case Else : OK_for_Testing = True
                    End Select
                    If OK_for_Testing Then
                        ELement2_Index = ELement2.Items.Add(xEventDesc(TestNr))
                        ' The check state comes from the character at position TestNr + 1 of
                        ' ar(SP_E_IDX), since Mid counts from 1; event 0 uses the first character.
                        ELement2.SetItemChecked(ELement2_Index, (Mid(ar(SP_E_IDX), TestNr + 1, 1) = "1"))
                        ' Item data packs group and event as Index * 256 + TestNr. Example: group
                        ' 3, event 100 gives 868, and 868 \ 256 = 3 finds it again on removal.
                        Compatibility.VB6.SetItemData(Me.lstSpEreig, ELement2_Index, (Index * 256) + TestNr)
                    End If
                End If
            Next TestNr
        ElseIf Not Activating Then
            xIdx = 0
            ' xIdx advances only past kept entries, because RemoveAt shifts the later items down
            ' into the current position.
            Do While (ELement2.Items.Count > 0) And (ELement2.Items.Count > xIdx)
                If Compatibility.VB6.GetItemData(Me.lstSpEreig, xIdx) \ 256 = Index Then
                    ELement2.Items.RemoveAt(xIdx)
                Else
                    xIdx = xIdx + 1
                End If
            Loop
        End If
        ELement2 = Nothing
    End Sub
    Private Sub chkOnlineCardread_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkOnlineCardread.CheckStateChanged
        Dim Index As Short = chkOnlineCardread.GetIndex(eventSender)
        Dim i, lb_Count As Integer

        ' ai is set below while this handler changes boxes itself, so the events those changes
        ' raise return here at once.
        If (Activating Or ai) Then Exit Sub

        ' Counts how many of the four boxes are now checked.
        For i = 1 To 4
            If chkOnlineCardread(i - 1).CheckState = System.Windows.Forms.CheckState.Checked Then
                lb_Count = lb_Count + 1
            End If
        Next

        ' BUT devices treat boxes 0 and 1 as an exclusive pair: the other box always takes the
        ' opposite state, and its own event then agrees with the change.
        If IsButDevice Then
            'BUT Teleterm Index=0 Button Index=1 (Büdestlinie)
            If Index = 0 Then
                ' lb_Count is reused here to hold the check state.
                lb_Count = chkOnlineCardread(0).CheckState
                If lb_Count = System.Windows.Forms.CheckState.Checked Then
                    chkOnlineCardread(1).CheckState = System.Windows.Forms.CheckState.Unchecked
                Else
                    chkOnlineCardread(1).CheckState = System.Windows.Forms.CheckState.Checked
                End If
            ElseIf Index = 1 Then
                lb_Count = chkOnlineCardread(1).CheckState
                If lb_Count = System.Windows.Forms.CheckState.Checked Then
                    chkOnlineCardread(0).CheckState = System.Windows.Forms.CheckState.Unchecked
                Else
                    chkOnlineCardread(0).CheckState = System.Windows.Forms.CheckState.Checked
                End If
            End If
            Exit Sub
        End If

        ' Other devices resolve a conflict only when more than one box is checked: boxes 0 and 1
        ' are in/out and 2 and 3 are online.
        If lb_Count > 1 Then
            Dim IsInOut, IsOnline As Boolean
            IsInOut = (Index < 2)
            IsOnline = (Index > 1)
            ai = True
            For i = 1 To 4
                lb_Count = i - 1
                If Not (lb_Count = Index) Then
                    If chkOnlineCardread(lb_Count).CheckState = System.Windows.Forms.CheckState.Checked Then

                        ' Boxes 0 and 1 are unchecked only when the changed box is an online box;
                        ' Continue For skips the shared uncheck below.
                        Select Case lb_Count
                            Case 0, 1 'Ein- und/oder Ausgang online
                                If IsOnline Then
                                    chkOnlineCardread(lb_Count).CheckState = System.Windows.Forms.CheckState.Unchecked
                                End If
                                Continue For
                            Case 2 'Terminal Teilnehmer online
                            Case 3 'Terminal Master online
                            Case Else
                                Continue For
                        End Select

                        ' Index is always either below 2 or above 1, so an online box other than
                        ' the changed one is always unchecked. Example: checking 0 unchecks 2 and
                        ' 3 but keeps 1; checking 2 unchecks 0, 1 and 3.
                        If IsInOut Or IsOnline Then chkOnlineCardread(lb_Count).CheckState = System.Windows.Forms.CheckState.Unchecked

                    End If
                End If
            Next i
            ' Cleared only after the loop, so every change inside it was ignored by its own event.
            ai = False
        End If
    End Sub
End Class
