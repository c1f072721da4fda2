Imports System.IO
Imports els4

' The backup as els4 /DBBACKUP runs it (AutoDbBackup: dbbackup.exe, here stubs/dbbackup, found
' by Start_els4db in the program folder's sqlany12\Bin32), on the database of scripts/els-db.sh.
Public Class BackupTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly fx As StartFixture

    Public Sub New(ByVal f As StartFixture)
        fx = f
    End Sub


    <Fact>
    Public Sub UnattendedBackupWritesTheDatabaseIntoTheDaysFolderAndJournalsIt()
        LoginAsDba(fx)
        Dim dir As String = Path.Combine(Path.GetTempPath(), "els4bak" & Process.GetCurrentProcess().Id)
        Dim day As Integer = Weekday(Now, FirstDayOfWeek.Monday)
        Dim log As String = ELS_4.AppDir & "els-bkup" & day & ".log"
        Try
            Assert.True(BACKUP.AutoDbBackup("els4", "DBA", "SQL", dir), LastMessage())
            Dim db As String = Path.Combine(dir, ELS_4.LG(125 + day), "els4.db")
            Assert.True(File.Exists(db), File.ReadAllText(log))
            ' pg_restore reads the backup back: the tables are in it
            Dim psi As New ProcessStartInfo("pg_restore", "--list """ & db & """")
            psi.UseShellExecute = False
            psi.RedirectStandardOutput = True
            Using p As Process = Process.Start(psi)
                Assert.Contains("TABLE quadalin stamms", p.StandardOutput.ReadToEnd(), StringComparison.OrdinalIgnoreCase)
                p.WaitForExit()
            End Using
            Dim DbError As Boolean
            Assert.Equal(1, ELS_4.Get_Count("quadalin.Journal", "where Vorgang like '%" & dir & "%'", 0, DbError))
            ' a wrong password: no backup, and the tool's error stands in the log the program shows
            File.Delete(db)
            BACKUP.AutoDbBackup("els4", "DBA", "falsch", dir)
            Assert.False(File.Exists(db))
            Assert.Contains("password authentication failed", File.ReadAllText(log))
        Finally
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub

    ''' <summary>
    ''' Datei > Datenbank sichern into the program folder (the live database's place) is refused,
    ''' also where "/" separates the dialog's folders (Mono), and the dialog shows again (else the
    ''' settings files were copied onto themselves, leaving els4.ini empty).
    ''' </summary>
    <Fact>
    Public Sub BackupDialogRefusesTheProgramFolder()
        LoginAsDba(fx)
        Dim db As String = Path.Combine(ELS_4.AppDir0, "els4.db")
        Dim before As Integer = Len(LastMessage()), shown As Integer
        Try
            RunOnSta(New List(Of String), DialogResult.OK,
                     Sub() BACKUP.DbBackup("els4"),
                     Sub(w)
                         ' the program folder typed in and saved; the dialog shown again is cancelled
                         If w.GetType().Name <> "DialogForm" OrElse Not w.Visible Then Return
                         shown += 1
                         Dim d As Object = w.GetType().GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(w)
                         AnswerFileDialog(CType(d, FileDialog), db, If(shown = 1, "openSaveButton", "cancelButton"))
                     End Sub)
            Assert.False(File.Exists(db))
            ' the refusal says why: the program folder (the live database's place), not a folder that can't be written
            Assert.Contains("In das Programmverzeichnis " & AddChr34(ELS_4.AppDir0) & " kann nicht gesichert werden.", Mid(LastMessage(), before + 1))
        Finally
            File.Delete(db)
        End Try
    End Sub
End Class
