' Builds and drives an editing dialog for one master record held in `stamm`. The Load handler
' fills captions, list columns, tab pages and a time-zone list once per form instance. FormClosing
' puts every control back into a neutral state and, for a user close, hands the real unload to
' UnloadTimer; Disposed clears the load flag so the next instance builds itself again. Key,
' double-click and context-menu handlers route to the class's command click handlers. Timer1,
' Timer2 and Timer3 run work after the current event has returned, and Timer1 and Timer3 use their
' Interval value as a code for which job to do.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Friend Class stammF
	Inherits System.Windows.Forms.Form
	
	' Use table or view for readings/updates
	
	Private Sub stammF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		' Load must run only once per instance. The column headers, combo items and list items
		' below are all appended, so a second run would duplicate them.
		If stammF_loaded Then Exit Sub
		stammF_loaded = True
		
		' FormClosing cancels a close or starts UnloadTimer only when UnloadMode is ulUser, so the
		' loading mode keeps those paths inactive during setup.
		UnloadMode = UnloadModeEnum.ulLoading
		
		Call Me.CenterToParent()

		Dim i As Integer
		' The flags must match the pages that TabStamm actually holds. FormClosing reinserts pages
		' 1 to 3 whenever their flag is False.
		For i = 0 To 4
			TabStammTabVisible(i) = True
		Next 

		' A type of two blanks is replaced with default type and transponder values, so valI never
		' receives the blank type. SelStammTypNr then picks the xFeld row used for the title and
		' for labels 2 to 4.
		If stamm.StammTyp.Value = "  " Then
			stamm.StammTyp.Value = "00"
			stamm.TransponderTyp.Value = "FF"
			stamm.TransponderSNr.Value = "FFFFFFFF"
		End If
		SelStammTypNr = valI(stamm.StammTyp.Value)
		LastStammTyp = stamm.StammTyp.Value
		
		Dim s As String
		' The title shows the type name from xFeld column 4 between angle markers. When the direct
		' connection is active, the text is passed through Format2 with LG(1281).
		s = "<<< " & xFeld(SelStammTypNr, 4) & " >>>"
		If directconnectF_active Then s = Format2(s, LG(1281))
		Me.Text = ELS4_INFO & LG(517) & " - " & s
		
		Me.Frame1.Text = ""
		Me.Frame2.Text = ""
		Me.lblAction.Text = ""
		Me.lblChanged.Text = LG(117) & " :" & vbCrLf & LG(118) & " :"
		Me.lblLastChanged.Text = ""
		Me.lblEdit(0).Text = LG(522) & " :"
		Me.lblEdit(1).Text = LG(337) & " :"
		' These three captions come from the record type's row in xFeld, so their text changes
		' with the type of the record being edited.
		Me.lblEdit(2).Text = xFeld(SelStammTypNr, 1) & " :"
		Me.lblEdit(3).Text = xFeld(SelStammTypNr, 2) & " :"
		Me.lblEdit(4).Text = xFeld(SelStammTypNr, 3) & " :"
		Me.lblEdit(5).Text = LG(523) & " :"
		Me.lblEdit(6).Text = LG(524) & " :"
		Me.lblEdit(7).Text = LG(525) & " :"
		Me.lblEdit(8).Text = LG(526) & " :"
		Me.lblEdit(9).Text = LG(527) & " :"
		Me.lblEdit(10).Text = ""
		Me.lblEdit(11).Text = LG(891)
		Me.lblEdit(12).Text = LG(892)
		Me.lblEdit(13).Text = LG(529) & " :"
		Me.lblEdit(14).Text = LG(411) & " :"
		Me.lblEdit(15).Text = Format2(karte, LG(226)) & " :"
		Me.lblEdit(16).Text = LG(227) & " :"
		Me.lblEdit(17).Text = LG(1172) & " :"
		Me.lblEdit(18).Text = ""
		Me.TabStamm.TabPages(0).Text = RemoveShortCut(LG(530))
		Me.TabStamm.TabPages(1).Text = RemoveShortCut(LG(531))
		Me.TabStamm.TabPages(2).Text = RemoveShortCut(LG(1077))
		Me.TabStamm.TabPages(3).Text = RemoveShortCut(LG(532))
		Me.TabStamm.TabPages(4).Text = RemoveShortCut(LG(232))

		' Page 4 is removed from the collection, but the page object is kept in
		' _TabStamm_TabPage4. FormClosing never reinserts it, so it stays hidden for the life of
		' the instance.
		TabStammTabVisible(4) = ShowMandant
		If Not TabStammTabVisible(4) Then TabStamm.TabPages.Remove(_TabStamm_TabPage4)
		If ShowMandant Then Call Get_Mandanten_cb(-1, 0, Me.cbMandant)
		Me.cmdFkt.Text = "F7"
		Me.cmdAbt.Text = "F8"
		Me.cmdPicUser.Text = LG(533)
		Me.cmdZzoneZuo.Text = LG(534)
		Me.cmsPicUser_Edit.Text = LG(501)
		Me.cmsPicUser_Delete.Text = LG(417)
		Me.ToolTip1.SetToolTip(Me.picUser, TTText(Me.cmsPicUser_Edit.Text))
		Me.cmdSBitsZuo.Text = "<+>"
		Me.ToolTip1.SetToolTip(Me.cmdSBitsZuo, " " & Format2(LG(380), LG(1276)) & " ")
		Me.cmdABZuo.Text = "A-B"
		Me.ToolTip1.SetToolTip(Me.cmdABZuo, " " & Format2(LG(380), xDeviceTypen(77)) & " ")
		' Each item's position in cbDADZ is its list index, so these five items must keep this
		' order.
		Me.cbDADZ.AddItem(LG(1175))
		Me.cbDADZ.AddItem(LG(1174) & " " & LG(523))
		Me.cbDADZ.AddItem(LG(1173) & " " & LG(523))
		Me.cbDADZ.AddItem("<Reserved-4A> " & LG(523))
		Me.cbDADZ.AddItem("<Reserved-IS> " & LG(523))

		' chkZEBuc gets one of two captions depending on EXTERN_KOMGEH, and it and its label are
		' shown only when KOMGEH is set.
		If EXTERN_KOMGEH Then
			Me.chkZEBuc.Text = LG(536)
		Else
			Me.chkZEBuc.Text = LG(537)
		End If
		Me.lblEdit(16).Visible = KOMGEH
		Me.chkZEBuc.Visible = KOMGEH
		Me.chkSetToFF.Text = LG(945)
		Me.chkGesperrt.Text = LG(538)
		Me.cmdGUX.Text = LG(1354) & " ..."
		Me.cmdGUX.Visible = FENVOLIO_VERSION
		' cmdGUX is visible only when FENVOLIO_VERSION is set and always starts disabled here.
		Me.cmdGUX.Enabled = False

		Dim k As Short
		' Only txtEdit 0 to 11 exist. The remarks box is handled on its own and counts as index 12
		' in txtBemerk_Enter.
		For k = 0 To 11
			Me.txtEdit(k).Text = ""
		Next 
		Me.txtBemerk.Text = ""

		lvRechte.SmallIcons = els4F.imgSmallIcons
		With lvRechte.ColumnHeaders
			.Add(LG(255), 126)
			.Add(LG(169), 51, HorizontalAlignment.Center)
			.Add(leser, 51, HorizontalAlignment.Center)
			.Add(LG(539), 47, HorizontalAlignment.Center)
		End With
		Me.lvRechte.FitColumnWidth0(0, 126)

		lvZzone.SmallIcons = els4F.imgSmallIcons
		With lvZzone.ColumnHeaders
			.Add(LG(149), 136)
			.Add(LG(539), 47, HorizontalAlignment.Center)
		End With
		Me.lvZzone.FitColumnWidth0(0, 136)

		With lvAufenthalt.ColumnHeaders
			.Add(LG(208), 106)
			.Add(LG(255), 126)
			.Add(LG(169), 51, HorizontalAlignment.Center)
			.Add(leser, 51, HorizontalAlignment.Center)
			.Add("..........", 139, HorizontalAlignment.Center)
		End With
		' In lvAufenthalt the fitted column is 1, not 0, because column 0 holds a different first
		' field.
		Me.lvAufenthalt.FitColumnWidth0(1, 126)

		' Both group lists get identical columns. Each one is cast to skctrl4.ctrl_lv so that
		' FitColumnWidth0 can be called on it.
		For i = 0 To 1
			lvGroup(i).SmallImageList = els4F.imgSmallIcons
			With lvGroup(i).Columns
				.Add(LG(907), 127)
				.Add(LG(903), 51, HorizontalAlignment.Center)
				.Add(gruppe, 51, HorizontalAlignment.Center)
			End With
			CType(lvGroup(i), skctrl4.ctrl_lv).FitColumnWidth0(0, 127)
		Next
		Me.cmdGrpZuo(0).Text = LG(534)
		Me.cmdGrpZuo(1).Text = LG(535)

		' These object names are stored in form fields so the other methods of the class can use
		' them.
		xtable = "quadalin.Stamms"
		xview = "quadalin.VStamms"
		aTable = "quadalin.Aufenthalt"

		Dim s1 As String
		Dim s2 As String

		s1 = LG(1518) & " ..." & vbCrLf
		s1 = Format2(s1, LG(1519))
		ToolTip1.SetToolTip(cmdBadge, TTText(s1))

		s1 = LG(1151) & " ..." & vbCrLf
		' s2 is the form file name, with the language code from xLG_xx(xLG_PG) put in through
		' using1S. It is then put into the LG(1520) text for the tooltip.
		s2 = using1S("form01#.rtf", xLG_xx(xLG_PG))
		s1 = Format2(s1, using1S(LG(1520), s2))
		ToolTip1.SetToolTip(cmdForm01, TTText(s1))

		s1 = LG(1531)
		ToolTip1.SetToolTip(cmdHTSPrgChk, TTText(s1))

		Me.cmdOk.Text = LG(97)
		Me.cmdCopy.Text = LG(25)
		Me.cmdPaste.Text = LG(26)
		Me.cmdEsc.Text = LG(10)

		' lvZzone starts with one fixed entry (icon 9, code "---") followed by one item per
		' cbZzone entry. Each item's text drops the first five characters of the combo text (Mid
		' from position 6), and its code comes from ItemData; Tag mirrors the code. With three
		' combo entries, lvZzone ends up with four items and the last one selected. With none,
		' only the fixed entry exists and nothing is selected.
		Call Get_Zeitzonen_cb(-2, Me.cbZzone)
		With lvZzone.ListItems
			itmZz = .Add(LG(540), 9)
			itmZz.SubItems.Add("---")
			itmZz.Tag = itmZz.SubItems(1).Text
			If cbZzone.ListCount > 0 Then
				For i = 1 To cbZzone.ListCount
					itmZz = .Add(VB.Mid(cbZzone.List(i - 1), 6), 2)
					itmZz.SubItems.Add(cbZzone.ItemData(i - 1))
					itmZz.Tag = itmZz.SubItems(1).Text
					If i = cbZzone.ListCount Then itmZz.Selected = True
				Next i
			End If
		End With

	End Sub

	Private Sub stammF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		' Errors are skipped outside debug mode, so a single failing reset step does not stop the
		' rest of the reset.
		If Not DO_DEBUGMODE Then On Error Resume Next
		
		If Me.UnloadMode = UnloadModeEnum.ulUser Then
			' A user close is refused while MousePointer is nonzero, meaning a non-default cursor
			' is set. Without this check, the controls could be cleared in the middle of an
			' operation.
			If Me.MousePointer Then
				eventArgs.Cancel = True
				Exit Sub
			End If
		End If
		Deactivating = True
		Me.lblAction.Text = ""
		Me.lblLastChanged.Text = ""
		Dim i As Short
		For i = 0 To 11
			Me.txtEdit(i).Text = ""
		Next 
		Me.txtBemerk.Text = ""
		Me.txtEdit(8).ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtEdit(9).ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtEdit(10).ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtEdit(11).ForeColor = System.Drawing.SystemColors.WindowText
		' A disabled cmdOk marks a view in which editing was blocked. The edit fields and buttons
		' are re-enabled so the next use starts editable. txtEdit(7) keeps its own back color.
		If Not Me.cmdOk.Enabled Then
			For i = 1 To 11
				Me.txtEdit(i).Enabled = True
				If i <> 7 Then Me.txtEdit(i).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
			Next 
			Me.txtBemerk.Enabled = True
			Me.cmdOk.Enabled = True
			Me.cmdFkt.Enabled = True
			Me.cmdAbt.Enabled = True
		End If
		' The checkbox is only unchecked and hidden when SetToFFEnabled is set. In every case it
		' ends up enabled.
		If SetToFFEnabled Then
			Me.chkSetToFF.CheckState = System.Windows.Forms.CheckState.Unchecked
			Me.chkSetToFF.Visible = False
		End If
		Me.chkSetToFF.Enabled = True
		Me.chkGesperrt.Enabled = True
		' Indeterminate serves as the "not yet loaded" state of the blocked checkbox.
		Me.chkGesperrt.CheckState = System.Windows.Forms.CheckState.Indeterminate
		Me._lvGroup_0.Clear(False)
		Me._lvGroup_1.Clear(False)
		Me.lstSort.Items.Clear()
		Me.lvRechte.Clear(False)
		Me.cbMandant.SelectedIndex = -1
		Me.lvAufenthalt.Clear(False)
		Me.picNichtGueltig.Visible = False
		Me.picGesperrt.Visible = False
		Me.picUser.Visible = False
		Me.picUser.Image = Nothing
		Me.cmdPicUser.Visible = False
		Me.cmdSBitsZuo.Visible = False
		Me.cmdABZuo.Visible = False
		' Pages are reinserted in ascending order so that each target index is valid. If pages 1
		' and 3 were removed, page 1 goes back at index 1 first, which makes index 3 correct for
		' page 3.
		If Not TabStammTabVisible(1) Then
			TabStamm.TabPages.Insert(1, _TabStamm_TabPage1)
			TabStammTabVisible(1) = True
		End If
		If Not TabStammTabVisible(2) Then
			TabStamm.TabPages.Insert(2, _TabStamm_TabPage2)
			TabStammTabVisible(2) = True
		End If
		If Not TabStammTabVisible(3) Then
			TabStamm.TabPages.Insert(3, _TabStamm_TabPage3)
			TabStammTabVisible(3) = True
		End If
		Me.cmdBadge.Visible = False
		Me.cmdBadge.Enabled = True
		Me.cmdForm01.Enabled = True
		Me.cmdHTSPrgChk.Visible = False
		Me.cmdHTSPrgChk.Enabled = True
		' Clearing ar makes lblEdit_DoubleClick and the rest of the class depend on freshly loaded
		' history data.
		ar = Nothing
		Deactivating = False
		' Only a user close schedules the unload. FormClosing has already left the form ready for
		' reuse.
		If Me.UnloadMode = UnloadModeEnum.ulUser Then StartUnloadTimer()
	End Sub
	
	''' <summary>
	''' Resetting the flag lets the Load guard build the next instance from scratch.
	''' </summary>
	Private Sub stammF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
		stammF_loaded = False
	End Sub
	
	Private Sub lblEdit_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblEdit.DoubleClick
		Dim Index As Integer = lblEdit.GetIndex(eventSender)
		' Only label 5 reacts, and only when StammHistoryOk is set. The transponder type and
		' number are taken from ar(4) and ar(5), joined as "type.number", and put into the history
		' dialog's info text. The dialog is shown modally and then unloaded.
		If Index = 5 AndAlso StammHistoryOk Then
			stamm.TransponderTyp.Value = ar(4)
			stamm.TransponderSNr.Value = ar(5)
			Dim s As String
			s = ar(4) & "." & ar(5)
			xxxhistoryF.lblInfo.Tag = using2S(LG(1018), LG(523), Format2(s, ar(7)))
			xxxhistoryF.Tag = "1"
			xxxhistoryF.ShowDialog()
			Call DoEvents(False)
			xxxhistoryF.Unload()
		End If
	End Sub
	
	''' <summary>
	''' A double-click on a group list does the same as its assign button, but only while that
	''' button is enabled.
	''' </summary>
	Private Sub _lvGroup_0_DblClick() Handles _lvGroup_0.DblClick
		If cmdGrpZuo(0).Enabled Then Call cmdGrpZuo_Click(cmdGrpZuo(0), New System.EventArgs())
	End Sub
	Private Sub _lvGroup_1_DblClick() Handles _lvGroup_1.DblClick
		If cmdGrpZuo(1).Enabled Then Call cmdGrpZuo_Click(cmdGrpZuo(1), New System.EventArgs())
	End Sub

	''' <summary>
	''' When a group list gets focus while tab 1 is not the selected page, a Tab keystroke moves
	''' focus past the hidden list.
	''' </summary>
	Private Sub lvGroup_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvGroup.Enter
		Dim Index As Integer = lvGroup.GetIndex(eventSender)
		If Me.TabStamm.SelectedIndex = 1 Then Exit Sub
		System.Windows.Forms.SendKeys.SendWait("{Tab}")
	End Sub
	
	''' <summary>
	''' Keys pressed with any modifier are ignored. In both lists, Insert runs button 0 and Delete
	''' runs button 1, whichever list has focus.
	''' </summary>
	Private Sub _lvGroup_0_KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer) Handles _lvGroup_0.KeyDownX
		If Shift Then Exit Sub
		Select Case KeyCode
			Case CONSTS.KeyCodeConstants.vbKeyInsert
				If cmdGrpZuo(0).Enabled Then Call cmdGrpZuo_Click(cmdGrpZuo(0), New System.EventArgs())
			Case CONSTS.KeyCodeConstants.vbKeyDelete
				If cmdGrpZuo(1).Enabled Then Call cmdGrpZuo_Click(cmdGrpZuo(1), New System.EventArgs())
		End Select
	End Sub
	
	Private Sub _lvGroup_1_KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer) Handles _lvGroup_1.KeyDownX
		If Shift Then Exit Sub
		Select Case KeyCode
			Case CONSTS.KeyCodeConstants.vbKeyInsert
				If cmdGrpZuo(0).Enabled Then Call cmdGrpZuo_Click(cmdGrpZuo(0), New System.EventArgs())
			Case CONSTS.KeyCodeConstants.vbKeyDelete
				If cmdGrpZuo(1).Enabled Then Call cmdGrpZuo_Click(cmdGrpZuo(1), New System.EventArgs())
		End Select
	End Sub

	''' <summary>
	''' Find_lv searches the list with its own search field f1(i). The ByRef flag tells the list
	''' control that the search form is now loaded.
	''' </summary>
	Private Sub _lvGroup_0_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles _lvGroup_0.xStartFind
		Call Find_lv(Me, f1(0), _lvGroup_0, FindNext)
		findlvF_loaded = True
	End Sub
	Private Sub _lvGroup_1_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles _lvGroup_1.xStartFind
		Call Find_lv(Me, f1(1), _lvGroup_1, FindNext)
		findlvF_loaded = True
	End Sub

	''' <summary>
	''' Double-clicking a rights entry runs the zone-assign command, the same as Insert does.
	''' </summary>
	Private Sub lvRechte_DblClick() Handles lvRechte.DblClick
		If Me.cmdZzoneZuo.Enabled Then Call cmdZzoneZuo_Click(cmdZzoneZuo, New System.EventArgs())
	End Sub
	
	Private Sub lvRechte_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvRechte.Enter
		If Me.TabStamm.SelectedIndex = 2 Then Exit Sub
		System.Windows.Forms.SendKeys.SendWait("{Tab}")
	End Sub
	
	Private Sub lvRechte_KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer) Handles lvRechte.KeyDownX
		Select Case KeyCode
			Case CONSTS.KeyCodeConstants.vbKeyInsert
				If Me.cmdZzoneZuo.Enabled Then Call cmdZzoneZuo_Click(cmdZzoneZuo, New System.EventArgs())
			Case CONSTS.KeyCodeConstants.vbKeyDelete
				If Me.cmdZzoneZuo.Enabled Then
					' For Delete, the fixed "---" entry in lvZzone is focused first, so the assign
					' command applies that entry instead of a real zone.
					Call xSetFocused(lvZzone.ListItems.Item(0), True)
					Call cmdZzoneZuo_Click(cmdZzoneZuo, New System.EventArgs())
				End If
		End Select
	End Sub

	Private Sub lvRechte_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvRechte.xStartFind
		Call Find_lv(Me, f2, lvRechte, FindNext)
		findlvF_loaded = True
	End Sub

	''' <summary>
	''' The zone list shares the rights list's double-click behaviour.
	''' </summary>
	Private Sub lvZzone_DblClick() Handles lvZzone.DblClick
		Call lvRechte_DblClick()
	End Sub

	Private Sub lvZzone_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvZzone.Enter
		If Me.TabStamm.SelectedIndex = 2 Then Exit Sub
		System.Windows.Forms.SendKeys.SendWait("{Tab}")
	End Sub
	
	Private Sub lvZzone_KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer) Handles lvZzone.KeyDownX
		Select Case KeyCode
			Case CONSTS.KeyCodeConstants.vbKeyInsert
				If Me.cmdZzoneZuo.Enabled Then Call cmdZzoneZuo_Click(cmdZzoneZuo, New System.EventArgs())
			Case CONSTS.KeyCodeConstants.vbKeyDelete
				If Me.cmdZzoneZuo.Enabled Then
					Call xSetFocused(lvZzone.ListItems.Item(0), True)
					Call cmdZzoneZuo_Click(cmdZzoneZuo, New System.EventArgs())
				End If
		End Select
	End Sub

	Private Sub lvZzone_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvZzone.xStartFind
		Call Find_lv(Me, f3, lvZzone, FindNext)
		findlvF_loaded = True
	End Sub

	Private Sub picUser_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picUser.MouseDown
		' The button is recorded here so that the Click which follows a right-click, used for the
		' context menu, does not also open the picture editor.
		picUserMouseRight = (eventArgs.Button = System.Windows.Forms.MouseButtons.Right)
	End Sub

	Private Sub cmsPicUser_Edit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmsPicUser_Edit.Click
		' Timer3's Interval is used as a command code: 1 means edit the picture and 2 means clear
		' it. The work runs after this handler has returned.
		Timer3.Interval = 1
		Timer3.Enabled = True
	End Sub

	Private Sub cmsPicUser_Delete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmsPicUser_Delete.Click
		Timer3.Interval = 2
		Timer3.Enabled = True
	End Sub

	Private Sub PicUser_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles picUser.Click
		If picUserMouseRight Then Exit Sub
		Timer3.Interval = 1
		Timer3.Enabled = True
	End Sub

	Private Sub TabStamm_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabStamm.SelectedIndexChanged
		If TabStamm.SelectedIndex = 0 Then
			If SetToFFEnabled Then
				' On the first tab, chkSetToFF can be used only when the second group list is
				' empty and ZutrittsRechteCount is zero.
				chkSetToFF.Enabled = (_lvGroup_1.Count = 0) And (ZutrittsRechteCount = 0)
			End If
		End If

		' When the zone page is shown and exactly one zone is selected, that zone is focused and
		' scrolled into view.
		If TabStamm.SelectedTab.Equals(_TabStamm_TabPage2) Then      'Zutritts-Zonen
			If lvZzone.SelectCount = 1 Then
				If Not lvZzone.SelectedItems.Item(0).Focused Then lvZzone.SelectedItems.Item(0).Focused = True
				lvZzone.SelectedItems.Item(0).EnsureVisible()
			End If
		End If
	End Sub

	Private Sub TabStamm_KeyDown(sender As Object, e As KeyEventArgs) Handles TabStamm.KeyDown
		Dim KeyCode As Integer = e.KeyCode
		' Shift is always 0 here, so the group-list handler never filters on modifier keys on this
		' path.
		Dim Shift As Integer = Nothing
		Dim i As Integer = TabStamm.SelectedIndex
		Dim s As String = TabStamm.TabPages.Item(i).Tag
		' Keys are dispatched by the Tag of the current page. Pages with any other Tag ignore the
		' key.
		If s = "TAB_GROUP" Then
			Call _lvGroup_0_KeyDownX(KeyCode, Shift)
		ElseIf s = "TAB_ZRECHTE" Then
			Call lvRechte_KeyDownX(KeyCode, Shift)
		End If
	End Sub

	Private Sub txtBemerk_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBemerk.Enter
		' When editing is blocked, focus is sent to cmdEsc. Otherwise, index 12 records that the
		' remarks box is the active field.
		If Not Me.cmdOk.Enabled Then
			Call xSetFocus(cmdEsc, False)
		Else
			txtEditIndex = 12
		End If
	End Sub

	Private Sub txtEdit_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEdit.Enter
		Dim Index As Integer = txtEdit.GetIndex(eventSender)
		If Not Me.cmdOk.Enabled Then
			Call xSetFocus(cmdEsc, False)
		Else
			txtEditIndex = Index
			' Field 0 never keeps focus and passes it to field 1. Field 6 keeps focus only on tab
			' 0 when it is not read-only; on the other tabs, focus moves to that page's main
			' control. Field 7 always passes focus on, to chkZEBuc or chkGesperrt when the visible
			' one is enabled, and to cmdEsc otherwise.
			Select Case Index
				Case 0
					Call xSetFocus(txtEdit(1), False)
				Case 6
					Select Case TabStamm.SelectedIndex
						Case 0
							If Me.txtEdit(6).ReadOnly Then Call xSetFocus(txtEdit(7), False)
						Case 1
							Call xSetFocus(lvGroup(1), False)
						Case 2
							Call xSetFocus(lvRechte, False)
						Case 3
							Call xSetFocus(lvAufenthalt, False)
						Case 4
							Call xSetFocus(cbMandant, False)
					End Select
				Case 7
					If Me.chkZEBuc.Visible Then
						If Me.chkZEBuc.Enabled Then
							Call xSetFocus(chkZEBuc, False)
						Else
							Call xSetFocus(cmdEsc, False)
						End If
					Else
						If Me.chkGesperrt.Enabled Then
							Call xSetFocus(chkGesperrt, False)
						Else
							Call xSetFocus(cmdEsc, False)
						End If
					End If
			End Select
		End If
	End Sub

	Private Sub txtEdit_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtEdit.KeyUp
		Dim Index As Integer = txtEdit.GetIndex(eventSender)
		Select Case Index
			' Typing in fields 8 to 11 re-checks their state at once and arms the delayed check
			' through xTimer1(1000, 1). Timer1 is started with Interval 10 so that its Tick
			' handler does not treat the tick as the picture-load case, which uses Interval 1.
			Case 8, 9, 10, 11
				Call CheckGesperrtAndGueltig()
				GueltigKeyUp = True
				Call xTimer1(1000, 1)
				If Me.Timer1.Enabled = False Then
					Me.Timer1.Interval = 10
					Me.Timer1.Enabled = True
				End If
		End Select
	End Sub

	Private Sub txtEdit_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEdit.TextChanged
		' Any text change disables these three buttons until FormClosing re-enables them, so they
		' do not act on values that have not been saved.
		Me.cmdBadge.Enabled = False
		Me.cmdForm01.Enabled = False
		Me.cmdHTSPrgChk.Enabled = False
	End Sub

	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
		' Interval 1 marks a one-shot picture load. If no picture is found, the picture button is
		' shown instead. It is enabled only when ZUGRIFFSRECHT at 10 plus the type number is above
		' 1; for example, type 2 reads entry 12.
		If Me.Timer1.Interval = 1 Then
			Me.Timer1.Enabled = False
			If Get_PicData(StammNr) Then
				Me.picUser.Visible = True
			Else
				Me.cmdPicUser.Visible = True
				Me.cmdPicUser.Enabled = (ZUGRIFFSRECHT(10 + SelStammTypNr) > 1)
			End If
			Exit Sub
		End If
		' Without a pending key-up, the polling stops. With one, Check_Gueltig runs only once
		' xTimer1(0, 2) reports true.
		If Not GueltigKeyUp Then
			Me.Timer1.Enabled = False
			Exit Sub
		End If
		If xTimer1(0, 2) Then Call Check_Gueltig(False)
	End Sub
	
	Private Sub Timer2_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer2.Tick
		
		' The timer is one-shot. The key saved in Form_Keycode is dispatched after the key event
		' has finished.
		Me.Timer2.Enabled = False
		Select Case Form_Keycode
			Case CONSTS.KeyCodeConstants.vbKeyF7
				Call cmdFkt_Click(cmdFkt, New System.EventArgs())
			Case CONSTS.KeyCodeConstants.vbKeyF8
				Call cmdAbt_Click(cmdAbt, New System.EventArgs())
			Case CONSTS.KeyCodeConstants.vbKeyF9
				' F9 acts like double-clicking label 5 and opens the history dialog.
				Call lblEdit_DoubleClick(lblEdit(5), New System.EventArgs())
		End Select
	End Sub
	
	Private Sub Timer3_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer3.Tick
		
		' Disabling the timer first keeps each request to a single tick.
		Me.Timer3.Enabled = False
		If Me.Timer3.Interval = 1 Then
			picUserMouseRight = False
			Call cmdPicUser_Click(cmdPicUser, New System.EventArgs())
		ElseIf Me.Timer3.Interval = 2 Then 
			' Clearing restores the initial image and sets Tag to "-" to mark the picture as
			' removed.
			Me.picUser.Image = Me.picUser.InitialImage
			Me.picUser.Tag = "-"
		End If
	End Sub
	
	Private Sub UnloadTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UnloadTimer.Tick
		
		' The timer is stopped before Unload is called, so the unload happens once and outside the
		' FormClosing handler.
		Me.UnloadTimer.Enabled = False
		Call Unload()
	End Sub
End Class
