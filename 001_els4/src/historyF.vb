' Shows event history records in a list view, in one of two roles chosen by the number in the
' form's Tag. Instance 0 gets its filter from the modal search dialog. Higher instances load
' straight from a device list, and their search and refresh are hidden. Load restores the size and
' builds columns, menus and toolbar; Shown loads the data once. Every close goes through
' UnloadTimer, which calls Unload to save window settings and clear this instance's flag in
' historyFX_loaded. Resizes are debounced by ResizeTimer before the columns are refitted, and a
' DBA can delete events older than a month cutoff inside one locked transaction.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ELS4.ELS4_FCT
Imports ELS4.DATABASE
Imports ELS4.TVLV_FCT
Imports ELS4.HISTORY1


Friend Class historyF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Offset from a list-view mode index (0 to 3) to its toolbar button index, so Details (3) maps
	''' to item 11, the button Shown checks by default.
	''' </summary>
	Private Const LISTVIEW_BUTTON As Short = 8
	
	''' <summary>
	''' Close requests only start this timer, so Unload runs on a later tick rather than inside the
	''' key, menu or FormClosing handler that asked for it.
	''' </summary>
	Private WithEvents UnloadTimer As New System.Windows.Forms.Timer
	''' <summary>
	''' Polls every 10 ms after a resize until xResizeTimer reports that 400 ms have passed since
	''' the last resize.
	''' </summary>
	Private WithEvents ResizeTimer As New System.Windows.Forms.Timer
	
	Private imgList1 As System.Windows.Forms.ImageList
	Private imgList2 As System.Windows.Forms.ImageList
	
    Private f1 As findlvF

    ''' <summary>
    ''' With ulUser, FormClosing cancels the close and starts UnloadTimer instead; ulUnload lets
    ''' Close through. Load sets ulLoading and Shown sets ulUser.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	Private FormMousePtr As Integer
	Private xDeviceList As String ' *alt
	Private xxLfdNr As Integer
	''' <summary>
	''' Read from Tag in Shown: 0 is the search-driven instance, above 0 is a device-list instance.
	''' It also indexes historyFX_loaded and names the print file.
	''' </summary>
	Private me_Index As Integer
	Private FormHelpContextID As Integer
	''' <summary>
	''' Stays True from Load until Shown so Resize does no work while the form is being built.
	''' </summary>
	Private LoadingForm As Boolean
	''' <summary>
	''' Makes Shown's one-time setup and data load run once per load; Unload clears it.
	''' </summary>
	Private InitDone As Boolean
	''' <summary>
	''' Escape closes the form only when both its press and its release reach this form, so an
	''' Escape pressed elsewhere and released here is ignored.
	''' </summary>
	Private EscKeyDown As Boolean
	''' <summary>
	''' Keeps Load from running twice and Unload from saving state for a form that never loaded;
	''' Disposed clears it.
	''' </summary>
	Private FormLoaded As Boolean
	
	''' <summary>
	''' Sets ulUnload now, so the Close issued later by Unload is not cancelled again by
	''' FormClosing.
	''' </summary>
	Private Sub StartUnloadTimer()
		UnloadTimer.Interval = 40
		UnloadTimer.Enabled = True
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
	End Sub
	
	
	''' <summary>
	''' Cleanup runs only when the form loaded. It disconnects the event link and the search dialog,
	''' shows the main window again unless a connect form is active, and releases the find window.
	''' Close comes last with ulUnload so FormClosing lets it through.
	''' </summary>
	Public Sub Unload()
		
		If FormLoaded Then
			
			If EvtConnected Then
				EvtDisconnectQuadalin()
				If searchF_loaded Then searchF.Unload()
			End If
			
	        If Not els4F.Visible AndAlso Not (modemconnectF_active Or directconnectF_active) Then
	            els4F.Visible = True
	        End If
			
			Call UnloadNewFindLvF(f1)
			
			' A minimized state is never saved. A maximized state saves only "2" and keeps the
			' last normal size, so restoring from maximized later still uses it.
			If Me.WindowState <> System.Windows.Forms.FormWindowState.Minimized Then
				If Me.WindowState = System.Windows.Forms.FormWindowState.Maximized Then
					SaveSetting(AppTitle, "Settings", "historyF_WindowState", "2")
				Else 
					SaveSetting(AppTitle, "Settings", "historyF_PWidth", CStr(Me.Width))
					SaveSetting(AppTitle, "Settings", "historyF_PHeight", CStr(Me.Height))
					SaveSetting(AppTitle, "Settings", "historyF_WindowState", "0")
				End If
			End If
			
			InitDone = False
			historyFX_loaded(me_Index) = False
		End If
		
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
		
	End Sub
	
	''' <summary>
	''' Accepts only the codes 0, 11 and 13 and maps each to a cursor. Any other value raises
	''' run-time error 5.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal Value As Integer)
			FormMousePtr = Value
			Select Case FormMousePtr
				Case 0 'Windows.Forms.Cursors.Default
					Me.Cursor = System.Windows.Forms.Cursors.Default
				Case 11 'Windows.Forms.Cursors.WaitCursor
					Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case 13 'Windows.Forms.Cursors.AppStarting
					Me.Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property
	
	
	Public Property HelpContextID() As Integer
		Get
			HelpContextID = FormHelpContextID
		End Get
		Set(ByVal Value As Integer)
			FormHelpContextID = Value
		End Set
	End Property
	
	
	Public Property DeviceList() As String ' *alt
		Get
			DeviceList = xDeviceList
		End Get
		Set(ByVal Value As String)
			xDeviceList = Value
		End Set
	End Property
	
	
	''' <summary>
	''' F1 opens help even when Escape handling follows; with any modifier held, neither F1 nor
	''' Escape is handled.
	''' </summary>
	Private Sub historyF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		If e.Shift Or e.Control Or e.Alt Then Exit Sub ' no modifier key allowed
		Select Case e.KeyCode
			Case System.Windows.Forms.Keys.F1
				els4F.ShowHelpContextID(HelpContextID)
		End Select
		
		Select Case e.KeyCode
			Case System.Windows.Forms.Keys.Escape
				EscKeyDown = True
			Case Else
				EscKeyDown = False
		End Select
	End Sub
	
	
	
	Private Sub historyF_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
		If e.Shift Or e.Control Or e.Alt Then Exit Sub ' no modifier key allowed
		Select Case e.KeyCode
			Case System.Windows.Forms.Keys.Escape
				If EscKeyDown Then
					Call StartUnloadTimer()
					Exit Sub
				End If
		End Select
	End Sub
	
	
	
	Private Sub historyF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
		
		EscKeyDown = False
		If Not InitDone Then
			
			MousePointer = 11
			
			' The caller stores the instance number in Tag before the form is shown.
			me_Index = valI(Me.Tag)
			If me_Index > 0 Then
				Dim x1 As String
				x1 = " (...)"
				Me.Text = ELS4_INFO & LG(629) & x1
				Me.tbToolBar.Items.Item(5).Visible = False '< Search
				Me.tbToolBar.Items.Item(13).Visible = False '< Refresh
				Me.mSearch.Visible = False
				Me.mView_x1.Visible = False
				Me.mView_Refresh.Visible = False
			End If
			
			historyFX_loaded(me_Index) = True
			
			LoadingForm = False
			Me.lvHistory.Visible = True
			
			lvHistory.FitColumnWidth0(4, 112)
			Me.Refresh()
			lvHistory.Tag = "Key_nothing" ' verhindern, dass die erste Spalte beim ersten mal sortiert wird
			
			InitDone = True
			CType(tbToolBar.Items.Item(11), System.Windows.Forms.ToolStripButton).Checked = True
			
			If me_Index > 0 Then
				' The shared xLfdNr is copied into this instance. DeviceList is cleared after its
				' single use.
				xxLfdNr = xLfdNr
				Call Get_Events_lv1(me_Index, lvHistory, sb1, False, xxLfdNr, DeviceList)
				DeviceList = ""
				On Error Resume Next
				lvHistory.Focus()
				On Error GoTo 0
			Else
				' Any search dialog still open is unloaded first so ShowDialog starts from a fresh
				' one.
				If searchF_loaded Then
					searchF.Unload()
					pause(100)
				End If
				
				MousePointer = 0
				Dim s1 As System.Windows.Forms.DialogResult = searchF.ShowDialog()
				pause(100)
				' If the search dialog unloaded itself while open, this form closes as well.
				If Not searchF_loaded Then
					Call StartUnloadTimer()
					Exit Sub
				ElseIf s1 = System.Windows.Forms.DialogResult.Cancel Then 
					If UserIsDBA And Not (EvtConnected Or ELSLINE_ONLINE2) Then
						Me.mFile_Delete.Visible = True
						Me.tbToolBar.Items.Item(2).Visible = True '< Delete
						Me.tbToolBar.Items.Item(1).Visible = False '< Print
						Me.tbToolBar.Items.Item(5).Visible = False '< Search
						Me.tbToolBar.Items.Item(10).Visible = False '< ViewList
						Me.tbToolBar.Items.Item(11).Visible = False '< ViewDetails
						Me.tbToolBar.Items.Item(13).Visible = False '< Refresh
						Me.mFile_Print.Visible = False
						Me.mSearch.Visible = False
						Me.mView.Visible = False
						Me.lvHistory.View = System.Windows.Forms.View.List
						searchF.cbEreignisNr.ListIndex = 0 ' < Select All
						xxLfdNr = - 1
						UnloadMode = CONSTS.UnloadModeEnum.ulUser
						Exit Sub
					Else
						Call StartUnloadTimer()
						Exit Sub
					End If
				ElseIf s1 = System.Windows.Forms.DialogResult.OK Then 
					' The search dialog's Tag carries the number after its first three characters,
					' so a Tag of "abc42" gives 42. mSearch_Search_Click reads it the same way
					' with Mid(..., 4).
					xxLfdNr = valI(VB.Right(searchF.Tag, (Len(searchF.Tag) - 3)))
				Else
					Call StartUnloadTimer()
					Exit Sub
				End If
				Me.Refresh()
				MousePointer = 11
				Call Get_Events_lv1(me_Index, lvHistory, sb1, True, xxLfdNr, "")
			End If
			
			MousePointer = 0
		End If
		
		' Back to ulUser so later close requests are routed through UnloadTimer.
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub
	
	
	''' <summary>
	''' The list view sets its back colour automatically only while this form is active; Deactivate
	''' turns that off again.
	''' </summary>
	Private Sub historyF_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
		lvHistory.DisableBackColorAutoSet = False
	End Sub
	
	
	Private Sub historyF_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
		lvHistory.DisableBackColorAutoSet = True
	End Sub
	
	
	Private Sub historyF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		
		If FormLoaded Then Exit Sub
		FormLoaded = True
		UnloadMode = CONSTS.UnloadModeEnum.ulLoading
		LoadingForm = True
		
		' Saved size, or 660 x 420 by default, is clamped to the primary screen before centring.
		Me.Width = valI(GetSetting(AppTitle, "Settings", "historyF_PWidth", "660"))
		Me.Height = valI(GetSetting(AppTitle, "Settings", "historyF_PHeight", "420"))
        If Me.Width > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width Then
            Me.Width = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        End If
        If Me.Height > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height Then
            Me.Height = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
        End If
		Me.CenterToScreen()
		
		imgList1 = imgLargeIcons
		imgList2 = imgSmallIcons
		lvHistory.Icons = imgList1
		lvHistory.SmallIcons = imgList2
		
		Text = ELS4_INFO & LG(629)
		Me.lblTitle.Text = ""
		lvHistory.DisplayFind = False
		
		Dim extra_x As Integer
        If DO_DEBUGMODE Then extra_x = 13
		
		With lvHistory
			.ColumnHeaders.Add(LG(639), 112 + extra_x)
			' Reader and card columns get seven pixels per digit with an 80-pixel minimum, so a
			' length of 14 gives 98 and a length of 10 gives 80.
			.ColumnHeaders.Add(leser, MaxI(80, (DEVICE1.LeserNrLen * 7)), System.Windows.Forms.HorizontalAlignment.Center)
			.ColumnHeaders.Add(LG(255), 140)
			.ColumnHeaders.Add(karte, MaxI(80, (STAMM1.KartenNrLen * 7)), System.Windows.Forms.HorizontalAlignment.Center)
			.ColumnHeaders.Add(LG(632), 112)
			.ColumnHeaders.Add(LG(633), 139)
			' DBAs get three extra columns and ShowMandant adds one more at the end, so column
			' positions after the sixth differ by user.
			If UserIsDBA Then
				.ColumnHeaders.Add(LG(640), 103 + extra_x)
				.ColumnHeaders.Add(LG(169), 50, System.Windows.Forms.HorizontalAlignment.Center)
				.ColumnHeaders.Add(LG(359), 56, System.Windows.Forms.HorizontalAlignment.Center)
			End If
			.ColumnHeaders.Add(LG(641), 63, System.Windows.Forms.HorizontalAlignment.Center)
			If ShowMandant Then
				.ColumnHeaders.Add(LG(291), CPixelsX(685), System.Windows.Forms.HorizontalAlignment.Center)
			End If
			.FitColumnWidth0(4, 112)
		End With
		
		With Me
			' *** Menu <File>
			Me.mFile.Text = LG(17)
			Me.mFile_Print.Text = LG(20)
			Me.mFile_Delete.Text = LG(27)
			Me.mFile_Exit.Text = LG(6)
			' *** Menu <Search>
			Me.mSearch.Text = LG(42)
			Me.mSearch_Find.Text = LG(42)
			Me.mSearch_FindNext.Text = LG(934)
			Me.mSearch_Search.Text = LG(935)
			' *** Menu <View>
			Me.mView.Text = LG(28)
			Me.mView_ListMode(0).Text = LG(29)
			Me.mView_ListMode(1).Text = LG(30)
			Me.mView_ListMode(2).Text = LG(31)
			Me.mView_ListMode(3).Text = LG(32)
			Me.mView_Refresh.Text = LG(33)
		End With
		
		With Me.tbToolBar
			.ImageList = imgButtonIcons
			.Items.Item(1).ToolTipText = TTText(Me.mFile_Print.Text)
			.Items.Item(1).ImageIndex = 0
			.Items.Item(2).ToolTipText = TTText(Me.mFile_Delete.Text)
			.Items.Item(2).ImageIndex = 1
			.Items.Item(3).ToolTipText = TTText(Me.mFile_Exit.Text)
			.Items.Item(3).ImageIndex = 2
			.Items.Item(5).ToolTipText = TTText(Me.mSearch_Search.Text)
			.Items.Item(5).ImageIndex = 3
			.Items.Item(8).ToolTipText = TTText(Me.mView_ListMode(0).Text)
			.Items.Item(8).ImageIndex = 4
			.Items.Item(9).ToolTipText = TTText(Me.mView_ListMode(1).Text)
			.Items.Item(9).ImageIndex = 5
			.Items.Item(10).ToolTipText = TTText(Me.mView_ListMode(2).Text)
			.Items.Item(10).ImageIndex = 6
			.Items.Item(11).ToolTipText = TTText(Me.mView_ListMode(3).Text)
			.Items.Item(11).ImageIndex = 7
			.Items.Item(13).ToolTipText = Me.mView_Refresh.Text
			.Items.Item(13).ImageIndex = 8
		End With
		
		Me.HelpContextID = 6310
		EscKeyDown = False
		
		' The window state is restored last, after size and centring; "2" is the value Unload
		' saves for a maximized window.
		Me.WindowState = CFormWindowState(valI(GetSetting(AppTitle, "Settings", "historyF_WindowState", "0")))
		
	End Sub
	
	
	''' <summary>
	''' Each resize restarts the 400 ms wait. The polling timer is started only if it is not already
	''' running.
	''' </summary>
	Private Sub historyF_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
		If LoadingForm Then Exit Sub
		Call xResizeTimer(400, 1)
		If Not ResizeTimer.Enabled Then
			ResizeTimer.Interval = 10
			ResizeTimer.Enabled = True
		End If
	End Sub
	
	
	''' <summary>
	''' A user close, for example from the title bar, is cancelled and turned into the timer path.
	''' That path ends in Unload calling Close with ulUnload.
	''' </summary>
	Private Sub historyF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
			Call StartUnloadTimer()
			e.Cancel = True
			Exit Sub
		End If
	End Sub
	
	
	Private Sub historyF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
		FormLoaded = False
	End Sub
	
	
	''' <summary>
	''' Column-header sorting is always refused, with a beep.
	''' </summary>
	Private Sub lvHistory_ColumnClickX1(ByRef SortOk As Boolean) Handles lvHistory.ColumnClickX
		
		SortOk = False
		BeepZ()
	End Sub
	
	
	''' <summary>
	''' The item's Name, minus its first two characters, is the event key. Get_StammFromEvent fills
	''' StammTyp and KeyFld_Name from it, or fails with a message. Clicks while EvtConnected are
	''' refused.
	''' </summary>
	Private Sub lvHistory_DblClick() Handles lvHistory.DblClick
		
		If (lvHistory.SelectedItem Is Nothing) Or EvtConnected Then
			BeepZ()
			Exit Sub
		End If
		MousePointer = 11
		
		Dim KeyFld_Name As String
		Dim StammTyp As Integer
		Dim s1 As String
		Dim KeyFld_Value As String
		
		KeyFld_Name = ""
		KeyFld_Value = Mid(lvHistory.SelectedItem.Name, 3)
		If Not Get_StammFromEvent(KeyFld_Value, StammTyp, KeyFld_Name) Then
			' StammTyp receives the event's person number: 0 (no person) gets a different message from
			' a person whose record was not found.
			If StammTyp = 0 Then
				s1 = LG(642)
			Else
				s1 = LG(643) & vbNewLine
				s1 = s1 & using1I(LG(644), StammTyp)
			End If
			MsgBox1(s1, MsgBoxStyle.Information, "")
			MousePointer = 0
			Exit Sub
		Else
			If stammF_loaded Then
				' An open master-data form is unloaded only when it shows a different type, then
				' Edit_Stamm opens the record.
				If stamm.StammTyp.Value <> KeyFld_Name Then
					stammF.Unload()
				End If
			End If
			
			STAMM1.Edit_Stamm(StammTyp, KeyFld_Name, False)
		End If
		
		MousePointer = 0
	End Sub

	Private Sub lvHistory_KeyPressX(ByRef KeyAscii As Integer) Handles lvHistory.KeyPressX
        ' Keeps a second Enter from running DblClick again while an earlier one is still busy, for
        ' example showing a message box. KeyAscii is set to 0 so the list view does not handle
        ' Enter further.
        Static busy As Boolean ' *alt
		If KeyAscii = 13 Then ' return
			KeyAscii = 0
            If busy Then Exit Sub
            busy = True
            lvHistory_DblClick()
            busy = False
		End If
	End Sub
	
	
	''' <summary>
	''' Find_lv searches the list with the find window kept in f1. The handler then tells the list
	''' view the find window is loaded.
	''' </summary>
	Private Sub lvHistory_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvHistory.xStartFind
		
		Call Find_lv(Me, f1, Me.lvHistory, FindNext)
		
		findlvF_loaded = True
		
	End Sub
	
	
	Public Sub mFile_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Delete.Click
		Dim is_error As Boolean
		Dim is_ok As Boolean
		
		Dim s1 As String
		Dim s2 As String
		Dim s3 As String
		Dim sDate As String
		
		Dim i1 As Integer
		
		Dim mmm As Integer
		Dim yyyy As Integer
		
		Dim x1 As String
		Dim x2 As String
		Dim x3 As String
		Dim Delete_OK As Boolean
		' DateString is mm-dd-yyyy, so the loop steps back MaxListMonths months from the current
		' month. For example, month 2 with MaxListMonths 3 gives month 11 of the previous year;
		' the cutoff is the 1st of that month.
		s1 = VB.DateAndTime.DateString
		yyyy = valI(VB.Mid(s1, 7, 4))
		mmm = valI(VB.Left(s1, 2))
		For i1 = 1 To MaxListMonths
			mmm = mmm - 1
			If mmm = 0 Then
				mmm = 12
				yyyy = yyyy - 1
			End If
		Next 
		' s1 is the d.m.yyyy text for messages; sDate is the same cutoff as an SQL timestamp.
		s1 = "1." & str0(mmm, 2) & "." & yyyy
		s2 = using1S(LG(645), s1)
		If MsgBox1(s2, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") <> VB.MsgBoxResult.Yes Then Exit Sub
		
		MousePointer = 11
		
		sDate = yyyy & "-" & str0(mmm, 2) & "-01 00:00:00"
		x1 = Get_Field("quadalin.Ereignisse", "min(EreignisDatum)", "", is_error, False)
		If is_error Then GoTo ErrorHandler
		
		' Both dates become eight-digit yyyymmdd integers, so the numeric comparison follows
		' calendar order. An empty table leaves is_ok False and shows the nothing-to-delete
		' message.
		If x1 <> "" Then
			x2 = VB.Replace(Mid(x1, 1, 10), "-", "", 1, -1, CompareMethod.Text)
			x3 = yyyy & str0(mmm, 2) & "01"
			is_ok = (CInt(x2) < CInt(x3))
		End If
		
		If Not is_ok Then
			MsgBox1(LG(647), MsgBoxStyle.Information, "")
		Else
			
			i1 = SelectDaysToDay(x1, sDate, is_error)
			If is_error Then GoTo ErrorHandler
			
			s2 = using2S(LG(1336), s1, CStr(i1)) & vbNewLine
			s2 = s2 & LG(1337)
			s2 = s2 & vbNewLine & vbNewLine & LG(1338)
			
			' Declining jumps to ErrorHandler only to restore the cursor; nothing has been changed
			' yet.
			If MsgBox1(s2, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") <> VB.MsgBoxResult.Yes Then GoTo ErrorHandler
			
			' The event tables are locked before deleting. From here on, every failure rolls back,
			' so events and their info rows are removed together or not at all.
			If Not Lock_EventTables() Then GoTo ErrorHandler
			
			s3 = using1S(LG(646), s1)
			
			i1 = 0
			
			x3 = using2S("delete from # where EreignisDatum < #" _
				   , "quadalin.Ereignisse" _
				   , Convert_DateTime(sDate))
			
			If Not (SQL_ExecDeleteStatement(TBL_EREIGNIS, "", s3, x3, 100, Delete_OK, bediener, i1, False)) Then
				Call Rollback()
				GoTo ErrorHandler
			End If
			
			x3 = using2S("delete from # where (EreignisDatum < #)" _
				   , "quadalin.Ereignis_Infos" _
				   , Convert_DateTime(sDate))
			' Info rows with EreignisInfoNr 0 are kept regardless of date.
			x3 = x3 & " and not (EreignisInfoNr = 0)"
			If Not (SQL_ExecDeleteStatement(TBL_EREIGNISINFO, "", "", x3, 100, Delete_OK, "", - 1, False)) Then
				Call Rollback()
				GoTo ErrorHandler
			End If
			
			If Commit() Then
				MsgBox1(using1S(LG(648), s1), MsgBoxStyle.Information, "")
				
				If searchF_loaded Then searchF.Unload()
			Else
				Call Rollback()
				GoTo ErrorHandler
			End If
			
			' After a successful commit the quoted cutoff is written to config entry D1, and only
			' then is the "ED" command sent. EventDeleteDone is set only when not ELSLINE_ONLINE2.
			s1 = "'" & yyyy & "-" & str0(mmm, 2) & "-01'"
			If Write_VarConfig("D1", s1, True) Then
				Call Send_OnlineCmd("ED", 0, 0, "null", True, 0, False)
				EventDeleteDone = Not (ELSLINE_ONLINE2)
			End If
			
		End If
		
' Reached both on errors and on every normal path through the method, so the cursor is always
' reset.
ErrorHandler: 
		MousePointer = 0
	End Sub
	
	
	Public Sub mFile_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Exit.Click
		Call StartUnloadTimer()
	End Sub
	
	
	Public Sub mFile_Print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Print.Click
		
		Dim xPrint_Filename As String
		
		
		' Print temp file is per session and per instance: instance 2 uses "history2.$$$" after
		' the session ID.
		If me_Index = 0 Then
			xPrint_Filename = TS_SESSION_ID & "history.$$$"
		Else
			xPrint_Filename = TS_SESSION_ID & using1I("history#.$$$", me_Index)
		End If
		PRINT_LV.Print_ListView_lv(Me, Me.lvHistory, LG(629), Me.lblTitle.Text, xPrint_Filename, False)
		
	End Sub
	
	
	Public Sub mSearch_Find_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mSearch_Find.Click
		lvHistory.ShowFindWindow(False)
	End Sub
	
	
	Public Sub mSearch_FindNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mSearch_FindNext.Click
		lvHistory.ShowFindWindow(True)
	End Sub
	
	
	''' <summary>
	''' Only instance 0 can search again; the result replaces the list using the number from the
	''' dialog's Tag.
	''' </summary>
	Public Sub mSearch_Search_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mSearch_Search.Click
		If me_Index > 0 Then Exit Sub
		
		Dim s1 As System.Windows.Forms.DialogResult = searchF.ShowDialog()
		DoEvents(False)
		If s1 <> System.Windows.Forms.DialogResult.OK Then Exit Sub
		
		xxLfdNr = valI(Mid(searchF.Tag, 4))
		
		MousePointer = 11
		
		Call Get_Events_lv1(me_Index, lvHistory, sb1, True, xxLfdNr, "")
		
		MousePointer = 0
	End Sub
	
	
	Public Sub mView_ListMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mView_ListMode.Click
		
		Dim ItemIndex As Short
		Dim lvView_Old As Integer
		
		' The previous mode's menu item and toolbar button are unchecked before the new mode's are
		' checked.
		ItemIndex = mView_ListMode.GetIndex(CType(sender, System.Windows.Forms.ToolStripMenuItem))
		lvView_Old = CToVb6LvView(lvHistory.View)
		mView_ListMode(CShort(lvView_Old)).Checked = False
		CType(tbToolBar.Items.Item(lvView_Old + LISTVIEW_BUTTON), System.Windows.Forms.ToolStripButton).Checked = False
		
		lvHistory.View = CToVb8LvView(ItemIndex)
		mView_ListMode(ItemIndex).Checked = True
		CType(tbToolBar.Items.Item(ItemIndex + LISTVIEW_BUTTON), System.Windows.Forms.ToolStripButton).Checked = True
		
	End Sub
	
	
	''' <summary>
	''' Only instance 0 refreshes. It switches to Details first, then reloads with the stored
	''' xxLfdNr.
	''' </summary>
	Public Sub mView_Refresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mView_Refresh.Click
		If me_Index > 0 Then Exit Sub
		
		MousePointer = 11
		
		If Not mView_ListMode(3).Checked Then Call mView_ListMode_Click(mView_ListMode(3), New System.EventArgs()) '< Details
		Call Get_Events_lv1(me_Index, lvHistory, sb1, True, xxLfdNr, "")
		
		lvHistory.Focus()
		MousePointer = 0
	End Sub
	
	
	''' <summary>
	''' Dispatches on the button's Tag text; buttons with any other Tag do nothing.
	''' </summary>
	Private Sub tbToolBar_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _tbToolBar_Button1.Click, _tbToolBar_Button2.Click, _tbToolBar_Button3.Click, _tbToolBar_Button4.Click, _tbToolBar_Button5.Click, _tbToolBar_Button6.Click, _tbToolBar_Button7.Click, _tbToolBar_Button8.Click, _tbToolBar_Button9.Click, _tbToolBar_Button10.Click, _tbToolBar_Button11.Click, _tbToolBar_Button12.Click, _tbToolBar_Button13.Click, _tbToolBar_Button14.Click
		Dim Button As System.Windows.Forms.ToolStripItem = CType(sender, System.Windows.Forms.ToolStripItem)
		Select Case CStr(Button.Tag)
			Case "Print"
				Call mFile_Print_Click(mFile_Print, New System.EventArgs())
			Case "Delete"
				Call mFile_Delete_Click(mFile_Delete, New System.EventArgs())
			Case "Exit"
				Call mFile_Exit_Click(mFile_Exit, New System.EventArgs())
			Case "Search"
				Call mSearch_Search_Click(mSearch_Search, New System.EventArgs())
			Case "ViewLarge"
				Call mView_ListMode_Click(mView_ListMode(0), New System.EventArgs())
			Case "ViewSmall"
				Call mView_ListMode_Click(mView_ListMode(1), New System.EventArgs())
			Case "ViewList"
				Call mView_ListMode_Click(mView_ListMode(2), New System.EventArgs())
			Case "ViewDetails"
				Call mView_ListMode_Click(mView_ListMode(3), New System.EventArgs())
			Case "Refresh"
				Call mView_Refresh_Click(mView_Refresh, New System.EventArgs())
		End Select
	End Sub
	
	
	''' <summary>
	''' Mode 1 records the start tick and wait time. Mode 2 returns True once the wait has passed or
	''' the tick count has gone backwards. For example, a start of 1000 with a 400 ms wait gives
	''' False at 1390 and True at 1400. WaitMsec is zeroed then, so later mode-2 calls return True
	''' until mode 1 runs again.
	''' </summary>
	Private Function xResizeTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
		Static StartTick As Integer
		Static WaitMsec As Integer
		Dim TickNow As Integer
		
		Select Case mode
			Case 1
				StartTick = Get_TickCount()
				WaitMsec = msec
			Case 2
				TickNow = Get_TickCount()
				If StartTick > TickNow OrElse (TickNow - StartTick) >= WaitMsec Then
					WaitMsec = 0
					xResizeTimer = True
				End If
		End Select
	End Function
	
	
	Private Sub ResizeTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResizeTimer.Tick
		If Not (xResizeTimer(0, 2)) Then Exit Sub
		
		ResizeTimer.Enabled = False
		lvHistory.FitColumnWidth0(4, 112)
	End Sub
	
	
	Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
		' Disabled first so the timer fires once and Unload runs a single time.
		UnloadTimer.Enabled = False
		Call Unload()
	End Sub
End Class
