' Lets the user pick an SPS configuration file for one of several device types, checks that its
' size is exactly right, reads the whole file into a byte array, and maps that array onto a
' structure for that device type. The structure's fields go into the shared insSPS array, most
' texts being right-trimmed and passed through CheckSql. A matching Insert_SPS_Config_* function
' then takes insSPS with SPS_ConfigNr and, for most types, the EEPROM text after Remove0.
' DeviceTyp selects the file extension, the expected size, the structure and the insert routine,
' so these four must stay in step. Every early exit returns False; otherwise the result is
' whatever the insert routine returns.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module SPS1

	' Laden der SPS-Konfiguration.
    Public Function Load_SPS_Config_deviceF(ByVal DeviceTyp As String, ByRef SPS_ConfigNr As Integer, ByRef filename As String) As Boolean ' 10.12.13
		
		Dim xx As String
		Dim retL As Boolean
		Dim buf As String
		Dim ret As Boolean
		Dim Dlg As DialogResult
		Dim FL As Integer
		Dim ik As Integer
		Dim devIdx As Integer
		Dim a() As Byte
		' Assigning to a FixedLengthString pads or truncates the text to DESCLEN characters, so
		' each half of a split description always takes exactly that width.
		Dim ex As VB6.FixedLengthString
		
		Dim xConfigT As SPS_ConfigType
		' All five structures are initialised up front, whichever one the device type will use.
		xConfigT.Initialize()
		Dim aConfigT As SPS_ConfigType_ACM1
		Dim aConfigV As SPS_ConfigType_ACM2
		Dim aConfigU As SPS_ConfigType_ACM3
		Dim oConfigT As SPS_ConfigType_OEM
		
		Dim aXX As Boolean
		Dim oXX As Boolean
		Dim xXX As Boolean
		Dim tkXX As Boolean
		Dim MFS5 As Boolean
		
		oConfigT.Initialize()
		aConfigT.Initialize()
		aConfigV.Initialize()
		aConfigU.Initialize()
		
		' At most one flag is True for a given code. The oXX code takes every final Else branch:
		' the .sps extension, 1374 bytes, xConfigT and Insert_SPS_Config_MFS. aXX is decoded with
		' the OEM layout.
		oXX = DeviceTyp = "12" ' OEM
		aXX = DeviceTyp = "15" ' ACM K3-PB-SPS
		MFS5 = DeviceTyp = "32" ' ACM K3-MFS
		
		xXX = DeviceTyp = "34" ' ACM K3-MFS-PB-SPS(V2)
		
		Select Case DeviceTyp
			' Four codes share the tkXX path, and all of them are stored under code "36" at the
			' end.
			Case "36", "3C", "3E", "3F" 'TK-SPS-V2
				tkXX = True
		End Select
		
		
		'----------
		
		If Not (oXX Or aXX Or MFS5 Or xXX Or tkXX) Then
			BeepX()
			Exit Function
		End If
		
		'----------------
		ex = New VB6.FixedLengthString(DESCLEN, " ")
		
		With DeviceF
			
			' Every later exit path sets the cursor back to Default.
			.Cursor = System.Windows.Forms.Cursors.WaitCursor
			.cDlg1Open.Title = LG(343)
			
			' The MFS5, xXX and tkXX types only use entry 1 or 2 of xLG_xx. For example, with
			' xLG_PG = 3 they take entry 2, while the other types take entry 3.
			If MFS5 Or xXX Or tkXX Then
				' die beiden werden dann wohl nicht koexistieren.
				If xLG_PG = 1 Then
					xx = LCase(xLG_xx(1)) ' DE
				Else
					xx = LCase(xLG_xx(2)) ' CH
				End If
			Else
				xx = LCase(xLG_xx(xLG_PG)) ' D/UKC/CH
			End If
			
            ' The lowercased prefix goes before the wildcard, so the first filter lists only files
            ' that start with it. For example, prefix "ab" with MFS5 gives "# (ab*.sp3)|ab*.sp3|#
            ' (*.*)|*.*".
            If aXX Then
                buf = "# (" & xx & "*.sp2)|" & xx & "*.sp2|# (*.*)|*.*"
            ElseIf MFS5 Then
                buf = "# (" & xx & "*.sp3)|" & xx & "*.sp3|# (*.*)|*.*"
            ElseIf xXX Then
                buf = "# (" & xx & "*.sp4)|" & xx & "*.sp4|# (*.*)|*.*"
            ElseIf tkXX Then
                buf = "# (" & xx & "*.sp5)|" & xx & "*.sp5|# (*.*)|*.*"
            Else
                buf = "# (" & xx & "*.sps)|" & xx & "*.sps|# (*.*)|*.*"
            End If
			
			.cDlg1Open.Filter = using2S(buf, LG(344), LG(345)) ' Files, All Files
			
			.cDlg1Open.FilterIndex = 1
			.cDlg1Open.ShowReadOnly = False
			
			.cDlg1Open.CheckFileExists = True
			.cDlg1Open.CheckPathExists = True
			.cDlg1Open.RestoreDirectory = False
			
			' LastUsedDir stays empty until a dialog has stored a folder, so the first dialog
			' starts in the application folder.
			If LastUsedDir = "" Then
				.cDlg1Open.InitialDirectory = AppDir0
			Else
				.cDlg1Open.InitialDirectory = LastUsedDir
			End If
			
			Dlg = .cDlg1Open.ShowDialog()
			DoEvents(False)
			
			' retL is True only for Cancel; any other dialog result is taken as a chosen file.
			retL = Dlg = Windows.Forms.DialogResult.Cancel
			
			' The chosen file's folder is saved for the next dialog (Mono's file dialog leaves the
			' current directory as it was) before the application directory is restored.
			LastUsedDir = Extract_Pathname(.cDlg1Open.FileName)
			' For a path with a drive letter, the drive is changed too, because ChDir alone does
			' not switch the current drive.
			If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0)
			ChDir(AppDir0)
			
			If retL Then
				
				.Cursor = System.Windows.Forms.Cursors.Default
				Exit Function
				
			Else
				
				filename = .cDlg1Open.FileName
				' This first open (mode 32, the Binary value of OpenMode) only measures the file
				' with LOF.
				FL = FreeFile
				FileOpen(FL, filename, 32, OpenAccess.Read, OpenShare.Shared)
				
			End If
			
			'-------------------
			ik = LOF(FL)
			FileClose(FL)

			' The size must match the type's layout exactly. For example, a 4841-byte file with
			' aXX sets ret to False, shows a message naming xDeviceTypen(21), and returns False
			' without reading any data.
			If aXX Then
				ret = ik = 4840
				devIdx = 21
			ElseIf MFS5 Then
				ret = ik = 5472
				devIdx = 50
			ElseIf xXX Then
				ret = ik = 5440
				devIdx = 52
			ElseIf tkXX Then
				ret = ik = 5450
				devIdx = 54
			Else
				ret = ik = 1374
				devIdx = 18
			End If

			If Not ret Then
				buf = using1S(LG(346), filename)

				buf = buf & vbCrLf & " -> " & xDeviceTypen(devIdx)
				MsgBox1(buf, VB.MsgBoxStyle.Exclamation, "")

				.Cursor = System.Windows.Forms.Cursors.Default
				Exit Function
				' ===================================
			End If

			' insSPS is re-created with indices 0 to 22 on each call. Index 0 is not filled here,
			' and which other slots are filled depends on the branch.
			ReDim insSPS(22)

			FL = FreeFile

			' die programmierte reclen stimmt genau -> Crash! 10.12.13
			FileOpen(FL, filename, OpenMode.Random, OpenAccess.Read, OpenShare.Shared, ik)

			ReDim a(ik - 1)

			If aXX Then

				'    Get statt FileGet, wg. EasyLang
				Call FileGet_bArray(FL, a)
				oConfigT.FillStructure(a)

				FileClose(FL)

				With oConfigT
					insSPS(1) = CheckSql(RTrim(.Beschreibung.Value), False)
					' Both halves of the description pass through ex, so the second half always
					' starts DESCLEN characters in, and only trailing spaces of the joined text
					' are trimmed. For example, with a width of 4, "ab" and "cd" become "ab  cd".
					ex.Value = .E_Beschreibung(0).Value
					xx = ex.Value
					ex.Value = .E_Beschreibung(1).Value
					xx = xx & ex.Value
					insSPS(2) = CheckSql(RTrim(xx), False)

					ex.Value = .A_Beschreibung(0).Value
					xx = ex.Value
					ex.Value = .A_Beschreibung(1).Value
					xx = xx & ex.Value
					insSPS(3) = CheckSql(RTrim(xx), False)

					' The EEPROM text is accepted only if fixed substrings at set 1-based Mid
					' positions equal the expected values. The chain stops at the first mismatch
					' and leaves ret False.
					ret = Mid(.EepData.Value, 1, 4) = "6020"
					If ret Then
						ret = Mid(.EepData.Value, 9, 4) = "341F"
						If Not ret Then
							ret = Mid(.EepData.Value, 9, 4) = "3400"
						End If
					End If
					If ret Then
						ret = Mid(.EepData.Value, SPS_ZZ_OFS_MFS, 2) = "20"
					End If
					If ret Then
						ret = Mid(.EepData.Value, SPS_ZZ_OFS_MFS, 2) = "20"
					End If
					If ret Then
						ret = Mid(.EepData.Value, 23, 4) = "4200"
					End If
					If ret Then
						ret = Mid(.EepData.Value, 31, 4) = "4201"
					End If
					If ret Then
						ret = Mid(.EepData.Value, 39, 4) = "4202"
					End If
					If ret Then
						ret = Mid(.EepData.Value, 47, 4) = "4203"
					End If

					' After a mismatch the message is shown and control falls through to the
					' cleanup, so the function returns False.
					If Not ret Then
						MsgBox1(using1S(LG(346), filename), VB.MsgBoxStyle.Exclamation, "")
					Else
						' Each value joins two 2-character pieces, the piece at the fixed position
						' first and the one at the SPS_Zn_OFS_OEM offset second, before valHexStrI
						' converts it. For example, "12" and "34" become "1234".
						xx = Mid(.EepData.Value, 11, 2)
						insSPS(4) = valHexStrI(xx)
						xx = Mid(.EepData.Value, 29, 2) & Mid(.EepData.Value, SPS_Z1_OFS_OEM, 2)
						insSPS(5) = valHexStrI(xx)
						xx = Mid(.EepData.Value, 37, 2) & Mid(.EepData.Value, SPS_Z2_OFS_OEM, 2)
						insSPS(6) = valHexStrI(xx)
						xx = Mid(.EepData.Value, 45, 2) & Mid(.EepData.Value, SPS_Z3_OFS_OEM, 2)
						insSPS(7) = valHexStrI(xx)
						xx = Mid(.EepData.Value, 53, 2) & Mid(.EepData.Value, SPS_Z4_OFS_OEM, 2)
						insSPS(8) = valHexStrI(xx)

						insSPS(10) = .Z_Edit_Ok(0)
						insSPS(11) = .Z_Edit_Ok(1)
						insSPS(12) = .Z_Edit_Ok(2)
						insSPS(13) = .Z_Edit_Ok(3)

						insSPS(14) = CheckSql(RTrim(.Z_Beschreibung(0).Value), False)
						insSPS(15) = CheckSql(RTrim(.Z_Beschreibung(1).Value), False)
						insSPS(16) = CheckSql(RTrim(.Z_Beschreibung(2).Value), False)
						insSPS(17) = CheckSql(RTrim(.Z_Beschreibung(3).Value), False)

						insSPS(18) = valHexStrI(.ZM_Eingaenge.Value)
						insSPS(19) = valHexStrI(.ZM_Ausgaenge.Value)

						insSPS(20) = valHexStrI(.SPS_I1.Value)
						insSPS(21) = valHexStrI(.SPS_I2.Value)

						' Remove0 is applied to the raw EEPROM text before it goes to
						' Insert_SPS_Config_OEM with SPS_ConfigNr.
						xx = Remove0(.EepData.Value)
						Load_SPS_Config_deviceF = Insert_SPS_Config_OEM(SPS_ConfigNr, xx)
					End If
				End With 'oConfigT

			ElseIf MFS5 Then

				' MFS5 uses the ACM1 layout and is stored under code "32". Slot 5 is left empty.
				Call FileGet_bArray(FL, a)
				aConfigT.FillStructure(a)

				FileClose(FL)


				With aConfigT

					insSPS(1) = CheckSql(RTrim(.Beschreibung.Value), False)
					ex.Value = .E_Beschreibung(0).Value
					xx = ex.Value
					ex.Value = .E_Beschreibung(1).Value
					xx = xx & ex.Value
					insSPS(2) = CheckSql(RTrim(xx), False)
					ex.Value = .A_Beschreibung.Value
					xx = ex.Value
					insSPS(3) = CheckSql(RTrim(xx), False)
					insSPS(4) = .Z66.Value
					insSPS(5) = "" '.Config

					insSPS(6) = .Z_Edit(0)
					insSPS(7) = .Z_Edit(1)
					insSPS(8) = .Z_Edit(2)
					insSPS(9) = .Z_Edit(3)

					insSPS(10) = CheckSql(RTrim(.Z_Beschreibung(0).Value), False)
					insSPS(11) = CheckSql(RTrim(.Z_Beschreibung(1).Value), False)
					insSPS(12) = CheckSql(RTrim(.Z_Beschreibung(2).Value), False)
					insSPS(13) = CheckSql(RTrim(.Z_Beschreibung(3).Value), False)

					xx = .ExternalReaders.Value
					insSPS(14) = valHexStrB(xx)

					insSPS(15) = valHexStrI16(.SPS_S1.Value)
					insSPS(16) = valHexStrI16(.SPS_S2.Value)

					insSPS(17) = valHexStrI(.SPS_I1.Value)
					insSPS(18) = valHexStrI(.SPS_I2.Value)

					insSPS(19) = CheckSql(RTrim(.SPS_C1.Value), False)
					insSPS(20) = CheckSql(RTrim(.SPS_C2.Value), False)
					insSPS(21) = CheckSql(RTrim(.SPS_C3.Value), False)
					insSPS(22) = CheckSql(RTrim(.SPS_C4.Value), False)

					xx = Remove0(.EepData.Value)
				End With 'aConfigT

				Load_SPS_Config_deviceF = Insert_SPS_Config_ACM("32", SPS_ConfigNr, xx)

			ElseIf xXX Then

				' xXX fills the same slots as MFS5, but with the ACM2 layout, its Z34 field in
				' slot 4, and code "34".
				Call FileGet_bArray(FL, a)
				aConfigV.FillStructure(a)

				FileClose(FL)


				With aConfigV

					insSPS(1) = CheckSql(RTrim(.Beschreibung.Value), False)
					ex.Value = .E_Beschreibung(0).Value
					xx = ex.Value
					ex.Value = .E_Beschreibung(1).Value
					xx = xx & ex.Value
					insSPS(2) = CheckSql(RTrim(xx), False)
					ex.Value = .A_Beschreibung.Value
					xx = ex.Value
					insSPS(3) = CheckSql(RTrim(xx), False)
					insSPS(4) = .Z34.Value ' comp?, odd, dem, desym1, desym2
					insSPS(5) = "" '.Config

					insSPS(6) = .Z_Edit(0)
					insSPS(7) = .Z_Edit(1)
					insSPS(8) = .Z_Edit(2)
					insSPS(9) = .Z_Edit(3)

					insSPS(10) = CheckSql(RTrim(.Z_Beschreibung(0).Value), False)
					insSPS(11) = CheckSql(RTrim(.Z_Beschreibung(1).Value), False)
					insSPS(12) = CheckSql(RTrim(.Z_Beschreibung(2).Value), False)
					insSPS(13) = CheckSql(RTrim(.Z_Beschreibung(3).Value), False)

					xx = .ExternalReaders.Value
					insSPS(14) = valHexStrB(xx)

					insSPS(15) = valHexStrI16(.SPS_S1.Value)
					insSPS(16) = valHexStrI16(.SPS_S2.Value)

					insSPS(17) = valHexStrI(.SPS_I1.Value)
					insSPS(18) = valHexStrI(.SPS_I2.Value)

					insSPS(19) = CheckSql(RTrim(.SPS_C1.Value), False)
					insSPS(20) = CheckSql(RTrim(.SPS_C2.Value), False)
					insSPS(21) = CheckSql(RTrim(.SPS_C3.Value), False)
					insSPS(22) = CheckSql(RTrim(.SPS_C4.Value), False)

					xx = Remove0(.EepData.Value)
				End With 'aConfigV

				Load_SPS_Config_deviceF = Insert_SPS_Config_ACM("34", SPS_ConfigNr, xx)

			ElseIf tkXX Then

				' TK-SPS-V2 mit 8 Eingängen
				Call FileGet_bArray(FL, a)
				' tkXX uses the ACM3 layout with the same slot mapping as xXX.
				aConfigU.FillStructure(a)

				FileClose(FL)


				With aConfigU

					insSPS(1) = CheckSql(RTrim(.Beschreibung.Value), False)
					ex.Value = .E_Beschreibung(0).Value
					xx = ex.Value
					ex.Value = .E_Beschreibung(1).Value
					xx = xx & ex.Value
					insSPS(2) = CheckSql(RTrim(xx), False)
					ex.Value = .A_Beschreibung.Value
					xx = ex.Value
					insSPS(3) = CheckSql(RTrim(xx), False)
					insSPS(4) = .Z34.Value ' comp?, odd, dem, desym1, desym2
					insSPS(5) = "" '.Config

					insSPS(6) = .Z_Edit(0)
					insSPS(7) = .Z_Edit(1)
					insSPS(8) = .Z_Edit(2)
					insSPS(9) = .Z_Edit(3)

					insSPS(10) = CheckSql(RTrim(.Z_Beschreibung(0).Value), False)
					insSPS(11) = CheckSql(RTrim(.Z_Beschreibung(1).Value), False)
					insSPS(12) = CheckSql(RTrim(.Z_Beschreibung(2).Value), False)
					insSPS(13) = CheckSql(RTrim(.Z_Beschreibung(3).Value), False)

					xx = .ExternalReaders.Value
					insSPS(14) = valHexStrB(xx)

					insSPS(15) = valHexStrI16(.SPS_S1.Value)
					insSPS(16) = valHexStrI16(.SPS_S2.Value)

					insSPS(17) = valHexStrI(.SPS_I1.Value)
					insSPS(18) = valHexStrI(.SPS_I2.Value)

					insSPS(19) = CheckSql(RTrim(.SPS_C1.Value), False)
					insSPS(20) = CheckSql(RTrim(.SPS_C2.Value), False)
					insSPS(21) = CheckSql(RTrim(.SPS_C3.Value), False)
					insSPS(22) = CheckSql(RTrim(.SPS_C4.Value), False)

				End With 'aConfigU

				' A configuration whose slot 16, taken from SPS_S2, equals "-1" is refused while
				' PRO_TRSMODE_INTELLIGENT is set. The message names the description in slot 1, and
				' the function returns False before Remove0, the insert and the Erase calls run.
				If insSPS(16) = "-1" AndAlso PRO_TRSMODE_INTELLIGENT Then
					buf = using1S(LG(1526), insSPS(1))
					MsgBox(buf, MsgBoxStyle.Exclamation)
					.Cursor = System.Windows.Forms.Cursors.Default
					Exit Function
				End If

				xx = Remove0(aConfigU.EepData.Value)
				Load_SPS_Config_deviceF = Insert_SPS_Config_ACM("36", SPS_ConfigNr, xx)

			Else

				' The remaining type uses SPS_ConfigType, whose nested desc and Eprom parts fill
				' all 22 slots: texts in 1-9 and 19-22, EPROM values in 10-14 and enable flags in
				' 15-18. Besides insSPS, Insert_SPS_Config_MFS receives only SPS_ConfigNr.
				Call FileGet_bArray(FL, a)
				xConfigT.FillStructure(a)

				FileClose(FL)

				With xConfigT

					insSPS(1) = CheckSql(RTrim(.desc.desc.Value), False)

					insSPS(2) = CheckSql(RTrim(.desc.E1_desc.Value), False)
					insSPS(3) = CheckSql(RTrim(.desc.E2_desc.Value), False)
					insSPS(4) = CheckSql(RTrim(.desc.E3_desc.Value), False)
					insSPS(5) = CheckSql(RTrim(.desc.E4_desc.Value), False)
					insSPS(6) = CheckSql(RTrim(.desc.A1_desc.Value), False)
					insSPS(7) = CheckSql(RTrim(.desc.A2_desc.Value), False)
					insSPS(8) = CheckSql(RTrim(.desc.A3_desc.Value), False)
					insSPS(9) = CheckSql(RTrim(.desc.A4_desc.Value), False)


					insSPS(10) = .Eprom.data_VZ.Value
					insSPS(11) = .Eprom.data_U.Value
					insSPS(12) = .Eprom.inv_U.Value
					insSPS(13) = .Eprom.data_O.Value
					insSPS(14) = .Eprom.inv_O.Value


					insSPS(15) = .desc.Z1_enabled
					insSPS(16) = .desc.Z2_enabled
					insSPS(17) = .desc.Z3_enabled
					insSPS(18) = .desc.Z4_enabled

					insSPS(19) = CheckSql(RTrim(.desc.Z1_desc.Value), False)
					insSPS(20) = CheckSql(RTrim(.desc.Z2_desc.Value), False)
					insSPS(21) = CheckSql(RTrim(.desc.Z3_desc.Value), False)
					insSPS(22) = CheckSql(RTrim(.desc.Z4_desc.Value), False)

					Load_SPS_Config_deviceF = Insert_SPS_Config_MFS(SPS_ConfigNr)

				End With 'xConfigT
			End If
			' a and insSPS are released once the insert routine has used insSPS; the next call
			' re-creates insSPS with ReDim.
			Erase a
			Erase insSPS


			.Cursor = System.Windows.Forms.Cursors.Default
			
		End With 'DeviceF
		
	End Function
End Module
