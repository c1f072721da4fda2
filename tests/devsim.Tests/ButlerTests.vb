Imports System.Net
Imports System.Net.Sockets
Imports skwsock4

''' <summary>
''' dalbevio as 001's device dialog drives a Butler (type 16 hex) over TCP, against the device
''' stand-in (stubs/devsim): BI frames of six bytes, no short request.
''' </summary>
Public Class ButlerTests
    Implements IDisposable

    Private ReadOnly Sim As Process
    Private ReadOnly Port As Integer

    Public Sub New()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim dir As String = IO.Path.GetDirectoryName(New Uri(GetType(ButlerTests).Assembly.CodeBase).LocalPath)
        Dim psi As New ProcessStartInfo("mono", """" & IO.Path.Combine(dir, "devsim.exe") & """ /dev=16000012AB /tcp=" & Port & " /thk=0 /udp=0")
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

    <Fact>
    Public Sub ReadClockAndVersion()
        Dim sock As New xsock
        sock.Settings = "127.0.0.1"
        sock.CommPort = Port
        Dim d As New dalvobex.dalbevio
        d.SockObject = sock
        Dim retinfo As String = ""
        Dim t As DateTime = Now
        ' as 001's DC.Send_DalbeVioX sends with DataRequest 0
        Assert.Equal(0, d.Send_Command(&H16, &H12AB, "E", -1, 500, 2000, 0, True, True, False, True, False, retinfo))
        Assert.StartsWith(CStr((t.DayOfWeek + 6) Mod 7) & " " & Right(" " & t.Day, 2) & "." & t.ToString("MM.yyyy") & " ", retinfo)
        Assert.Equal(0, d.Send_Command(&H16, &H12AB, "Q", -1, 500, 2000, 0, True, True, False, True, False, retinfo))
        Assert.StartsWith("V1.6 - ", retinfo)
    End Sub

End Class
