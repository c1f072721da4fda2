' Shows a read-only history list for either the current transponder or the current device,
' depending on the form's Tag. Load blanks the captions and centres the form. Shown then builds
' the column headers, with optional columns driven by the KOMGEH and MANDANTEN_VERSION flags, and
' fills lvHist from a key made of type plus serial number. UnloadMode records how the form is
' leaving: it is set during loading, by the Esc button and by Unload. Closing clears the list and
' passes f1 to UnloadNewFindLvF; list searches also go through f1.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports skctrl4.ELS4_CTRL
Friend Class xxxhistoryF
	Inherits System.Windows.Forms.Form
	
	Private f1 As findlvF
	
	''' <summary>
	''' Load sets ulLoading, Shown resets it to ulUser, cmdEsc sets ulCancel and Unload sets
	''' ulUnload just before Close.
	''' </summary>
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	
	Public Sub Unload()
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	Private FormMousePtr As Integer
	''' <summary>
	''' Only 0, 11 and 13 map to cursors. Any other value is stored in FormMousePtr first and then
	''' raises error 5.
	''' </summary>
	Private Property MousePointer As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal Value As Integer)
			FormMousePtr = Value
			Select Case FormMousePtr
				Case 0
					Me.Cursor = System.Windows.Forms.Cursors.Default
				Case 11
					Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
					
				Case 13
					Me.Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else 'Unless it's one of these
					Err.Raise(5)
			End Select
		End Set
	End Property
	
	Private Sub cmdEsc_ClickEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	
	
	
	Private Sub xxxhistoryF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		' Any modifier key suppresses F1, so Shift+F1 does nothing here.
		If e.Shift Or e.Control Or e.Alt Then Exit Sub
		
	Dim KeyCode As System.Windows.Forms.Keys = e.KeyCode
		Select Case KeyCode
			Case System.Windows.Forms.Keys.F1
				els4F.ShowHelpContextID(0)
		End Select
	End Sub
	
	Private Sub xxxhistoryF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
	Dim i As Integer
	Dim s As String
	
		MousePointer = 11
		
		' Only the Tag value "1" selects the transponder branch; every other value, including an
		' empty Tag, shows device history.
		If CStr(Me.Tag) = "1" Then
			i = Select_Trsp_Icon("", False)
			Me.Icon = IconOfBitmap(CType(els4F.imgSmallIcons.Images.Item(i), System.Drawing.Bitmap))
			Me.Text = Format2(LG(523), LG(1017))
			With Me.lvHist.ColumnHeaders
				.Add(LG(150), 103)
				.Add(LG(151), 90)
				.Add(LG(337), 113)
				.Add(LG(359), 56, HorizontalAlignment.Right)
				.Add(karte, 80, HorizontalAlignment.Center)
				' The column count varies: six to eight for transponders, five to seven for
				' devices.
				If KOMGEH Then .Add(LG(227), 60, HorizontalAlignment.Center)
				.Add(LG(1006), 60)
				If MANDANTEN_VERSION Then
					.Add(LG(291), 45, HorizontalAlignment.Center)
				End If
			End With
			Me.lvHist.FitColumnWidth0(2, 113)
			' Repainting before the fill lets the headers show while the wait cursor is up.
			Me.Refresh()
			' Type and serial are joined with no separator, so type "A" with serial "123" gives
			' the key "A123".
			s = stamm.TransponderTyp.Value & stamm.TransponderSNr.Value
			Get_StammHistory_lv1(s, Me.lvHist)
		Else
			Me.Icon = deviceF.Icon
			Me.Text = Format2(LG(720), LG(1017))
			With Me.lvHist.ColumnHeaders
				.Add(LG(150), 103)
				.Add(LG(151), 90)
				.Add(LG(255), 113)
				.Add(LG(169), 56, HorizontalAlignment.Right)
				.Add(leser, 80, HorizontalAlignment.Center)
				If KOMGEH Then .Add(LG(227), 60, HorizontalAlignment.Center)
				If MANDANTEN_VERSION Then
					.Add(LG(291), 45, HorizontalAlignment.Center)
				End If
			End With
			Me.lvHist.FitColumnWidth0(2, 113)
			Me.Refresh()
			s = device.DeviceTyp.Value & device.DeviceSNr.Value
			Get_DeviceHistory_lv1(s, Me.lvHist)
		End If
		
		' Load blanks the label's Text but leaves its Tag alone, so any Tag value set before
		' showing becomes the caption.
		Me.lblInfo.Text = CStr(Me.lblInfo.Tag)
		
		MousePointer = 0
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub
	
	
	Private FormLoaded As Boolean
	Private Sub xxxhistoryF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Returns early after the first run until Disposed clears FormLoaded.
		If FormLoaded = True Then Exit Sub
		FormLoaded = True
		UnloadMode = CONSTS.UnloadModeEnum.ulLoading
		
		Me.CenterToParent()
		
		Me.Text = ""
		Me.lblInfo.Text = ""
		Me.cmdEsc.Text = LG(10)
	End Sub
	
	Private Sub xxxhistoryF_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		lvHist.Clear(True)
		UnloadNewFindLvF(f1)
	End Sub
	
	Private Sub xxxhistoryF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
		FormLoaded = False
	End Sub
	
	Private Sub lvHist_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvHist.xStartFind
		Find_lv(Me, f1, Me.lvHist, FindNext)
		' The ByRef flag is set to True after every search, whether or not anything was found.
		findlvF_loaded = True
	End Sub
End Class
