''' <summary>
''' NETCONF's configuration run as its caller drives it (Set_DeviceData, NetManagerConfig,
''' Get_DeviceData), against the device stand-in (stubs/devsim) playing a NetManager: broadcast
''' search and address assignment over UDP 19001, the keyed session over TCP 19000 at the address
''' the caller sets, 127.0.0.1.
''' </summary>
<Collection("devsim UDP 19001")>
Public Class NetConfTests

    Friend Shared Function StartDevsim() As Process
        Dim dir As String = IO.Path.GetDirectoryName(New Uri(GetType(NetConfTests).Assembly.CodeBase).LocalPath)
        Dim psi As New ProcessStartInfo("mono", """" & IO.Path.Combine(dir, "devsim.exe") & """ /nm=C012AB34CD /tcp=0")
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Dim p As Process = Process.Start(psi)
        Assert.Equal("ready", p.StandardOutput.ReadLine())
        Return p
    End Function

    <Fact>
    Public Sub NetManagerConfig_FindsAndKeysTheManager_ThenRechecksWithTheStoredKey()
        ' the broadcasts go to this machine (setting of the skwsock4 stand-in), not onto the LAN
        Environment.SetEnvironmentVariable("SKWSOCK4_BROADCAST", "127.0.0.1")
        Dim sim As Process = StartDevsim()
        Try
            Dim err As Integer
            Dim ip, mask, gw, para, pro, label As String
            ip = "" : mask = "" : gw = "" : para = "" : pro = "" : label = ""
            Dim labelI, alive As Integer

            Dim nc As New NETCONF
            Assert.True(nc.Set_DeviceData("12", "0000ABCD", "127.0.0.1", "255.255.255.0", "127.0.0.254", "", "", 2, 0, 0, err))
            Assert.True(nc.NetManagerConfig(err))
            Assert.Equal(0, err)
            Assert.True(nc.Get_DeviceData("12", "0000ABCD", ip, mask, gw, para, pro, label, labelI, alive, err))
            ' type, serial and version of the manager found, then its new key (stored encrypted)
            Assert.Equal(46, Len(para))
            Assert.Equal("C012AB34CD0106", Left(para, 14))
            Assert.Equal(0, alive)

            ' the next run logs in with the stored key and finds nothing to change
            Assert.True(nc.Set_DeviceData("12", "0000ABCD", "127.0.0.1", "255.255.255.0", "127.0.0.254", para, "", 2, 0, 0, err))
            nc.NetManagerConfig(err)
            Assert.Equal(0, err)
            Dim para2 As String = ""
            Assert.True(nc.Get_DeviceData("12", "0000ABCD", ip, mask, gw, para2, pro, label, labelI, alive, err))
            Assert.Equal(para, para2)
        Finally
            sim.StandardInput.WriteLine("quit")
            If Not sim.WaitForExit(5000) Then sim.Kill()
        End Try
    End Sub

End Class
