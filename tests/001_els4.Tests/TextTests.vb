Imports System.Threading
Imports els4

' Texts of els4.lg as the user reads them where they stand: the headings of the event history
' (Journal > Ereignis-Historie) and of its search dialog over the data each column holds, and the
' question before a Hitag-S transponder is put on the blacklist (Sperrliste), the journal line of
' a Hitag-S tag's transponder mode.
Public Class TextTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private Const TestStammNr As Integer = 9934
    Private Const Info As String = "Texttest 9934"

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    ''' <summary>Heading and cell of each column of the list's row whose cells hold text.</summary>
    Private Shared Function RowByHeading(ByVal lv As ListView, ByVal text As String) As List(Of String())
        Dim row As New List(Of String())
        For Each it As ListViewItem In lv.Items
            If it.SubItems.Cast(Of ListViewItem.ListViewSubItem).Any(Function(si) si.Text = text) Then
                For c As Integer = 0 To Math.Min(lv.Columns.Count, it.SubItems.Count) - 1
                    row.Add(New String() {lv.Columns(c).Text, it.SubItems(c).Text})
                Next
                Exit For
            End If
        Next
        Return row
    End Function

    ''' <summary>
    ''' An event of today with an info of its own, then Journal > Ereignis-Historie (els4F.6.vb) and
    ''' OK in its search dialog: the info's row in the search dialog and the event's row in the
    ''' history, each cell with its column's heading; the event's LfdNr.
    ''' </summary>
    Private Function HistoryRows(ByRef searchRow As List(Of String()), ByRef historyRow As List(Of String())) As String
        LoginForJobs(fx)
        Exec("delete from quadalin.Ereignisse where EreignisInfoNr in (select EreignisInfoNr from quadalin.Ereignis_Infos where EreignisInfo=?)", Info)
        Exec("delete from quadalin.Ereignis_Infos where EreignisInfo=?", Info)
        Exec("insert into quadalin.Ereignis_Infos (EreignisDatum, StammNr, KartenNr, EreignisInfo, MandantNr) values (now(), 0, '', ?, 0)", Info)
        Exec("insert into quadalin.Ereignisse (SystemDatum, EreignisDatum, EreignisNr, EreignisLogNr, DeviceNr, DeviceDesc, StammNr, EreignisInfoNr, ZE_Buchung, MandantNr) select now(), now(), 128, 1, 0, 'Texttest', 0, max(EreignisInfoNr), 0, 0 from quadalin.Ereignis_Infos where EreignisInfo=?", Info)
        Dim DbError As Boolean
        Dim lfdNr As String = ELS_4.Get_Field("quadalin.VEreignisse", "LfdNr", "where EreignisInfo='" & Info & "'", DbError, False)
        Dim sr As List(Of String()) = Nothing, hr As List(Of String()) = Nothing
        Try
            RunOnSta(Sub() RunHistory(Sub(s)
                                          sr = RowByHeading(s.lvEreignisInfo, Info)
                                          s.cmdOk.PerformClick()
                                      End Sub,
                                      Sub(h) hr = RowByHeading(h.lvHistory, Info)))
        Finally
            Exec("delete from quadalin.Ereignisse where EreignisInfoNr in (select EreignisInfoNr from quadalin.Ereignis_Infos where EreignisInfo=?)", Info)
            Exec("delete from quadalin.Ereignis_Infos where EreignisInfo=?", Info)
        End Try
        searchRow = sr
        historyRow = hr
        Return lfdNr
    End Function

    <Fact>
    Public Sub HistoryHeadsItsColumnsByWhatTheyHold()
        Dim sr As List(Of String()) = Nothing, hr As List(Of String()) = Nothing
        Dim lfdNr As String = HistoryRows(sr, hr)
        Assert.True(hr IsNot Nothing AndAlso hr.Count > 0, "event not listed" & vbLf & LastMessage())
        Dim under As Func(Of Func(Of String, Boolean), String) = Function(p) hr.First(Function(c) p(c(1)))(0)
        ' the event's text, the info, the date the program stored it (DBA), the event's LfdNr
        Assert.Equal("Ereignis", under(Function(t) t = HISTORY1.xEventDesc(128)))
        Assert.Equal("Ereignis-Info", under(Function(t) t = Info))
        Assert.Equal("Systemdatum", under(Function(t) t.StartsWith(Now.ToString("yyyy-MM-dd"))))
        Assert.Equal("Lfd. Nr.", under(Function(t) t = lfdNr))
    End Sub

    <Fact>
    Public Sub HistorySearchHeadsTheInfosDateAsTheLastEvent()
        Dim sr As List(Of String()) = Nothing, hr As List(Of String()) = Nothing
        HistoryRows(sr, hr)
        Assert.True(sr IsNot Nothing AndAlso sr.Count > 0, "info not listed" & vbLf & LastMessage())
        ' the info's date, kept at its newest event
        Assert.Equal("Letztes Ereignis", sr.First(Function(c) c(1).StartsWith(Now.ToString("yyyy-MM-dd")))(0))
    End Sub

    <Fact>
    Public Sub BlockingAProgrammedHitagSAsksToBlacklistIt()
        LoginForJobs(fx)
        ' a person whose Hitag-S tag was programmed valid for a year (index -1, intelligent mode)
        Exec("delete from quadalin.Stamms where StammNr=?", TestStammNr)
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, gesperrt, Gueltig_von, Gueltig_bis, ST_S2, ST_T1, ST_T2, MandantNr, LetzteAenderung_von) values (?, '01', '0C', '5A5A9934', '9934', 'Sperrtest', 'Sina', 0, ?, ?, -1, ?, ?, 0, 'DBA')",
             TestStammNr, Today.AddDays(-1), Today.AddYears(1), Today.AddDays(-1).ToString("yyyy-MM-dd HH:mm:ss"), Today.AddYears(1).ToString("yyyy-MM-dd HH:mm:ss"))
        Dim before As Integer = LastMessage().Length
        Try
            ' the person dialog, gesperrt checked and OK, with the licence option of the intelligent
            ' transponder mode set as Get_ELS_Config (els4F_Shown) sets it
            RunOnSta(Sub()
                         MainWindow()
                         ELS_4.PRO_TRSMODE_INTELLIGENT = True
                         EditPersonFromMainList(TestStammNr, Sub(f)
                                                                 f.chkGesperrt.Checked = True
                                                                 f.cmdOk.PerformClick()
                                                             End Sub)
                     End Sub)
        Finally
            ELS_4.PRO_TRSMODE_INTELLIGENT = False
            Exec("delete from quadalin.Stamm_Blacklist where TransponderTypSNr='0C5A5A9934'")
            Exec("delete from quadalin.Stamms where StammNr=?", TestStammNr)
        End Try
        ' the question (Yes/No/Cancel) goes to els4.err in the unattended mode
        Assert.Contains("Soll der Transponder auf die Sperrliste gesetzt werden?", Mid(LastMessage(), before + 1))
    End Sub

    ''' <summary>
    ''' A Hitag-S tag read at a reader and taken in as a new person in the intelligent transponder
    ''' mode (Insert_Stamm_Dummy, as the device dialog's tag read calls it) journals the mode it
    ''' records with lg(1376), which read "Transponder gesperrt".
    ''' </summary>
    <Fact>
    Public Sub NewHitagSTagJournalsItsTransponderMode()
        LoginForJobs(fx)
        Dim snr As String = "5A5A9935", nr As Integer, DbError As Boolean
        Try
            ELS_4.PRO_TRSMODE_INTELLIGENT = True
            Assert.True(STAMM1.Insert_Stamm_Dummy(1, "01", "0C", snr, "Modustest", "Mia", "", "", "", "", "DBA", 0, nr, True), LastMessage())
            Assert.EndsWith("] : Transpondermodus eingetragen", ELS_4.Get_Field("quadalin.Journal", "Vorgang", "where SQL_Aktion='U' and Vorgang like '%Modustest%'", DbError))
        Finally
            ELS_4.PRO_TRSMODE_INTELLIGENT = False
            Exec("delete from quadalin.Journal where Vorgang like ?", "%Modustest%")
            Exec("delete from quadalin.Stamm_History where TransponderTypSNr=?", "0C5A5A9935")
            Exec("delete from quadalin.Stamms where TransponderTyp='0C' and TransponderSNr='5A5A9935'")
        End Try
    End Sub
End Class
