Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports els4

' The person jobs of els4 as their buttons run them: a photo too large to store as it is, stored
' from the person dialog; the form letter and the badge of a person, printed on the PDF printer
' of scripts/setup.sh (cups-pdf, pages in ~/PDF) and looked at with poppler's tools.
Public Class PersonJobsTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private Shared ReadOnly PdfDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    Private Sub Login()
        Assert.True(fx.Started, "MainInit" & vbLf & LastMessage())
        Dim locked As Boolean
        ELS_4.bediener = "DBA"
        DATABASE.DisconnectUser()
        DATABASE.UserConnName = DATABASE.ConnectionName()
        Assert.True(DATABASE.ConnectAsUser("DBA", "SQL", 0, locked), "ConnectAsUser" & vbLf & LastMessage())
        Assert.True(ELS_4.Get_ELS_Config(), "Get_ELS_Config" & vbLf & LastMessage())
    End Sub

    Private Shared Sub AddPerson(ByVal StammNr As Integer, ByVal Name As String, ByVal Bemerkung As String)
        Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, Vorname, MandantNr, Gueltig_von, Gueltig_bis, LetzteAenderung_von, ST_S1, gesperrt, Bemerkung) values (?, '01', '01', ?, ?, 'Berta', 0, ?, ?, 'DBA', 1, 0, ?)",
             StammNr, "7E99" & StammNr, Name, New Date(2020, 1, 1), New Date(2099, 12, 31, 23, 59, 0), Bemerkung)
        ELS_4.stamm.StammTyp.Value = "01"
    End Sub

    Private Shared Sub RunOnSta(ByVal job As ThreadStart)
        Dim ex As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    job()
                                Catch e As Exception
                                    ex = e
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        Assert.True(t.Join(120000), "job hangs" & vbLf & LastMessage())
        If ex IsNot Nothing Then Throw New Exception("job failed", ex)
    End Sub

    ''' <summary>What the poppler tool (with its arguments before the file) answers for the first PDF
    ''' printed after since whose answer contains what.</summary>
    Private Shared Function PrintedPdf(ByVal since As DateTime, ByVal tool As String, ByVal args As String, ByVal what As String) As String
        Dim t0 As DateTime = Now
        Do While Now < t0.AddSeconds(60)
            For Each f As FileInfo In If(Directory.Exists(PdfDir), New DirectoryInfo(PdfDir).GetFiles("*.pdf"), New FileInfo() {})
                If f.LastWriteTime < since OrElse f.Length = 0 Then Continue For
                Dim p As New ProcessStartInfo(tool, args & " """ & f.FullName & """" & If(tool = "pdftotext", " -", ""))
                p.UseShellExecute = False
                p.RedirectStandardOutput = True
                Using pr As Process = Process.Start(p)
                    Dim s As String = pr.StandardOutput.ReadToEnd()
                    pr.WaitForExit()
                    If s.Contains(what) Then Return s
                End Using
            Next
            Thread.Sleep(500)
        Loop
        Throw New Exception("no PDF with " & what & " in " & PdfDir & vbLf & LastMessage())
    End Function

    <Fact>
    Public Sub LargePhotoIsStoredAsShown()
        Const StammNr As Integer = 9964
        Login()
        AddPerson(StammNr, "Fotoprobe", "")
        ' a photo file over the 32 KB that the person's picture row takes, as the file dialog picks it
        Dim photo As String = Path.Combine(Path.GetTempPath(), "wc-fotoprobe.png")
        Using bmp As New Bitmap(300, 300)
            Dim rnd As New Random(7)
            For x As Integer = 0 To 299
                For y As Integer = 0 To 299
                    bmp.SetPixel(x, y, Color.FromArgb(rnd.Next(256), rnd.Next(256), rnd.Next(256)))
                Next
            Next
            bmp.Save(photo, Imaging.ImageFormat.Png)
        End Using
        Dim saved As String = Nothing, DbError As Boolean
        ' the file the dialog renders the photo into, left from no earlier run
        File.Delete(Replace(ELS_4.AppDir & ELS_4.TS_SESSION_ID & "PicData1.$$$", "\", "/"))
        Try
            RunOnSta(Sub()
                         Dim m As els4F = Global.els4.My.MyProject.Forms.els4F
                         ELS_4.els4F_loaded = False
                         m.Show()
                         Application.DoEvents()
                         m.tv1.FindNode("tvlv-trspndr").Expand()
                         m.tv1.NodeSelect(m.tv1.FindNode("tvlv-trspndr_01"))
                         m.tv1.DoClick()
                         For Each it As ListViewItem In m.lv1.ListItems
                             If it.Name.EndsWith("_" & StammNr) Then it.Selected = True : it.Focused = True
                         Next
                         m.lv1.DoClick()
                         Dim f As stammF = Global.els4.My.MyProject.Forms.stammF
                         ELS_4.stammF_loaded = False
                         ' the picture as the person dialog takes it from the file dialog, then OK
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                     Assert.True(STAMM1.Load_Picture(f.picTemp, f.picUser, photo, False))
                                                                     f.picUser.Visible = True : f.picUser.Tag = photo
                                                                     f.cmdOk.PerformClick()
                                                                     saved = CStr(f.Tag)
                                                                     If saved <> "ok" Then f.Unload()
                                                                 End Sub)
                         m.mEdit_EditMode_Edit.PerformClick()
                         Dim until As Date = Now.AddSeconds(30)
                         Do While saved Is Nothing AndAlso Now < until
                             Application.DoEvents()
                             Thread.Sleep(20)
                         Loop
                     End Sub)
            Assert.True(saved = "ok", "not saved" & vbLf & LastMessage())
            ' stored as the dialog shows it, not as an empty picture
            Assert.True(ELS_4.Get_Count("quadalin.Stamm_PicData", "where StammNr=" & StammNr & " and picfile_len > 0", 0, DbError) = 1, LastMessage())
        Finally
            Exec("delete from quadalin.Stamm_PicData where StammNr=?", StammNr)
            Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
            Exec("delete from quadalin.Journal where Vorgang like ?", "%[Person: " & StammNr & "]%")
            File.Delete(photo)
        End Try
    End Sub

    <Fact>
    Public Sub FormLetterIsPrintedAtItsMargins()
        Const StammNr As Integer = 9965
        Login()
        AddPerson(StammNr, "Randprobe", "")
        Dim saved As String = ELS_4.AppDir & "RTF01\Randprobe, Berta (" & StammNr & ").rtf"
        Dim since As DateTime = Now.AddSeconds(-2)
        Try
            ' stammF's Formular button, OK in the mode "print and save"
            RunOnSta(Sub()
                         Dim f As New printform01F
                         f.Tag = StammNr
                         AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                     f.chkFileRTF.CheckState = CheckState.Indeterminate
                                                                     f.cmdOk.PerformClick()
                                                                 End Sub)
                         f.ShowDialog()
                         f.Unload()
                         f.Dispose()
                     End Sub)
            ' the first line at the left margin of 15 hundredths of an inch the dialog sets (10.8
            ' points), not 15 points in, with the line width the page counts past its right edge
            Dim box As String = PrintedPdf(since, "pdftotext", "-bbox", "Randprobe")
            Dim first As Match = Regex.Match(box, "<word xMin=""([\d.]+)""")
            Assert.InRange(Val(first.Groups(1).Value), 10.0, 11.6)
        Finally
            Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
            If File.Exists(saved) Then File.Delete(saved)
        End Try
    End Sub

    <Fact>
    Public Sub BadgeIsPrintedWholeAtCardSize()
        Const StammNr As Integer = 9966
        Login()
        AddPerson(StammNr, "Ausweisprobe", "")
        Dim since As DateTime = Now.AddSeconds(-2)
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
                         f.Tag = StammNr
                         f.ShowDialog()
                         dlg.Stop()
                         ' the text box taken from the screen lies within the form, so that the badge
                         ' takes nothing of what the screen shows beside it
                         whole = f.ClientRectangle.Contains(f.rtb1.Bounds)
                         f.Dispose()
                     End Sub)
            Assert.True(whole)
            ' the badge's 321 pixels at 100 per inch, as the page counts, not at 72 (one a point)
            Dim list As String = PrintedPdf(since, "pdfimages", "-list", " 321 ")
            Dim row() As String = Regex.Split(Array.Find(Split(list, vbLf), Function(l) l.Contains(" 321 ")).Trim(), "\s+")
            Assert.Equal("100", row(12))
        Finally
            Exec("delete from quadalin.Stamms where StammNr=?", StammNr)
        End Try
    End Sub
End Class
