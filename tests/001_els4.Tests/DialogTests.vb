Imports System.Data.Odbc
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports els4

' The dialogs of els4 that failed in use, each run from what its menu item or button runs, behind
' the demo licence where that disables the menu item: the new-events window after Ereignisse
' lesen (against the device stand-in stubs/devsim playing an ACM door device on 127.0.0.1),
' Zeitauswertung with its Excel export (the Excel stand-in) and without the rows of the person
' before a search, the journal's delete after a cancelled search, the device dialog's OK for a
' new ACM device and its IP page.
Public Class DialogTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub



    ''' <summary>Login and what els4F_Shown reads after its licence checks.</summary>
    Private Sub Login()
        LoginForJobs(fx)
        Assert.True(ELS_4.DEMO_VERSION)
    End Sub

    ''' <summary>
    ''' Runs a job that shows forms on an STA thread of its own; an exception in one of their
    ''' handlers ends the thread's forms and fails the test.
    ''' </summary>
    Private Shared Sub RunOnSta(ByVal job As ThreadStart)
        Dim ex As Exception = Nothing
        Dim h As ThreadExceptionEventHandler = Sub(s, e)
                                                   If ex Is Nothing Then ex = e.Exception
                                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                                       If Not f.InvokeRequired Then f.Dispose()
                                                   Next
                                               End Sub
        Dim t As New Thread(Sub()
                                Try
                                    job()
                                Catch e As Exception
                                    If ex Is Nothing Then ex = e
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        AddHandler Application.ThreadException, h
        Try
            t.Start()
            Assert.True(t.Join(120000), "job hangs" & vbLf & LastMessage())
        Finally
            RemoveHandler Application.ThreadException, h
        End Try
        If ex IsNot Nothing Then Throw New Exception("job failed", ex)
    End Sub

    <Fact>
    Public Sub ReadEventsOpensTheNewEventsWindowWithTheEventsRead()
        Login()
        Dim u As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Dim port As Integer = CType(u.Client.LocalEndPoint, IPEndPoint).Port
        u.Close()
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Path.GetDirectoryName(New Uri(GetType(DialogTests).Assembly.CodeBase).LocalPath), "devsim.exe") & """ /dev=320000D121 /tcp=0 /thk=0 /udp=" & port)
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Dim sim As Process = Process.Start(psi)
        Dim listed As New List(Of String)
        Dim firstOpen As Boolean = True
        Try
            Assert.Equal("ready", sim.StandardOutput.ReadLine())
            ' the device (its events keep it in the database from one run to the next)
            Dim DbError As Boolean
            ' Get_DeviceInfo takes the device's history row at or before the event's minute and
            ' :59, without its fraction: the rows are not written in a minute's last seconds
            PumpUntil(Function() Now.Second < 55, 6)
            Dim nr As Integer = CInt(Val(ELS_4.Get_Field("quadalin.Devices", "DeviceNr", "where DeviceTyp='32' and DeviceSerienNr='0000D121'", DbError)))
            If nr = 0 Then Assert.True(DEVICE1.Insert_Device_Dummy("32", "0000D121", "Dialogtest", 1, "DBA", 0, 0, nr, True), LastMessage())
            Assert.True(DEVICE1.Update_DeviceFeldX("32", nr, "TCP_HostAdresse", "127.0.0.1", "IP", "DBA", True), LastMessage())
            Assert.True(DEVICE1.Update_DeviceFeldX("32", nr, "TCP_HostPort", CStr(port), "Port", "DBA", True), LastMessage())
            ' the device's event filter (Ereignissteuerung) lets every event group and event through
            Assert.True(DEVICE1.Update_DeviceFeldX("32", nr, "SP_EreigLogs", New String("1"c, 16), "SP", "DBA", True), LastMessage())
            Assert.True(DEVICE1.Update_DeviceFeldX("32", nr, "SP_Ereignis", New String("1"c, 256), "SP", "DBA", True), LastMessage())
            DC.xSock1.ConnectTimeout = 10
            ' a card at the door: one access event waits in the device (a card of its own, so that
            ' the event is no double of an earlier run's)
            sim.StandardInput.WriteLine("card 01D1" & Now.ToString("HHmmss"))
            Assert.Equal("ok", sim.StandardOutput.ReadLine())
            ' Ereignisse lesen of this device (as the direct connection calls it): the event dialog
            ' reads and stores the events, then the new-events window lists them
            RunOnSta(Sub()
                         MainWindow()
                         DEVICE1.Read_Events(CStr(nr))
                         PumpUntil(Function() HISTORY1.historyFX_loaded(1), 30)
                         If HISTORY1.historyFX_loaded(1) Then
                             For Each it As ListViewItem In HISTORY1.historyFX(1).lvHistory.ListItems
                                 For Each si As ListViewItem.ListViewSubItem In it.SubItems
                                     listed.Add(si.Text)
                                 Next
                             Next
                             ' a second read: its window takes the place of the first one's
                             Dim first As historyF = HISTORY1.historyFX(1)
                             sim.StandardInput.WriteLine("card 01D2" & Now.ToString("HHmmss"))
                             sim.StandardOutput.ReadLine()
                             DEVICE1.Read_Events(CStr(nr))
                             PumpUntil(Function() HISTORY1.historyFX(1) IsNot first, 30)
                             firstOpen = Application.OpenForms.OfType(Of historyF)().Contains(first)
                             For Each w As historyF In Application.OpenForms.OfType(Of historyF)().ToList()
                                 w.Dispose()
                             Next
                             HISTORY1.historyFX_loaded(1) = False
                         End If
                     End Sub)
        Finally
            sim.StandardInput.WriteLine("quit")
            If Not sim.WaitForExit(5000) Then sim.Kill()
        End Try
        Assert.Contains("Dialogtest", listed)
        Assert.False(firstOpen)
    End Sub

    <Fact>
    Public Sub ZeitauswertungOpensWithBookingsAndExportsThem()
        Login()
        Const StammNr As Integer = 9921
        Exec("delete from quadalin.Ereignisse where EreignisInfoNr in (select EreignisInfoNr from quadalin.Ereignis_Infos where StammNr=?)", StammNr)
        Exec("delete from quadalin.Ereignis_Infos where StammNr=?", StammNr)
        Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
        ' a person who books come and go, and a come and a go of today
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, ZE_Buchung_Ok, MandantNr, LetzteAenderung_von) values (?, '01', '01', '7E992101', '9921', 'Zeittest', 'Zoe', 1, 0, 'DBA')", StammNr)
        Exec("insert into quadalin.Ereignis_Infos (EreignisDatum, StammNr, KartenNr, EreignisInfo, MandantNr) values (now(), ?, '9921', 'Zeittest Zoe', 0)", StammNr)
        For Each b As String() In {New String() {"08:00", "1"}, New String() {"16:30", "2"}}
            Exec("insert into quadalin.Ereignisse (SystemDatum, EreignisDatum, EreignisNr, DeviceNr, StammNr, EreignisInfoNr, ZE_Buchung, MandantNr) select now(), ?, 128, 0, ?, max(EreignisInfoNr), ?, 0 from quadalin.Ereignis_Infos where StammNr=?",
                 Now.ToString("yyyy-MM-dd ") & b(0) & ":00", StammNr, CInt(b(1)), StammNr)
        Next
        Dim listed As Integer
        Dim book As String = Nothing
        Try
            ' Zeitauswertung > Anzeigen on the whole list, then Alle and Excel
            RunOnSta(Sub()
                         MainWindow()
                         Dim f As zeitauswF = Global.els4.My.MyProject.Forms.zeitauswF
                         f.Tag = "Key_nothing"
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                    f.cmdAll.PerformClick()
                                                                    listed = f.lvZA.Count
                                                                    If f.cmdExcel.Enabled Then
                                                                        f.cmdExcel.PerformClick()
                                                                        Dim xl As Excel.Application = CType(GetObject(, "Excel.Application"), Excel.Application)
                                                                        Dim wb As Excel.Workbook = xl.Workbooks(xl.Workbooks.Count)
                                                                        wb.Save()
                                                                        book = File.ReadAllText(wb.FullName)
                                                                    End If
                                                                    f.Unload()
                                                                End Sub)
                         Application.Run(f)
                     End Sub)
        Finally
            Exec("delete from quadalin.Ereignisse where StammNr=?", StammNr)
            Exec("delete from quadalin.Ereignis_Infos where StammNr=?", StammNr)
            Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
        End Try
        Assert.True(listed > 0, LastMessage())
        Assert.NotNull(book)
        ' the person's row with the month's total of the two bookings
        Assert.Contains("Zeittest", book)
        Assert.Contains("08:30", book)
    End Sub

    <Fact>
    Public Sub ZeitauswertungSearchForAnotherPersonDropsTheShownRows()
        Login()
        Const A As Integer = 9890, B As Integer = 9891
        For Each nr As Integer In {A, B}
            Exec("delete from quadalin.Ereignisse where StammNr=?", nr)
            Exec("delete from quadalin.Ereignis_Infos where StammNr=?", nr)
            Exec("delete from quadalin.Stamms where StammNr=?", nr)
            Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, ZE_Buchung_Ok, MandantNr, LetzteAenderung_von) values (?, '01', '01', ?, ?, ?, 'Q', 1, 0, 'DBA')",
                 nr, "7E95" & nr, CStr(nr), If(nr = A, "Zeitalt", "Zeitneu"))
        Next
        ' a come and a go of today for A
        Exec("insert into quadalin.Ereignis_Infos (EreignisDatum, StammNr, KartenNr, EreignisInfo, MandantNr) values (now(), ?, ?, 'Zeitalt Q', 0)", A, CStr(A))
        For Each bk As String() In {New String() {"08:00", "1"}, New String() {"16:30", "2"}}
            Exec("insert into quadalin.Ereignisse (SystemDatum, EreignisDatum, EreignisNr, DeviceNr, StammNr, EreignisInfoNr, ZE_Buchung, MandantNr) select now(), ?, 128, 0, ?, max(EreignisInfoNr), ?, 0 from quadalin.Ereignis_Infos where StammNr=?",
                 Now.ToString("yyyy-MM-dd ") & bk(0) & ":00", A, CInt(bk(1)), A)
        Next
        Dim before As Integer, name As String = Nothing, caption As String = Nothing, after As Integer = -1
        Try
            ' A's Anzeigen, then Suchen for B
            RunOnSta(Sub()
                         MainWindow()
                         ELS_4.zeitauswF_loaded = False : ELS_4.searchstammF_loaded = False   ' this thread's forms are new ones
                         Dim f As zeitauswF = Global.els4.My.MyProject.Forms.zeitauswF
                         Dim s As searchstammF = Global.els4.My.MyProject.Forms.searchstammF
                         f.Tag = CStr(A)
                         AddHandler s.Shown, Sub() s.BeginInvoke(Sub()
                                                                    s.txt1(0).Text = "Zeitneu"
                                                                    s.cmdOk.PerformClick()
                                                                    ' the button with the person found chosen
                                                                    caption = s.cmdOk.Text
                                                                    s.cmdOk.PerformClick()
                                                                End Sub)
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                    f.cmdOk.PerformClick()
                                                                    before = f.lvZA.Count
                                                                    f.cmdSearch.PerformClick()
                                                                    name = f.cbName.Text
                                                                    after = f.lvZA.Count
                                                                    f.Unload()
                                                                End Sub)
                         Application.Run(f)
                     End Sub)
        Finally
            For Each nr As Integer In {A, B}
                Exec("delete from quadalin.Ereignisse where StammNr=?", nr)
                Exec("delete from quadalin.Ereignis_Infos where StammNr=?", nr)
                Exec("delete from quadalin.Stamms where StammNr=?", nr)
            Next
        End Try
        Assert.True(before > 0, LastMessage())
        Assert.Contains("Zeitneu", name)
        Assert.Equal(0, after)
        Assert.Equal("&Übernehmen", caption)
    End Sub

    <Fact>
    Public Sub JournalDeleteIsOfferedAndRunsAfterACancelledSearch()
        Login()
        Dim stillOpen, deleteShown As Boolean
        Dim before As Integer = Len(LastMessage())
        ' Journal > Anzeigen; Abbrechen in the search dialog leaves a DBA the delete
        RunOnSta(Sub()
                     MainWindow()
                     Dim j As journalF = Global.els4.My.MyProject.Forms.journalF
                     Dim s As search1F = Global.els4.My.MyProject.Forms.search1F
                     ELS_4.journalF_loaded = False : ELS_4.search1F_loaded = False   ' this thread's forms are new ones
                     AddHandler s.Shown, Sub() s.BeginInvoke(Sub() s.cmdEsc.PerformClick())
                     Dim w As New System.Windows.Forms.Timer With {.Interval = 1000}
                     AddHandler w.Tick, Sub()
                                            w.Stop()
                                            stillOpen = ELS_4.journalF_loaded AndAlso j.Visible
                                            deleteShown = j.mFile_Delete.Available
                                            If stillOpen Then j.mFile_Delete_Click(j.mFile_Delete, EventArgs.Empty)
                                            j.Unload()
                                        End Sub
                     AddHandler j.Shown, Sub() w.Start()
                     HISTORY1.xLfdNr = -1
                     Application.Run(j)
                 End Sub)
        Assert.True(stillOpen, "the journal closed with the search dialog")
        Assert.True(deleteShown)
        ' the delete asks whether to delete the journal up to its cut-off month
        Assert.Contains(ELS_4.LG(689).Substring(0, 7), Mid(LastMessage(), before + 1))
    End Sub

    <Fact>
    Public Sub HistoryDeleteIsOfferedAfterACancelledSearch()
        Login()
        Dim stillOpen, deleteShown As Boolean
        ' Journal > Ereignis-Historie (els4F.6.vb); Abbrechen in its search leaves a DBA the delete
        RunOnSta(Sub() RunHistory(Sub(s) s.cmdEsc.PerformClick(),
                                  Sub(h)
                                      stillOpen = HISTORY1.historyFX_loaded(0) AndAlso h.Visible
                                      deleteShown = h.mFile_Delete.Available
                                  End Sub))
        Assert.True(stillOpen, "the history closed with the search dialog")
        Assert.True(deleteShown)
    End Sub

    ''' <summary>
    ''' The history left in delete mode by a cancelled search, closed through its title bar: the
    ''' close goes through Unload as in its other modes, so the window counts as loaded no more.
    ''' </summary>
    <Fact>
    Public Sub HistoryInDeleteModeClosedByTheTitleBarUnloads()
        Login()
        Dim loadedAfterClose As Boolean = True
        RunOnSta(Sub() RunHistory(Sub(s) s.cmdEsc.PerformClick(),
                                  Sub(h)
                                      h.Close()
                                      PumpUntil(Function() Not HISTORY1.historyFX_loaded(0), 5)
                                      loadedAfterClose = HISTORY1.historyFX_loaded(0)
                                  End Sub))
        Assert.False(loadedAfterClose, "the history closed without its Unload")
    End Sub

    <Fact>
    Public Sub DeviceDialogOkSavesANewAcmDevice()
        Login()
        Dim sNr As String = "7E21" & Now.ToString("mmss")
        Dim DbError, closed As Boolean
        ' Konfiguration > Geräte, Neu, type 32 and its serial: what Insert_Device runs after its
        ' licence limit, the dialog in insert mode, then OK
        RunOnSta(Sub()
                     ELS_4.device.DeviceNr = 0
                     ELS_4.device.DeviceTyp.Value = "32"
                     ELS_4.device.DeviceSNr.Value = sNr
                     ELS_4.device.DeviceTypDesc = DEVICE1.Get_DeviceTypDesc("32", DbError)
                     ELS_4.device.LeserNr = ""
                     ELS_4.device.Max_Transponder = HANDHELD1.Get_MaxTransponder_Typ("32")
                     ELS_4.device.FTagKalenderNr = FEIERTAG1.Get_Default_FTagKalenderNr("32")
                     ELS_4.device.LineNr = 0
                     ' the main window, in whose lists OK shows the new device
                     MainWindow().Select_tv1("tvlv-geraet_X0", False, False)    ' Konfiguration > Inaktive Geräte (ohne Bereich)
                     Application.DoEvents()
                     Dim f As deviceF = Global.els4.My.MyProject.Forms.deviceF
                     ELS_4.deviceF_loaded = False               ' this thread's dialog is a new one
                     AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                f.txtEdit(1).Text = "Dialogtest " & sNr
                                                                Try
                                                                    f.cmdOk.PerformClick()
                                                                    ' OK ran to its end: the dialog closes with OK
                                                                    closed = (f.DialogResult = DialogResult.OK)
                                                                Finally
                                                                    If Not closed Then f.Dispose()
                                                                End Try
                                                            End Sub)
                     f.Tag = "insert"
                     f.ShowDialog()
                     f.Dispose()
                 End Sub)
        Dim saved As Integer = ELS_4.Get_Count("quadalin.Devices", "where DeviceTyp='32' and DeviceSerienNr='" & sNr & "'", 0, DbError)
        Exec("delete from quadalin.Devices where DeviceTyp='32' and DeviceSerienNr=?", sNr)
        Assert.True(closed, LastMessage())
        Assert.Equal(1, saved)
    End Sub

    <Fact>
    Public Sub DeviceDialogShowsTheIpPageAsTheSettingSays()
        Login()
        ' els4.ini beside the program ships DisplayIPSettings=1: an active device without an
        ' address gets the IP page to enter one
        Assert.Equal("1", ELS_4.SearchIniString(ELS_4.ELS4_Inifile, "Settings", "DisplayIPSettings", "@"))
        Dim nr As Integer
        Assert.True(DEVICE1.Insert_Device_Dummy("32", "7E22" & Now.ToString("mmss"), "IP-Test", 1, "DBA", 0, 0, nr, True), LastMessage())
        Dim shown As Boolean
        RunOnSta(Sub()
                     Dim f As deviceF = Global.els4.My.MyProject.Forms.deviceF
                     ELS_4.deviceF_loaded = False               ' this thread's dialog is a new one
                     AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                shown = f.TabX.TabPages.Contains(f._TabX_IP)
                                                                f.Unload()
                                                            End Sub)
                     DEVICE1.Edit_Device(nr)
                     f.Dispose()
                 End Sub)
        Exec("delete from quadalin.Devices where DeviceNr=?", nr)
        Assert.True(shown)
    End Sub
End Class
