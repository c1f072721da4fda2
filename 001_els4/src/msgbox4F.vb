Option Strict Off
Option Explicit On

''' <summary>
''' The question box of MsgBox4 (ELS4_FCT): Yes, No, All (result 8) and Cancel. Caption and text
''' come from MsgInfo, the answer goes back in MsgInfo.mbRes.
''' </summary>
Friend Class msgbox4F

    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    Public Sub Unload()
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    Private Sub SetResult(ByVal res As MsgBoxResult)
        MsgInfo.mbRes = res
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdYes.Click
        SetResult(MsgBoxResult.Yes)
    End Sub

    Private Sub cmdNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNo.Click
        SetResult(MsgBoxResult.No)
    End Sub

    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        SetResult(CType(8, MsgBoxResult))
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        SetResult(MsgBoxResult.Cancel)
    End Sub

    Private Sub msgbox4F_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = MsgInfo.cpt
        lblText.Text = MsgInfo.txt
        cmdYes.Text = LG(1458)
        cmdNo.Text = LG(1459)
        cmdAll.Text = LG(1460)
        cmdCancel.Text = LG(1461)
        ' Closing the window counts as Cancel.
        MsgInfo.mbRes = MsgBoxResult.Cancel
    End Sub

    Private Sub msgbox4F_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        SetForegroundWindow(Me.Handle.ToInt32)
        cmdYes.Focus()
    End Sub

End Class
