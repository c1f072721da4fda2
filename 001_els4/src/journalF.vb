' Shows the operation journal in lvJournal, filtered by an operator and an action that the user
' picks in the search1F dialog, and lets a DBA user delete entries older than a computed cutoff.
' Load builds the columns, menus and toolbar and restores the saved size. Shown runs the first
' search once and then fills the list, switches to a delete-only layout, or schedules closing.
' Every close is routed through UnloadTimer so that Unload can save the window geometry, and
' FormClosing cancels closes the user starts and re-sends them that way. Resizes are debounced by
' ResizeTimer together with the static state in xResizeTimer.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class journalF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Added to a view-mode index 0..3 to reach toolbar items 8..11, which Load labels with the
	''' four view-mode texts; for example, Details (3) maps to item 11.
	''' </summary>
	Private Const LISTVIEW_BUTTON As Short = 8
	
	''' <summary>
	''' Delays the real Unload until after the handler that asked for it has returned;
	''' StartUnloadTimer arms it and the tick disarms it before calling Unload.
	''' </summary>
	Private WithEvents UnloadTimer As New System.Windows.Forms.Timer
	
	Private imgList1, imgList2 As System.Windows.Forms.ImageList
	
	''' <summary>
	''' Polls every 10 ms after a resize until xResizeTimer reports that 400 ms have passed since
	''' the last resize.
	''' </summary>
	Private WithEvents ResizeTimer As New System.Windows.Forms.Timer
	
	Private f1 As findlvF
	' ---------------------------------------------------
	
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	
	''' <summary>
	''' Holds the VB6-style pointer code last assigned through MousePointer.
	''' </summary>
	Private FormMousePtr As Integer
	
	''' <summary>
	''' True from Load until Shown, so Resize events raised while Load sets the size and window
	''' state do not start the column-fit debounce.
	''' </summary>
	Private LoadingForm As Boolean
	''' <summary>
	''' Makes the setup and first search in Shown run only once per load; Unload clears it.
	''' </summary>
	Private InitDone As Boolean
    '----------------------------------------------------
    Private EscKeyDown As Boolean
	'----------------------------------------------------

    Private Sub StartUnloadTimer()
        ' The unload happens on the first tick, about 40 ms later, once the key, menu or closing
        ' handler that requested it has finished.
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        ' Setting ulUnload now means the Close issued from Unload is not cancelled again by
        ' FormClosing.
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
    End Sub

    ''' <summary>
    ''' Saves the geometry and closes. A minimized window saves nothing, so the last normal values
    ''' stay stored. A maximized one saves only its state, so the stored width and height remain
    ''' available for the next normal restore.
    ''' </summary>
    Public Sub Unload()
        'FormClosed
        '--------------------------------------------------------------------
        Call ELS4_FCT.UnloadNewFindLvF(f1)
        If (Me.WindowState <> System.Windows.Forms.FormWindowState.Minimized) Then
            If (Me.WindowState = System.Windows.Forms.FormWindowState.Maximized) Then
                SaveSetting(ELS_4.AppTitle, "Settings", "journalF_WindowState", CStr(System.Windows.Forms.FormWindowState.Maximized))
            Else
                SaveSetting(ELS_4.AppTitle, "Settings", "journalF_PWidth", CStr(Me.Width))
                SaveSetting(ELS_4.AppTitle, "Settings", "journalF_PHeight", CStr(Me.Height))
                SaveSetting(ELS_4.AppTitle, "Settings", "journalF_WindowState", CStr(System.Windows.Forms.FormWindowState.Normal))
            End If
        End If
        InitDone = False
        '----------------------------------------------------------------------
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        ' FormClosing sees ulUnload here and lets this close go through.
        Me.Close()
    End Sub
    ''' <summary>
    ''' Maps VB6 pointer codes to WinForms cursors: 0 is the default cursor, 11 the wait cursor and
    ''' 13 AppStarting. Any other value raises run-time error 5, but only after the field is stored,
    ''' so Get then returns the rejected value.
    ''' </summary>
    Private Property MousePointer() As Integer
        '-----------------------------------------
        '-----------------------------------------
        Get
            MousePointer = Me.FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            '-----------------------------------------
            '-----------------------------------------
            Me.FormMousePtr = Value
            Select Case Me.FormMousePtr
                Case 0 'vbDefault
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 'vbHourglass
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 'vbUpArrow
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' When Shift, Ctrl or Alt is held, neither the F1 handling nor the Esc tracking runs.
    ''' Otherwise EscKeyDown records whether the last unmodified key-down seen here was Esc, and
    ''' KeyUp closes the form only when that flag is set.
    ''' </summary>
    Private Sub journalF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        '-------------------------------------------------------------
        '-------------------------------------------------------------
        If e.Shift Or e.Control Or e.Alt Then
            Exit Sub
        End If

        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F1
                ' Opens help under the fixed context ID passed here.
                Call els4F.ShowHelpContextID(7110)
        End Select
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape
                EscKeyDown = True
            Case Else
                EscKeyDown = False
        End Select
    End Sub
    ''' <summary>
    ''' A plain Esc release closes the form through the unload timer, and only when its key-down was
    ''' also seen by journalF_KeyDown.
    ''' </summary>
    Private Sub journalF_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        '------------------------------------------------------------------
        '------------------------------------------------------------------
        If e.Shift Or e.Control Or e.Alt Then
            Exit Sub
        End If

        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape
                If EscKeyDown Then
                    Call StartUnloadTimer()
                    Exit Sub
                End If
        End Select
    End Sub
    ''' <summary>
    ''' The outcome of the first search1F dialog decides what happens. If search1F is no longer
    ''' loaded, the form unloads. Cancel from a DBA gives the delete-only layout, while Cancel from
    ''' any other user unloads. OK fills the list, and any other result unloads. UnloadMode is set
    ''' to ulUser at the end, so later user closes go through FormClosing's cancel-and-defer path.
    ''' </summary>
    Private Sub journalF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        '----------------------------------------------------------
        '----------------------------------------------------------
        EscKeyDown = False
        If Not InitDone Then
            '-----------------------------------------------------------
            Dim result As System.Windows.Forms.DialogResult
            Dim bedienerid As Integer
            Dim bediener As String
            Dim aktId As Integer
            '------------------------------------------------------------------------
            '------------------------------------------------------------------------
            MousePointer = 11
            ' Resize events from this point on arm the debounce timer.
            LoadingForm = False
            lvJournal.Visible = True
            ' The same column fit that ResizeTimer_Tick repeats after the window is resized.
            lvJournal.FitColumnWidth0(1, 80)
            Me.Refresh()

            lvJournal.Tag = "Key_nothing"
            InitDone = True
            ' Item 11 is the Details button (3 + LISTVIEW_BUTTON).
            CType(tbToolBar.Items(11), System.Windows.Forms.ToolStripButton).Checked = True
            MousePointer = 0
            'erster user_dialog anzeigen
            '---------------------------
            result = search1F.ShowDialog()
            Call ELS4_FCT.pause(100)
            ' search1F_loaded being false means the dialog was unloaded while it was shown, so
            ' there is no selection to read.
            If Not search1F_loaded Then
                Call StartUnloadTimer()
            ElseIf (result = Windows.Forms.DialogResult.Cancel) Then
                'cancel tasten => abbrechen
                If UserIsDBA Then
                    'no further liste aufbauen
                    Me.mFile_Delete.Visible = True
                    ' Delete-only layout: the Delete button is shown, and Print (1), Search (5),
                    ' List (10), Details (11), Refresh (13) and the Print, Search and View menus
                    ' are hidden, leaving the Large and Small buttons (8, 9), Exit and Delete. The
                    ' list stays empty.
                    Me.tbToolBar.Items(2).Visible = True
                    Me.tbToolBar.Items(1).Visible = False
                    Me.tbToolBar.Items(5).Visible = False
                    Me.tbToolBar.Items(10).Visible = False
                    Me.tbToolBar.Items(11).Visible = False
                    Me.tbToolBar.Items(13).Visible = False
                    Me.mFile_Print.Visible = False
                    Me.mSearch.Visible = False
                    Me.mView.Visible = False
                    lvJournal.View = Windows.Forms.View.List
                Else
                    Call StartUnloadTimer()
                End If
            ElseIf (result = Windows.Forms.DialogResult.OK) Then
                '-----------------------------------------------
                'ok => muster theoretisch lesen
                'nun kann aufbau der liste erfolgen
                bediener = search1F.Tag
                ' The operator index is the number read from the fourth character of search1F.Tag
                ' onward. A value of 0 means no operator filter and is passed as an empty string,
                ' while for example 3 selects item 3 of cbBediener.
                bedienerid = valI(Mid(bediener, 4))
                If bedienerid = 0 Then
                    bediener = ""
                Else
                    bediener = VB6.GetItemString(search1F.cbBediener, bedienerid)
                    bediener = search1F.cbBediener.List(bedienerid)
                End If
                ' This is the raw SelectedIndex, which is -1 when no action is selected, and it is
                ' passed unchanged to Get_Journal_lv1.
                aktId = search1F.cbAktion.SelectedIndex

                Me.Refresh()

                MousePointer = 11

                ' Refills lvJournal from the journal using the operator text and action index as
                ' filters; sb1 is passed along unchanged.
                Call USER1.Get_Journal_lv1(Me.lvJournal, bediener, aktId, sb1)

                MousePointer = 0
            Else
                Call StartUnloadTimer()
            End If
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub


    Private Sub journalF_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' The list view's automatic back-color setting is active only while this form is active;
        ' Deactivate switches it off again.
        lvJournal.DisableBackColorAutoSet = False
    End Sub
    Private Sub journalF_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        lvJournal.DisableBackColorAutoSet = True
    End Sub

    ''' <summary>
    ''' Exits early while journalF_loaded is already set; Disposed clears that flag. ulLoading keeps
    ''' FormClosing from cancelling a close during load. The saved width and height default to 660
    ''' and 420 and are clipped to the primary screen, so a stored width of 2000 on a screen 1920
    ''' wide becomes 1920.
    ''' </summary>
    Private Sub journalF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '--------------------------------------------------------
        '--------------------------------------------------------
        If journalF_loaded Then Exit Sub

        journalF_loaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        LoadingForm = True

        'width AND height ---------------------
        Me.Width = valI(GetSetting(AppTitle, "Settings", "journalF_PWidth", CStr(660)))
        Me.Height = valI(GetSetting(AppTitle, "Settings", "journalF_PHeight", CStr(420)))
        '----------------------------------
        If (Me.Width > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) Then Me.Width = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        If (Me.Height > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) Then Me.Height = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
        '----------------------------------
        Me.CenterToScreen()

        imgList1 = imgLargeIcons
        imgList2 = imgSmallIcons
        lvJournal.Icons = imgList1
        lvJournal.SmallIcons = imgList2

        Me.Text = ELS_4.ELS4_INFO + LG(687)
        ' startup of the form
        Me.lblTitle.Text = ""

        lvJournal.DisplayFind = False
        ' The column layout is three fixed columns, then a right-aligned column for DBA users,
        ' then a centred column when ShowMandant is set. The count therefore ranges from 3 to 5,
        ' and the last column's position depends on both flags.
        lvJournal.ColumnHeaders.Add(LG(452), CPixelsX(1885))
        lvJournal.ColumnHeaders.Add(LG(688))
        lvJournal.ColumnHeaders.Add(LG(65), CPixelsX(1695))
        If UserIsDBA Then
            lvJournal.ColumnHeaders.Add(LG(641), CPixelsX(945), Windows.Forms.HorizontalAlignment.Right)
        End If
        If ShowMandant Then lvJournal.ColumnHeaders.Add(LG(291), CPixelsX(685), Windows.Forms.HorizontalAlignment.Center)
        ' Menu
        mFile.Text = LG(17)
        mFile_Print.Text = LG(20)
        mFile_Delete.Text = LG(27)
        mFile_Exit.Text = LG(6)
        mSearch.Text = LG(42)
        mSearch_Find.Text = LG(42)
        mSearch_FindNext.Text = LG(934)
        mSearch_Search.Text = LG(935)
        mView.Text = LG(28)
        mView_ListMode(0).Text = LG(29)
        mView_ListMode(1).Text = LG(30)
        mView_ListMode(2).Text = LG(31)
        mView_ListMode(3).Text = LG(32)
        mView_Refresh.Text = LG(33)
        ' toolbar
        With tbToolBar
            .ImageList = imgButtonIcons
            ' Each tooltip comes from the matching menu text, so toolbar and menu labels stay in
            ' step; item indexes here must match those used in Shown and with LISTVIEW_BUTTON.
            .Items(1).ToolTipText = TTText(mFile_Print.Text)
            .Items(1).ImageIndex = 1
            .Items(2).ToolTipText = TTText(mFile_Delete.Text)
            .Items(2).ImageIndex = 2
            .Items(3).ToolTipText = TTText(mFile_Exit.Text)
            .Items(3).ImageIndex = 3
            .Items(5).ToolTipText = TTText(mSearch_Search.Text)
            .Items(5).ImageIndex = 4

            .Items(8).ToolTipText = TTText(mView_ListMode(0).Text)
            .Items(8).ImageIndex = 5
            .Items(9).ToolTipText = TTText(mView_ListMode(1).Text)
            .Items(9).ImageIndex = 6
            .Items(10).ToolTipText = TTText(mView_ListMode(2).Text)
            .Items(10).ImageIndex = 7
            .Items(11).ToolTipText = TTText(mView_ListMode(3).Text)
            .Items(11).ImageIndex = 8
            .Items(13).ToolTipText = TTText(mView_Refresh.Text)
            .Items(13).ImageIndex = 9
        End With
        '-----------------------------------------
        EscKeyDown = False
        ' The window state is restored last, while LoadingForm is still true, so the resize it
        ' causes does not arm the debounce; the default is Normal.
        WindowState = CFormWindowState(valI(GetSetting(AppTitle, "Settings", "journalF_WindowState", CStr(System.Windows.Forms.FormWindowState.Normal))))
    End Sub

    ''' <summary>
    ''' Every resize restarts the 400 ms quiet window through xResizeTimer mode 1. The timer is only
    ''' started when it is not already running, so one polling timer serves a whole burst of
    ''' resizes.
    ''' </summary>
    Private Sub journalF_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        '------------------------------------------------------------
        '------------------------------------------------------------
        If LoadingForm Then Exit Sub
        Call xResizeTimer(400, 1)
        If ResizeTimer.Enabled Then Exit Sub
        ResizeTimer.Interval = 10
        ResizeTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' A close started by the user, for example from the title bar, is cancelled and re-sent
    ''' through StartUnloadTimer, so Unload saves the settings first. Closes with UnloadMode set to
    ''' ulUnload or ulLoading pass through.
    ''' </summary>
    Private Sub journalF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        '-----------------------------------------------------------------
        '-----------------------------------------------------------------
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            Call StartUnloadTimer()
            e.Cancel = True
            Exit Sub
        End If
        'FormClosed
        '--------------------------------------------------------------------
    End Sub

    Private Sub journalF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Clears the flag so the next Load of a new instance performs its setup.
        journalF_loaded = False
    End Sub
	
    ''' <summary>
    ''' Column clicks never sort the journal; the click is refused and a beep is given.
    ''' </summary>
    Private Sub lvJournal_ColumnClickX(ByRef SortOk As Boolean) Handles lvJournal.ColumnClickX
        SortOk = False
        BeepZ()
    End Sub

	Private Sub lvJournal_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvJournal.xStartFind
		' Reports findlvF_loaded as true back to lvJournal after Find_lv has run; Unload later
		' passes the same field to UnloadNewFindLvF.
		Call Find_lv(Me, f1, lvJournal, FindNext)
		findlvF_loaded = True
	End Sub
	
	
	Public Sub mFile_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)  Handles mFile_Exit.Click
        '------------------------------------------
        '------------------------------------------
		Call StartUnloadTimer()
	End Sub
	
	Public Sub mFile_Print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)  Handles mFile_Print.Click
        '------------------------------------------------
        '------------------------------------------------
		Dim tempDatei As String
        ' The temporary print file name is TS_SESSION_ID followed by a fixed suffix.
        tempDatei = TS_SESSION_ID + "journal.$$$"
		Call Print_ListView_lv(Me, lvJournal, ELS_4.LG(687), lblTitle.Text, tempDatei, False)
	End Sub
	
	''' <summary>
	''' Deletes journal rows dated before the first day of the month lying MaxListMonths months
	''' before the current month. This happens only after the user confirms, and only if the oldest
	''' row is older than that cutoff.
	''' </summary>
	Public Sub mFile_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Delete.Click
		'--------------------------------------------
		'--------------------------------------------
		Dim mask, minDate, delMask As String
		Dim found, error1 As Boolean
		Dim ok As Boolean
		Dim loadMask, filterMask As String
		' Datum errechnen, welches behalten werden soll
		Dim dtStr As String
		Dim jahr, monat As Integer
		'--------------------------------------------------------
		dtStr = DateString
		' DateString has the form MM-dd-yyyy, so the year is taken from characters 7 to 10 and the
		' month from characters 1 and 2.
		jahr = valI(Mid(dtStr, 7, 4))
		monat = valI(Mid(dtStr, 1, 2))
        Dim i As Integer
        i = 1
        ' Steps back one month per pass and wraps at zero. For example, month 2 with MaxListMonths
        ' 3 gives 1, then 12 of the previous year, then 11, so the cutoff is 1 November of the
        ' previous year.
        For i = 1 To ELS_4.MaxListMonths
            monat = monat - 1
            If (monat = 0) Then
                monat = 12
                jahr = jahr - 1
            End If
        Next i
		dtStr = "1." + str0(monat, 2) + "." + CStr(jahr)
		
		mask = ELS4_FCT.using1S(ELS_4.LG(689), dtStr)
		' DefaultButton2 makes No the default answer to the confirmation.
		If MsgBox1(mask, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then
			MousePointer = 11
			'-------------------------------------------------
			'-------------------------------------------------
			' min. Datum auslesen
			minDate = get_Field("quadalin.Journal", "min(Datum)", "", error1, False)
			If error1 Then
				MousePointer = 0
				Exit Sub
			End If
			If minDate <> "" Then
				' The first ten characters of the minimum date, in yyyy-mm-dd form, lose their
				' dashes and become yyyymmdd. This is compared as an integer with the cutoff in
				' the same form. An empty minDate, meaning no rows, leaves found False.
				loadMask = Replace(Mid(minDate, 1, 10), "-", "", 1, -1, CompareMethod.Text)
				' whether to delete is depending on the menus in the list
				filterMask = CStr(jahr) + str0(monat, 2) + "01"
				found = (CInt(loadMask) < CInt(filterMask))
			End If
			
			If found Then
				' do the record exist
				mask = ELS4_FCT.using1S(ELS_4.LG(646), dtStr)
				' using2S fills the two # placeholders in order, first with the table name and
				' then with the cutoff timestamp at midnight as converted by
				' DATABASE.Convert_DateTime.
				delMask = ELS4_FCT.using2S("delete from # where Datum < #", "quadalin.Journal", DATABASE.Convert_DateTime(CStr(jahr) + "-" + str0(monat, 2) + "-01 00:00:00"))
                ok = SQL_ExecDeleteStatement("Journal", "", mask, delMask, 100, error1, bediener, 0, True)
				If Not ok Then
					MousePointer = 0
					Exit Sub
				End If
			End If
			
			' The message says nothing was deleted when there was an error or no row older than
			' the cutoff; otherwise it reports the deletion with the cutoff date.
			If error1 Or Not found Then
				Call MsgBox1(ELS_4.LG(690), MsgBoxStyle.Information, "")
			Else
				Call MsgBox1(ELS4_FCT.using1S(ELS_4.LG(691), dtStr), MsgBoxStyle.Information, "")
                If search1F_loaded Then search1F.Unload()
			End If
			MousePointer = 0
		End If
	End Sub
	
	Public Sub mSearch_Find_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mSearch_Find.Click
		'-------------------------------------------------------------------------------
		'-------------------------------------------------------------------------------
		Call lvJournal.ShowFindWindow(False)
	End Sub
	
	Public Sub mSearch_FindNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mSearch_FindNext.Click
		'--------------------------------------------------------------------------------
		'--------------------------------------------------------------------------------
		Call lvJournal.ShowFindWindow(True)
	End Sub
	
	''' <summary>
	''' UnloadMode is ulLoading while search1F is shown, so a close raised meanwhile is not
	''' cancelled and deferred. The saved Tag and action index let a cancelled search leave
	''' unchanged the filters that Refresh reuses.
	''' </summary>
	Public Sub mSearch_Search_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mSearch_Search.Click
		Dim result As System.Windows.Forms.DialogResult
        Dim bediener As String
        Dim bedienerid As Integer
        Dim aktId As Integer
		'-----------------------------------------------------------------------------
		'-----------------------------------------------------------------------------
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        Dim tag0 As Object = search1F.Tag, akt0 As Integer = search1F.cbAktion.SelectedIndex
		result = search1F.ShowDialog()
		Call ELS4_FCT.DoEvents(False)
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
		' nun kann aufbau der liste erfolgen
		' A search not confirmed gives the dialog back the operator and action of the list shown, which
		' Aktualisieren reads.
		If result <> Windows.Forms.DialogResult.OK Then
            ' The action index is restored only if search1F is still loaded after the dialog.
            search1F.Tag = tag0 : If search1F_loaded Then search1F.cbAktion.SelectedIndex = akt0
            Exit Sub
        End If
        bedienerid = valI(Mid(search1F.Tag, 4))
        If bedienerid = 0 Then
            bediener = ""
        Else
            bediener = VB6.GetItemString(search1F.cbBediener, bedienerid)
        End If
        aktId = search1F.cbAktion.SelectedIndex
        MousePointer = 11
		Call USER1.Get_Journal_lv1(lvJournal, bediener, aktId, sb1)
		MousePointer = 0
	End Sub
	
	''' <summary>
	''' Unchecks the menu item and toolbar button of the current view, switches lvJournal, and then
	''' checks the new pair. The sender must be one of the mView_ListMode items, because its index
	''' is taken from it.
	''' </summary>
	Public Sub mView_ListMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mView_ListMode.Click
		' 0: large
		' 1: small
		' 2: list
        ' 3: details
		Dim Index As Short
		Dim i As Integer
		'--------------------------------------------
		'----------------------------------------------
        Index = mView_ListMode.GetIndex(CType(sender, System.Windows.Forms.ToolStripMenuItem))
        ' CToVb6LvView turns the current View into the 0..3 index used by mView_ListMode and
        ' LISTVIEW_BUTTON.
        i = CToVb6LvView(lvJournal.View)
        mView_ListMode(i).Checked = False
        CType(tbToolBar.Items.Item(i + LISTVIEW_BUTTON), System.Windows.Forms.ToolStripButton).Checked = False
        lvJournal.View = CToVb8LvView(Index)
        mView_ListMode(Index).Checked = True
        CType(tbToolBar.Items.Item(Index + LISTVIEW_BUTTON), System.Windows.Forms.ToolStripButton).Checked = True
	End Sub

    ''' <summary>
    ''' Forces Details view first, then reloads the list with the operator and action currently held
    ''' by search1F. After a cancelled search these are the restored values of the list last shown.
    ''' </summary>
    Public Sub mView_Refresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mView_Refresh.Click
        Dim aktid As Integer
        Dim bediener As String
        Dim bedienerid As Integer
        '-------------------------------------------------
        '-------------------------------------------------
        MousePointer = 11
        If Not mView_ListMode(3).Checked Then
            Call mView_ListMode_Click(mView_ListMode(3), New System.EventArgs)
        End If
        bedienerid = valI(Mid(search1F.Tag, 4))
        If bedienerid = 0 Then
            bediener = "" 'word_all
        Else
            bediener = VB6.GetItemString(search1F.cbBediener, bedienerid)
        End If
        aktid = search1F.cbAktion.SelectedIndex
        Call USER1.Get_Journal_lv1(lvJournal, bediener, aktid, sb1)
        lvJournal.Focus()
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Dispatches by the button's Tag string to the matching menu handler and passes the menu item
    ''' as sender. Buttons with any other Tag do nothing.
    ''' </summary>
    Private Sub tbToolBar_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _tbToolBar_Button1.Click, _tbToolBar_Button10.Click, _tbToolBar_Button11.Click, _tbToolBar_Button12.Click, _tbToolBar_Button13.Click, _tbToolBar_Button14.Click, _tbToolBar_Button2.Click, _tbToolBar_Button3.Click, _tbToolBar_Button4.Click, _tbToolBar_Button5.Click, _tbToolBar_Button6.Click, _tbToolBar_Button7.Click, _tbToolBar_Button8.Click, _tbToolBar_Button9.Click
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim tbSender As System.Windows.Forms.ToolStripItem = sender
        Select Case CStr(tbSender.Tag)
            Case "Print"
                mFile_Print_Click(mFile_Print, New System.EventArgs)
            Case "Delete"
                mFile_Delete_Click(mFile_Delete, New System.EventArgs)
            Case "Exit"
                mFile_Exit_Click(mFile_Exit, New System.EventArgs)
            Case "Search"
                mSearch_Search_Click(mSearch_Search, New System.EventArgs)
            Case "ViewLarge"
                mView_ListMode_Click(mView_ListMode(0), New System.EventArgs)
            Case "ViewSmall"
                mView_ListMode_Click(mView_ListMode(1), New System.EventArgs)
            Case "ViewList"
                mView_ListMode_Click(mView_ListMode(2), New System.EventArgs)
            Case "ViewDetails"
                mView_ListMode_Click(mView_ListMode(3), New System.EventArgs)
            Case "Refresh"
                mView_Refresh_Click(mView_Refresh, New System.EventArgs)
        End Select
    End Sub

    ''' <summary>
    ''' The two Static values persist between calls and are shared by Resize, which uses mode 1 to
    ''' store the current tick count and the interval, and ResizeTimer_Tick, which uses mode 2 to
    ''' check. For example, after initialising at tick 1000 with 400, a check at 1300 returns False
    ''' and one at 1400 returns True. A tick count lower than the stored one also returns True. Any
    ''' other mode returns False.
    ''' </summary>
    Private Function xResizeTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        '----------------------------------------------------------------------------------
        Static tck As Integer
        Static val_msec As Integer
        Dim now As Integer

        xResizeTimer = False
        Select Case mode
            Case 1  ' initialise
                tck = ELS4_FCT.Get_TickCount
                val_msec = msec

            Case 2  'check
                now = ELS4_FCT.Get_TickCount
                If tck > now Or (now - tck) >= val_msec Then
                    ' With the interval at 0, every later check succeeds at once until mode 1
                    ' stores a new start.
                    val_msec = 0
                    xResizeTimer = True
                End If

        End Select
    End Function
    Private Sub ResizeTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResizeTimer.Tick
        '--------------------------------------------------------------
        '--------------------------------------------------------------
        If Not (Me.xResizeTimer(0, 2)) Then Exit Sub
        Me.ResizeTimer.Enabled = False
        Me.lvJournal.FitColumnWidth0(1, 80)
    End Sub

    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
        ' Disabled before Unload so that Unload runs only once per StartUnloadTimer.
        UnloadTimer.Enabled = False
        Call Unload()
    End Sub
End Class
