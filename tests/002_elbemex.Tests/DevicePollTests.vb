Imports System.IO
Imports elbemex

' The line server's modules are shared by every test of this assembly.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The line server's poll of line devices, behind its licence check as in LineServerTests: door
' devices (ACM, type 32, and an older one of type 12) on a line of their own, reached over TCP at
' the device stand-in (stubs/devsim) started here on a free port of 127.0.0.1.
Public Class DevicePollTests

    Private Const LineNr As Integer = 8

    ''' <summary>The rows of the devices and of the card's event (its unknown transponder's info).</summary>
    Private Shared Sub Clean()
        For Each q As String In {"delete from quadalin.Ereignisse where DeviceNr in (9008,9009)", "delete from quadalin.Ereignis_Info_Devices where DeviceNr in (9008,9009)",
                                 "delete from quadalin.Ereignis_Infos where EreignisInfo like '0C.55667799%'", "delete from quadalin.OnlineStat where DeviceNr in (9008,9009)",
                                 "delete from quadalin.Devices where DeviceNr in (9008,9009) or DeviceTyp||DeviceSerienNr in ('32000012AC','12000012B0')"}
            WSQLLINE.SQL_ExecSqlStatement(q, 100, False, True)
        Next
    End Sub

    <Fact>
    Public Sub PolledLineDeviceIsShownOnline()
        Dim port As Integer
        Dim sim As Process = StartSim("/dev=32000012AC /dev=12000012B0", port)

        ' MainInit, before the licence check, and InitProgram's login
        Dim dir As String = OpenLine(LineNr)
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        Try
            ' the device row as 001 writes it (Insert_Device_Dummy) with line, address and port
            Clean()
            For Each d As String() In {New String() {"9008", "32", "000012AC"}, New String() {"9009", "12", "000012B0"}}
                Assert.True(WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.Devices values(" & d(0) & ",'" & d(1) & "','" & d(2) & "',null,'127.0.0.1','" & port & "','devsim'," & LineNr & ",1000,0,0,0,null,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)", 0, False, True), "insert " & WSQLLINE.LastSqlError)
            Next

            ' InitProgram after the licence check: database settings, dalbevio and its ports,
            ' event texts, then the line's devices (RD)
            Dim err1 As Boolean
            Assert.True(WSQLLINE.Get_DB_I8_VERSION(err1), "WSQLLINE.Get_DB_I8_VERSION")
            ONLINE1.xLG_DB = 1
            ' Get_ELS_Config, before its licence check refuses the demo serial: the licence row's
            ' device count (the demo row's 0) + 25
            ONLINE1.MAX_LESER = 25
            ' onlineF_Load: the sockets and the serial port
            SOCKET1.xsockUDP = New skwsock4.xsock With {.xProtocol = skwsock4.xsock.ProtocolEnum.UDP_V40}
            SOCKET1.xsockTCP(0) = New skwsock4.xsock With {.xProtocol = skwsock4.xsock.ProtocolEnum.TCP_V40}
            ONLINE1.xcomm1 = New skwcomm4.xcomm
            Assert.True(ONLINE1.Create_DalbeVio(), "ONLINE1.Create_DalbeVio")
            Assert.True(HISTORY.Read_EventDesc(), "HISTORY.Read_EventDesc")
            Assert.True(DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, ""), "RD" & vbLf & f.txt1.Text)
            Assert.True(DEVICE1.ActiveDevices = 2, "ActiveDevices " & DEVICE1.ActiveDevices & vbLf & f.txt1.Text)

            ' the main loop polls the device ("R") at most once a second; the fourth failed poll in
            ' a row would mark it offline (SetNoConnection: "Timeoutfehler bei ...")
            Dim t As Date = Now
            Do While (Now - t).TotalSeconds < 6
                ONLINE1.DoMainLoop()
                Threading.Thread.Sleep(100)
            Loop
            ' onlineF's timer counts the devices online into its status line
            GetType(onlineF).GetMethod("Timer2_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.Timer2, EventArgs.Empty})
            Assert.Equal(USINGX.using2I(ONLINE1.lg(12), 2, 2), f.stb2.Items(0).Text)
            For i As Integer = 1 To 2
                Assert.DoesNotContain(USINGX.using1S(ONLINE1.lg(96), DEVICE1.LeserNameX(DEVICE1.xDevice(i))), f.txt1.Text)
                Assert.Equal(-1, DEVICE1.xDevice(i).OnlineStatus)
            Next

            ' a card at the doors: the type-12 door's status shows the message bit, its event is read
            ' and stored
            sim.StandardInput.WriteLine("card 0C55667799")
            Assert.Equal("ok", sim.StandardOutput.ReadLine())
            t = Now
            Do While (Now - t).TotalSeconds < 15 AndAlso ONLINE1.Get_Field("quadalin.Ereignisse", "count(*)", "where DeviceNr=9009", err1) = "0"
                ONLINE1.DoMainLoop()
                Threading.Thread.Sleep(100)
            Loop
            Assert.Equal("128|0C|55667799", ONLINE1.Get_Field("quadalin.Ereignisse", "EreignisNr||'|'||TransponderTyp||'|'||TransponderSNr", "where DeviceNr=9009", err1))
        Finally
            Clean()
            DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, "")
            CloseLine(LineNr, dir)
            sim.StandardInput.WriteLine("quit")
            If Not sim.WaitForExit(5000) Then sim.Kill()
        End Try
    End Sub

End Class
