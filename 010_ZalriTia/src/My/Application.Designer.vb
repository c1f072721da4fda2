Namespace My

    ' The program's start: IPConfigF is the main form; the language file is loaded before it
    ' shows its texts, and a file that cannot be loaded ends the start.
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = My.Forms.IPConfigF
        End Sub

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            If Not LOAD_LG.LoadLanguage(GetSetting(AppTitle, xSETTINGS, "Language", "GR")) Then e.Cancel = True
        End Sub

    End Class
End Namespace
