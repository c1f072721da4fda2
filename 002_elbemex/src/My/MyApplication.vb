Namespace My
    Partial Friend Class MyApplication
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        ' /AREACONFIG opens the area configuration instead of the line window.
        Protected Overrides Sub OnCreateMainForm()
            If DoAreaConfig Then
                Me.MainForm = My.Forms.areaconfigF
            Else
                Me.MainForm = My.Forms.onlineF
            End If
        End Sub

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles MyBase.Startup
            ' A False result cancels startup, so no window opens.
            If Not ONLINE1.MainInit() Then e.Cancel = True
        End Sub

        Private Sub MyApplication_NetworkAvailabilityChanged(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.Devices.NetworkAvailableEventArgs) Handles MyBase.NetworkAvailabilityChanged
            NetworkAvailable = e.IsNetworkAvailable
            NetworkStateChanged = True
        End Sub
    End Class
End Namespace
