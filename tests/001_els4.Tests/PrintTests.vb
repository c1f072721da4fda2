Imports System.Data.Odbc
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports els4

' The print, licence and report jobs of els4 as their menu items and buttons run them, on the
' database of scripts/els-db.sh and the printer of scripts/setup.sh (CUPS with the PDF printer of
' cups-pdf as the default, whose pages land as PDF in ~/PDF): the journal's list print, the form
' letter and the badge of a person, the licence text, the upgrade's serial check and the
' transponder check's report in the editor (stubs/notepad), with the check of one blocked person.
' Jobs that the demo licence hides are run behind its check, as the menu item runs them after it.
Public Class PrintTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private Const TestStammNr As Integer = 9923
    Private Shared ReadOnly PdfDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub


    Private Sub Login()
        LoginWithConfig(fx)
        Assert.True(ELS_4.DEMO_VERSION)
    End Sub


    ''' <summary>A person of type 01 for the person jobs, as stammF shows it.</summary>
    Private Shared Sub AddPerson(ByVal TrsTyp As String)
        Exec("delete from quadalin.Stamms where StammNr=?", TestStammNr)
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, Vorname, MandantNr, LetzteAenderung_von, ST_S1, gesperrt) values (?, '01', ?, ?, ?, ?, 0, 'DBA', 1, 0)",
             TestStammNr, TrsTyp, "7E992399", "Drucktest", "Berta")
        ELS_4.stamm.StammTyp.Value = "01"
    End Sub

    ''' <summary>Waits for a PDF that cups-pdf writes after since for which the poppler tool
    ''' (pdftotext, pdfimages; with the options opts) answers with what; returns that answer.</summary>
    Friend Shared Function PrintedPdf(ByVal since As DateTime, ByVal tool As String, ByVal what As String, Optional ByVal opts As String = "") As String
        Dim t0 As DateTime = Now
        Do While Now < t0.AddSeconds(60)
            If Directory.Exists(PdfDir) Then
                For Each f As FileInfo In New DirectoryInfo(PdfDir).GetFiles("*.pdf")
                    If f.LastWriteTime >= since AndAlso f.Length > 0 Then
                        Dim p As New ProcessStartInfo(tool, opts & """" & f.FullName & """ -")
                        If tool = "pdfimages" Then p.Arguments = "-list """ & f.FullName & """"
                        p.UseShellExecute = False
                        p.RedirectStandardOutput = True
                        Using pr As Process = Process.Start(p)
                            Dim s As String = pr.StandardOutput.ReadToEnd()
                            pr.WaitForExit()
                            If s.Contains(what) Then Return s
                        End Using
                    End If
                Next
            End If
            Thread.Sleep(500)
        Loop
        Throw New Exception("no PDF with " & what & " in " & PdfDir & vbLf & LastMessage())
    End Function

    <Fact>
    Public Sub JournalPrintGivesAPdfWithTheListsRows()
        Login()
        ' more rows than a page holds, the newest (the list's last) longer than its column
        For n As Integer = 1 To 160
            Assert.True(DATABASE.Write_Journal("O", "PrintTests", "", "Drucktext " & n, "DBA", 0, True), LastMessage())
        Next
        Assert.True(DATABASE.Write_Journal("O", "PrintTests", "", "Drucktext " & StrDup(210, "l"), "DBA", 0, True), LastMessage())
        ' the list size els4F_Shown reads (VarConfig S1)
        Dim DbError As Boolean
        ELS_4.MaxListEntries = ELS_4.StringToInt(ELS_4.Read_VarConfig("S1", DbError), 1000, 100, 5000)
        Dim since As DateTime = Now.AddSeconds(-2), lastRow As String = Nothing
        Dim heads As New List(Of String), cells As New List(Of String), lastCells As New List(Of String)
        Try
            ' Journal > Anzeigen: search1F confirmed as it opens (all entries), then Datei > Drucken
            RunOnSta(Sub()
                         Dim search1F As search1F = Global.els4.My.MyProject.Forms.search1F
                         Dim journalF As journalF = Global.els4.My.MyProject.Forms.journalF
                         ELS_4.journalF_loaded = False : ELS_4.search1F_loaded = False   ' this thread's forms are new ones
                         AddHandler search1F.Shown, Sub() search1F.BeginInvoke(Sub()
                                                                                     search1F.cmdOk.PerformClick()
                                                                                 End Sub)
                         journalF.Show()
                         Assert.True(journalF.lvJournal.ListItems.Count > 0, LastMessage())
                         ' the list's last row as it shows it (its date and time), on the last page
                         lastRow = journalF.lvJournal.ListItems(journalF.lvJournal.ListItems.Count - 1).Text
                         For Each c As ColumnHeader In journalF.lvJournal.Columns
                             heads.Add(c.Text)
                             cells.Add(journalF.lvJournal.xSubItems(0, c.Index))
                             lastCells.Add(journalF.lvJournal.xSubItems(journalF.lvJournal.ListItems.Count - 1, c.Index))
                         Next
                         journalF.mFile_Print_Click(journalF.mFile_Print, EventArgs.Empty)
                         journalF.Unload()
                     End Sub)
            ' on the first page each column's value in the first row starts where its header starts,
            ' and no word passes the right margin (an inch)
            Dim box As String = PrintedPdf(since, "pdftotext", ">" & Split(lastRow)(1) & "<", "-bbox ")
            Dim right As Double = Val(Regex.Match(box, "page width=""([\d.]+)""").Groups(1).Value) - 72
            For Each m As Match In Regex.Matches(box, "xMax=""([\d.]+)""")
                Assert.True(Val(m.Groups(1).Value) <= right, m.Value & " > " & right)
            Next
            Dim pages() As String = Split(box, "</page>")
            Assert.True(pages.Length > 2, "one page")
            Dim wordsOf = Function(pg As String) Regex.Matches(pg, "xMin=""([\d.]+)"" yMin=""([\d.]+)"" xMax=""([\d.]+)"" yMax=""([\d.]+)"">([^<]*)<").Cast(Of Match)().Select(Function(m) Tuple.Create(Val(m.Groups(1).Value), Val(m.Groups(2).Value), Val(m.Groups(3).Value), Val(m.Groups(4).Value), m.Groups(5).Value)).ToList()
            Dim words = wordsOf(pages(0))
            Dim headY As Double = words.First(Function(w) w.Item5 = Split(heads(1))(0)).Item2
            Dim rowY As Double = words.Where(Function(w) w.Item2 > headY + 1).Min(Function(w) w.Item2)
            ' on the last page the newest row (its long entry cut) at the same positions and height,
            ' each value a word of its own, apart from the cut entry before it
            Dim last = wordsOf(pages(pages.Length - 2))
            Dim lastY As Double = last.Max(Function(w) w.Item2)
            Dim rowH As Double = words.First(Function(w) Math.Abs(w.Item2 - rowY) < 1).Item4 - rowY
            Dim headX = heads.Select(Function(h) words.First(Function(w) Math.Abs(w.Item2 - headY) < 1 AndAlso w.Item5 = Split(h)(0)).Item1).ToList()
            For i As Integer = 0 To heads.Count - 1
                Assert.True(words.Exists(Function(w) Math.Abs(w.Item2 - rowY) < 1 AndAlso Math.Abs(w.Item1 - headX(i)) < 1 AndAlso w.Item5 = Split(cells(i))(0)), heads(i) & ": " & cells(i))
                Assert.True(last.Exists(Function(w) Math.Abs(w.Item2 - lastY) < 1 AndAlso Math.Abs(w.Item1 - headX(i)) < 1 AndAlso Math.Abs(w.Item4 - w.Item2 - rowH) < 0.5 AndAlso w.Item5 = Split(lastCells(i))(0)), "last page " & heads(i) & ": " & lastCells(i))
            Next
            ' the entry, cut, ends at least a blank (as wide as the one after its first word) before the next column
            Dim entry = last.Where(Function(w) Math.Abs(w.Item2 - lastY) < 1 AndAlso w.Item1 > headX(1) - 1 AndAlso w.Item1 < headX(2) - 1).ToList()
            Assert.NotEqual(lastCells(1), String.Join(" ", entry.Select(Function(w) w.Item5)))
            Assert.True(headX(2) - entry.Last().Item3 >= entry(1).Item1 - entry(0).Item3 - 0.1, entry.Last().Item3 & " against " & headX(2))
        Finally
            Exec("delete from quadalin.Journal where Vorgang like ?", "%(PrintTests)%")
        End Try
    End Sub

    ' Datei > Drucken with the second list hidden (Ansicht > Liste anzeigen) on the tree's root,
    ' whose first list is the overview of the tree's entries and is not printed: the message asks
    ' for an entry of the tree (LG 764 asked for a device).
    <Fact>
    Public Sub MainWindowPrintOfTheOverviewAsksForATreeEntry()
        LoginForJobs(fx)
        Dim before As Integer = Len(LastMessage())
        RunOnSta(Sub()
                     Dim m As els4F = MainWindow()
                     m.tv1.NodeSelect(m.tv1.FindNode("tvlv-root"))
                     m.tv1.DoClick()
                     ' the second list hidden (another test's main window may have it hidden already)
                     Dim shown As Boolean = m.mView_lv2Visible.Checked
                     If shown Then m.mView_lv2Visible.PerformClick()
                     Try
                         m.mFile_Print.PerformClick()
                     Finally
                         If shown Then m.mView_lv2Visible.PerformClick()
                     End Try
                 End Sub)
        Assert.Contains("Bitte zuerst einen Eintrag im Baum auswählen.", Mid(LastMessage(), before + 1))
    End Sub

    ' Datei > Drucker auswählen with 2 copies set in its dialog, then Datei > Drucken of the person
    ' list: the list comes out twice, and the dialog opened again shows the 2 (it is set back to 1).
    <Fact>
    Public Sub CopiesChosenWithThePrinterArePrinted()
        LoginForJobs(fx)
        Exec("delete from quadalin.Stamms where StammNr=?", 7301)
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, Vorname, MandantNr, LetzteAenderung_von, ST_S1, gesperrt) values (?, '01', '01', ?, ?, ?, 0, 'DBA', 1, 0)",
             7301, "7E997301", "Kopiendruck", "Wera")
        Dim since As DateTime = Now.AddSeconds(-2), copies As New List(Of Decimal)
        ' the printer dialog (Mono's) answered: its copies read, set to the next wanted, then OK
        Dim wanted As New Queue(Of Decimal)({2D, 1D})
        Dim answer As Action(Of Form) = Sub(w)
                                            Dim all As New List(Of Control)({w}), i As Integer
                                            Do While i < all.Count : all.AddRange(all(i).Controls.Cast(Of Control)()) : i += 1 : Loop
                                            Dim n As NumericUpDown = all.OfType(Of NumericUpDown)().FirstOrDefault()
                                            If n Is Nothing OrElse wanted.Count = 0 Then Return
                                            copies.Add(n.Value)
                                            n.Value = wanted.Dequeue()
                                            all.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                                        End Sub
        Try
            RunOnSta(New List(Of String), DialogResult.OK,
                     Sub()
                         Dim m As els4F = ShowPersonList()
                         Dim shown As Boolean = m.mView_lv2Visible.Checked
                         If shown Then m.mView_lv2Visible.PerformClick()
                         Try
                             m.mFile_PrnSelect.PerformClick()
                             m.mFile_Print.PerformClick()
                             m.mFile_PrnSelect.PerformClick()
                         Finally
                             If shown Then m.mView_lv2Visible.PerformClick()
                         End Try
                     End Sub, answer)
            Dim text As String = PrintedPdf(since, "pdftotext", "Kopiendruck")
            Assert.Equal(2, Regex.Matches(text, "Kopiendruck").Count)
            Assert.Equal({1D, 2D}, copies.ToArray())
        Finally
            Exec("delete from quadalin.Stamms where StammNr=?", 7301)
        End Try
    End Sub

    <Fact>
    Public Sub FormLetterPrintsAndSavesForAPerson()
        Login()
        AddPerson("01")
        Dim saved As String = ELS_4.AppDir & "RTF01\Drucktest, Berta (" & TestStammNr & ").rtf"
        If File.Exists(saved) Then File.Delete(saved)
        Dim since As DateTime = Now.AddSeconds(-2)
        Dim bin As String = Nothing, tray As Printing.PaperSourceKind
        Try
            ' stammF's Formular button, OK in the mode "print and save" (the check box's third state);
            ' the paper tray "Manuelle Zufuhr" chosen is the manual feed (it gave the middle tray)
            RunOnSta(Sub()
                         Global.els4.My.MyProject.Forms.stammF._txtEdit_1.Text = "Drucktest"
                         Global.els4.My.MyProject.Forms.stammF._txtEdit_2.Text = "Berta"
                         Dim f As New printform01F
                         f.Tag = TestStammNr
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                     f.chkFileRTF.CheckState = CheckState.Indeterminate
                                                                     f.optPaperBin(4).Checked = True
                                                                     bin = f.optPaperBin(4).Text
                                                                     f.cmdOk.PerformClick()
                                                                 End Sub)
                         f.ShowDialog()
                         tray = f.rtb.PrintDocument.DefaultPageSettings.PaperSource.Kind
                         f.Unload()
                         f.Dispose()
                     End Sub)
            Assert.True(File.Exists(saved), saved & vbLf & LastMessage())
            Dim rtf As String = File.ReadAllText(saved)
            Assert.Contains("Drucktest", rtf)
            Assert.DoesNotContain("#(Name)", rtf)
            Assert.Contains("Berta", PrintedPdf(since, "pdftotext", "Drucktest"))
            ' the first line at the left margin of 15 hundredths of an inch the dialog sets (10.8
            ' points), not 15 points in, with the line width the page counts past its right edge
            Dim first As Match = Regex.Match(PrintedPdf(since, "pdftotext", "Drucktest", "-bbox "), "<word xMin=""([\d.]+)""")
            Assert.InRange(Val(first.Groups(1).Value), 10.0, 11.6)
            Assert.Equal("Manuelle Zufuhr", bin)
            Assert.Equal(Printing.PaperSourceKind.Manual, tray)
        Finally
            Exec("delete from quadalin.Stamms where StammNr=?", TestStammNr)
        End Try
    End Sub

    <Fact>
    Public Sub BadgeOpensWithItsTemplateAndPrints()
        Login()
        AddPerson("01")
        Dim since As DateTime = Now.AddSeconds(-2)
        Dim badge As Image = Nothing
        Dim whole As Boolean
        Try
            ' stammF's Ausweis button: the badge shows, its print dialog is confirmed
            RunOnSta(Sub()
                         Dim dlg As New System.Windows.Forms.Timer With {.Interval = 500}
                         AddHandler dlg.Tick, Sub()
                                                  For Each frm As Form In Application.OpenForms
                                                      If frm.AcceptButton IsNot Nothing AndAlso frm.GetType().Namespace = "System.Windows.Forms" Then
                                                          dlg.Stop() : frm.AcceptButton.PerformClick() : Exit For
                                                      End If
                                                  Next
                                              End Sub
                         dlg.Start()
                         Dim f As New printbadgeF
                         f.Tag = TestStammNr
                         f.ShowDialog()
                         dlg.Stop()
                         badge = f.pic1.Image
                         ' the text box taken from the screen lies within the form, so that the badge
                         ' takes nothing of what the screen shows beside it
                         whole = f.ClientRectangle.Contains(f.rtb1.Bounds)
                         f.Dispose()
                     End Sub)
            Assert.NotNull(badge)
            Assert.True(whole)
            ' the badge is printed as an image: the background with the captured text over it, its
            ' 321 pixels at 100 per inch, as the page counts, not at 72 (one a point)
            Dim list As String = PrintedPdf(since, "pdfimages", " 321 ")
            Dim row() As String = Regex.Split(Array.Find(Split(list, vbLf), Function(l) l.Contains(" 321 ")).Trim(), "\s+")
            Assert.Equal("100", row(12))
        Finally
            Exec("delete from quadalin.Stamms where StammNr=?", TestStammNr)
        End Try
    End Sub

    <Fact>
    Public Sub LicenceTextShowsAndTheUpgradeReachesTheSerialCheck()
        Login()
        Dim shown As String = Nothing, title As String = Nothing
        ' Hilfe > Lizenz (hidden under the demo licence) and the upgrade's first step: licenseF
        RunOnSta(Sub()
                     MainWindow()
                     Dim licenseF As licenseF = Global.els4.My.MyProject.Forms.licenseF
                     AddHandler licenseF.Shown, Sub() licenseF.BeginInvoke(Sub()
                                                                               shown = licenseF.txtLicense.Text
                                                                               title = licenseF.Text
                                                                               licenseF.cmdOk.PerformClick()
                                                                           End Sub)
                     Assert.Equal(DialogResult.OK, licenseF.ShowDialog())
                     licenseF.Unload()
                 End Sub)
        Assert.Equal(File.ReadAllText(ELS_4.AppDir & "Lizenz.txt").Replace(vbCrLf, vbLf), shown.Replace(vbCrLf, vbLf))
        ' its title, the menu item's caption and the dots licenseF adds (it read 'Lizenz ... ...')
        Assert.Equal(ELS_4.ELS4_INFO & "Lizenz ...", title)
        ' then upgradeF with a serial that is none
        Dim before As Integer = Len(LastMessage())
        TryUpgrade("12345", "Drucktest")
        Assert.Contains(Split(ELS_4.LG(479), "#")(0), Mid(LastMessage(), before + 1))
    End Sub

    <Fact>
    Public Sub TransponderCheckReportOpensInTheEditor()
        Login()
        AddPerson("0C")
        ' Personen > Transponderprüfung, shown in the intelligent (PRO) edition only
        ELS_4.PRO_TRSMODE_INTELLIGENT = True
        Dim running As New HashSet(Of Integer)(Process.GetProcesses().Select(Function(p) p.Id))
        File.Delete(ELS_4.TS_SESSION_ID & "HitagSTrsProgCheck.txt")
        Dim inside As Boolean
        Dim cancelled As String = Nothing
        Try
            RunOnSta(Sub()
                         Dim f As New trsprogcheckF
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                     inside = f.ClientRectangle.Contains(f.cmdStart.Bounds) AndAlso f.ClientRectangle.Contains(f.cmdEsc.Bounds)
                                                                     ' Abbrechen while the check runs, then Start again
                                                                     f.BeginInvoke(Sub() f.cmdEsc.PerformClick())
                                                                     f.cmdStart.PerformClick()
                                                                     cancelled = f.lblPercent.Text
                                                                     f.chkListAll.Checked = True
                                                                     f.cmdStart.PerformClick()
                                                                     f.cmdEsc.PerformClick()
                                                                 End Sub)
                         f.ShowDialog()
                         f.Dispose()
                     End Sub)
            ' Start and Fertig within the dialog's client area (not cut off at its bottom)
            Assert.True(inside)
            ' the cancelled check said it was running ('Prüfung läuft ...')
            Assert.Equal("Prüfung abgebrochen ...", cancelled)
            Dim report As String = File.ReadAllText(ELS_4.TS_SESSION_ID & "HitagSTrsProgCheck.txt")
            Assert.Contains(CStr(TestStammNr), report)
            ' the closing count is of the transponders the check found incomplete, not of those checked
            Assert.Contains("Transponder mit unvollständiger Programmierung: ", report)
            ' the editor stand-in, started by its name beside els4.exe, shows the report
            Dim editor As Process = Nothing
            For i As Integer = 1 To 20
                For Each p As Process In Process.GetProcesses()
                    If running.Contains(p.Id) Then Continue For
                    Try
                        Dim cmd As String = File.ReadAllText("/proc/" & p.Id & "/cmdline")
                        If cmd.Contains("Notepad.exe") AndAlso cmd.Contains("HitagSTrsProgCheck.txt") Then editor = p
                    Catch
                    End Try
                Next
                If editor IsNot Nothing Then Exit For
                Thread.Sleep(500)
            Next
            Assert.NotNull(editor)
            editor.Kill()
            ' the person dialog's check of the person, now blocked (GRUPPE1.HitagSTrsProgCheck, as
            ' its button runs it): the check names the person blocked, not 'nicht authentifiziert'
            Exec("update quadalin.Stamms set gesperrt=1 where StammNr=?", TestStammNr)
            Dim info As String = Nothing, incomplete As Integer
            Assert.True(GRUPPE1.HitagSTrsProgCheck(TestStammNr, False, info, incomplete))
            Assert.Equal(-1, incomplete)
            Assert.Contains("] ist gesperrt.", info)
        Finally
            ELS_4.PRO_TRSMODE_INTELLIGENT = False
            Exec("delete from quadalin.Stamms where StammNr=?", TestStammNr)
        End Try
    End Sub

End Class
