''' <summary>
''' Serves as a timestamped debug log window that remembers its size between runs. Load restores the
''' saved width and height, FormClosing saves them, and the debugF_loaded flag (set on load, cleared
''' on dispose) stops a repeated Load from restoring them again.
''' </summary>
Friend Class debugF
    Public Sub Unload()
        Me.Close()
    End Sub

    Public Sub AddDebug(ByVal s As String)
        Dim st As String
        Dim idx As Integer
        st = TimeString & ": " & s
        idx = Me.lstDebug.AddItem(st)
        ' Selecting the new entry scrolls it into view; it is then deselected so nothing stays
        ' highlighted.
        Me.lstDebug.ListIndex = idx
        Me.lstDebug.Selected(idx) = False

        ' The oldest entries are removed first, so the list never holds more than 32000 lines.
        Do While Me.lstDebug.ListCount > 32000
            Me.lstDebug.Items.RemoveAt(0)
        Loop
        Me.lstDebug.Refresh()
    End Sub

    Private Sub debugF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.BringToFront()
    End Sub

    Private Sub debugF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If debugF_loaded Then Exit Sub
        Dim x As Integer
        x = valI(GetSetting(AppTitle, "Settings", "debugF_WidthP", CStr(Me.Width)))
        ' A saved value can only enlarge the form. For example, a saved 300 with a current width
        ' of 400 keeps 400.
        If (x > Me.Width) Then Me.Width = x
        x = valI(GetSetting(AppTitle, "Settings", "debugF_HeightP", CStr(Me.Height)))
        If (x > Me.Height) Then Me.Height = x
        debugF_loaded = True
    End Sub

    Private Sub debugF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Call SaveSetting(AppTitle, "Settings", "debugF_WidthP", CStr(Me.Width))
        Call SaveSetting(AppTitle, "Settings", "debugF_HeightP", CStr(Me.Height))
    End Sub

    Private Sub debugF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        debugF_loaded = False
    End Sub
End Class
