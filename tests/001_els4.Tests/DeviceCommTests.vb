Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports els4

' Device communication jobs of els4 behind its demo licence (which disables the device menus and
' buttons): Karten lesen and the NetManager configuration of the device dialog, run as the menu
' item and the dialog run them after the licence check, against the device stand-in (stubs/devsim) playing an ACM door
' device (type 32) on a free UDP port of 127.0.0.1; the device row is written by the program's
' own routines and points there. Message boxes are read and answered as a user would.
Public Class DeviceCommTests
    Implements IClassFixture(Of StartFixture), IDisposable

    Private Const DevTyp As String = "32"
    Private Const DevSNr As String = "000012AD"
    Private ReadOnly fx As StartFixture
    Private ReadOnly Sim As Process
    Private ReadOnly Port As Integer
    Private ReadOnly Messages As New List(Of String)

    Public Sub New(ByVal f As StartFixture)
        fx = f
        Dim u As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Port = CType(u.Client.LocalEndPoint, IPEndPoint).Port
        u.Close()
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Path.GetDirectoryName(New Uri(GetType(DeviceCommTests).Assembly.CodeBase).LocalPath), "devsim.exe") & """ /dev=" & DevTyp & DevSNr & " /dev=12" & DevSNr & " /tcp=0 /thk=0 /udp=" & Port)
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Sim = Process.Start(psi)
        Assert.Equal("ready", Sim.StandardOutput.ReadLine())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Sim.StandardInput.WriteLine("quit")
        If Not Sim.WaitForExit(5000) Then Sim.Kill()
    End Sub


    ''' <summary>Login, els4F's start jobs, then the device row with its IP address and port.</summary>
    Private Function PrepareDevice(Optional ByVal typ As String = DevTyp) As Integer
        LoginWithConfig(fx)
        Assert.True(ELS_4.DEMO_VERSION)
        ELS_4.xLG_DB = 1
        Assert.True(HISTORY1.Read_EventDesc(), "Read_EventDesc" & vbLf & LastMessage())
        Assert.True(DEVICE1.Get_Device_Typen(), "Get_Device_Typen" & vbLf & LastMessage())
        Assert.True(DC.Create_DalbeVio())
        DC.dalbevio.CommObject = DC.xComm1
        DC.dalbevio.SockObject = DC.xSock1
        DC.xSock1.ConnectTimeout = 10
        Dim nr As Integer
        Assert.True(DEVICE1.Insert_Device_Dummy(typ, DevSNr, "devsim", 1, "DBA", 0, 0, nr, True), "Insert_Device_Dummy" & vbLf & LastMessage())
        Assert.True(DEVICE1.Update_DeviceFeldX(typ, nr, "TCP_HostAdresse", "127.0.0.1", "IP", "DBA", True), "TCP_HostAdresse" & vbLf & LastMessage())
        Assert.True(DEVICE1.Update_DeviceFeldX(typ, nr, "TCP_HostPort", CStr(Port), "Port", "DBA", True), "TCP_HostPort" & vbLf & LastMessage())
        Return nr
    End Function

    ''' <summary>
    ''' Runs a job that shows modal forms on an STA thread of its own; each message box it shows
    ''' is read into Messages and answered with answer.
    ''' </summary>
    Private Sub RunOnSta(ByVal answer As DialogResult, ByVal job As ThreadStart)
        Els4Test.RunOnSta(Messages, answer, job)
    End Sub

    ''' <summary>
    ''' Karten lesen of two cards whose persons are known (the demo licence's person limit refuses
    ''' new ones): each card is listed, its time zone becomes the person's right on the device and
    ''' its validity the person's, without the question of a failed take-over (LG(563)).
    ''' </summary>
    <Theory>
    <InlineData("32")>
    <InlineData("12")>
    Public Sub ReadCardsListsTheCardsWrittenBefore(ByVal typ As String)
        Dim nr As Integer = PrepareDevice(typ)
        ' the cards' holders (Hitag1), valid from yesterday on
        For k As Integer = 1 To 2
            Exec("delete from quadalin.Device_Rechte where StammNr=?", 9950 + k)
            Exec("delete from quadalin.Stamms where StammNr=?", 9950 + k)
            Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, gesperrt, Gueltig_von, Gueltig_bis, ST_S1, ST_I1, ST_I2, MandantNr, LetzteAenderung_von) values (?, '01', '01', ?, ?, 'Lesetest', 'Lea', 0, ?, ?, 0, 0, 0, 0, 'DBA')",
                 9950 + k, (&H12345670 + k).ToString("X8"), CStr(9950 + k), Today.AddDays(-1), Today.AddYears(1))
        Next
        ' two cards written as the data transfer writes them ("F", block 1), validity as ddMMyyHHmm
        With DC.dalbevio
            .DeviceCount = 1
            .KeyCount = 2
            .KeyDevice = 1
            .Set_DevKeyCntBuf(1, 2)
            For k As Integer = 1 To 2
                .Set_KeyBuf(1, k, 1, &H12345670 + k, 1)
                .Set_KeyBuf_OEM(1, k, 0, DATE_CHK.ShortDateTimeDbToDouble(Today.ToString("yyyy-MM-dd HH:mm")), DATE_CHK.ShortDateTimeDbToDouble(Today.AddYears(1).ToString("yyyy-MM-dd HH:mm")), 0, 0)
            Next
        End With
        Dim ret As String = ""
        Assert.True(DC.Send_DalbeVio("127.0.0.1", CStr(Port), typ, DevSNr, "devsim", "F", 1, 0, False, ret), ret & vbLf & LastMessage())

        ' Datenübertragung > Karten lesen after the device selection; its question answered Yes
        ' (the start fixture's unattended mode would answer it Ok, which reads nothing)
        Dim shown As New List(Of String)
        Dim taken As New List(Of String)
        Dim labels As New List(Of String)
        Dim DbError As Boolean
        ELS_4.AUTO_DB_BACKUP = False
        Try
            RunOnSta(DialogResult.Yes, Sub()
                                           ' the dialog's texts as it goes
                                           With Global.els4.My.MyProject.Forms.carddevF
                                               AddHandler .lblCardsInfo.TextChanged, Sub(s, e) labels.Add(CType(s, Label).Text)
                                           End With
                                           DEVICE1.Execute_CarddevX(CStr(nr))
                                           ' the list the read leaves in cardreadF (a default form of this thread)
                                           With Global.els4.My.MyProject.Forms.cardreadF.lvCardread
                                               For i As Integer = 0 To .ListItems.Count - 1
                                                   shown.Add(.ListItems(i).Name)
                                               Next
                                           End With
                                       End Sub)
        Finally
            ELS_4.AUTO_DB_BACKUP = True
        End Try
        ' each person's right on the device and validity
        For k As Integer = 1 To 2
            Dim w As String = "where StammNr=" & (9950 + k) & " and DeviceNr=" & nr
            taken.Add(ELS_4.Get_Field("quadalin.VDevice_Rechte", "ZeitzonenNr", w, DbError) & " " & Left(ELS_4.Get_Field("quadalin.VDevice_Rechte", "Gueltig_von", w, DbError), 10))
        Next
        Exec("delete from quadalin.Device_Rechte where StammNr in (9951, 9952)")
        Exec("delete from quadalin.Stamms where StammNr in (9951, 9952)")
        Dim info As String = String.Join(vbLf, shown.Concat(taken).Concat(Messages))
        ' each card listed under its key: type.serial.device
        Assert.True(shown.Contains("T-01.12345671." & nr), info)
        Assert.True(shown.Contains("T-01.12345672." & nr), info)
        ' taken over without the question of a failed block
        Assert.False(Messages.Any(Function(m) m.Contains(ELS_4.LG(563))), info)
        ' (a type-12 card, type, serial and zone, carries no validity: the person's stays)
        Dim d As String = If(typ = "12", Today.AddDays(-1), Today).ToString("yyyy-MM-dd")
        Assert.Equal({"1 " & d, "1 " & d}, taken)
        ' the cards read are stored, not written
        Assert.Contains("Transponder werden gespeichert .........." & vbCrLf & "Bitte warten ...", labels)
    End Sub

    ''' <summary>
    ''' Konfiguration > Geräte, Ändern, IP page of TCP server devices (IP kind 1): an address that
    ''' no other device uses is saved with OK; a second TCP server given the same address gets the
    ''' conflict message, which names the first, and keeps its own; an IP client (kind 2) may
    ''' share it.
    ''' </summary>
    <Fact>
    Public Sub NewAddressIsSavedAndASecondServerOnItIsRefused()
        Dim devs() As Integer = {PrepareDevice(), 0, 0}
        Dim DbError As Boolean
        Dim addr As String = "127.0.37.2"
        Assert.Equal(0, ELS_4.Get_Count("quadalin.Devices", "where TCP_HostAdresse='" & addr & "'", 0, DbError))
        Assert.True(DEVICE1.Insert_Device_Dummy(DevTyp, "000012AE", "devsim 2", 1, "DBA", 0, 0, devs(1), True), LastMessage())
        Assert.True(DEVICE1.Insert_Device_Dummy(DevTyp, "000012AF", "devsim 3", 1, "DBA", 0, 0, devs(2), True), LastMessage())
        Dim stored As New List(Of String)
        Dim before As Integer = LastMessage().Length, shown, first As String
        Try
            For Each n As Integer In devs
                Assert.True(DEVICE1.Update_DeviceFeldX(DevTyp, n, "TCP_HostAdresse", "127.0.0.1", "IP", "DBA", True), LastMessage())
                ' a port the dialog takes (1024-32767)
                Assert.True(DEVICE1.Update_DeviceFeldX(DevTyp, n, "TCP_HostPort", "10001", "Port", "DBA", True), LastMessage())
                Assert.True(DEVICE1.Update_DeviceFeldX(DevTyp, n, "DX_S0", If(n = devs(2), "2", "1"), "IP", "DBA", True), LastMessage())
            Next
            RunOnSta(DialogResult.OK, Sub()
                                          ' Konfiguration > Geräte in the main window, whose lists OK updates
                                          Dim m As els4F = MainWindow()
                                          m.Select_tv1("tvlv-geraet_X1", False, False)
                                          Application.DoEvents()
                                          For Each n As Integer In devs
                                              Dim f As deviceF = Global.els4.My.MyProject.Forms.deviceF
                                              ELS_4.deviceF_loaded = False
                                              AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                                          f.TabX.SelectedTab = f._TabX_IP
                                                                                          f.txtEdit(5).Text = addr
                                                                                          f.cmdOk.PerformClick()
                                                                                          ' a refused OK leaves the dialog open
                                                                                          If f.DialogResult = DialogResult.None Then f.Unload()
                                                                                      End Sub)
                                              DEVICE1.Edit_Device(n)
                                              f.Dispose()
                                          Next
                                      End Sub)
            ' the messages go to els4.err in the unattended mode
            shown = LastMessage().Substring(before)
            first = DEVICE1.Get_LeserName20(devs(0))
            For Each n As Integer In devs
                stored.Add(ELS_4.Get_Field("quadalin.Devices", "TCP_HostAdresse", "where DeviceNr=" & n, DbError))
            Next
        Finally
            Exec("delete from quadalin.Device_History where DeviceNr in (?, ?, ?)", devs(0), devs(1), devs(2))
            Exec("delete from quadalin.Devices where DeviceNr in (?, ?, ?)", devs(0), devs(1), devs(2))
        End Try
        Assert.True(stored.SequenceEqual({addr, "127.0.0.1", addr}), String.Join(" ", stored) & vbLf & shown)
        ' the conflict message names the address and the first device
        Assert.Contains(ELS_4.LG(209) & ": " & addr, shown)
        Assert.Contains("(" & first & ")", shown)
    End Sub

    ''' <summary>
    ''' Device dialog > IP > NetManager (conf_ipF) of a NetManager device (IP kind 2) on a line of
    ''' this machine: configured, the device dialog closed with OK, opened anew and configured again
    ''' with another mask and gateway, each time Konfigurieren as a user clicks it, against a
    ''' NetManager of devsim on its ports 19000/19001 (the 005 and 010 NetManager tests use them
    ''' too: run one at a time); the broadcasts go to this machine (setting of the skwsock4
    ''' stand-in). The line's port server is handed over only with the licence's line option
    ''' (ELSLINE_ONLINE2): tried behind that check, with the flag set as Get_ELS_Config sets it.
    ''' </summary>
    <Fact>
    Public Sub NetManagerConfigurationIsKeptForTheNextDialog()
        Dim nr As Integer = PrepareDevice()
        Dim DbError As Boolean
        Dim line As Integer = 16
        While ELS_4.Get_Count("quadalin.Lines", "where LineNr=" & line, 0, DbError) > 0 : line -= 1 : End While
        Exec("insert into quadalin.Lines (LineNr, PC_Name, Beschreibung, LX_I2) values (?, ?, 'NetManager-Test', ?)", line, Environment.MachineName, 19100 + line)
        Dim ipf As New IP_FCT
        Assert.True(DEVICE1.Update_DeviceFeldX(DevTyp, nr, "DX_S0", "2", "IP", "DBA", True), LastMessage())
        Assert.True(DEVICE1.Update_DeviceFeldX(DevTyp, nr, "DX_I1", CStr(ipf.IpToLong("255.255.0.0")), "IP", "DBA", True), LastMessage())
        Assert.True(DEVICE1.Update_DeviceFeldX(DevTyp, nr, "DX_I2", CStr(ipf.IpToLong("127.0.0.254")), "IP", "DBA", True), LastMessage())
        Assert.True(DEVICE1.Update_DeviceFeldX(DevTyp, nr, "LineNr", CStr(line), "Linie", "DBA", True), LastMessage())
        Environment.SetEnvironmentVariable("SKWSOCK4_BROADCAST", "127.0.0.1")
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Path.GetDirectoryName(New Uri(GetType(DeviceCommTests).Assembly.CodeBase).LocalPath), "devsim.exe") & """ /nm=C012AB34CD /tcp=0")
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Dim nm As Process = Process.Start(psi)
        Dim kept As New List(Of String)
        Dim results As New List(Of DialogResult)
        Dim paras As New List(Of String)
        Dim fields As New List(Of String)
        Dim label As String = ""
        Try
            Assert.Equal("ready", nm.StandardOutput.ReadLine())
            ELS_4.ELSLINE_ONLINE2 = True
            RunOnSta(DialogResult.OK, Sub()
                                          For run As Integer = 1 To 2
                                              Dim c As conf_ipF = Global.els4.My.MyProject.Forms.conf_ipF
                                              Dim given() As String = If(run = 1, {"255.255.252.0", "127.0.0.30"}, {"255.255.255.192", "127.0.0.29"})
                                              AddHandler c.Shown, Sub()
                                                                      ' what the dialog offers: the device's stored mask and gateway
                                                                      paras.Add(c.txtMask.Text & " " & c.txtGate.Text)
                                                                      c.txtMask.Text = given(0)
                                                                      c.txtGate.Text = given(1)
                                                                      ' an address typed into its box, as keys
                                                                      For Each ch As Char In "127.0.0.7"
                                                                          GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c.txtIP, {Message.Create(c.txtIP.Handle, &H102, New IntPtr(AscW(ch)), IntPtr.Zero)})
                                                                      Next
                                                                      ' Mono's Windows Forms context posts to the thread of the first
                                                                      ' control (the start fixture's, gone), not to this one: without a
                                                                      ' context the winsock stand-in raises its events where they arrive
                                                                      SynchronizationContext.SetSynchronizationContext(Nothing)
                                                                      c.cmdOk.PerformClick()
                                                                      results.Add(c.DialogResult)
                                                                      ' a failed run leaves the dialog open with its error
                                                                      If c.DialogResult = DialogResult.None Then paras.Add(c.lblStatus.Text) : c.cmdEsc.PerformClick()
                                                                  End Sub
                                              ' the device dialog opened anew, its button run as the demo licence keeps it disabled
                                              Dim f As deviceF = Global.els4.My.MyProject.Forms.deviceF
                                              ELS_4.deviceF_loaded = False
                                              AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                                          ' the IP page's lines of the module (the second time: as the first run left them)
                                                                                          label = f.lblEdit(39).Text
                                                                                          GetType(deviceF).GetMethod("cmdConfigIPDevice_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.cmdConfigIPDevice, EventArgs.Empty})
                                                                                          ' the mask and gateway the device dialog shows after it
                                                                                          fields.Add(f.txtEdit(15).Text & " " & f.txtEdit(16).Text)
                                                                                          f.cmdOk.PerformClick()
                                                                                      End Sub)
                                              DEVICE1.Edit_Device(nr)
                                              f.Dispose()
                                          Next
                                      End Sub)
            nm.StandardInput.WriteLine("show")
            Do
                Dim s As String = nm.StandardOutput.ReadLine()
                If s Is Nothing OrElse s = "ok" Then Exit Do
                kept.Add(s)
            Loop
        Finally
            ELS_4.ELSLINE_ONLINE2 = False
            nm.StandardInput.WriteLine("quit")
            If Not nm.WaitForExit(5000) Then nm.Kill()
            Exec("update quadalin.Devices set LineNr=0 where DeviceNr=?", nr)     ' a line with devices stays
            Exec("delete from quadalin.Lines where LineNr=?", line)
        End Try
        Dim dxc3 As String = ELS_4.Get_Field("quadalin.Devices", "DX_C3", "where DeviceNr=" & nr, DbError)
        Dim row As String = ipf.LongToIP(ELS_4.Get_Result("quadalin.Devices", "DX_I1", "where DeviceNr=" & nr, DbError)) & " " & ipf.LongToIP(ELS_4.Get_Result("quadalin.Devices", "DX_I2", "where DeviceNr=" & nr, DbError))
        Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        Dim info As String = String.Join(vbLf, paras.Concat(kept).Concat(Messages)) & vbLf & LastMessage()
        Assert.True(results.SequenceEqual({DialogResult.OK, DialogResult.OK}), info)
        ' each dialog offers, and the device dialog and its row keep, what the module last answered
        Assert.Equal({"255.255.0.0 127.0.0.254", "255.255.252.0 127.0.0.30"}, paras)
        Assert.Equal({"255.255.252.0 127.0.0.30", "255.255.255.192 127.0.0.29"}, fields)
        Assert.Equal("255.255.255.192 127.0.0.29", row)
        ' the module keeps the device's address (the box is read-only) and its label number is shown
        Assert.Contains(kept, Function(k) k.StartsWith("netmanager T 7F000001"))
        Assert.Contains(ELS_4.LG(1333) & ": 12??0113517", label)
        ' the manager found (type, serial, version) and its key, as the line server reads them
        Assert.Matches("^C012AB34CD0106[0-9A-F]{32}$", dxc3)
        ' the module sends to the line's port server: its port and this machine's address
        Dim ip() As Byte = Dns.GetHostEntry(Environment.MachineName).AddressList.First(Function(a) a.AddressFamily = AddressFamily.InterNetwork).GetAddressBytes()
        Assert.Contains("netmanager Q " & (19100 + line).ToString("X4") & String.Concat(ip.Select(Function(x) x.ToString("X2"))), kept)
    End Sub

End Class
