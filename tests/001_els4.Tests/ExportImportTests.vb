Imports System.Threading
Imports els4

' Zeitauswertung (zeitauswF, job 27), its print and its Excel export of 009_exccom4 and the Excel
' stand-in, and the message it and the lock plan (splanF, job 24) show when Excel is busy,
' behind the demo licence that hides their menu items. The program's messages go
' to els4.err (StartFixture).
Public Class ExportImportTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private Const StammNr As Integer = 9947

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    Private Shared Sub Clean()
        Exec("delete from quadalin.Ereignisse where StammNr=?", StammNr)
        Exec("delete from quadalin.Ereignis_Infos where StammNr=?", StammNr)
        Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
    End Sub

    ''' <summary>A person with time recording and its info row; bookings come from the caller.</summary>
    Private Shared Sub MakePerson()
        Clean()
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, ZE_Buchung_Ok, MandantNr, LetzteAenderung_von) values (?, '01', '01', '7E994701', '9947', 'Exporttest', 'Ella', 1, 0, 'DBA')", StammNr)
        Exec("insert into quadalin.Ereignis_Infos (EreignisDatum, StammNr, KartenNr, EreignisInfo, MandantNr) values (now(), ?, '9947', 'Exporttest Ella', 0)", StammNr)
    End Sub

    ''' <summary>
    ''' Zeitauswertung of the person (zeitauswF with its StammNr as Tag, as the person's menu opens
    ''' it); job runs on the form once it is shown. Returns the program's messages meanwhile.
    ''' </summary>
    Private Function RunZeitauswertung(ByVal job As Action(Of zeitauswF)) As String
        Dim before As Integer = Len(LastMessage())
        RunOnSta(Sub()
                     MainWindow()
                     Dim f As zeitauswF = Global.els4.My.MyProject.Forms.zeitauswF
                     ELS_4.zeitauswF_loaded = False
                     f.Tag = CStr(StammNr)
                     AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                job(f)
                                                                f.Unload()
                                                            End Sub)
                     Application.Run(f)
                 End Sub)
        Return Mid(LastMessage(), before + 1)
    End Function

    <Fact>
    Public Sub CancelledMonthTotalsTellTheyWereCancelled()
        LoginForJobs(fx)
        MakePerson()
        Exec("insert into quadalin.Ereignisse (SystemDatum, EreignisDatum, EreignisNr, DeviceNr, StammNr, EreignisInfoNr, ZE_Buchung, MandantNr) select now(), ?, 128, 0, ?, max(EreignisInfoNr), 1, 0 from quadalin.Ereignis_Infos where StammNr=?",
             Now.ToString("yyyy-MM-dd ") & "08:00:00", StammNr, StammNr)
        Dim msg As String
        Try
            ' Alle, and Abbrechen while it reads the bookings
            msg = RunZeitauswertung(Sub(f)
                                        f.BeginInvoke(Sub() f.cmdEsc.PerformClick())
                                        f.cmdAll.PerformClick()
                                    End Sub)
        Finally
            Clean()
        End Try
        Assert.Contains("Abgebrochen ...", msg)
    End Sub

    <Fact>
    Public Sub PeriodWithoutBookingsIsToldSo()
        ' Anzeigen over the month Zeitauswertung opens with, the person's one booking two months
        ' before it: the message names the person and says the period has no bookings (it gave
        ' the period alone, 'Monat: #').
        LoginForJobs(fx)
        MakePerson()
        Exec("insert into quadalin.Ereignisse (SystemDatum, EreignisDatum, EreignisNr, DeviceNr, StammNr, EreignisInfoNr, ZE_Buchung, MandantNr) select now(), ?, 128, 0, ?, max(EreignisInfoNr), 1, 0 from quadalin.Ereignis_Infos where StammNr=?",
             Now.AddMonths(-2).ToString("yyyy-MM-01 ") & "08:00:00", StammNr, StammNr)
        Dim msg As String
        Try
            msg = RunZeitauswertung(Sub(f) f.cmdOk.PerformClick())
        Finally
            Clean()
        End Try
        Assert.Contains("Exporttest, Ella", msg)
        Assert.Contains("Keine Buchungen im Zeitraum ", msg)
    End Sub

    <Fact>
    Public Sub TimeReportOfTwoMonthsIsHeadedWithBoth()
        ' Anzeigen from last month to this month, then Drucken: the page is headed with both
        ' months, as the list holds them (it named the first month only).
        LoginForJobs(fx)
        MakePerson()
        Dim thisMonth As New Date(Now.Year, Now.Month, 1), lastMonth As Date = thisMonth.AddMonths(-1)
        For Each b As Object() In {New Object() {lastMonth.AddDays(9).AddHours(8), 1}, New Object() {lastMonth.AddDays(9).AddHours(16), 2},
                                   New Object() {thisMonth.AddHours(8), 1}, New Object() {thisMonth.AddHours(12), 2}}
            Exec("insert into quadalin.Ereignisse (SystemDatum, EreignisDatum, EreignisNr, DeviceNr, StammNr, EreignisInfoNr, ZE_Buchung, MandantNr) select now(), ?, 128, 0, ?, max(EreignisInfoNr), ?, 0 from quadalin.Ereignis_Infos where StammNr=?",
                 b(0), StammNr, b(1), StammNr)
        Next
        Dim since As DateTime = Now.AddSeconds(-2), printed As String
        Try
            RunZeitauswertung(Sub(f)
                                  f.cbMonatJahr1.ListIndex = f.cbMonatJahr1.FindStringExact("  " & lastMonth.ToString("MM.yyyy"))
                                  f.cbMonatJahr2.ListIndex = f.cbMonatJahr2.FindStringExact("  " & thisMonth.ToString("MM.yyyy"))
                                  f.cmdOk.PerformClick()
                                  f.cmdPrint.PerformClick()
                              End Sub)
            printed = PrintTests.PrintedPdf(since, "pdftotext", "Exporttest")
        Finally
            Clean()
        End Try
        Assert.Contains(lastMonth.ToString("MM.yyyy") & "-" & thisMonth.ToString("MM.yyyy"), printed)
    End Sub

    <Fact>
    Public Sub MonthTotalCountsANightShiftAfterASecondComing()
        ' Last month: in at 14:00, in again at 22:00, out the next day at 06:00. Alle gives the
        ' month 2 h to midnight and 6 h after it, as Anzeigen lists them (it left out the 2 h).
        LoginForJobs(fx)
        MakePerson()
        Dim day As Date = New Date(Now.Year, Now.Month, 1).AddMonths(-1).AddDays(9)
        For Each b As Object() In {New Object() {day.AddHours(14), 1}, New Object() {day.AddHours(22), 1}, New Object() {day.AddHours(30), 2}}
            Exec("insert into quadalin.Ereignisse (SystemDatum, EreignisDatum, EreignisNr, DeviceNr, StammNr, EreignisInfoNr, ZE_Buchung, MandantNr) select now(), ?, 128, 0, ?, max(EreignisInfoNr), ?, 0 from quadalin.Ereignis_Infos where StammNr=?",
                 b(0), StammNr, b(1), StammNr)
        Next
        Dim total As String = Nothing
        Try
            RunZeitauswertung(Sub(f)
                                  f.cbMonatJahr1.ListIndex = f.cbMonatJahr1.FindStringExact("  " & day.ToString("MM.yyyy"))
                                  f.cbTag1.ListIndex = 0
                                  f.cbMonatJahr2.ListIndex = 0
                                  f.cmdAll.PerformClick()
                                  total = f.lvZA.xSubItems(0, 7)
                              End Sub)
        Finally
            Clean()
        End Try
        Assert.Equal("08:00", total)
    End Sub

    <Fact>
    Public Sub RefusalTextSaysTheActionIsNotPossible()
        ' LG(269) is what splanF and zeitauswF show when Excel is busy; an inactive device shows
        ' it as well (DEVICE1.Display_DeviceInactive), which is the way to see it here.
        LoginForJobs(fx)
        Dim d As Integer
        Assert.True(DEVICE1.Insert_Device_Dummy("11", "7E9947" & Format(Now, "ss"), "Exporttest", 0, "DBA", 0, 1, d, True))
        Dim before As Integer = Len(LastMessage())
        Try
            Exec("update quadalin.Devices set Status=0 where DeviceNr=?", d)
            Assert.True(DEVICE1.Display_DeviceInactive(CStr(d), "11"))
        Finally
            Exec("delete from quadalin.Device_History where DeviceNr=?", d)
            Exec("delete from quadalin.Devices where DeviceNr=?", d)
        End Try
        Assert.Contains("Der Vorgang ist nicht möglich.", Mid(LastMessage(), before + 1))
    End Sub

    <Fact>
    Public Sub SelectionWithoutTimeRecordingIsToldSo()
        ' Zeitauswertung from the person list (els4F mZeitausw_Anzeigen, Key_SelItems): the
        ' person selected has no time recording, then no person is selected.
        LoginForJobs(fx)
        MakePerson()
        Exec("update quadalin.Stamms set ZE_Buchung_Ok=0 where StammNr=?", StammNr)
        Dim before As Integer = Len(LastMessage())
        Dim one, none As String
        Try
            RunOnSta(Sub()
                         Dim m As els4F = ShowPersonList()
                         For Each sel As Boolean In {True, False}
                             For Each it As ListViewItem In m.lv2.ListItems
                                 it.Selected = sel AndAlso it.Name.EndsWith("-" & StammNr)
                             Next
                             ELS_4.zeitauswF_loaded = False
                             m.mZeitausw_Anzeigen.PerformClick()
                             PumpUntil(Function() Not ELS_4.zeitauswF_loaded, 30)
                         Next
                     End Sub)
        Finally
            Clean()
        End Try
        Dim msg As String = Mid(LastMessage(), before + 1)
        Assert.Contains("Die ausgewählte Person hat keine Zeiterfassung.", msg)
        Assert.Contains("Keine Auswahl in ", msg)
    End Sub

End Class
