' Routes toolbar clicks to the matching menu handlers, drives the status bar, one-shot actions and
' an idle socket close from three timers, and manages the tree view tv1. The name of the selected
' tree node, a "tvlv-..." prefix plus optional "_" parts, decides which class's ShowInLv fills lv1
' and lv2 and which edit-mode menu items are enabled. Collapsed nodes keep one "-" placeholder
' child so their expand marker stays. tv1_ClickX guards re-entry with a static flag and the
' hourglass pointer, and replays a click that arrived while busy once the current one finishes.
Imports skctrl4

Partial Friend Class els4F
	Inherits System.Windows.Forms.Form
	
	
	
	'-----------------------------------------------------------
	'TOOLBAR
	'-----------------------------------------------------------
    Private Sub tbToolBar_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _tbToolBar_Button1.Click, _
                                                                                                   _tbToolBar_Button2.Click, _
                                                                                                   _tbToolBar_Button3.Click, _
                                                                                                   _tbToolBar_Button4.Click, _
                                                                                                   _tbToolBar_Button5.Click, _
                                                                                                   _tbToolBar_Button6.Click, _
                                                                                                   _tbToolBar_Button7.Click, _
                                                                                                   _tbToolBar_Button8.Click, _
                                                                                                   _tbToolBar_Button9.Click, _
                                                                                                   _tbToolBar_Button10.Click, _
                                                                                                   _tbToolBar_Button11.Click, _
                                                                                                   _tbToolBar_Button12.Click, _
                                                                                                   _tbToolBar_Button13.Click, _
                                                                                                   _tbToolBar_Button14.Click, _
                                                                                                   _tbToolBar_Button15.Click, _
                                                                                                   _tbToolBar_Button16.Click, _
                                                                                                   _tbToolBar_Button17.Click, _
                                                                                                   _tbToolBar_Button18.Click, _
                                                                                                   _tbToolBar_Button19.Click, _
                                                                                                   _tbToolBar_Button20.Click, _
                                                                                                   _tbToolBar_Button21.Click, _
                                                                                                   _tbToolBar_Button22.Click, _
                                                                                                   _tbToolBar_Button23.Click, _
                                                                                                   _tbToolBar_Button24.Click
        ' The sender's Tag string picks the menu handler. A button whose Tag matches no case does
        ' nothing. The menu item itself is passed as sender, so each handler runs exactly as if
        ' its menu entry had been clicked.
        Dim TbButton As System.Windows.Forms.ToolStripItem = CType(sender, System.Windows.Forms.ToolStripItem)
        Select Case CStr(TbButton.Tag)
            Case "Print" : mFile_Print_Click(mFile_Print, New System.EventArgs())
            Case "Properties" : mFile_Properties_Click(mFile_Properties, New System.EventArgs())
            Case "Login" : mFile_Login_Click(mFile_Login, New System.EventArgs())
            Case "New" : mEdit_EditMode_New_Click(mEdit_EditMode_New, New System.EventArgs())
            Case "Edit" : mEdit_EditMode_Edit_Click(mEdit_EditMode_Edit, New System.EventArgs())
            Case "Cut" : mEdit_EditMode_Cut_Click(mEdit_EditMode_Cut, New System.EventArgs())
            Case "Copy" : mEdit_EditMode_Copy_Click(mEdit_EditMode_Copy, New System.EventArgs())
            Case "Paste" : mEdit_EditMode_Paste_Click(mEdit_EditMode_Paste, New System.EventArgs())
            Case "Delete" : mEdit_EditMode_Delete_Click(mEdit_EditMode_Delete, New System.EventArgs())
            Case "SearchName" : mStamm_Search_Click(mStamm_Search, New System.EventArgs())
            Case "SearchDevice" : mDalbeVio_Search_Click(mDalbeVio_Search, New System.EventArgs())
            ' The four view buttons map to items 0 to 3 of mView_ListMode. The shared handler can
            ' only tell which mode was chosen from the sender it receives.
            Case "ViewLarge" : mView_ListMode_Click(mView_ListMode.Item(0), New System.EventArgs())
            Case "ViewSmall" : mView_ListMode_Click(mView_ListMode.Item(1), New System.EventArgs())
            Case "ViewList" : mView_ListMode_Click(mView_ListMode.Item(2), New System.EventArgs())
            Case "ViewDetails" : mView_ListMode_Click(mView_ListMode.Item(3), New System.EventArgs())
            Case "Refresh" : mView_Refresh_Click(mView_Refresh, New System.EventArgs())
        End Select
	End Sub
	
	
	'-----------------------------------------------------------
	'TIMER
	'-----------------------------------------------------------
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
		' Disabling first makes Timer1 a one-shot: it runs the edit mode for mEditIndex once each
		' time it is enabled.
		Timer1.Enabled = False
		mEditX_EditMode(mEditIndex)
	End Sub
	
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' The Static flag keeps its value between ticks and makes a tick return at once while an
        ' earlier tick is still inside this routine.
        Static InTimer2 As Boolean
		Dim xCount2 As Integer
        Dim xCount1 As Integer
		Dim xStr As String
		
		If InTimer2 Then Exit Sub
		InTimer2 = True
		
		xCount2 = lv2.ListItems.Count
        ' Status pane 1's Name holds the last lv2 count shown, as "C-<n>". Mid from position 3
        ' strips "C-", so the text is rebuilt only when the count changes. Example: Name "C-12"
        ' with 15 items in lv2 gives 12 <> 15, so Name becomes "C-15".
        If valI(Mid(sb2.Items(1).Name, 3)) <> xCount2 Then
            sb2.Items(1).Name = "C-" & CStr(xCount2)
			' A "Key_nothing" tag on lv2 blanks panes 0 and 1 instead of showing a count.
			If CStr(lv2.Tag) = "Key_nothing" Then
				sb2.Items(1).Text = ""
				sb2.Items(0).Text = ""
			ElseIf lv2_Ok Or lv2_Maximized Then 
				If cbVonBis.Visible Then
					' While cbVonBis is visible, the count is first formatted by Format2 with
					' cbVonBisInfo, then inserted into the LG(76) template.
					sb2.Items(1).Text = using1S(LG(76), Format2(CStr(xCount2), cbVonBisInfo))
				Else
					sb2.Items(1).Text = using1I(LG(76), xCount2)
                End If
			End If
		End If
		
		' When lv2 is neither ok nor maximized, pane 1 shows lv1's count instead. The exception is
		' the device and transponder lists, where the pane is blanked.
		If Not (lv2_Ok Or lv2_Maximized) Then
			Select Case lv1.lKey
				Case "tvlv-geraet", "tvlv-trspndr"
					sb2.Items(1).Text = ""
				Case Else
					xCount1 = lv1.ListItems.Count
					xStr = using1I(LG(76), xCount1)
                    ' The new text is compared with the plain count text, so the pane is only
                    ' rewritten when that text differs.
                    If xStr <> sb2.Items(1).Text Then
                        If CStr(lv2.Tag) = "Key_nothing" Then
                            sb2.Items(1).Text = ""
                            sb2.Items(0).Text = ""
                        ElseIf cbVonBis.Visible Then
                            sb2.Items(1).Text = using1S(LG(76), Format2(CStr(xCount1), cbVonBisInfo))
                        Else
                            sb2.Items(1).Text = xStr
                        End If
					End If
			End Select
		End If
		
		' Panes 2 and 3 show the clock time and date, refreshed on every tick.
		sb2.Items(2).Text = TimeString
		sb2.Items(3).Text = CStr(Today)
		
		' TCP_CloseCounter counts down one per tick, only while DC_Busy is false. Example: a value
		' of 3 closes xSock1 on the third idle tick and clears LastIP and LastPort with it. A
		' value of 0 leaves the socket alone.
		If Not DC_Busy And TCP_CloseCounter > 0 Then
			TCP_CloseCounter = TCP_CloseCounter - 1
			If TCP_CloseCounter = 0 Then
				CloseSock(xSock1, False)
				LastIP = ""
				LastPort = ""
			End If
		End If
		
		InTimer2 = False
	End Sub
	
    Private Sub Timer3_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer3.Tick
		' One-shot: the timer disables itself before starting the login, so the login runs once
		' per enable.
		Timer3.Enabled = False
		mFileX_Login_Click()
	End Sub
	
	
	'-----------------------------------------------------------
	'SICHERE ROUTINEN
	'-----------------------------------------------------------
	Private Sub DoEditModeNew()
		
		' Edit mode is switched to "new only" unless it is already there, meaning Edit is disabled
		' and New is enabled. Extended items are hidden every time, and tv1X_Click re-shows the
		' ones a node needs afterwards.
		If mEdit_EditMode_Edit.Enabled Or Not mEdit_EditMode_New.Enabled Then EditModeEnable(True, True)
		DisableEditExtended()
		
        lv1.UnSelectAll()
        lv2.UnSelectAll()
		
	End Sub
	
	Private Sub DoEditModeAll()
		' Enables the full edit set only when Edit is not yet enabled. The extended items are
		' always hidden again.
		If Not mEdit_EditMode_Edit.Enabled Then EditModeEnable(True, False)
        DisableEditExtended()
		
	End Sub
	
	Private Sub DoEditModeNone()
		
		' Turns editing off entirely and hides the extended items.
		EditModeEnable(False, False)
		DisableEditExtended()
		
	End Sub
	
	
	'-----------------------------------------------------------
	'TREEVIEW
	'-----------------------------------------------------------
    Private Sub tv1X_Click(ByVal SearchInLv2 As Boolean, _
                           ByVal CallerIsLv2 As Boolean)
        ' Any runtime error jumps to ErrorHandler, which shows the error only in debug mode and
        ' resumes at L2, so the routine just ends.
        On Error GoTo ErrorHandler
        Dim z As Integer
		Dim Tmp As System.Windows.Forms.TreeNode
		Dim xStr() As String
		Dim tvlvText As String
		
		Tmp = tv1.SelectedNode
		' With no selection, the root node is selected so the code below always has a node to work
		' on.
		If Tmp Is Nothing Then
            tv1.NodeSelect(RootNode)
			Tmp = tv1.SelectedNode
		End If
		
		tvlv_ListX(tv1)
		If Tmp.Name = "tvlv-root" Then
			' The root view is rebuilt only when lv1 is not already showing it and the form is not
			' loading. It lists each top-level child under its own node name and icon.
			If lv1.lKey = "tvlv-root" Then Exit Sub
			If LoadingForm Then Exit Sub
            Dim lv5 As ctrl_lv

            lv5 = lv1
            lv1.Clear(True)
            lv1.lKey = "tvlv-root"
            ' Column width is lv1's width minus 24, but at least 80. Example: width 300 gives 276,
            ' and width 90 gives 80.
            Dim TmpW2 As Integer = lv1.Width - 24
            lv1.ColumnHeaders.Add("tvlv-root", Tmp.Text, MaxI(80, TmpW2))
            For z = 0 To RootNode.Nodes.Count - 1
                lv1.ListItems.Add(RootNode.Nodes(z).Name, RootNode.Nodes(z).Text, RootNode.Nodes(z).ImageIndex)
            Next z
            lv1.UnSelectAll()
            If lv1.View = View.List Then
                ' In list view the column is half the width (at least 140) minus 40. Example:
                ' width 400 gives 160, and width 200 gives 100.
                lv1.Columns.Item(0).Width = MaxI(140, lv1.Width \ 2) - 40
            End If
            lv5 = Nothing
            Show_Els4Logo()
            Exit Sub
        End If
		
		' Branches match on node-name prefix: InStr equal to 1 with a case-insensitive text
		' compare. Each branch lets the class fill both lists, then sets the edit mode, except
		' when the call comes from lv2 (CallerIsLv2).
		If InStr(1, Tmp.Name, "tvlv-zzone", CompareMethod.Text) = 1 Then
            clsZzone.ShowInLv(Tmp, lv1, lv2)
            If Not CallerIsLv2 Then DoEditModeNew()
		ElseIf InStr(1, Tmp.Name, "tvlv-line", CompareMethod.Text) = 1 Then 
            clsLine.ShowInLv(Tmp, lv1, lv2)
            If Not CallerIsLv2 Then DoEditModeNew()
		ElseIf InStr(1, Tmp.Name, "tvlv-hheld", CompareMethod.Text) = 1 Then 
            clsHheld.ShowInLv(Tmp, lv1, lv2)
            If Not CallerIsLv2 Then DoEditModeNew()
		ElseIf InStr(1, Tmp.Name, "tvlv-area", CompareMethod.Text) = 1 Then 
            clsArea.ShowInLv(Tmp, lv1, lv2)
            ' The category node itself gets a "-" placeholder child when it is empty and allows
            ' only New. Its sub-nodes, the individual entries, get the full edit set.
            If Tmp.Name = "tvlv-area" Then
                If Tmp.GetNodeCount(False) = 0 Then Tmp.Nodes.Add("tvlv-area_x", "-")
                If Not CallerIsLv2 Then DoEditModeNew()
            Else
                If Not CallerIsLv2 Then DoEditModeAll()
                If InStr(1, Tmp.Name, "tvlv-area", CompareMethod.Text) = 1 Then lv12_Unselect(False)
            End If
		ElseIf InStr(1, Tmp.Name, "tvlv-geraet", CompareMethod.Text) = 1 Then 
            clsGeraet.ShowInLv(Tmp, SearchInLv2, lv1, lv2)
            If Tmp.Name = "tvlv-geraet_MX" Then
                If Tmp.GetNodeCount(False) = 0 Then Tmp.Nodes.Add("tvlv-geraet_MX_x", "-")
            ElseIf Tmp.Name = "tvlv-geraet_HX" Then 
                ' The HX category gets its placeholder only in the default version.
                If DEFAULT_ELS_VERSION Then If Tmp.GetNodeCount(False) = 0 Then Tmp.Nodes.Add("tvlv-geraet_HX_x", "-")
            End If
            Select Case Tmp.Name
                ' Category nodes allow only New. Any other device node is a single device and gets
                ' the full edit set plus type-specific extended items.
                Case "tvlv-geraet", "tvlv-geraet_HX", "tvlv-geraet_MX", "tvlv-geraet_X0", "tvlv-geraet_X1"
                    If Not CallerIsLv2 Then
                        DoEditModeNew()
                    End If
                Case Else
                    If Not CallerIsLv2 Then
                        DoEditModeAll()
                        If InStr(1, Tmp.Name, "tvlv-geraet_HX", CompareMethod.Text) = 1 Then
                            ' The third "_" part of the name selects the extended items. Example:
                            ' "tvlv-geraet_HX_41" gives xStr(2) = "41", which is not in the list,
                            ' so the write-data and read-events items are shown. The listed codes
                            ' show none.
                            xStr = Split(Tmp.Name, "_", -1, CompareMethod.Text)
                            Select Case xStr(2)
                                Case "0E", "31", "33", "35", "3D"
                                Case Else
                                    mEditXx_Visible(mEdit_x4) = True
                                    mEditX_Visible(mEdit_WriteData) = True
                                    mEditX_Visible(mEdit_ReadEvents) = True
                                    If DEFAULT_ELS_VERSION Then
                                        lv1.UnSelectAll()
                                    Else
                                        lv12_Unselect(False)
                                    End If
                            End Select
                        ElseIf InStr(1, Tmp.Name, "tvlv-geraet_MX", CompareMethod.Text) = 1 Then 
                            mEditXx_Visible(mEdit_x1) = True
                            mEditX_Visible(mEdit_Connect) = True
                            If DEFAULT_ELS_VERSION Then
                                lv1.UnSelectAll()
                            Else
                                lv12_Unselect(False)
                            End If
                        End If
                    End If
            End Select


            ' The help topic is chosen per device category, in the default version only. Every
            ' other device node falls through to the general topic.
            If DEFAULT_ELS_VERSION Then
                Select Case Tmp.Name
                    Case "tvlv-geraet_HX" : HelpContextID = 4231
                    Case "tvlv-geraet_MX" : HelpContextID = 4241
                    Case "tvlv-geraet_X0" : HelpContextID = 4251
                    Case "tvlv-geraet_X1" : HelpContextID = 4246
                    Case Else : HelpContextID = 4210
                End Select
            End If
        ElseIf InStr(1, Tmp.Name, "tvlv-gruppe", CompareMethod.Text) = 1 Then
            clsGruppe.ShowInLv(Tmp, lv1, lv2)
            If Tmp.Name = "tvlv-gruppe" Then
                If Tmp.GetNodeCount(False) = 0 Then Tmp.Nodes.Add("tvlv-gruppe_x", "-")
                If Not CallerIsLv2 Then DoEditModeNew()
            Else
                If Not CallerIsLv2 Then DoEditModeAll()
                If InStr(1, Tmp.Name, "tvlv-gruppe", CompareMethod.Text) = 1 Then
                    mEditXx_Visible(mEdit_x5) = True
                    mEditX_Visible(mEdit_GroupMembers) = True
                    lv12_Unselect(False)
                End If
            End If
        ElseIf InStr(1, Tmp.Name, "tvlv-user", CompareMethod.Text) = 1 Then
            clsUser.ShowInLv(Tmp, lv1, lv2)
            If Not CallerIsLv2 Then DoEditModeNew()
        ElseIf InStr(1, Tmp.Name, "tvlv-ftagkl", CompareMethod.Text) = 1 Then
            clsFtag.ShowInLv(Tmp, lv1, lv2)
            If Tmp.Name = "tvlv-ftagkl" Then
                If Tmp.GetNodeCount(False) = 0 Then Tmp.Nodes.Add("tvlv-ftagkl_x", "-")
                If Not CallerIsLv2 Then DoEditModeNew()
            Else
                If Not CallerIsLv2 Then DoEditModeAll()
                If InStr(1, Tmp.Name, "tvlv-ftagkl", CompareMethod.Text) = 1 Then lv12_Unselect(False)
            End If
        ElseIf InStr(1, Tmp.Name, "tvlv-szeit", CompareMethod.Text) = 1 Then
            clsSzeit.ShowInLv(Tmp, lv1, lv2)
            If Not CallerIsLv2 Then DoEditModeNew()
        ElseIf InStr(1, Tmp.Name, "tvlv-trspndr", CompareMethod.Text) = 1 Then
            ' The top transponder node disables editing. Its sub-nodes allow New.
            clsTrspndr.ShowInLv(Tmp, SearchInLv2, lv1, lv2)
            If Not CallerIsLv2 Then
                If Tmp.Name = "tvlv-trspndr" Then
                    DoEditModeNone()
                Else
                    DoEditModeNew()
                End If
            End If
            xStr = Split(Tmp.Name, "_", -1, CompareMethod.Text)
            tvlvText = tvlv_SplitX(Tmp.Name, 1)
            ' The second name part is the master-data type number. If it is missing, the number is
            ' set to -1 and the type to "".
            If tvlvText = "" Then
                xUsedStammTypNr = -1
                xUsedStammTyp = ""
            Else
                xUsedStammTypNr = valI(tvlvText)
                xUsedStammTyp = xFeld(xUsedStammTypNr, 4)
            End If
            ' Exactly the menu type whose index equals the number is checked. With -1, none of
            ' items 0 to 4 is checked.
            For z = 0 To 4
                mStamm_Typen.Item(z).Checked = (xUsedStammTypNr = z)
            Next z
            If Tmp.Name = "tvlv-trspndr" Then
                DisableCutAndPaste()
            Else
                EnableCutAndPaste(xUsedStammTypNr)
            End If
        Else
            ' An unknown prefix clears lv1, turns editing off and resets SelectedKey. It exits
            ' before BuildSelectedKey_lv2 runs.
            lv1.Clear(True)
            DoEditModeNone()
            MsgBoxDbg(using2S("Unknown Node.Key: ""#"" in ""#"".!", Tmp.Name, Tmp.Text), MsgBoxStyle.Exclamation, "")
            SelectedKey = ""
            Exit Sub
        End If
		
		BuildSelectedKey_lv2()
		
		' When the list came back empty, all children of the node are removed, placeholder
		' included, so the tree shows no expand marker for an empty branch.
		If lv1.ListItems.Count = 0 Then
			Do Until Tmp.GetNodeCount(False) <= 0
                Tmp.Nodes.RemoveAt(Tmp.FirstNode.Index)
			Loop 
		End If
		
L2: 
		Tmp = Nothing
        Exit Sub
		
ErrorHandler: 
        If DO_DEBUGMODE Then MsgBox1("Error in function: tv1X_Click()" & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "DEBUG")
        Resume L2
        Resume Next
    End Sub
	
	Private Sub tv1_ClickX() Handles tv1.ClickX
        Static InClick As Boolean
		
		' A non-default pointer means work is in progress, so this click is dropped. During this
		' routine's own hourglass, NeedToActualizeTv1 takes the value of InClick, which queues a
		' replay.
		If MousePointer <> 0 Then 
			If MousePointer = 11 Then  '11=MousePointerConstants.vbHourglass
				BeepZ()
				NeedToActualizeTv1 = InClick
			End If
			Exit Sub
		End If
		
        InClick = True
		MousePointer = 11  '11=MousePointerConstants.vbHourglass
        If DO_DEBUGMODE Then
            On Error Resume Next
            ' On Error Resume Next covers a missing selected node while the debug pane shows the
            ' node name.
            sb2.Items(4).Text = " " & tv1.SelectedNode.Name & " "
            On Error GoTo 0
        End If
		' Overwriting lv1's key with "tvlv_refresh" makes the current list look stale. For
		' example, it stops the root branch from skipping its rebuild.
		If CStr(lv2.Tag) = "Key_SelStamms" Then lv1.lKey = "tvlv_refresh"
		' Called as a user click: search in lv2, and update the edit mode.
		tv1X_Click(True, False)
		MousePointer = 0  '0=MousePointerConstants.vbDefault
        InClick = False
		
		' A click dropped during the work above is replayed once per queued request, so the list
		' ends up matching the last selected node.
		Do While NeedToActualizeTv1
			NeedToActualizeTv1 = False
			tv1_ClickX()
		Loop 
		
	End Sub
	
	''' <summary>
	''' Removes all descendants of ParentNode and requires at least one child, since FirstNode is
	''' read without a check. It walks to the last child, then backwards. Grandchildren are removed
	''' first by recursion, and PrevNode is read before each RemoveAt because a removed node loses
	''' its siblings.
	''' </summary>
	Private Sub tv1_RemoveSubNodes(ByVal ParentNode As System.Windows.Forms.TreeNode)
		Dim i As Integer
		Dim Tmp As System.Windows.Forms.TreeNode
        Dim Tmp2 As System.Windows.Forms.TreeNode

		Tmp = ParentNode.FirstNode
        Do
            Tmp2 = Tmp.NextNode
            If Tmp2 Is Nothing Then Exit Do
            Tmp = Tmp2
        Loop
        Do Until Tmp Is Nothing
            If Tmp.GetNodeCount(False) > 0 Then tv1_RemoveSubNodes(Tmp)
            i = Tmp.Index
            Tmp = Tmp.PrevNode
            ParentNode.Nodes.RemoveAt(i)
        Loop
	End Sub
	
    Private Sub tv1_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tv1.BeforeCollapse
		' Passes f0 to UnloadNewFindTvF before any collapse.
		UnloadNewFindTvF(f0)
	End Sub
	
    Private Sub tv1_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tv1.AfterCollapse
		Dim tvNode As System.Windows.Forms.TreeNode
		tvNode = e.Node
		' The root keeps its children. Any other node drops them and gets one placeholder, e.g.
		' "tvlv-gruppe" gets "tvlv-gruppe_x" with text "-", so it can still be expanded.
		If tvNode.Name = "tvlv-root" Then Exit Sub 
		
		If tvNode.GetNodeCount(False) > 0 Then tv1_RemoveSubNodes(tvNode)
		tvNode.Nodes.Add(tvNode.Name & "_x", "-")
	End Sub
	
	Private Sub tv1_DblClick() Handles tv1.DblClick
        Dim Bool_tv1Key As Boolean

        ' Only leaf nodes react. Edit is triggered when the name carries an item part: part 1 for
        ' area, group and holiday-class nodes, and part 2 for devices. Other prefixes never
        ' trigger it. If Edit is disabled, the double-click only beeps.
        If tv1.SelectedNode.GetNodeCount(False) = 0 Then
            Dim xtvlvName0 As String = tvlv_SplitX(tv1.SelectedNode.Name, 0)
            Dim xtvlvName1 As String = tvlv_SplitX(tv1.SelectedNode.Name, 1)
            Dim xtvlvName3 As String = tvlv_SplitX(tv1.SelectedNode.Name, 2)

            If xtvlvName0 = "tvlv-area" Then
                Bool_tv1Key = (xtvlvName1 <> "")
            ElseIf xtvlvName0 = "tvlv-geraet" Then
                Bool_tv1Key = (xtvlvName3 <> "")
            ElseIf xtvlvName0 = "tvlv-gruppe" Then
                Bool_tv1Key = (xtvlvName1 <> "")
            ElseIf xtvlvName0 = "tvlv-ftagkl" Then
                Bool_tv1Key = (xtvlvName1 <> "")
            End If

            If Bool_tv1Key = True Then
                If mEdit_EditMode_Edit.Enabled Then
                    mEdit_EditMode_Edit_Click(mEdit_EditMode_Edit, New System.EventArgs())
                Else
                    BeepZ()
                End If
            End If
        End If
	End Sub
	
	Public Sub Remove_lv1tv1(ByVal tvlvKey As String)
		Dim TmpNode As System.Windows.Forms.TreeNode
        Dim Index2 As Integer
		
		' Removes the node from the tree only if it has a parent, so the root is never removed. It
		' then removes the lv1 item with the same key. Either one may be absent, and an absent one
		' is skipped.
		TmpNode = tv1.FindNode(tvlvKey)
        If TmpNode Is Nothing = False Then
            Index2 = TmpNode.Index
            If TmpNode.Parent Is Nothing = False Then TmpNode.Parent.Nodes.RemoveAt(Index2)
        End If
		
		If lv1.ItemExists(tvlvKey) Then
			Index2 = lv1.ListItems.Item(tvlvKey).Index
			lv1.ListItems.RemoveAt(Index2)
		End If
		
	End Sub
	
	Private Sub UnExpand_tv1()
		Dim PrevRootNodeSelected As Boolean
		
		' True when the selection was anywhere other than root. Only then does the list need
		' rebuilding after the root is selected below.
		PrevRootNodeSelected = tv1.SelectedNode.Name <> "tvlv-root"
		
		' Errors are ignored so a top-level node absent from the tree is simply skipped.
		' USE_AREA_ZUO decides which pair of nodes is collapsed.
		On Error Resume Next
		
		NodeUnExpand(RootNode.Nodes.Item("tvlv-trspndr"))
		NodeUnExpand(RootNode.Nodes.Item("tvlv-szeit"))
		NodeUnExpand(RootNode.Nodes.Item("tvlv-ftagkl"))
		NodeUnExpand(RootNode.Nodes.Item("tvlv-user"))
		NodeUnExpand(RootNode.Nodes.Item("tvlv-gruppe"))
		NodeUnExpand(RootNode.Nodes.Item("tvlv-geraet_X0"))
		NodeUnExpand(RootNode.Nodes.Item("tvlv-geraet_X1"))
		NodeUnExpand(RootNode.Nodes.Item("tvlv-geraet_MX"))
		If USE_AREA_ZUO Then 
			NodeUnExpand(RootNode.Nodes.Item("tvlv-area"))
            NodeUnExpand(RootNode.Nodes.Item("tvlv-hheld"))
        Else
			NodeUnExpand(RootNode.Nodes.Item("tvlv-geraet_HX"))
            NodeUnExpand(RootNode.Nodes.Item("tvlv-geraet"))
        End If
        NodeUnExpand(RootNode.Nodes.Item("tvlv-line"))
		NodeUnExpand(RootNode.Nodes.Item("tvlv-zzone"))
        On Error GoTo 0

        tv1.NodeSelect(RootNode)
		
		If PrevRootNodeSelected Then tv1X_Click(False, False)
		
	End Sub
	
	Public Sub Select_tv1(ByVal tv1Key As String, _
                          ByVal UnexpandNode As Boolean, _
                          ByVal ExpandNode As Boolean)
		Dim TreeNode1 As System.Windows.Forms.TreeNode
		
		' An unknown key does nothing. Collapsing happens before the list is loaded, and expanding
		' after it, so the expand sees the freshly loaded state.
		TreeNode1 = tv1.FindNode(tv1Key)
		If TreeNode1 Is Nothing Then Exit Sub
		tv1.NodeSelect(TreeNode1)
		If UnexpandNode Then NodeUnExpand(TreeNode1)
		tv1X_Click(False, False)
		If ExpandNode Then NodeExpand(TreeNode1)
        TreeNode1 = Nothing
	End Sub
	
	Public Sub Refresh_tv1(ByVal SearchInLv2 As Boolean, _
                           ByVal ReLoadLv2 As Boolean, _
                           ByVal tv1ClickOnly As Boolean)
		
		' Unless only a click is wanted, the selected node is collapsed and lv1.lKey is set to a
		' marker. This keeps tv1X_Click from treating the list as current. "tvlv_refresh" also
		' asks for lv2 to be reloaded.
		If Not tv1ClickOnly Then
			If tv1.SelectedNode.GetNodeCount(False) > 0 Then
				NodeUnExpand(tv1.SelectedNode)
			End If
			If ReLoadLv2 Then
                lv1.lKey = "tvlv_refresh"
            Else
                lv1.lKey = "tvlv_slist"
            End If
		End If
        ' SearchInLv2 is also passed as CallerIsLv2, so a search refresh leaves the edit mode
        ' untouched. Afterwards lv1's key is restored to the node name, and lv2 is clicked only
        ' when searching.
        tv1X_Click(SearchInLv2, SearchInLv2)
        lv1.lKey = tv1.SelectedNode.Name
        If SearchInLv2 Then lv2X_Click()
	End Sub
	
    Private Sub tv1_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tv1.AfterExpand
		UnloadNewFindTvF(f0)
	End Sub
End Class
