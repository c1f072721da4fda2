' Shows a wait dialog with a looping progress bar while another program's window stays open; that
' window's handle is read from the form's Tag through valI. On Shown the handle is stored and a
' one-second minimum wait starts. A 100 ms timer then advances the bar, and closes the dialog with
' OK once the window is gone and that second has passed. Cancel stops the timer and closes with
' Cancel, and Tag is overwritten with "ok" or "cancel" to report the outcome.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class backupF
	Inherits System.Windows.Forms.Form
	
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private BackupExeHwnd As Integer
	
    Public Sub Unload()
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub
	
    ''' <summary>
    ''' Mode 1 records the start tick and the wait length. Mode 2 returns True once more than that
    ''' many milliseconds have elapsed. Any other mode returns False. The state lives in Static
    ''' locals, so only one countdown exists at a time.
    ''' </summary>
    Private Function bkupTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static should_end As Integer
        Static start_time As Integer
        Dim curr_time As Integer

        Select Case mode
            Case 1
                start_time = Get_TickCount
                should_end = msec
            Case 2
                curr_time = Get_TickCount
                ' With a start of 5000 and a wait of 1000, a tick of 6001 returns True and 6000
                ' does not. A start above the current tick (the count went backwards) also ends
                ' the wait.
                If ((start_time > curr_time) OrElse ((curr_time - start_time) > should_end)) Then
                    should_end = 0
                    bkupTimer = True
                End If
        End Select
    End Function

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        Timer1.Enabled = False
        Me.Tag = "cancel"
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub


    Private Sub backupF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F1 pressed with any modifier is ignored.
        If e.Shift Or e.Control Or e.Alt Then Exit Sub
        Dim KeyCode As System.Windows.Forms.Keys = e.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1 : els4F.ShowHelpContextID(0)
        End Select
    End Sub


    Private Sub backupF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        Me.Refresh()
        BackupExeHwnd = valI(Me.Tag)
        bkupTimer(1000, 1)
        Timer1.Interval = 100
        Timer1.Enabled = True
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub


    Private Sub backupF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The shared flag stops a second instance from initialising; Disposed clears it.
        If ELS_4.backupF_loaded Then
            Exit Sub
        End If

        ELS_4.backupF_loaded = True

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        Call Me.CenterToParent()
        Me.Text = ELS_4.LG(959) & " ..."
        Me.cmdEsc.Text = ELS_4.LG(10)


    End Sub


    Private Sub backupF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If Timer1.Enabled Then Timer1.Enabled = False
    End Sub


    Private Sub backupF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ELS_4.backupF_loaded = False
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Both conditions must hold, so the dialog stays at least one second even if the window
        ' closes at once.
        If (IsWindow(BackupExeHwnd) = 0) AndAlso bkupTimer(0, 2) Then
            Me.Tag = "ok"
            Timer1.Enabled = False
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            ' The bar wraps to 1, not Minimum: with Maximum 10 it runs 9, 10, 1, 2.
            If pb1.Value = pb1.Maximum Then
                pb1.Value = 1
            Else
                pb1.Value = pb1.Value + 1
            End If
        End If
    End Sub
End Class
