' Dialog that lists the distinct non-empty Feld3 values stored for the current master type and
' reports the choice through Tag and DialogResult. Load does its work only while the shared
' abteilungF_loaded flag is clear, and Disposed clears it again. Shown reloads the list only when
' the master type has changed and then preselects the entry equal to Tag. UnloadMode tells
' FormClosing who is closing: only a close in the ulUser state starts the 40 ms timer, whose tick
' calls Unload. Unload sets ulUnload so its own Close does not start the timer again.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Friend Class abteilungF
    Inherits System.Windows.Forms.Form

	Private WithEvents UnloadTimer As New System.Windows.Forms.Timer

	Private mView As String
	Private LastStammTyp As String
	Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
	Private SelStammTypNr As Integer
	
	Private Sub StartUnloadTimer()
		UnloadTimer.Interval = 40
		UnloadTimer.Enabled = True
		UnloadMode = UnloadModeEnum.ulUnload
	End Sub
	
	Sub Unload()
		LastStammTyp = ""
		UnloadMode = UnloadModeEnum.ulUnload
		Close()
	End Sub
	
	''' <summary>
	''' Returns True only when at least one value was loaded, and selects it if it is the only one.
	''' On a count or read failure it returns False with an empty list. The row count from Get_Count
	''' sizes the array, so Stmp(1..iC, 1) holds the values.
	''' </summary>
	Private Function Search_Feld3(ByVal lst As skctrl4.ctrl_lst) As Boolean
		Dim DbError As Boolean
		Dim i, iC, iU As Integer
		Dim TopReached As Boolean
		Dim TopIdx As Integer
		Dim Stmp(,) As String
		Dim Success As Boolean
		Dim XTable As String
		Dim Felder As String
		Dim Where As String
		Dim iC2 As Integer
		
        If (lst.ListCount > 0) Then lst.Items.Clear()

        Refresh()
		
		iU = Get_Count(mView, "", ELS_4.MAX_PERSON, DbError)
		If DbError Then Exit Function
		
		iC2 = 1
		ReDim Stmp(iU, iC2)
		
		' The column name goes in XTable and the grouping clause in Felder, so the query yields
		' one row per distinct Feld3 value, sorted.
		XTable = "Feld3"
		With stamm
			Where = using1S("where StammTyp=# and not (Feld3 is null or Feld3 = '')", AddHk(.StammTyp.Value))
		End With
		Felder = "group by Feld3 order by Feld3"
		
		CheckMandant = True
		Success = ReadXRowsXFields(mView, XTable, Where, Felder, _
				iC2, iU, Stmp, 100, iC, TopReached, 0, 0)
		If Not Success Then
			'Ignore It
			Erase Stmp
		Else
			
			For i = 1 To iC
                lst.AddItem(Stmp(i, 1))
            Next
			If lst.ListCount > 0 Then
				Search_Feld3 = True
				If lst.ListCount = 1 Then lst.ListIndex = 0
			End If
			Erase Stmp
		End If
	End Function
	
	Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
		Me.Tag = "cancel"
		UnloadMode = UnloadModeEnum.ulCancel
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	
	''' <summary>
	''' OK without a selection acts like Cancel. Setting UnloadMode before DialogResult keeps
	''' FormClosing from starting the unload timer.
	''' </summary>
	Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
		'Isoliert mit
        If lstFound.SelectedItems.Count = 0 Then
            Me.Tag = "cancel"
            UnloadMode = UnloadModeEnum.ulCancel
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Else
            Me.Tag = "ok"
            UnloadMode = UnloadModeEnum.ulOk
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub
	
    Private Sub abteilungF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.Shift Or e.Control Or e.Alt Then Exit Sub
        Dim KeyCode As System.Windows.Forms.Keys = e.KeyCode

        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(0)
        End Select
    End Sub

    Private Sub abteilungF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim aName As String

        If (abteilungF_loaded) Then Exit Sub
        abteilungF_loaded = True
        UnloadMode = UnloadModeEnum.ulLoading
        If (Form.ActiveForm IsNot Nothing) Then
            aName = Form.ActiveForm.Name
            Select Case aName
                Case "stammF"
                    With stammF
                        ' Places the dialog below stammF's cmdAbt button, two button heights down
                        ' and aligned with txtEdit(0); e.g. cmdAbt.Top 200 and Height 25 give a
                        ' top of stammF.Top + 250.
                        Me.SetBounds(.Left + .txtEdit(0).Left, _
                                     .Top + .cmdAbt.Top + .cmdAbt.Height * 2, _
                                     0, 0, System.Windows.Forms.BoundsSpecified.Location)
                    End With
                Case "optionstammF"
                    With optionstammF
                        Me.SetBounds(.Left + .cmdXX.Left, _
                                     .Top + .cmdXX.Top, _
                                     0, 0, System.Windows.Forms.BoundsSpecified.Location)
                    End With
            End Select
        End If

        SelStammTypNr = valI(stamm.StammTyp.Value)
        ' The title fills LG(585) with the type's text from xFeld; LastStammTyp lets Shown detect
        ' a later type change.
        Me.Text = using1S(LG(585), xFeld(SelStammTypNr, 3))
        LastStammTyp = stamm.StammTyp.Value

        frmFound.Text = LG(586)
        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)

        mView = "quadalin.VStamms"

        Call Search_Feld3(lstFound)
    End Sub

    Private Sub abteilungF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        Dim i As Short
        Dim sel As Boolean

        If (CStr(stamm.StammTyp.Value) <> LastStammTyp) Then
            SelStammTypNr = valI(stamm.StammTyp.Value)
            Me.Text = using1S(LG(585), xFeld(SelStammTypNr, 3))
            Call Search_Feld3(lstFound)
            LastStammTyp = stamm.StammTyp.Value
        End If

        ' Preselection keeps the current entry if it equals Tag, else searches for Tag; e.g.
        ' entries A and B with Tag B and index 0 end at index 1. With no match, a current
        ' selection is kept only when it is the sole entry and is cleared otherwise.
        If lstFound.ListCount > 0 Then
            i = lstFound.ListIndex
            If i >= 0 AndAlso CStr(lstFound.List(i)) = CStr(Me.Tag) Then sel = True
            If (Not sel) Then
                For i = 0 To lstFound.ListCount - 1
                    If CStr(lstFound.List(i)) = CStr(Me.Tag) Then
                        lstFound.ListIndex = i
                        sel = True
                        Exit For
                    End If
                Next
            End If
            If (Not sel) AndAlso (lstFound.ListIndex >= 0) Then
                If (lstFound.ListCount = 1) Then
                    lstFound.ListIndex = 0
                Else
                    lstFound.ListIndex = -1
                End If
            End If
        End If

        Call xSetFocus(lstFound)
        ' From here on a close counts as a user close and goes through the timer.
        UnloadMode = UnloadModeEnum.ulUser 'Reset

    End Sub

    Private Sub abteilungF_FormClosing(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        If UnloadMode = UnloadModeEnum.ulUser Then
            StartUnloadTimer()
        End If
    End Sub

    Private Sub abteilungF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        abteilungF_loaded = False
    End Sub

    Private Sub lstFound_DblClick() Handles lstFound.DblClick
        Call cmdOk_Click(cmdOk, New System.EventArgs)
    End Sub

    Private Sub UnloadTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick

        UnloadTimer.Enabled = False 'Only once!
        Call Unload()
    End Sub
End Class
