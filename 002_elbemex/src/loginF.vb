' The line server's login dialog for /AREACONFIG (areaconfigF_Load): a database user logs in
' through WSQLLINE.ConnectAsUser; OK only when the connection stands.
Friend Class loginF
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtUsername As New TextBox
    Friend WithEvents txtPassword As New TextBox
    Friend WithEvents cmdLogin As New Button
    Friend WithEvents cmdEsc As New Button

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(280, 110)
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.Text = AppTitle
        Dim l1 As New Label With {.Text = "Benutzer:", .Left = 8, .Top = 12, .Width = 80}
        Dim l2 As New Label With {.Text = "Kennwort:", .Left = 8, .Top = 42, .Width = 80}
        txtUsername.SetBounds(96, 10, 172, 21)
        txtPassword.SetBounds(96, 40, 172, 21)
        txtPassword.PasswordChar = "*"c
        cmdLogin.SetBounds(112, 75, 75, 25)
        cmdLogin.Text = "Anmelden"
        cmdEsc.SetBounds(193, 75, 75, 25)
        cmdEsc.Text = "Abbrechen"
        cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Controls.AddRange(New Control() {l1, txtUsername, l2, txtPassword, cmdLogin, cmdEsc})
        Me.AcceptButton = cmdLogin
        Me.CancelButton = cmdEsc
    End Sub

    Private Sub cmdLogin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLogin.Click
        Dim IgnoreRetDone As Boolean
        UserConnName = "UserCon" & CStr(xLineNr)
        If ConnectAsUser(Trim(txtUsername.Text), txtPassword.Text, 0, IgnoreRetDone) Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            Beep()
            txtPassword.Text = ""
            txtPassword.Focus()
        End If
    End Sub
End Class
