' Lets the user choose which devices to program and then opens the programming options dialog. If
' a device number is passed in, the per-family counters are set from that type alone. Otherwise
' active devices are read from VDevices into a multi-select list, each with an icon chosen by its
' type, and the chosen items are sorted into the personal group (types 04–09) or counted per
' device family. A selection that mixes families is rejected and the list is shown again through
' NextPart. In online mode a PR command is sent at once for each non-personal device. The
' surviving counts go to progselF.SelectProgOptions, and DevNrX goes to Execute_ProgdevX.
Option Strict Off
Option Explicit On

Partial Module DEVICE1
	
	Public Sub Execute_Progdev(Optional ByVal DeviceNrX As String = "", Optional ByVal DeviceTypX As String = "", Optional ByVal DeviceDescX As String = "")
		
		Dim ErrX As Boolean
		Dim BdeX As Boolean
		Dim DevAnzX As Integer
		Dim k1 As Integer
		Dim ImageX As Integer
		Dim ReadFlagX As Boolean
		Dim ManDevX As Integer
		Dim RowCountX As Integer
		Dim DevNrDomAM As Integer
		Dim DevNrXBUT As Integer
		Dim DevNrXV As Integer
		Dim DevNrXO As Integer
		Dim DevNrELS4FU As Integer
		Dim DeletedX As Boolean
		Dim DevNameX As String
		Dim intX As Integer
		Dim DlgX As DialogResult
		Dim BdeX2 As Boolean
		Dim DatumX, datCurr As Double
		Dim MandantX As Integer
		Dim SelIdxX As Integer
		Dim i As Integer
		Dim UseAreaX, UseZeitX, UseObjX As Boolean
		Dim ItemX As ListViewItem
		Dim int1X, int2X As Integer
		Dim DevNrXL As Integer
		Dim OKx As Boolean
		Dim DevNrXPENT As Integer
		Dim Satz1(,) As String
		Dim DevKatPERS, BoolX As Boolean
		Dim DevNrXP As Integer
		Dim DevNrX, FelderX, DevNr0, OrderX, TabelleX As String
		Dim DevTypX As String = ""
		Dim PersTypX As String = ""
		Dim WhereX, DevListX As String
		
		' Direct call with a known device. ManDevX starts at 1 and is cleared only for the
		' personal types 04–09, which instead count as one personal device (DevAnzX = 1). BdeX is
		' set for 08/09 and for the family types, but not for type 12.
		If DeviceNrX <> "" Then
			DevNrX = DeviceNrX
			DevTypX = DeviceTypX
			DevNameX = DeviceDescX
			ManDevX = 1
			Select Case DevTypX
				Case "04", "05", "06", "07", "08", "09"
					BdeX = (DevTypX = "08") Or (DevTypX = "09")
					DevAnzX = 1
					ManDevX = 0
				Case "12"
					DevNrXV = 1
				Case "15", "32", "34", "36", "3C", "3E", "3F"
					BdeX = True
					DevNrXO = 1
				Case "16"
					BdeX = True
					DevNrXBUT = 1
				Case "20", "21", "22"
					BdeX = True
					DevNrELS4FU = 1
				Case "40", "41", "42", "49", "4B", "4D", "4F"
					BdeX = True
					DevNrELS4FU = 1
				Case Else
					ManDevX = 1
			End Select
		Else 
			
			TabelleX = "quadalin.Devices"
			' The Devices row count only sizes the array. The read below goes to VDevices and
			' filters on status and type.
			int2X = Get_Count(TabelleX, "", 1, ErrX)
			If ErrX Then
				Exit Sub
			End If
			
			int1X = 7
			
			' Rows and columns are used from index 1. Column n holds the nth field in FelderX: 1
			' DeviceNr, 2 DeviceTyp, 3 DT_Beschreibung, 4 LeserNr, 5 Beschreibung, 6 MandantNr, 7
			' Max_Transponder.
			ReDim Satz1(int2X, int1X)
			
			TabelleX = "quadalin.VDevices"
			FelderX = "DeviceNr,DeviceTyp,DT_Beschreibung,LeserNr,Beschreibung,MandantNr,Max_Transponder"
			' using1S puts the quoted list in place of the #, so these types never reach the list.
			WhereX = using1S("where status=1 and not (DeviceTyp in (#))", "'0E','31','33','35','3B','3D'")
			OrderX = "order by DeviceTyp,Beschreibung,LeserNr,DeviceNr"
			CheckMandant = True
			OKx = ReadXRowsXFields(TabelleX, FelderX, WhereX, OrderX, int1X, int2X, Satz1, 100, RowCountX, ReadFlagX, 0, 0)
			If Not OKx Then
				Satz1 = Nothing
				Exit Sub
			End If
			
			With selectF
				
				.Text = LG(322)
				.lblSelect.Text = LG(323)
				.lvSelect.Clear(True)
				.lvSelect.ColumnHeaders.Add(LG(255), CPixelsX(1885))
				.lvSelect.ColumnHeaders.Add(LG(256), CPixelsX(1885))
				.lvSelect.ColumnHeaders.Add(LG(169), CPixelsX(750), System.Windows.Forms.HorizontalAlignment.Center)
				.lvSelect.ColumnHeaders.Add(leser, CPixelsX(MaxI(1200, LeserNrLen * 105)), System.Windows.Forms.HorizontalAlignment.Center)
				.lvSelect.MultiSelect = True
				.lvSelect.FitColumnWidth1(1, 1885)
				
			End With 
			
			If RowCountX = 0 Then
				DevListX = LG(312)
				MsgBox1(DevListX, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "")
				Satz1 = Nothing
				Exit Sub
			End If
			
			int2X = RowCountX
			For i = 1 To int2X
				DevTypX = Satz1(i, 2)
				DevNrX = Satz1(i, 1)
				DevNameX = Satz1(i, 5)
				' Item key layout is "D-" plus the two-character type, "-", then the number. For
				' type "12" and number "345" this gives "D-12-345". The selection loops below read
				' the item Name with Mid(…,3,2) to get "12" and Mid(…,6) to get "345", so both
				' depend on this layout.
				DevNr0 = using2S("D-#-#", DevTypX, DevNrX)
				OKx = True
				Select Case DevTypX
					Case "04", "05", "06", "07"
						ImageX = 4
					Case "08", "09"
						ImageX = 18
					Case "0A", "0B"
						ImageX = 7
					Case "11"
						ImageX = 3
					Case "12"
						ImageX = 6
					Case "13"
						ImageX = 10
					Case "14"
						ImageX = 11
					Case "15"
						ImageX = 17
					Case "16"
						ImageX = 19
					Case "18"
						ImageX = 24
					Case "20", "21", "22"
						ImageX = 35
					Case "32", "34", "36", "3C", "3E"
						ImageX = 30
					Case "3F"
						ImageX = 34
					Case "40", "41", "42", "49", "4B", "4D", "4F"
						ImageX = 33
					Case Else
						' Rows whose type is not listed above get no list entry.
						OKx = False
				End Select
				
				If OKx Then
					ItemX = selectF.lvSelect.ListItems.Add(DevNr0, DevNameX, ImageX)
					Satz1(i, 3) = Check_XL(DevTypX, Satz1(i, 3), Satz1(i, 7))
					ItemX.SubItems.Add(Satz1(i, 3))
					ItemX.SubItems.Add(DevNrX)
					ItemX.SubItems.Add(Satz1(i, 4))
				End If
				
			Next i
			
			Satz1 = Nothing
			
			' A single personal device of types 04–07 (icon 4) is selected automatically and the
			' dialog is skipped, unless ShowMandant is set. With one row, ImageX still holds that
			' row's icon.
			If RowCountX = 1 Then
				If ImageX = 4 Then
					If Not ShowMandant Then
						selectF.lvSelect.ListItems.Item(0).Selected = True
						GoTo continue_
					End If
				End If
			End If
			
' Every rejected selection below jumps back here, so the same list is shown again. lvX is emptied
' because the selection loop refills it with the 0A/0B devices.
NextPart: 
			If selectF.lvX.ListItems.Count > 0 Then
				selectF.lvX.Clear(False)
			End If
			selectF.Width = CPixelsX(8400)
			
			CenterForm(selectF, Nothing)
			selectF.HelpContextID = 6110
			DlgX = selectF.ShowDialog()
			
			DoEvents(False)
			
			If DlgX <> System.Windows.Forms.DialogResult.OK Then
				Exit Sub
			End If
			
continue_: 
			
			' These counters are reset after each pass through the dialog, so values from a
			' rejected selection do not carry over.
			DevAnzX = 0
			DevNrXL = 0
			ManDevX = 0
			BdeX = False
			BdeX2 = False
			
			DevNrX = ""
			DevNameX = ""
			
			DevNrXV = 0
			DevNrXP = 0
			DevNrXO = 0
			DevNrXBUT = 0
			DevNrXPENT = 0
			DevNrDomAM = 0
			DevNrELS4FU = 0
			
			With selectF.lvSelect
				
				' Online mode first asks for confirmation, naming up to three non-personal
				' devices. For five selected items the text becomes "A, B, C, .....". Any answer
				' other than Yes ends the procedure.
				If ELSLINE_ONLINE2 Then
					
					For i = 0 To .ListItems.Count - 1
						
						If .ListItems.Item(i).Selected Then
							
							DevTypX = Mid(.ListItems.Item(i).Name, 3, 2)
							
							Select Case DevTypX
								Case "04", "05", "06", "07", "08", "09" 'Personal
								Case Else
									incrI(ManDevX, 1)
									Select Case ManDevX
										Case 1
											DevNrX = .ListItems.Item(i).Text
										Case 2, 3
											DevNrX = DevNrX & ", " & .ListItems.Item(i).Text
										Case 4
											DevNrX = DevNrX & ", ....."
									End Select
							End Select
							
						End If 
					Next i
					
					If ManDevX > 0 Then
						DevListX = using1S(LG(1294), DevNrX)
						If MsgBox1(DevListX, MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
							Exit Sub
						End If
						DevNrX = ""
						ManDevX = 0
					End If
					
				End If
				
				' Personal items record their number and name and raise DevAnzX. If several are
				' chosen, the last one wins, but the check below rejects that case anyway. All
				' other items go to Continue_2.
				For i = 0 To .ListItems.Count - 1
					
					If .ListItems.Item(i).Selected Then
						
						DevTypX = Mid(.ListItems.Item(i).Name, 3, 2)
						
						Select Case DevTypX
							Case "04", "05", "06", "07", "08", "09" 'Personal
							Case Else
								GoTo Continue_2
						End Select
						
						DevNrX = Mid(.ListItems.Item(i).Name, 6)
						PersTypX = DevTypX
						DevNameX = "<" & .ListItems.Item(i).Text & ">"
						DevAnzX = DevAnzX + 1
						
						Continue For
						
Continue_2: 
						
						If ELSLINE_ONLINE2 Then
							
							' Online devices get their PR command immediately and are not counted
							' in ManDevX. BdeX2 marks that a commit is still needed.
							Send_OnlineCmd("PR", valI(Mid(.ListItems.Item(i).Name, 6)), 0, "null", False, 0, False)
							BdeX2 = True
							
						Else
							
							' Offline, 0A/0B devices are collected in lvX as numbers formatted by
							' str0 to width 8 and counted in DevNrXL. All other devices are
							' appended to DevNrX as a comma-separated list.
							Select Case DevTypX
								Case "0A", "0B"
									intX = valI(Mid(.ListItems.Item(i).Name, 6))
									DevNr0 = str0(intX, 8)
									ItemX = selectF.lvX.ListItems.Add(DevNr0)
									incrI(DevNrXL, 1)
								Case Else
									If DevNrX <> "" Then
										DevNrX = DevNrX & ","
									End If
									DevNrX = DevNrX & Mid(.ListItems.Item(i).Name, 6)
							End Select
							
							' ManDevX counts every non-personal device, including 0A/0B. Those are
							' subtracted again before the family checks.
							incrI(ManDevX, 1)
							
							Select Case DevTypX
								Case "12"
									incrI(DevNrXV, 1)
								Case "14"
									incrI(DevNrXP, 1)
								Case "15"
									BdeX = True
									incrI(DevNrXO, 1)
								Case "16"
									BdeX = True
									incrI(DevNrXBUT, 1)
								Case "18"
									incrI(DevNrXPENT, 1)
								Case "20", "21", "22"
									BdeX = True
									incrI(DevNrELS4FU, 1)
								Case "32", "34", "36", "3C", "3E", "3F"
									BdeX = True
									incrI(DevNrDomAM, 1)
								Case "40", "41", "42", "49", "4B", "4D", "4F"
									BdeX = True
									incrI(DevNrELS4FU, 1)
							End Select
							
							' The caption grows while the combined length stays under 48.
							' Otherwise ", <...>" is added while the caption is under 44. For
							' example, a 40-character caption plus a 10-character name gives 50,
							' so it becomes 40 + 7 = 47. After that, nothing longer can be added.
							DevListX = .ListItems.Item(i).Text
							If DevNameX = "" Then
								DevNameX = "<" & DevListX & ">"
							ElseIf Len(DevNameX & DevListX) < 48 Then 
								DevNameX = DevNameX & ", " & "<" & DevListX & ">"
							ElseIf Len(DevNameX) < 44 Then 
								DevNameX = DevNameX & ", <...>"
							End If
							
						End If
						
					End If
					
				Next i
				
			End With
			
			' If the commit fails, the sent commands are rolled back and the procedure ends. If no
			' personal device was selected, nothing remains to program after a one-second pause.
			If BdeX2 Then 'Online
				If DATABASE.Commit Then
				Else
					DATABASE.Rollback()
					Exit Sub
				End If
				If DevAnzX = 0 Then
					pause(1000)
					Exit Sub
				End If
			End If
			
			' A personal device must be chosen alone. Mixing it with other devices, or choosing
			' more than one personal device, brings the user back to the list. DevTypX is then
			' reset from PersTypX, because the loop left it at the type of the last item checked.
			If DevAnzX > 0 Then
				DevListX = ""
				If ManDevX > 0 Then
					DevListX = LG(324) 'Ausgewählte Geräte in verschiedenen Mandanten
				ElseIf DevAnzX > 1 Then 
					DevListX = LG(314)
				End If
				
				If DevListX <> "" Then
					DevListX = DevListX & vbCrLf & LG(315) 'Ausgewählte Geräte: Keine Programmierungen
					MsgBox1(DevListX, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
					GoTo NextPart
				End If
				DevTypX = PersTypX
				BdeX = (DevTypX = "08") Or (DevTypX = "09") 'Zeit -> Kommando pro Tr.leser
			End If
			
			' ManDevX now counts only the non-0A/0B devices. Each family check rejects a selection
			' in which ManDevX is greater than that family's count, meaning other types are mixed
			' in. For example, two type 14 devices plus one type 12 gives 3 > 2, so the selection
			' is rejected.
			decrI(ManDevX, DevNrXL)
			If DevNrXP > 0 Then
				If ManDevX > DevNrXP Then
					DevTypX = "ELS-V"
					DevListX = using1S(LG(1064), DevTypX)
					DevListX = DevListX & vbCrLf & LG(315) 'Ausgewählte Geräte: Keine Programmierungen
					MsgBox1(DevListX, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
					GoTo NextPart
				End If
			End If
			If DevNrXO > 0 Then
				If ManDevX > DevNrXO Then
					DevTypX = "ELS-P"
					DevListX = using1S(LG(1064), DevTypX)
					DevListX = DevListX & vbCrLf & LG(315) 'Ausgewählte Geräte: Keine Programmierungen
					MsgBox1(DevListX, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
					GoTo NextPart
				End If
			End If
			
			If DevNrXBUT > 0 Then
				If ManDevX > DevNrXBUT Then
					DevTypX = "DOM butler"
					DevListX = using1S(LG(1064), DevTypX)
					DevListX = DevListX & vbCrLf & LG(315) 'Ausgewählte Geräte: Keine Programmierungen
					MsgBox1(DevListX, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
					GoTo NextPart
				ElseIf DevNrXBUT > 1 Then  'mehrere DOM
					DevTypX = "DOM butler"
					DevListX = using1S(LG(1063), DevTypX)
					DevListX = DevListX & vbCrLf & LG(315) 'Ausgewählte Geräte: Keine Programmierungen
					MsgBox1(DevListX, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
					GoTo NextPart
				End If
			End If
			
			If DevNrXPENT > 0 Then
				If ManDevX > DevNrXPENT Then
					DevTypX = "Pentagon"
					DevListX = using1S(LG(1064), DevTypX)
					DevListX = DevListX & vbCrLf & LG(315) 'Ausgewählte Geräte: Keine Programmierungen
					MsgBox1(DevListX, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
					GoTo NextPart
				End If
			End If
			
			If DevNrDomAM > 0 Then
				If ManDevX > DevNrDomAM Then
					DevTypX = "DOM AccessManager"
					DevListX = using1S(LG(1064), DevTypX)
					DevListX = DevListX & vbCrLf & LG(315) 'Ausgewählte Geräte: Keine Programmierungen
					MsgBox1(DevListX, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
					GoTo NextPart
				End If
			End If
			
			' Types 20–22 and 40–4F must be the only device selected. The message lists column 3
			' of the selected items.
			If DevNrELS4FU > 0 Then
				If ManDevX > 1 Then
					DevNameX = selectF.lvSelect.SelectedItemsString(3, ",")
					DevListX = Format2(LG(322), DevNameX)
					DevListX = DevListX & vbCrLf & LG(315) 'Ausgewählte Geräte: Keine Programmierungen
					MsgBox1(DevListX, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
					GoTo NextPart
				End If
			End If
		End If
		
		' Both paths join here. BoolX and DevKatPERS decide whether checkboxes 3 and 4 are offered
		' and whether they start checked.
		BoolX = True
		DevKatPERS = False
		
		With progselF
			
			.frmSelect.Text = LG(325) & " " & DevNameX
			
			If DevAnzX > 0 Then
				
				.Text = LG(326)
				' MandantX receives the numeric device number. The mandant lookup, the
				' deleted-flag check, the command count and the HandheldNr queries all use it.
				MandantX = valI(DevNrX)
				
				If MANDANTEN_VERSION Then
					k1 = MANDANT1.Get_Device_Mandant(MandantX, ErrX)
					If ErrX Then
						Exit Sub
					End If
				End If
				
				UseAreaX = (DevTypX = "04") Or (DevTypX = "05")
				UseObjX = (DevTypX = "06") Or (DevTypX = "07")
				UseZeitX = (DevTypX = "08") Or (DevTypX = "09")
				
				' Area assignment mode, object or time types, or an active mandant selection with
				' k1 = 0 skip the command checks. In that case the checkboxes start checked only
				' for area or time types.
				If USE_AREA_ZUO Or UseObjX Or UseZeitX Or (MANDANTEN_VERSION And mandant.MandantSel And (k1 = 0)) Then
					BoolX = False
					DevKatPERS = (UseAreaX Or UseZeitX)
					SelIdxX = 0
				Else
					
					' A device marked deleted is not checked for pending commands.
					DeletedX = GetHhDeletedFlag(MandantX, ErrX) 'Check ob Gerät gelöscht
					If ErrX Then
						Exit Sub
					End If
					
					If DeletedX Then
						DevKatPERS = True
						SelIdxX = 0
					Else
						Check_StammGueltigVon()
						Check_StammGueltigBis()
						Check_StammGueltigX()
						DevKatPERS = True
						SelIdxX = Get_HandheldCmdCount(MandantX, ErrX)
						If ErrX Then
							Exit Sub
						End If
					End If
				End If
				
				' More than one pending command offers three choices: Yes opens handheldF for this
				' device and ends, No continues with the checkboxes preset, and Cancel ends. If
				' the newest assignment change is later than the oldest pending command, extra
				' text is added to the question.
				If SelIdxX > 1 Then
					DevListX = using2S(LG(327), DevNameX, CStr(SelIdxX)) & vbCrLf
					DevListX = DevListX & LG(328)
					TabelleX = "quadalin.Device_Zuordnung"
					FelderX = "max(LetzteAenderung_am)"
					WhereX = "where HandheldNr=" & CStr(MandantX)
					DatumX = DateTimeDbToDouble(Get_Field(TabelleX, FelderX, WhereX, ErrX, False))
					If ErrX Then
						Exit Sub
					End If
					TabelleX = "quadalin.HandheldCmd"
					FelderX = "min(Datum)"
					datCurr = DateTimeDbToDouble(Get_Field(TabelleX, FelderX, WhereX, ErrX, False))
					If ErrX Then
						Exit Sub
					End If
					
					If DatumX > datCurr Then
						DevListX = DevListX & vbCrLf & vbCrLf
						DevListX = DevListX & LG(329) & " "
						DevListX = DevListX & LG(330) & " "
						DevListX = DevListX & LG(331)
					End If
					
					Select Case MsgBox1(DevListX, MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question, "")
						Case MsgBoxResult.No
							DevKatPERS = True
						Case MsgBoxResult.Yes
							Check_StammGueltigVon()
							Check_StammGueltigBis()
							Check_StammGueltigX()
							' A loaded handheldF is unloaded first, so it opens freshly for the
							' new device.
							If handheldF_loaded Then
								handheldF.Unload()
							End If
							handheldF.Tag = DevNrX
							handheldF.Text = LG(332) & " " & DevNameX
							handheldF.ShowDialog()
							DoEvents(False)
							Exit Sub
						Case Else
							Exit Sub
					End Select
					
				End If
				
			Else 
				.Text = LG(322)
			End If 
			
			' Checkboxes 3 and 4 appear only for a personal device outside V10. Their checked
			' state follows DevKatPERS.
			If Not V10_VERSION And (DevAnzX > 0) AndAlso (BoolX Or DevKatPERS) Then
				.chkSelect(3).Visible = True
				.chkSelect(3).CheckState = CCheckBoxState(CBoolToAbsI(DevKatPERS))
				.chkSelect(3).Enabled = True
				.chkSelect(4).Visible = True
				.chkSelect(4).CheckState = CCheckBoxState(CBoolToAbsI(DevKatPERS))
				.chkSelect(4).Enabled = True
			End If
			
			' After subtracting the family counts, ManDevX holds the devices outside these
			' families. For example, a single type 15 device gives 1 − 1 = 0.
			decrI(ManDevX, DevNrXV + DevNrXO + DevNrXBUT + DevNrDomAM + DevNrELS4FU)
			
			.SelectProgOptions(ManDevX, DevNrXV, DevNrXO + DevNrDomAM, DevNrXBUT, DevNrELS4FU, BdeX)
			
		End With 
		
		' DevNrX is a comma-separated list offline, or a single device number on the personal or
		' direct path.
		Execute_ProgdevX(DevNrX)

	End Sub


End Module
