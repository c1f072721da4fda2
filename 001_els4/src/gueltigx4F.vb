' Dialog that lets the user set an end timestamp dtBis through four radio choices: the end of
' today, the end of tomorrow, the end of a count of days starting today, or a date entered freely
' in dtBis. Each option's Click handler enables the matching inputs and, for the first three,
' computes dtBis from DateToDB() with the time 23:50:59 appended. Load restores the last choice
' and day count from the settings store, and FormClosing writes them back. FormLoaded stays False
' until Load has finished, so numTage changes are ignored and the option handlers install no error
' trap during setup.
Partial Friend Class gueltigx4F
    Inherits System.Windows.Forms.Form
#Region "Form Interface übernehmen"
    ''' <summary>
    ''' Last code assigned through MousePointer; only 0, 11 and 13 map to a cursor.
    ''' </summary>
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Set at the end of Load and cleared on Disposed; it gates numTage_ValueChanged and the option
    ''' handlers' error traps.
    ''' </summary>
    Private FormLoaded As Boolean
    ''' <summary>
    ''' Closes the form, which raises FormClosing and so saves the settings.
    ''' </summary>
    Public Sub Unload()
        Me.Close()
    End Sub
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            ' The code is stored before it is checked, so any other value is kept and then raises
            ' error 5.
            Select Case FormMousePtr
                Case 0
                    Cursor = Cursors.Default
                Case 11
                    Cursor = Cursors.WaitCursor
                Case 13
                    Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
#End Region
    Private Sub cmdMaxGU_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMaxGU.Click
        ' dtBis.Tag must hold a value that CDate accepts.
        dtBis.Value = CDate(dtBis.Tag)
    End Sub
    Private Sub cmdEsc_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEsc.Click
        ' Setting DialogResult closes the modal dialog; OK and Cancel both pass through
        ' FormClosing, which saves the choice.
        Me.DialogResult = DialogResult.Cancel
    End Sub
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOk.Click
        Me.DialogResult = DialogResult.OK
    End Sub
    Private Sub gueltigx4F_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim in_numTage As Decimal, in_opt As String, s_h As String
        ' Setup runs only once per instance; FormLoaded is cleared only when the form is disposed.
        If FormLoaded Then Exit Sub

        Me.CenterToParent()
        StopAtBounds(dtBis)
        Me.Text = LG(523)
        ' With opt1 disabled, the frame caption also shows the dtVon date in display form, flagged
        ' with " <!>" in dark red.
        If Not opt1.Enabled Then
            s_h = DateToDateTimeDB(dtVon.Value)
            s_h = using1S(LG(511), DateTimeDbToGr(s_h))
            frm1.Text = TTText(Format2(LG(1354), s_h) & " <!>")
            frm1.ForeColor = Color.DarkRed
        Else
            frm1.Text = TTText(LG(1354))
        End If
        opt1.Text = LG(1431)
        opt2.Text = LG(1432)
        opt3.Text = LG(1433)
        opt4.Text = LG(1434) & " ..."
        ' From here any error jumps to err_Load, which selects opt4 and resumes at the next line,
        ' so a bad stored setting does not stop the load.
        On Error GoTo err_Load
        ' Places the day counter just right of opt3, but never further right than 260.
        numTage.Left = MinI(260, opt3.Left + opt3.Width + 2)
        in_numTage = CDec(GetSetting(AppTitle, "Settings", "gueltigx4F_numTage", CStr(numTage.Value)))
        ' Assigning an out-of-range Value to the up-down control would fail, so a saved count
        ' outside its range becomes Minimum or Maximum.
        If in_numTage > numTage.Maximum Then
            numTage.Value = numTage.Maximum
        ElseIf in_numTage < numTage.Minimum Then
            numTage.Value = numTage.Minimum
        Else
            numTage.Value = in_numTage
        End If
        in_opt = GetSetting(AppTitle, "Settings", "gueltigx4F_opt", "")
        ' The saved choice is clicked, so its handler sets the end it names (Select only checked it).
        Select Case in_opt
            Case "1"
                opt1.PerformClick()
            Case "2"
                opt2.PerformClick()
            Case "3"
                opt3.PerformClick()
            Case Else
                opt4.PerformClick()
        End Select

        On Error GoTo 0
        ToolTip1.SetToolTip(cmdMaxGU, TTText(CStr(cmdMaxGU.Tag)))
        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)

        FormLoaded = True
        Exit Sub
err_Load:
        If opt4.Enabled Then opt4.Select()
        Resume Next
    End Sub
    Private Sub gueltigx4F_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Settings are written only when opt1 is enabled, so a dialog opened with opt1 disabled
        ' leaves the last saved choice unchanged.
        If opt1.Enabled Then
            Dim in_opt As String
            If opt1.Checked Then
                in_opt = "1"
            ElseIf opt2.Checked Then
                in_opt = "2"
            ElseIf opt3.Checked Then
                in_opt = "3"
            Else
                in_opt = "4"
            End If
            SaveSetting(AppTitle, "Settings", "gueltigx4F_opt", in_opt)
            SaveSetting(AppTitle, "Settings", "gueltigx4F_numTage", CStr(numTage.Value))
        End If
    End Sub

    Private Sub gueltigx4F_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub

    Private Sub opt1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt1.Click
        numTage.Enabled = False
        dtBis.Enabled = False
        cmdMaxGU.Enabled = False
        ' Before FormLoaded is set, this method installs no trap, so an error here is not handled
        ' in this method.
        If FormLoaded Then On Error GoTo err_opt1
        dtBis.Value = CDate(DateToDB() & " 23:50:59")
exit_opt1:
        Exit Sub
err_opt1:
        ' On failure opt4 gets focus, if enabled, and a beep signals the error.
        If opt4.Enabled Then opt4.Select()
        BeepZ()
        Resume exit_opt1
    End Sub
    Private Sub opt2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt2.Click
        numTage.Enabled = False
        dtBis.Enabled = False
        cmdMaxGU.Enabled = False
        If FormLoaded Then On Error GoTo err_opt2
        dtBis.Value = CDate(DateToDB() & " 23:50:59")
        ' One day later, i.e. tomorrow at 23:50:59.
        dtBis.Value = DateAdd(DateInterval.Day, 1, dtBis.Value)
exit_opt2:
        Exit Sub
err_opt2:
        If opt4.Enabled Then opt4.Select()
        BeepZ()
        Resume exit_opt2
    End Sub
    Private Sub opt3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt3.Click
        numTage.Enabled = True
        dtBis.Enabled = False
        cmdMaxGU.Enabled = False
        If FormLoaded Then On Error GoTo err_opt3
        dtBis.Value = CDate(DateToDB() & " 23:50:59")
        ' Today counts as day one: numTage 3 gives today plus 2 days at 23:50:59, and 1 gives the
        ' same end as opt1.
        dtBis.Value = DateAdd(DateInterval.Day, CInt(numTage.Value) - 1, dtBis.Value)
exit_opt3:
        Exit Sub
err_opt3:
        If opt4.Enabled Then opt4.Select()
        BeepZ()
        Resume exit_opt3
    End Sub
    ''' <summary>
    ''' Only this option makes dtBis editable and cmdMaxGU usable; dtBis keeps the value it last
    ''' had.
    ''' </summary>
    Private Sub opt4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt4.Click
        numTage.Enabled = False
        dtBis.Enabled = True
        cmdMaxGU.Enabled = True
    End Sub
    Private Sub numTage_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles numTage.KeyUp
        Dim in_temp As Decimal
        in_temp = numTage.Value
    End Sub
    Private Sub numTage_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles numTage.ValueChanged
        ' Skipped during Load, where clamping numTage would otherwise overwrite dtBis whichever
        ' option is later restored.
        If Not FormLoaded Then Exit Sub
        On Error GoTo Err_numTageChanged
        dtBis.Value = CDate(DateToDB() & " 23:50:59")
        ' Same rule as opt3: the value 5 ends the period four days after today.
        dtBis.Value = DateAdd(DateInterval.Day, CInt(numTage.Value) - 1, dtBis.Value)
Exit_numTageChanged:
        Exit Sub
Err_numTageChanged:
        opt4.Select()
        BeepZ()
        Resume Exit_numTageChanged
    End Sub
End Class
