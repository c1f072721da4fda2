''' <summary>
''' Two configurations in one process, each with its own NETCONF as 001's IP dialog (conf_ipF)
''' makes one for each Konfigurieren, against the device stand-in playing a NetManager.
''' </summary>
<Collection("devsim UDP 19001")>
Public Class SecondConfigTests

    <Fact>
    Public Sub SecondNetconf_ConfiguresTheSameManagerAgain()
        Environment.SetEnvironmentVariable("SKWSOCK4_BROADCAST", "127.0.0.1")
        Dim sim As Process = NetConfTests.StartDevsim()
        Try
            Dim para As String = ""
            For run As Integer = 1 To 2
                Dim err As Integer
                Dim ip, mask, gw, pro, label As String
                ip = "" : mask = "" : gw = "" : pro = "" : label = ""
                Dim labelI, alive As Integer
                Dim nc As New NETCONF
                Assert.True(nc.Set_DeviceData("12", "0000ABCD", "127.0.0.1", "255.255.255.0", "127.0.0.254", para, "", 2, 0, 0, err))
                Assert.True(nc.NetManagerConfig(err), "run " & run & ": error " & err)
                Assert.Equal(0, err)
                Assert.True(nc.Get_DeviceData("12", "0000ABCD", ip, mask, gw, para, pro, label, labelI, alive, err))
                Assert.Equal("C012AB34CD0106", Left(para, 14))
            Next
        Finally
            sim.StandardInput.WriteLine("quit")
            If Not sim.WaitForExit(5000) Then sim.Kill()
        End Try
    End Sub

End Class
