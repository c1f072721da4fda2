' Runs ELS_4.MainInit with an empty string at application startup and stops the application when
' it returns False.
Namespace My
    Partial Friend Class MyApplication
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles MyBase.Startup
            ' Setting e.Cancel ends the run before the startup form is shown.
            If Not ELS_4.MainInit("") Then e.Cancel = True

        End Sub

        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shutdown

        End Sub
    End Class
End Namespace
