Imports skwcomm4

''' <summary>
''' A handheld transfer as 001's handheldF makes it through dalbevio (the cards for a device,
''' addressed through the handheld), on the serial port, against the
''' device stand-in playing a handheld of type 04 on a pseudo-terminal. The port is found as
''' skwcomm4 finds it: COMn in [Settings] of the els4.ini beside the program, here the test's.
''' </summary>
<Collection("els4.ini beside the tests")>
Public Class HandheldTests

    <Fact>
    Public Sub Transfer_WritesACardIntoTheHandheld()
        Dim dir As String = IO.Path.GetDirectoryName(New Uri(GetType(HandheldTests).Assembly.CodeBase).LocalPath)
        Dim psi As New ProcessStartInfo("mono", """" & IO.Path.Combine(dir, "devsim.exe") & """ /dev=04000000AB /tcp=0 /thk=0 /udp=0 /pty")
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Dim sim As Process = Process.Start(psi)
        Try
            Dim pty As String = sim.StandardOutput.ReadLine()
            Assert.StartsWith("pty /dev/", pty)
            Assert.Equal("ready", sim.StandardOutput.ReadLine())
            IO.File.WriteAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "els4.ini"), "[Settings]" & vbCrLf & "COM8=" & Mid(pty, 5) & vbCrLf)
            Dim comm As New xcomm
            comm.CommPort = 8
            Dim d As New dalvobex.dalbevio
            d.CommObject = comm
            d.Set_HandheldDevice(4, &HAB)
            Dim retinfo As String = ""
            d.DeviceCount = 1
            d.KeyCount = 1
            d.KeyDevice = 1
            d.Set_DevKeyCntBuf(1, 1)
            d.Set_KeyBuf(1, 1, &HA, &H12345678, 1)
            d.Set_KeyBuf_OEM(1, 1, 0, Today.ToOADate(), Today.AddYears(1).ToOADate(), 0, 0)
            ' the handheld's version, which 001's progdevF wants 2.8 or newer
            Assert.Equal(0, d.Send_Command(4, &HAB, "Q", -1, 500, 2000, 0, True, True, True, False, False, retinfo))
            Assert.StartsWith("V4.4 - ", retinfo)
            ' as DC.Send_DalbeVioX sends with DataRequest 0 on a serial port
            Assert.Equal(-4, d.Send_Command(&H32, &H12AB, "F", 1, 500, 2000, 0, True, True, True, False, False, retinfo))
            ' a card for a door of type 12 as handheldF sends it: transponder and zone, 6 bytes
            d.Set_KeyBuf(1, 1, 1, &H4D000101, 2)
            Assert.Equal(-4, d.Send_Command(&H12, &H4D0000B3, "F", 1, 500, 2000, 0, True, True, True, False, False, retinfo))

            sim.StandardInput.WriteLine("show")
            Dim kept As New List(Of String)
            Do
                Dim s As String = sim.StandardOutput.ReadLine()
                If s Is Nothing OrElse s = "ok" Then Exit Do
                kept.Add(s)
            Loop
            ' the handheld holds the card for the device it is to carry it to
            Assert.Contains(kept, Function(s) s.StartsWith("cards 32000012AB0A12345678"))
            Assert.Contains("cards 124D0000B3014D00010102", kept)
            comm.PortOpen = False
        Finally
            sim.StandardInput.WriteLine("quit")
            If Not sim.WaitForExit(5000) Then sim.Kill()
        End Try
    End Sub

End Class
