Imports els4
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

<ComClass(ELS_Client.ClassId, ELS_Client.InterfaceId, ELS_Client.EventsId)> _
Public Class ELS_Client
    ' These GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "D8CB934E-B2C8-4576-8F7A-90D75E03321F"
    Public Const InterfaceId As String = "28418EFC-2D6C-4248-A4B5-687BB24863A5"
    Public Const EventsId As String = "56005E45-2A86-4114-BCA3-77991A4817E1"

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters.
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Returns False and leaves ELS4App unset when MainInit fails, because Exit Function returns
    ''' the Boolean default.
    ''' </summary>
    Public Function SetELS4AppObject(ByVal ELS4AppObject As ClientFunctions45) As Boolean
        'Sets App. Object to Global var ELS4App
        'PRE: Valid App Object
        'POST: ELS4App is set and initialized
        'PARAM: ELS4AppObject as ELS4.ClientFunctions
        'Returns : True

        If MainInit() = False Then Exit Function


        ELS4App = ELS4AppObject

        client = New clientF
        client.Show()

        ' Read after Show so the stored handle belongs to the window being displayed; ClientHandle
        ' returns this value.
        clntHandle = client.Handle
        Return True

    End Function

    Public ReadOnly Property ClientHandle() As System.IntPtr
        Get
            Return clntHandle
        End Get

    End Property

End Class
