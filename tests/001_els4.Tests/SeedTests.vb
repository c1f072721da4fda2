Imports System.Data.Odbc
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports els4

' What the seed rows of the database (001_els4/db/50-seed.sql, 30-views.sql) let the jobs of els4
' do, behind the demo licence: a card at the device stand-in (stubs/devsim, an ACM door device on
' a free UDP port) read by Ereignisse lesen as a person's access and booking; Datei > Eigenschaften
' naming a free person type; a person joining a group of areas in the person dialog.
Public Class SeedTests
    Implements IClassFixture(Of StartFixture)

    Private Const DevTyp As String = "32"
    Private Const DevSNr As String = "00002020"
    Private Const TestStammNr As Integer = 9920
    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub


    Private Sub Login()
        LoginWithConfig(fx)
        ELS_4.xLG_DB = 1                                ' S4 of ELS_VarConfig, seeded 1
    End Sub


    Private Shared Function Row(ByVal q As String, ByVal ParamArray p() As Object) As Object()
        Using cn As New OdbcConnection("DSN=els4db-els4;UID=dba;PWD=SQL")
            cn.Open()
            Using c As New OdbcCommand(q, cn)
                For Each v As Object In p
                    c.Parameters.AddWithValue("p", v)
                Next
                Using r As OdbcDataReader = c.ExecuteReader()
                    If Not r.Read() Then Return Nothing
                    Dim a(r.FieldCount - 1) As Object
                    r.GetValues(a)
                    Return a
                End Using
            End Using
        End Using
    End Function

    Private Shared Sub CleanCardRead()
        Const dev As String = "(select DeviceNr from quadalin.Devices where DeviceTyp='" & DevTyp & "' and DeviceSerienNr='" & DevSNr & "')"
        Exec("delete from quadalin.Ereignisse where DeviceNr in " & dev)
        Exec("delete from quadalin.Ereignis_Info_Devices where DeviceNr in " & dev)
        Exec("delete from quadalin.Ereignis_Infos where StammNr=?", TestStammNr)
        Exec("delete from quadalin.Device_History where DeviceNr in " & dev)
        Exec("delete from quadalin.Devices where DeviceNr in " & dev)
        Exec("delete from quadalin.Stamm_History where StammNr=?", TestStammNr)
        Exec("delete from quadalin.Stamms where StammNr=?", TestStammNr)
    End Sub

    ''' <summary>
    ''' A card read from the device (Ereignisse lesen) is stored as the person's access and booking;
    ''' with the licence's external time recording (option 8: EXTERN_KOMGEH, set here as
    ''' Get_ELS_Config sets it) the booking also goes to ZUTRITT.LOG as a 64-character record, which
    ''' the event dialog then moves to ZUTRITTx.LOG. VB's file I/O refused komgehRec's
    ''' FixedLengthString fields: "Fehler 5 (File I/O of a structure ...) bei Datei ...ZUTRITT.LOG".
    ''' </summary>
    <Fact>
    Public Sub CardReadFromTheDeviceIsAPersonsAccessAndBooking()
        Dim u As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Dim port As Integer = CType(u.Client.LocalEndPoint, IPEndPoint).Port
        u.Close()
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "devsim.exe") & """ /dev=" & DevTyp & DevSNr & " /tcp=0 /thk=0 /udp=" & port)
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Dim sim As Process = Process.Start(psi)
        Assert.Equal("ready", sim.StandardOutput.ReadLine())
        Dim nr As Integer
        Try
            Login()
            ' els4F_Shown: event texts, bookings, device types, dalbevio and its ports
            Assert.True(HISTORY1.Read_EventDesc(), "Read_EventDesc" & vbLf & LastMessage())
            Assert.True(HISTORY1.Read_ZEBucDesc(), "Read_ZEBucDesc" & vbLf & LastMessage())
            Assert.True(DEVICE1.Get_Device_Typen(), "Get_Device_Typen" & vbLf & LastMessage())
            Assert.True(DC.Create_DalbeVio())
            DC.dalbevio.CommObject = DC.xComm1
            DC.dalbevio.SockObject = DC.xSock1
            DC.xSock1.ConnectTimeout = 10
            ' the new device gets a number of five digits, as 002's area lists keep them
            CleanCardRead()
            Assert.True(DEVICE1.Insert_Device_Dummy(DevTyp, DevSNr, "seedtest", 1, "DBA", 0, 0, nr, True), "Insert_Device_Dummy" & vbLf & LastMessage())
            Assert.Equal(5, CStr(nr).Length)
            Assert.True(DEVICE1.Update_DeviceFeldX(DevTyp, nr, "TCP_HostAdresse", "127.0.0.1", "IP", "DBA", True), LastMessage())
            Assert.True(DEVICE1.Update_DeviceFeldX(DevTyp, nr, "TCP_HostPort", CStr(port), "Port", "DBA", True), LastMessage())
            ' a booking device (deviceF's Kommen/Gehen list: Kommen) and a person who may book, saved
            ' into the person history as stammF saves it
            Assert.True(DEVICE1.Update_DeviceFeldX(DevTyp, nr, "ZE_Buchung", "1", "ZE", "DBA", True), LastMessage())
            Assert.True(HISTORY1.Write_DeviceHistory_X(nr, "DBA", True), LastMessage())
            Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, ZE_Buchung_Ok, MandantNr, LetzteAenderung_von) values (?, '01', '0C', '11223344', '4711', 'Seedtest', 'Berta', 1, 0, 'DBA')", TestStammNr)
            ' Get_StammInfo takes the history row at or before the event's minute and :59, without
            ' its fraction: not in a minute's last seconds, so that the card read finds it
            PumpUntil(Function() Now.Second < 58, 3)
            Assert.True(HISTORY1.Write_StammHistory_X(TestStammNr, "DBA", True), LastMessage())

            sim.StandardInput.WriteLine("card 0C11223344")
            Assert.Equal("ok", sim.StandardOutput.ReadLine())
            Dim listed As New List(Of String)
            ' els4F_Shown: the list size (ELS_VarConfig S1, 1000 when not set); the operator's
            ' history rights (DBA: all written), which open the window of the events read
            Dim e As Boolean
            ELS_4.MaxListEntries = StringToInt(Read_VarConfig("S1", e), 1000, 100, 5000)
            USER1.ZUGRIFFSRECHT(Historie) = schreibrecht
            USER1.ZUGRIFFSRECHT(His_Ereignisse) = schreibrecht
            ' Datenübertragung > Ereignisse lesen for the device; the history window it opens after
            ' the read lists the new events
            ELS_4.EXTERN_KOMGEH = True
            RunOnSta(Sub()
                         DEVICE1.Read_Events(CStr(nr))
                         Dim h As historyF = HISTORY1.historyFX(1)
                         If h IsNot Nothing Then
                             For Each it As ListViewItem In h.lvHistory.Items
                                 Dim s As String = ""
                                 For Each si As ListViewItem.ListViewSubItem In it.SubItems
                                     s &= si.Text & "|"
                                 Next
                                 listed.Add(s)
                             Next
                             h.Close()
                             HISTORY1.historyFX_loaded(1) = False   ' gone with this thread: no later Unload of els4F reaches it
                         End If
                     End Sub)

            Dim ev As Object() = Row("select EreignisNr, EreignisLogNr, StammNr, TransponderTyp, TransponderSNr, KartenNr, ZE_Buchung from quadalin.Ereignisse where DeviceNr=? order by LfdNr desc", nr)
            Assert.True(ev IsNot Nothing, "no event stored" & vbLf & LastMessage())
            Assert.Equal("128|1|" & TestStammNr & "|0C|11223344|4711|1", String.Join("|", ev))
            Assert.Contains(listed, Function(s) s.Contains(HISTORY1.xEventDesc(128) & " [Kommen]") AndAlso s.Contains("Seedtest"))
            Assert.Equal("Transponder --> OK Relais 1", HISTORY1.xEventDesc(128))
            Assert.Matches("^1\|" & Now.ToString("yyyyMMdd") & "\|\d{6}\|004711\|Seedtest, Berta {15}\|\d{3}\|KO\r\n$", File.ReadAllText(HISTORY1.ZUTRITT_X_LOGFILE))
            Assert.Equal(0L, New FileInfo(HISTORY1.ZUTRITT_LOGFILE).Length)

            ' Zeitauswertung (zeitauswF.Show_KomGeh): the person's event infos, and among their
            ' events of today the bookings (ZE_Buchung > 0): one, Kommen
            Dim DbError As Boolean
            Dim infos As String = ELS_4.Get_Field("quadalin.Ereignis_Infos", "list(EreignisInfoNr)", "where StammNr=" & TestStammNr, DbError, False)
            Assert.False(DbError Or infos = "", LastMessage())
            Assert.Equal("1", ELS_4.Get_Field("quadalin.VEreignisse", "ZE_Buchung", "where date(EreignisDatum) = '" & Now.ToString("yyyy-MM-dd") & "' and EreignisInfoNr in (" & infos & ") and ZE_Buchung >0", DbError, False))
        Finally
            ELS_4.EXTERN_KOMGEH = False
            File.Delete(HISTORY1.ZUTRITT_LOGFILE) : File.Delete(HISTORY1.ZUTRITT_X_LOGFILE)
            CleanCardRead()
            sim.StandardInput.WriteLine("quit")
            If Not sim.WaitForExit(5000) Then sim.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub PropertiesNamesAFreePersonTypeForThePersonenMenu()
        Login()
        Dim found As Boolean
        Assert.True(STAMM1.Get_Stamm_Typen(found), LastMessage())
        Dim f As New propertiesF
        Try
            ' Datei > Eigenschaften, slot 3 (free, shown as such) named and saved
            Dim t As Type = GetType(propertiesF)
            t.GetField("sTyp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(f, 3)
            f.txtFeld(0).Text = "Besucher"
            Assert.True(CBool(t.GetMethod("Update_Stammtyp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, Nothing)), LastMessage())
            Assert.Equal("Besucher", ELS_4.xFeld(3, 0))
            Dim m As els4F = Global.els4.My.MyProject.Forms.els4F
            Assert.True(m(m.mStamm_Typen(3)))
            Assert.Equal("Besucher", m.mStamm_Typen(3).Text)
            Assert.True(m(m.mStamm_Typen(1)))
            Assert.False(m(m.mStamm_Typen(4)))
            Assert.Equal("", ELS_4.xFeld(4, 0))
        Finally
            Exec("update quadalin.Stamm_Typen set Beschreibung=null, Feld1=null, Feld2=null, Feld3=null where StammTyp='03'")
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub PersonJoinsAGroupOfAnAreaInThePersonDialog()
        Login()
        Dim DbError As Boolean
        If ELS_4.Get_Count("quadalin.Zeitzonen", "where ZeitzonenNr=1", 0, DbError) = 0 Then
            Assert.True(ZEITZONE1.Insert_Zeitzone_Dummy(1, "DBA", True), "Insert_Zeitzone_Dummy" & vbLf & LastMessage())
        End If
        Const AreaNr As Integer = 99021, ReaderNr As Integer = 99022, GroupNr As Integer = 9921
        Dim clean As Action = Sub()
                                  Exec("delete from quadalin.Gruppen_Zuordnung where StammNr=?", TestStammNr)
                                  Exec("delete from quadalin.Device_Rechte where StammNr=?", TestStammNr)
                                  Exec("delete from quadalin.Device_GpZuordnung where GruppenNr=?", GroupNr)
                                  Exec("delete from quadalin.Gruppen where GruppenNr=?", GroupNr)
                                  Exec("delete from quadalin.Device_Zuordnung where HandheldNr=?", AreaNr)
                                  Exec("delete from quadalin.Devices where DeviceNr in (?, ?)", AreaNr, ReaderNr)
                                  Exec("delete from quadalin.Stamms where StammNr=?", TestStammNr)
                              End Sub
        clean()
        Try
            ' an area with a door device in it (Device_Zuordnung), a group holding the area, a valid
            ' person
            Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status, MandantNr) values (?, 'FF', '00099021', 'Seedbereich', 0, 0, 0)", AreaNr)
            Exec("insert into quadalin.Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Max_Transponder, FTagKalenderNr, Status, MandantNr) values (?, '32', '00099022', 'Seedleser', 0, 1000, 1, 0, 0)", ReaderNr)
            Exec("insert into quadalin.Device_Zuordnung values (?, ?, now(), 'DBA')", AreaNr, ReaderNr)
            Exec("insert into quadalin.Gruppen (GruppenNr, Beschreibung, MandantNr) values (?, 'Seedgruppe', 0)", GroupNr)
            Exec("insert into quadalin.Device_GpZuordnung values (?, ?, 1, now(), 'DBA', 0)", GroupNr, AreaNr)
            Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, Vorname, gesperrt, Gueltig_von, Gueltig_bis, MandantNr, LetzteAenderung_von) values (?, '01', '01', '7E992199', 'Seedtest', 'Carla', 0, '2020-01-01 00:00:00', '2099-12-31 23:59:00', 0, 'DBA')", TestStammNr)
            ' the person dialog: the group moved to the assigned groups, then OK
            RunOnSta(Sub()
                         Dim f As stammF = Global.els4.My.MyProject.Forms.stammF
                         ELS_4.stammF_loaded = False                 ' this thread's dialog is a new one
                         AddHandler f.Shown, Sub()
                                                 f.BeginInvoke(Sub()
                                                                   ' the Gruppen tab, its available groups: the area's group selected
                                                                   f.TabStamm.SelectedTab = f._TabStamm_TabPage1
                                                                   Application.DoEvents()
                                                                   For Each it As ListViewItem In f._lvGroup_0.Items
                                                                       it.Selected = (it.SubItems(1).Text = CStr(GroupNr))
                                                                   Next
                                                                   Dim t As Type = GetType(stammF)
                                                                   t.GetMethod("cmdGrpZuo_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f._cmdGrpZuo_0, EventArgs.Empty})
                                                                   t.GetMethod("cmdOk_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.cmdOk, EventArgs.Empty})
                                                                   If f.Visible Then f.Close()
                                                               End Sub)
                                             End Sub
                         STAMM1.Edit_Stamm(TestStammNr, "01", False)
                     End Sub)
            Assert.True(Row("select 1 from quadalin.Gruppen_Zuordnung where StammNr=? and GruppenNr=?", TestStammNr, GroupNr) IsNot Nothing, "not in the group" & vbLf & LastMessage())
            Assert.Equal("1", CStr(Row("select ZeitzonenNr from quadalin.Device_Rechte where StammNr=? and DeviceNr=?", TestStammNr, ReaderNr)(0)))
        Finally
            clean()
        End Try
    End Sub

End Class
