' Handles button actions on the device form that push configuration to a reader.
' cmdConfigTTyp2_Click chooses by device type what to send. Some branches finish on their own; the
' others build an EEPROM image (IDX, E_LEN, E_ADDR) that the shared tail first records in the
' database and then writes through Send_DalbeVio or an online command. MousePointer doubles as a
' busy flag: the configuration handlers set it while working and reset it to 0, and cmdEsc_Click
' reads it to turn Escape into a cancel request during a transfer. The remaining handlers open
' configuration dialogs, end a test mode and run a transponder programming sequence.
Partial Friend Class deviceF
	Inherits System.Windows.Forms.Form

	Private Sub cmdConfigTTyp2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdConfigTTyp2.Click
		Dim xstr As String = ""
		Dim cmd As String
		Dim LO_TRA As Boolean
		Dim x_OFS As Boolean
		Dim ret As Boolean, P As Integer, u As Integer
		Dim inst As Integer
		Dim inst1 As Integer
		Dim E_str As String
		Dim IDX As String, cbt As Integer
		Dim CopyC2 As Boolean
		Dim newC2Str As String
		Dim dx As String
		Dim ok As Boolean
		Dim xx As String, xzl As String
		Dim E_LEN As Byte, E_ADDR As Integer
		Dim ee_hexstring As String
		Dim warte_zeit As String
		Dim sendeimp_typ As String
		Dim imp_mode As String
		Dim elsline_online As Boolean
		Dim xlg_005 As String
		Dim sDellogMsg As String
		Dim vdev As String
		Dim sUpdSql As String
		E_str = ""
		newC2Str = ""
		vdev = ""
		' Switches to the Other tab first so the settings read below come from that page; DoEvents
		' lets the tab change paint before the long transfer starts.
		If TabX.TabPages.Item(TabX.SelectedIndex).Name <> _TabX_Other.Name Then
			TabX.SelectedTab = _TabX_Other
			ELS4_FCT.DoEvents(False)
		End If
		ELS4_FCT.xSetFocus(TabX, False)
		' Defaults to a one-byte EEPROM write; only type "16" widens it to four bytes.
		E_LEN = 1
		Select Case device.DeviceTyp.Value
			Case "08", "09" 'UHFobj /UHFhr
				' These types are handled completely inside their branch and exit without touching
				' the database or the shared write tail.
				MousePointer = DXS1_IDX
				cmdConfigTTyp2.Enabled = False
				cmd = "S8"
				dalbevio.Set_HandheldDevice(ELS4_FCT.valHexStrB(device.DeviceTyp.Value), ELS4_FCT.valHexStrI(device.DeviceSNr.Value))
				ret = Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), cmd, -1, 2, True, vdev)
				If ret Then
					MsgBox1(LG(1187), MsgBoxStyle.Information)
				Else
					' After a failed S8 the handheld target is set again before the fallback "Q"
					' command, so the retry addresses the same device.
					dalbevio.Set_HandheldDevice(ELS4_FCT.valHexStrB(device.DeviceTyp.Value), ELS4_FCT.valHexStrI(device.DeviceSNr.Value))
					cmd = "Q"
					ret = Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), cmd, -1, 2, True, vdev)
					If ret Then
						MsgBox1(LG(1188), MsgBoxStyle.Information)
					Else
						MsgBox1(LG(1189), MsgBoxStyle.Exclamation)
					End If
				End If
				cmdConfigTTyp2.Enabled = True
				xSetFocus(cmdConfigTTyp2)
				MousePointer = CShort(0)
				Exit Sub
			Case "11"
				'UHFlese /UHFlese2
				inst = Build_tTyp2()
				IDX = ELS4_FCT.hex0(inst, 2)
				E_str = using1S(LG(789), ELS4_FCT.hex0(inst, 2))
				E_ADDR = DXC1_IDX
			Case "13"
				'DX_T2
				inst = Build_tTyp2()
				If inst = 1 Then
					IDX = "0A"
					E_str = LSE_Deister_Disabled
				Else
					IDX = "5A"
					E_str = LSE_Deister_Enabled
				End If
				E_ADDR = DXT2_IDX
			Case "15", "32", "34", "36", "3C", "3E", "3F"
				'BTM
				'skadaptiv1
				'skadaptiv2
				'skadaptiv3
				'skadaptiv4
				'skadaptiv5
				'skadaptiv6
				MousePointer = DXS1_IDX
				cmdConfigTTyp2.Enabled = False
				' The branch runs only if the installation number can be built as hex. Otherwise
				' it falls through to re-enable the button without sending anything.
				If ELS_4.Build_AnlagenNrHex(0, xstr) Then
					IDX = "08" + xstr

					' Appends a one-byte checksum: five bytes at character positions 1, 3, 5, 7
					' and 9 are summed and masked to 8 bits. Example: "08" plus xstr "00000102"
					' gives 08+00+00+01+02 = 0B, so IDX becomes "080000010200B"... in short, "0B"
					' is appended.
					inst = 0
					P = 1
					Do
						u = ELS4_FCT.valHexStrB(Mid(IDX, P, 2))
						inst = inst + u
						P = P + 2
					Loop While P <= 9

					inst = inst And 255
					IDX = IDX + ELS4_FCT.hex0(inst, 2)

					cmd = ">"

					' The buffer length is derived from the hex string, two characters per byte,
					' so the checksum byte is included.
					dalbevio.Set_EpromAddr(CByte(Len(IDX) \ 2), -1)
					dalbevio.Set_EpromHexBuf(IDX)

					ret = Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), cmd, -1, 3, deviceX.IsProgramer, vdev)
					ELS4_FCT.pause(200)
					If ret Then
						ELS4_FCT.pause(1800)

						xlg_005 = LG(1550)
						' Success is confirmed by the user rather than by the device; the default
						' button is No.
						If MsgBox1(xlg_005, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
							MsgBox1(LG(1187), MsgBoxStyle.Information)
						Else
							MsgBox1(LG(1189), MsgBoxStyle.Exclamation)
						End If
					End If
				End If

				cmdConfigTTyp2.Enabled = True
				xSetFocus(cmdConfigTTyp2)
				MousePointer = CShort(0)
				Exit Sub
			Case "16"
				' The stored config value (decimal string) is kept so a change can be logged as
				' old -> new.
				cbt = ELS4_FCT.valI(ar(DXS1_IDX)) ' old config
				inst = Build_tTyp2() ' new config
				LO_TRA = True
				' Decodes the new config bits. 128 selects LO_TRA, 64 selects x_OFS, and bits 16,
				' 4 and 1 add 4, 1 and 2 to P. Example: inst = 21 (16+4+1) gives P = 7, so
				' imp_mode is "07".
				If inst And 128 Then
				Else
					LO_TRA = False
				End If
				x_OFS = True
				If inst And 64 Then
				Else
					x_OFS = False
				End If

				P = 4
				If inst And 16 Then
				Else
					P = 0
				End If
				If inst And 4 Then
					P = P + 1
				End If
				If inst And 1 Then
					P = P + 2
				End If

				imp_mode = ELS4_FCT.str0(P, 2)

				If cbt <> inst Then
					xx = Build_tTyp2Einst(cbt)
					xzl = Build_tTyp2Einst(inst)
					E_str = LG(84) & ": " & xx & " -> " & xzl
				End If

				ee_hexstring = ELS4_FCT.hex0(1, 2)
				' The go time is scaled by MTRA_IDX and clamped to the range MTRA_IDX..250 so it
				' fits one byte.
				inst1 = ELS4_FCT.GetLeftNumeric(Selected_cb(cbGoTime), 6) * MTRA_IDX
				If inst1 < MTRA_IDX Then inst1 = MTRA_IDX
				If inst1 > 250 Then inst1 = 250
				warte_zeit = ELS4_FCT.hex0(inst1, 2)
				If x_OFS Then
					sendeimp_typ = "03"
				Else
					sendeimp_typ = "00"
				End If

				newC2Str = Selected_cb(cbGoTime) & ";" & Selected_cb(cbOutOfField)
				' Two empty selections give ";", which is treated as an empty setting so it
				' compares equal to an empty stored DX_C2.
				If newC2Str = ";" Then newC2Str = ""
				CopyC2 = Not (newC2Str = ar(DXC2_IDX))

				' Four bytes are written at address 57 in this order: constant 01, wait time,
				' send-impulse type, impulse mode.
				IDX = ee_hexstring & warte_zeit & sendeimp_typ & imp_mode
				E_LEN = 4

				E_ADDR = 57

			Case "20", "21", "22", "40", "41", "42", "49", "4B", "4D", "4F"
				'mt47
				MousePointer = DXS1_IDX
				cmdConfigTTyp2.Enabled = False
				cmd = "R°"
				' The five bytes written are the hex strings ar(2) and ar(4) joined.
				dalbevio.Set_EpromAddr(CByte(5), -1) '5 fuer 20, 21, 22
				dalbevio.Set_EpromHexBuf(ar(2) & ar(4))

				ret = Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), cmd, -1, 2, deviceX.IsProgramer, vdev)
				ELS4_FCT.pause(200)
				If ret Then
					MsgBox1(LG(1187), MsgBoxStyle.Information)

					' When DX_C1 has exactly SP_L_IDX characters, "xx" is appended and
					' Undef_PRO_AESKey32 is called with the extended value.
					If Len(ar(DXC1_IDX)) = SP_L_IDX Then
						ar(DXC1_IDX) = ar(DXC1_IDX) & "xx"
						Undef_PRO_AESKey32(device.DeviceNr, ar(DXC1_IDX))

					End If
				End If
				cmdConfigTTyp2.Enabled = True
				xSetFocus(cmdConfigTTyp2)
				MousePointer = CShort(0)
				Exit Sub
			Case Else
				' Unsupported device types only beep.
				BeepZ()
				Exit Sub
		End Select

		MousePointer = DXS1_IDX
		cmdConfigTTyp2.Enabled = False

		Buttons_Enable(False, True, True)

		' The database is updated only when the decimal config string changed, or, for type "16"
		' only, when DX_C2 changed. CopyC2 stays False for every other type.
		If ar(DXS1_IDX) <> CStr(inst) Or CopyC2 Then
			xstr = using1S("update # ", xtable)
			sUpdSql = "DX_S1=" & CStr(inst) & ","
			If CopyC2 Then
				E_str = ELS_4.AddByComma(E_str, LG(111)) & ": "
				E_str = E_str & using2S("# -> #", ar(DXC2_IDX), newC2Str)
				sUpdSql = sUpdSql & "DX_C2=" & DATABASE.EncloseOrNull(newC2Str) & ","
			End If
			sDellogMsg = DEVICE1.lesername20(device.DeviceNr, ar(5), ar(8), ar(2)) & " : "
			sDellogMsg = ELS_4.AddByComma(sDellogMsg, E_str)
			sUpdSql = sUpdSql & "letzteaenderung_am=now(*),"
			' Single quotes in the operator name are doubled so the name stays inside the SQL
			' string literal.
			sUpdSql = sUpdSql & using1S("letzteaenderung_von='#'", Replace(bediener, "'", "''"))
			dx = xstr & using2S("set # where devicenr=#", sUpdSql, CStr(ELS4_FCT.valI(txtEdit.Item(0).Text)))
			' If the update fails, the device write is skipped and control goes straight to the
			' cleanup at err_end.
			If (Not SQL_ExecUpdateStatement(TBL_LESER, "", sDellogMsg, dx, 0, ok, bediener, DeviceMandant, True)) Then GoTo err_end
			ar(DXS1_IDX) = CStr(inst)
			' The in-memory copies are updated only after the update succeeded, so they keep
			' matching the database.
			If device.DeviceTyp.Value = "16" Then ar(DXC2_IDX) = newC2Str
		End If


		If DEFAULT_ELS_VERSION Then
			elsline_online = ELSLINE_ONLINE2 And ActiveOnLoad And cbHandheld.SelectedIndex = 0
		Else
			elsline_online = ELSLINE_ONLINE2 And cbAK.SelectedIndex = 1
		End If

		' With the online line active, an online "CT" command replaces the direct EEPROM write,
		' and no success message is shown.
		If elsline_online Then
			If Send_OnlineCmd("CT", device.DeviceNr, 0, "null", True) Then ELS4_FCT.pause(1000)
		Else
			cmd = "B"
			dalbevio.Set_EpromAddr(E_LEN, E_ADDR)
			dalbevio.Set_EpromHexBuf(IDX)
			If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), cmd, -1, 0, deviceX.IsProgramer, vdev) Then GoTo err_end
			ret = True
			If device.DeviceTyp.Value = "16" Then
				E_ADDR = 73

				' The out-of-field time goes into a separate byte at address 73, clamped like the
				' go time.
				inst1 = ELS4_FCT.GetLeftNumeric(Selected_cb(cbOutOfField), 1) * MTRA_IDX
				If inst1 < MTRA_IDX Then inst1 = MTRA_IDX
				If inst1 > 250 Then inst1 = 250

				IDX = ELS4_FCT.hex0(inst1, 2)
				dalbevio.Set_EpromAddr(CByte(1), E_ADDR)
				dalbevio.Set_EpromHexBuf(IDX)

				If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), cmd, -1, 2, False, vdev) Then GoTo err_end

				'Leserreichweite KURZ
				If ButShortDistance Then
					' Reading-range setup sends "2", then the range byte through command "9", then
					' "1", with pauses in between.
					If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), "2", -1, 2, False, vdev) Then GoTo err_end
					ELS4_FCT.pause(400)
					dalbevio.Set_EpromAddr(CByte(1), -1)

					' CInt(True) is -1 in VB, so Abs turns it into 1. The byte is MTRA_IDX when
					' LO_TRA is set and 0 otherwise.
					IDX = ELS4_FCT.str0(Math.Abs(CInt(LO_TRA)) * MTRA_IDX, 2)
					dalbevio.Set_EpromHexBuf(IDX)
					ret = Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), "9", DXC4_IDX, 2, False, vdev)

					If Not ret Then
						If xLG_DB = 1 Then
							xstr = "Einstellen der Lese-Reichweite nicht möglich.!" & vbCrLf
							xstr = xstr & "(INFO: Einstellen der Lese-Reichweite wird momentan abgeschaltet.)"
						Else
							xstr = "Setting reading range failed.!" & vbCrLf
							xstr = xstr & "(INFO: Setting reading range will be momentary disabled.)"
						End If
						MsgBox1(xstr, MsgBoxStyle.Information)
						' After a failure the short-distance option is unchecked and disabled, and
						' ret stays False, which suppresses the final success message.
						chkShortDistance.CheckState = System.Windows.Forms.CheckState.Unchecked
						chkShortDistance.Enabled = False
					End If

					ELS4_FCT.pause(400)
					If Not Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), "1", -1, 2, False, vdev) Then GoTo err_end

				End If
			End If
			If ret Then MsgBox1(LG(790), MsgBoxStyle.Information)
		End If
' Reached on both success and failure; restores the buttons and the pointer.
err_end:
		Buttons_Enable(True, True, True)

		cmdConfigTTyp2.Enabled = True
		cmdOk.Enabled = True
		xSetFocus(cmdConfigTTyp2)
		MousePointer = CShort(0)
	End Sub


	Private Sub cmdConfZMLE_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdConfZMLE.Click

		' Refuses to run while another action is busy (pointer not 0) or when the device is none
		' of the OEM, ACM or ProBS kinds.
		If (MousePointer > 0) Or ((Not IsOemDevice) And (Not IsAcmDevice) And (Not IsProBSDevice)) Then BeepZ() : Exit Sub
		MousePointer = CShort(FTKL_IDX)


		If IsOemDevice Then
			conf_zmF.Tag = ""
			conf_zmF.Left = Me.Left + DXI4_IDX
			conf_zmF.Top = Me.Top + 36
			conf_zmF.Height = 395
			' The dialog's action buttons are enabled only when cbAK is at index 1 and the demo
			' version is not running.
			conf_zmF.cmdZM.Enabled = (cbAK.ListIndex = 1) And (Not DEMO_VERSION)

			conf_zmF.ShowDialog()
			ELS4_FCT.DoEvents(False)
			conf_zmF.Unload()
		ElseIf IsAcmDevice Then
			conf_leF.Tag = ""
			conf_leF.cmdLE.Enabled = (cbAK.SelectedIndex = 1) And (Not DEMO_VERSION)
			conf_leF.cmdProg.Enabled = (cbAK.SelectedIndex = 1) And (Not DEMO_VERSION)

			conf_leF.ShowDialog()
			ELS4_FCT.DoEvents(False)
			conf_leF.Unload()
		ElseIf IsProBSDevice Then
			conf_le2F.Tag = ""
			conf_le2F.ShowDialog()
			ELS4_FCT.DoEvents(False)
			conf_le2F.Unload()
		End If
		MousePointer = 0


	End Sub


	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		' During a transfer, Escape requests a cancel and keeps the form open. Switching the
		' pointer to FTKL_IDX makes any further Escape only beep.
		If MousePointer = DXS1_IDX Then
			MousePointer = FTKL_IDX 'damit Form erhalten bleibt
			DC.DC_CancelRequest = True
			CancelRequest = True

			Me.DialogResult = System.Windows.Forms.DialogResult.None
			Exit Sub
		ElseIf MousePointer = FTKL_IDX Then
			BeepZ()

			Me.DialogResult = System.Windows.Forms.DialogResult.None
			Exit Sub
		End If

		' A normal cancel remembers the current tab and marks the form as cancelled before closing
		' it.
		LastTabIndex = TabX.SelectedIndex
		Me.Tag = "cancel"
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

	End Sub

	Private Sub TestModeOff(ByVal xdev As CONSTS.DeviceType,
							ByVal BUT_NotInitialized As Boolean,
							ByRef BUT_LastDialog As Boolean,
							ByRef ok As Boolean)
		Dim vdev As String
		Dim isProg As Boolean
		vdev = ""
		isProg = False
		ok = True
		' Sends "1" only when the last dialog flag is set, and then only if the device is
		' uninitialized or not type "0E". ok stays True when nothing is sent.
		If BUT_LastDialog AndAlso (BUT_NotInitialized Or xdev.DeviceTyp.Value <> "0E") Then
			ok = DC.Send_DalbeVio(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, "1", -1, 2, isProg, vdev)
			' The flag is cleared only after a successful send, so a failed attempt can be
			' repeated later.
			BUT_LastDialog = Not ok
		End If
	End Sub

	Private Sub cmdTrsProg_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTrsProg.Click
		Dim EnAK As Boolean
		If MousePointer <> 0 Then Exit Sub
		MousePointer = CShort(FTKL_IDX)
		Application.DoEvents()

		Buttons_Enable(False, True, True)
		' cbAK's previous enabled state is saved so it is restored exactly, instead of being
		' forced on afterwards.
		EnAK = cbAK.Enabled
		cbAK.Enabled = False

		' The three validity checks run before HitagSTrsProg so the programming uses the checked
		' dates.
		Check_StammGueltigVon()
		Check_StammGueltigBis()
		Check_StammGueltigX()
		HitagSTrsProg(device.DeviceNr)

		cbAK.Enabled = EnAK

		Buttons_Enable(True, True, True)

		xSetFocus(cmdTrsProg)
		MousePointer = 0
	End Sub
End Class
