Imports System.Data.Odbc
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports els4

' The device jobs of els4 that go to a programming reader, a modem and a handheld, behind the
' demo licence (which disables the device menus): each run as its menu item or button runs it
' after the licence check, against the device stand-in (stubs/devsim) on a pseudo-terminal (its
' path as COMn in [Settings] of the els4.ini beside the program) or on 127.0.0.1. The device rows
' are written by the program's own routines. Message boxes are read and answered as a user would.
Public Class DeviceJobs2Tests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private ReadOnly Messages As New List(Of String)

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub


    ''' <summary>Login and what els4F_Shown reads after its licence checks.</summary>
    Private Sub Login()
        LoginForJobs(fx)
        Assert.True(ELS_4.DEMO_VERSION)
        DC.xSock1.ConnectTimeout = 10
    End Sub



    ''' <summary>
    ''' Runs a job that shows modal forms on an STA thread of its own; each message box it shows
    ''' is read into Messages and answered with answer.
    ''' </summary>
    Private Sub RunOnSta(ByVal answer As DialogResult, ByVal job As ThreadStart)
        Dim ex As Exception = Nothing
        Dim t As New Thread(Sub()
                                Dim tm As System.Windows.Forms.Timer = AnswerMessageBoxes(Function(text)
                                                                                              Messages.Add(text)
                                                                                              ' the question of a replacement (Yes, No, Cancel): No
                                                                                              Return If(text.StartsWith(ELS_4.LG(1397)), DialogResult.No, answer)
                                                                                          End Function,
                                                                                          Sub(w)
                                                                                              If TypeOf w Is handheldF AndAlso CStr(w.Tag) = "done" Then
                                                                                                  ' the transfer's list of the devices done, closed with Fertig
                                                                                                  Messages.Add(w.Text)
                                                                                                  CType(w, handheldF).cmdEsc.PerformClick()
                                                                                              ElseIf TypeOf w Is gueltigx4F Then
                                                                                                  ' the validity's end, as offered
                                                                                                  CType(w, gueltigx4F).cmdOk.PerformClick()
                                                                                              ElseIf TypeOf w Is lvselF Then
                                                                                                  ' a device choice: all devices offered
                                                                                                  Dim l As lvselF = CType(w, lvselF)
                                                                                                  l.cmdSetAll.PerformClick() : l.cmdOk.PerformClick()
                                                                                              ElseIf TypeOf w Is searchstammF AndAlso w.Visible Then
                                                                                                  ' the person whose transponder is replaced: searched by name, chosen
                                                                                                  Dim p As searchstammF = CType(w, searchstammF)
                                                                                                  If p.lstFound.Items.Count = 0 Then p.txt1(0).Text = "Hitagrecht" Else p.lstFound.SetSelected(0, True)
                                                                                                  p.cmdOk.PerformClick()
                                                                                              End If
                                                                                          End Sub)
                                Try
                                    job()
                                Catch e As Exception
                                    ex = e
                                End Try
                                tm.Stop()
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        ELS_4.AUTO_DB_BACKUP = False
        Try
            t.Start()
            Assert.True(t.Join(180000), "job hangs" & vbLf & String.Join(vbLf, Messages) & vbLf & LastMessage())
        Finally
            ELS_4.AUTO_DB_BACKUP = True
        End Try
        If ex IsNot Nothing Then Throw New Exception("job failed", ex)
    End Sub

    ''' <summary>
    ''' Datenübertragung > Daten schreiben for a handheld (type 04) on the handheld port, COM7 of
    ''' els4.ini: progselF confirmed with its preset steps, progdevF writes them into the handheld.
    ''' </summary>
    <Fact>
    Public Sub HandheldTransferWritesIntoTheHandheld()
        Login()
        Dim pty As String = ""
        Dim sim As Process = StartSim("/dev=04000000AB /tcp=0 /thk=0 /udp=0 /pty", pty)
        Try
            ELS_4.WriteIniString(ELS_4.ELS4_Inifile, "Settings", "COM7", pty)
            DC.xxCOM(1) = 7                             ' Handheld_ComPort of els4.ini, read by els4F_Shown
            Dim DbError As Boolean
            Dim nr As Integer = DeviceRow("04", "000000AB", "Handheld")
            ' an area (type FF) with an offline door device (status 0) of a type the handheld
            ' carries data to; the area is removed afterwards (Finally)
            Dim area As Integer = DeviceRow("FF", "000000B1", "Bereich Handheld")
            Dim door As Integer = DeviceRow("12", "000000B3", "Tür Handheld", 0)
            Dim ins, upd As Integer
            If ELS_4.Get_Count("quadalin.Device_Zuordnung", "where HandheldNr=" & area & " and DeviceNr=" & door, 0, DbError) = 0 Then
                Assert.True(DEVICE1.Insert_Device_Zuordnung(area, door, "DBA", 0, True, ins, upd), "Insert_Device_Zuordnung" & vbLf & LastMessage())
            End If
            If ELS_4.Get_Count("quadalin.Zeitzonen", "where ZeitzonenNr=1", 0, DbError) = 0 Then
                Assert.True(ZEITZONE1.Insert_Zeitzone_Dummy(1, "DBA", True), "Insert_Zeitzone_Dummy" & vbLf & LastMessage())
            End If
            RunOnSta(DialogResult.OK, Sub()
                                          Dim p As progselF = Global.els4.My.MyProject.Forms.progselF
                                          AddHandler p.Shown, Sub() p.BeginInvoke(Sub() p.cmdOk.PerformClick())
                                          DEVICE1.Execute_Progdev(CStr(nr), "04", "Handheld")
                                      End Sub)
            Dim kept As List(Of String) = Show(sim)
            ' the time zone written into the handheld, and the list of the devices done shown
            Assert.True(kept.Any(Function(s) s.StartsWith("zone 1 ")), String.Join(vbLf, kept.Concat(Messages)) & vbLf & LastMessage())
            Assert.Contains(ELS_4.LG(332) & " <Handheld>", Messages)
        Finally
            StopSim(sim)
            DC.CloseComm(DC.xComm1)
            ' Bereiche numbers a new area as the highest FF serial plus one, read as a decimal
            ' number: the area of serial 000000B1 would leave it at 00000001 for good
            Exec("delete from quadalin.Device_Zuordnung where HandheldNr in (select DeviceNr from quadalin.Devices where DeviceTyp='FF' and DeviceSerienNr='000000B1')")
            Exec("delete from quadalin.Device_History where DeviceTypSNr='FF000000B1'")
            Exec("delete from quadalin.Devices where DeviceTyp='FF' and DeviceSerienNr='000000B1'")
        End Try
    End Sub

    ''' <summary>
    ''' The same transfer for a PDA handheld (type 08), which carries the doors of the newer
    ''' families: for an ACM door (type 32, offline, in an area) DC.Send_DalbeVio sends the
    ''' handheld's "F" as "D8", which carries one person's card into the handheld.
    ''' </summary>
    <Fact>
    Public Sub PdaTransferCarriesTheCardOfAnAcmDoor()
        Login()
        Dim pty As String = ""
        Dim sim As Process = StartSim("/dev=08000000AC /tcp=0 /thk=0 /udp=0 /pty", pty)
        Dim s As Integer
        Try
            ELS_4.WriteIniString(ELS_4.ELS4_Inifile, "Settings", "COM7", pty)
            DC.xxCOM(1) = 7
            Dim DbError, ins, upd As Boolean
            Dim nr As Integer = DeviceRow("08", "000000AC", "PDA")
            Dim area As Integer = DeviceRow("FF", "000000B2", "Bereich PDA")
            Dim door As Integer = DeviceRow("32", "000000B4", "Tür PDA", 0)
            Assert.True(DEVICE1.Insert_Device_Zuordnung(area, door, "DBA", 0, True, 0, 0), "Insert_Device_Zuordnung" & vbLf & LastMessage())
            If ELS_4.Get_Count("quadalin.Zeitzonen", "where ZeitzonenNr=1", 0, DbError) = 0 Then
                Assert.True(ZEITZONE1.Insert_Zeitzone_Dummy(1, "DBA", True), "Insert_Zeitzone_Dummy" & vbLf & LastMessage())
            End If
            Assert.True(STAMM1.Insert_Stamm_Dummy(-1, "01", "01", "7D8000B4", "Handheld", "Hanna", "", "", "", "", "DBA", 0, s, True), LastMessage())
            Assert.True(STAMM1.Insert_Device_Rechte(s, door, 1, "DBA", 0, False, True, False, True, ins, upd), LastMessage())
            Dim labels As New List(Of String)
            RunOnSta(DialogResult.OK, Sub()
                                          Dim p As progselF = Global.els4.My.MyProject.Forms.progselF
                                          AddHandler p.Shown, Sub() p.BeginInvoke(Sub() p.cmdOk.PerformClick())
                                          ' the steps as the transfer's dialog names them
                                          AddHandler Global.els4.My.MyProject.Forms.progdevF.lblProgdevInfo.TextChanged, Sub(l, e) labels.Add(CType(l, Label).Text)
                                          DEVICE1.Execute_Progdev(CStr(nr), "08", "PDA")
                                      End Sub)
            Dim kept As List(Of String) = Show(sim)
            ' the card for the door (type, serial), in time zone 1
            Assert.True(kept.Any(Function(c) c.StartsWith("cards 32000000B4017D8000B401")), String.Join(vbLf, kept.Concat(Messages)) & vbLf & LastMessage())
            ' the device descriptions' step (Prepare_DeviceDesc) names them, as its option does
            Assert.True(labels.Contains("<PDA>" & vbCrLf & "Gerätebezeichnungen .........." & vbCrLf & ELS_4.LG(611)), String.Join(vbLf, labels))
            ' and the transponders' step (F) says that the handheld is written, not read
            Assert.True(labels.Contains("<PDA>" & vbCrLf & "Handheld wird beschrieben .........." & vbCrLf & ELS_4.LG(611)), String.Join(vbLf, labels))
        Finally
            StopSim(sim)
            DC.CloseComm(DC.xComm1)
            Exec("delete from quadalin.Device_Rechte where StammNr=?", s)
            Exec("delete from quadalin.Stamm_History where StammNr=?", s)
            Exec("delete from quadalin.Stamms where StammNr=?", s)
            Exec("delete from quadalin.Device_Zuordnung where HandheldNr in (select DeviceNr from quadalin.Devices where DeviceTyp='FF' and DeviceSerienNr='000000B2')")
            Exec("delete from quadalin.Device_History where DeviceTypSNr in ('FF000000B2', '32000000B4', '08000000AC')")
            Exec("delete from quadalin.Devices where DeviceTyp='FF' and DeviceSerienNr='000000B2' or DeviceTyp='32' and DeviceSerienNr='000000B4' or DeviceTyp='08' and DeviceSerienNr='000000AC'")
        End Try
    End Sub

    ''' <summary>
    ''' Geräte-Kommunikation > Modem verbinden (Connect_Modem) for a modem row (type 0A) with an ACM
    ''' door device behind it, the modem on its port Mod_ISDN_ComPort, COM6 of els4.ini: the dial-in
    ''' lists the device, Programmieren writes its data, Lesen reads its events, Schliessen hangs up.
    ''' </summary>
    <Fact>
    Public Sub ModemDialInWritesDataAndReadsEvents()
        Login()
        Dim pty As String = ""
        Dim sim As Process = StartSim("/dev=32000012C1 /tcp=0 /thk=0 /udp=0 /modem", pty)
        Dim devices, afterRead As Integer
        Dim kept As List(Of String)
        Try
            ELS_4.WriteIniString(ELS_4.ELS4_Inifile, "Settings", "COM6", pty)
            DC.xxCOM(3) = 6                             ' Mod_ISDN_ComPort of els4.ini, read by els4F_Shown
            Dim DbError As Boolean
            Dim modem As Integer = DeviceRow("0A", "00000090", "Modem")    ' a serial of the decimal form Insert_Device numbers modems by
            ' the dial prefix and the number of the modem dialog
            Assert.True(DEVICE1.Update_DeviceFeldX("0A", modem, "DX_C1", "at x3 dt 0,,,", "Modem", "DBA", True), LastMessage())
            Assert.True(DEVICE1.Update_DeviceFeldX("0A", modem, "DX_C2", "0301234", "Modem", "DBA", True), LastMessage())
            Dim door As Integer = DeviceRow("32", "000012C1", "Tür Modem")
            Dim ins, upd As Integer
            If ELS_4.Get_Count("quadalin.Device_Zuordnung", "where HandheldNr=" & modem & " and DeviceNr=" & door, 0, DbError) = 0 Then
                Assert.True(DEVICE1.Insert_Device_Zuordnung(modem, door, "DBA", 0, True, ins, upd), "Insert_Device_Zuordnung" & vbLf & LastMessage())
            End If
            ' the device's event filter lets every event group and event through
            Assert.True(DEVICE1.Update_DeviceFeldX("32", door, "SP_EreigLogs", New String("1"c, 16), "SP", "DBA", True), LastMessage())
            Assert.True(DEVICE1.Update_DeviceFeldX("32", door, "SP_Ereignis", New String("1"c, 256), "SP", "DBA", True), LastMessage())
            If ELS_4.Get_Count("quadalin.Zeitzonen", "where ZeitzonenNr=1", 0, DbError) = 0 Then
                Assert.True(ZEITZONE1.Insert_Zeitzone_Dummy(1, "DBA", True), "Insert_Zeitzone_Dummy" & vbLf & LastMessage())
            End If
            ' a card at the door (a card of its own, so that the event is no double of an earlier run's)
            sim.StandardInput.WriteLine("card 01C1" & Now.ToString("HHmmss"))
            Assert.Equal("ok", sim.StandardOutput.ReadLine())
            RunOnSta(DialogResult.OK, Sub()
                                          Dim p As progselF = Global.els4.My.MyProject.Forms.progselF
                                          AddHandler p.Shown, Sub() p.BeginInvoke(Sub() p.cmdOk.PerformClick())
                                          MODEM1.Connect_Modem(modem)
                                          Dim m As modemconnectF = Global.els4.My.MyProject.Forms.modemconnectF
                                          PumpUntil(Function() DC.ModemProgIsActive OrElse Not m.Visible, 30)
                                          devices = m.lvDevices.ListItems.Count
                                          If devices = 0 Then m.Unload() : Return
                                          m.lvDevices.ListItems(0).Selected = True
                                          m.cmdAction(1).PerformClick()       ' Programmieren
                                          m.cmdAction(2).PerformClick()       ' Lesen
                                          PumpUntil(Function() HISTORY1.historyFX_loaded(1), 30)
                                          If HISTORY1.historyFX_loaded(1) Then
                                              HISTORY1.historyFX(1).Dispose()
                                              HISTORY1.historyFX_loaded(1) = False
                                          End If
                                          m.cmdAction(6).PerformClick()       ' Schliessen: hang up
                                          PumpUntil(Function() Not m.Visible, 30)
                                      End Sub)
            kept = Show(sim)
        Finally
            StopSim(sim)
            DC.CloseComm(DC.xComm1)
        End Try
        Dim info As String = String.Join(vbLf, kept.Concat(Messages)) & vbLf & LastMessage()
        Assert.True(devices = 1, info)
        ' the time zone written into the door device, its event read and stored
        Assert.True(kept.Any(Function(s) s.StartsWith("zone 1 ")), info)
        Assert.Contains("events 0", kept)
        Assert.True(Messages.Contains(ELS_4.LG(624)), info)
    End Sub

    ''' <summary>
    ''' Datenübertragung > Karten lesen with outlying sites and two modems listed (their question
    ''' answered No): each modem is dialled in turn, not only the first.
    ''' </summary>
    <Fact>
    Public Sub CardReadingDialsEveryModemListed()
        Login()
        Dim pty As String = ""
        Dim sim As Process = StartSim("/dev=3200004181 /tcp=0 /thk=0 /udp=0 /modem", pty)
        Dim labels As New List(Of String)
        Dim modems(1) As Integer
        Dim sites As Boolean = ELS_4.AUSSENSTELLEN
        Try
            ELS_4.WriteIniString(ELS_4.ELS4_Inifile, "Settings", "COM6", pty)
            DC.xxCOM(3) = 6                             ' Mod_ISDN_ComPort of els4.ini, read by els4F_Shown
            For k As Integer = 0 To 1
                modems(k) = DeviceRow("0A", "0000419" & k, "Modem 419" & k)
                Assert.True(DEVICE1.Update_DeviceFeldX("0A", modems(k), "DX_C1", "at x3 dt 0,,,", "Modem", "DBA", True), LastMessage())
                Assert.True(DEVICE1.Update_DeviceFeldX("0A", modems(k), "DX_C2", "030123419" & k, "Modem", "DBA", True), LastMessage())
            Next
            ELS_4.AUSSENSTELLEN = True
            RunOnSta(DialogResult.No, Sub()
                                          ' the modems as the device selection lists them
                                          With Global.els4.My.MyProject.Forms.selectF.lvX
                                              .Clear(False)
                                              For Each m As Integer In modems
                                                  .ListItems.Add(m.ToString("00000000"))
                                              Next
                                          End With
                                          With Global.els4.My.MyProject.Forms.carddevF
                                              AddHandler .lblCardsInfo.TextChanged, Sub(s, e) labels.Add(CType(s, Label).Text)
                                          End With
                                          DEVICE1.Execute_CarddevX("")
                                      End Sub)
        Finally
            ELS_4.AUSSENSTELLEN = sites
            StopSim(sim)
            DC.CloseComm(DC.xComm1)
        End Try
        Dim info As String = String.Join(vbLf, labels.Concat(Messages)) & vbLf & LastMessage()
        For k As Integer = 0 To 1
            Dim dialling As String = using1S(ELS_4.LG(832), "Modem 419" & k)
            Assert.True(labels.Any(Function(l) l.Contains(dialling)), info)
        Next
    End Sub

    ''' <summary>
    ''' Hitag-S programming (device dialog of a programming reader, type 35, on UDP at 127.0.0.1) of
    ''' the tag in the reader's field for the person who holds it, then the transponder programming
    ''' check (trsprogcheckF) listing it, and the person dialog showing when it was programmed. Both run only with a licence option that sets the
    ''' intelligent transponder mode (OPTIONEN 8192, as Get_ELS_Config sets PRO_TRSMODE_INTELLIGENT):
    ''' tried behind that check, with the mode set as the option sets it.
    ''' </summary>
    <Fact>
    Public Sub HitagSTagIsProgrammedAndChecked()
        Login()
        Dim StammNr As Integer
        Dim u As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Dim port As Integer = CType(u.Client.LocalEndPoint, IPEndPoint).Port
        u.Close()
        Dim sim As Process = StartSim("/dev=35000012D1 /tcp=0 /thk=0 /udp=" & port, Nothing)
        Dim kept As List(Of String)
        Dim report As String = "", programmed As String = Nothing
        Dim started As Date = Now, gone As Boolean
        Try
            Dim nr As Integer = DeviceRow("35", "000012D1", "Programmierleser")
            Assert.True(DEVICE1.Update_DeviceFeldX("35", nr, "TCP_HostAdresse", "127.0.0.1", "IP", "DBA", True), LastMessage())
            Assert.True(DEVICE1.Update_DeviceFeldX("35", nr, "TCP_HostPort", CStr(port), "Port", "DBA", True), LastMessage())
            ' the person who holds the Hitag-S tag (type 0C), made as the program makes a person of
            ' a card (Insert_Stamm_Dummy: in the intelligent mode with mode 1 and index -1)
            Exec("delete from quadalin.Stamms where TransponderTyp='0C' and TransponderSNr='5A5A12D1'")
            ELS_4.PRO_TRSMODE_INTELLIGENT = True
            Assert.True(STAMM1.Insert_Stamm_Dummy(1, "01", "0C", "5A5A12D1", "Hitagtest", "Hanna", "", "", "", "9922", "DBA", 0, StammNr, True), LastMessage())
            ' the tag was on the blacklist (a person deleted before): programming takes it off
            Exec("insert into quadalin.Stamm_Blacklist (TransponderTypSNr, LetzteAenderung_am) values ('0C5A5A12D1', ?)", Now.AddDays(-1))
            sim.StandardInput.WriteLine("tag 0C5A5A12D1")
            Assert.Equal("ok", sim.StandardOutput.ReadLine())
            Dim rep As String = Path.GetFullPath(ELS_4.TS_SESSION_ID & "HitagSTrsProgCheck.txt")
            If File.Exists(rep) Then File.Delete(rep)
            RunOnSta(DialogResult.OK, Sub()
                                          ' Personen > Sperrliste open, then the device dialog's Hitag-S button
                                          Dim b As blacklistF = Global.els4.My.MyProject.Forms.blacklistF
                                          b.Show()
                                          Dim d As deviceF = Global.els4.My.MyProject.Forms.deviceF
                                          ELS_4.deviceF_loaded = False
                                          AddHandler d.Shown, Sub() d.BeginInvoke(Sub()
                                                                                      GetType(deviceF).GetMethod("cmdTrsProg_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(d, {d.cmdTrsProg, EventArgs.Empty})
                                                                                      d.Unload()
                                                                                  End Sub)
                                          DEVICE1.Edit_Device(nr)
                                          gone = b.IsDisposed AndAlso Not ELS_4.blacklistF_loaded
                                          ' Personen > Transponder-Programmierung prüfen, all listed
                                          Dim c As trsprogcheckF = Global.els4.My.MyProject.Forms.trsprogcheckF
                                          AddHandler c.Shown, Sub() c.BeginInvoke(Sub()
                                                                                      c.chkListAll.Checked = True
                                                                                      c.cmdStart.PerformClick()
                                                                                      ' a failed check leaves the dialog open
                                                                                      If c.DialogResult = DialogResult.None Then c.cmdEsc.PerformClick()
                                                                                  End Sub)
                                          c.ShowDialog()
                                          ' then the person, as Bearbeiten > Ändern opens it
                                          Dim f As stammF = Global.els4.My.MyProject.Forms.stammF
                                          ELS_4.stammF_loaded = False
                                          AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                                      programmed = f.lblEdit(18).Text
                                                                                      f.Close()
                                                                                  End Sub)
                                          STAMM1.Edit_Stamm(StammNr, "01", False)
                                      End Sub)
            kept = Show(sim)
            If File.Exists(rep) Then report = File.ReadAllText(rep)
        Finally
            ELS_4.PRO_TRSMODE_INTELLIGENT = False
            StopSim(sim)
            Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
            Exec("delete from quadalin.Stamm_History where TransponderTypSNr='0C5A5A12D1'")
            Exec("delete from quadalin.Stamm_Blacklist where TransponderTypSNr='0C5A5A12D1'")
            Exec("delete from quadalin.OnlineCmd where Kommando='BL' and Parameter like '0C5A5A12D1%'")
            Exec("delete from quadalin.Journal where Vorgang like '%Hitagtest%'")
            ' the report's editor (stubs/notepad) started by the check
            For Each p As Process In Process.GetProcesses()
                Try
                    If p.StartTime >= started AndAlso File.ReadAllText("/proc/" & p.Id & "/cmdline").Contains("HitagSTrsProgCheck.txt") Then p.Kill()
                Catch ex As Exception
                End Try
            Next
        End Try
        Dim info As String = String.Join(vbLf, kept.Concat(Messages)) & vbLf & LastMessage()
        ' the header block on the tag (zeros until the other blocks are on it), the message that its
        ' validity was written (not 'beendet' whatever the validity dialog chose)
        Assert.True(kept.Any(Function(s) s.StartsWith("tag block 1 ") AndAlso Not s.EndsWith(New String("0"c, 32))), info)
        Assert.True(Messages.Any(Function(m) m.StartsWith("Gültigkeit von Hitagtest, Hanna") AndAlso m.Contains("geschrieben.")), info)
        ' then that it was taken off the blacklist
        Assert.True(Messages.Any(Function(m) m.Contains("Der Transponder stand auf der Sperrliste und wurde daraus entfernt.")), info)
        ' and the open Sperrliste window unloaded, so the menu opens it anew (it stayed open, emptied)
        Assert.True(gone, info)
        ' the check lists the person
        Assert.Contains("Hitagtest", report)
        ' the person dialog gives the tag's programming time (not the text now(*))
        Assert.Matches("^\[@\] : \d\d\.\d\d\.\d{4} \d\d:\d\d$", programmed)
    End Sub

    ' The validity dialog of the Hitag-S programming (gueltigx4F) opened with the choice saved
    ' before, 'Gültig bis morgen', checked, but its date kept the tag's end, which OK then wrote.
    <Fact>
    Public Sub ValidityDialogSetsTheEndOfTheSavedChoice()
        Assert.True(fx.Started, "MainInit" & vbLf & LastMessage())
        Dim was As String = GetSetting(ELS_4.AppTitle, "Settings", "gueltigx4F_opt", "?")
        SaveSetting(ELS_4.AppTitle, "Settings", "gueltigx4F_opt", "2")
        Dim bis As Date
        Try
            RunOnSta(DialogResult.OK, Sub()
                                          Dim f As New gueltigx4F
                                          ' the tag's end, as DEVICE2.SelectStammValidTo gives it
                                          f.dtBis.Value = Today.AddYears(1)
                                          AddHandler f.Shown, Sub() f.BeginInvoke(Sub() f.cmdOk.PerformClick())
                                          f.ShowDialog()
                                          bis = f.dtBis.Value
                                          f.Dispose()
                                      End Sub)
        Finally
            If was = "?" Then DeleteSetting(ELS_4.AppTitle, "Settings", "gueltigx4F_opt") Else SaveSetting(ELS_4.AppTitle, "Settings", "gueltigx4F_opt", was)
        End Try
        Assert.Equal(Today.AddDays(1).Add(New TimeSpan(23, 50, 59)), bis)
    End Sub

    ''' <summary>
    ''' The Hitag-S programming of a person whose one right does not fit on the tag (a door in
    ''' no area, and no single entries in the transponder config I of the demo licence): the message
    ''' gives the rights written with lg(1399)/lg(1400) before the failed one; it read "0
    ''' Gruppen-IDs konnten nicht geschrieben werden.". Then a tag of no person programmed as the
    ''' person's replacement (from the main window's device dialog): the reader's "Y" gives the
    ''' number printed on the tag, of which the card number is made (devsim had no "Y", so the
    ''' replacement ended there), and lg(1397)/lg(1398) ask whether the old tag stays as a blocked copy.
    ''' </summary>
    <Fact>
    Public Sub HitagSTagWithAFailedRightNamesTheRightsWritten()
        Login()
        Dim StammNr As Integer
        Dim u As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Dim port As Integer = CType(u.Client.LocalEndPoint, IPEndPoint).Port
        u.Close()
        Dim sim As Process = StartSim("/dev=35000012D5 /tcp=0 /thk=0 /udp=" & port, Nothing)
        Dim DbError, ins, upd, zone As Boolean
        Try
            Dim nr As Integer = DeviceRow("35", "000012D5", "Leser 12D5")
            Assert.True(DEVICE1.Update_DeviceFeldX("35", nr, "TCP_HostAdresse", "127.0.0.1", "IP", "DBA", True), LastMessage())
            Assert.True(DEVICE1.Update_DeviceFeldX("35", nr, "TCP_HostPort", CStr(port), "Port", "DBA", True), LastMessage())
            Dim door As Integer = DeviceRow("36", "000012D6", "Tür 12D6")
            zone = ELS_4.Get_Count("quadalin.Zeitzonen", "where ZeitzonenNr=1", 0, DbError) = 0
            If zone Then
                Assert.True(ZEITZONE1.Insert_Zeitzone_Dummy(1, "DBA", True), "Insert_Zeitzone_Dummy" & vbLf & LastMessage())
            End If
            Exec("delete from quadalin.Stamms where TransponderTyp='0C' and TransponderSNr='5A5A12D5'")
            ELS_4.PRO_TRSMODE_INTELLIGENT = True
            Assert.True(STAMM1.Insert_Stamm_Dummy(1, "01", "0C", "5A5A12D5", "Hitagrecht", "Hanna", "", "", "", "9925", "DBA", 0, StammNr, True), LastMessage())
            Assert.True(STAMM1.Insert_Device_Rechte(StammNr, door, 1, "DBA", 0, False, True, False, True, ins, upd), LastMessage())
            ' first a tag of no person: the question, cancelled, says that OK programs it to replace
            ' a person's transponder (it said 'Bitte die Daten neu schreiben.')
            sim.StandardInput.WriteLine("tag 0C5A5A12D7")
            Assert.Equal("ok", sim.StandardOutput.ReadLine())
            RunOnSta(DialogResult.Cancel, Sub()
                                              ' the main window first, whose start reads the card's caption the
                                              ' person search shows (els4F_Shown: karte) and the licence config again
                                              MainWindow()
                                              ELS_4.PRO_TRSMODE_INTELLIGENT = True
                                              DC.dalbevio.Set_HandheldDevice(0, 0)
                                              DEVICE2.HitagSTrsProg(nr)
                                          End Sub)
            Assert.Contains(Messages, Function(m) m.StartsWith("Transponder 0C.5A5A12D7 ist ungültig.") AndAlso m.Contains("Mit OK wird er als Ersatz für den Transponder einer Person programmiert."))
            sim.StandardInput.WriteLine("tag 0C5A5A12D5")
            Assert.Equal("ok", sim.StandardOutput.ReadLine())
            RunOnSta(DialogResult.OK, Sub()
                                          DC.dalbevio.Set_HandheldDevice(0, 0)
                                          DEVICE2.HitagSTrsProg(nr)
                                      End Sub)
            ' the person's transponder check (GRUPPE1.HitagSTrsProgCheck, the person dialog's
            ' button) counts the devices of the rights and the right that does not fit on the tag;
            ' it read 'Ein Handheld ist zugeordnet.', 'Änderungen: 0', 'Zuordnungen: 1'
            Dim info As String = Nothing, incomplete As Integer
            Assert.True(GRUPPE1.HitagSTrsProgCheck(StammNr, False, info, incomplete), LastMessage())
            Assert.Equal(1, incomplete)
            Assert.Contains("Rechte an einem Gerät." & vbLf & "Auf dem Transponder: 0 [0/0]", info.Replace(vbCr, ""))
            Assert.Contains("Nicht auf dem Transponder: 1", info)
            ' the tag of no person again (its printed number 1A000042), now programmed with OK to
            ' replace the person's: the reader's "Y" gives the number the card number is made of,
            ' then the question whether the old tag stays as a blocked copy, answered No
            sim.StandardInput.WriteLine("tag 0C5A5A12D7 1A000042")
            Assert.Equal("ok", sim.StandardOutput.ReadLine())
            ' the person's tag already on the blacklist (as a blocked person's tag stays on it)
            Exec("insert into quadalin.Stamm_Blacklist (TransponderTypSNr, DeInitialisiert, LetzteAenderung_am) values ('0C5A5A12D5', 0, ?)", Now.AddDays(-1))
            Dim before As Integer = Messages.Count
            RunOnSta(DialogResult.OK, Sub()
                                          DC.dalbevio.Set_HandheldDevice(0, 0)
                                          DEVICE2.HitagSTrsProg(nr)
                                      End Sub)
            Dim replaced As String = String.Join(vbLf, Messages.Skip(before)) & vbLf & LastMessage()
            ' (it read 'Die Person konnte nicht gespeichert werden. (Bitte den Vorgang wiederholen.)')
            Assert.True(Messages.Skip(before).Contains("Den bisherigen Transponder als gesperrte Kopie der Person behalten?" & vbCrLf & " (Ja: gesperrte Kopie, Nein: keine Kopie; er kommt in beiden Fällen auf die Sperrliste)"), replaced)
            ' the person holds the new tag with the card number made of 1A000042, no copy the old
            ' one, which is on the blacklist
            Dim rows As String = ELS_4.Get_Field("quadalin.Stamms", "TransponderTyp||TransponderSNr||'|'||KartenNr||'|'||gesperrt", "where StammNr=" & StammNr, DbError) & " " &
                ELS_4.Get_Field("quadalin.Stamms", "count(*)", "where TransponderTyp='0C' and TransponderSNr='5A5A12D5'", DbError) & " " &
                ELS_4.Get_Field("quadalin.Stamm_Blacklist", "count(*)", "where TransponderTypSNr='0C5A5A12D5'", DbError)
            Assert.True(rows = "0C5A5A12D7|001AM0042|0 0 1", rows & vbLf & replaced)
            ' the journal says it was already on the blacklist (it said 'Sperrliste voll!')
            Dim journal As String = ELS_4.Get_Field("quadalin.Journal", "Vorgang", "where Vorgang like '%Hitagrecht%Sperrliste:%'", DbError)
            Assert.EndsWith("Sperrliste: Ja (Bereits auf der Sperrliste!)", journal)
            ' and that the person's transponder was replaced, as the person's remark does (they said
            ' 'Gesperrt von (...)' and 'Entsperrt von (DBA)' of a person neither blocked nor unblocked)
            Assert.Contains("Transponder ersetzt (0C.5A5A12D5 -> 0C.5A5A12D7)", ELS_4.Get_Field("quadalin.Journal", "Vorgang", "where Vorgang like '%Hitagrecht%->%'", DbError))
            Assert.Contains(" : Neuer Transponder (DBA)", ELS_4.Get_Field("quadalin.Stamms", "Bemerkung", "where StammNr=" & StammNr, DbError))
        Finally
            ELS_4.PRO_TRSMODE_INTELLIGENT = False
            StopSim(sim)
            Exec("delete from quadalin.Device_Rechte where StammNr=?", StammNr)
            Exec("delete from quadalin.OnlineCmd where Kommando in ('DS','ZU','BL') and (StammNr=? or Parameter like '0C5A5A12D%')", StammNr)
            Exec("delete from quadalin.Stamms where StammNr=? or TransponderTyp='0C' and TransponderSNr in ('5A5A12D5','5A5A12D7')", StammNr)
            Exec("delete from quadalin.Stamm_History where TransponderTypSNr in ('0C5A5A12D5','0C5A5A12D7')")
            Exec("delete from quadalin.Stamm_Blacklist where TransponderTypSNr in ('0C5A5A12D5','0C5A5A12D7')")
            Exec("delete from quadalin.Journal where Vorgang like '%Hitagrecht%' or Vorgang like '%12D5%' or Vorgang like '%12D6%' or Vorgang like '%12D7%'")
            Exec("delete from quadalin.Device_History where DeviceTypSNr in ('35000012D5', '36000012D6')")
            Exec("delete from quadalin.Devices where DeviceTyp='35' and DeviceSerienNr='000012D5' or DeviceTyp='36' and DeviceSerienNr='000012D6'")
            If zone Then
                Exec("delete from quadalin.Journal where Vorgang like 'Eingefügt (Zeitzone) : 1 %'")
                Exec("delete from quadalin.Zeitzonen where ZeitzonenNr=1")
            End If
        End Try
        Assert.Contains(Messages, Function(m) m.StartsWith("0 Gruppen-IDs wurden geschrieben." & vbCrLf))
    End Sub

    ''' <summary>
    ''' The person dialog (as Bearbeiten > Ändern opens it) of a Hitag-S person whose tag a door
    ''' reported deinitialised (Sperrliste, DeInitialisiert 1, event 224): the tooltip of its
    ''' blacklist icon says so; it said 'Sperrliste (voll)'.
    ''' </summary>
    <Fact>
    Public Sub DeinitialisedTagIsNamedSoInThePersonDialog()
        Login()
        Dim StammNr As Integer, tip As String = Nothing
        Exec("delete from quadalin.Stamms where TransponderTyp='0C' and TransponderSNr='7E9812D8'")
        Try
            RunOnSta(DialogResult.OK, Sub()
                                          MainWindow()
                                          ELS_4.PRO_TRSMODE_INTELLIGENT = True
                                          Assert.True(STAMM1.Insert_Stamm_Dummy(1, "01", "0C", "7E9812D8", "Deinittest", "Dora", "", "", "", "9821", "DBA", 0, StammNr, True), LastMessage())
                                          Exec("insert into quadalin.Stamm_Blacklist (TransponderTypSNr, DeInitialisiert, LetzteAenderung_am) values ('0C7E9812D8', 1, ?)", Now.AddDays(-1))
                                          Dim f As stammF = Global.els4.My.MyProject.Forms.stammF
                                          ELS_4.stammF_loaded = False
                                          AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                                      tip = f.ToolTip1.GetToolTip(f.picBlacklist1)
                                                                                      f.Close()
                                                                                  End Sub)
                                          STAMM1.Edit_Stamm(StammNr, "01", False)
                                      End Sub)
        Finally
            ELS_4.PRO_TRSMODE_INTELLIGENT = False
            Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
            Exec("delete from quadalin.Stamm_Blacklist where TransponderTypSNr='0C7E9812D8'")
            Exec("delete from quadalin.Journal where Vorgang like '%Deinittest%'")
        End Try
        Assert.StartsWith("Sperrliste (deinitialisiert): ", Trim(tip))
    End Sub

    ''' <summary>
    ''' Karten anzeigen of a door (V10 licence, where the cards are the persons), two cards chosen,
    ''' "Rechte löschen": the question before it asks whether the cards are to be deleted (els4.lg 1012
    ''' asked whether they were to be edited), and Yes deletes both.
    ''' </summary>
    <Fact>
    Public Sub ShownCardsDeletedAreAskedForAsDeleted()
        Login()
        Const nr As Integer = 11601
        Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        Exec("insert into quadalin.Devices values(?,'15','00011601',null,'127.0.0.1','1','Kartentest',0,1000,1,0,0,0,null,null,-256,0,0,null,null,null,null,null,null,null,null,null,1,0,'1111111111111111',repeat('1',256),now(),'DBA',0)", nr)
        For Each s As Integer In {8250, 8251}
            Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, gesperrt, Gueltig_von, Gueltig_bis, ST_S1, ST_I1, ST_I2, MandantNr, LetzteAenderung_von) values (?, '01', '01', ?, ?, 'Kartentest', ?, 0, ?, ?, 0, 0, 0, 0, 'DBA')", s, "7E97" & s, CStr(s), "K" & s, Today.AddDays(-1), Today.AddYears(1))
            Exec("insert into quadalin.Device_Rechte (StammNr, DeviceNr, LetzteAenderung_von) values (?, ?, 'DBA')", s, nr)
        Next
        Dim DbError As Boolean, left As Integer = -1
        Dim v10 As Boolean = ELS_4.V10_VERSION, trs As Boolean = ELS_4.XXX_TRANSPONDER
        ELS_4.V10_VERSION = True : ELS_4.XXX_TRANSPONDER = False
        Try
            RunOnSta(DialogResult.Yes, Sub()
                                           MainWindow()
                                           ELS_4.cardshowF_loaded = False
                                           Dim c As cardshowF = Global.els4.My.MyProject.Forms.cardshowF
                                           DEVICE1.Execute_ShowCardsX(CStr(nr), False, 0, True)
                                           PumpUntil(Function() c.lvCardShow.ListItems.Count = 2, 20)
                                           For Each it As ListViewItem In c.lvCardShow.ListItems
                                               it.Selected = True
                                           Next
                                           c.cmsGrants_Delete_Click(c.cmsGrants_Delete, EventArgs.Empty)
                                           PumpUntil(Function() c.lvCardShow.ListItems.Count = 0, 20)
                                           left = ELS_4.Get_Count("quadalin.Stamms", "where StammNr in (8250,8251)", 0, DbError)
                                           c.Unload()
                                           Application.DoEvents()
                                       End Sub)
        Finally
            ELS_4.V10_VERSION = v10 : ELS_4.XXX_TRANSPONDER = trs
            Exec("delete from quadalin.Device_Rechte where DeviceNr=?", nr)
            Exec("delete from quadalin.Stamm_History where StammNr in (8250,8251)")
            Exec("delete from quadalin.Stamms where StammNr in (8250,8251)")
            Exec("delete from quadalin.Device_History where DeviceNr=?", nr)
            Exec("delete from quadalin.Devices where DeviceNr=?", nr)
            Exec("delete from quadalin.Journal where Vorgang like ?", "%Kartentest%")
        End Try
        Assert.Contains("Wirklich alle ausgewählten Karten löschen?", Messages)
        Assert.Equal(0, left)
    End Sub

End Class
