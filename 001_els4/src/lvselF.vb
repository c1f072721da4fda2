' Runs a selection dialog around the lvSelect list, with select-all and clear-all buttons, a
' selected/total count label, F1 help and find requests forwarded to Find_lv. OK and Cancel set
' Tag to "ok" or "cancel", set DialogResult, and record the outcome in UnloadMode, which
' FormClosing reads. Load sets UnloadMode to ulLoading and Shown sets it to ulUser, so a close not
' made by a button counts as cancel.
Option Strict Off
Option Explicit On
Friend Class lvselF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Passed to Find_lv on each find request and released through UnloadNewFindLvF when Unload
	''' runs.
	''' </summary>
	Dim f1 As findlvF
	
	Private UnloadMode As constS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	Dim FormHelpContextID As Integer
	
	''' <summary>
	''' Stops Load from running its setup twice; Disposed clears it.
	''' </summary>
	Dim FormLoaded As Boolean 'Form Load
	
	
	''' <summary>
	''' Clears the list and releases the find form only if Load ran, then closes with ulUnload so
	''' FormClosing does not mark the dialog cancelled.
	''' </summary>
	Public Sub Unload()
		If FormLoaded Then
			lvSelect.Clear(True)
			Call UnloadNewFindLvF(f1)
		End If
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	Public Property HelpContextID() As Integer
		Get
			HelpContextID = Me.FormHelpContextID
		End Get
		Set(ByVal Value As Integer)
			Me.FormHelpContextID = Value
		End Set
	End Property
	
	Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
		Me.Tag = "cancel"
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
		With lvSelect
			' An empty list can still be confirmed; only a non-empty list with nothing selected is
			' refused.
			If .ListItems.Count > 0 AndAlso .SelectCount = 0 Then
				MsgBox1(using1S(LG(77), .ColumnHeaders(0).Text), MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "")
				.Focus()
				Exit Sub
			End If
		End With
		
		Me.Tag = "ok"
		UnloadMode = CONSTS.UnloadModeEnum.ulOk
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
	
	Private Sub cmdSetAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetAll.Click
		lvSelect.SelectAll()
		lvSelect_ClickX()
		cmdOk.Focus()
	End Sub
	
	Private Sub cmdUnSetAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUnSetAll.Click
		lvSelect.UnSelectAll()
		lvSelect_ClickX()
		Me.lvSelect.Focus()
	End Sub
	
	Private Sub lvselF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Shift Or e.Control Or e.Alt Then Exit Sub
		Select Case e.KeyCode
            Case Keys.F1
                els4F.ShowHelpContextID(Me.HelpContextID)
                Exit Sub
		End Select
	End Sub
	
	Private Sub lvselF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
		' The label stays blank until here, because the count is written only once the form is
		' visible.
		If Me.lblCount.Visible Then lvSelect_ClickX()
		
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub
	Private Sub lvselF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		
		'-- ricordo che sono in loading form
		If FormLoaded Then Exit Sub
		
		FormLoaded = True
		
		UnloadMode = CONSTS.UnloadModeEnum.ulLoading
		
		Me.CenterToScreen()
        lblCount.text = ""
        cmdUnSetAll.text = LG(7)
		cmdSetAll.Text = LG(8)
		cmdOk.Text = LG(9)
		cmdEsc.Text = LG(10)
		
		
	End Sub
	
	Private Sub lvselF_FormClosing(ByVal Sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		' Still ulUser means the window was closed without OK, Cancel or Unload, so it is treated
		' as cancel.
		If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
			Me.Tag = "cancel"
			UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		End If
		
		lblCount.Text = ""
		' The help topic is reset on every close, so a caller must set HelpContextID again before
		' the next show.
		HelpContextID = 0
		
	End Sub
	
	
	Private Sub lvselF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
		FormLoaded = False
	End Sub
	
	Private Sub lvSelect_ClickX() Handles lvSelect.ClickX
		With lvSelect
			If Me.Visible AndAlso .Visible Then
				' Fills the two # marks with the selected and total counts, for example 3 selected
				' of 10 items.
				Me.lblCount.Text = using2I("# / #", .SelectCount, .ListItems.Count)
			End If
		End With
	End Sub
	Private Sub lvSelect_DblClick() Handles lvSelect.DblClick
		' Runs the same empty-selection check as the OK button.
		Me.cmdOk_Click(Me.cmdOk, New System.EventArgs())
	End Sub
	Private Sub lvSelect_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvSelect.xStartFind
		Call Find_lv(Me, f1, Me.lvSelect, FindNext)
		' Reports back to the list through the ByRef flag that the find form is loaded.
		findlvF_loaded = True
	End Sub
	
	
End Class
