''' <summary>
''' Shows a list view of devices and lets the user open the record behind a row, then reports
''' whether that record or the device's rights changed. Closing is routed through a short timer: a
''' user close or Esc cancels the close and starts the timer, and its tick calls Unload, which saves
''' size and window state and closes with UnloadMode set so FormClosing lets it pass. Load runs once
''' per instance, guarded by the shared cardreadF_loaded flag that Disposed clears, and Shown does
''' its setup only while InitDone is False. Toolbar buttons dispatch by Tag to the menu handlers, so
''' both paths share one implementation.
''' </summary>
Friend Class cardreadF
	Inherits System.Windows.Forms.Form

    Dim imgList1 As ImageList
    Dim imgList2 As ImageList

    Dim f1 As findlvF

    Private WithEvents UnloadTimer As New Timer

    ''' <summary>
    ''' Offset from a view mode index (0 to 3) to its toolbar item, so modes map to items 4 to 7,
    ''' the same items that get view tooltips in Load.
    ''' </summary>
    Const LISTVIEW_BUTTON As Short = 4

    ''' <summary>
    ''' Starts as ulUser; FormClosing cancels a close only while the mode is ulUser.
    ''' </summary>
    Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    ''' <summary>
    ''' Defers Unload to a timer tick about 40 ms later, outside the current key, menu or closing
    ''' handler. Setting ulUnload at once means a FormClosing raised meanwhile is not cancelled
    ''' again.
    ''' </summary>
    Private Sub StartUnloadTimer()

        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True

        UnloadMode = CONSTS.UnloadModeEnum.ulUnload

    End Sub
    ''' <summary>
    ''' Passes the find form to UnloadNewFindLvF first. Maximized stores only state 2 and keeps the
    ''' earlier saved size; normal stores width, height and state 0; minimized stores nothing, so
    ''' the previous values stay. InitDone is reset so the next Shown repeats its setup.
    ''' </summary>
    Public Sub Unload()
        UnloadNewFindLvF(f1)
        If Me.WindowState = FormWindowState.Minimized Then
        ElseIf Me.WindowState = FormWindowState.Maximized Then
            SaveSetting(AppTitle, "Settings", "cardreadF_WindowState", CStr(2))
        Else
            SaveSetting(AppTitle, "Settings", "cardreadF_PWidth", CStr(Me.Width))
            SaveSetting(AppTitle, "Settings", "cardreadF_PHeight", CStr(Me.Height))
            SaveSetting(AppTitle, "Settings", "cardreadF_WindowState", CStr(0))
        End If

        InitDone = False
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()

    End Sub
    Private FormMousePtr As Integer

    ''' <summary>
    ''' Maps cursor codes to cursors: 11 is wait, 13 is app-starting and 0 is default.
    ''' </summary>
    Private Property MousePointer() As Integer
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 11
                    Me.Cursor = Cursors.WaitCursor
                Case 13
                    Me.Cursor = Cursors.AppStarting
                Case 0
                    Me.Cursor = Cursors.Default
                Case Else
                    ' Any other code raises runtime error 5, after the code has already been
                    ' stored in FormMousePtr.
                    Err.Raise(5)
            End Select
        End Set
        Get
            MousePointer = FormMousePtr
        End Get
    End Property
    ''' <summary>
    ''' Keys with Shift, Control or Alt held are ignored here and in KeyUp.
    ''' </summary>
    Private Sub cardreadF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.Shift Or e.Control Or e.Alt) Then
            Exit Sub
        End If

        Select Case (e.KeyCode)
            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(6410)
        End Select
        ' Records whether the last unmodified key pressed in this form was Escape. KeyUp closes
        ' only when Escape was both pressed and released here, so an Escape pressed elsewhere and
        ' released over this form does nothing.
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape
                EscKeyDown = True
            Case Else
                EscKeyDown = False
        End Select
    End Sub
    Private Sub cardreadF_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If (e.Shift Or e.Control Or e.Alt) Then
            Exit Sub
        End If

        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape
                If EscKeyDown Then
                    StartUnloadTimer()
                    Exit Sub
                End If
        End Select
    End Sub

    Private InitDone As Boolean
    Private EscKeyDown As Boolean
    Private PrintIsActive As Boolean
    Private StammIsActive As Boolean

    Private Sub cardreadF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        EscKeyDown = False
        If Not Me.InitDone Then

            ' DoEvents lets the wait cursor appear before the setup runs.
            Me.MousePointer = 11
            System.Windows.Forms.Application.DoEvents()

            ' Checks toolbar item 7, the button for view mode 3.
            CType(Me.tbToolBar.Items.Item(LISTVIEW_BUTTON + 3), System.Windows.Forms.ToolStripButton).Checked = True

            Me.lvCardread.Tag = "Key_nothing"

            Me.InitDone = True
            Me.BringToFront()
            Me.MousePointer = 0

        End If

        ' Runs on every Shown, so later user closes are intercepted again.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser

    End Sub
    Private Sub cardreadF_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' The list view's automatic back colour is enabled only while this form is active;
        ' Deactivate disables it.
        Me.lvCardread.DisableBackColorAutoSet = False

        ' While a record edit or a print started from this form is running, activation keeps this
        ' form in front.
        If Me.StammIsActive Or Me.PrintIsActive Then
            Me.BringToFront()
        End If

    End Sub

    Private Sub cardreadF_Deactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate

        Me.lvCardread.DisableBackColorAutoSet = True

    End Sub
    ''' <summary>
    ''' Lets callers run the Load setup directly; the cardreadF_loaded flag then stops the real Load
    ''' event from repeating it.
    ''' </summary>
    Public Sub LoadForm()
        Call cardreadF_Load(Me, New System.EventArgs())
    End Sub
    Private Sub cardreadF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If cardreadF_loaded Then Exit Sub
        cardreadF_loaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        ' Saved size defaults to 433 by 266 and is clamped below to the primary screen bounds.
        Me.Width = ELS4_FCT.valI(GetSetting(AppTitle, "Settings", "cardreadF_PWidth", CStr(433)))
        Me.Height = ELS4_FCT.valI(GetSetting(AppTitle, "Settings", "cardreadF_PHeight", CStr(266)))

        If Me.Width > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width Then
            Me.Width = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        End If
        If Me.Height > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height Then
            Me.Height = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
        End If

        Call Me.CenterToScreen()

        imgList1 = imgLargeIcons
        imgList2 = imgSmallIcons
        Me.lvCardread.Icons = imgList1
        Me.lvCardread.SmallIcons = imgList2

        Me.Text = ELS_4.ELS4_INFO & LG(1075)

        Me.lblTitle.Text = LG(1079) '" ListView:"
        Me.lvCardread.ColumnHeaders.Add(LG(337), CPixelsX(1885)) '"Device Name"
        Me.lvCardread.ColumnHeaders.Add(LG(255), CPixelsX(1885)) '"Device Id"
        Me.lvCardread.ColumnHeaders.Add(LG(169), CPixelsX(750), HorizontalAlignment.Center) '"ComPort"
        ' Width is the larger of 1200 and LeserNrLen times 105 before CPixelsX: a length of 10
        ' gives 1050, so 1200 is used, while 16 gives 1680.
        Me.lvCardread.ColumnHeaders.Add(leser, CPixelsX(MaxI(1200, DEVICE1.LeserNrLen * 105)), HorizontalAlignment.Center) '"Card Reader Model"
        Me.lvCardread.ColumnHeaders.Add(LG(673), CPixelsX(1500), HorizontalAlignment.Center) '"Time zone stored / read"
        ' The remaining columns appear only for a DBA user, each group behind its own further
        ' condition.
        If ELS_4.UserIsDBA Then
            Me.lvCardread.ColumnHeaders.Add(LG(674), CPixelsX(1800)) '"Transponder"
            If MANDANTEN_VERSION Then
                Me.lvCardread.ColumnHeaders.Add(LG(291), CPixelsX(685), HorizontalAlignment.Center) 'Kartentyp
            End If
            If (XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES) AndAlso Not IsInsertFromExcel Then
                Me.lvCardread.ColumnHeaders.Add(LG(1180), CPixelsX(1500)) 'Version
                Me.lvCardread.ColumnHeaders.Add(LG(525), CPixelsX(1560), HorizontalAlignment.Center) 'Secure-Off
                Me.lvCardread.ColumnHeaders.Add(LG(1170), CPixelsX(1560), HorizontalAlignment.Center) 'Online-Version
                Me.lvCardread.ColumnHeaders.Add(LG(1172), CPixelsX(2100)) 'Secure-Alarm Relais
            End If
        End If

        Me.mFile.Text = LG(17) '"mFile"
        Me.mFile_Print.Text = LG(20) '"print"
        Me.mFile_Exit.Text = LG(6) '"exit"
        Me.mView.Text = LG(28) '"mView"
        Me.mView_ListMode.Item(0).Text = LG(29) '"large"
        Me.mView_ListMode.Item(1).Text = LG(30) '"small"
        Me.mView_ListMode.Item(2).Text = LG(31) '"list"
        Me.mView_ListMode.Item(3).Text = LG(32) '"details"

        ' Tooltips come from the translated menu texts, so the toolbar and menu always show the
        ' same wording; items 0 and 3 get none.
        Me.tbToolBar.Items(1).ToolTipText = TTText(Me.mFile_Print.Text)
        Me.tbToolBar.Items(2).ToolTipText = TTText(Me.mFile_Exit.Text)
        Me.tbToolBar.Items(4).ToolTipText = TTText(Me.mView_ListMode.Item(0).Text)
        Me.tbToolBar.Items(5).ToolTipText = TTText(Me.mView_ListMode.Item(1).Text)
        Me.tbToolBar.Items(6).ToolTipText = TTText(Me.mView_ListMode.Item(2).Text)
        Me.tbToolBar.Items(7).ToolTipText = TTText(Me.mView_ListMode.Item(3).Text)

        Me.tbToolBar.ImageList = imgButtonIcons

        ' Image indexes 0 to 5 go to buttons 2, 3, 5, 6, 7 and 8 in order.
        Me._tbToolBar_Button2.ImageIndex = 0
        Me._tbToolBar_Button3.ImageIndex = 1
        Me._tbToolBar_Button5.ImageIndex = 2
        Me._tbToolBar_Button6.ImageIndex = 3
        Me._tbToolBar_Button7.ImageIndex = 4
        Me._tbToolBar_Button8.ImageIndex = 5

        EscKeyDown = False

        ' Restored after sizing and centering; the stored value is 2 for maximized and 0 for
        ' normal, as written by Unload.
        Me.WindowState = CFormWindowState(valI(GetSetting(AppTitle, "Settings", "cardreadF_WindowState", CStr(0)))) '0: Normal

        Exit Sub

    End Sub
    Private Sub cardreadF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' A user close is cancelled and replaced by the timed Unload, which calls Close again with
        ' UnloadMode already ulUnload.
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then 'ESC
            StartUnloadTimer()
            e.Cancel = True
            Exit Sub
        End If

    End Sub
    Private Sub cardreadF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Cleared so a new instance of the form can run its Load setup.
        cardreadF_loaded = False
    End Sub

    Private Sub lvCardread_DblClick() Handles lvCardread.DblClick

        ' Without a selected row the handler only beeps.
        If Me.lvCardread.SelectedItem Is Nothing Then
            BeepZ()
            Exit Sub
        End If

        Dim isModifiedStamm As Boolean, d_nr As Integer
        Dim Msg As String, StammKurz_saved As String
        Dim SNr As Integer, S_REC As Integer
        Dim StammTyp As String, Bezeichng As String, Datei As String, DateiStamm As String
        Dim DBaseTyp As String = ""
        Me.MousePointer = 11

        StammTyp = ""
        StammKurz_saved = ""
        DateiStamm = ""
        Dim Hperson As Boolean, xRechte As Integer

        ' The row Name carries fixed-width fields: characters 3-4 become Datei, 6-13 become
        ' Bezeichng, both quoted, and everything from 15 on is the device number. For a name
        ' "xxABy12345678z42", Datei is 'AB', Bezeichng is '12345678' and d_nr is 42.
        With Me.lvCardread.SelectedItem
            Datei = "'" & Mid(.Name, 3, 2) & "'"
            Bezeichng = "'" & Mid(.Name, 6, 8) & "'"
            d_nr = valI(Mid(.Name, 15))
        End With

        ' This first lookup fills DateiStamm; the second lookup after editing writes into
        ' DBaseTyp, and comparing the two detects a change.
        If Not Get_StammInfo("", Datei, Bezeichng, S_REC, StammTyp, StammKurz_saved, DateiStamm, Hperson, SNr) Then
            Call MsgBox1(LG(642), MsgBoxStyle.Information, "")  '"Datensatz nicht gefunden"
            Me.MousePointer = 0
            Exit Sub
        End If

        If stammF_loaded Then
            ' An open stamm form showing a different StammTyp is unloaded before editing.
            If stamm.StammTyp.Value <> StammTyp Then
                Call stammF.Unload()
            End If
        End If

        ' The device number is set only for the duration of Edit_Stamm and reset to 0 right after
        ' it.
        stamm.ZuoDeviceNr = d_nr

        StammIsActive = True
        Call Edit_Stamm(S_REC, StammTyp, False)

        stamm.ZuoDeviceNr = 0

        ' If the stamm form is no longer loaded, or its Tag is "cancel", the change checks are
        ' skipped.
        If stammF_loaded Then
            If CStr(stammF.Tag) = "cancel" Then
                GoTo exit_sub
            End If
        Else
            GoTo exit_sub
        End If

        If Get_StammInfo("", Datei, Bezeichng, S_REC, StammTyp, StammKurz_saved, DBaseTyp, Hperson, SNr) Then
            isModifiedStamm = (DateiStamm <> DBaseTyp)
        End If

        If Not isModifiedStamm Then
            With Me.lvCardread.SelectedItem
                ' A failed rights lookup counts as 0; the rights are compared with the number
                ' stored in the row's Tag, so a Tag of "3" against rights of 5 counts as modified.
                If Not Get_Device_Rechte(S_REC, d_nr, xRechte) Then
                    xRechte = 0
                End If
                isModifiedStamm = (xRechte <> valI(.Tag))
            End With
        End If

        If isModifiedStamm Then
            Pause((100))

            Msg = LG(675) & vbNewLine '"Bitte beachten Sie"
            Msg = Msg & LG(676) '"Änderungen werden erst nach App-Neustart wirksam !"

            Call MsgBox1(Msg, MsgBoxStyle.Information, "")

        End If

' Every path after editing ends here, clearing StammIsActive and restoring the cursor.
exit_sub:

        Pause((100))

        StammIsActive = False
        Me.MousePointer = 0
    End Sub

    Private Sub lvCardread_KeyPressX(ByRef KeyAscii As Integer) Handles lvCardread.KeyPressX
        Static MouseEnterIsActive As Boolean

        ' Enter is consumed and runs the double-click action; the static flag ignores further
        ' Enter presses while that action is still running.
        If KeyAscii = System.Windows.Forms.Keys.Enter Then
            KeyAscii = 0
            If MouseEnterIsActive Then Exit Sub

            MouseEnterIsActive = True

            Call lvCardread_DblClick()

            MouseEnterIsActive = False
        End If

    End Sub
    Private Sub lvCardread_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvCardread.xStartFind
        Call Find_lv(Me, f1, lvCardread, FindNext)
        ' Tells the list view that the find form is now loaded.
        findlvF_loaded = True
    End Sub

    Public Sub mFile_Exit_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mFile_Exit.Click

        StartUnloadTimer()
    End Sub
    Public Sub mFile_Print_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mFile_Print.Click
        Dim Fname As String

        ' The session id prefix gives each session its own print file name.
        Fname = TS_SESSION_ID & "cardread.$$$"

        ' While set, Activated keeps this form in front during printing.
        PrintIsActive = True
        Print_ListView_lv(Me, Me.lvCardread, LG(1075), Me.lblTitle.Text, Fname, False)
        Pause((100))
        PrintIsActive = False

    End Sub

    Public Sub mView_ListMode_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mView_ListMode.Click

        Dim index As Short
        Dim i As Integer

        ' Unchecks the current mode's menu item and toolbar button (mode plus 4), switches the
        ' view, then checks the new pair. Going from mode 3 to mode 2 unchecks menu 3 and toolbar
        ' item 7, then checks menu 2 and item 6.
        index = Me.mView_ListMode.GetIndex(eventSender)

        i = CToVb6LvView(Me.lvCardread.View)

        mView_ListMode.Item(i).Checked = False
        CType(tbToolBar.Items(i + 4), System.Windows.Forms.ToolStripButton).Checked = False

        Me.lvCardread.View = CToVb8LvView(index)

        Me.mView_ListMode.Item(index).Checked = True
        CType(tbToolBar.Items(index + LISTVIEW_BUTTON), System.Windows.Forms.ToolStripButton).Checked = True

    End Sub

    Private Sub tbToolBar_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _tbToolBar_Button1.Click, _tbToolBar_Button2.Click, _tbToolBar_Button3.Click, _tbToolBar_Button4.Click, _tbToolBar_Button5.Click, _tbToolBar_Button6.Click, _tbToolBar_Button7.Click, _tbToolBar_Button8.Click

        Dim sTag As String
        Dim ctl As System.Windows.Forms.ToolStripItem

        ctl = CType(sender, System.Windows.Forms.ToolStripItem)
        sTag = ctl.Tag
        ' Buttons are told apart by their Tag; a Tag that matches no case does nothing.
        Select Case sTag
            Case "Print"
                Call mFile_Print_Click(Me.mFile_Print, New System.EventArgs())
            Case "Exit"
                Call mFile_Exit_Click(Me.mFile_Exit, New System.EventArgs())

            Case "ViewLarge"
                Call mView_ListMode_Click(Me.mView_ListMode.Item(0), New System.EventArgs())
            Case "ViewSmall"
                Call mView_ListMode_Click(Me.mView_ListMode.Item(1), New System.EventArgs())
            Case "ViewList"
                Call mView_ListMode_Click(Me.mView_ListMode.Item(2), New System.EventArgs())
            Case "ViewDetails"
                Call mView_ListMode_Click(Me.mView_ListMode.Item(3), New System.EventArgs())

        End Select

    End Sub

    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick

        ' Disabled first so the tick fires only once per StartUnloadTimer.
        UnloadTimer.Enabled = False
        Call Unload()

    End Sub

End Class
