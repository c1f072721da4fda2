Imports System.IO
Imports elbemex

' What the seed rows of the database (001_els4/db/50-seed.sql) let the line server do, behind its
' licence check as in LineServerTests: a card presented at the device stand-in (stubs/devsim, an ACM
' door device polled over TCP) stored as a person's access and booking, and at an area's entry
' reader as the person's entry (quadalin.Stamm_OtherData); a device numbered as 001
' numbers new devices kept in an area of elbemex.ini (areaconfigF's InDeviceID) when the line
' reloads its devices.
Public Class SeedTests

    Private Const TestStammNr As Integer = 9930

    ''' <summary>MainInit and InitProgram of line LineNr as DevicePollTests runs them, in a folder
    ''' of its own that gets elbemex.ini with the lines of ini.</summary>
    Friend Shared Function StartLine(ByVal LineNr As Integer, ByVal ini As String) As String
        Dim dir As String = OpenLine(LineNr, ini)
        Dim err1 As Boolean
        Assert.True(WSQLLINE.Get_DB_I8_VERSION(err1), "WSQLLINE.Get_DB_I8_VERSION")
        ONLINE1.xLG_DB = 1
        ONLINE1.MAX_LESER = 25
        SOCKET1.xsockUDP = New skwsock4.xsock With {.xProtocol = skwsock4.xsock.ProtocolEnum.UDP_V40}
        SOCKET1.xsockTCP(0) = New skwsock4.xsock With {.xProtocol = skwsock4.xsock.ProtocolEnum.TCP_V40}
        ONLINE1.xcomm1 = New skwcomm4.xcomm
        Assert.True(ONLINE1.Create_DalbeVio(), "ONLINE1.Create_DalbeVio")
        Assert.True(HISTORY.Read_EventDesc(), "HISTORY.Read_EventDesc")
        Assert.True(HISTORY.Read_ZEBucDesc(), "HISTORY.Read_ZEBucDesc")
        ' the date the events are checked against, as onlineF's Timer2 sets it before the main loop
        HISTORY.xActualDate = ONLINE1.DateToLong()
        Return dir
    End Function

    Friend Shared Sub StopLine(ByVal LineNr As Integer, ByVal dir As String)
        DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, "")
        CloseLine(LineNr, dir)
    End Sub

    Private Shared Sub Exec(ByVal q As String)
        Assert.True(WSQLLINE.SQL_ExecSqlStatement(q, 100, False, True), q & vbLf & WSQLLINE.LastSqlError)
    End Sub

    Private Shared Function Field(ByVal t As String, ByVal f As String, ByVal w As String) As String
        Dim DbError As Boolean
        Field = ONLINE1.Get_Field(t, f, w, DbError)
        Assert.False(DbError, CStr(WSQLLINE.LastSqlError))
    End Function

    Private Shared Sub CleanPoll(ByVal DevNr As Integer)
        For Each q As String In {"delete from quadalin.Ereignisse where DeviceNr=" & DevNr,
                                 "delete from quadalin.Ereignis_Info_Devices where DeviceNr=" & DevNr,
                                 "delete from quadalin.Ereignis_Infos where StammNr=" & TestStammNr,
                                 "delete from quadalin.Stamm_History where StammNr=" & TestStammNr,
                                 "delete from quadalin.Stamm_OtherData where StammNr=" & TestStammNr, "delete from quadalin.Aufenthalt where StammNr=" & TestStammNr,
                                 "delete from quadalin.Stamms where StammNr=" & TestStammNr,
                                 "delete from quadalin.Device_History where DeviceTypSNr='32000020AC'",
                                 "delete from quadalin.Devices where DeviceNr=" & DevNr}
            WSQLLINE.SQL_ExecSqlStatement(q, 100, False, True)
        Next
    End Sub

    ''' <summary>
    ''' A card polled at a booking door is stored as the person's access and booking; with the
    ''' licence's external time recording (option 8: EXTERN_KOMGEH, set here as Get_ELS_Config sets
    ''' it) the booking also goes to zutritt.log as a 64-character record, which AppendLogZutritt
    ''' (on the half hour) moves to zutrittx.log. VB's file I/O refused komgehRec's FixedLengthString
    ''' fields: the line logged "Fehler 5 (File I/O of a structure ...) bei Datei ...zutritt.log".
    ''' The record names the person without the area entry's mark (¹), which the OEM conversion
    ''' had turned into a character the strip did not know.
    ''' </summary>
    <Fact>
    Public Sub PolledCardIsStoredAsAPersonsAccessAndBooking()
        Const LineNr As Integer = 9, DevNr As Integer = 10909
        Dim port As Integer
        Dim sim As Process = StartSim("/dev=32000020AC", port)
        ' the door is area 1's entry reader, as areaconfigF saves it
        Dim dir As String = StartLine(LineNr, "[AREA_XX]" & vbCrLf & "AreaControlMainDescription=Haus" & vbCrLf & "[AREA_01]" & vbCrLf & "AreaDescription=Lager" & vbCrLf & "InDeviceID=" & DevNr & vbCrLf & "TimeDuration=0100" & vbCrLf)
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        Try
            ' the device row and its history row as 001 writes them, a booking device (Kommen); a
            ' person who may book, in the person history as 001 saves it
            CleanPoll(DevNr)
            Exec("insert into quadalin.Devices values(" & DevNr & ",'32','000020AC',null,'127.0.0.1','" & port & "','seedpoll'," & LineNr & ",1000,0,0,0,null,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,1,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)")
            Exec("insert into quadalin.Device_History values (now(*), '32000020AC', null, 'seedpoll', " & DevNr & ", 1, 'DBA', 0)")
            Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, ZE_Buchung_Ok, MandantNr, LetzteAenderung_von) values (" & TestStammNr & ", '01', '0C', '55667788', '4712', 'Seedpoll', 'Dora', 1, 0, 'DBA')")
            Exec("insert into quadalin.Stamm_History values (now(*), '0C55667788', '4712', 'Seedpoll', 'Dora', " & TestStammNr & ", '01', 1, 'DBA', 0)")
            Assert.True(DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, ""), "RD" & vbLf & f.txt1.Text)

            ONLINE1.EXTERN_KOMGEH = True
            sim.StandardInput.WriteLine("card 0C55667788")
            Assert.Equal("ok", sim.StandardOutput.ReadLine())
            ' the main loop alone: its status poll sees the device's message bit and reads the event
            RunLineWhile(15, Function() Field("quadalin.Ereignisse", "count(*)", "where DeviceNr=" & DevNr) = "0")
            Assert.Equal("128|1|" & TestStammNr & "|0C|55667788|4712|1", Field("quadalin.Ereignisse", "EreignisNr||'|'||EreignisLogNr||'|'||StammNr||'|'||TransponderTyp||'|'||TransponderSNr||'|'||KartenNr||'|'||ZE_Buchung", "where DeviceNr=" & DevNr))
            Assert.Equal("Transponder --> OK Relais 1", HISTORY.xEventDesc(128))
            Dim rec As String = IO.File.ReadAllText(HISTORY.ZUTRITT_LOGFILE)
            Assert.Matches("^1\|" & Format(Now, "yyyyMMdd") & "\|\d{6}\|004712\|Seedpoll, Dora {16}\|000\|KO\r\n$", rec)
            HISTORY.AppendLogZutritt()
            Assert.Equal(rec, IO.File.ReadAllText(HISTORY.ZUTRITT_X_LOGFILE))
            Assert.Equal(0L, New IO.FileInfo(HISTORY.ZUTRITT_LOGFILE).Length)
        Finally
            ONLINE1.EXTERN_KOMGEH = False
            CleanPoll(DevNr)
            StopLine(LineNr, dir)
            StopSim(sim)
        End Try
    End Sub

    ''' <summary>
    ''' A card polled at the entry reader of area 1 (01:00) is the person's first entry, stored by
    ''' the line (InsertOrUpdateAreaControl) with area, minutes, time and reader. Its ten values
    ''' met a table of nine: SQL error, no row, and the line dropped its connection.
    ''' </summary>
    <Fact>
    Public Sub CardAtAnAreasEntryReaderIsStoredAsFirstEntry()
        Const LineNr As Integer = 43, DevNr As Integer = 10943, StammNr As Integer = 9943
        Dim port As Integer
        Dim sim As Process = StartSim("/dev=32000043AC", port)
        ' area 1 with the device as its entry reader, as areaconfigF saves it
        Dim dir As String = StartLine(LineNr, "[AREA_XX]" & vbCrLf & "AreaControlMainDescription=""Haus""" & vbCrLf & "[AREA_01]" & vbCrLf &
                                      "AreaDescription=""Lager""" & vbCrLf & "InDeviceID=" & DevNr & vbCrLf & "OutDeviceID=10944" & vbCrLf & "TimeDuration=0100" & vbCrLf)
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        Dim clean() As String = {"delete from quadalin.Stamm_OtherData where StammNr=" & StammNr, "delete from quadalin.Aufenthalt where StammNr=" & StammNr,
                                 "delete from quadalin.Ereignisse where DeviceNr=" & DevNr, "delete from quadalin.Ereignis_Info_Devices where DeviceNr=" & DevNr,
                                 "delete from quadalin.Ereignis_Infos where StammNr=" & StammNr, "delete from quadalin.Stamms where StammNr=" & StammNr,
                                 "delete from quadalin.Devices where DeviceNr=" & DevNr, "delete from quadalin.OnlineStat where DeviceNr=" & DevNr}
        Try
            ExecAll(clean)
            Exec("insert into quadalin.Devices values(" & DevNr & ",'32','000043AC',null,'127.0.0.1','" & port & "','areain'," & LineNr & ",1000,0,0,0,null,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)")
            Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, MandantNr, LetzteAenderung_von) values (" & StammNr & ", '01', '0C', '43434343', '4743', 'Bereich', 'Erna', 0, 'DBA')")
            Assert.True(DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, ""), "RD" & vbLf & f.txt1.Text)

            sim.StandardInput.WriteLine("card 0C43434343")
            Assert.Equal("ok", sim.StandardOutput.ReadLine())
            ' the main loop alone reads the event and stores the entry
            RunLineWhile(15, Function() Field("quadalin.Ereignisse", "count(*)", "where DeviceNr=" & DevNr) = "0")
            Dim evt As String = Field("quadalin.Ereignisse", "Ereignisdatum", "where DeviceNr=" & DevNr)
            Assert.Equal("1|60|" & evt & "|" & DevNr, Field("quadalin.Stamm_OtherData", "STOD_I1||'|'||STOD_I2||'|'||STOD_T1||'|'||STOD_C1", "where StammNr=" & StammNr))
        Finally
            ExecAll(clean)
            StopLine(LineNr, dir)
            StopSim(sim)
        End Try
    End Sub

    <Fact>
    Public Sub DeviceNumberedAs001NumbersStaysInItsAreaOnReload()
        Const LineNr As Integer = 10
        Dim dir As String = StartLine(LineNr, "")
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        Dim nr As Integer
        Try
            ' the number 001 gives its next device (Get_NextFreeDeviceNr: above the devices and the
            ' last number handed out, DeviceNrX)
            nr = Math.Max(ONLINE1.valI(Field("quadalin.Devices", "max(DeviceNr)", "")), ONLINE1.valI(Field("quadalin.DeviceNrX", "max(DeviceNr)", ""))) + 1
            Exec("insert into quadalin.Devices values(" & nr & ",'32','000020AD',null,'127.0.0.1','1','seedarea'," & LineNr & ",1000,0,0,0,null,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,0,0,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)")
            ' area 1 with the device as entry reader, as areaconfigF saves it
            File.AppendAllText(ONLINE1.LINE_Inifile, vbCrLf & "[AREA_XX]" & vbCrLf & "AreaControlMainDescription=Seedbereiche" & vbCrLf &
                               "[AREA_01]" & vbCrLf & "AreaDescription=Seedbereich" & vbCrLf & "InDeviceID=" & nr & vbCrLf & "OutDeviceID=" & vbCrLf & "TimeDuration=60" & vbCrLf)
            Assert.True(DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, ""), "RD" & vbLf & f.txt1.Text)
            Assert.Equal(1, DEVICE1.ActiveDevices)
            Assert.Equal(nr, DEVICE1.xDevice(1).DeviceNr)
            Assert.Equal(1, DEVICE2.AreaCtrl_AreaCount)
            Assert.Equal(60, DEVICE1.xDevice(1).ausgZeit(1))
        Finally
            WSQLLINE.SQL_ExecSqlStatement("delete from quadalin.Devices where DeviceNr=" & nr, 100, False, True)
            File.WriteAllText(ONLINE1.LINE_Inifile, "")
            StopLine(LineNr, dir)
        End Try
    End Sub

    ''' <summary>
    ''' Area 1 counts persons with trigger '>0' and its trigger alarm on. Empty, the line's recount
    ''' (Check_StammAreaDuration) logs the trigger off as event 231 reads (Trigger(--)); with a person
    ''' inside, on (Trigger(+)), and the alarm window names the trigger. The log said 'Personenanzahl
    ''' überschritten' for the empty area and 'unterschritten' for the person, and the window
    ''' 'Aufenthaltsdauer überschritten'.
    ''' </summary>
    <Fact>
    Public Sub AreaTriggerIsLoggedAndShownAsTrigger()
        Const LineNr As Integer = 27, DevNr As Integer = 17101, StammNr As Integer = 17101
        Dim dir As String = StartLine(LineNr, "[AREA_XX]" & vbCrLf & "AreaControlMainDescription=Haus" & vbCrLf & "[AREA_01]" & vbCrLf & "AreaDescription=Lager27" & vbCrLf &
                                      "InDeviceID=" & DevNr & vbCrLf & "OutDeviceID=" & vbCrLf & "TimeDuration=0100" & vbCrLf & "TriggerPersons=>0" & vbCrLf & "AlarmIfTriggered=1" & vbCrLf & "AlarmIfTriggeredTZone=0" & vbCrLf)
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        Try
            Exec("insert into quadalin.Devices values(" & DevNr & ",'32','000071AC',null,'127.0.0.1','1','area27'," & LineNr & ",1000,0,0,0,null,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,0,0,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)")
            Assert.True(DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, ""), "RD" & vbLf & f.txt1.Text)
            DEVICE2.Check_StammAreaDuration(False)
            Assert.Contains("Lager27 - Trigger(--): Personenanzahl", f.txt1.Text)
            ' a person who entered at the entry reader just now, as the line stores it
            Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, MandantNr, LetzteAenderung_von) values (" & StammNr & ", '01', '0C', '17101171', '17101', 'Bereich', 'Tina', 0, 'DBA')")
            Exec("insert into quadalin.Stamm_OtherData (StammNr, STOD_I1, STOD_I2, STOD_T1, STOD_C1, LetzteAenderung_am, LetzteAenderung_von, MandantNr) values (" & StammNr & ", 1, 60, now(*), '" & DevNr & "', now(*), 'DBA', 0)")
            DEVICE2.Check_StammAreaDuration(False)
            Assert.Contains("Lager27 - Trigger(+): Personenanzahl", f.txt1.Text)
            Dim w As stammF = Application.OpenForms.OfType(Of stammF)().Single()
            Assert.Equal("Trigger-Anzahl erreicht.!", w.lblZeit.Text)
            w.Close()
        Finally
            ' the events the recount writes (231 without a device), their info rows with the area's name
            For Each q As String In {"delete from quadalin.Ereignisse where DeviceNr=" & DevNr, "delete from quadalin.Ereignis_Info_Devices where DeviceNr=" & DevNr,
                                     "delete from quadalin.Ereignisse where EreignisNr=231 and EreignisInfoNr in (select EreignisInfoNr from quadalin.Ereignis_Infos where EreignisInfo='Lager27')",
                                     "delete from quadalin.Ereignis_Infos where EreignisInfo='Lager27' or StammNr=" & StammNr, "delete from quadalin.Stamm_OtherData where StammNr=" & StammNr,
                                     "delete from quadalin.Aufenthalt where StammNr=" & StammNr, "delete from quadalin.Stamm_History where StammNr=" & StammNr, "delete from quadalin.Stamms where StammNr=" & StammNr,
                                     "delete from quadalin.OnlineStat where DeviceNr=" & DevNr, "delete from quadalin.Devices where DeviceNr=" & DevNr}
                WSQLLINE.SQL_ExecSqlStatement(q, 100, False, True)
            Next
            StopLine(LineNr, dir)
        End Try
    End Sub

    ''' <summary>
    ''' A reading at area 1's exit reader (17102) of a person already gone (STOD_I2 -1) is a double
    ''' exit (InsertOrUpdateAreaControl, event 228); the line logged it as 'Aufenthaltsdauer im
    ''' Bereich Lager27 überschritten'.
    ''' </summary>
    <Fact>
    Public Sub SecondExitIsLoggedAsDoubleExit()
        Const LineNr As Integer = 27, StammNr As Integer = 17102
        Dim dir As String = StartLine(LineNr, "[AREA_XX]" & vbCrLf & "AreaControlMainDescription=Haus" & vbCrLf & "[AREA_01]" & vbCrLf & "AreaDescription=Lager27" & vbCrLf &
                                      "InDeviceID=17101" & vbCrLf & "OutDeviceID=17102" & vbCrLf & "TimeDuration=0100" & vbCrLf)
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        Try
            For Each d As Integer In {17101, 17102}
                Exec("insert into quadalin.Devices values(" & d & ",'32','000" & d & "',null,'127.0.0.1','1','area" & d & "'," & LineNr & ",1000,0,0,0,null,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,0,0,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)")
            Next
            Assert.True(DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, ""), "RD" & vbLf & f.txt1.Text)
            Dim dIdx As Integer = If(DEVICE1.xDevice(1).DeviceNr = 17102, 1, 2)
            ' the reader's events are read up (bit 8), as the main loop marks it
            DEVICE1.xDevice(dIdx).LowHighLevelDone = 8
            Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, MandantNr, LetzteAenderung_von) values (" & StammNr & ", '01', '0C', '17102171', '17102', 'Bereich', 'Udo', 0, 'DBA')")
            Exec("insert into quadalin.Stamm_OtherData (StammNr, STOD_I1, STOD_I2, STOD_T1, STOD_C1, LetzteAenderung_am, LetzteAenderung_von, MandantNr) values (" & StammNr & ", 1, -1, now(*) - interval '5 minutes', '17102', now(*), 'DBA', 0)")
            Assert.True(DEVICE2.InsertOrUpdateAreaControl(Left(WSQLLINE.XDtDb(False), 19), dIdx, 1, 17102, StammNr, 0), f.txt1.Text)
            Assert.Contains("Doppelaustritt im Bereich Lager27", f.txt1.Text)
        Finally
            For Each q As String In {"delete from quadalin.Ereignisse where DeviceNr in (17101,17102)", "delete from quadalin.Ereignis_Info_Devices where DeviceNr in (17101,17102)",
                                     "delete from quadalin.Ereignis_Infos where EreignisInfo='Lager27' or StammNr=" & StammNr, "delete from quadalin.Stamm_OtherData where StammNr=" & StammNr,
                                     "delete from quadalin.Aufenthalt where StammNr=" & StammNr, "delete from quadalin.Stamm_History where StammNr=" & StammNr, "delete from quadalin.Stamms where StammNr=" & StammNr,
                                     "delete from quadalin.OnlineStat where DeviceNr in (17101,17102)", "delete from quadalin.Devices where DeviceNr in (17101,17102)"}
                WSQLLINE.SQL_ExecSqlStatement(q, 100, False, True)
            Next
            StopLine(LineNr, dir)
        End Try
    End Sub

End Class
