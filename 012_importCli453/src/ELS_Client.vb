''' <summary>
''' Exposes to COM a setup call that runs MainInit, stores the given ELS4 object, then shows a
''' clientF form whose window handle ClientHandle returns, so read ClientHandle only after
''' SetELS4AppObject returns True.
''' </summary>
<ComClass(ELS_Client.ClassId, ELS_Client.InterfaceId, ELS_Client.EventsId)>
Public Class ELS_Client
    Public Const ClassId As String = "37D704C2-F685-4238-8372-DA791E9CB663"
    Public Const InterfaceId As String = "DA806257-82FC-4572-87D3-765A38534470"
    Public Const EventsId As String = "1D1B43A7-3376-4183-B353-477CA581A879"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function SetELS4AppObject(ByVal ELS4AppObject As els4.ClientFunctions45) As Boolean

        ' If initialisation fails, nothing is stored and no form is shown.
        If Not MainInit() Then
            Return False
        End If
        ELS4App = ELS4AppObject

        client = New clientF
        client.Show()
        clntHandle = client.Handle

        Return True
    End Function

    Public ReadOnly Property ClientHandle As IntPtr
        Get
            Return clntHandle
        End Get
    End Property

End Class
