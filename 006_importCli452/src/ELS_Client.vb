<ComClass(ELS_Client.ClassId, ELS_Client.InterfaceId, ELS_Client.EventsId)>
Public Class ELS_Client
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "EE05BAFB-78C7-4407-BD79-AFC8ABCBBE7F"
    Public Const InterfaceId As String = "367575B0-FF72-4068-A668-73A24766A42E"
    Public Const EventsId As String = "28A7441B-8CBC-4486-B308-7B356C4C3A7A"
#End Region


    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
    End Sub


    Public Function SetELS4AppObject(ByVal ELS4AppObject As els4.ClientFunctions45) As Boolean
        ' If startup checks fail, return False before storing the app object or opening a window,
        ' so a failed call changes nothing.
        If Not MainInit() Then
            Return False
        End If
        ELS4App = ELS4AppObject
        client = New clientF()
        client.Show()
        ' The handle is taken after Show, so ClientHandle gives the host the open window to embed
        ' or control.
        clntHandle = client.Handle
        Return True
    End Function

    Public ReadOnly Property ClientHandle() As IntPtr
        Get
            ClientHandle = clntHandle
        End Get
    End Property

End Class
