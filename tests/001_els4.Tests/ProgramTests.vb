Imports System.IO
Imports els4

' Texts of els4.lg as the user reads them in Konfiguration > Linien (the lines' list, the refusals
' of a new line, the question before the line server's files are copied to a line's folder) and
' in Konfiguration > Upgrade (the field the serial number is typed into), and in Hilfe > Info (the
' options of the licence).
Public Class ProgramTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture
    Private Const TestLineNr As Integer = 97
    Private Const TestFolder As String = "/tmp/els4-linie97"

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub

    ''' <summary>
    ''' A line of another PC whose line server is not running, then Konfiguration > Linien as the
    ''' tree's node shows it (Get_Lines_lv12): the line's row in the second list, each cell with
    ''' its column's heading.
    ''' </summary>
    Private Function LineRow() As Dictionary(Of String, String)
        LoginForJobs(fx)
        Exec("delete from quadalin.Lines where LineNr=?", TestLineNr)
        Exec("insert into quadalin.Lines (LineNr, PC_Name, Beschreibung, LX_C1, LetzteAenderung_von, MandantNr) values (?, 'W7PC', 'Linientest', ?, 'DBA', 0)", TestLineNr, TestFolder)
        Dim row As New Dictionary(Of String, String)
        Try
            RunOnSta(Sub()
                         Dim m As els4F = MainWindow()
                         Assert.True(LINE1.Get_Lines_lv12(m.lv1, m.lv2, -1, False), LastMessage())
                         For Each it As ListViewItem In m.lv2.ListItems
                             If it.Text.EndsWith("(Linientest)") Then
                                 For c As Integer = 0 To it.SubItems.Count - 1
                                     row(m.lv2.Columns(c).Text) = it.SubItems(c).Text
                                 Next
                             End If
                         Next
                     End Sub)
        Finally
            Exec("delete from quadalin.Lines where LineNr=?", TestLineNr)
        End Try
        Return row
    End Function

    <Fact>
    Public Sub LineListHeadsTheLineServersFolderAsTheLineDialogNamesIt()
        Dim row As Dictionary(Of String, String) = LineRow()
        ' the folder of the line server (LX_C1) under the name lineF gives it, not the description's
        Assert.Equal(TestFolder, row(ELS_4.LG(1122)))
        Assert.Equal(ELS_4.LG(1118), row.First(Function(c) c.Value.EndsWith("(Linientest)")).Key)
    End Sub

    <Fact>
    Public Sub LineWhoseServerIsNotRunningShowsOffline()
        Dim row As Dictionary(Of String, String) = LineRow()
        Assert.Equal("Offline", row(ELS_4.LG(206)))
    End Sub

    <Fact>
    Public Sub NewLineRefusalsSayWhoMayCreateALine()
        LoginWithConfig(fx)
        Dim before As Integer
        Dim wasDBA As Boolean = ELS_4.UserIsDBA
        Try
            ' Bearbeiten > Neu on the lines' list (Handle_Lines 0) by an operator without DBA
            ELS_4.UserIsDBA = False
            before = Len(LastMessage())
            LINE1.Handle_Lines(Nothing, Nothing, 0)
            Assert.Contains("DBA", Mid(LastMessage(), before + 1))
            ' ... and by DBA while a client is selected
            ELS_4.UserIsDBA = True
            ELS_4.mandant.MandantSel = True
            before = Len(LastMessage())
            LINE1.Handle_Lines(Nothing, Nothing, 0)
            Assert.Contains("Mandant", Mid(LastMessage(), before + 1))
        Finally
            ELS_4.UserIsDBA = wasDBA
            ELS_4.mandant.MandantSel = False
        End Try
    End Sub

    <Fact>
    Public Sub LineStopWhileAStopWaitsSaysTheLineIsBeingStopped()
        LoginWithConfig(fx)
        ' a stop (XX) the line server has not taken yet, on a line no line server runs
        Exec("insert into quadalin.OnlineCmd (Prioritaet, LineNr, Datum, Kommando, DeviceNr, StammNr) values (0, ?, now(), 'XX', 0, 0)", TestLineNr)
        Dim before As Integer = Len(LastMessage())
        Dim wasMulti As Boolean = LINE1.MultiLine
        Try
            ' Linie > Stopp of a single line (els4F.8.vb)
            LINE1.MultiLine = False
            RunOnSta(Sub()
                         Dim f As New els4F
                         GetType(els4F).GetMethod("mLine_Stop_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, New Object() {Nothing, EventArgs.Empty})
                     End Sub)
        Finally
            LINE1.MultiLine = wasMulti
            Exec("delete from quadalin.OnlineCmd where LineNr=? and Kommando='XX'", TestLineNr)
        End Try
        Assert.Contains("ELS4 LINE wird bereits beendet.", Mid(LastMessage(), before + 1))
    End Sub

    <Fact>
    Public Sub LineServerFilesAreOfferedForCopyingWithAQuestion()
        Assert.True(fx.Started, "MainInit" & vbLf & LastMessage())
        ' lineF's OK with a new folder: the line server's files (LINE1.CheckLineServerFiles) are
        ' missing there; MsgBox1 answers the question with OK (not Yes), so nothing is copied
        Dim src As String = Path.Combine(Path.GetTempPath(), "els4-linesrc" & Process.GetCurrentProcess().Id)
        Dim dst As String = Path.Combine(Path.GetTempPath(), "els4-linedst" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(src)
        For Each n As String In {"vbntsvc.dll", "elbemex.exe", "elbemex.lg", "OEMANSI.DAT", "capt4line.exe", "ralvavel.exe", "ralvavel.lg", "capt4psrv.exe", "rtdsk50.exe", "dbstop.exe", "wsqlcalt.dll", "dbl50t.dll", "dbtl50t.dll", "wl50ent.dll", "wtr50t.dll", "skctrl4.dll", "hli2odbc4.dll", "dalvobex.dll", "skwsock4.dll", "skwcomm4.dll", "Win32.dll", "Microsoft.VisualBasic.Compatibility.dll", "saodbc.dll", "elbemex.exe.config", "System.Resources.Extensions.dll", "System.Memory.dll", "System.Buffers.dll", "System.Numerics.Vectors.dll", "System.Runtime.CompilerServices.Unsafe.dll"}
            File.WriteAllText(Path.Combine(src, n), n)
        Next
        Try
            Dim before As Integer = Len(LastMessage())
            Assert.False(LINE1.CheckLineServerFiles(src, dst, 2))
            Dim msg As String = Mid(LastMessage(), before + 1)
            Assert.Contains(dst, msg)
            Assert.Contains("?", msg)
            Assert.False(File.Exists(Path.Combine(dst, "elbemex.exe")))
        Finally
            Directory.Delete(src, True)
            If Directory.Exists(dst) Then Directory.Delete(dst, True)
        End Try
    End Sub

    ''' <summary>
    ''' A new line (28) with its own Programmverzeichnis, OK in the line dialog, Yes to the question:
    ''' the line server's files this build has are copied to the folder, with what elbemex.exe needs
    ''' to start from there (the copy stopped at vbntsvc.dll, which only Windows has).
    ''' </summary>
    <Fact>
    Public Sub NewLinesFolderGetsTheLineServer()
        LoginForJobs(fx)
        Dim dst As String = Path.Combine(Path.GetTempPath(), "els4-linie28-" & Process.GetCurrentProcess().Id)
        Exec("delete from quadalin.Lines where LineNr=28")
        Try
            ELS_4.AUTO_DB_BACKUP = False : ELS_4.IsRemoteApplication = True : ELS_4.DO_SILENTMODE = True
            RunOnSta(Sub()
                         Dim l As lineF = Global.els4.My.MyProject.Forms.lineF
                         AddHandler l.Shown, Sub() l.BeginInvoke(Sub()
                                                                    l.txtPath.Text = dst
                                                                    l.cmdOk.PerformClick()
                                                                    l.Unload()
                                                                End Sub)
                         l.Tag = "insert"
                         l.UsedLineNr = 28
                         l.ShowDialog()
                         l.Unload()
                     End Sub)
        Finally
            ELS_4.IsRemoteApplication = False : ELS_4.DO_SILENTMODE = False : ELS_4.AUTO_DB_BACKUP = True
            Exec("delete from quadalin.Lines where LineNr=28")
        End Try
        Try
            Assert.True(File.Exists(Path.Combine(dst, "elbemex.exe")), LastMessage())
            Assert.True(File.Exists(Path.Combine(dst, "Win32.dll")))
        Finally
            If Directory.Exists(dst) Then Directory.Delete(dst, True)
        End Try
    End Sub

    <Fact>
    Public Sub UpgradeNamesItsEntryFieldAsTheSerialCheckNamesIt()
        LoginWithConfig(fx)
        Dim before As Integer = Len(LastMessage())
        ' Konfiguration > Upgrade under the demo licence, No (by hand): a serial that is none
        Dim label As String = TryUpgrade("12345-ABC-1", "Upgradetest")
        ' the refusal names the value typed in as LG(478) does: "Seriennummer: 12345-ABC-1"
        Dim msg As String = Mid(LastMessage(), before + 1)
        Assert.Contains(ELS4_FCT.using1S(ELS_4.LG(478), "12345-ABC-1"), msg)
        Assert.Equal(Split(ELS_4.LG(478), ":")(0) & " :", label)
    End Sub

    ''' <summary>
    ''' Konfiguration > Upgrade, Yes (load an upgrade file): the file dialog opens again in the
    ''' folder of the file chosen last (it opened in the program's folder again: the folder was
    ''' taken from the current directory, which Mono's file dialog leaves as it was).
    ''' </summary>
    <Fact>
    Public Sub UpgradeFileDialogOpensInTheFolderOfTheLastFile()
        LoginWithConfig(fx)
        Dim dir As String = Path.Combine(Path.GetTempPath(), "els4-upgradetest")
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "test.els"), "no upgrade")
        Dim opened As New List(Of String), f As upgradeF = Nothing
        Try
            RunOnSta(New List(Of String), DialogResult.OK,
                     Sub()
                         f = New upgradeF
                         f.Handle_UpgradeFile()
                         f.Handle_UpgradeFile()
                         f.Dispose()
                     End Sub,
                     Sub(w)
                         ' the file dialog: the folder it opens in noted, the file typed in and opened
                         If w.GetType().Name <> "DialogForm" Then Return
                         opened.Add(f.cDlg2Open.InitialDirectory)
                         AnswerFileDialog(f.cDlg2Open, Path.Combine(dir, "test.els"))
                     End Sub)
            Assert.Equal(2, opened.Count)
            Assert.Equal(dir, opened(1))
        Finally
            Directory.Delete(dir, True)
            SaveSetting(ELS_4.AppTitle, "Settings", "upgradeF_LastUsedDir", "")
        End Try
    End Sub

    ''' <summary>
    ''' Hilfe > Info of a licence with time recording, internal and external (OPTIONEN 4 and 8, as
    ''' Get_ELS_Config sets KOMGEH and EXTERN_KOMGEH), tried behind the demo licence with the flags
    ''' set as those options set them: the box names both; its time recording line read
    ''' 'Demoversion : Ja'.
    ''' </summary>
    <Fact>
    Public Sub InfoNamesTheLicencesTimeRecording()
        LoginForJobs(fx)
        Dim before As Integer = Len(LastMessage())
        Try
            RunOnSta(Sub()
                         Dim m As els4F = MainWindow()
                         ELS_4.KOMGEH = True : ELS_4.EXTERN_KOMGEH = True
                         GetType(els4F).GetMethod("mHelp_Info1_Click", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(m, {m.mHelp_Info1, EventArgs.Empty})
                     End Sub)
        Finally
            ELS_4.KOMGEH = False : ELS_4.EXTERN_KOMGEH = False
        End Try
        Dim msg As String = Mid(LastMessage(), before + 1)
        Assert.Contains(vbCrLf & "Zeiterfassung : Ja" & vbCrLf & "Externe Zeiterfassung : Ja", msg)
        Assert.DoesNotContain("Demoversion", msg)
    End Sub
    ''' <summary>
    ''' The line dialog's "..." beside Programmverzeichnis: the folder choice (showdirF) opens with
    ''' the drive (c:, the root "/") in its tree, the drive opened lists its folders, and the folder
    ''' chosen with OK is the line dialog's Programmverzeichnis.
    ''' </summary>
    <Fact>
    Public Sub LineFolderChosenIsTheLinesFolder()
        LoginForJobs(fx)
        Dim chosen As String = Nothing
        RunOnSta(Sub()
                     Dim f As showdirF = Global.els4.My.MyProject.Forms.showdirF
                     AddHandler f.Shown, Sub() f.BeginInvoke(Sub()
                                                                Dim drive As TreeNode = f.tv1.Nodes(0).Nodes(0)
                                                                drive.Expand()
                                                                For Each n As TreeNode In drive.Nodes
                                                                    If n.Text = "tmp" Then f.tv1.SelectedNode = n
                                                                Next
                                                                f.cmdOk.PerformClick()
                                                                f.Unload()
                                                            End Sub)
                     Dim l As lineF = Global.els4.My.MyProject.Forms.lineF
                     AddHandler l.Shown, Sub() l.BeginInvoke(Sub()
                                                                l.cmdPath.PerformClick()
                                                                chosen = l.txtPath.Text
                                                                l.Unload()
                                                            End Sub)
                     l.Tag = "insert"
                     l.UsedLineNr = TestLineNr
                     l.ShowDialog()
                     l.Unload()
                 End Sub)
        Assert.Equal("/tmp", chosen)
    End Sub

End Class
