Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports dalvobex.FUNCTIONS.clsAESub

' Starts ralvavel.exe as its start command does (mono ralvavel.exe /MIN, in a folder of its own
' beside elbemex.ini and a device list psrv-dx1.dat), then sends device telegrams over TCP.
Public Class PortServerTests

    Const PORT As Integer = 9601            ' PortNr of the shipped elbemex.ini
    Const DEV_KEY As String = "K3y-of-dev-0032!"

    ' The address the listener takes with the shipped elbemex.ini's empty IPAddress: the machine's
    ' first IPv4 address (pservtcpF.StartListener).
    Private Shared Function ListenerIP() As String
        For Each a As IPAddress In Dns.GetHostEntry("").AddressList
            If a.AddressFamily = AddressFamily.InterNetwork Then Return a.ToString
        Next
        Return ""
    End Function

    Private Shared Function Field(ByVal tag As Byte, ByVal text As String) As Byte()
        Dim b(15) As Byte
        b(0) = tag
        For i As Integer = 1 To Math.Min(Len(text), 15)
            b(i) = CByte(Asc(Mid(text, i, 1)))
        Next
        Return b
    End Function

    ' One record of psrv-dx<n>.dat as elbemex writes it: seven 16-byte fields, each encrypted
    ' with ELS2Key (active: AkStatus, portServer: a device sending to the port server, elbemex's
    ' IsUdp2Device); an empty ip gives the all-zero record that ends the list.
    Friend Shared Function DxRecord(ByVal typ As Byte, ByVal snr As Integer, ByVal ip As String, Optional ByVal active As Byte = 1, Optional ByVal portServer As Byte = 1) As Byte()
        Dim aes As New AES128
        Dim f(6)() As Byte
        For i As Integer = 0 To 6
            f(i) = New Byte(15) {}
        Next
        If ip <> "" Then
            f(0) = New Byte() {1, typ, CByte((snr >> 24) And 255), CByte((snr >> 16) And 255), CByte((snr >> 8) And 255), CByte(snr And 255), active, portServer, 0, 0, 0, 0, 0, 0, 0, 0}
            f(1) = Field(2, ip)
            f(2) = Field(3, "Tuer Test")
            f(3) = Field(4, "")
            f(4) = Field(5, "")
            f(5) = Field(6, "")
            f(6) = Field(0, "")
            For i As Integer = 0 To 15
                f(6)(i) = CByte(Asc(Mid(DEV_KEY, i + 1, 1)))
            Next
        End If
        Dim rec As New List(Of Byte)
        For i As Integer = 0 To 6
            aes.Encrypt4(f(i), AES128.ELS2Key, 10)
            rec.AddRange(f(i))
        Next
        Return rec.ToArray()
    End Function

    ' A single-alarm telegram (identifier 2): one block, header 0x17, type, serial, alarm number.
    Private Shared Function Telegram(ByVal typ As Byte, ByVal snr As Integer, ByVal a1 As Byte, ByVal a2 As Byte) As Byte()
        Dim blk() As Byte = {&H17, typ, CByte((snr >> 24) And 255), CByte((snr >> 16) And 255), CByte((snr >> 8) And 255), CByte(snr And 255), a1, a2, 0, 0, 0, 0, 0, 0, 0, 0}
        Call New AES128().Encrypt4(blk, DEV_KEY, 10)
        Dim t As New List(Of Byte) From {2}
        t.AddRange(blk)
        Return t.ToArray()
    End Function

    Private Shared Function SendTelegram(ByVal ip As String, ByVal data() As Byte) As Integer
        ' sent from the listed address itself (on 127.0.1.1 the kernel would pick 127.0.0.1)
        Using c As New TcpClient(New IPEndPoint(IPAddress.Parse(ip), 0))
            c.Connect(ip, PORT)
            Dim s As NetworkStream = c.GetStream()
            s.ReadTimeout = 10000
            s.Write(data, 0, data.Length)
            Return s.ReadByte()
        End Using
    End Function

    ' A folder of its own with the port server's files and the shipped elbemex.ini (line 1).
    Private Shared Function PortServerFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "ralvavel-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        For Each f As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            Dim n As String = Path.GetFileName(f)
            If n.EndsWith(".dll") OrElse n.StartsWith("ralvavel.") OrElse n = "elbemex.ini" Then File.Copy(f, Path.Combine(dir, n))
        Next
        Return dir
    End Function

    ' ralvavel.exe started in dir as the line server starts it (mono ralvavel.exe /MIN).
    Private Shared Function StartPortServer(ByVal dir As String) As Process
        Dim psi As New ProcessStartInfo("mono", "ralvavel.exe /MIN")
        psi.WorkingDirectory = dir
        psi.UseShellExecute = False
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(psi)
    End Function

    Private Shared Sub WaitForListener(ByVal ip As String, Optional ByVal port As Integer = PORT)
        Dim up As Boolean
        For i As Integer = 1 To 120
            Try
                Using c As New TcpClient()
                    c.Connect(ip, port)
                End Using
                up = True
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(250)
            End Try
        Next
        Assert.True(up, "ralvavel does not listen on " & ip & ":" & port)
        Threading.Thread.Sleep(500)
    End Sub

    <Fact>
    Public Sub ListedDeviceIsQueuedAndAnsweredUnlistedDeviceRefused()
        Dim dir As String = PortServerFolder()
        ' with its log file, where the window's lines go too
        File.WriteAllText(Path.Combine(dir, "elbemex.ini"), File.ReadAllText(Path.Combine(dir, "elbemex.ini")).Replace("WriteLogFile=0", "WriteLogFile=1"))
        Dim ip As String = ListenerIP()
        Dim dx As New List(Of Byte)
        dx.AddRange(DxRecord(&H32, &H1234, ip))
        dx.AddRange(DxRecord(0, 0, ""))
        File.WriteAllBytes(Path.Combine(dir, "psrv-dx1.dat"), dx.ToArray())

        Dim p As Process = StartPortServer(dir)
        Try
            WaitForListener(ip)

            Assert.Equal(0, SendTelegram(ip, Telegram(&H32, &H1234, &H12, &H34)))

            ' the event: the record at ptrIN (record 64001) of psrv-ev1.dat: type, serial, record,
            ' alarm number, identifier
            Dim ev(15) As Byte
            Using fs As New FileStream(Path.Combine(dir, "psrv-ev1.dat"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Assert.Equal(64002L * 16, fs.Length)
                Dim ptr(15) As Byte
                fs.Seek(64000L * 16, SeekOrigin.Begin)
                fs.Read(ptr, 0, 16)
                Assert.Equal(1.0, BitConverter.ToDouble(ptr, 4))     ' count
                fs.Seek((BitConverter.ToInt32(ptr, 0) - 1) * 16L, SeekOrigin.Begin)
                fs.Read(ev, 0, 16)
            End Using
            Assert.Equal(New Byte() {&H32, 0, 0, &H12, &H34}, ev.Take(5).ToArray())
            Assert.Equal(2, ev(5))
            Assert.Equal(New Byte() {&H12, &H34, 2}, ev.Skip(13).ToArray())

            ' a device that is not in the list (other serial) is refused: 104 Invalid Device SNr
            Threading.Thread.Sleep(1000)
            Assert.Equal(104, SendTelegram(ip, Telegram(&H32, &H9999, &H12, &H35)))
            ' another device type from the listed address: 102, logged as an invalid type
            Threading.Thread.Sleep(1000)
            Assert.Equal(102, SendTelegram(ip, Telegram(&H34, &H1234, &H12, &H36)))
            Dim d As String = DateString
            Dim log As String = File.ReadAllText(Path.Combine(dir, "AlviVia-Log-" & Mid(d, 7, 4), Mid(d, 1, 2), Mid(d, 4, 2) & ".TXT"))
            Assert.Contains("(Fehler: Ungültige Geräte-Seriennummer: 32.00009999)", log)
            Assert.Contains("(Fehler: Ungültiger Gerätetyp: 34.00001234)", log)
        Finally
            If Not p.HasExited Then p.Kill()
            p.WaitForExit(5000)
            Try
                Directory.Delete(dir, True)
            Catch ex As IOException
            End Try
        End Try
    End Sub

    ' One port server a line: beside line 12's, line 1's starts (its window "ELS4 PSRV1" was found
    ' in "ELS4 PSRV12", so it ended at once); a second start of line 1's and a start where the line
    ' server's elbemex.ini is missing end in MainInit and open no window (MainInit returned True for
    ' every refusal after ralvavel.lg was loaded, so each opened a window of its own, the second as
    ' "RALVAVEL-MAIN" on port 0, and went on working the line's event buffer).
    <Fact>
    Public Sub PortServerStartsOncePerLine()
        Dim l12 As String = PortServerFolder()
        Dim dir As String = PortServerFolder()
        Dim lone As String = PortServerFolder()
        File.WriteAllText(Path.Combine(l12, "elbemex.ini"), File.ReadAllText(Path.Combine(l12, "elbemex.ini")).Replace("LineNr=1", "LineNr=12").Replace("PortNr=9601", "PortNr=9612"))
        File.WriteAllBytes(Path.Combine(l12, "psrv-dx12.dat"), New Byte() {})
        File.WriteAllBytes(Path.Combine(dir, "psrv-dx1.dat"), New Byte() {})
        File.Delete(Path.Combine(lone, "elbemex.ini"))
        Dim procs As New List(Of Process) From {StartPortServer(l12)}
        Try
            WaitForListener(ListenerIP(), 9612)
            procs.Add(StartPortServer(dir))
            WaitForListener(ListenerIP())
            ' its window up, as the next start looks for it
            Dim find As Reflection.MethodInfo = Reflection.Assembly.Load("ralvavel").GetType("ralvavel.PSRVTCP1").GetMethod("FindWindowByEnum")
            For i As Integer = 1 To 40
                If CBool(find.Invoke(Nothing, {"ELS4 PSRV1", 0, False})) Then Exit For
                Threading.Thread.Sleep(250)
            Next
            procs.Add(StartPortServer(dir))
            Assert.True(procs(2).WaitForExit(30000), "a second port server of line 1 runs")
            procs.Add(StartPortServer(lone))
            Assert.True(procs(3).WaitForExit(30000), "a port server without elbemex.ini runs")
            Assert.False(procs(0).HasExited Or procs(1).HasExited)
        Finally
            For Each q As Process In procs
                If Not q.HasExited Then q.Kill()
                q.WaitForExit(5000)
            Next
            For Each d As String In New String() {l12, dir, lone}
                Try
                    Directory.Delete(d, True)
                Catch ex As IOException
                End Try
            Next
        End Try
    End Sub

End Class
