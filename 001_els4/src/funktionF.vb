' Shows a dialog that lists the distinct, non-empty Feld2 values stored for the current StammTyp
' and lets the user pick one. Load positions the form, labels it and fills the list through
' Search_Feld2, and Shown refills the list only when StammTyp has changed, then reselects the
' entry equal to Tag. OK and Esc report the result through Tag and DialogResult. UnloadMode
' records how the close started, so only a user-initiated close takes the timer path into Unload.
' Option Compare Text makes all string comparisons here case-insensitive.
Option Compare Text

Friend Class funktionF
	Inherits System.Windows.Forms.Form
	Private mView As String
	'===========================================================================
	'+        Name: funktionF
	'+ Description: Form für den Aufruf von Funktionen
	'===========================================================================
	
    Private WithEvents UnloadTimer As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Holds the StammTyp the list was last filled for, so Shown can skip reloading it; Unload
    ''' clears it so the next Shown reloads.
    ''' </summary>
    Private LastStammTyp As String ' Für die Erkennunf des Aufrufes

    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser

    Private SelStammTypNr As Integer

	Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        ' Switching away from ulUser keeps the Close inside Unload from restarting this timer when
        ' FormClosing runs again.
        UnloadMode = UnloadModeEnum.ulUnload
	End Sub
	
	Public Sub Unload()
        ' An empty value cannot match a real StammTyp, so the next Shown refills the list.
        LastStammTyp = ""

        UnloadMode = UnloadModeEnum.ulUnload
        Close()
	End Sub
	
	Private Function Search_Feld2(ByVal lst As skctrl4.ctrl_lst) As Boolean
		Dim i, MaxFld As Integer
		Dim ok As Boolean
		Dim Werte(,) As String
		Dim cnt As Integer
		Dim SQLFeld, SQLSelect, SQLOrder As String
		Dim OK2 As Boolean
		Dim FldNr As Integer
		
		If lst.ListCount > 0 Then
			lst.Clear()
		End If
		
		Refresh()
		
		' Zunächst die Anzahl Datensätze ermitteln
		
		Dim s_View As String
		
        s_View = mView
        
		' When Get_Count sets ok, the function returns False without reading any rows.
		MaxFld = Get_Count(s_View, "", MAX_PERSON, ok)
		If ok Then
			Exit Function
		End If
		
		' * Lesen aller Sätze
		' * Aufbau 2-dim. Feld
		
		cnt = 1
		ReDim Werte(MaxFld, cnt)
		
		'Strukturvariablen einlesen
		
		SQLFeld = "Feld2"

        SQLSelect = using1S("where StammTyp='#' and not (Feld2 is null or Feld2 = '')", stamm.StammTyp.Value)
		' Grouping by Feld2 gives each value once, in sorted order.
		SQLOrder = "group by Feld2 order by Feld2"

        CheckMandant = True
		' FldNr bounds the loop below, and column 1 of Werte holds each Feld2 value.
		If Not ReadXRowsXFields(s_View, SQLFeld, SQLSelect, SQLOrder, cnt, MaxFld, Werte, 100, FldNr, OK2, 0, 0) Then
			Werte = Nothing
			Exit Function
		End If
		
		For i = 1 To FldNr
			lst.AddItem(Werte(i, 1))
		Next i
		
		' Returns True only when at least one value was found, and preselects the entry if it is
		' the only one.
		If lst.ListCount > 0 Then
			Search_Feld2 = True
			If lst.ListCount = 1 Then
				lst.ListIndex = 0
			End If
		End If
		
		Werte = Nothing
		
	End Function
	
	Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Tag = "cancel"

        UnloadMode = UnloadModeEnum.ulCancel
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub


    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        ' With nothing selected, OK behaves like Esc.
        If lstFound.SelectedItems.Count = 0 Then
            Tag = "cancel"

            UnloadMode = UnloadModeEnum.ulCancel
            DialogResult = Windows.Forms.DialogResult.Cancel
            Exit Sub
        End If

        Tag = "ok"
        UnloadMode = UnloadModeEnum.ulOk
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub


    Private Sub funktionF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Shift Or e.Control Or e.Alt Then Exit Sub
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(0)
        End Select
    End Sub

    Private Sub funktionF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim ok As Boolean
        Dim i As Integer
        Dim ind As Integer

        If stamm.StammTyp.Value <> LastStammTyp Then
            SelStammTypNr = valI(stamm.StammTyp.Value)
            Text = using1S(LG(585), xFeld(SelStammTypNr, 2))

            Search_Feld2(lstFound)
            LastStammTyp = stamm.StammTyp.Value
        End If

        If lstFound.ListCount > 0 Then
            ind = lstFound.ListIndex
            If ind >= 0 Then
                ' With Option Compare Text, a list entry "B" matches Tag "b". For list A, B with
                ' no selection, the loop below selects index 1.
                If lstFound.List(ind) = CStr(Tag) Then
                    ok = True
                End If
            End If

            If Not ok Then
                With lstFound
                    For i = 0 To .ListCount - 1
                        If .List(i) = CStr(Tag) Then
                            .ListIndex = i
                            ok = True
                            Exit For
                        End If
                    Next i
                End With
            End If

            ' An earlier selection that matches nothing is cleared, unless the list has a single
            ' entry, which stays selected.
            If Not ok Then
                If ind >= 0 Then
                    If lstFound.ListCount = 1 Then
                        lstFound.ListIndex = 0
                    Else
                        lstFound.ListIndex = -1
                    End If
                End If
            End If

        End If
        xSetFocus(lstFound, False)
        ' From here on, any close not started by OK, Esc or Unload counts as a user close in
        ' FormClosing.
        UnloadMode = UnloadModeEnum.ulUser
    End Sub

    Private Sub funktionF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The global flag, reset in Disposed, makes repeated Load events do nothing while this
        ' instance exists.
        If funktionF_loaded Then Exit Sub
        funktionF_loaded = True

        UnloadMode = UnloadModeEnum.ulLoading
        If Not ActiveForm Is Nothing Then
            Select Case ActiveForm.Name
                Case "stammF"
                    With stammF
                        ' BoundsSpecified X and Y apply only the position, so the zero width and
                        ' height are ignored.
                        SetBounds(.Left + .txtEdit(0).Left, .Top + .cmdFkt.Top + (2 * .cmdFkt.Height), 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)
                    End With
                Case "optionstammF"
                    With optionstammF
                        SetBounds(.Left + .cmdXX.Left, .Top + .cmdXX.Top, 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)
                    End With
            End Select
        End If

        SelStammTypNr = valI(stamm.StammTyp.Value)
        Text = using1S(LG(585), xFeld(SelStammTypNr, 2))
        LastStammTyp = stamm.StammTyp.Value

        frmFound.Text = LG(586)
        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)

        ' This must be set before Search_Feld2, which reads the view name from mView.
        mView = "quadalin.VStamms"

        Search_Feld2(lstFound)
    End Sub
	
	Private Sub funktionF_FormClosing(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' OK and Esc have already set ulOk or ulCancel, so only a user close reaches the 40 ms
        ' timer.
        If UnloadMode = UnloadModeEnum.ulUser Then
            StartUnloadTimer()
        End If
    End Sub

    Private Sub funktionF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        funktionF_loaded = False
    End Sub

    Private Sub lstFound_DblClick() Handles lstFound.DblClick
        ' A double-click goes through the same selection check as the OK button.
        cmdOk_Click(cmdOk, New System.EventArgs)
    End Sub

    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
        ' Disabling the timer first makes Unload run once per tick sequence.
        UnloadTimer.Enabled = False
        Unload()
    End Sub
End Class
