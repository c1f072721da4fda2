' Stand-in for skwsock4.winsock, the maker's MSWinsock-style UDP socket (Bind, SendData, GetData,
' xClose; events DataArrival(bytesTotal) and xError(Number, Description, Source)), over
' System.Net.Sockets. A receive thread takes the datagrams; the events are raised on the thread
' that created the object (its SynchronizationContext, the form's UI thread), else on the receive
' thread.
' A datagram arriving sets RemoteHostIP and RemotePort to its sender, as MSWinsock does.
' Strings carry one byte per character: a byte is read as Chr(b) (the code page of VB's Chr and
' Asc), a character is sent as its code when below 256, else as Asc(c).
Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Sockets
Imports System.Net.NetworkInformation
Imports System.Threading

Namespace skwsock4

    Public Class winsock

        Public Event DataArrival(ByVal bytesTotal As Integer)
        Public Event xError(ByVal Number As Integer, ByVal Description As String, ByVal Source As String)

        Private Sock As Socket
        Private Context As SynchronizationContext
        Private Received As String = ""
        Private _RemoteHostIP As String = ""

        Public Property Protocol As ProtocolType = ProtocolType.Udp
        Public Property RemoteHost As String = ""
        Public Property RemotePort As Integer
        Public Property LocalPort As Integer

        Public Sub New()
            Context = SynchronizationContext.Current
        End Sub

        ''' <summary>Sender of the last datagram.</summary>
        Public ReadOnly Property RemoteHostIP() As String
            Get
                Return _RemoteHostIP
            End Get
        End Property

        ''' <summary>The IPv4 address of this machine (the first interface that is up, not loopback).</summary>
        Public ReadOnly Property LocalIP() As String
            Get
                For Each ni As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                    If ni.OperationalStatus = OperationalStatus.Up AndAlso ni.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then
                        For Each ua As UnicastIPAddressInformation In ni.GetIPProperties().UnicastAddresses
                            If ua.Address.AddressFamily = AddressFamily.InterNetwork AndAlso Not IPAddress.IsLoopback(ua.Address) Then Return ua.Address.ToString()
                        Next
                    End If
                Next
                Return "127.0.0.1"
            End Get
        End Property

        ''' <summary>Opens the socket on LocalPort (0 = any) and LocalIP ("" = any) and starts receiving.</summary>
        Public Sub Bind(Optional ByVal LocalPort As Integer = 0, Optional ByVal LocalIP As String = "")
            If Sock IsNot Nothing Then xClose()
            If Context Is Nothing Then Context = SynchronizationContext.Current
            Dim s As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            s.EnableBroadcast = True
            s.Bind(New IPEndPoint(If(LocalIP = "", IPAddress.Any, IPAddress.Parse(LocalIP)), LocalPort))
            Me.LocalPort = CType(s.LocalEndPoint, IPEndPoint).Port
            Sock = s
            Dim t As New Thread(AddressOf ReceiveLoop)
            t.IsBackground = True
            t.Start(s)
        End Sub

        Private Sub ReceiveLoop(ByVal o As Object)
            Dim s As Socket = CType(o, Socket)
            Dim buf(65535) As Byte
            Do
                Dim from As EndPoint = New IPEndPoint(IPAddress.Any, 0)
                Dim n As Integer
                Try
                    n = s.ReceiveFrom(buf, from)
                Catch ex As ObjectDisposedException
                    Exit Do
                Catch ex As SocketException
                    If s IsNot Sock Then Exit Do
                    Raise(Sub() RaiseEvent xError(ex.ErrorCode, ex.Message, "winsock"))
                    Continue Do
                End Try
                Dim sb As New System.Text.StringBuilder(n)
                For i As Integer = 0 To n - 1
                    sb.Append(Chr(buf(i)))
                Next
                Dim data As String = sb.ToString()
                Dim ep As IPEndPoint = CType(from, IPEndPoint)
                Raise(Sub()
                          If s IsNot Sock Then Exit Sub
                          Received = data
                          _RemoteHostIP = ep.Address.ToString()
                          RemotePort = ep.Port
                          RaiseEvent DataArrival(data.Length)
                      End Sub)
            Loop
        End Sub

        Private Sub Raise(ByVal a As Action)
            If Context Is Nothing Then
                a()
            Else
                Context.Post(Sub(x) a(), Nothing)
            End If
        End Sub

        ''' <summary>The datagram of the current DataArrival.</summary>
        Public Sub GetData(ByRef data As String)
            data = Received
            Received = ""
        End Sub

        ''' <summary>Sends a datagram to RemoteHost:RemotePort (binding first if not bound). The
        ''' broadcast address the callers name (255.255.255.255) goes to the address of the setting
        ''' SKWSOCK4_BROADCAST (environment) when that is set; the tests set 127.0.0.1.</summary>
        Public Sub SendData(ByVal data As String)
            If Sock Is Nothing Then Bind(LocalPort, "")
            Dim b(data.Length - 1) As Byte
            For i As Integer = 0 To data.Length - 1
                b(i) = ByteOf(data(i))
            Next
            Dim a As IPAddress = Nothing
            Dim bc As String = Environment.GetEnvironmentVariable("SKWSOCK4_BROADCAST")
            If RemoteHost = "255.255.255.255" AndAlso bc <> "" Then
                a = IPAddress.Parse(bc)
            ElseIf Not IPAddress.TryParse(RemoteHost, a) Then
                a = Array.Find(Dns.GetHostAddresses(RemoteHost), Function(x) x.AddressFamily = AddressFamily.InterNetwork)
            End If
            Sock.SendTo(b, New IPEndPoint(a, RemotePort))
        End Sub

        Public Sub xClose()
            Dim s As Socket = Sock
            Sock = Nothing
            If s IsNot Nothing Then s.Close()
        End Sub

        Private Shared Function ByteOf(ByVal c As Char) As Byte
            If AscW(c) < 256 Then Return CByte(AscW(c))
            Return CByte(Asc(c) And &HFF)
        End Function

    End Class

End Namespace
