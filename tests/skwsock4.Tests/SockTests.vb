Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class SockTests

    ' dalbevio (007) drives a TCP device the MSComm way: PortOpen, Output, poll InBufferCount, xInput.
    <Fact>
    Public Sub XsockTcpRoundTrip()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim echo As New Thread(Sub()
                                   Using c As TcpClient = l.AcceptTcpClient()
                                       Dim s As NetworkStream = c.GetStream()
                                       Dim b(255) As Byte
                                       Dim n As Integer = s.Read(b, 0, b.Length)
                                       s.Write(b, 0, n)
                                       Thread.Sleep(200)
                                   End Using
                               End Sub)
        echo.Start()
        Dim x As New skwsock4.xsock
        x.xProtocol = skwsock4.xsock.ProtocolEnum.TCP
        x.ConnectTimeout = 5
        x.Settings = "127.0.0.1"
        x.CommPort = CType(l.LocalEndpoint, IPEndPoint).Port
        x.PortOpen = True
        Assert.True(x.PortOpen)
        ' a frame as the callers build it: Chr of every byte, 0x80..0x9F included
        Dim frame As String = Chr(2) & Chr(&H80) & Chr(&H9F) & Chr(&HFF) & Chr(0) & Chr(3)
        x.Output = frame
        Dim t As Date = Now.AddSeconds(5)
        Do While x.InBufferCount < frame.Length AndAlso Now < t
            Thread.Sleep(10)
        Loop
        Dim got As String = x.xInput
        Assert.Equal(frame, got)
        Assert.Equal(&H80, Asc(got(1)))
        x.PortOpen = False
        Assert.False(x.PortOpen)
        echo.Join()
        l.Stop()
    End Sub

    ' The callers open under On Error and report Err.Number/Description when nobody listens.
    <Fact>
    Public Sub XsockOpenFailsWhenNobodyListens()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim x As New skwsock4.xsock
        x.Settings = "127.0.0.1"
        x.CommPort = port
        x.ConnectTimeout = 5
        Assert.ThrowsAny(Of SocketException)(Sub() x.PortOpen = True)
        Assert.False(x.PortOpen)
    End Sub

    ' 010 broadcasts with SendData and takes the answers in DataArrival (GetData, RemoteHostIP, RemotePort).
    <Fact>
    Public Sub WinsockDataArrivalGivesDatagramAndSender()
        Dim a As New skwsock4.winsock, b As New skwsock4.winsock
        Dim got As String = Nothing, from As String = Nothing, fromPort As Integer
        Dim done As New ManualResetEvent(False)
        AddHandler b.DataArrival, Sub(n As Integer)
                                      b.GetData(got)
                                      from = b.RemoteHostIP
                                      fromPort = b.RemotePort
                                      done.Set()
                                  End Sub
        b.Bind(0, "127.0.0.1")
        a.Bind(0, "127.0.0.1")
        a.RemoteHost = "127.0.0.1"
        a.RemotePort = b.LocalPort
        a.SendData("D" & Chr(&H80) & Chr(0))
        Assert.True(done.WaitOne(5000))
        Assert.Equal("D" & Chr(&H80) & Chr(0), got)
        Assert.Equal("127.0.0.1", from)
        Assert.Equal(a.LocalPort, fromPort)
        a.xClose()
        b.xClose()
    End Sub

End Class
