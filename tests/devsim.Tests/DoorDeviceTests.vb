Imports System.Net
Imports System.Net.Sockets
Imports skwsock4

''' <summary>
''' dalbevio as 001 drives a door device (ACM, type 32 hex) over TCP, against the device stand-in
''' (stubs/devsim) started here on a free port of 127.0.0.1.
''' </summary>
Public Class DoorDeviceTests
    Implements IDisposable

    Private Const Typ As Byte = &H32
    Private Const SNr As Integer = &H12AB
    Private ReadOnly Sim As Process
    Private ReadOnly Port As Integer

    Public Sub New()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim dir As String = IO.Path.GetDirectoryName(New Uri(GetType(DoorDeviceTests).Assembly.CodeBase).LocalPath)
        Dim psi As New ProcessStartInfo("mono", """" & IO.Path.Combine(dir, "devsim.exe") & """ /dev=32000012AB /tcp=" & Port & " /thk=0 /udp=0")
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Sim = Process.Start(psi)
        Assert.Equal("ready", Sim.StandardOutput.ReadLine())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Sim.StandardInput.WriteLine("quit")
        If Not Sim.WaitForExit(5000) Then Sim.Kill()
    End Sub

    ''' <summary>Sends a console line and returns what devsim prints up to its "ok".</summary>
    Private Function Console(ByVal line As String) As List(Of String)
        Dim r As New List(Of String)
        Sim.StandardInput.WriteLine(line)
        Do
            Dim s As String = Sim.StandardOutput.ReadLine()
            If s Is Nothing OrElse s = "ok" Then Exit Do
            r.Add(s)
        Loop
        Return r
    End Function

    Private Function Connect() As dalvobex.dalbevio
        Dim sock As New xsock
        sock.Settings = "127.0.0.1"
        sock.CommPort = Port
        Dim d As New dalvobex.dalbevio
        d.SockObject = sock
        Return d
    End Function

    ''' <summary>As 001's DC.Send_DalbeVioX sends with DataRequest 0: short request, then data.</summary>
    Private Shared Function Send(ByVal d As dalvobex.dalbevio, ByVal cmd As String, ByVal block As Integer, ByRef retinfo As String) As Integer
        retinfo = ""
        Return d.Send_Command(Typ, SNr, cmd, block, 500, 2000, 0, True, True, False, True, False, retinfo)
    End Function

    <Fact>
    Public Sub WriteTimeZone_ThenReadClock()
        Dim d As dalvobex.dalbevio = Connect()
        Dim zone(7, 3, 4) As Byte
        zone(1, 1, 1) = 8 : zone(1, 1, 2) = 0 : zone(1, 1, 3) = 17 : zone(1, 1, 4) = 30
        d.ZZoneCount = 1
        d.Set_ZZoneBuf7(1, 0, zone)
        Dim retinfo As String = ""

        ' -4: the device acknowledged without data, which 001 counts as done
        Assert.Equal(-4, Send(d, "L", 1, retinfo))
        Dim kept As List(Of String) = Console("show")
        Assert.Contains("zone 1 01" & "0800111E" & New String("F"c, 16) & New String("F"c, 6 * 24), kept)

        Dim t As DateTime = Now
        Assert.Equal(0, Send(d, "E", -1, retinfo))
        Dim expected As String = CStr((t.DayOfWeek + 6) Mod 7) & " " & Right(" " & t.Day, 2) & "." & t.ToString("MM") & "." & t.ToString("yyyy") & " "
        Assert.StartsWith(expected, retinfo)
        Dim tm As DateTime = DateTime.ParseExact(Trim(Mid(retinfo, Len(expected) + 1, 8)), "H:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Assert.InRange(Math.Abs((tm.TimeOfDay - t.TimeOfDay).TotalSeconds), 0, 30)
    End Sub

    <Fact>
    Public Sub ReadEvents_AfterOneCardPresented()
        Dim d As dalvobex.dalbevio = Connect()
        Dim retinfo As String = ""
        Console("card 0A12345678")

        Assert.Equal(0, Send(d, "V", -1, retinfo))
        Assert.Equal(10, Len(retinfo))
        Dim e() As Byte = retinfo.Select(Function(c) CByte(Asc(c))).ToArray()
        Assert.Equal(128, CInt(e(0)))
        Assert.Equal(Now.Day, e(1) \ 8)
        Assert.Equal(New Byte() {&HA, &H12, &H34, &H56, &H78}, e.Skip(5).ToArray())

        ' read once: the next read has nothing
        Assert.Equal(-4, Send(d, "V", -1, retinfo))
    End Sub

End Class
