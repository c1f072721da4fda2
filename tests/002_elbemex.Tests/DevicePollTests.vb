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
            RunLineWhile(6, Function() True)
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
            RunLineWhile(15, Function() ONLINE1.Get_Field("quadalin.Ereignisse", "count(*)", "where DeviceNr=9009", err1) = "0")
            Assert.Equal("128|0C|55667799", ONLINE1.Get_Field("quadalin.Ereignisse", "EreignisNr||'|'||TransponderTyp||'|'||TransponderSNr", "where DeviceNr=9009", err1))

            ' the doors restarted (devsim again on its port): their TCP connection is gone, the line
            ' connects anew and reads the next card (xsock's PortOpen stayed True over the dead
            ' socket, and every poll failed with "The socket has been shut down")
            StopSim(sim)
            sim = StartSim("/dev=32000012AC /dev=12000012B0", port)
            sim.StandardInput.WriteLine("card 0C55667799")
            Assert.Equal("ok", sim.StandardOutput.ReadLine())
            RunLineWhile(30, Function() ONLINE1.Get_Field("quadalin.Ereignisse", "count(*)", "where DeviceNr=9009 and EreignisNr=128", err1) = "1")
            Assert.True(ONLINE1.Get_Field("quadalin.Ereignisse", "count(*)", "where DeviceNr=9009 and EreignisNr=128", err1) = "2", f.txt1.Text)
        Finally
            Clean()
            DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, "")
            CloseLine(LineNr, dir)
            StopSim(sim)
        End Try
    End Sub

    ''' <summary>
    ''' DS (001 deletes a person) after ZU has written two persons' cards (type 01) to both doors:
    ''' the line sends the deleted card with "G" (ACM 5 bytes a card, type 12 six), and both doors
    ''' keep only the other card. devsim had no "G" and kept the deleted card. Then CT (001's
    ''' device dialog) with an additional reader saved for the ACM door: the line reads the door's
    ''' reader slots ("V8"), writes the reader into the first ("U8") and logs the readers the door
    ''' reports ("S8X"); devsim answered neither "V8" nor "S8X", and CT failed.
    ''' </summary>
    <Fact>
    Public Sub DeletedPersonsCardLeavesTheDoors()
        Const LineNr As Integer = 53
        Dim port As Integer
        Dim sim As Process = StartSim("/dev=32000053AC /dev=12000053B0", port)
        Dim dir As String = SeedTests.StartLine(LineNr, "")
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        Dim clean() As String = {"delete from quadalin.Device_Rechte where StammNr in (9953,9954)", "delete from quadalin.Stamms where StammNr in (9953,9954)",
                                 "delete from quadalin.OnlineCmd where LineNr=" & LineNr, "delete from quadalin.OnlineCmd_Failed where DeviceNr in (9053,9054)", "delete from quadalin.Device_OtherData where DeviceNr=9053",
                                 "delete from quadalin.OnlineStat where DeviceNr in (9053,9054)", "delete from quadalin.Devices where DeviceNr in (9053,9054)"}
        ' the doors and the cards devsim's show lists (type and serial)
        Dim cards = Function()
                        sim.StandardInput.WriteLine("show")
                        Dim r As New List(Of String)
                        Dim l As String = sim.StandardOutput.ReadLine()
                        Do Until l Is Nothing OrElse l = "ok"
                            If l.StartsWith("device ") OrElse l.StartsWith("cards ") Then r.Add(Left(l, If(l.StartsWith("cards "), 16, 17)))
                            l = sim.StandardOutput.ReadLine()
                        Loop
                        Return String.Join("|", r)
                    End Function
        Try
            ExecAll(clean)
            For Each d As String() In {New String() {"9053", "32", "000053AC"}, New String() {"9054", "12", "000053B0"}}
                Assert.True(WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.Devices values(" & d(0) & ",'" & d(1) & "','" & d(2) & "',null,'127.0.0.1','" & port & "','devsim'," & LineNr & ",1000,0,0,0,null,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)", 0, False, True), "insert " & WSQLLINE.LastSqlError)
            Next
            ' two persons with rights at both doors, as 001 saves them
            For Each n As Integer In {9953, 9954}
                Assert.True(WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, MandantNr, LetzteAenderung_von) values (" & n & ", '01', '01', '5353" & n & "', '" & n & "', 'Loesch', 'P" & n & "', 0, 'DBA')", 0, False, True), "insert " & WSQLLINE.LastSqlError)
                For Each d As Integer In {9053, 9054}
                    Assert.True(WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.Device_Rechte (StammNr, DeviceNr, ZeitzonenNr) values (" & n & "," & d & ",null)", 0, False, True), "insert " & WSQLLINE.LastSqlError)
                Next
            Next
            Assert.True(DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, ""), "RD" & vbLf & f.txt1.Text)
            ' the rows 001 queues, worked by the main loop (which polls the doors too) until none is left
            Dim work = Sub(ByVal rows() As String)
                           For Each v As String In rows
                               Assert.True(WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.OnlineCmd values(null,3," & LineNr & ",now(*)," & v & ")", 0, False, True), "insert " & WSQLLINE.LastSqlError)
                           Next
                           Dim err1 As Boolean
                           RunLineWhile(20, Function()
                                                ONLINE1.Counter5 = True
                                                Return ONLINE1.Get_Field("quadalin.OnlineCmd", "count(*)", "where LineNr=" & LineNr, err1) <> "0"
                                            End Function)
                       End Sub
            ' saving the two persons: their cards to both doors (ZU device, person, zone)
            work({"'ZU',9053,9953,'1'", "'ZU',9054,9953,'1'", "'ZU',9053,9954,'1'", "'ZU',9054,9954,'1'"})
            Assert.Equal("device 32000053AC|cards 0153539953|cards 0153539954|device 12000053B0|cards 0153539953|cards 0153539954", cards())
            ' the line's start (InitProgram's Counter60xxx: the doors' versions, then their memory
            ' types) reads the type-12 door's memory type ("C", address 4: 08) and sets its limit;
            ' devsim answered "C" with no data, the limit became 0 and 001 refused every right there
            ONLINE1.Counter60xxx = True
            Dim err0 As Boolean
            RunLineWhile(10, Function() DEVICE1.xDevice.Skip(1).Take(2).Any(Function(x) x.DeviceVersion = ""))
            Assert.Equal("1000", ONLINE1.Get_Field("quadalin.Devices", "Max_Transponder", "where DeviceNr=9054", err0))
            ' deleting one: the person's rows gone, DS for all doors with transponder and name
            WSQLLINE.SQL_ExecSqlStatement("delete from quadalin.Device_Rechte where StammNr=9953", 100, False, True)
            WSQLLINE.SQL_ExecSqlStatement("delete from quadalin.Stamms where StammNr=9953", 100, False, True)
            work({"'DS',0,0,'0153539953Loesch, P9953'"})
            Assert.Contains("Transponder 01.53539953 <Loesch, P9953> wird gelöscht", f.txt1.Text)
            Assert.Equal("device 32000053AC|cards 0153539954|device 12000053B0|cards 0153539954", cards())
            Assert.True(WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.Device_OtherData (DeviceNr, DeviceTyp, DeviceSerienNr, LeserIdx, Beschreibung, MandantNr) values (9053, '31', '00C7EDD1', 1, 'Zusatzleser', 0)", 0, False, True), "insert " & WSQLLINE.LastSqlError)
            work({"'CT',9053,0,null"})
            Dim err2 As Boolean
            Assert.Equal("0", ONLINE1.Get_Field("quadalin.OnlineCmd_Failed", "count(*)", "where DeviceNr=9053", err2))
            Assert.Contains("Leser - Anzahl: 1 - Online-Status: OK, XX, XX", f.txt1.Text)
        Finally
            ExecAll(clean)
            SeedTests.StopLine(LineNr, dir)
            StopSim(sim)
        End Try
    End Sub

    ''' <summary>
    ''' 001's Geräte-Optionen > Freischalten with several lines: R1 for the door, R1 for all and
    ''' R3 for a door behind a NetManager (DX_S0 2, its key in DX_C3; devsim's module on port 19000,
    ''' its reader link left with the settings 001 gives a ComServer). The line checks the module
    ''' and writes it what differs from the device row, naming each value: the reader link with
    ''' lg(258), subnet mask lg(254), gateway lg(255); the round ends with lg(269). They read
    ''' "Subnetz", "IP-Adresse", "Portserver" and "Netzwerkmodul antwortet nicht".
    ''' </summary>
    <Fact>
    Public Sub NetworkModuleCheckNamesWhatItSets()
        Const LineNr As Integer = 94, DevNr As Integer = 10934
        WorkQueueOfLine(LineNr, DevNr, "/dev=32000093A4", 19000,
                        Function(port) "insert into quadalin.Devices values(" & DevNr & ",'32','000093A4',null,'127.0.0.1','" & port & "','w4 NM-Tür'," & LineNr & ",1000,0,2,0,null,null,null,-256,2130706686,0,null,null,null,null,null,null,null,'C0000000010000" & THREADS1.EncryptELS2(New dalvobex.FUNCTIONS.clsAESub.AES128().AES(True)) & "',null,1,0,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)",
                        Sub()
                            ' the module's reader link as 001's NetManager configuration writes it for a ComServer
                            Dim x As CONFIG.DeviceType = DEVICE1.xDevice(DEVICE1.Get_DeviceIndex(DevNr)), a As String = ""
                            x.DeviceTyp = x.TheklaTyp : x.DeviceSNr = x.TheklaSNr : x.IsUdp2Device = False : x.Port = "19000"
                            ONLINE1.dalbevio.Set_EpromAddr(7, -1)
                            ONLINE1.dalbevio.Set_EpromHexBuf("32000093A4001A")
                            Assert.True(DC.Send_DalbeVio(x, "S_", -1, 2, a, False), a)
                        End Sub,
                        {"'R1'," & DevNr & ",0,'1'", "'R1',0,0,null", "'R3'," & DevNr & ",0,null"},
                        Sub(log)
                            For Each t As String In {"] - Leser: 32.000093A4 -> 32000093A4", "] - Subnetzmaske: 255.0.0.0 -> 255.255.255.0", "] - Gateway: 0.0.0.0 -> 127.0.0.254", "Netzwerkmodule wurden geprüft"}
                                Assert.True(log.Contains(t), log)
                            Next
                        End Sub)
    End Sub

    ''' <summary>
    ''' R2 with "1" (001's device dialog sets a door active) for a door of the line logs lg(93),
    ''' "... ist aktiv", as R1 with a parameter does; the line built the text and never logged it.
    ''' </summary>
    <Fact>
    Public Sub DoorSetActiveIsLogged()
        Const LineNr As Integer = 99, DevNr As Integer = 10860
        ' the row as 001's Send_OnlineCmd("R2", DeviceNr, 0, "1", ...) queues it
        WorkQueueOfLine(LineNr, DevNr, "/dev=32000099AC", 0,
                        Function(port) "insert into quadalin.Devices values(" & DevNr & ",'32','000099AC',null,'127.0.0.1','" & port & "','w99door'," & LineNr & ",1000,0,0,0,null,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)",
                        Sub()
                        End Sub,
                        {"'R2'," & DevNr & ",0,'1'"},
                        Sub(log) Assert.Contains("<w99door> [Geräte-Nr.: " & DevNr & "] ist aktiv", log))
    End Sub

    ''' <summary>
    ''' The network modules' check (Alive "A_" on the send threads) with a door behind a NetManager
    ''' whose address was mistyped in 001 with an octet above 255 ("127.0.0.300" has the shape of
    ''' an address): the send thread stores its failed connect (-6) and the line reports that it
    ''' cannot reach the module. IPAddress.Parse's FormatException went out of the thread, which
    ''' ends the program where an unhandled exception does; where it doesn't, the thread was gone
    ''' without counting itself off, the check waited its 20 s and took the job as done.
    ''' </summary>
    <Fact>
    Public Sub MistypedModuleAddressIsReported()
        Const LineNr As Integer = 71, DevNr As Integer = 7101
        Dim dir As String = SeedTests.StartLine(LineNr, "")
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        Dim clean() As String = {"delete from quadalin.OnlineStat where DeviceNr=" & DevNr, "delete from quadalin.Devices where DeviceNr=" & DevNr}
        Dim escaped As Exception = Nothing
        Dim h As UnhandledExceptionEventHandler = Sub(s, e) escaped = CType(e.ExceptionObject, Exception)
        AddHandler AppDomain.CurrentDomain.UnhandledException, h
        Try
            ExecAll(clean)
            Assert.True(WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.Devices values(" & DevNr & ",'32','000071A4',null,'127.0.0.300','10002','w71 NM-Tür'," & LineNr & ",1000,0,2,0,null,null,null,-256,2130706686,0,null,null,null,null,null,null,null,'C0000000010000" & THREADS1.EncryptELS2(New dalvobex.FUNCTIONS.clsAESub.AES128().AES(True)) & "',null,1,0,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)", 0, False, True), "insert " & WSQLLINE.LastSqlError)
            Assert.True(DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, ""), "RD" & vbLf & f.txt1.Text)
            Assert.True(THREADS1.DCThreadsAvailable(True), "DCThreadsAvailable" & vbLf & f.txt1.Text)
            f.txt1.Clear()
            ONLINE1.SystemStart = True
            THEKLA1.SendTheklaAliveCmd_All()
            Assert.Null(escaped)
            Assert.Equal(-6, THREADS1.GetDCThreadResult(DEVICE1.Get_DeviceIndex(DevNr)))
            Assert.True(f.txt1.Text.Contains(USINGX.using2S(ONLINE1.lg(44), "127.0.0.300", "19000")), f.txt1.Text)
        Finally
            RemoveHandler AppDomain.CurrentDomain.UnhandledException, h
            ONLINE1.SystemStart = False
            ExecAll(clean)
            SeedTests.StopLine(LineNr, dir)
        End Try
    End Sub

    ''' <summary>
    ''' RD (the line reads its devices) with a stand device V1.0 (type 14) and a KDS stand device
    ''' (type 17) on the line: both are in the line's device table, as the rest of the line server
    ''' expects (the KDS outputs' zones are read for type 17). The query left both types out.
    ''' </summary>
    <Fact>
    Public Sub StandDevicesAreReadWithTheLine()
        Const LineNr As Integer = 72
        Dim dir As String = SeedTests.StartLine(LineNr, "")
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        Dim clean() As String = {"delete from quadalin.OnlineStat where DeviceNr in (7102,7103)", "delete from quadalin.Devices where DeviceNr in (7102,7103)"}
        Try
            ExecAll(clean)
            For Each d As String() In {New String() {"7102", "14", "00007102"}, New String() {"7103", "17", "00007103"}}
                Assert.True(WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.Devices values(" & d(0) & ",'" & d(1) & "','" & d(2) & "',null,null,null,'w72 Stand'," & LineNr & ",1000,0,0,0,null,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)", 0, False, True), "insert " & WSQLLINE.LastSqlError)
            Next
            Assert.True(DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, ""), "RD" & vbLf & f.txt1.Text)
            Assert.Equal(2, DEVICE1.ActiveDevices)
            Assert.Equal("14|17", String.Join("|", DEVICE1.xDevice.Skip(1).Take(2).Select(Function(x) x.DeviceTyp.Value).OrderBy(Function(t) t)))
            Assert.True(ONLINE1.XXX_KDS_DEVICES)
        Finally
            ExecAll(clean)
            SeedTests.StopLine(LineNr, dir)
        End Try
    End Sub

    ''' <summary>
    ''' Line LineNr started beside devsim (devs, its NetManager on port thk), the door DevNr stored
    ''' with row (given devsim's port) and read by the line (RD); after prepare, the queue's rows
    ''' are worked until the queue is empty and check gets the line window's log. The line's queue
    ''' and the door's rows are cleared before and after.
    ''' </summary>
    Private Shared Sub WorkQueueOfLine(ByVal LineNr As Integer, ByVal DevNr As Integer, ByVal devs As String, ByVal thk As Integer, ByVal row As Func(Of Integer, String), ByVal prepare As Action, ByVal queued() As String, ByVal check As Action(Of String))
        Dim port As Integer
        Dim sim As Process = StartSim(devs, port, thk)
        Dim dir As String = SeedTests.StartLine(LineNr, "")
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        Dim clean() As String = {"delete from quadalin.OnlineCmd where LineNr=" & LineNr, "delete from quadalin.OnlineStat where DeviceNr=" & DevNr, "delete from quadalin.Devices where DeviceNr=" & DevNr}
        Try
            ExecAll(clean)
            Assert.True(WSQLLINE.SQL_ExecSqlStatement(row(port), 0, False, True), "insert " & WSQLLINE.LastSqlError)
            Assert.True(DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, ""), "RD" & vbLf & f.txt1.Text)
            prepare()
            For Each v As String In queued
                Assert.True(WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.OnlineCmd values(null,2," & LineNr & ",now(*)," & v & ")", 0, False, True), "insert " & WSQLLINE.LastSqlError)
            Next
            f.txt1.Clear()
            Dim err1 As Boolean
            RunLineWhile(30, Function()
                                 ONLINE1.Counter5 = True
                                 Return ONLINE1.Get_Field("quadalin.OnlineCmd", "count(*)", "where LineNr=" & LineNr, err1) <> "0"
                             End Function)
            check(f.txt1.Text)
        Finally
            ExecAll(clean)
            SeedTests.StopLine(LineNr, dir)
            StopSim(sim)
        End Try
    End Sub

End Class
