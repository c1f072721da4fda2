' Stand-in for skwsock4.xsock, the maker's TCP/UDP client driven the MSComm way (Settings = host,
' CommPort = port, PortOpen = connect/close, InBufferCount, xInput, Output: polled, no events),
' over System.Net.Sockets. The *_V40 protocols are the same IPv4 sockets. As with MSComm, PortOpen
' reads False once a TCP connection is lost (a send or receive failed), and True connects anew.
' With UDP, Output sends a datagram to Settings:CommPort and xInput takes every datagram that came
' to the local port.
' Strings carry one byte per character: a byte is read as Chr(b) (the code page of VB's Chr and
' Asc), a character is sent as its code when below 256, else as Asc(c).
Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Sockets

Namespace skwsock4

    Public Class xsock

        Public Enum ProtocolEnum
            TCP = 0
            UDP = 1
            TCP_V40 = 2
            UDP_V40 = 3
        End Enum

        Private Sock As Socket
        Private Remote As IPEndPoint
        Private _Settings As String = ""
        Private _CommPort As Integer
        Private _ReceiveTimeout As Integer

        Public Property xProtocol As ProtocolEnum = ProtocolEnum.TCP
        ''' <summary>Local address to send from ("" = any).</summary>
        Public Property LocalHostIP2 As String = ""
        ''' <summary>Seconds to wait for a TCP connection.</summary>
        Public Property ConnectTimeout As Integer = 20

        ''' <summary>Remote host (name or IP).</summary>
        Public Property Settings() As String
            Get
                Return _Settings
            End Get
            Set(ByVal Value As String)
                _Settings = Value
            End Set
        End Property

        ''' <summary>Remote port.</summary>
        Public Property CommPort() As Integer
            Get
                Return _CommPort
            End Get
            Set(ByVal Value As Integer)
                _CommPort = Value
            End Set
        End Property

        ''' <summary>Seconds a blocking receive may wait.</summary>
        Public Property ReceiveTimeout() As Integer
            Get
                Return _ReceiveTimeout
            End Get
            Set(ByVal Value As Integer)
                _ReceiveTimeout = Value
                If Sock IsNot Nothing Then Sock.ReceiveTimeout = Value * 1000
            End Set
        End Property

        Private ReadOnly Property IsUdp() As Boolean
            Get
                Return xProtocol = ProtocolEnum.UDP OrElse xProtocol = ProtocolEnum.UDP_V40
            End Get
        End Property

        Public Property PortOpen() As Boolean
            Get
                Return Sock IsNot Nothing AndAlso (IsUdp OrElse Sock.Connected)
            End Get
            Set(ByVal Value As Boolean)
                If Not Value Then
                    If Sock IsNot Nothing Then
                        Try
                            If Sock.Connected AndAlso Not IsUdp Then Sock.Shutdown(SocketShutdown.Both)
                        Catch ex As SocketException
                        End Try
                        Sock.Close()
                        Sock = Nothing
                    End If
                    Exit Property
                End If
                If PortOpen Then Throw New InvalidOperationException("Port already open")
                If Sock IsNot Nothing Then PortOpen = False
                Dim ep As New IPEndPoint(HostAddress(_Settings), _CommPort)
                Dim s As Socket
                If IsUdp Then
                    s = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                    s.EnableBroadcast = True
                Else
                    s = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                End If
                Try
                    If LocalHostIP2 <> "" Then
                        s.Bind(New IPEndPoint(IPAddress.Parse(LocalHostIP2), 0))
                    ElseIf IsUdp Then
                        s.Bind(New IPEndPoint(IPAddress.Any, 0))
                    End If
                    If Not IsUdp Then
                        Dim ar As IAsyncResult = s.BeginConnect(ep, Nothing, Nothing)
                        If Not ar.AsyncWaitHandle.WaitOne(Math.Max(1, ConnectTimeout) * 1000) Then
                            Throw New SocketException(10060)
                        End If
                        s.EndConnect(ar)
                        s.NoDelay = True
                    End If
                    s.ReceiveTimeout = _ReceiveTimeout * 1000
                Catch
                    s.Close()
                    Throw
                End Try
                Sock = s
                Remote = ep
            End Set
        End Property

        Private Shared Function HostAddress(ByVal host As String) As IPAddress
            Dim a As IPAddress = Nothing
            If IPAddress.TryParse(host.Trim(), a) Then Return a
            For Each a In Dns.GetHostAddresses(host.Trim())
                If a.AddressFamily = AddressFamily.InterNetwork Then Return a
            Next
            Throw New SocketException(11001)
        End Function

        ''' <summary>Bytes received and not yet read.</summary>
        Public ReadOnly Property InBufferCount() As Integer
            Get
                If Sock Is Nothing Then Return 0
                Return Sock.Available
            End Get
        End Property

        ''' <summary>Takes every byte received so far.</summary>
        Public ReadOnly Property xInput() As String
            Get
                If Sock Is Nothing Then Throw New InvalidOperationException("Port not open")
                Dim sb As New System.Text.StringBuilder
                Do While Sock.Available > 0
                    Dim b(Sock.Available - 1) As Byte
                    Dim n As Integer = Sock.Receive(b)
                    For i As Integer = 0 To n - 1
                        sb.Append(Chr(b(i)))
                    Next
                Loop
                Return sb.ToString()
            End Get
        End Property

        Public WriteOnly Property Output() As String
            Set(ByVal Value As String)
                If Sock Is Nothing Then Throw New InvalidOperationException("Port not open")
                Dim b(Value.Length - 1) As Byte
                For i As Integer = 0 To Value.Length - 1
                    b(i) = ByteOf(Value(i))
                Next
                If IsUdp Then Sock.SendTo(b, Remote) Else Sock.Send(b)
            End Set
        End Property

        Private Shared Function ByteOf(ByVal c As Char) As Byte
            If AscW(c) < 256 Then Return CByte(AscW(c))
            Return CByte(Asc(c) And &HFF)
        End Function

    End Class

End Namespace
