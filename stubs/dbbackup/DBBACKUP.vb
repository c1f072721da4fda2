' Stand-in for SQL Anywhere's backup tool (dbbackup.exe), as 001's BACKUP.vb starts it:
'   dbbackup.exe -c "uid=..;pwd=..;dsn=<dsn>" -y -o <log> <folder>
'   dbbackup.exe -c "uid=..;pwd=..;eng=<server>;dbn=<database>" (or dbf=<file>) -y -o <log> <folder>
' The database behind the connection (the ODBC DSN, or the DSN <server>-<database> that the
' program's DSNs are named by) is written into <folder> as <database>.db by PostgreSQL's pg_dump
' (custom format, pg_restore reads it back), logged in as uid with pwd; -y replaces that file
' without asking. The log (-o) gets what the run did and, on a failure, pg_dump's error; the exit
' code is 0 only for a written backup.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text.RegularExpressions

Module DBBACKUP

    Function Main(ByVal args() As String) As Integer
        Dim conn As String = "", logFile As String = "", folder As String = "", replace As Boolean
        Dim i As Integer = 0
        Do While i < args.Length
            Select Case args(i).ToLower()
                Case "-c" : i += 1 : conn = args(i)
                Case "-o" : i += 1 : logFile = ToPath(args(i))
                Case "-y" : replace = True
                Case Else : folder = ToPath(args(i))
            End Select
            i += 1
        Loop
        Dim log As New List(Of String)
        log.Add("Database backup (PostgreSQL pg_dump standing in for dbbackup)")
        Dim rc As Integer = Backup(Parse(conn), folder, replace, log)
        If logFile <> "" Then File.WriteAllLines(logFile, log.ToArray())
        For Each l As String In log
            Console.WriteLine(l)
        Next
        Return rc
    End Function

    ' A path as the program writes it: backslashes and quotes of the Windows command line.
    Private Function ToPath(ByVal s As String) As String
        Return s.Trim(""""c).Replace("\"c, "/"c)
    End Function

    Private Function Parse(ByVal conn As String) As Dictionary(Of String, String)
        Dim p As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each part As String In conn.Split(";"c)
            Dim k As Integer = part.IndexOf("="c)
            If k > 0 Then p(part.Substring(0, k).Trim()) = part.Substring(k + 1).Trim()
        Next
        Return p
    End Function

    ' Host, port and database of the DSN, from the system's and the user's odbc.ini.
    Private Function ReadDsn(ByVal dsn As String) As Dictionary(Of String, String)
        Dim r As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim home As String = Environment.GetEnvironmentVariable("HOME")
        For Each f As String In {Environment.GetEnvironmentVariable("ODBCINI"), "/etc/odbc.ini", If(home Is Nothing, Nothing, Path.Combine(home, ".odbc.ini"))}
            If String.IsNullOrEmpty(f) OrElse Not File.Exists(f) Then Continue For
            Dim inSection As Boolean = False
            For Each l As String In File.ReadAllLines(f)
                Dim t As String = l.Trim()
                If t.StartsWith("[") Then
                    inSection = String.Equals(t.Trim("["c, "]"c), dsn, StringComparison.OrdinalIgnoreCase)
                ElseIf inSection AndAlso t.Contains("=") Then
                    r(t.Substring(0, t.IndexOf("="c)).Trim()) = t.Substring(t.IndexOf("="c) + 1).Trim()
                End If
            Next
            If r.Count > 0 Then Exit For
        Next
        Return r
    End Function

    Private Function Backup(ByVal c As Dictionary(Of String, String), ByVal folder As String, ByVal replace As Boolean, ByVal log As List(Of String)) As Integer
        Dim dsn As String = "", dbn As String = ""
        If c.ContainsKey("dbn") Then dbn = c("dbn")
        If dbn = "" AndAlso c.ContainsKey("dbf") Then dbn = Path.GetFileNameWithoutExtension(ToPath(c("dbf")))
        If c.ContainsKey("dsn") Then
            dsn = c("dsn")
        ElseIf c.ContainsKey("eng") Then
            dsn = c("eng") & "-" & dbn
        End If
        Dim d As Dictionary(Of String, String) = ReadDsn(dsn)
        If folder = "" OrElse Not d.ContainsKey("Database") Then
            log.Add("Error: no backup folder, or no database found for the connection (" & dsn & ")")
            Return 1
        End If
        If dbn = "" Then dbn = d("Database")
        Dim target As String = Path.Combine(folder, dbn & ".db")
        If File.Exists(target) AndAlso Not replace Then
            log.Add("Error: " & target & " exists")
            Return 1
        End If
        Directory.CreateDirectory(folder)
        ' pg_dump writes to this process, which writes the file, so that the folder's name is
        ' mapped here as the program's paths are (MONO_IOMAP)
        Dim psi As New ProcessStartInfo("pg_dump", "-Fc -h """ & If(d.ContainsKey("Servername"), d("Servername"), "127.0.0.1") & """ -p " & If(d.ContainsKey("Port"), d("Port"), "5432") &
                                        " -U """ & c("uid").ToLower() & """ -w """ & d("Database") & """")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        psi.EnvironmentVariables("PGPASSWORD") = If(c.ContainsKey("pwd"), c("pwd"), "")
        Using p As Process = Process.Start(psi)
            Dim err As Threading.Tasks.Task(Of String) = p.StandardError.ReadToEndAsync()
            Using f As FileStream = File.Create(target & ".tmp")
                p.StandardOutput.BaseStream.CopyTo(f)
            End Using
            p.WaitForExit()
            If p.ExitCode <> 0 Then
                File.Delete(target & ".tmp")
                log.AddRange(Regex.Split(err.Result.Trim(), "\r?\n"))
                log.Add("Database backup not completed")
                Return 1
            End If
        End Using
        File.Delete(target)
        File.Move(target & ".tmp", target)
        log.Add("Database " & d("Database") & " backed up into " & target & " (" & New FileInfo(target).Length & " bytes)")
        log.Add("Database backup completed")
        Return 0
    End Function

End Module
