Option Strict Off
Option Explicit On

' The database module of els4: connections, HLI commands (through hli2odbc4.HLIFCT4), fetches,
' the SQL_Exec* statements with their journal entries and the date converters. It follows the
' line server's module (002_elbemex WSQLLINE.vb, ONLINE1.Start_els4db) in the forms els4 calls.
Module DATABASE

    Public HLI As hli2odbc4.HLIFCT4
    Public SybaseWin32Dir As String
    Public UserConnName As String
    Public FB_DBNAME As String

    Public USE_ODBC As Boolean
    Public USE_MSSQL As Boolean
    Public MSSQL_2005 As Boolean
    Public USE_FBSQL As Boolean
    ' Firebird flag of the event database that searchF opens
    Public XUSE_FBSQL As Boolean

    Public LastSqlError As Integer
    Public LastFetchError As Integer
    Public IgnoreRetOpenCursor As Integer
    Public IgnoreOpenCursorDone As Boolean
    Public NoTruncatedMsg As Boolean
    Public RowNotFound As Boolean

    ' set around a probe whose failure is expected (USER1.Check_UserOtherData): no message
    Public PermissionSelectCheck As Boolean

    Public QuadalinConnected As Boolean
    Public DomtronicConnected As Boolean
    Public EvtConnected As Boolean

    Public Const DB_NULL As String = "null"
    Public Const DB_NOW As String = "now(*)"
    Public Const DB_DATENOW As String = "date(now(*))"

    Public Const WSQL_C1 As Short = 1
    Public Const WSQL_C2 As Short = 2
    Public Const WSQL_C3 As Short = 3
    Public Const WSQL_C3_DECL As String = "DECLARE C3 CURSOR FOR S3"
    Public Const WSQL_C3_OPEN As String = "OPEN C3"
    Public Const WSQL_C3_CLOSE As String = "CLOSE C3"
    Public Const WSQL_C3_DROP As String = "DROP STATEMENT S3"
    Public Const MAX_CURSORS As Short = 3

    Public Const SQL_SUCCESS_WITH_INFO As Integer = 1
    Public Const IGNORE_NOTHING As Integer = 0
    Public Const CHECK_ROWNOTFOUND As Integer = 100100
    Public Const IGNORE_ROWNOTFOUND As Integer = 100
    Public Const IGNORE_INVALID_LOGIN As Integer = -103
    Public Const IGNORE_PRIMARYKEY_ERROR As Integer = -193
    Public Const IGNORE_FOREIGNKEY_ERROR As Integer = -194
    Public Const IGNORE_UNIQUE_ERROR As Integer = -196
    Public Const IGNORE_REFERENZ_ERROR As Integer = -198
    Public Const VALUE_TRUNCATED As Integer = 101

    Public Const COMMUNICATION_LINK_FAILURE As Integer = -85
    Public Const NOT_CONNECTED As Integer = -101
    Public Const INVALID_LOGIN As Integer = -103
    Public Const NO_PERMISSION As Integer = -121

    Private Const QUADALIN_CON As String = "QuadalinCon"
    Private Const DOMTRONIC_CON As String = "DomtronicCon"
    Private Const EVT_CON As String = "EvtCon"

    Private cx(MAX_CURSORS) As String
    Private LastPrepare(MAX_CURSORS) As String
    Private IsFetchCommand As Boolean
    Private IsActionCommand As Boolean
    Private NoPermission As Boolean
    Private UserConnected As Boolean
    Private Do_Dbstop As Boolean
    Private ConnectionCount As Integer

    '----------------------------------------------------------------------------------------
    ' start and stop of the database server
    '----------------------------------------------------------------------------------------

    ''' <summary>
    ''' Reads SQLservername and the [server] SQLstart line of els4.ini. $(ODBC) selects the ODBC
    ''' path (MSSQL/FBSQL from the server name); $(SERVER)/$(CLIENT) mark this PC. Without ODBC the
    ''' engine command is started unless the server window or its service is found.
    ''' </summary>
    Public Function Start_els4db(ByRef DbServiceStatus As Integer) As Boolean
        Dim hwnd As Integer
        Dim p As Integer
        Dim SqlStart, vbx As String

        Do_Dbstop = False
        SQLSERVER = False
        SQLCLIENT = False
        USE_MSSQL = False
        USE_FBSQL = False
        FB_DBNAME = ""
        SybaseWin32Dir = ""
        vbx = SearchIniString(ELS4_Inifile, "Settings", "SQLservername", "")
        If vbx <> "" Then
            DB_SERV = vbx
            DB_START = DB_SERV & ":els4"
        End If
        SqlStart = SearchIniString(ELS4_Inifile, DB_SERV, "SQLstart", "")
        If SqlStart = "" Then
            MsgBox1(using2S(LG(470), "SQLstart", DB_SERV) & vbCrLf & ELS4_Inifile, MsgBoxStyle.Exclamation)
            Exit Function
        End If
        USE_ODBC = InStr(1, SqlStart, "$(ODBC)", CompareMethod.Text) > 0
        If USE_ODBC Then
            SqlStart = Trim(Replace(SqlStart, "$(ODBC)", "", 1, 1, CompareMethod.Text))
            USE_MSSQL = StrEqual(Mid(DB_START, 1, 5), "MSSQL")
            USE_FBSQL = StrEqual(Mid(DB_START, 1, 5), "FBSQL")
            If USE_MSSQL Or USE_FBSQL Then
                SQLSERVER = InStr(1, SqlStart, "$(SERVER)", CompareMethod.Text) = 1
                SQLCLIENT = Not SQLSERVER
                If USE_FBSQL Then
                    p = InStr(1, SqlStart, "$(DBNAME)", CompareMethod.Text)
                    If p > 0 Then FB_DBNAME = Trim(Mid(SqlStart, p + 9))
                End If
                Start_els4db = True
                Exit Function
            End If
            ' the tools folder is needed by Stop_els4db and the backup
            Check_Sybase6789Win32Dir(0)
            If SybaseWin32Dir = "" Then Check_SqlAny1xWin32Dir(0)
            ' version 12 also where its setting SQLAnywhere12 points, else in the program folder
            If SybaseWin32Dir = "" Then Check_SqlAny1xWin32Dir(12)
            ' an ODBC client marked with $(CLIENT) starts nothing
            SQLCLIENT = InStr(1, SqlStart, "$(CLIENT)", CompareMethod.Text) > 0
            If SQLCLIENT Then
                Start_els4db = True
                Exit Function
            End If
        End If
        ' no engine command: the server runs on its own
        If Trim(SqlStart) = "" Then
            Start_els4db = True
            Exit Function
        End If

        SqlStart = Replace(SqlStart, "$(SQLservername)", DB_SERV, 1, 1, CompareMethod.Text)
        SQLCLIENT = InStr(1, SqlStart, "dbclient", CompareMethod.Text) > 0
        SQLSERVER = InStr(1, SqlStart, "dbsrv", CompareMethod.Text) > 0
        If FindWindowByEnum(DB_SERV, hwnd, True) Then
            Start_els4db = True
            Exit Function
        End If
        If SQLSERVER Then
            Check_ASANYservice(DbServiceStatus)
            If ASANYServiceFound Then
                Start_els4db = True
                Exit Function
            End If
        End If
        On Error GoTo ErrorPath
        Shell(SqlStart, AppWinStyle.MinimizedNoFocus)
        On Error GoTo 0
        xTimer1(20000, 1)
        Do
            pause(200)
            If FindWindowByEnum(DB_SERV, hwnd, True) Then Exit Do
            If xTimer1(0, 2) Then
                MsgBox1(using1S(LG(547), DB_SERV), MsgBoxStyle.Critical)
                Exit Function
            End If
        Loop
        Do_Dbstop = Not SQLSERVER
        Start_els4db = True
        Exit Function
ErrorPath:
        MsgBox1(SqlStart & vbCrLf & vbCrLf & using1S(LG(547), DB_SERV) & vbCrLf & Err.Description, MsgBoxStyle.Exclamation)
    End Function

    ''' <summary>
    ''' Stops only an engine that Start_els4db started itself.
    ''' </summary>
    Public Function Stop_els4db() As Boolean
        Dim hwnd As Integer
        If Not Do_Dbstop Then Return True
        On Error Resume Next
        If FindWindowByEnum(DB_SERV, hwnd, True) Then
            Shell(SybaseWin32Dir & "dbstop.exe -x " & DB_SERV, AppWinStyle.MinimizedNoFocus)
        End If
        Do_Dbstop = False
        Stop_els4db = True
    End Function

    '----------------------------------------------------------------------------------------
    ' connections
    '----------------------------------------------------------------------------------------

    Public Function InitSQL() As Boolean
        Dim i As Integer
        For i = 1 To MAX_CURSORS
            cx(i) = using1I("C#", i)
        Next
        On Error GoTo LCH
        HLI = New hli2odbc4.HLIFCT4
        HLI.Set_ODBC_Mode(USE_ODBC, USE_MSSQL, USE_FBSQL)
        InitSQL = True
        Exit Function
LCH:
        MsgBoxDbg("hli2odbc4.HLIFCT4" & vbCrLf & "(" & Err.Description & ")", MsgBoxStyle.Exclamation)
    End Function

    ''' <summary>
    ''' A connection name of its own for this program and PC, so several els4 share one server.
    ''' </summary>
    Public Function ConnectionName() As String
        ConnectionCount = ConnectionCount + 1
        ConnectionName = "els4_" & CheckAlphaNumName(PC_NAME) & "_" & CStr(ConnectionCount)
    End Function

    Private Function CheckAlphaNumName(ByVal s As String) As String
        Dim pos As Integer
        Dim pc, r As String
        r = ""
        For pos = 1 To Len(s)
            pc = Mid(s, pos, 1)
            If pc Like "[A-Za-z0-9]" Then r = r & pc
        Next
        CheckAlphaNumName = r
    End Function

    Private Function StartUsing(ByVal conName As String, ByVal pn As String, ByVal pw As String, ByVal dbstart As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        Dim j As Integer
        Dim cstring As String
        If HLI Is Nothing Then
            If Not InitSQL() Then Exit Function
        End If
        If USE_FBSQL AndAlso FB_DBNAME <> "" Then dbstart = dbstart & ";DBNAME=" & FB_DBNAME
        If USE_MSSQL Or USE_FBSQL Then
            cstring = "START USING DATABASE " & dbstart & " as " & conName & " user " & pn & " identified by " & pw
        Else
            cstring = "START USING DATABASE " & dbstart & " as " & conName & " user """ & pn & """ identified by """ & pw & """"
        End If
        If Not SendWsqlExec(cstring, j, IgnoreRet, IgnoreRetDone) Then Exit Function
        If IgnoreRetDone Then Exit Function
        StartUsing = SetConnection(conName)
    End Function

    Private Function SetConnection(ByVal conName As String) As Boolean
        Dim j As Integer
        Dim dummy As Boolean
        SetConnection = SendWsqlExec("SET CONNECTION " & conName, j, IGNORE_NOTHING, dummy)
    End Function

    Private Sub StopUsing(ByVal conName As String)
        Dim j As Integer
        Dim dummy As Boolean
        If HLI Is Nothing Then Exit Sub
        SendWsqlExec("STOP USING DATABASE " & conName, j, IGNORE_NOTHING, dummy)
    End Sub

    Public Function ConnectAsUser(ByVal pn As String, ByVal pw As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        IgnoreRetDone = False
        If Not StartUsing(UserConnName, pn, pw, DB_START, IgnoreRet, IgnoreRetDone) Then Exit Function
        UserConnected = True
        ConnectAsUser = True
    End Function

    Public Sub DisconnectUser()
        If UserConnected Then StopUsing(UserConnName)
        If QuadalinConnected Then StopUsing(QUADALIN_CON)
        If DomtronicConnected Then StopUsing(DOMTRONIC_CON)
        If EvtConnected Then StopUsing(EVT_CON)
        UserConnected = False
        QuadalinConnected = False
        DomtronicConnected = False
        EvtConnected = False
        HLI = Nothing
    End Sub

    ''' <summary>
    ''' Names of the privileged accounts. Their passwords are not part of the sources.
    ''' </summary>
    Public Sub GDNP(ByRef pn As String, ByRef pw As String)
        If USE_FBSQL Then
            pn = "DOMELSDBA"
        Else
            pn = "quadalin"
        End If
        pw = ""
    End Sub

    ''' <summary>
    ''' Opens a second connection as the owner quadalin and makes it the current one.
    ''' </summary>
    Public Function ConnectAsQuadalin() As Boolean
        Dim pn, pw As String
        Dim dummy As Boolean
        If QuadalinConnected Then Return SetConnection(QUADALIN_CON)
        pn = "" : pw = ""
        GDNP(pn, pw)
        If Not StartUsing(QUADALIN_CON, pn, pw, DB_START, IGNORE_NOTHING, dummy) Then Exit Function
        QuadalinConnected = True
        ConnectAsQuadalin = True
    End Function

    Public Sub DisconnectQuadalin()
        If QuadalinConnected Then StopUsing(QUADALIN_CON)
        QuadalinConnected = False
        If UserConnected Then SetConnection(UserConnName)
    End Sub

    Public Function ConnectAsDomtronic() As Boolean
        Dim dummy As Boolean
        If DomtronicConnected Then Return SetConnection(DOMTRONIC_CON)
        If Not StartUsing(DOMTRONIC_CON, "domtronic", "", DB_START, IGNORE_NOTHING, dummy) Then Exit Function
        DomtronicConnected = True
        ConnectAsDomtronic = True
    End Function

    Public Sub DisconnectDomtronic()
        If DomtronicConnected Then StopUsing(DOMTRONIC_CON)
        DomtronicConnected = False
        If UserConnected Then SetConnection(UserConnName)
    End Sub

    ''' <summary>
    ''' Opens the event database evtdb (server:database, as DB_START) as quadalin.
    ''' </summary>
    Public Function EvtConnectAsQuadalin(ByVal evtdb As String) As Boolean
        Dim pn, pw As String
        Dim dummy As Boolean
        pn = "" : pw = ""
        GDNP(pn, pw)
        XUSE_FBSQL = USE_FBSQL
        If Not StartUsing(EVT_CON, pn, pw, evtdb, IGNORE_NOTHING, dummy) Then Exit Function
        EvtConnected = True
        EvtConnectAsQuadalin = True
    End Function

    Public Sub EvtDisconnectQuadalin()
        If EvtConnected Then StopUsing(EVT_CON)
        EvtConnected = False
        XUSE_FBSQL = False
        If UserConnected Then SetConnection(UserConnName)
    End Sub

    Public Function SwitchAutoCommit(ByVal SwitchOn As Boolean) As Boolean
        Dim k As Integer
        Dim dummy As Boolean
        If SwitchOn Then
            SwitchAutoCommit = SendWsqlExec("AUTOCOMMIT_ON", k, IGNORE_NOTHING, dummy)
        Else
            SwitchAutoCommit = SendWsqlExec("AUTOCOMMIT_OFF", k, IGNORE_NOTHING, dummy)
        End If
    End Function

    Public Function Get_ODBC_SqlInfo(ByVal InfoType As Integer) As String
        Dim buf As String = StringS(" ", 512)
        If HLI Is Nothing Then Return ""
        If HLI.odbc32_SQLGetInfo(CShort(InfoType), buf) <> 0 Then Return ""
        Get_ODBC_SqlInfo = Remove0(buf)
    End Function

    ''' <summary>
    ''' Looks for the DSN in the user and system ODBC entries (odbc.ini here). mssql is True when
    ''' it uses the SQL Server driver.
    ''' </summary>
    Public Function CheckIfOdbcDsnExists(ByVal dsn As String, ByRef NotExists As Boolean, ByRef mssql As Boolean) As Boolean
        Dim f, line, section, drv As String
        Dim found As Boolean
        Dim files() As String
        NotExists = True
        mssql = False
        files = New String() {Environ("ODBCINI"), Environ("HOME") & "/.odbc.ini", Environ("ODBCSYSINI") & "/odbc.ini", "/etc/odbc.ini"}
        For Each f In files
            If f = "" OrElse Not IO.File.Exists(f) Then Continue For
            section = ""
            For Each line In IO.File.ReadAllLines(f)
                line = Trim(line)
                If Left(line, 1) = "[" Then
                    section = Mid(line, 2, Len(line) - 2)
                    If StrEqual(section, dsn) Then found = True
                ElseIf StrEqual(section, dsn) AndAlso InStr(1, line, "Driver", CompareMethod.Text) = 1 Then
                    drv = Mid(line, InStr(line, "=") + 1)
                    mssql = InStr(1, drv, "SQL Server", CompareMethod.Text) > 0
                End If
            Next
            If found Then Exit For
        Next
        NotExists = Not found
        CheckIfOdbcDsnExists = True
    End Function

    ''' <summary>
    ''' Checks that the bundled SQL Anywhere 12 has its DSN; ret tells whether it exists.
    ''' </summary>
    Public Sub CheckOrInsertSQLANY1201(ByVal dsn As String, ByVal server As String, ByVal dbname As String, ByRef ret As Boolean)
        Dim NotExists, mssql As Boolean
        ret = CheckIfOdbcDsnExists(dsn, NotExists, mssql) AndAlso Not NotExists
    End Sub

    Public Function SelectFbServerName() As String
        Dim p1, p2 As Integer
        If Not USE_FBSQL Then Return ""
        p1 = InStr(1, FB_DBNAME, ":", CompareMethod.Text)
        p2 = InStr(1, FB_DBNAME, ":\", CompareMethod.Text)
        If p1 < p2 AndAlso p1 > 1 Then Return Mid(FB_DBNAME, 1, p1 - 1)
        Return "LocalHost"
    End Function

    Public Function Get_ComputerName() As String
        Get_ComputerName = LCase(Environment.MachineName)
    End Function

    '----------------------------------------------------------------------------------------
    ' HLI commands
    '----------------------------------------------------------------------------------------

    ''' <summary>
    ''' Sends one HLI command. IgnoreRet 1..3 stores the PREPARE for cursor 1..3 (for messages);
    ''' a result equal to IgnoreRet sets IgnoreRetDone and counts as success.
    ''' </summary>
    Public Function SendWsqlExec(ByVal cmd As String, ByRef ret As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, Optional ByVal xsql As String = "") As Boolean
        Dim i As Integer
        Dim errBuf As String
        Dim SqlErrorMsg As String

        If HLI Is Nothing Then
            If Not InitSQL() Then Exit Function
        End If

        IgnoreRetDone = False
        NoPermission = False

        Select Case IgnoreRet
            Case WSQL_C1, WSQL_C2, WSQL_C3
                LastPrepare(IgnoreRet) = cmd
                IgnoreRet = IGNORE_NOTHING
        End Select

        ret = HLI.wsqlexec(cmd)
        LastSqlError = ret
        If ret = 0 Then Return True

        If (USE_MSSQL Or USE_FBSQL) AndAlso ret = IGNORE_PRIMARYKEY_ERROR Then
            Select Case IgnoreRet
                Case IGNORE_REFERENZ_ERROR, IGNORE_UNIQUE_ERROR, IGNORE_FOREIGNKEY_ERROR
                    IgnoreRet = IGNORE_PRIMARYKEY_ERROR
            End Select
        End If

        SqlErrorMsg = StringS(" ", 1024)
        If ret = IgnoreRet Then
            If Not IsFetchCommand Then i = HLI.wsqllasterror(SqlErrorMsg, Len(SqlErrorMsg) - 2, 0)
            IgnoreRetDone = True
            Return True
        ElseIf ret = IGNORE_ROWNOTFOUND AndAlso IsFetchCommand Then
            Return True
        ElseIf ret = SQL_SUCCESS_WITH_INFO Then
            i = HLI.wsqllasterror(SqlErrorMsg, Len(SqlErrorMsg) - 2, 0)
            Return True
        End If

        i = HLI.wsqllasterror(SqlErrorMsg, Len(SqlErrorMsg) - 2, 0)
        If PermissionSelectCheck Then Return False
        errBuf = using2S("SQL Error # : #", CStr(ret), Remove0(SqlErrorMsg))
        If xsql = "" Then xsql = cmd

        Select Case ret
            Case INVALID_LOGIN
                BeepZ()
                MsgBox1(LG(152), MsgBoxStyle.Exclamation)
            Case NOT_CONNECTED, COMMUNICATION_LINK_FAILURE
                MsgBoxDbg("SQL-EXEC : " & xsql & vbCrLf & errBuf & vbCrLf & vbCrLf & using1S(LG(333), DB_START), MsgBoxStyle.Critical)
            Case NO_PERMISSION
                If IsActionCommand Then
                    NoPermission = True
                Else
                    MsgBoxDbg("SQL-EXEC : " & xsql & vbCrLf & errBuf, MsgBoxStyle.Exclamation)
                End If
            Case Else
                MsgBoxDbg("SQL-EXEC : " & xsql & vbCrLf & errBuf, MsgBoxStyle.Exclamation)
        End Select
    End Function

    ''' <summary>
    ''' Fetches the next row of cursor c into record(1..anz). Returns False at the end of the
    ''' cursor (LastFetchError 100, a message unless IgnoreRet is 100) and on errors.
    ''' </summary>
    Public Function FetchSqlDb(ByVal anz As Integer, ByRef record() As String, ByVal c As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, Optional ByVal LfdNr As Integer = 0) As Boolean
        Dim k, i, y As Integer
        Dim cstring, msg2, buf, errmsg As String
        Dim coltype As Short
        Dim retval As Boolean

        RowNotFound = False
        If cx(c) = "" Then cx(c) = using1I("C#", c)
        cstring = "FETCH " & cx(c)
        IsFetchCommand = True
        retval = SendWsqlExec(cstring, k, IgnoreRet, IgnoreRetDone)
        IsFetchCommand = False
        LastFetchError = k
        If Not retval Then Exit Function

        If k <> 0 Then
            errmsg = StringS(" ", 1024)
            HLI.wsqllasterror(errmsg, Len(errmsg) - 2, 0)
            If k = IGNORE_ROWNOTFOUND Then
                RowNotFound = True
                If IgnoreRet = IGNORE_ROWNOTFOUND Then Exit Function
                msg2 = LastPrepare(c) & vbCrLf & cstring & vbCrLf
            Else
                msg2 = cstring & vbCrLf
            End If
            msg2 = msg2 & using2S("SQL Error # : #", CStr(k), Remove0(errmsg))
            MsgBox1(msg2, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "SQL-FETCH")
            Exit Function
        End If

        For i = 1 To anz
            buf = StringS(" ", 8192)
            y = HLI.wsqlgetfield(cx(c), i - 1, coltype, buf, Len(buf) - 2)
            If y <> 0 AndAlso Not (y = VALUE_TRUNCATED AndAlso NoTruncatedMsg) Then
                errmsg = StringS(" ", 1024)
                k = HLI.wsqllasterror(errmsg, Len(errmsg) - 2, 0)
                msg2 = "WSqlGetField()" & vbCrLf & using2S("SQL Error # : #", CStr(y), Remove0(errmsg))
                MsgBox1(msg2, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "SQL-GETFIELD")
                Exit Function
            End If
            record(i) = Remove0(buf)
        Next

        FetchSqlDb = True
    End Function

    ''' <summary>
    ''' Reads the first field of the first row of cursor c as datalen characters into dest.
    ''' </summary>
    Public Function BinFetchSqlDb(ByRef dest As String, ByVal c As Integer, ByVal datalen As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        Dim y As Integer
        Dim cstring, buf, errmsg As String
        Dim coltype As Short
        Dim retval As Boolean

        RowNotFound = False
        If cx(c) = "" Then cx(c) = using1I("C#", c)
        cstring = using1S("FETCH ABSOLUTE 1 #", cx(c))
        IsFetchCommand = True
        retval = SendWsqlExec(cstring, y, IgnoreRet, IgnoreRetDone)
        IsFetchCommand = False
        LastFetchError = y
        If Not retval Then Exit Function

        If y <> 0 Then
            If y = IGNORE_ROWNOTFOUND Then
                RowNotFound = True
                If IgnoreRet = IGNORE_ROWNOTFOUND Then
                    IgnoreRetDone = True
                    Exit Function
                End If
            End If
            errmsg = StringS(" ", 1024)
            y = HLI.wsqllasterror(errmsg, Len(errmsg) - 2, 0)
            MsgBox1(cstring & vbCrLf & vbCrLf & using2S("SQL Error # : #", CStr(y), Remove0(errmsg)), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "SQL-FETCH")
            Exit Function
        End If

        buf = StringS(" ", datalen + 2)
        y = HLI.wsqlgetfield(cx(c), 0, coltype, buf, datalen + 2)
        If y <> 0 Then
            errmsg = StringS(" ", 1024)
            y = HLI.wsqllasterror(errmsg, Len(errmsg) - 2, 0)
            MsgBox1("WSqlGetField()" & vbCrLf & vbCrLf & using2S("SQL Error # : #", CStr(y), Remove0(errmsg)), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "SQL-GETFIELD")
            Exit Function
        End If
        dest = Mid(buf, 1, datalen)
        BinFetchSqlDb = True
    End Function

    Public Function Commit() As Boolean
        Dim r1 As Boolean
        Dim k As Integer
        If Not SendWsqlExec("COMMIT", k, IGNORE_NOTHING, r1) Then Exit Function
        Commit = True
    End Function

    Public Sub Rollback()
        Dim r1 As Boolean
        Dim k As Integer
        SendWsqlExec("ROLLBACK", k, IGNORE_NOTHING, r1)
    End Sub

    '----------------------------------------------------------------------------------------
    ' statements and journal
    '----------------------------------------------------------------------------------------

    Private Function ExecStatement(ByVal SqlWhat As String, ByVal tbl As String, ByVal id As String, ByVal journal As String, ByVal xsql As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim k As Integer
        Dim retval As Boolean

        If USE_MSSQL Or USE_FBSQL Then xsql = Check_SQLSyntax(xsql)

        IsActionCommand = True
        retval = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, k, IgnoreRet, IgnoreRetDone)
        IsActionCommand = False
        If Not retval Then
            If NoPermission Then MsgBox1(using1S(LG(295), tbl), MsgBoxStyle.Exclamation, "")
            Exit Function
        End If

        If Not IgnoreRetDone Then
            If SqlWhat <> "" Then Write_Journal(SqlWhat, tbl, id, journal, uid, MandantNr, False)
            If DoCommit Then
                If Not Commit() Then
                    Rollback()
                    Exit Function
                End If
            End If
        End If
        ExecStatement = True
    End Function

    ''' <summary>
    ''' CHECK_ROWNOTFOUND first counts the rows of the where clause: none sets IgnoreRetDone.
    ''' </summary>
    Private Function NoRowsFound(ByVal xsql As String, ByVal fromPos As Integer, ByRef DbError As Boolean) As Boolean
        Dim pos, k As Integer
        Dim cfrom, cwhere, z As String
        cfrom = "" : cwhere = ""
        For pos = fromPos To Len(xsql)
            z = Mid(xsql, pos, 1)
            If z = " " Then
                k = InStr(pos, xsql, " where ", CompareMethod.Text)
                If k >= pos Then cwhere = Mid(xsql, k + 1)
                Exit For
            End If
            cfrom = cfrom & z
        Next
        NoRowsFound = (Get_Count(cfrom, cwhere, 0, DbError) = 0)
    End Function

    Public Function SQL_ExecDeleteStatement(ByVal tbl As String, Optional ByVal id As String = "", Optional ByVal journal As String = "", Optional ByVal xsql As String = "", Optional ByVal IgnoreRet As Integer = 0, Optional ByRef IgnoreRetDone As Boolean = False, Optional ByVal uid As String = "", Optional ByVal MandantNr As Integer = -1, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim DbError As Boolean
        IgnoreRetDone = False
        If IgnoreRet = CHECK_ROWNOTFOUND Then
            If NoRowsFound(xsql, 13, DbError) Then
                IgnoreRetDone = Not DbError
                Return Not DbError
            End If
            IgnoreRet = IGNORE_ROWNOTFOUND
        End If
        SQL_ExecDeleteStatement = ExecStatement("D", tbl, id, journal, xsql, IgnoreRet, IgnoreRetDone, uid, MandantNr, DoCommit)
    End Function

    Public Function SQL_ExecDeleteStatement2(ByVal tbl As String, ByVal xsql As String) As Boolean
        Dim dummy As Boolean
        SQL_ExecDeleteStatement2 = SQL_ExecDeleteStatement(tbl, "", "", xsql, IGNORE_ROWNOTFOUND, dummy, "", -1, True)
    End Function

    Public Function SQL_ExecInsertStatement(ByVal tbl As String, Optional ByVal id As String = "", Optional ByVal journal As String = "", Optional ByVal xsql As String = "", Optional ByVal IgnoreRet As Integer = 0, Optional ByRef IgnoreRetDone As Boolean = False, Optional ByVal uid As String = "", Optional ByVal MandantNr As Integer = -1, Optional ByVal DoCommit As Boolean = True) As Boolean
        SQL_ExecInsertStatement = ExecStatement("I", tbl, id, journal, xsql, IgnoreRet, IgnoreRetDone, uid, MandantNr, DoCommit)
    End Function

    Public Function SQL_ExecUpdateStatement(ByVal tbl As String, Optional ByVal id As String = "", Optional ByVal journal As String = "", Optional ByVal xsql As String = "", Optional ByVal IgnoreRet As Integer = 0, Optional ByRef IgnoreRetDone As Boolean = False, Optional ByVal uid As String = "", Optional ByVal MandantNr As Integer = -1, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim DbError As Boolean
        IgnoreRetDone = False
        If IgnoreRet = CHECK_ROWNOTFOUND Then
            If NoRowsFound(xsql, 8, DbError) Then
                IgnoreRetDone = Not DbError
                Return Not DbError
            End If
            IgnoreRet = IGNORE_ROWNOTFOUND
        End If
        SQL_ExecUpdateStatement = ExecStatement("U", tbl, id, journal, xsql, IgnoreRet, IgnoreRetDone, uid, MandantNr, DoCommit)
    End Function

    Public Function SQL_ExecSqlStatement(ByVal xsql As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean) As Boolean
        SQL_ExecSqlStatement = ExecStatement("", "", "", "", xsql, IgnoreRet, IgnoreRetDone, "", -1, DoCommit)
    End Function

    ''' <summary>
    ''' One row in quadalin.Journal: D/I/U/O, the table, the id and the text. MandantNr below 0
    ''' writes nothing.
    ''' </summary>
    Public Function Write_Journal(ByVal SqlWhat As String, ByVal tbl As String, ByVal id As String, ByVal journal As String, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim jtext, f, r As String
        Dim dummy As Boolean

        If MandantNr < 0 Then Return True

        Select Case SqlWhat
            Case "D" : f = LG(112)
            Case "I" : f = LG(113)
            Case "U" : f = LG(114)
            Case "O" : f = LG(115)
            Case Else : Return True
        End Select

        jtext = f & " (" & tbl & ") : "
        If id <> "" Then jtext = jtext & id & " "
        jtext = CheckSql(jtext & journal, True)
        If USE_MSSQL Then
            r = "current_timestamp,'"
        Else
            r = "null, now(*),'"
        End If
        r = r & SqlWhat & "','" & jtext & "','" & Replace(uid, "'", "''") & "'," & MandantNr
        r = using2S("insert into # values(#)", "quadalin.Journal", r)
        Write_Journal = SQL_ExecSqlStatement(r, IGNORE_NOTHING, dummy, DoCommit)
    End Function

    '----------------------------------------------------------------------------------------
    ' reads
    '----------------------------------------------------------------------------------------

    Public Function Get_FieldList(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef DbError As Boolean, Optional ByVal IgnoreValueTruncated As Boolean = False) As String
        Dim k, pos, anzFields As Integer
        Dim sqlarr(,) As String
        Dim retstring, ord As String
        Dim IgnoreRetDone As Boolean

        Get_FieldList = ""
        k = Get_Result(xtable, using1S("count(#)", xfield), xwhere, DbError)
        If DbError Or k = 0 Then Exit Function

        If InStr(1, LTrim(xfield), "distinct", CompareMethod.Text) = 1 Then
            ord = ""
        Else
            ord = "order by " & xfield
        End If
        ReDim sqlarr(k, 1)
        If Not ReadXRowsXFields(xtable, xfield, xwhere, ord, 1, k, sqlarr, 0, anzFields, IgnoreRetDone, 0) Then
            DbError = True
            Exit Function
        End If
        retstring = ""
        For pos = 1 To anzFields
            If pos = 1 Then
                retstring = sqlarr(pos, 1)
            Else
                retstring = retstring & "," & sqlarr(pos, 1)
                If Len(retstring) > 500 AndAlso IgnoreValueTruncated Then Exit For
            End If
        Next
        Get_FieldList = retstring
    End Function

    ''' <summary>
    ''' count(xfield) of xtable with xwhere into RowCount; False on a database error.
    ''' MaxRows is the count at which the caller stops reading.
    ''' </summary>
    Public Function Read_RowCount(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByVal MaxRows As Integer, ByRef RowCount As Integer) As Boolean
        Dim DbError As Boolean
        RowCount = Get_Result(xtable, using1S("count(#)", xfield), xwhere, DbError)
        Read_RowCount = Not DbError
    End Function

    Public Function Get_DatabaseName(ByRef DbError As Boolean) As String
        Dim pos As Integer
        Dim v As String
        MSSQL_2005 = True
        If USE_MSSQL Then
            v = Get_Field("", "@@VERSION", "", DbError)
            If DbError Then Return ""
            pos = InStr(1, v, " 2000 ", CompareMethod.Text)
            If pos > 0 And pos < 30 Then MSSQL_2005 = False
        End If
        Get_DatabaseName = Get_Field("", "DB_NAME()", "", DbError)
    End Function

    ''' <summary>
    ''' VarConfig I8 holds the database version (e.g. 40500 = 4.5.0); below 4.1 the start stops.
    ''' </summary>
    Public Function Get_DB_I8_VERSION() As Boolean
        Dim DbError As Boolean
        Dim k, i8 As Integer
        Dim vers As String

        i8 = valI(Read_VarConfig("I8", DbError))
        If DbError Then Exit Function
        vers = CStr(i8)
        k = Len(vers)
        If k > 4 Then
            DB_VERSION = Left(vers, k - 4) & "." & Val(Mid(vers, k - 3, 2)) & "." & Val(Mid(vers, k - 1, 2))
        Else
            DB_VERSION = vers
        End If
        If i8 < 40100 Then
            MsgBoxDbg(using1S(LG(448), DB_VERSION), MsgBoxStyle.Critical)
            Exit Function
        End If
        Get_DB_I8_VERSION = True
    End Function

    ' The minutes from d to now, as 002's SelectMinutesToNow counts them: above 0 for a d in the past.
    Public Function SelectMinutesToNow(ByVal d As String, ByRef DbError As Boolean) As Integer
        Dim x As String
        If USE_MSSQL Or USE_FBSQL Then
            x = using1S("datediff(minute,#,now(*))", Convert_DateTime(d))
        Else
            x = using1S("minutes(#,now(*))", Convert_DateTime(d))
        End If
        SelectMinutesToNow = valI(Get_Field("", Check_SQLSyntax(x), "", DbError))
    End Function

    Public Function SelectDaysToDay(ByVal d1 As String, ByVal d2 As String, ByRef DbError As Boolean) As Integer
        Dim x As String
        If USE_MSSQL Or USE_FBSQL Then
            x = using2S("datediff(day,#,#)", Convert_DateTime(d1), Convert_DateTime(d2))
        Else
            x = using2S("days(#,#)", Convert_DateTime(d1), Convert_DateTime(d2))
        End If
        SelectDaysToDay = valI(Get_Field("", Check_SQLSyntax(x), "", DbError))
    End Function

    '----------------------------------------------------------------------------------------
    ' text helpers
    '----------------------------------------------------------------------------------------

    Public Function CheckSql(ByVal s1 As String, Optional ByVal DoTrim As Boolean = True) As String
        Dim pos As Integer
        Dim cstring As String
        If DoTrim Then cstring = Trim(s1) Else cstring = s1
        For pos = 1 To Len(cstring)
            If Mid(cstring, pos, 1) = "'" Then Mid(cstring, pos, 1) = "´"
        Next pos
        CheckSql = cstring
    End Function

    Public Function Check_SQLSyntax(ByVal xsql As String) As String
        Check_SQLSyntax = xsql
        If USE_MSSQL = False And USE_FBSQL = False Then Exit Function
        If USE_FBSQL Then
            Check_SQLSyntax = Replace(Check_SQLSyntax, DB_DATENOW, "current_date", 1, -1, CompareMethod.Text)
        Else
            Check_SQLSyntax = Replace(Check_SQLSyntax, DB_DATENOW, "convert(varchar(10),current_timestamp,120)", 1, -1, CompareMethod.Text)
        End If
        Check_SQLSyntax = Replace(Check_SQLSyntax, DB_NOW, "current_timestamp", 1, -1, CompareMethod.Text)
        If USE_FBSQL Then Check_SQLSyntax = Replace(Check_SQLSyntax, "quadalin.", "", 1, -1, CompareMethod.Text)
    End Function

    Public Function Convert_DateTime(ByVal xdt As String) As String
        If USE_MSSQL Then
            Convert_DateTime = using1S("convert(datetime,'#',120)", Mid(xdt, 1, 23))
        ElseIf USE_FBSQL Then
            Convert_DateTime = using1S("cast('#' as timestamp)", Mid(xdt, 1, 24))
        Else
            Convert_DateTime = AddHk(xdt)
        End If
    End Function

    Public Function Remove_QuadaLin(ByVal s As String) As String
        Remove_QuadaLin = Replace(s, "quadalin.", "", 1, -1, CompareMethod.Text)
    End Function

    Public Function Remove0(ByVal cstring As String) As String
        Dim k As Integer
        k = InStr(1, cstring, Chr(0), CompareMethod.Binary)
        If k > 0 Then Return Mid(cstring, 1, k - 1)
        Return RTrim(cstring)
    End Function

    Public Function EncloseOrNull(ByVal s1 As String) As String
        Dim s As String = Trim(s1)
        If s = "" Then Return DB_NULL
        Return AddHk(s)
    End Function

    ''' <summary>
    ''' A text for a character column: quoted, or null when empty.
    ''' </summary>
    Public Function StringToDbHex(ByVal s As String) As String
        StringToDbHex = EncloseOrNull(CheckSql(s))
    End Function

    'DB : 2005-12-31 -> GR: 31.12.2005
    Public Function DateDbToGr(ByVal d As String) As String
        If Len(d) >= 10 AndAlso Mid(d, 5, 1) = "-" Then Return Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4)
        Return d
    End Function

    Public Function XDateGR(ByVal db As String) As String
        Dim s As String = db
        While Len(s) < 10
            s = "0" & s
        End While
        XDateGR = Mid(s, 9, 2) & "." & Mid(s, 6, 2) & "." & Mid(s, 1, 4)
    End Function

    Public Function DateTimeDbToGr(ByVal d As String, Optional ByVal IncludeSeconds As Boolean = False) As String
        If Len(d) < 19 Then Return d
        If IncludeSeconds Then
            Return Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & Mid(d, 12, 8)
        End If
        Return Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & Mid(d, 12, 5)
    End Function

    Public Function DateTimeDbToGrSS(ByVal d As String) As String
        DateTimeDbToGrSS = DateTimeDbToGr(d, True)
    End Function

    'DB : 2005-12-31 23:59:59.000 -> Sort: 2005-12-31 23:59
    Public Function DateTimeDbToSort(ByVal d As String) As String
        If Len(d) < 19 Then Return d
        Return Mid(d, 1, 16)
    End Function

End Module
