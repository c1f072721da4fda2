''' <summary>
''' The import client's window, shown modeless in els4 by ELS_Client; els4 keeps its handle. It is
''' titled with the plug-in's name (importCli451, 452, 453); the import it offers is not in the
''' repository. The import clients 452 and 453 link this file.
''' </summary>
Public Class clientF
    Inherits Form

    Public Sub New()
        Text = GetType(clientF).Assembly.GetName().Name
    End Sub

End Class
