''' <summary>
''' The plug-in's start and its globals, which ELS_Client sets when els4 starts it. The import
''' clients 452 and 453 link this file, so each plug-in has its own copy.
''' </summary>
Module IMPORTCLI

    Public ELS4App As els4.ClientFunctions45
    Public client As clientF
    Public clntHandle As IntPtr

    ''' <summary>
    ''' The plug-in's start checks: one window per plug-in, so a start while its window is still
    ''' open fails before anything changes (els4 keeps its slot busy the same way).
    ''' </summary>
    Public Function MainInit() As Boolean
        If client IsNot Nothing AndAlso Not client.IsDisposed Then Return False
        Return True
    End Function

End Module
