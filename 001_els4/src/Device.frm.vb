Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Imports skwsock4

Partial Friend Class deviceF
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Handles OK for both the update and the create dialog, chosen by Me.Tag = "update". Form
	''' values are checked against ar(), which holds the values the device had when loaded, and each
	''' difference sets a change flag. Every failed check resets MousePointer and exits, leaving the
	''' dialog open. Only the final lines set DialogResult.OK. The insert or update SQL, the journal
	''' text, the mandant and assignment follow-ups, the history and the online commands all come
	''' from those flags.
	''' </summary>
	Private Sub cmdOkX_Click()
		Dim l As String
		Dim l1 As String
		Dim l2 As String
		Dim sSql1, sSql As String
		Dim retVal As Boolean
		'
		Dim bSpTagChg, bSpEreigChg As Boolean
		Dim bSqlExecOK, bChkSPS As Boolean
		Dim bNotRfnm As Boolean
		Dim bNotRfnmZO As Boolean
		Dim bDelIP As Boolean
		Dim bDoDcBrk As Boolean
		Dim bChgMndt As Boolean
		Dim bLineNotOK As Boolean
		Dim bTagFlag1, bTagFlag2 As Boolean
		'
		Dim iTtyp2 As Integer
		Dim iDxs3 As Integer
		Dim iLeseNrDbl, iDxs3Dbl As Integer
		'
		Dim bChkHost As Boolean
		Dim bIsClntDev As Boolean
		'
		Dim sDxs1 As String = ""
		Dim sDxc2 As String = ""
		Dim sLine, sDXS1Einst As String
		Dim sTyp, sMsg, sLeser As String
		Dim bDoUpdLine As Boolean
		'
		Dim bInsertZDev As Boolean
		'
		Dim li As System.Windows.Forms.ListViewItem = Nothing
		Dim lix As System.Windows.Forms.ListViewItem = Nothing
		Dim retType As CONSTS.DeviceType
		Dim bDoLvix As Boolean
		Dim iRet, iHz, iL1 As Integer
		Dim iL2, iLi, iOldLine As Integer
		Dim retCode As Integer
		Dim bStatusChg As Boolean
		Dim iFTagChg As Integer
		Dim bFTagKalChg As Boolean
		Dim bDxc2Chg As Boolean
		Dim iMtra, iStat, iFound, Idx As Integer
		Dim iOtherMndt, iZebu, iEvNrChk, iOn As Integer
		Dim iChg, iFChk, iMndtStat As Integer
		Dim bFound As Boolean
		Dim bIsOnline As Boolean
		Dim bDescChg, bSNrChg, bMtraChg As Boolean
		Dim sAz As String = ""
		Dim sJanein As String
		Dim iDxi1, iDxi2 As Integer
		Dim bDXS3Chg, bDxs4Chg As Boolean
		Dim bIPTypChg, bLeserNrChg As Boolean
		Dim bIPTxtChg, bIPPortChg As Boolean
		Dim iChkHold As Integer
		Dim IPAdr As Integer
		Dim retUni As Boolean

		' retType must be initialized here because a Zuo device with a mandant change later passes
		' it to Get_ZuodevDevicesOrAreas.
		retType.Initialize()
		'
		l = DATABASE.CheckSql(txtEdit(1).Text, True)
		txtEdit(1).Text = l
		l = DATABASE.CheckSql(txtEdit(5).Text, True)
		txtEdit(5).Text = l
		l = DATABASE.CheckSql(txtEdit(DXS3_IDX).Text, True)
		txtEdit(DXS3_IDX).Text = l
		l = DATABASE.CheckSql(txtEdit(16).Text, True)
		txtEdit(16).Text = l
		l = DATABASE.CheckSql(txtEdit(7).Text, True)
		' With EXTERN_KOMGEH set and none of the three reader kinds, a non-empty reader number is
		' replaced by the text of its valI value. The text compared with ar(5) and stored in
		' LeserNr is then the integer form.
		If (EXTERN_KOMGEH And Not (IsZuoDevice Or IsButlerReader Or IsAcmReader) And l <> vbNullString) Then
			iL1 = valI(l)  'if KomGeh enabled, reader no must be loaded
			l = CStr(iL1)
		End If
		txtEdit(7).Text = l
		' A non-blank port is reduced to its valI value. A blank port stays blank so the IP block
		' below can reject it.
		l = Trim(txtEdit(6).Text)
		If (l <> vbNullString) Then
			txtEdit(6).Text = CStr(valI(l))
		End If
		'
		l = txtEdit(1).Text
		' The description is mandatory. MousePointer has not been changed yet, so this exit does
		' not need to reset it.
		If (l = vbNullString) Then
			BeepZ()
			xSetFocus(txtEdit(1), False)
			Exit Sub
		End If
		' When serial numbers are editable, a serial is required and is stored through str0S(l,
		' 8), so the value compared with ar(4) is that 8-wide form.
		If EditSerialNrEnabled Then
			l = Trim(DATABASE.CheckSql(txtEdit(2).Text, True))
			If (l = vbNullString) Then
				BeepZ()
				xSetFocus(txtEdit(2), False)
				Exit Sub
			End If
			txtEdit(2).Text = str0S(l, 8)
		End If

		' From here on the cursor is changed. Every early exit below sets MousePointer back to 0.
		MousePointer = FTKL_IDX

		If EditSerialNrEnabled Then
			l = txtEdit(2).Text
			' bSNrChg stays False when serial editing is disabled, so the duplicate check and the
			' serial update are skipped.
			bSNrChg = l <> ar(4)
		End If
		'
		If bSNrChg Then
			' Looks for another row with the same type ar(2) and the new serial. retVal True means
			' the lookup itself reported an error, which ends the method silently. A returned
			' value equal to the new serial is a duplicate and is shown with message 178.
			l1 = Get_Field(xtable, "DeviceSerienNr", "where DeviceTyp='" & ar(2) & "' and DeviceSerienNr='" & l & "'", retVal, False)
			If retVal Then
				MousePointer = 0
				Exit Sub
			End If
			If (l1 = l) Then
				l = LG(290) & ": " & l1
				MsgBox1(using1S(LG(178), l), MsgBoxStyle.Information, "")
				xSetFocus(txtEdit(2), False)
				MousePointer = 0
				Exit Sub
			End If
		End If
		'
		'Leser-Nummer check
		'
		l = txtEdit(7).Text
		' The reader number must be unique across the whole table, not only within the type. An
		' empty reader number skips the lookup, so any number of devices may have none.
		bLeserNrChg = l <> ar(5)
		If (bLeserNrChg) Then
			If (l <> vbNullString) Then
				l1 = Get_Field(xtable, "LeserNr", "where LeserNr='" & l & "'", retVal, False)
				If retVal Then
					MousePointer = 0
					Exit Sub
				End If
				If (l1 = l) Then
					TabX.SelectedTab = _TabX_Prop
					l = LG(226) & ": " & l1
					MsgBox1(using1S(LG(178), l), MsgBoxStyle.Information, "")
					xSetFocus(txtEdit(7), False)
					MousePointer = 0
					Exit Sub
				End If
			End If
		End If
		'
		'Set tTyp & others
		'
		iL1 = valI(ar(DXS1_IDX))
		iTtyp2 = Build_tTyp2()
		iL1 = (iL1 And &H7F)
		iTtyp2 = (iTtyp2 And &H7F)
		bNotRfnm = (iL1 <> iTtyp2)
		'
		If ((KOMGEH Or DeviceKomGeh) And Not IsZuoDevice) Then
			With cbKomGeh
				If (.SelectedIndex <> -1) Then
					iZebu = Compatibility.VB6.GetItemData(cbKomGeh, .SelectedIndex)
					bNotRfnmZO = (CStr(iZebu) <> ar(ZE_B_IDX))
				End If
			End With
		End If
		'
		If ((device.DeviceTyp.Value = "11") Or IsProDevice) Then
			If IsBslDevice Then
				sDxc2 = txtEdit(DXS1_IDX).Text
			Else
				sDxc2 = Selected_cb(cbALen) & ";" & Selected_cb(cbILen) & ";" & txtEdit(DXS1_IDX).Text
				If sDxc2 = ";;" Then sDxc2 = vbNullString
			End If
			bDxc2Chg = (sDxc2 <> ar(DXC2_IDX))
		ElseIf (device.DeviceTyp.Value = "16") Then 'Rohrdt
			If CStr(Me.Tag) = "update" Then
				sDxc2 = Selected_cb(cbGoTime) & ";" & Selected_cb(cbOutOfField)
				If sDxc2 = ";" Then sDxc2 = vbNullString
				bDxc2Chg = (sDxc2 <> ar(DXC2_IDX))
			Else
				' A new type-"16" device gets a fixed default of 6 and 1 followed by SekPkt. No
				' change flag is needed because the insert writes sDxc2 directly.
				sDxc2 = "6 " & SekPkt & ";" & "1 " & SekPkt
			End If
		End If

		' The SPS configuration is checked here only on update, and bChkSPS counts as a change at
		' the no-change test. A new device is checked only after its insert, and only for MFS, OEM
		' and ACM.
		If (CStr(Me.Tag) = "update") Then
			If (IsMfsDevice Or IsOemDevice Or IsPtgDevice Or IsAcmDevice Or IsProDevice) Then
				If Not Check_SPS_Config(bChkSPS) Then
					MousePointer = 0
					Exit Sub
				End If
			End If
		End If

		'
		iDxs3 = cbIPDeviceItemData()
		' Connection types 2, 3 and 4 from cbIPDevice's item data count as client devices. This
		' flag gates the DX_I1/DX_I2 checks and an ELSLINE_ONLINE2 rule below.
		bIsClntDev = (iDxs3 = 2 Or iDxs3 = 3 Or iDxs3 = 4)
		'
		'IP-Host Check
		'

		If (txtEdit(5).Enabled And ((txtEdit(5).Text <> vbNullString) Or (cbIPDevice.SelectedIndex > 0))) Then

			' Host and port are validated only when the host field is enabled and either holds
			' text or a connection type beyond the first entry is chosen. The IP tab is added back
			' first because every error here selects it.
			If Not TabPageExists(_TabX_IP) Then TabX.TabPages.Add(_TabX_IP)

			If (txtEdit(5).Text = vbNullString) Then
				BeepZ()
				TabX.SelectedTab = _TabX_IP
				xSetFocus(txtEdit(5), False)
				MousePointer = 0
				Exit Sub
			End If

			iChkHold = valI(txtEdit(6).Text)
			' The port must lie in 1024..32767. For example, 80 and 32768 are rejected and 5000
			' passes.
			If ((txtEdit(6).Text = vbNullString) Or (iChkHold < 1024) Or (iChkHold >= 32768)) Then
				BeepZ()
				TabX.SelectedTab = _TabX_IP
				xSetFocus(txtEdit(6), False)
				MousePointer = 0
				Exit Sub
			End If
			' Resolution and the duplicate search run when the host text differs from ar(6), or
			' always for client devices even if unchanged.
			bChkHost = Not (txtEdit(5).Text = ar(6))
			If (bChkHost = True Or (iDxs3 = 2 Or iDxs3 = 3 Or iDxs3 = 4)) Then
				'we must check, if the address is a global IP address
				sLine = txtEdit(5).Text
				' A numeric address is normalized by a round trip through IpToLong and LongToIP
				' and written back into the field. A hostname is resolved into sDxs1 while the
				' field keeps the name.
				If (IPF.IsIpAddr(sLine) = True) Then
					'ON Numeric IP
					sDxs1 = IPF.LongToIP(IPF.IpToLong(sLine))
					txtEdit(5).Text = sDxs1
				ElseIf (IPF.IsInvalidHostname(sLine) = True) OrElse (IPF.IsIncompleteIpAddr(sLine) = True) Then
					BeepZ()
					TabX.SelectedTab = _TabX_IP
					xSetFocus(txtEdit(5), False)
					MousePointer = 0
					Exit Sub
				Else
					'if hostname, check its IP-Address
					sDxs1 = IPF.Get_RemoteIP(sLine, 0)
					' An empty result means the name could not be resolved. The field is
					' re-enabled so it can be corrected.
					If (sDxs1 = vbNullString) Then
						TabX.SelectedTab = _TabX_IP
						LINE1.Display_HostnameErrorMsg(txtEdit(5).Text, True)
						txtEdit(5).Enabled = True
						xSetFocus(txtEdit(5), False)
						MousePointer = 0
						Exit Sub
					End If
				End If
				' In the first pass the resolved address is checked for duplicates. If it differs
				' from the field text, as for a hostname, a second pass checks the field text
				' itself. The loop ends once sDxs1 equals the field text, so it makes at most two
				' passes.
				Do
					bIPTypChg = LINE1.CheckForDoubleIPAddress(sDxs1, txtEdit(0).Text, iLeseNrDbl, iDxs3Dbl, retVal)
					If (retVal = True) Then
						MousePointer = 0
						Exit Sub
					End If
					If (bIPTypChg) Then
						' bIPTypChg is reused here as "another device uses this address". With And
						' binding tighter than Or, type 2 always leaves the loop without a
						' conflict, and type 3 does so only on a But device.
						If (iDxs3 = 2 Or iDxs3 = 3 And IsButDevice) Then Exit Do 'IP-Client Dev.
						' A duplicate is tolerated unless the two types match: 1 with 1, 3 with 3,
						' and 4 with 4 when RFNM_eXtendedDevices is set. Type 4 without that flag,
						' type 0 and other types keep every duplicate as a conflict.
						If (iDxs3 = 1) Then 'RS232 & TCP-Server
							bIPTypChg = (iDxs3Dbl = 1)
						ElseIf (iDxs3 = 3) Then 'Route-IP Server
							bIPTypChg = (iDxs3Dbl = 3)
						ElseIf (iDxs3 = 4) Then
							If RFNM_eXtendedDevices Then
								bIPTypChg = (iDxs3Dbl = 4)
							End If
						End If
					End If
					' The message names the conflicting reader through
					' Get_LeserName20(iLeseNrDbl), and shows both forms when a hostname was
					' resolved.
					If (bIPTypChg) Then
						TabX.SelectedTab = _TabX_IP
						xSetFocus(txtEdit(5), False)
						If (sDxs1 <> txtEdit(5).Text) Then
							sJanein = LG(209) & ": " & sDxs1 & " (" & txtEdit(5).Text & ")"
						Else
							sJanein = LG(209) & ": " & txtEdit(5).Text
						End If
						sJanein = using1S(LG(178), sJanein) & Space(MTRA_IDX) & vbCrLf & "(" & DEVICE1.Get_LeserName20(iLeseNrDbl) & ")" & vbCrLf & vbCrLf
						sJanein = sJanein & LG(405)
						MsgBox1(sJanein, MsgBoxStyle.Exclamation, "")
						' In DO_DEBUGMODE a conflict is reported but saving continues.
						If DO_DEBUGMODE Then
							sJanein = "INFO: Continued, because DebugMode.!"
							MsgBox1(sJanein, MsgBoxStyle.Information, "DEBUG")
						Else
							MousePointer = 0
							Exit Sub
						End If
					End If
					' Once both the resolved address and the field text have been checked, the
					' loop ends.
					If (sDxs1 = txtEdit(5).Text) Then Exit Do
					sDxs1 = CStr(txtEdit(5).Text)
				Loop
			End If
		End If

		' Zuo devices keep their stored event-log and event strings unchanged, so neither change
		' flag can be set for them.
		If IsZuoDevice Then
			sAz = ar(SP_L_IDX)
			sJanein = ar(SP_E_IDX)
		Else
			' sAz is 16 characters. Positions 1..5 come from the five event-group checkboxes and
			' 6..16 are copied from the stored value. For example, boxes 1 and 3 checked give
			' "10100" followed by the stored characters 6..16.
			For Idx = 1 To 16
				If (Idx > 5) Then
					sAz = sAz & Mid(ar(SP_L_IDX), Idx, 1)
				Else
					If (chkEventGroup(Idx - 1).CheckState = CheckState.Checked) Then
						sAz = sAz & "1"
					Else
						sAz = sAz & "0"
					End If
				End If
			Next Idx
			bSpTagChg = (sAz <> ar(SP_L_IDX))
			'
			sJanein = StringS("1", 256)
			With lstSpEreig
				For Idx = 0 To .Items.Count - 1
					If (.GetItemChecked(Idx) = False) Then
						' Masking with &HFF keeps the index within 0..255, so Mid stays inside the
						' 256-character string.
						iEvNrChk = (Compatibility.VB6.GetItemData(lstSpEreig, Idx) And &HFF)
						Mid(sJanein, iEvNrChk + 1, 1) = "0"
					End If
				Next Idx
			End With
			bSpEreigChg = (sJanein <> ar(SP_E_IDX))
		End If
		'
		If (ShowMandant = True) Then
			' With mandants shown, a selection is required. The tab is restored and the list is
			' dropped open with Alt+Down.
			If (cbMandant.SelectedIndex = -1) Then
				BeepZ()
				If Not TabPageExists(_TabX_Mndt) Then TabX.TabPages.Add(_TabX_Mndt)
				TabX.SelectedTab = _TabX_Mndt
				xSetFocus(cbMandant, False)
				' SendWait blocks until the keystroke is processed, so the list is open before the
				' method exits.
				SendKeys.SendWait("%{Down}")
				MousePointer = 0
				Exit Sub
			End If
			iMtra = cbMandant.ItemData(cbMandant.ListIndex)
			' A mandant change is measured against DeviceMandant. A target of 0 skips the rights
			' check below entirely.
			bChgMndt = (iMtra <> DeviceMandant)
			If (bChgMndt = True) Then
				' Each other mandant in the list, from index 1 on, is asked through
				' Get_Mandant_DeviceRechte for rights on the device. A Zuo device is represented
				' by the comma list of its assigned devices. Any positive count iHz blocks the
				' change with message 180 for one or 181 for several.
				If (iMtra <> 0) Then
					For iRet = 1 To cbMandant.Items.Count - 1
						iOtherMndt = cbMandant.ItemData(iRet)
						' For a Zuo device that has no tagged devices, or whose device list comes
						' back empty, iFound ends at 0 and no rights check is made for that
						' mandant.
						If (iOtherMndt <> iMtra) Then
							If (IsZuoDevice = True) Then
								iFound = 1
								DEVICE1.Get_TaggedDevices(CStr(device.DeviceNr), iFound, bTagFlag1, bTagFlag2, retVal, False)
								If retVal Then
									MousePointer = 0
									Exit Sub
								End If
								If (iFound > 0) Then
									retType = DEVICE1.xdevice(1)
									HANDHELD1.Get_ZuodevDevicesOrAreas(False, retType, 0, iFound, retVal)
									If retVal Then
										MousePointer = 0
										Exit Sub
									End If
									'
									If (iFound > 0) Then
										For iOn = 1 To iFound
											If (iOn <> 1) Then
												sDxs1 = sDxs1 & "," & DEVICE1.xdevice(iOn).DeviceNr
											Else
												sDxs1 = CStr(DEVICE1.xdevice(iOn).DeviceNr)
											End If
										Next iOn
									End If
								End If
							Else
								' A normal device is checked on its own number. sDxs1 is reused
								' here, so the IP value from above is no longer in it.
								sDxs1 = CStr(device.DeviceNr)
								iFound = 1
							End If
							If iFound > 0 Then
								If (MANDANT1.Get_Mandant_DeviceRechte(sDxs1, iOtherMndt, iHz) = True) Then
									If (iHz > 0) Then
										If Not TabPageExists(_TabX_Mndt) Then TabX.TabPages.Add(_TabX_Mndt)
										TabX.SelectedTab = _TabX_Mndt
										l = using1I(LG(179), iMtra) & vbCrLf
										If (iHz = 1) Then
											l = l & using1I(LG(180), iOtherMndt)
										Else
											l = l & using2I(LG(181), iHz, iOtherMndt)
										End If
										MsgBox1(l, MsgBoxStyle.Information, "")
										xSetFocus(cbMandant, False)
										MousePointer = 0
										Exit Sub
									End If
								End If
							End If
						End If
					Next iRet
				End If
			End If
		Else
			' Without a visible mandant list, the current mandant's number is used for the insert,
			' journal and history.
			iMtra = mandant.MandantNr
		End If
		'
		If (IsZuoDevice = True) Then
			' For a Zuo device with mandants shown, every hhDev entry missing from lstDevice loses
			' its assignment. An empty lstDevice removes all of them. The first delete returning
			' False stops the loop, and the remaining entries are kept.
			If ShowMandant = True Then
				If Not (lstDevice.ListCount = 0 And HhDevCnt = 0) Then
					If (lstDevice.ListCount = 0) Then
						For Idx = 1 To (HhDevCnt)
							If (DEVICE1.Delete_Device_Zuordnung(hhDev(Idx), bediener, DeviceMandant, True, iChg) = False) Then
								Exit For
							End If
						Next Idx
					Else
						For Idx = 1 To HhDevCnt
							bFound = False
							For iOn = 1 To lstDevice.ListCount
								If (lstDevice.ItemData(iOn - 1) = hhDev(Idx)) Then
									bFound = True
									Exit For
								End If
							Next iOn
							If (bFound = False) Then
								If (DEVICE1.Delete_Device_Zuordnung(hhDev(Idx), bediener, DeviceMandant, True, iChg) = False) Then
									Exit For
								End If
							End If
						Next Idx
					End If
				End If
			End If
			' Zuo devices never change their own assignment here, so the assignment block near the
			' end is skipped for them.
			bDelIP = False
		Else
			' iL2 is the device number of the chosen handheld, or 0 for none. bDelIP marks a
			' change from the current assignment ZuoDev.DeviceNr.
			IPAdr = cbHandheld.SelectedIndex
			If (IPAdr = -1) Then
				iL2 = 0
			Else
				iL2 = Compatibility.VB6.GetItemData(cbHandheld, IPAdr)
			End If
			'
			bDelIP = (iL2 <> ZuoDev.DeviceNr)
			' Without USE_AREA_ZUO, a handheld assignment (index > 0) and a host address are
			' mutually exclusive. The message text depends on Is_Modem and on whether the
			' assignment changed. sJanein is overwritten here, but this branch always exits, so
			' the event string is never lost to a save.
			If (USE_AREA_ZUO = False And IPAdr > 0) Then
				If (txtEdit(5).Text <> vbNullString) Then
					If Not TabPageExists(_TabX_IP) Then TabX.TabPages.Add(_TabX_IP)
					TabX.SelectedTab = _TabX_IP
					sJanein = LG(182) & vbCrLf
					bIsOnline = Is_Modem(iL2)
					If ((bIsOnline = True) And (bDelIP = True)) Then
						sJanein = sJanein & using1S(LG(815), Trim(Compatibility.VB6.GetItemString(cbHandheld, IPAdr)))
					ElseIf (bDelIP = True) Then
						sJanein = sJanein & using1S(LG(183), Trim(Compatibility.VB6.GetItemString(cbHandheld, IPAdr)))
					ElseIf (bIsOnline = True) Then
						sJanein = sJanein & using1S(LG(816), Trim(Compatibility.VB6.GetItemString(cbHandheld, IPAdr)))
					Else
						sJanein = sJanein & using1S(LG(184), Trim(Compatibility.VB6.GetItemString(cbHandheld, IPAdr)))
					End If
					MsgBox1(sJanein, MsgBoxStyle.Information, "")
					xSetFocus(txtEdit(5), False)
					MousePointer = 0
					Exit Sub
				End If
			End If
		End If
		'
		'Status, LineNr
		'
		iLi = device.LineNr
		' iLi starts as the current line. The status-change logic below may set a new line or 0,
		' and bDoUpdLine says whether LineNr is written.
		bStatusChg = (CStr(cbAK.SelectedIndex) <> ar(STAT_IDX))
		If (bStatusChg = True) Then
			If (cbAK.SelectedIndex = 1) Then 'AK = Online
				' Going online without a line: the listed type codes get no line. Other types ask
				' Select_LineNr, and an error or bLineNotOK aborts.
				If (iLi = 0) Then
					sTyp = device.DeviceTyp.Value
					Select Case sTyp
						Case "04", "05", "06", "07", "08", "09"
						Case "0E"
						Case "31", "33", "35", "FF"
						Case Else
							' With ELSLINE_ONLINE2 two setups block going online: a client device
							' whose stored DX_C3 is not exactly 46 characters, and a ProOnline
							' device with connection type 0.
							If (ELSLINE_ONLINE2 = True) Then
								sLine = vbNullString
								If ((bIsClntDev = True) And (Len(ar(DXC3_IDX)) <> 46)) Then
									sLine = LG(1307) & vbCrLf & vbCrLf
									bDoDcBrk = True
								End If
								If (IsProOnline = True And iDxs3 = 0) Then
									sLine = "[" & LG(1296) & "] "
									sLine = sLine & LG(1300) & " = " & LG(1297) & ".!" & vbCrLf & vbCrLf
									bDoDcBrk = True
								End If
								If (bDoDcBrk = True) Then
									TabX.SelectedTab = _TabX_Prop
									xSetFocus(cbAK, False)
									pause(200)
									sMsg = LG(261) & vbCrLf
									sMsg = sMsg & sLine & LG(405) & vbCrLf
									sMsg = sMsg & "(" & _lblEdit_3.Text & " " & cbAK.List(1) & ")"
									MsgBox1(sMsg, MsgBoxStyle.Exclamation, "")
									MousePointer = 0
									Exit Sub
								End If
							End If
							iLi = LINE1.Select_LineNr(device.DeviceNr, device.DeviceTyp.Value, device.DeviceSNr.Value, retVal, bLineNotOK)
							If (retVal = True) Or (bLineNotOK = True) Then
								MousePointer = 0
								Exit Sub
							End If
							bDoUpdLine = (iLi <> device.LineNr)
					End Select
				End If
			Else
				' Going offline releases the line for the listed type codes unconditionally. Other
				' types release it only when neither MultiLine nor SingleLine is active. iOldLine
				' keeps the released line for the online commands sent at the end.
				If (iLi > 0) Then
					sTyp = device.DeviceTyp.Value
					Select Case sTyp
						Case "04", "05", "06", "07", "08", "09"
							iLi = 0
							bDoUpdLine = True
						Case "0E", "31", "33", "35", "FF"
							iLi = 0
							bDoUpdLine = True
						Case Else
							If Not (LINE1.MultiLine Or LINE1.SingleLine) Then
								iOldLine = iLi
								iLi = 0
								bDoUpdLine = True
							End If
					End Select
				End If
			End If
		End If
		'
		iFTagChg = Compatibility.VB6.GetItemData(cbFTagKalender, cbFTagKalender.SelectedIndex)
		' The calendar number is the selected entry's item data compared as text with
		' ar(FTKL_IDX).
		bFTagKalChg = (CStr(iFTagChg) <> ar(FTKL_IDX))
		'
		If (bIsClntDev = True) Then
			'  DX_S0 = 2 = IP-Client = IP-Server, DX_S0 = 3 = Route-IP
			If (txtEdit(DXS3_IDX).Enabled = True) Then
				' For client devices a changed DX_I1 field must be a numeric IP address and is
				' stored as its IpToLong value. On insert iDxi1 and iDxi2 stay 0 unless the fields
				' differ from ar().
				bDXS3Chg = (txtEdit(DXS3_IDX).Text <> ar(DXI1_IDX))
				If (bDXS3Chg = True) Then
					If (IPF.IsIpAddr(txtEdit(DXS3_IDX).Text) = False) Then
						BeepZ()
						If Not TabPageExists(_TabX_IP) Then TabX.TabPages.Add(_TabX_IP)
						TabX.SelectedTab = _TabX_IP
						xSetFocus(txtEdit(DXS3_IDX), False)
						MousePointer = 0
						Exit Sub
					Else
						iDxi1 = IPF.IpToLong(txtEdit(DXS3_IDX).Text)
					End If
				End If
			End If
			If (txtEdit(16).Enabled = True) Then
				bDxs4Chg = (txtEdit(16).Text <> ar(DXI2_IDX))
				If (bDxs4Chg = True) Then
					' An emptied DX_I2 field is stored as 0 rather than rejected.
					If (txtEdit(16).Text = vbNullString) Then
						iDxi2 = 0
					Else
						If (IPF.IsIpAddr(txtEdit(16).Text) = False) Then
							BeepZ()
							If Not TabPageExists(_TabX_IP) Then TabX.TabPages.Add(_TabX_IP)
							TabX.SelectedTab = _TabX_IP
							xSetFocus(txtEdit(16), False)
							MousePointer = 0
							Exit Sub
						Else
							iDxi2 = IPF.IpToLong(txtEdit(16).Text)
						End If
					End If
				End If
			End If
		End If
		'
		Select Case CStr(Me.Tag)
			' bIPTypChg is recomputed here from the combo index against its Tag, replacing the
			' duplicate-address meaning it had in the IP loop.
			Case "update"
				bDescChg = (txtEdit(1).Text <> ar(8))
				bMtraChg = (CStr(txtEdit(3).Tag) <> ar(MTRA_IDX))
				bIPTxtChg = (txtEdit(5).Text <> ar(6))
				bIPPortChg = (txtEdit(6).Text <> ar(7))
				bIPTypChg = (CStr(cbIPDevice.SelectedIndex) <> CStr(cbIPDevice.Tag))

				' When no flag is set, the dialog is closed through the Esc handler, so nothing is
				' written and no online command is sent.
				If (bDxc2Chg = False And bChkSPS = False And bDescChg = False And bSNrChg = False And bLeserNrChg = False And bNotRfnm = False) Then
					If (bNotRfnmZO = False And bStatusChg = False And bMtraChg = False And bDelIP = False And bSpTagChg = False And bSpEreigChg = False) Then
						If (bIPTxtChg = False And bIPPortChg = False And bChgMndt = False And bFTagKalChg = False And bIPTypChg = False) Then
							If (bDXS3Chg = False And bDxs4Chg = False) Then
								MousePointer = 0
								cmdEsc_Click(cmdEsc, New System.EventArgs())
								Exit Sub
							End If
						End If
					End If
				End If

				If (bSNrChg = True) Then
					' A serial change needs confirmation, with No as the default button. Declining
					' cancels the whole dialog, not only the serial change.
					If (MsgBox1(LG(943), MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.No) Then
						MousePointer = 0
						cmdEsc_Click(cmdEsc, New System.EventArgs())
						Exit Sub
					End If
				End If

				' l1 collects "column=value," pieces for the SET list and l collects the journal
				' text. l2 keeps l's device-name prefix, so l = l2 later means no change worth a
				' journal entry.
				sSql1 = using1S("update # ", xtable)
				l1 = vbNullString
				l = DEVICE1.lesername20(device.DeviceNr, ar(5), ar(8), ar(2))
				l = l & " : "
				l2 = l
				'
				If (bDescChg = True) Then
					With txtEdit(1)
						l1 = l1 & "Beschreibung='" & .Text & "',"
						l = AddByComma(l, using2S("# -> #", ar(8), .Text))
						device.DeviceDesc = .Text
					End With
				End If
				'
				If (bSNrChg = True) Then
					With txtEdit(2)
						l1 = l1 & "DeviceSerienNr='" & .Text & "',"
						l = AddByComma(l, LG(290)) & ": "
						l = l & using2S("# -> #", ar(4), .Text)
						device.DeviceSNr.Value = .Text
					End With
				End If
				'
				If (bDxc2Chg = True) Then
					l1 = l1 & "DX_C2=" & EncloseOrNull(sDxc2) & ","
					If device.DeviceTyp.Value = "11" Then
						l = AddByComma(l, LG(980)) & ": "
					ElseIf device.DeviceTyp.Value = "16" Then
						l = AddByComma(l, LG(111)) & ": "
					ElseIf IsProDevice Then
						l = AddByComma(l, LG(981)) & ": "
					Else
						l = AddByComma(l, "DX_C2") & ": "
					End If
					l = l & using2S("# -> #", ar(DXC2_IDX), sDxc2)
				End If
				'
				If (bNotRfnm = True) Then
					' DX_S1 is always written when the masked type bits changed, but a journal
					' text is added only for types "11", "13" and "16".
					l1 = l1 & "DX_S1=" & iTtyp2 & ","
					sDxc2 = device.DeviceTyp.Value
					If sDxc2 = "11" Then
						l = AddByComma(l, using1S(LG(789), hex0(iTtyp2, 2)))
					ElseIf sDxc2 = "13" Then 'PunktCode
						If (iTtyp2 = 1) Then
							l = AddByComma(l, LSE_Deister_Disabled)
						Else
							l = AddByComma(l, LSE_Deister_Enabled)
						End If
					ElseIf sDxc2 = "16" Then 'Rohrdt
						sDXS1Einst = Build_tTyp2Einst(iL1)
						sLine = Build_tTyp2Einst(iTtyp2)
						l = AddByComma(l, LG(84) & ": " & sDXS1Einst & " -> " & sLine)
					End If
				End If
				'
				If (bNotRfnmZO = True) Then
					l1 = l1 & "ZE_Buchung=" & iZebu & ","
					l = AddByComma(l, using1S(LG(514), Compatibility.VB6.GetItemString(cbKomGeh, cbKomGeh.SelectedIndex)))
				End If
				'
				'LeserNr :
				'
				If (bLeserNrChg = True) Then
					l1 = l1 & "LeserNr=" & EncloseOrNull(txtEdit(7).Text) & ","
					If IsZuoDevice Then
						sLeser = LG(226) 'lesernummer
					Else
						sLeser = leser
					End If
					l = AddByComma(l, sLeser & ": " & using2S("# -> #", ar(5), txtEdit(7).Text))
				End If
				'
				If (bIPTxtChg = True) Then
					l1 = l1 & "TCP_HostAdresse=" & EncloseOrNull(txtEdit(5).Text) & ","
					l = AddByComma(l, using1S(LG(185), txtEdit(5).Text))
				End If
				'
				If (bIPPortChg = True) Then
					sDxs1 = txtEdit(6).Text
					' An empty port is written as SQL null, not as an empty string.
					l1 = l1 & "TCP_HostPort=" & If(sDxs1 = vbNullString, "null", sDxs1) & ","
					l = AddByComma(l, using1S(LG(186), sDxs1))
					'
					If (IsTyp08Hheld = True) Then
						' For a type-08 handheld on LocalHost, the new port is also written to
						' elsConnectPort in the ini file.
						If (StrEqual(txtEdit(5).Text, "LocalHost")) Then
							WriteIniString(ELS4_Inifile, "PDA_Settings", "elsConnectPort", sDxs1)
						End If
					End If
				End If
				'
				If (bDoUpdLine = True) Then
					l1 = l1 & using1I("LineNr=#,", iLi)
				End If
				'
				If (bStatusChg = True) Then
					l1 = l1 & using1I("Status=#,", cbAK.SelectedIndex)
					l = AddByComma(l, using1I(LG(187), cbAK.SelectedIndex))
				End If
				'
				If (bMtraChg = True) Then
					l1 = l1 & using1S("Max_Transponder=#,", CStr(txtEdit(3).Tag))
					l = AddByComma(l, using1S(LG(188), CStr(txtEdit(3).Tag)))
				End If
				'
				If (bSpTagChg = True) Then
					l1 = l1 & "SP_EreigLogs='" & sAz & "',"
					l = AddByComma(l, LG(189))
				End If
				'
				If (bSpEreigChg = True) Then
					l1 = l1 & "SP_Ereignis='" & sJanein & "',"
					l = AddByComma(l, LG(190))
				End If
				'
				If (bChgMndt = True) Then
					l1 = l1 & using1I("MandantNr=#,", iMtra)
					l = AddByComma(l, using1I(LG(191), iMtra))
				End If
				'
				If (bFTagKalChg = True) Then
					l1 = l1 & using1I("FTagKalenderNr=#,", iFTagChg)
					l = AddByComma(l, using2S("#=#", CStr(lblEdit(SP_E_IDX).Tag), CStr(iFTagChg)))
				End If
				'
				If (bIPTypChg = True) Then
					l1 = l1 & using1I("DX_S0=#,", iDxs3)
					l = AddByComma(l, using2S("#=#", CStr(lblEdit(36).Tag), CStr(iDxs3)))
					' A changed connection type clears DC.LastIP. When DX_C3 was stored, DX_I3 and
					' DX_C3 are nulled too, and DX_C1 as well for ProOnline.
					DC.LastIP = vbNullString
					If (ar(DXC3_IDX) <> vbNullString) Then
						l1 = l1 & "DX_I3=null,"
						l1 = l1 & "DX_C3=null,"
						If (IsProOnline = True) Then
							l1 = l1 & "DX_C1=null,"
						End If
					End If
				End If
				'
				If (bDXS3Chg = True) Then
					l1 = l1 & using1I("DX_I1=#,", iDxi1)
					l = AddByComma(l, using2S("#=#", CStr(lblEdit(37).Tag), txtEdit(DXS3_IDX).Text))
				End If
				If (bDxs4Chg = True) Then
					l1 = l1 & using1I("DX_I2=#,", iDxi2)
					l = AddByComma(l, using2S("#=#", CStr(lblEdit(38).Tag), txtEdit(16).Text))
				End If
				'
				l1 = l1 & "letzteaenderung_am=now(*),"
				' The last piece has no trailing comma, so the SET list produced by the pieces
				' above is well-formed whatever combination of them was added.
				l1 = l1 & using1S("letzteaenderung_von='#'", bediener)
				sSql = using2S("set # where devicenr=#", l1, txtEdit(0).Text)
				sSql1 = sSql1 & sSql
				' retCode -1 goes with a journal text that is only the device-name prefix, and
				' DeviceMandant with a real change text.
				If (l = l2) Then
					retCode = -1
				Else
					retCode = DeviceMandant
				End If
				' One call runs the update and writes the journal text l. On failure the method
				' just exits, without the Rollback the insert path uses.
				bSqlExecOK = SQL_ExecUpdateStatement(TBL_LESER, device.DeviceTyp.Value, l, sSql1, 0, retUni, bediener, retCode, True)

				If (bSqlExecOK = False) Then
					MousePointer = 0
					Exit Sub
				End If

				' bDoLvix True defers the list refresh to the end of the method. False refreshes
				' the list rows for this device right now.
				bDoLvix = False

				If bStatusChg Then
					If (els4F.tv1.SelectedNode.Name = "tvlv-geraet_X0" _
					OrElse els4F.tv1.SelectedNode.Name = "tvlv-geraet_X1") Then
						bDoLvix = Not DEFAULT_ELS_VERSION
					Else
						bDoLvix = bDelIP
					End If
				Else
					bDoLvix = bDelIP
				End If

				' Finds the lv2 row whose key segment 2 is this device number, preferring the
				' current selection. If none is found, the key falls back to "D-type-nr", for
				' example "D-16-42".
				If (bDoLvix = False) Then
					With els4F.lv2
						sDxc2 = vbNullString
						If (.SelectedItem IsNot Nothing) Then
							If TVLV_FCT.lv2_Split(.SelectedItem.Name, 2) = CStr(device.DeviceNr) Then
								lix = .SelectedItem
								sDxc2 = .SelectedItem.Name
							Else
								els4F.lv2.UnSelectAll()
								'
								'select the listviewitem with its key
								For iRet = 1 To .ListItems.Count
									If TVLV_FCT.lv2_Split(.ListItems(iRet - 1).Name, 2) = CStr(device.DeviceNr) Then
										lix = .ListItems(iRet - 1)
										lix.EnsureVisible()
										lix.Selected = True
										sDxc2 = lix.Name
										Exit For
									End If
								Next iRet
							End If
						End If
					End With
					If sDxc2 = "" Then
						sDxc2 = using2S("D-#-#", device.DeviceTyp.Value, CStr(device.DeviceNr))
					End If
					' The lv1 key is derived from the selected tree node's prefix: handheld, area
					' or device key. A failing device-key lookup aborts after the update is
					' already saved.
					Dim sPrvKey As String = TVLV_FCT.tvlv_SplitX(els4F.tv1.SelectedNode.Name, 0)
					If (sPrvKey = "tvlv-hheld") Then
						sAz = TVLV_FCT.tvlvHheldKey(sDxc2)
					ElseIf (sPrvKey = "tvlv-area") Then
						sAz = TVLV_FCT.tvlvAreaKey(sDxc2)
					Else
						sAz = TVLV_FCT.tvlvDeviceKey(sDxc2, els4F.lv1.lKey, retVal)
						If (retVal = True) Then
							MousePointer = 0
							Exit Sub
						End If
					End If
					'
					If (bStatusChg And DEFAULT_ELS_VERSION) Then
						els4F.lv2.DoClick(True)
					Else
						If (els4F.lv1.ItemExists(sAz) = True) Then li = els4F.lv1.ListItems(sAz)
					End If
					' A matching tree node gets the new description so the tree agrees with the
					' saved row without a full refresh.
					Dim nd As System.Windows.Forms.TreeNode = els4F.tv1.FindNode(sAz)
					If (nd IsNot Nothing) Then
						If (bDescChg = True) Then
							nd.Text = txtEdit(1).Text
						End If
						nd = Nothing
					End If
					'
					If Refresh_Device_lv12(li, lix, True) = False Then
						MousePointer = 0
						Exit Sub
					End If
					li = Nothing
					lix = Nothing
				End If
			Case Else
				' A new device always counts as a description change, so the history entry is
				' written and, when no assignment change occurs, DN is sent. Number 0 from
				' Get_NextFreeDeviceNr means no number could be assigned.
				bDescChg = True
				device.DeviceNr = Get_NextFreeDeviceNr(False)
				If (device.DeviceNr = 0) Then
					MousePointer = 0
					Exit Sub
				End If
				'
				sSql1 = device.DeviceNr & ",'"
				' The values are positional, so their order must match the column order of the
				' device table. Any column added or moved needs the same change here.
				sSql1 = sSql1 & device.DeviceTyp.Value & "','"
				sSql1 = sSql1 & device.DeviceSNr.Value & "',"
				sSql1 = sSql1 & EncloseOrNull(txtEdit(7).Text) & ","
				'
				sSql1 = sSql1 & EncloseOrNull(txtEdit(5).Text) & ","
				sSql1 = sSql1 & If(txtEdit(6).Text = vbNullString, "null", txtEdit(6).Text) & ","
				sSql1 = sSql1 & "'" & txtEdit(1).Text & "',"
				'
				sSql1 = sSql1 & iLi & ","
				sSql1 = sSql1 & CStr(txtEdit(3).Tag) & ","
				sSql1 = sSql1 & iFTagChg & ","
				sSql1 = sSql1 & cbIPDeviceItemData() & ","
				'
				sSql1 = sSql1 & iTtyp2 & ","
				' iDxi1 and iDxi2 are 0 unless the client-device fields were filled. sDxc2 holds
				' the type-specific DX_C2 value built earlier, or null.
				sSql1 = sSql1 & "1,"
				sSql1 = sSql1 & "null,"
				sSql1 = sSql1 & "null,"
				sSql1 = sSql1 & iDxi1 & ","
				sSql1 = sSql1 & iDxi2 & ","
				sSql1 = sSql1 & "null,"
				sSql1 = sSql1 & "null,"
				sSql1 = sSql1 & "null,null,"
				sSql1 = sSql1 & "null,null,"
				sSql1 = sSql1 & "null,"
				sSql1 = sSql1 & EncloseOrNull(sDxc2) & ","
				sSql1 = sSql1 & "null,null,"
				sSql1 = sSql1 & cbAK.SelectedIndex & ","
				sSql1 = sSql1 & iZebu & ","
				sSql1 = sSql1 & AddHk(sAz) & ","
				sSql1 = sSql1 & AddHk(sJanein) & ","
				sSql1 = sSql1 & "now(*),'" & bediener & "',"
				sSql1 = sSql1 & iMtra
				sSql = using2S("insert into # values(#)", xtable, sSql1)
				'
				l1 = DEVICE1.lesername20(device.DeviceNr, txtEdit(7).Text, txtEdit(1).Text, device.DeviceTyp.Value)
				' The journal name comes from the new reader number and description. On failure
				' Rollback is called before exiting.
				bSqlExecOK = SQL_ExecInsertStatement(TBL_LESER, device.DeviceTyp.Value, l1, sSql, 0, retUni, bediener, iMtra, True)

				If (bSqlExecOK = False) Then
					Rollback()
					MousePointer = 0
					Exit Sub
				End If

				' Mirrors the port into the ini file exactly as the update path does.
				If (IsTyp08Hheld = True) Then
					If (StrEqual(txtEdit(5).Text, "LocalHost")) Then
						sLine = txtEdit(6).Text
						WriteIniString(ELS4_Inifile, "PDA_Settings", "elsConnectPort", sLine)
					End If
				End If
				'
				If (PRO_TRSMODE_INTELLIGENT = True) Then
					If (device.DeviceTyp.Value = "FF") Then
						Call PRO_AssignGroupID(device.DeviceNr, retVal, True)
					End If
				End If

				' Whether lv1 shows the device list is read before Insert_Device_lv12 changes the
				' lists.
				bInsertZDev = False
				If (els4F.lv1.lKey = "tvlv-geraet") Then bInsertZDev = True

				' The new row is added to both list views before the SPS check, so it is shown
				' even if that check aborts.
				Call Insert_Device_lv12(els4F.lv1, els4F.lv2, device.DeviceNr, True)
				'
				If (IsMfsDevice Or IsOemDevice Or IsAcmDevice) Then
					If Not Check_SPS_Config(bChkSPS) Then
						MousePointer = 0
						Exit Sub
					End If
				End If
				'
				If (IsZuoDevice = True) Then
					' A new Zuo device collapses the selected node, refreshes the tree and queues
					' YY with its number.
					Call NodeUnExpand(els4F.tv1.SelectedNode)
					els4F.Refresh_tv1(True, False, True)
					Send_OnlineCmd("YY", 0, 0, CStr(device.DeviceNr), True, 0, False)
				Else
					If (bInsertZDev = True) Then els4F.Refresh_tv1(True, False, True)
				End If
		End Select
		'
		If (bChgMndt = True) Then
			' The mandant tables are kept only in HAENDLER_VERSION. Target 0 inserts a
			' MandantenDevice row for the old mandant. A real target deletes the old row and, when
			' a handheld is chosen, inserts it for the new mandant.
			If (iMtra = 0) Then 'alle freigegeben
				If (HAENDLER_VERSION = True) Then
					If Not MANDANT1.Insert_MandantenDevice(device.DeviceNr, DeviceMandant, True, iMndtStat) Then
						MousePointer = 0
						Exit Sub
					End If
				End If
			Else
				If (HAENDLER_VERSION = True) Then
					If Not MANDANT1.Delete_MandantenDevice(device.DeviceNr, DeviceMandant, True) Then
						MousePointer = 0
						Exit Sub
					End If

					If (iL2 <> 0) Then
						If Not MANDANT1.Insert_MandantenDevice(iL2, iMtra, True, iMndtStat) Then
							MousePointer = 0
							Exit Sub
						End If
					End If
				End If
				'now delete gruppenzuordnung
				If Not GRUPPE1.Delete_Device_GpZuordnung(device.DeviceNr, bediener, DeviceMandant, True) Then
					' Any change to a non-zero mandant removes the device's group assignments,
					' independent of HAENDLER_VERSION.
					MousePointer = 0
					Exit Sub
				End If
			End If
		End If
		'
		If (bDelIP = True) Then 'Zuodisp
			' The old assignment is deleted first. The retCode passed differs between unassigning
			' (iL2 = 0) and reassigning.
			If (iL2 = 0) Then
				retCode = DeviceMandant
			Else
				retCode = -1
			End If
			If (DEVICE1.Delete_Device_Zuordnung(device.DeviceNr, bediener, retCode, False, iChg) = True) Then
				If (ZuoDev.DeviceNr = 0) Then
					retCode = iMtra
				Else
					retCode = -1
				End If
				' A new assignment is inserted only for a chosen handheld. iStat and iFChk collect
				' the counters shown by RechteAenderungenAnzeigen.
				If (iL2 <> 0 AndAlso DEVICE1.Insert_Device_Zuordnung(iL2, device.DeviceNr, bediener, retCode, False, iStat, iFChk) = False) Then
					Rollback()
					MousePointer = 0
					Exit Sub
				End If
				' The journal "old -> new" is written only when both the old and the new handheld
				' are real devices.
				If (ZuoDev.DeviceNr > 0 And iL2 > 0) Then
					l = using2S("# -> #", DEVICE1.lesername20(device.DeviceNr, ar(5), ar(8), ar(2)), DEVICE1.Get_LeserName20(iL2))
					Call DATABASE.Write_Journal("U", TBL_GERAETEZUORDNUNG, vbNullString, l, bediener, iMtra, False)
				End If
				' The assignment work is committed here. If the delete returned False, nothing is
				' committed and the method continues.
				bSqlExecOK = Commit()
				If (bSqlExecOK = False) Then
					Rollback()
					MousePointer = 0
					Exit Sub
				End If
			End If
		ElseIf (bDescChg = True) Then
			' When no assignment changed, DN is queued for a new description.
			Send_OnlineCmd("DN", device.DeviceNr, 0, "null", True, 0, False)
		End If
		'
		If (bDescChg = True Or bLeserNrChg = True Or bNotRfnmZO = True Or bSNrChg = True) Then
			' A serial change writes two history entries: one closing the old type+serial with
			' text 719, then one for the new serial with the current reader number and
			' description.
			If (bSNrChg = True) Then
				sLine = ar(2) & "." & ar(4) & " " & DATABASE.CheckSql(LG(719), True)
				Call Write_DeviceHistory(ar(2) & ar(4), vbNullString, sLine, device.DeviceNr, iZebu, bediener, device.DeviceMndt, False)
				Call Write_DeviceHistory(ar(2) & txtEdit(2).Text, txtEdit(7).Text, txtEdit(1).Text, device.DeviceNr, iZebu, bediener, device.DeviceMndt, True)
			Else
				Call Write_DeviceHistory(ar(2) & ar(4), txtEdit(7).Text, txtEdit(1).Text, device.DeviceNr, iZebu, bediener, device.DeviceMndt, True)
			End If
		End If

		' A mandant change adds a history entry under the new mandant.
		If bChgMndt = True Then
			Call Write_DeviceHistory(ar(2) & ar(4), txtEdit(7).Text, txtEdit(1).Text, device.DeviceNr, iZebu, bediener, iMtra, True)
		End If

		' Deferred refresh: a click on lv2 in the default version, otherwise a tree refresh.
		If (bDoLvix = True) Then
			If (DEFAULT_ELS_VERSION = True) Then
				els4F.lv2.DoClick(True)
			Else
				Call els4F.Refresh_tv1(False, True, False)
			End If
		End If
		'
		If CStr(Me.Tag) = "update" Then
			' On a status change, going offline drops pending commands, and any change clears the
			' stored online status before RD is queued.
			If (bStatusChg = True) Then
				If (cbAK.SelectedIndex = 0) Then 'Offline
					Delete_OnlineCmd_Device(device.DeviceNr, True)
				End If
				Delete_OnlineStat_Device(device.DeviceNr, True)
			End If
			' iOldLine is non-zero only when the line was just released, so RD and the later
			' commands carry the line the device used.
			Send_OnlineCmd("RD", device.DeviceNr, 0, "null", True, iOldLine, False)
			'
			'if StatusOnline = User selected -> Query SZ (Seriennummer
			If (bStatusChg = True) Then
				If (cbAK.SelectedIndex = 1) Then
					Send_OnlineCmd("SZ", device.DeviceNr, 0, "null", True, iOldLine, False)
					' device.LineNr is never updated in this method, so R2 and R3 go out only when
					' the device had no line before the save. R3 needs more than one line in
					' multi-line mode.
					If (device.LineNr = 0) Then
						Send_OnlineCmd("R2", device.DeviceNr, 0, "1", True, iOldLine, False)
						If (LINE1.MultiLine = True And LINE1.xLineCount > 1) Then
							Send_OnlineCmd("R3", device.DeviceNr, 0, "null", True, iOldLine, False)
						End If
					End If
				End If
			End If
		Else
			' A new device is always queued for RD. When created online it also gets SZ, R2 and,
			' with several lines, R3.
			Send_OnlineCmd("RD", device.DeviceNr, 0, "null", True, 0, False)
			'if StatusOnline = User selected -> Query SZ (Seriennummer
			If (cbAK.SelectedIndex = 1) Then
				Send_OnlineCmd("SZ", device.DeviceNr, 0, "null", True, 0, False)
				Send_OnlineCmd("R2", device.DeviceNr, 0, "1", True, 0, False)
				If (LINE1.MultiLine = True And LINE1.xLineCount > 1) Then
					Send_OnlineCmd("R3", device.DeviceNr, 0, "null", True, 0, False)
				End If
			End If
		End If
		'
		If (bFTagKalChg = True) Then
			' FE is queued only when the holiday calendar changed.
			Send_OnlineCmd("FE", device.DeviceNr, 0, "null", True, 0, False)
		End If
		'
		RechteAenderungenAnzeigen(iStat, iChg, iFChk)
		' Counters stay 0 when no assignment work ran. The extra notice appears only with
		' PRO_TRSMODE_INTELLIGENT, on update, after an assignment change, for the listed type
		' codes.
		If (PRO_TRSMODE_INTELLIGENT = True) Then
			If (bDelIP = True) Then
				If (CStr(Me.Tag) = "update") Then
					' InStr with CompareMethod.Text matches the hex type codes regardless of
					' letter case.
					If (InStr("'21','22','36','3F','41','49','4B','4D','4F'", _
					AddHk(device.DeviceTyp.Value), CompareMethod.Text) > 0) Then
						sLine = Format2(LG(1521), LG(517) & " : " & AddHdLR(LG(1373)))
						sLine = sLine & vbCrLf & using1S(LG(1522), device.DeviceDesc)
						MsgBox1(sLine, MsgBoxStyle.Information, "")
					End If
				End If
			End If
		End If
		' Only this path reports success. The caller gets DialogResult.OK with UnloadMode ulOk.
		MousePointer = 0
		UnloadMode = UnloadModeEnum.ulOk
		DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
End Class
