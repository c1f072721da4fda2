Imports skwcomm4

''' <summary>
''' A modem dial-in as dalbevio makes it (connect "&amp;", the device's commands, disconnect "%"),
''' on the serial port, against the device stand-in playing a modem on a pseudo-terminal with an
''' ACM door device (type 32 hex) behind it. The port is found as skwcomm4 finds it: COMn in
''' [Settings] of the els4.ini beside the program, here the test's.
''' </summary>
<Collection("els4.ini beside the tests")>
Public Class ModemTests

    <Fact>
    Public Sub DialIn_WritesData_ReadsEvents_HangsUp()
        Dim dir As String = IO.Path.GetDirectoryName(New Uri(GetType(ModemTests).Assembly.CodeBase).LocalPath)
        Dim psi As New ProcessStartInfo("mono", """" & IO.Path.Combine(dir, "devsim.exe") & """ /dev=32000012AB /tcp=0 /thk=0 /udp=0 /modem")
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Dim sim As Process = Process.Start(psi)
        Try
            Dim pty As String = sim.StandardOutput.ReadLine()
            Assert.StartsWith("pty /dev/", pty)
            Assert.Equal("ready", sim.StandardOutput.ReadLine())
            IO.File.WriteAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "els4.ini"), "[Settings]" & vbCrLf & "COM7=" & Mid(pty, 5) & vbCrLf)
            Dim comm As New xcomm
            comm.CommPort = 7
            Dim d As New dalvobex.dalbevio
            d.CommObject = comm
            Dim retinfo As String = ""
            ' the dial string as 001's Prepare_Modem sets it: dial prefix, blank, number
            d.DialNumber = "ATDT 0301234"
            Assert.Equal(0, d.Send_Command(&H32, &H12AB, "&", 0, 500, 2000, 0, False, False, False, False, False, retinfo))
            Assert.Contains("CONNECT", retinfo)

            Dim zone(7, 3, 4) As Byte
            zone(1, 1, 1) = 8 : zone(1, 1, 3) = 17
            d.ZZoneCount = 1
            d.Set_ZZoneBuf7(1, 0, zone)
            Assert.Equal(-4, d.Send_Command(&H32, &H12AB, "L", 1, 500, 2000, 0, True, True, False, False, False, retinfo))
            sim.StandardInput.WriteLine("card 0A12345678")
            Assert.Equal("ok", sim.StandardOutput.ReadLine())
            Assert.Equal(0, d.Send_Command(&H32, &H12AB, "V", -1, 500, 2000, 0, True, True, False, False, False, retinfo))
            Assert.Equal(Chr(&HA) & Chr(&H12) & Chr(&H34) & Chr(&H56) & Chr(&H78), Right(retinfo, 5))

            Assert.Equal(0, d.Send_Command(&H32, &H12AB, "%", 0, 500, 2000, 0, False, False, False, False, False, retinfo))
            comm.PortOpen = False
        Finally
            sim.StandardInput.WriteLine("quit")
            If Not sim.WaitForExit(5000) Then sim.Kill()
        End Try
    End Sub

End Class
