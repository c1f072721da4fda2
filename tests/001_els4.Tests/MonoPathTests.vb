Imports System.IO
Imports System.Threading
Imports els4

' Paths under Mono, where a path has no drive and "/" separates its folders: the re-login of
' Datei > Anmelden (F11) to the server that els4.ini names, Konfiguration > Linie starten with
' the line server built beside els4.exe, and the folder of the backup dialog.
Public Class MonoPathTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub


    <Fact>
    Public Sub ReloginTakesTheServerOfEls4IniAndShowsTheLoginForm()
        Assert.True(fx.Started, "MainInit" & vbLf & LastMessage())
        Dim ini As String = ELS_4.ELS4_Inifile
        Dim other As String = Path.Combine(Path.GetTempPath(), "els4-relogin-" & Guid.NewGuid().ToString("N") & ".ini")
        File.WriteAllText(other, "[Settings]" & vbCrLf & "SQLservername=els4db2" & vbCrLf & "DisableService=1" & vbCrLf & "[els4db2]" & vbCrLf & "SQLstart=$(ODBC)" & vbCrLf)
        ELS_4.ELS4_Inifile = other
        Dim shown As Boolean
        Try
            ' Timer3_Tick after F11: back to the program folder, the main form unloads, the server
            ' of els4.ini is started and the login form shows
            RunOnSta(Sub()
                         Dim f As New els4F
                         GetType(els4F).GetMethod("mFileX_Login_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, Nothing)
                         Dim l As loginF = Global.els4.My.MyProject.Forms.loginF
                         shown = l.Visible
                         l.Visible = False
                     End Sub)
            Assert.True(shown)
            Assert.Equal("els4db2:els4", ELS_4.DB_START)
        Finally
            ELS_4.ELS4_Inifile = ini
            DATABASE.Start_els4db(0)
            File.Delete(other)
        End Try
        Assert.Equal("els4db:els4", ELS_4.DB_START)
    End Sub

    <Fact>
    Public Sub LineStartRunsTheLineServerBesideEls4()
        Assert.True(fx.Started, "MainInit" & vbLf & LastMessage())
        Dim hwnd As Integer
        ' one line server a display: a window of another run would stop this one at its start
        Assert.False(FindWindowByEnum("ELS4 LINE", hwnd))
        Dim started As Date = Now
        ' Linie starten of a single line (els4F.8.vb), from another working folder
        ChDir(Path.GetTempPath())
        RunOnSta(Sub() ELS4_FCT.StartProgramm(New Form, ELS_4.AppDir & "elbemex.exe", "", False))
        Try
            ' elbemex opens its log window, titled with the line of its elbemex.ini, and stays
            ' (the demo licence refusal waits for the user)
            Dim found As Boolean
            For i As Integer = 1 To 60
                Thread.Sleep(500)
                found = FindWindowByEnum("ELS4 LINE1", hwnd)
                If found Then Exit For
            Next
            Assert.True(found, "no window of elbemex")
            Assert.Equal(ELS_4.AppDir0, CurDir())
        Finally
            ' the line server started here is ended here: it has elbemex.exe of this folder on
            ' its command line
            For Each p As Process In Process.GetProcesses()
                Try
                    If p.StartTime >= started.AddSeconds(-1) AndAlso File.ReadAllText("/proc/" & p.Id & "/cmdline").Contains(ELS_4.AppDir0) Then p.Kill()
                Catch
                End Try
            Next
        End Try
    End Sub

    <Fact>
    Public Sub BackupDialogPathIsSplitIntoFolderAndFile()
        ' BACKUP.DbBackup: the name the save dialog returns must be els4.db, its folder is the target
        Dim ff As String = Path.Combine(Path.GetTempPath(), "els4.db")
        Assert.Equal("els4.db", ELS_4.Extract_FileName(ff))
        Assert.Equal(Path.GetDirectoryName(ff), ELS_4.Extract_Pathname(ff))
    End Sub
End Class
