''' <summary>
''' The application object that els4 hands to an import plug-in (importCli45N.ELS_Client,
''' STRICT_OFF.vb Run_ELS_Client); the plug-in keeps it as ELS4App. The plug-ins call nothing on
''' it yet.
''' </summary>
Public Class ClientFunctions45
End Class
