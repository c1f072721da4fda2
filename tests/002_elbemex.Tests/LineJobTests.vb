Imports elbemex

' The line server's OnlineCmd queue behind its licence check, as LineServerTests runs it: rows as
' 001 writes them for a device that is not on this line's device list, worked by the main loop,
' and what the log window shows for them; what it shows at the port server's start and the line's
' end.
Public Class LineJobTests

    Private Const LineNr As Integer = 31, DevNr As Integer = 10931

    ''' <summary>MainInit and InitProgram of the line, after the licence check, with the device row
    ''' of an ACM door device on no line, then the command rows queued and the main loop run.
    ''' Returns the log window's text.</summary>
    Private Shared Function WorkQueue(ByVal ParamArray rows() As String) As String
        Dim dir As String = OpenLine(LineNr)
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        Dim clean() As String = {"delete from quadalin.OnlineCmd where LineNr=" & LineNr,
                                 "delete from quadalin.OnlineCmd_Failed where DeviceNr=" & DevNr,
                                 "delete from quadalin.Devices where DeviceNr=" & DevNr}
        Try
            ExecAll(clean)
            Dim err1 As Boolean
            Assert.True(WSQLLINE.Get_DB_I8_VERSION(err1), "WSQLLINE.Get_DB_I8_VERSION")
            ONLINE1.xLG_DB = 1
            Assert.True(HISTORY.Read_EventDesc(), "HISTORY.Read_EventDesc")
            Assert.True(ONLINE1.Create_DalbeVio(), "ONLINE1.Create_DalbeVio")
            Assert.True(DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, ""), "RD" & vbLf & f.txt1.Text)
            Assert.True(WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.Devices values(" & DevNr & ",'32','000031AC',null,'127.0.0.1','1','w31dev',null,1000,1,0,0,null,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)", 0, False, True), "insert " & WSQLLINE.LastSqlError)
            For Each v As String In rows
                Assert.True(WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.OnlineCmd values(null,3," & LineNr & ",now(*)," & v & ")", 0, False, True), "insert " & WSQLLINE.LastSqlError)
            Next
            f.txt1.Clear()
            ONLINE1.Counter5 = True
            For i As Integer = 1 To 5
                ONLINE1.DoMainLoop()
            Next
            Return f.txt1.Text
        Finally
            ExecAll(clean)
            CloseLine(LineNr, dir)
        End Try
    End Function

    ''' <summary>
    ''' PR (program a device's parameters, 001's device list) for a device the line does not hold
    ''' logs lg(110) before "Keine Verbindung zu"; the program marks a device it holds with
    ''' lg(111). The texts were the other way round: the failure read "wird gesendet".
    ''' </summary>
    <Fact>
    Public Sub DeviceProgrammingOfADeviceNotOnTheLineIsLoggedAsFailed()
        Dim log As String = WorkQueue("'PR'," & DevNr & ",0,null")
        Assert.Contains("Kommando an <w31dev> [Geräte-Nr.: " & DevNr & "] ist fehlgeschlagen", log)
    End Sub

    ''' <summary>
    ''' SZ (summer time, 001's calendar) names the device it goes to with lg(99)/lg(100); the texts
    ''' read "Anzeige" / "Anzeige erweitert", without the device.
    ''' </summary>
    <Fact>
    Public Sub SummerTimeForADeviceIsLoggedWithTheDevice()
        Dim log As String = WorkQueue("'SZ'," & DevNr & ",0,null")
        Assert.Contains("Sommerzeit (erweitert): <w31dev> [Geräte-Nr.: " & DevNr & "]", log)
    End Sub

    ''' <summary>
    ''' ZE of a deleted time zone ("Z-030", 001's Zeitzonen > Löschen) for a device clears the zone
    ''' in the device (Prepare_Zeitzone finds no row): the log says so with lg(101), which read
    ''' "Zeitzone # wird zu # übertragen" as for a zone sent.
    ''' </summary>
    <Fact>
    Public Sub DeletedTimeZoneIsLoggedAsDeleted()
        Dim log As String = WorkQueue("'ZE'," & DevNr & ",0,'Z-030'")
        Assert.Contains("Zeitzone 30 wird in <w31dev> [Geräte-Nr.: " & DevNr & "] gelöscht", log)
    End Sub

    ''' <summary>
    ''' DS for all doors (001 deletes a person: transponder and name) logs the transponder with
    ''' lg(71), which read "Gültig bis:"; a ZU still queued for the person (device, time zone)
    ''' names device and zone with lg(76), which read "Transponder # gelöscht".
    ''' </summary>
    <Fact>
    Public Sub DeletedPersonsRowsAreLoggedWithWhatTheyCarry()
        Dim log As String = WorkQueue("'DS',0,0,'0C52520031Walk, Berta'", "'ZU'," & DevNr & ",99931,'1'")
        Assert.Contains("Transponder 0C.52520031 <Walk, Berta> wird gelöscht", log)
        Assert.Contains("Stammsatz 99931: Leser-Nr./Zeitzone " & DevNr & "/ 1", log)
    End Sub

    ''' <summary>
    ''' A line with a UDP2 device (RD counts it in Udp2DeviceCnt) starts the port server beside it
    ''' (Start_RALVAVEL); without ralvavel.exe there the log reads lg(250), which read "wird
    ''' gesendet". At the line's end (DisconnectELSline) it reads lg(126), which read "wieder
    ''' hergestellt".
    ''' </summary>
    <Fact>
    Public Sub MissingPortServerAndTheLinesEndAreLoggedAsWhatHappened()
        Dim dir As String = OpenLine(LineNr)
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        f.txt1.Clear()
        Try
            THEKLA1.Udp2DeviceCnt = 1
            THEKLA1.Start_RALVAVEL()
        Finally
            THEKLA1.Udp2DeviceCnt = 0
            PSRVTCP.PServStartSek = 0
            CloseLine(LineNr, dir)
        End Try
        Assert.Contains("Datei " & IO.Path.Combine(dir, "ralvavel.exe") & " wurde nicht gefunden", f.txt1.Text)
        Assert.EndsWith("Datenbankverbindung wird getrennt ...", f.txt1.Text.TrimEnd())
    End Sub

    ''' <summary>
    ''' CT (transponder-type configuration, 001's device dialog) for a device the line does not hold
    ''' names the device with lg(105) before "Keine Verbindung zu"; the text had no place for it.
    ''' </summary>
    <Fact>
    Public Sub TransponderTypeConfigurationNamesTheDevice()
        Dim log As String = WorkQueue("'CT'," & DevNr & ",0,null")
        Assert.Contains("Transpondertypen werden konfiguriert: <w31dev> [Geräte-Nr.: " & DevNr & "]", log)
    End Sub

    ''' <summary>
    ''' RD (the line reloads its devices) with three doors on the line, one of them a port
    ''' server's door (DX_S0 2) without its AES key, which the line forces offline: the log gives
    ''' the doors first and the active ones second with lg(12), which read "Aktive Leser: 3 von 2".
    ''' </summary>
    <Fact>
    Public Sub DeviceReloadLogsTheDoorsThenTheActiveOnes()
        Dim dir As String = OpenLine(LineNr)
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        Dim clean() As String = {"delete from quadalin.OnlineStat where DeviceNr between 10932 and 10934",
                                 "delete from quadalin.Devices where DeviceNr between 10932 and 10934"}
        Try
            ExecAll(clean)
            For i As Integer = 2 To 4
                Assert.True(WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.Devices values(1093" & i & ",'32','0000313" & i & "',null,'127.0.0.1','1','w31door" & i & "'," & LineNr & ",1000,0," & If(i = 4, 2, 0) & ",0,null,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'" & New String("1"c, 16) & "','" & New String("1"c, 256) & "',now(*),'DBA',0)", 0, False, True), "insert " & WSQLLINE.LastSqlError)
            Next
            Dim err1 As Boolean
            Assert.True(WSQLLINE.Get_DB_I8_VERSION(err1), "WSQLLINE.Get_DB_I8_VERSION")
            ONLINE1.xLG_DB = 1
            ' Get_ELS_Config: the demo licence row's device count (0) + 25
            ONLINE1.MAX_LESER = 25
            Assert.True(HISTORY.Read_EventDesc(), "HISTORY.Read_EventDesc")
            Assert.True(ONLINE1.Create_DalbeVio(), "ONLINE1.Create_DalbeVio")
            f.txt1.Clear()
            Assert.True(DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, ""), "RD" & vbLf & f.txt1.Text)
            Assert.Contains("Leser:   3, davon aktiv:   2", f.txt1.Text)
        Finally
            ExecAll(clean)
            DEVICE1.Execute_OnlineCmd("", "", "RD", 0, 0, "")
            CloseLine(LineNr, dir)
        End Try
    End Sub

    ''' <summary>
    ''' InitProgram's licence check (Get_ELS_Config) refuses the line of the demo licence (no
    ''' option bit 2) with lg(38), which ended in ".!"; run as a service without a desktop, the
    ''' refusal goes to the log only.
    ''' </summary>
    <Fact>
    Public Sub LicenceRefusalEndsInOneMark()
        Dim dir As String = OpenLine(LineNr)
        Dim f As onlineF = elbemex.My.MyProject.Forms.onlineF
        f.txt1.Clear()
        Try
            SERVICE1.RUN_SERVICE = True
            ONLINE1.DesktopOk = False
            Assert.False(ONLINE1.Get_ELS_Config())
        Finally
            SERVICE1.RUN_SERVICE = False
            CloseLine(LineNr, dir)
        End Try
        Assert.Matches("Keine Lizenz für den Online-Betrieb der Linie\.\r?\n", f.txt1.Text)
    End Sub

    ''' <summary>
    ''' The line's validity checks, run with the main loop's Counter60: Check_StammGueltigBis locks
    ''' a person whose validity has ended and journals it with lg(66) and 1 (its other uses journal
    ''' an unlock with 0), which read "Person wurde aktiviert (1)"; Check_StammGueltigVon clears
    ''' gu_von_aktivieren once gueltig_von has passed (as 001's twin in STAMM1 with LG 541) and
    ''' journals it with lg(65), which read "Person gesperrt".
    ''' </summary>
    <Fact>
    Public Sub ValidityChecksJournalWhatTheyDid()
        Dim dir As String = OpenLine(LineNr)
        Dim clean() As String = {"delete from quadalin.OnlineCmd where StammNr in (79019, 79020)", "delete from quadalin.Stamms where StammNr in (79019, 79020)",
                                 "delete from quadalin.Journal where Vorgang like '%<Ablauf, Ida>%' or Vorgang like '%<Beginn, Ida>%'"}
        Try
            ExecAll(clean)
            For Each p As String In {"79019, '01', '01', '53579019', '79019', 'Ablauf', 'Ida', 0, '2026-01-01 00:00:00', '2026-01-02 00:00:00', 0",
                                     "79020, '01', '01', '53579020', '79020', 'Beginn', 'Ida', 0, '2026-01-01 00:00:00', '2099-01-01 00:00:00', 1"}
                Assert.True(WSQLLINE.SQL_ExecSqlStatement("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, gesperrt, gueltig_von, gueltig_bis, gu_von_aktivieren, MandantNr, LetzteAenderung_von) values (" & p & ", 0, 'DBA')", 0, False, True), "insert " & WSQLLINE.LastSqlError)
            Next
            STAMM.Check_StammGueltigBis()
            STAMM.Check_StammGueltigVon()
            Dim err1 As Boolean
            Assert.Equal("1", ONLINE1.Get_Field("quadalin.Stamms", "gesperrt", "where StammNr=79019", err1))
            Assert.EndsWith(":  Gesperrt: 1", ONLINE1.Get_Field("quadalin.Journal", "max(Vorgang)", "where Vorgang like '%<Ablauf, Ida>%'", err1))
            Assert.Equal("0", ONLINE1.Get_Field("quadalin.Stamms", "gu_von_aktivieren", "where StammNr=79020", err1))
            Assert.EndsWith(":  Gültigkeit VON aktiviert", ONLINE1.Get_Field("quadalin.Journal", "max(Vorgang)", "where Vorgang like '%<Beginn, Ida>%'", err1))
        Finally
            ExecAll(clean)
            CloseLine(LineNr, dir)
        End Try
    End Sub

End Class
