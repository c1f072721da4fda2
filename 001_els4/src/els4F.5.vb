' Sets up the els4F window when it loads and mirrors clicks in lv1 onto the items of lv2. On load,
' it copies the mEdit menu into the cmEdit context menu and attaches it to tv1, lv1 and lv2. It
' restores window bounds and panel state from saved settings, fills menu and toolbar texts from
' LG, and adds the tree root. A click in lv1 flows through IsMultiSelect_lv12 and BuildLv2Key,
' which turns row names split on "_" into lv2 keys according to lv2.Tag. It then calls
' lv2.SelectKeyItem and finally BuildSelectedKey_lv2, which stores SelectedKey and refreshes the
' lv2 title. The els4F_loaded flag is set on load and cleared on dispose, so the load code runs
' once for each form instance.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Friend Class els4F
    Inherits System.Windows.Forms.Form

    Private Sub els4F_Load(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim j As Integer

        ' The Load body runs only once until els4F_Disposed clears els4F_loaded again.
        If els4F_loaded = True Then Exit Sub
        els4F_loaded = True

        ' LoadingForm stays True from here on, so lblTitle_TextChanged ignores title changes made
        ' during setup.
        Me.UnloadMode = CONSTS.UnloadModeEnum.ulLoading : LoadingForm = True

        Me.CenterToScreen()

        Me.Text = AppTitle

        'Kopie des Menueinhaltes "Mode" als PopUpMenu nach cmEdit:
        j = 0
        ' Each mEdit entry gets a counterpart inserted at the same index in cmEdit, so both menus
        ' keep matching indexes. Separators become separators. Every other entry becomes an empty
        ' item with a copied image and a numeric string Tag. The Name is copied for both kinds.
        For i = 0 To mEdit.DropDownItems.Count - 1
            If TypeOf mEdit.DropDownItems.Item(i) Is ToolStripSeparator Then
                cmEdit.Items.Insert(i, New ToolStripSeparator)
            Else
                cmEdit.Items.Insert(i, New ToolStripMenuItem)
                cmEdit.Items(i).Tag = CStr(j) : j = j + 1
                ' The tag counter skips 6. For example, eight non-separator entries get the tags
                ' "0" to "5", then "7" and "8".
                If j = 6 Then j = j + 1
                cmEdit.Items(i).Image = mEdit.DropDownItems(i).Image
            End If
            cmEdit.Items(i).Name = mEdit.DropDownItems(i).Name
        Next i

        tv1.ImageList = imgSmallIcons
        tv1.PopupMenu = cmEdit
        tv1.FullRowSelect = False

        lv1.SmallIcons = imgSmallIcons
        lv1.Icons = imgLargeIcons
        lv1.ContextMenuStrip = cmEdit
        lv1.FullRowSelect = False
        lv1.MultiSelect = True

        lv2.SmallIcons = imgSmallIcons
        lv2.Icons = imgLargeIcons
        lv2.ContextMenuStrip = cmEdit
        lv2.FullRowSelect = True
        lv2.MultiSelect = True

        sc2.Dock = System.Windows.Forms.DockStyle.Fill
        picELS.Dock = System.Windows.Forms.DockStyle.Fill

        sc2.Panel1MinSize = 100
        sc2.Panel2MinSize = 50

        lvX.SmallIcons = imgSmallIcons
        lvX.Icons = imgLargeIcons

        ' The stored values, or the defaults 990, 990, 9900 and 6300 when no setting exists, are
        ' passed through CPixelsX and CPixelsY. The checks that follow reset an off-screen
        ' position to 0 and shrink the size to the screen size.
        Me.Left = CPixelsX(CInt(GetSetting(AppTitle, "Settings", els4_LEFT, CStr(990))))
        Me.Top = CPixelsY(CInt(GetSetting(AppTitle, "Settings", els4_TOP, CStr(990))))
        Me.Width = CPixelsX(CInt(GetSetting(AppTitle, "Settings", els4_WIDTH, CStr(9900))))
        Me.Height = CPixelsY(CInt(GetSetting(AppTitle, "Settings", els4_HEIGHT, CStr(6300))))
        If Me.Left > ScreenWidth() Then Me.Left = 0
        If Me.Top > ScreenHeight() Then Me.Top = 0
        If Me.Width > ScreenWidth() Then Me.Width = ScreenWidth()
        If Me.Height > ScreenHeight() Then Me.Height = ScreenHeight()

        ' lv2_Ok is True unless the stored setting is exactly "0", and the default "1" makes it
        ' True. When it is False, panel 2 of sc2 starts collapsed.
        lv2_Ok = Not CBool(GetSetting(AppTitle, "Settings", els4_LV2_OK, "1") = "0")
        mView_lv2Visible.Checked = lv2_Ok
        sc2.Panel2Collapsed = Not lv2_Ok : mView_lv2Maximized.Checked = False
        lv1.View = CToVb8LvView(CInt(GetSetting(AppTitle, "Settings", els4_LV1_LISTMODE, "0")))

        lblTitle.Text = ""

        mFile.Text = LG(17)
        mFile_x0.Visible = False
        mFile_PrnSelect.Text = LG(19)
        mFile_Print.Text = LG(20)
        mFile_Properties.Text = LG(18)
        mFile_Language.Text = LG(796)
        mFile_Login.Text = LG(5)
        mFile_SelectMandant.Text = LG(869)
        mFile_SelectMandant.Tag = LG(870)
        mFile_InsertMandant.Text = LG(871)
        mFile_InsertMandant.Tag = mFile_InsertMandant.Text
        mFile_DbBackup.Text = LG(958)
        mFile_Exit.Text = LG(6)

        mEdit.Text = LG(21)
        mEdit_x0.Visible = False
        mEdit_EditMode_New.Text = LG(22)
        mEdit_EditMode_Edit.Text = LG(23)
        mEdit_EditMode_Cut.Text = LG(24)
        mEdit_EditMode_Copy.Text = LG(25)
        mEdit_EditMode_Paste.Text = LG(26)
        mEdit_EditMode_Delete.Text = LG(27)
        mEdit_Connect.Text = LG(1146)
        mEdit_PrintForm.Text = LG(1151)
        Dim c As String : c = " (*.csv)"
        mEdit_PrintCSV.Text = LG(1508) & c
        mEdit_ShowCards.Text = LG(1077)
        mEdit_WriteData.Text = LG(44)
        mEdit_ReadEvents.Text = LG(46)
        mEdit_GroupMembers.Text = LG(64)
        mEdit_HheldMode.Text = LG(1281)

        mView.Text = LG(28)
        mView_x0.Visible = False
        mView_ListMode(0).Text = LG(29)
        mView_ListMode(1).Text = LG(30)
        mView_ListMode(2).Text = LG(31)
        mView_ListMode(3).Text = LG(32)
        mView_lv2Visible.Text = LG(987)
        mView_lv2Maximized.Text = LG(988)
        mView_Refresh.Text = LG(33)

        mConfig.Text = LG(34)
        mConfig_x0.Visible = False
        mConfig_Timezone.Text = LG(35)
        mConfig_Line.Text = LG(1112)
        mConfig_Hheld.Text = LG(1057)
        mConfig_Area.Text = LG(1043) & " (" & LG(67) & ")"
        mConfig_Device.Text = LG(36)
        mConfig_Device_AS.Text = LG(1073)
        mConfig_Device_X1.Text = ""
        mConfig_Device_X0.Text = ""
        mConfig_Group.Text = LG(900)
        mConfig_User.Text = LG(37)
        mConfig_Holiday.Text = LG(38)
        mConfig_Summertime.Text = LG(39)
        mConfig_Upgrade.Text = LG(40)

        mStamm.Text = LG(41)
        mStamm_x0.Visible = False
        mStamm_Search.Text = LG(42)
        mStamm_KomGeh.Text = LG(942)
        ' This text is reused below for the other "_Start" items, so it must be set before them.
        mStamm_KomGeh_Start.Text = LG(53) & " ..."
        mStamm_Aufenthalt.Text = LG(941)
        mStamm_Aufenthalt_Start.Text = mStamm_KomGeh_Start.Text
        mStamm_TempRechte.Text = LG(1332)
        mStamm_TempRechte_Start.Text = mStamm_KomGeh_Start.Text
        ' A leading "&" marks the access key of a WinForms menu item.
        mStamm_TrsProgCheck.Text = "&" & LG(1531)
        mStamm_Blacklist.Text = "&" & LG(1445)

        mDalbeVio.Text = LG(43)
        mDalbeVio_x0.Visible = False
        mDalbeVio_WriteData.Text = LG(44)
        mDalbeVio_PDAGate.Text = "ELS&4PDA Gateway"
        mDalbeVio_PDAGate_Start.Text = mStamm_KomGeh_Start.Text
        mDalbeVio_Handheld.Text = LG(45) & " " & LG(11)
        mDalbeVio_ReadEvents.Text = LG(46)
        mDalbeVio_History.Text = LG(47)
        mDalbeVio_EvtExport.Text = LG(1339)
        mDalbeVio_EvtExport_Start.Text = mStamm_KomGeh_Start.Text
        mDalbeVio_ReadCards.Text = LG(1169)
        mDalbeVio_ShowCards.Text = LG(1077)
        ' The literal " (Microsoft Excel - &" is placed between two LG texts.
        mExcCom_ShowCards.Text = LG(380) & " (Microsoft Excel - &" & LG(1091) & ")"
        ' The Tag stores the same text as the caption, so the caption can be rebuilt from the Tag
        ' later.
        mDalbeVio_SetPort.Tag = LG(48) : mDalbeVio_SetPort.Text = mDalbeVio_SetPort.Tag
        mDalbeVio_Search.Text = LG(42)
        mDalbeVio_Alarm.Text = LG(1295)
        mDalbeVio_Alarm_Start.Text = mStamm_KomGeh_Start.Text

        mJournal.Text = LG(49)
        mJournal_x0.Visible = False
        mJournal_Anzeigen.Text = LG(50)

        mZeitausw.Text = LG(51)
        mZeitausw_x0.Visible = False
        mZeitausw_Anzeigen.Text = LG(50)

        mLine.Text = LG(52)
        mLine_x0.Visible = False
        mLine_Start.Text = LG(53) & " ..."
        mLine_Stop.Text = LG(54) & " ..."
        mLine_Properties.Text = LG(23)

        mHelp.Text = LG(55)
        mHelp_x0.Visible = False
        mHelp_Contents.Text = LG(56)
        mHelp_Info1.Text = LG(57)
        mHelp_License.Text = LG(1148)

        ' Each tooltip repeats the text of the menu entry it belongs to, passed through TTText.
        ' That is why these lines must run after the menu captions are set. Indexes 3, 7, 14, 19
        ' and 21 get no settings here.
        With tbToolBar
            .ImageList = imgButtonIcons
            .Items(1).ToolTipText = ""
            .Items(2).ToolTipText = ""

            .Items.Item(4).ToolTipText = TTText((mFile_Print.Text)) : .Items.Item(4).ImageIndex = 3
            .Items.Item(5).ToolTipText = TTText((mFile_Properties.Text)) : .Items.Item(5).ImageIndex = 11
            .Items.Item(6).ToolTipText = TTText((mFile_Login.Text)) : .Items.Item(6).ImageIndex = 5

            .Items.Item(8).ToolTipText = TTText((mEdit_EditMode_New.Text)) : .Items.Item(8).ImageIndex = 6
            .Items.Item(9).ToolTipText = TTText((mEdit_EditMode_Edit.Text)) : .Items.Item(9).ImageIndex = 7
            .Items.Item(10).ToolTipText = TTText((mEdit_EditMode_Cut.Text)) : .Items.Item(10).ImageIndex = 4
            .Items.Item(11).ToolTipText = TTText((mEdit_EditMode_Copy.Text)) : .Items.Item(11).ImageIndex = 8
            .Items.Item(12).ToolTipText = TTText((mEdit_EditMode_Paste.Text)) : .Items.Item(12).ImageIndex = 9
            .Items.Item(13).ToolTipText = TTText((mEdit_EditMode_Delete.Text)) : .Items.Item(13).ImageIndex = 10

            .Items.Item(15).ToolTipText = TTText((mView_ListMode(0).Text)) : .Items.Item(15).ImageIndex = 12
            .Items.Item(16).ToolTipText = TTText((mView_ListMode(1).Text)) : .Items.Item(16).ImageIndex = 13
            .Items.Item(17).ToolTipText = TTText((mView_ListMode(2).Text)) : .Items.Item(17).ImageIndex = 14
            .Items.Item(18).ToolTipText = TTText((mView_ListMode(3).Text)) : .Items.Item(18).ImageIndex = 15

            .Items.Item(20).ToolTipText = TTText((mView_Refresh.Text)) : .Items.Item(20).ImageIndex = 16

            .Items.Item(22).ToolTipText = TTText(LG(580)) : .Items.Item(22).ImageIndex = 2
            .Items.Item(23).ToolTipText = TTText(LG(1032))
        End With

        ' Status bar panels 5 to 7 stretch in debug mode and are hidden otherwise. lv1_ClickX
        ' writes the clicked row name into sb2 item 5 only in debug mode.
        If DO_DEBUGMODE Then
            _sb2_Panel5.Spring = True
            _sb2_Panel6.Spring = True
            _sb2_Panel7.Spring = True
        Else
            _sb2_Panel5.Visible = False
            _sb2_Panel6.Visible = False
            _sb2_Panel7.Visible = False
        End If

        Load_Bitmap("els4.pic", picELS)

        tv1.ShowRootLines = False
        tv1.DisableNextSelectClick()

        ' The root node is named "tvlv-root". lv1X_Click compares the selected tree node against
        ' this name.
        RootNode = tv1.Nodes.Add("tvlv-root", AppTitle, 34) : RootNode.SelectedImageIndex = 34

        ' A remote instance with ELS_NoVisible set calls els4F_Shown directly instead of waiting
        ' for the form to be shown. Other remote instances start minimized, and local instances
        ' restore the saved window state, with 0 as the default.
        If IsRemoteApplication Then
            If ELS_NoVisible Then
                Call els4F_Shown(Me, New System.EventArgs)
            Else
                Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
            End If
        Else
            Me.WindowState = CFormWindowState(CInt(GetSetting(AppTitle, "Settings", "els4F_WindowState", CStr(0))))
        End If

    End Sub

    ''' <summary>
    ''' A close started by the user is cancelled here, and StartUnloadTimer is called instead.
    ''' Closes with any other UnloadMode go through.
    ''' </summary>
    Private Sub els4F_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            StartUnloadTimer() : e.Cancel = True : Exit Sub
        End If
    End Sub

    Private Sub els4F_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        ' Clearing both flags lets a new instance of the form run els4F_Load and its Shown logic
        ' again.
        els4F_ShownDone = False

        els4F_loaded = False

    End Sub

    Private Sub lblTitle_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblTitle.TextChanged
        If LoadingForm Then Exit Sub
        ' The first title change after loading hides picELS and shows lv2, but only when lv2 is
        ' enabled or maximized.
        If (lv2_Ok Or lv2_Maximized) And picELS.Visible Then picELS.Visible = False : lv2.Visible = True
    End Sub

    ''' <summary>
    ''' Returns True when lv12 holds a selection that must be treated as several items. Nothing
    ''' selected, or no SelectedItem, returns False. With one selected item, it returns True only
    ''' when that item is not lv12.SelectedItem. With two or more, it returns True and sets
    ''' AllSelected when every item in the list is selected. In all other cases the caller's
    ''' AllSelected is left unchanged.
    ''' </summary>
    Private Function IsMultiSelect_lv12(ByVal lv12 As skctrl4.ctrl_lv, ByRef AllSelected As Boolean) As Boolean
        Dim i As Integer
        Dim lvi As ListViewItem
        Dim ModSelectedItem As String
        Dim ItemCount As Integer
        Dim SelectCount As Integer

        If lv12.SelectedItem Is Nothing Then Exit Function
        ModSelectedItem = lv12.SelectedItem.Name : ItemCount = lv12.ListItems.Count

        With lv12
            SelectCount = .SelectCount
            Select Case SelectCount
                Case 0 ' - nichts selektiert
                    Exit Function
                Case 1 ' - ein Element selektiert
                    For i = 0 To .SelectCount - 1
                        lvi = .SelectedItems(i)
                        If lvi.Name <> ModSelectedItem Then
                            Return True
                        End If
                    Next i
                Case Else ' - mehrere Elemente selektiert
                    AllSelected = SelectCount = ItemCount
                    Return True
            End Select
        End With

    End Function

    ''' <summary>
    ''' Maps the parts of an lv1 row name to the key of the matching lv2 item, choosing the format
    ''' by lv2.Tag. When DoEditMode is True, it also sets the edit mode: none for "Key_nothing",
    ''' new-only for incomplete entries, and all for the other handled types. An unknown Tag, a
    ''' "Key_nothing" Tag, a database error or a runtime error all return "". SplitKey is an array,
    ''' so the writes to SplitKey(1) below change the caller's array.
    ''' </summary>
    Private Function BuildLv2Key(ByVal SplitKey() As String, ByVal DoEditMode As Boolean, ByRef DbError As Boolean) As String

        Dim Key As String

        Key = ""

        On Error GoTo Err_BuildLv2Key

        Select Case CStr(lv2.Tag)

            Case "Key_nothing"

                If DoEditMode Then DoEditModeNone()

                GoTo Exit_BuildLv2Key

            Case "Key_Zeitzonen" 'Keytyp: Z-Nr

                Key = "Z-" & str0S(SplitKey(1), 3)
                If DoEditMode Then DoEditModeAll()

            Case "Key_Lines"

                Key = "LINE-" & str0S(SplitKey(1), 3)
                If DoEditMode Then DoEditModeAll()

            Case "Key_Handhelds"

                ' The device type is looked up from the number in part 2 and written into part 1.
                ' If the lookup reports DbError, the function returns an empty key.
                SplitKey(1) = Get_DeviceTyp(SplitKey(2), DbError) : If DbError Then GoTo Exit_BuildLv2Key

                Key = using2S("D-#-#", SplitKey(1), SplitKey(2))
                If DoEditMode Then DoEditModeAll()

            Case "Key_Areas"

                Key = using2S("D-#-#", "FF", SplitKey(2))
                If DoEditMode Then DoEditModeAll()

            Case "Key_Area_Devices"

                Key = using2S("D-#-#", SplitKey(3), SplitKey(4))
                If DoEditMode Then DoEditModeAll()

            Case "Key_Devices"

                ' The number of parts picks which two parts form the device key, always the last
                ' two. For example, "a_b_c_d" has UBound 3 and uses "c" and "d". With only three
                ' parts, the type is looked up from part 2 as for handhelds.
                Select Case UBound(SplitKey)

                    Case 2

                        SplitKey(1) = Get_DeviceTyp(SplitKey(2), DbError) : If DbError Then GoTo Exit_BuildLv2Key

                        Key = using2S("D-#-#", SplitKey(1), SplitKey(2))
                        If DoEditMode Then DoEditModeAll()

                    Case 3

                        Key = using2S("D-#-#", SplitKey(2), SplitKey(3))
                        If DoEditMode Then DoEditModeAll()

                    Case 4

                        Key = using2S("D-#-#", SplitKey(3), SplitKey(4))
                        If DoEditMode Then DoEditModeAll()

                    Case 5

                        Key = using2S("D-#-#", SplitKey(4), SplitKey(5))
                        If DoEditMode Then DoEditModeAll()

                End Select

            Case "Key_Gruppen"

                Key = "G-" & str0S(SplitKey(1), 4)
                If DoEditMode Then DoEditModeAll()

            Case "Key_Group_Devices"

                Key = using2S("D-#-#", SplitKey(2), SplitKey(3))
                If DoEditMode Then DoEditModeAll()

            Case "Key_Users"

                Key = "U-" & str0S(SplitKey(1), 3)
                If DoEditMode Then DoEditModeAll()

            Case "Key_FTagKalender"

                Key = "FTKL-" & str0S(SplitKey(1), 3)
                If DoEditMode Then DoEditModeAll()

            Case "Key_Feiertage"

                Key = "FTAG-" & str0S(SplitKey(2), 3)
                If DoEditMode Then DoEditModeAll()

            Case "Key_Sommerzeit"

                Key = "S-" & str0S(SplitKey(1), 3)
                If DoEditMode Then DoEditModeAll()

            Case "Key_Stamms", "Key_SelStamms"

                Select Case UBound(SplitKey)

                    Case 2

                        ' Only names with exactly three parts give a key. Any other count returns
                        ' "" and, in edit mode, allows only "new".
                        SplitKey(1) = Get_TransponderTyp(valI(SplitKey(2)), DbError) : If DbError Then GoTo Exit_BuildLv2Key

                        Key = using2S("S-#-#", SplitKey(1), SplitKey(2))

                        If DoEditMode Then

                            DoEditModeAll()
                            ' The form print entry and its separator are shown only when the entry
                            ' is enabled.
                            If mEdit_PrintForm.Enabled Then mEditXx_Visible(mEdit_x2) = True : mEditX_Visible(mEdit_PrintForm) = True

                            If mEdit_PrintCSV.Enabled Then
                                Dim cVisible As Boolean
                                ' The CSV entry and its separator are shown only when lv1 or lv2
                                ' has more than one selected item.
                                cVisible = Not (lv1.SelectCount <= 1 AndAlso lv2.SelectCount <= 1)
                                mEditXx_Visible(mEdit_x7) = cVisible : mEditX_Visible(mEdit_PrintCSV) = cVisible
                            End If

                        End If

                    Case Else

                        If DoEditMode Then DoEditModeNew()

                End Select

            ' Only the raw type part is appended here, without padding, and the edit mode is left
            ' unchanged.
            Case "Key_StammTypen"

                Key = "STYP-" & SplitKey(1)

        End Select

Exit_BuildLv2Key:

        BuildLv2Key = Key

        Exit Function

Err_BuildLv2Key:

        ' On any runtime error, a debug message box is shown, and the key built so far is
        ' returned. That key is usually still "".
        MsgBoxDbg("Error in function: BuildLv2Key()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume Exit_BuildLv2Key

    End Function

    ''' <summary>
    ''' Mirrors the current lv1 selection onto lv2 and then updates SelectedKey and the edit state.
    ''' A right click on an empty lv1 only switches to new mode.
    ''' </summary>
    Private Sub lv1X_Click()
        If lv1.SelectedItem Is Nothing Then
            If lv1RightButton And lv1.ListItems.Count = 0 Then DoEditModeNew()
            Exit Sub
        End If

        On Error GoTo Err_lv1X_Click

        Dim i As Integer
        Dim j As Integer

        Dim SplitKey() As String
        Dim NewKey As String

        Dim ToSelect As Boolean
        Dim IsMultiSelect As Boolean
        Dim AllSelected As Boolean
        Dim DO_ShiftSelectMode As Boolean
        Dim DoRound2 As Boolean

        Dim row1 As System.Windows.Forms.ListViewItem

        Dim DbError As Boolean
        Dim Key1 As String

        SplitKey = Split(lv1.SelectedItem.Name, "_", -1, CompareMethod.Text)

        ' ToSelect is the negation of lv1.SelectedItem.Selected and is passed on to SelectKeyItem
        ' for Key1.
        ToSelect = Not lv1.SelectedItem.Selected

        IsMultiSelect = IsMultiSelect_lv12(lv1, AllSelected)

        ' When every lv1 row is selected and DEFAULT_ELS_VERSION is set, a tree node whose name
        ' starts with "tvlv-geraet" falls back to row-by-row selection instead of selecting all of
        ' lv2.
        If Not AllSelected Then

            DO_ShiftSelectMode = lv1.ShiftSelected

        ElseIf DEFAULT_ELS_VERSION Then

            If InStr(1, tv1.SelectedNode.Name, "tvlv-geraet", CompareMethod.Text) = 1 Then
                AllSelected = False
                DO_ShiftSelectMode = True
            End If

        End If

        ' This call also sets the edit mode for the clicked row. The calls inside the loop pass
        ' False so that they only build keys.
        Key1 = BuildLv2Key(SplitKey, True, DbError) : If DbError Then GoTo Exit_lv1X_Click

        Do

            If AllSelected Then

                lv2.SelectAll()

            ElseIf DO_ShiftSelectMode Then

                j = 0
                ' Every selected lv1 row other than the clicked one is selected in lv2 by its own
                ' key. j counts these rows, so SelectKeyItem receives False as the third argument
                ' for the first of them and True after that.
                For i = 0 To lv1.SelectCount - 1

                    row1 = lv1.SelectedItems(i)
                    SplitKey = Split(row1.Name, "_", -1, CompareMethod.Text)
                    NewKey = BuildLv2Key(SplitKey, False, DbError) : If DbError Then GoTo Exit_lv1X_Click

                    If NewKey <> Key1 Then

                        incrI(j, 1)

                        DoRound2 = row1.Selected
                        lv2.SelectKeyItem(NewKey, Not DoRound2, j > 1, False)

                    End If

                Next i
                row1 = Nothing

            End If

            ' The clicked row's key is handled last, using the multi-select result from
            ' IsMultiSelect_lv12.
            lv2.SelectKeyItem(Key1, ToSelect, IsMultiSelect, True)

            ' The loop runs at most twice. If the counts differ after the first pass and tv1 is
            ' not on "tvlv-root", the loop repeats in shift-select mode, which always exits after
            ' that pass. For example, if lv1 has 3 rows selected but lv2 only 1, the second pass
            ' walks all three rows.
            If AllSelected Or DO_ShiftSelectMode Then Exit Do 'break out of Do

            If lv1.SelectCount = lv2.SelectCount Then 'SelectedCount: lv1=lv2 'break out of Do

                Exit Do

            Else

                If tv1.SelectedNode.Name <> "tvlv-root" Then

                    DO_ShiftSelectMode = True

                Else

                    Exit Do 'break out of Do

                End If

            End If

        Loop

        BuildSelectedKey_lv2()
        '*--- Enable Edit Datacom (DalbeVio)
        EnableEditDalbevio()
        '*--- Enable Edit Datacom (DalbeVio)

Exit_lv1X_Click:

        Exit Sub

Err_lv1X_Click:

        ' Error 35600 is ignored silently while lv2.PageCount is below 1. Every other error shows
        ' a debug message.
        If Err.Number = 35600 Then If lv2.PageCount < 1 Then Resume Exit_lv1X_Click

        MsgBoxDbg("Error in function: lv1X_Click()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")

        Resume Exit_lv1X_Click

    End Sub 'lv1X_Click()

    Private Sub lv1_ClickX() Handles lv1.ClickX

        ' The pointer is set to 11 for the whole click handling and reset to 0 afterwards.
        Me.MousePointer = 11

        If ELS_4.DO_DEBUGMODE Then
            ' Errors are suppressed so that reading the name with no selected row cannot raise an
            ' error. The handler then returns to normal error handling.
            On Error Resume Next
            sb2.Items(5).Text = " " & lv1.SelectedItem.Name & " "
            On Error GoTo 0
        End If

        Call lv1X_Click()

        Me.MousePointer = 0

    End Sub

    ''' <summary>
    ''' Opens the tree node that matches the double-clicked lv1 row. The row name is tried first. If
    ''' no node has that name, lv1.lKey is tried instead: its node is selected and either expanded,
    ''' when it has children, or its lv2 selection is opened through lv2_DblClick. The key
    ''' "tvlv-seltrspndr" with no node also opens the lv2 selection.
    ''' </summary>
    Private Sub lv1X_DblClick()
        If lv1.SelectedItem Is Nothing Then Exit Sub

        On Error GoTo Err_lv1X_DblClick

        Dim Key1 As String, Key2 As String
        Dim Node As System.Windows.Forms.TreeNode
        Dim Node2 As System.Windows.Forms.TreeNode

        Key1 = lv1.SelectedItem.Name : Key2 = lv1.lKey

        Node = tv1.FindNode(Key1)
        If Node Is Nothing Then 'Suchen anhand des Keys
            Node2 = tv1.FindNode(Key2)
            If Node2 Is Nothing Then
                If Key2 = "tvlv-seltrspndr" Then
                    Call BuildSelectedKey_lv2()
                    Call lv2_DblClick()
                End If
            Else
                tv1.NodeSelect(Node2)
                ' An already expanded node needs no further action.
                If Node2.IsExpanded Then

                Else
                    If Node2.GetNodeCount(False) > 0 Then
                        NodeExpand(Node2)
                    Else
                        Call BuildSelectedKey_lv2()
                        Call lv2_DblClick()
                    End If 'Node2.GetNodeCount(False) > 0?
                End If 'Node2.IsExpanded?
            End If 'Node2 Is Nothing?
        End If 'Node Is Nothing?

        ' The row name is searched again after the lKey branch. Whenever a node with that name is
        ' found, it is selected and tv1X_Click(False, False) is run.
        If Node Is Nothing Then
            Node = tv1.FindNode(Key1)
        End If
        If Node Is Nothing Then
        Else
            tv1.NodeSelect(Node) : tv1X_Click(False, False)
        End If

Exit_lv1X_DblClick:

        Exit Sub

Err_lv1X_DblClick:

        ' Errors are reported only in debug mode and otherwise ignored.
        If ELS_4.DO_DEBUGMODE Then MsgBoxDbg("Error in function: lv1X_DblClick()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume Exit_lv1X_DblClick

    End Sub

    Private Sub lv1_DblClick() Handles lv1.DblClick

        Me.MousePointer = 11

        lv1X_DblClick()

        Me.MousePointer = 0

    End Sub

    ''' <summary>
    ''' SelectedKey becomes the name of lv2.SelectedItem only when that item exists and is actually
    ''' selected; otherwise it is "". The lv2 title is refreshed in every case.
    ''' </summary>
    Private Sub BuildSelectedKey_lv2()

        If lv2.SelectedItem Is Nothing Then
            SelectedKey = ""
        Else
            If Not lv2.SelectedItem.Selected Then
                SelectedKey = ""
            Else
                SelectedKey = lv2.SelectedItem.Name
            End If
        End If

        lv2_RefreshTitle()

    End Sub

End Class
