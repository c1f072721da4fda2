''' <summary>
''' Backs up the application's database, either by running Sybase dbbackup.exe or, for Microsoft SQL
''' Server, sqlcmd.exe with a BACKUP DATABASE statement, each started as a separate process through
''' Shell. The interactive routines ask for a target in the main form's save dialog and store the
''' chosen folder in the settings under DB_SERV plus LAST_BACKUP_DIR. They then show backupF while
''' the tool runs, read the tool's log back, journal the run, copy the ini files next to the backup
''' and show the log. The automatic routines use per-weekday folders and logs without dialogs, wait
''' a fixed four seconds and journal. The shared flags USE_MSSQL, USE_ODBC and SQLCLIENT choose the
''' tool and connection style, and MS_CheckIfRemoteServer sets SQLCLIENT.
''' </summary>
Module BACKUP

    ''' <summary>
    ''' Appended to DB_SERV to form the settings key for the last backup folder, so each server
    ''' keeps its own remembered folder; both interactive routines read and write it.
    ''' </summary>
    Const LAST_BACKUP_DIR As String = "_LastBackupDir2"
    Const DB_EXT As String = ".db"
    Const DB_BACKUP As String = "dbbackup"
    Const BACKUP_LOG As String = "els-bkup.log"
    ''' <summary>
    ''' AutoDbBackup fills the # through using1I with the weekday index, so each weekday keeps its
    ''' own log in AppDir, which that day's next run replaces.
    ''' </summary>
    Const BACKUPx_LOG As String = "els-bkup#.log"

    ''' <summary>
    ''' Writes one journal entry of kind "O" under the LG(959) caption. The folder text gets the
    ''' workstation name in brackets when PC_NAME is set, e.g. PC_NAME "WS1" and dd "D:\Bk" give
    ''' "[WS1] D:\Bk". The automatic routines pass 0 as MandantNr.
    ''' </summary>
    Private Sub Journalize_Backup(ByVal uid As String, ByVal dd As String, ByVal MandantNr As Integer)
        ' ===================================
        '
        Dim rem1 As String
        Dim rem2 As String

        If PC_NAME = "" Then
            rem1 = dd
        Else
            rem1 = "[" & PC_NAME & "] " & dd
        End If

        rem2 = "O"
        Write_Journal(rem2, LG(959), "", rem1, uid, MandantNr, True)

    End Sub

    ''' <summary>
    ''' Copies the four ini files from AppDir into DstDir, skipping any that don't exist; DstDir
    ''' must already end in a backslash because the names are appended directly. The first failing
    ''' copy shows both paths with the exception text and returns False, and files copied before it
    ''' stay in place.
    ''' </summary>
    Private Function CopyIniFiles(ByVal DstDir As String) As Boolean
        ' ==========================================================
        '           copy the ini files from AppDir to DstDir
        '
        Dim msg As String
        Dim file1 As String = ""
        Dim file2 As String = ""
        '
        Try
            '
            file1 = AppDir & "els4.ini"
            file2 = DstDir & "els4.ini"
            If FileExists(file1, True) Then
                FileCopy(file1, file2)
            End If
            '
            file1 = AppDir & "elbemex.ini"
            file2 = DstDir & "elbemex.ini"
            If FileExists(file1, False) Then
                FileCopy(file1, file2)
            End If
            '
            file1 = AppDir & "ralvavel.ini"
            file2 = DstDir & "ralvavel.ini"
            If FileExists(file1, False) Then
                FileCopy(file1, file2)
            End If
            '----
            file1 = AppDir & "els4-alarm.ini"
            file2 = DstDir & "els4-alarm.ini"
            If FileExists(file1, False) Then
                FileCopy(file1, file2)
            End If
            '
        Catch ex As Exception
            msg = "FileCopy exception.!" & vbCrLf & vbCrLf
            msg = msg & file1 & " ->" & vbCrLf & file2 & vbCrLf & vbCrLf
            msg = msg & "(" & ex.Message & ")"
            Call MsgBox1(msg, MsgBoxStyle.Exclamation, "")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The save dialog here only chooses the target folder, because dbbackup writes the database
    ''' file under its own name into the folder given last on the command line. Under On Error GoTo
    ''' resume_down, any runtime error puts its number in xInp and its text in msg and continues at
    ''' the next statement. The xInp tests after Kill, Shell and FileOpen therefore detect failures
    ''' of those calls.
    ''' </summary>
    Public Sub DbBackup(ByVal DbFile As String)
        ' ========================================
        ' backup ELS4.db = database!
        '
        Dim dlg_cancel As Boolean
        Dim shell_pid As Integer
        Dim rc As Integer
        Dim flt As String
        Dim dd As String
        Dim ff As String
        Dim rem1 As String
        Dim rem2 As String
        Dim dbbackup_exe As String
        Dim dbbackup_log As String
        Dim par As String
        Dim x_PID As Integer
        Dim zdlg As DialogResult
        Dim xInp As Integer
        Dim msg As String = ""
        Dim XUserDir As String
        Dim fline As String
        Dim lines As Integer
        Dim ftxt As String
        '
        With els4F
            .cDlg1Save.Title = LG(959) & " ..."
            flt = "# (*.db)|*.db|# (*.*)|*.*"
            .cDlg1Save.Filter = using2S(flt, LG(960), LG(345))
            .cDlg1Save.FilterIndex = 1
            .cDlg1Save.CheckPathExists = True
            .cDlg1Save.CheckFileExists = False
            .cDlg1Save.OverwritePrompt = False
            ' Preselect the only file name the loop below accepts.
            .cDlg1Save.FileName = DbFile & DB_EXT
            rem1 = GetSetting(AppTitle, "Settings", DB_SERV & LAST_BACKUP_DIR, AppDir0)
            .cDlg1Save.InitialDirectory = rem1
            On Error GoTo resume_down    ' bei cncl.
            ' Repeats until the user cancels or picks a name equal to DbFile & ".db", compared
            ' case-insensitively. The path AppDir & DbFile & ".db" itself is refused, as is any
            ' path with Unicode characters. A wrong name resets the proposal and reopens the
            ' dialog.
            Do
                zdlg = .cDlg1Save.ShowDialog
                DoEvents(False)
                If zdlg <> Windows.Forms.DialogResult.OK Then
                    dlg_cancel = True
                    Exit Do
                End If
                ff = .cDlg1Save.FileName
                If UCase(Add_BS(Extract_Pathname(ff)) & Extract_FileName(ff)) = UCase(AppDir & DbFile & DB_EXT) Then
                    Call MsgBox1(using1S(LG(961), AddChr34(AppDir0)), MsgBoxStyle.Exclamation, "")
                Else

                    If ContainsUnicodeChar(.cDlg1Save.FileName) Then
                        Dim msg2 As String
                        msg2 = LG(1562) & vbCrLf
                        msg2 = msg2 & "(" & .cDlg1Save.FileName & ")"
                        Call MsgBox1(msg2, MsgBoxStyle.Exclamation, "")
                    Else
                        ff = Extract_FileName(.cDlg1Save.FileName)
                        If UCase(ff) = UCase(DbFile & DB_EXT) Then
                            Exit Do
                        End If
                        Call MsgBox1(using1S(LG(962), AddChr34(DbFile & DB_EXT)), MsgBoxStyle.Exclamation, "")
                        .cDlg1Save.FileName = DbFile & DB_EXT
                    End If
                End If
            Loop

            ' Restores the current drive and folder to AppDir0, since the file dialog can change
            ' them; this runs before the cancel test so both exits leave it restored.
            If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0)
            ChDir(AppDir0)
            If dlg_cancel Then Exit Sub

            '
            ff = .cDlg1Save.FileName

            dd = Extract_Pathname(ff)
            If dd = "" Then Exit Sub
            ' if drive: add '\' !
            If dd.Length = 2 Then
                If Right(dd, 1) = ":" Then
                    dd = dd & "\" : XUserDir = dd '*
                End If
            End If
            XUserDir = Add_BS(dd)       '*

            ' The folder is stored before any quoting, ready as InitialDirectory for the next
            ' dialog.
            SaveSetting(AppTitle, "Settings", DB_SERV & LAST_BACKUP_DIR, dd)

            ' Rebuilds the path of the file dbbackup will write, to warn before it is overwritten;
            ' e.g. dd "D:\" gives "D:\" & DbFile & ".db", and dd "D:\Bk" gives "D:\Bk\" & DbFile &
            ' ".db".
            ff = dd
            If Right(ff, 1) = "\" Then
                ff = ff & DbFile & DB_EXT
            Else
                ff = ff & "\" & DbFile & DB_EXT
            End If
            If FileExists(ff, False) Then
                flt = using1S(LG(963), ff) & vbCrLf
                flt = flt & LG(964)
                If MsgBox1(flt, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then
                    Exit Sub
                End If
            End If

            If FileIsLocked(ff, True) Then
                Exit Sub
            End If

            dbbackup_log = AppDir & BACKUP_LOG

            ' Deleting the old log makes the text read back later come from this run only. Error
            ' 53 (file not found) from Kill counts as success; any other number aborts with its
            ' message.
            xInp = 0
            Kill(dbbackup_log)      '* sonst AppendText?

            If xInp = 0 Then GoTo a20
            If xInp = 53 Then GoTo a20
            BeepZ()
            Call MsgBoxDbg(using1S(LG(965), dbbackup_log) & msg, MsgBoxStyle.Exclamation, "")
            Exit Sub
a20:
            ' Paths containing spaces are quoted so the command line splits correctly. dd itself
            ' becomes quoted, so the journal entry later sees the quoted form. The log is quoted
            ' when AppDir has a space because the log lives there.
            If InStr(1, dd, " ", CompareMethod.Text) > 0 Then
                rem1 = dd
                dd = """" & rem1 & """"
            End If

            If InStr(1, AppDir, " ", CompareMethod.Text) > 0 Then
                rem2 = """" & dbbackup_log & """"
            Else
                rem2 = dbbackup_log
            End If
            xInp = 0
            '
            ff = SybaseWin32Dir & DB_BACKUP & ".exe"

            ' The connection string goes through -c: by ODBC DSN DB_SERV & "-els4" when USE_ODBC
            ' and SQLCLIENT are both set, else by engine and database name. -y replaces existing
            ' files without asking, -o names the log read back below, and the last argument is the
            ' target folder.
            par = ff & " -c ""uid=" & bediener & ";pwd=" & kennwort
            If USE_ODBC And SQLCLIENT Then
                par = par & ";dsn=" & DB_SERV & "-els4"" -y -o " & rem2 & " " & dd
            Else
                par = par & ";eng=" & DB_SERV & ";dbn=" & DbFile & """ -y -o " & rem2 & " " & dd
            End If

            ' Started without waiting; Shell returns the process id used to find the tool's
            ' process, and a launch error reaches xInp through resume_down.
            x_PID = Shell(par, AppWinStyle.MinimizedFocus, False, -1)    ' ""uid=els4; pwd=*******""
            If xInp <> 0 Then
                BeepZ()
                Call MsgBoxDbg(using1S(LG(966), ff) & msg, MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If
            '
            '--- until DOS box apears = sleep!
            '
            For rc = 1 To 20
                pause(100)
                If FindProcessIdByEnum(x_PID, shell_pid) Then
                    Exit For
                End If
                pause(100)
            Next
            '
            ' CallMe => backupF.frm  CMD = 4
            '
            If shell_pid <> 0 Then
                backupF.Tag = CStr(shell_pid)
                SetForegroundWindow(.Handle.ToInt32)
                zdlg = backupF.ShowDialog
                DoEvents(False)
            Else
                If FileExists(dbbackup_log, False) Then
                    zdlg = Windows.Forms.DialogResult.OK
                Else
                    zdlg = Windows.Forms.DialogResult.None
                End If
            End If
            '----
            If zdlg = Windows.Forms.DialogResult.OK Then

                ' The journal entry is written before the log is checked. The log is joined line
                ' by line with CRLF; if FileOpen fails, xInp becomes nonzero, reading is skipped
                ' and ftxt stays empty.
                Call Journalize_Backup(bediener, dd, mandant.MandantNr)

                ftxt = ""
                xInp = 0
                Dim t1 = FreeFile()
                FileOpen(t1, dbbackup_log, OpenMode.Input)
                If xInp = 0 Then
                    Do Until EOF(t1)
                        rem1 = LineInput(t1)
                        If ftxt = "" Then
                            ftxt = rem1
                        Else
                            ftxt = ftxt & vbCrLf & rem1
                        End If
                    Loop
                    FileClose(t1)
                End If
                '

                If ftxt <> "" Then
                    CopyIniFiles(XUserDir)
                    '
                    ff = SybaseWin32Dir & DB_BACKUP & ".exe"
                    MsgBox1(using1S(LG(967), ff) & vbCrLf & vbCrLf & ftxt, MsgBoxStyle.Information, "")
                    '
                End If
            End If
            '
        End With
        Exit Sub

' Shared error target for the whole routine; Resume Next continues right after the failing
' statement so the following xInp check can react.
resume_down:
        ' E beep, schlimm wegen notepad !!!!!!!!!!!!!!!!!!!! ??
        xInp = Err.Number
        msg = vbCrLf & "(" & Err.Description & ")"
        Resume Next
    End Sub

    ''' <summary>
    ''' Unattended Sybase backup into dd plus the weekday name, so backups rotate over seven folders
    ''' and -y replaces each one a week later. Unlike DbBackup it connects with dbf= instead of
    ''' dbn=. It waits a fixed 4 seconds instead of watching the process, and returns True once the
    ''' process has started and the journal is written.
    ''' </summary>
    Public Function AutoDbBackup(ByVal DbFile As String, ByVal pn As String, ByVal pw As String, ByVal dd As String) As Boolean
        ' =====================================================================================================================
        '
        On Error GoTo err_handler
        Dim dirname As String
        Dim dayname As String
        Dim ff As String
        Dim dbbackup_par As String
        Dim dbbackup_log As String
        Dim par As String
        Dim xUserDir As String
        Dim x_PID As Integer
        Dim err_no As Integer
        Dim err_desc As String
        Dim ignore_err As Integer
        Dim xDayIdx As Integer
        '
        AutoDbBackup = False
        ' Monday = 1 through Sunday = 7 selects both LG(126)..LG(132) and the log number, e.g.
        ' Wednesday gives 3.
        xDayIdx = Weekday(Now, FirstDayOfWeek.Monday)
        xUserDir = Add_BS(dd)
        dirname = Extract_Pathname(xUserDir)

        ' MkDir raises error 75 when the folder already exists (Mono's run time 57, so an existing
        ' folder is not made again). Only that number is skipped by the handler, and resetting
        ' ignore_err to -1 right after makes every later error abort the backup.
        ignore_err = 75
        If Dir(dirname, FileAttribute.Directory) = "" Then MkDir(dirname)
        ignore_err = -1

        Select Case xDayIdx
            Case 1 : dayname = LG(126)
            Case 2 : dayname = LG(127)
            Case 3 : dayname = LG(128)
            Case 4 : dayname = LG(129)
            Case 5 : dayname = LG(130)
            Case 6 : dayname = LG(131)
            Case 7 : dayname = LG(132)
            Case Else : dayname = DateString
        End Select
        ff = xUserDir & dayname

        ' A target containing a space is quoted for the command line, and the journal also
        ' receives the quoted form.
        If InStr(1, ff, " ", CompareMethod.Text) > 0 Then
            xUserDir = ff
            ff = """" & xUserDir & """"
        End If

        dbbackup_log = AppDir & using1I(BACKUPx_LOG, xDayIdx)
        '
        KillX(dbbackup_log)      '* sonst AppendText?
        If InStr(1, AppDir, " ", CompareMethod.Text) > 0 Then
            dbbackup_par = """" & dbbackup_log & """"
        Else
            dbbackup_par = dbbackup_log
        End If

        par = SybaseWin32Dir & "dbbackup.exe -c ""uid=" & pn & ";pwd=" & pw

        If USE_ODBC And SQLCLIENT Then
            par = par & ";dsn=" & DB_SERV & "-els4"" -y -o " & dbbackup_par & " " & ff
        Else
            par = par & ";eng=" & DB_SERV & ";dbf=" & DbFile & """ -y -o " & dbbackup_par & " " & ff
        End If

        ' A zero process id means nothing was started; the function then returns False without a
        ' journal entry.
        x_PID = Shell(par, AppWinStyle.MinimizedFocus, False, -1)    ' ""uid=els4; pwd=*******""
        If x_PID = 0 Then Exit Function
        '
        ' Wait for Sybase dbbackup
        '
        Call pause(4000)
        '
        Call Journalize_Backup(pn, ff, 0)
        AutoDbBackup = True
exit_func:
        Exit Function

' An error equal to ignore_err resumes at the next statement; any other shows LG(772) with the
' number and text and leaves through exit_func, returning False.
err_handler:
        ' E beep, schlimm wegen notepad !!!!!!!!!!!!!!!!!!!! ??
        err_no = Err.Number
        err_desc = Err.Description
        If err_no <> ignore_err Then
            Call MsgBoxDbg(using1I(LG(772), err_no) & vbCrLf & err_desc, MsgBoxStyle.Exclamation, "")
            Resume exit_func
        End If

        Resume Next

    End Function

    ''' <summary>
    ''' Appends txt and a line end to f, creating the file if needed, opened shared for writing. On
    ''' Error Resume Next means any failure just skips the write without notice.
    ''' </summary>
    Private Sub FileAppendText(ByVal f As String, ByVal txt As String)
        '------------------------------------------------------------
        '
        On Error Resume Next
        Dim num As Integer = FreeFile()
        FileOpen(num, f, OpenMode.Append, OpenAccess.Write, OpenShare.Shared)

        PrintLine(num, txt)
        FileClose(num)
    End Sub

    Private Function MS_GetServerName(ByRef MSServerName As String) As Boolean
        '---------------------------------------------------------------------
        ' fix.!
        If Not USE_MSSQL Then Return True
        Dim found1 As Boolean
        MSServerName = Get_Field("", "@@SERVERNAME", "", found1, False)
        If found1 Then
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Treats the server as local when its name starts with PC_NAME, compared case-insensitively.
    ''' E.g. "WS1\SQLEXPRESS" on PC "WS1" sets SQLSERVER and clears SQLCLIENT; any other position or
    ''' no match does the reverse.
    ''' </summary>
    Public Sub MS_CheckIfRemoteServer()
        '-------------------------------
        Dim found As Boolean
        Dim rx As String = ""
        Dim c As Integer

        If Not USE_MSSQL Then Exit Sub

        If Not MS_GetServerName(rx) Then Return

        c = InStr(1, rx, PC_NAME, CompareMethod.Text)
        found = c = 1
        SQLSERVER = found
        SQLCLIENT = Not found

    End Sub

    ''' <summary>
    ''' The dialog must end on DbFile &amp; sqlcmd, which holds ".bak". Unlike DbBackup, the chosen
    ''' full path is itself the backup file, and no folder is refused. Errors go through resume_down
    ''' into xInp and msg as in DbBackup.
    ''' </summary>
    Public Sub MS_DbBackup(ByVal DbFile As String)
        ' ================================================================
        ' backup of a MS SQL Server database by sqlcmd.exe,
        ' the backup file is overwritten (with init)
        '
        Dim dlg_cancel As Boolean
        Dim shell_pid As Integer
        Dim dir_target As String
        Dim rc As Integer
        Dim flt As String
        Dim dd As String
        Dim ff As String
        Dim rem1 As String
        Dim rem2 As String
        Dim dbbackup_par As String
        Dim dbbackup_log As String
        Dim par As String
        Dim x_PID As Integer
        Dim zdlg As DialogResult
        Dim xInp As Integer
        Dim msg As String = ""
        Dim XUserDir As String
        Dim fline As String
        Dim lines As Integer
        Dim ftxt As String
        Dim sqlcmd As String = ".bak"
        '
        With els4F
            .cDlg1Save.Title = LG(959) & " ..."
            flt = "# (*.bak)|*.bak|# (*.*)|*.*"
            Dim hdr As String
            If xLG_PG = 1 Then
                hdr = "MSSQLServer-Backupdateien"
            Else
                hdr = "MSSQLServer backup files"
            End If
            .cDlg1Save.Filter = using2S(flt, hdr, LG(345))
            .cDlg1Save.FilterIndex = 1
            .cDlg1Save.CheckPathExists = True
            .cDlg1Save.CheckFileExists = False
            .cDlg1Save.OverwritePrompt = False
            .cDlg1Save.FileName = DbFile & sqlcmd
            rem1 = GetSetting(AppTitle, "Settings", DB_SERV & LAST_BACKUP_DIR, AppDir0)
            .cDlg1Save.InitialDirectory = rem1
            On Error GoTo resume_down    ' bei cncl.
            Do
                zdlg = .cDlg1Save.ShowDialog
                DoEvents(False)
                If zdlg <> Windows.Forms.DialogResult.OK Then
                    dlg_cancel = True
                    Exit Do
                End If

                If ContainsUnicodeChar(.cDlg1Save.FileName) Then
                    Dim msg2 As String
                    msg2 = LG(1562) & vbCrLf
                    msg2 = msg2 & "(" & .cDlg1Save.FileName & ")"
                    Call MsgBox1(msg2, MsgBoxStyle.Exclamation, "")
                Else
                    ff = Extract_FileName(.cDlg1Save.FileName)
                    If UCase(ff) = UCase(DbFile & sqlcmd) Then
                        Exit Do
                    End If
                    Call MsgBox1(using1S(LG(962), AddChr34(DbFile & sqlcmd)), MsgBoxStyle.Exclamation, "")
                    .cDlg1Save.FileName = DbFile & sqlcmd
                End If
            Loop

            If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0)
            ChDir(AppDir0)
            If dlg_cancel Then Exit Sub

            '
            ff = .cDlg1Save.FileName

            dd = Extract_Pathname(ff)
            If dd = "" Then Exit Sub

            If dd.Length = 2 Then
                If Right(dd, 1) = ":" Then
                    dd = dd & "\" : XUserDir = dd '*
                End If
            End If
            XUserDir = Add_BS(dd)       '*

            SaveSetting(AppTitle, "Settings", DB_SERV & LAST_BACKUP_DIR, dd)


            If FileExists(ff, False) Then
                flt = using1S(LG(963), AddChr34(ff)) & vbCrLf
                flt = flt & LG(964)
                If MsgBox1(flt, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then
                    Exit Sub
                End If
            End If

            If FileIsLocked(ff, True) Then
                Exit Sub
            End If

            '
            dbbackup_par = AppDir & using1S("MSBKUP-#_1.txt", DbFile)
            dbbackup_log = AppDir & using1S("MSBKUP-#_2.txt", DbFile)

            If FileExists(dbbackup_log, False) Then
                rem1 = System.IO.File.ReadAllText(dbbackup_log, System.Text.Encoding.ASCII)
                FileAppendText(dbbackup_par, rem1)
            End If
            rem1 = "Database backup started: " & DateTimeToDB()
            rem1 = rem1 & vbCrLf & StringS("-", 44)
            FileAppendText(dbbackup_par, rem1)

            Dim MSServerName As String = ""

            ' A False result from the server-name lookup ends the routine before any backup is
            ' started.
            If Not MS_GetServerName(MSServerName) Then Return

            xInp = 0

            ' dbbackup_par is reused and now holds the command. ] in the name is doubled to stay
            ' inside the brackets and ' in the path to stay inside the string literal, e.g.
            ' D:\O'Neil\x.bak becomes 'D:\O''Neil\x.bak'. WITH INIT overwrites any backup sets
            ' already in the file.
            dbbackup_par = "sqlcmd.exe -Q " & AddChr34(using2S("Backup database [#] to disk='#' with init", If(DbFile, "").Replace("]", "]]"), If(ff, "").Replace("'", "''")))

            ' sqlcmd gets server (-S), SQL login (-U/-P) and output file (-o); that output is the
            ' log read back after the run.
            par = dbbackup_par & String.Format(" -S {0} -U {1} -P {2} -o {3}", MSServerName, bediener, kennwort, AddChr34(dbbackup_log))

            x_PID = Shell(par, AppWinStyle.MinimizedNoFocus, False, -1)
            If xInp <> 0 Then
                dbbackup_log = AddChr34("sqlcmd.exe")
                Call MsgBox1(using1S(LG(966), dbbackup_log) & msg, MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If
            '
            '--- until DOS box apears = sleep!
            '
            For rc = 1 To 20
                pause(100)
                If FindProcessIdByEnum(x_PID, shell_pid) Then
                    Exit For
                End If
                pause(100)
            Next
            '
            ' CallMe => backupF.frm  CMD = 4
            '
            If shell_pid <> 0 Then
                backupF.Tag = CStr(shell_pid)
                SetForegroundWindow(.Handle.ToInt32)
                zdlg = backupF.ShowDialog
                DoEvents(False)
            Else
                If FileExists(dbbackup_log, False) Then
                    zdlg = Windows.Forms.DialogResult.OK
                Else
                    zdlg = Windows.Forms.DialogResult.None
                End If
            End If
            '----
            If zdlg = Windows.Forms.DialogResult.OK Then

                Call Journalize_Backup(bediener, dd, mandant.MandantNr)

                ftxt = ""
                xInp = 0
                Dim t1 = FreeFile()
                FileOpen(t1, dbbackup_log, OpenMode.Input)
                If xInp = 0 Then
                    Do Until EOF(t1)
                        rem1 = LineInput(t1)
                        If ftxt = "" Then
                            ftxt = rem1
                        Else
                            ftxt = ftxt & vbCrLf & rem1
                        End If
                    Loop
                    FileClose(t1)
                End If
                '

                If ftxt <> "" Then
                    CopyIniFiles(XUserDir)
                    '
                    ff = AddChr34("sqlcmd.exe")
                    MsgBox1(using1S(LG(967), ff) & vbCrLf & vbCrLf & ftxt, MsgBoxStyle.Information, "")
                    '
                End If
            End If
            ' 
        End With
        Exit Sub

resume_down:
        xInp = Err.Number
        msg = vbCrLf & "(" & Err.Description & ")"
        Resume Next
    End Sub


    ''' <summary>
    ''' Unattended SQL Server backup to dd\&lt;n&gt;_&lt;weekday name&gt;\&lt;database&gt;.bak, e.g.
    ''' Wednesday gives a folder "3_" &amp; LG(129). The number prefix keeps the folders in weekday
    ''' order when sorted by name, and WITH INIT makes each run replace the file written a week
    ''' earlier.
    ''' </summary>
    Public Function MS_AutoDbBackup(ByVal pn As String, ByVal pw As String, ByVal dd As String) As Boolean
        '===================================================================================================
        ' Automatischer DB-Backup
        '
        On Error GoTo err_handler
        Dim dir_changed As Boolean
        Dim DbFile As String
        Dim dirname As String
        Dim dayname As String
        Dim ff As String
        Dim dbbackup_par As String
        Dim par As String
        Dim xUserDir As String
        Dim x_PID As Integer
        Dim err_no As Integer
        Dim err_desc As String
        Dim ignore_err As Integer
        Dim xDayIdx As Integer
        Dim bckFile As String
        Dim dbbackupMSG As String
        Dim dbbackup_log As String
        '
        MS_AutoDbBackup = False
        xDayIdx = Weekday(Now, FirstDayOfWeek.Monday)
        xUserDir = Add_BS(dd)
        dirname = Extract_Pathname(xUserDir)
        ' Both MkDir calls run unconditionally. Only error 75 is skipped, so an existing base or
        ' weekday folder goes on, while any other error ends the function with False.
        ignore_err = 75
        MkDir(dirname)
        ignore_err = -1
        Select Case xDayIdx
            Case 1 : dayname = "1_" & LG(126)
            Case 2 : dayname = "2_" & LG(127)
            Case 3 : dayname = "3_" & LG(128)
            Case 4 : dayname = "4_" & LG(129)
            Case 5 : dayname = "5_" & LG(130)
            Case 6 : dayname = "6_" & LG(131)
            Case 7 : dayname = "7_" & LG(132)
            Case Else : dayname = DateString
        End Select
        ff = xUserDir & dayname
        ignore_err = 75
        MkDir(ff)
        ignore_err = -1

        ' The database name comes from DATABASE.Get_DatabaseName; when it reports dir_changed, the
        ' function returns False without backing up.
        DbFile = DATABASE.Get_DatabaseName(dir_changed)
        If dir_changed Then
            Exit Function    ' = 0
        End If

        ' Same history and output file pair, with the same start line, as in MS_DbBackup.
        dbbackup_par = AppDir & using1S("MSBKUP-#_1.txt", DbFile)
        dbbackup_log = AppDir & using1S("MSBKUP-#_2.txt", DbFile)

        If FileExists(dbbackup_log, False) Then
            dbbackupMSG = System.IO.File.ReadAllText(dbbackup_log, System.Text.Encoding.ASCII)
            FileAppendText(dbbackup_par, dbbackupMSG)
        End If
        dbbackupMSG = "Database backup started: " & DateTimeToDB()
        dbbackupMSG = dbbackupMSG & vbCrLf & StringS("-", 44)
        FileAppendText(dbbackup_par, dbbackupMSG)

        Dim MSServerName As String = ""

        If Not MS_GetServerName(MSServerName) Then Return False

        ' run the sqlcmd.exe
        '-----------------------------------------------------------
        '
        bckFile = Add_BS(ff) & DbFile & ".bak"
        ' The backup file goes inside the weekday folder made above, with the same bracket and
        ' quote doubling as in MS_DbBackup.
        dbbackup_par = "sqlcmd.exe -Q " & AddChr34(using2S("Backup database [#] to disk='#' with init", If(DbFile, "").Replace("]", "]]"), If(bckFile, "").Replace("'", "''")))

        par = dbbackup_par & String.Format(" -S {0} -U {1} -P {2} -o {3}", MSServerName, pn, pw, AddChr34(dbbackup_log))

        ' Launched minimized without focus and not awaited. A zero id returns False; otherwise,
        ' after a fixed 4-second pause, the weekday folder is journaled and True returned whether
        ' or not sqlcmd has finished.
        x_PID = Shell(par, AppWinStyle.MinimizedNoFocus, False, -1)
        If x_PID = 0 Then Exit Function

        ' Wait for sqlcmd

        Call pause(4000)

        Call Journalize_Backup(pn, ff, 0)
        MS_AutoDbBackup = True
exit_func:
        Exit Function

' Same rule as in AutoDbBackup: only error 75 from MkDir is passed over; anything else is shown
' and returns False.
err_handler:
        ' E beep, schlimm wegen notepad !!!!!!!!!!!!!!!!!!!! ??
        err_no = Err.Number
        err_desc = Err.Description
        If err_no <> ignore_err Then
            Call MsgBoxDbg(using1I(LG(772), err_no) & vbCrLf & err_desc, MsgBoxStyle.Exclamation, "")
            Resume exit_func
        End If
        Resume Next

    End Function

End Module
