' Moves the selected groups between two list views and records each move through the group-rights
' routines. Button 0 calls Insert_Gruppen_Rechte_f for each selected item in list 0 and moves it
' to list 1; button 1 calls Delete_Gruppen_Rechte_f with StammNr and moves it back to list 0.
' ZuoErr tells callers when nothing was selected, and ExecutingPaste suppresses the busy check and
' focus changes during a paste.
Partial Friend Class stammF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Reentry flag for cmdOk_Click, so a second click cannot start cmdOkX_Click again while it is
	''' still running.
	''' </summary>
	Dim bw As Boolean
	
	Private Sub cmdGrpZuo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGrpZuo.Click
		Dim Index As Short = cmdGrpZuo.GetIndex(eventSender)
		Dim xAktiv As Boolean
		Dim SelCount As Integer
		Dim wlvi As System.Windows.Forms.ListViewItem
		Dim Zaehl As Integer
		ZuoErr = False
		If Not ExecutingPaste Then
			' Outside a paste, a nonzero MousePointer means work is still in progress, so the
			' click only beeps.
			If MousePointer Then BeepZ() : Exit Sub
		End If
		SelCount = CType(lvGroup(Index), skctrl4.ctrl_lv).SelectCount
		If SelCount = 0 Then
			TabStamm.SelectedTab = _TabStamm_TabPage1
			If Index = 0 Then
				MsgBox1(LG(894), MsgBoxStyle.Information, "")
			Else
				MsgBox1(LG(895), MsgBoxStyle.Information, "")
			End If
			xSetFocus(lvGroup(Index), False)
			ZuoErr = True
			Exit Sub
		End If
		cmdCopy.Enabled = False
		cmdPaste.Enabled = False
		cmdForm01.Enabled = False
		cmdHTSPrgChk.Enabled = False
		MousePointer = 11
		If Index = 0 Then
			If _lvGroup_1.SortKey >= 0 Then _lvGroup_1.SortKey = -1
		Else
			If _lvGroup_0.SortKey >= 0 Then _lvGroup_0.SortKey = -1
		End If
		With lvGroup(Index)
			Zaehl = 1
			' Zaehl only advances past unselected items, because RemoveAt shifts the next item
			' into the same position; if items 1 and 2 are selected, the former item 2 is handled
			' next at Zaehl 1. A failed rights call stops the loop and leaves the remaining items
			' where they are.
			Do While Zaehl <= .Items.Count
				itmGr = .Items(Zaehl - 1)
				
				If itmGr.Selected Then
					If Index = 0 Then
						If Not Insert_Gruppen_Rechte_f(valI(itmGr.SubItems(1).Text)) Then Exit Do
						wlvi = _lvGroup_1.ListItems.Add(itmGr.Text, 18)
						wlvi.SubItems.Add(itmGr.SubItems(1).Text)
						wlvi.SubItems.Add(itmGr.SubItems(2).Text)
						wlvi.Tag = itmGr.Tag
						xSetFocused(wlvi, True)
						.Items.RemoveAt(itmGr.Index)
						xAktiv = True
					Else
						If Not Delete_Gruppen_Rechte_f(StammNr, valI(itmGr.SubItems(1).Text)) Then Exit Do
						wlvi = _lvGroup_0.ListItems.Add(itmGr.Text, 19)
						wlvi.SubItems.Add(itmGr.SubItems(1).Text)
						wlvi.SubItems.Add(itmGr.SubItems(2).Text)
						wlvi.Tag = itmGr.Tag
						xSetFocused(wlvi, True)
						.Items.RemoveAt(itmGr.Index)
						xAktiv = True
					End If
				Else
					Zaehl = Zaehl + 1
				End If
			Loop 
		End With
		
		If xAktiv Then
			Dim Frei As String
			Dim GrNr As Integer
			' After a removal, items still in list 1 whose Tag is "0" get Insert_Gruppen_Rechte_f
			' again, stopping at the first failure.
			If Index = 1 Then
				With lvGroup(Index)
					For Zaehl = 0 To .Items.Count - 1
						itmGr = .Items(Zaehl)
						Frei = itmGr.Tag
						If Frei = "0" Then
							GrNr = valI(itmGr.SubItems(1).Text)
							If Not Insert_Gruppen_Rechte_f(GrNr) Then Exit For
						End If
					Next Zaehl
				End With
			End If
			If Not ExecutingPaste Then
				If Index = 0 Then
					xSetFocus(lvGroup(1), False)
				Else
					xSetFocus(lvGroup(0), False)
				End If
			End If
			If lvRechte.Enabled Then
				lvZzone.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
				lvRechte.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
				cmdZzoneZuo.Enabled = False
				cmdSBitsZuo.Enabled = False
				cmdABZuo.Enabled = False
				lvRechte.UnSelectAll()
				lvZzone.UnSelectAll()
			End If
		End If
		' Each button is enabled only while its source list has items.
		cmdGrpZuo.Item(0).Enabled = _lvGroup_0.Count > 0
		cmdGrpZuo.Item(1).Enabled = _lvGroup_1.Count > 0
		If Not ExecutingPaste Then MousePointer = 0
	End Sub
	Private Sub cmdGrpZuo_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cmdGrpZuo.KeyDown
		Dim Index As Short = cmdGrpZuo.GetIndex(eventSender)
		Dim KeyCode As Integer = eventArgs.KeyCode
		Dim Shift As Integer
		' Keys are forwarded only without modifiers, and Shift is always passed as 0.
		If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
			If Index = 0 Then
				_lvGroup_0_KeyDownX(KeyCode, Shift)
			Else
				_lvGroup_1_KeyDownX(KeyCode, Shift)
			End If
		End If
	End Sub
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		If bw Then Exit Sub
		bw = True
		LastTabIndex = TabStamm.SelectedIndex
		cmdOkX_Click()
		bw = False
	End Sub
End Class
