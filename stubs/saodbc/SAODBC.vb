' Stand-in for SQL Anywhere's ODBC driver (stubs/saodbc).
' 011_hli2odbc4 calls the ODBC functions of this module as it would call the SQL Anywhere driver.
' Each call is handed on to unixODBC (odbc32.dll, which Mono maps to libodbc.so.2) and from there to
' PostgreSQL (psqlODBC), the engine standing in for SQL Anywhere. Given SQL is passed as written;
' only what no database object can make PostgreSQL accept is rewritten (now(*), declare local
' temporary table, grant/revoke connect and DBA, select top n), and SQL Anywhere's SQLCODEs are
' returned as native error from the SQLSTATE.

Option Strict On

Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions

Namespace saodbc

    Public Module SAODBC

        Private Const SQL_SUCCESS As Short = 0
        Private Const SQL_SUCCESS_WITH_INFO As Short = 1
        Private Const SQL_NO_DATA As Short = 100
        Private Const SQL_NTS As Short = -3
        Private Const SQL_PARAM_INPUT As Short = 1
        Private Const SQL_C_WCHAR As Short = -8
        Private Const SQL_WVARCHAR As Short = -9
        Private Const SQL_CONCUR_READ_ONLY As Short = 1
        Private Const SQL_SCROLL_STATIC As Integer = -3

        Private Declare Function odbc_SQLAllocEnv Lib "odbc32.dll" Alias "SQLAllocEnv" (ByRef phenv As IntPtr) As Short
        Private Declare Function odbc_SQLAllocConnect Lib "odbc32.dll" Alias "SQLAllocConnect" (ByVal henv As IntPtr, ByRef phdbc As IntPtr) As Short
        Private Declare Function odbc_SQLDriverConnectW Lib "odbc32.dll" Alias "SQLDriverConnectW" (ByVal hdbc As IntPtr, ByVal hwnd As IntPtr, ByVal szConnStrIn As Byte(), ByVal cbConnStrIn As Short, ByVal szConnStrOut As Byte(), ByVal cbConnStrOutMax As Short, ByRef pcbConnStrOut As Short, ByVal fDriverCompletion As UShort) As Short
        Private Declare Function odbc_SQLAllocStmt Lib "odbc32.dll" Alias "SQLAllocStmt" (ByVal hdbc As IntPtr, ByRef phstmt As IntPtr) As Short
        Private Declare Function odbc_SQLExecDirectW Lib "odbc32.dll" Alias "SQLExecDirectW" (ByVal hstmt As IntPtr, ByVal szSqlStr As Byte(), ByVal cbSqlStr As Integer) As Short
        Private Declare Function odbc_SQLPrepareW Lib "odbc32.dll" Alias "SQLPrepareW" (ByVal hstmt As IntPtr, ByVal szSqlStr As Byte(), ByVal cbSqlStr As Integer) As Short
        Private Declare Function odbc_SQLBindParameter Lib "odbc32.dll" Alias "SQLBindParameter" (ByVal hstmt As IntPtr, ByVal ipar As UShort, ByVal fParamType As Short, ByVal fCType As Short, ByVal fSqlType As Short, ByVal cbColDef As Long, ByVal ibScale As Short, ByVal rgbValue As IntPtr, ByVal cbValueMax As Long, ByVal pcbValue As IntPtr) As Short
        Private Declare Function odbc_SQLExecute Lib "odbc32.dll" Alias "SQLExecute" (ByVal hstmt As IntPtr) As Short
        Private Declare Function odbc_SQLRowCount Lib "odbc32.dll" Alias "SQLRowCount" (ByVal hstmt As IntPtr, ByRef pcrow As Long) As Short
        Private Declare Function odbc_SQLSetScrollOptions Lib "odbc32.dll" Alias "SQLSetScrollOptions" (ByVal hstmt As IntPtr, ByVal fConcurrency As UShort, ByVal crowKeyset As Long, ByVal crowRowset As UShort) As Short
        Private Declare Function odbc_SQLExtendedFetch Lib "odbc32.dll" Alias "SQLExtendedFetch" (ByVal hstmt As IntPtr, ByVal fFetchType As UShort, ByVal irow As Long, ByRef pcrow As Long, ByRef rgfRowStatus As UShort) As Short
        Private Declare Function odbc_SQLFetch Lib "odbc32.dll" Alias "SQLFetch" (ByVal hstmt As IntPtr) As Short
        Private Declare Function odbc_SQLNumResultCols Lib "odbc32.dll" Alias "SQLNumResultCols" (ByVal hstmt As IntPtr, ByRef pccol As Short) As Short
        Private Declare Function odbc_SQLDescribeColW Lib "odbc32.dll" Alias "SQLDescribeColW" (ByVal hstmt As IntPtr, ByVal icol As UShort, ByVal szColName As Byte(), ByVal cbColNameMax As Short, ByRef pcbColName As Short, ByRef pfSqlType As Short, ByRef pcbColDef As Long, ByRef pibScale As Short, ByRef pfNullable As Short) As Short
        Private Declare Function odbc_SQLBindCol Lib "odbc32.dll" Alias "SQLBindCol" (ByVal hstmt As IntPtr, ByVal icol As UShort, ByVal fCType As Short, ByVal rgbValue As IntPtr, ByVal cbValueMax As Long, ByVal pcbValue As IntPtr) As Short
        Private Declare Function odbc_SQLFreeStmt Lib "odbc32.dll" Alias "SQLFreeStmt" (ByVal hstmt As IntPtr, ByVal fOption As UShort) As Short
        Private Declare Function odbc_SQLTransact Lib "odbc32.dll" Alias "SQLTransact" (ByVal henv As IntPtr, ByVal hdbc As IntPtr, ByVal fType As UShort) As Short
        Private Declare Function odbc_SQLSetConnectOption Lib "odbc32.dll" Alias "SQLSetConnectOption" (ByVal hdbc As IntPtr, ByVal fOption As UShort, ByVal vParam As Long) As Short
        Private Declare Function odbc_SQLGetInfoW Lib "odbc32.dll" Alias "SQLGetInfoW" (ByVal hdbc As IntPtr, ByVal fInfoType As UShort, ByVal rgbInfoValue As Byte(), ByVal cbInfoValueMax As Short, ByRef pcbInfoValue As Short) As Short
        Private Declare Function odbc_SQLErrorW Lib "odbc32.dll" Alias "SQLErrorW" (ByVal henv As IntPtr, ByVal hdbc As IntPtr, ByVal hstmt As IntPtr, ByVal szSqlState As Byte(), ByRef pfNativeError As Integer, ByVal szErrorMsg As Byte(), ByVal cbErrorMsgMax As Short, ByRef pcbErrorMsg As Short) As Short
        Private Declare Function odbc_SQLDisconnect Lib "odbc32.dll" Alias "SQLDisconnect" (ByVal hdbc As IntPtr) As Short
        Private Declare Function odbc_SQLFreeConnect Lib "odbc32.dll" Alias "SQLFreeConnect" (ByVal hdbc As IntPtr) As Short
        Private Declare Function odbc_SQLFreeEnv Lib "odbc32.dll" Alias "SQLFreeEnv" (ByVal henv As IntPtr) As Short

        ' ---------------------------------------------------------------- environment, connection

        Public Function SQLAllocEnv(ByRef phenv As IntPtr) As Short
            Return odbc_SQLAllocEnv(phenv)
        End Function

        Public Function SQLAllocConnect(ByVal henv As IntPtr, ByRef phdbc As IntPtr) As Short
            Return odbc_SQLAllocConnect(henv, phdbc)
        End Function

        ''' <summary>
        ''' Logs in as SQL Anywhere does: the user name is not case-sensitive (roles are lower case),
        ''' and the double quotes of START USING DATABASE ... USER "u" IDENTIFIED BY "p" are taken off.
        ''' </summary>
        Public Function SQLDriverConnect(ByVal hdbc As IntPtr, ByVal hwnd As IntPtr, ByVal szConnStrIn As String, ByVal cbConnStrIn As Short,
                                         ByRef szConnStrOut As String, ByVal cbConnStrOutMax As Short, ByRef pcbConnStrOut As Short,
                                         ByVal fDriverCompletion As Short) As Short
            Dim parts As New List(Of String)
            Dim p As String
            Dim key As String
            Dim value As String
            For Each p In Split(szConnStrIn, ";")
                If InStr(p, "=") = 0 Then
                    If p <> "" Then parts.Add(p)
                    Continue For
                End If
                key = Trim(Left(p, InStr(p, "=") - 1))
                value = Trim(Mid(p, InStr(p, "=") + 1))
                Select Case UCase(key)
                    Case "UID"
                        value = LCase(Unquote(value))
                    Case "PWD"
                        value = Unquote(value)
                End Select
                If value.IndexOfAny(";{}".ToCharArray()) >= 0 Then value = "{" & value.Replace("}", "}}") & "}"
                parts.Add(key & "=" & value)
            Next
            Dim outBuf(Math.Max(CInt(cbConnStrOutMax), 1) * 2 + 1) As Byte
            Dim rc As Short = odbc_SQLDriverConnectW(hdbc, hwnd, WStr(String.Join(";", parts)), SQL_NTS, outBuf, cbConnStrOutMax, pcbConnStrOut, CUShort(fDriverCompletion))
            szConnStrOut = FromWStr(outBuf)
            Return rc
        End Function

        Public Function SQLSetConnectOption(ByVal hdbc As IntPtr, ByVal fOption As Short, ByVal vParam As Long) As Short
            Return odbc_SQLSetConnectOption(hdbc, CUShort(fOption), vParam)
        End Function

        Public Function SQLGetInfo(ByVal hdbc As IntPtr, ByVal fInfoType As Short, ByRef rgbInfoValue As String, ByVal cbInfoValueMax As Short,
                                   ByRef pcbInfoValue As Short) As Short
            Dim buf(Math.Max(CInt(cbInfoValueMax), 1) * 2 + 1) As Byte
            Dim cb As Short
            Dim rc As Short = odbc_SQLGetInfoW(hdbc, CUShort(fInfoType), buf, CShort(Math.Min(buf.Length - 2, Short.MaxValue)), cb)
            If rc = SQL_SUCCESS OrElse rc = SQL_SUCCESS_WITH_INFO Then
                Dim s As String = FromWStr(buf)
                rgbInfoValue = PadTo(s, rgbInfoValue)
                pcbInfoValue = CShort(s.Length)
            End If
            Return rc
        End Function

        Public Function SQLTransact(ByVal henv As IntPtr, ByVal hdbc As IntPtr, ByVal fType As Short) As Short
            Return odbc_SQLTransact(henv, hdbc, CUShort(fType))
        End Function

        Public Function SQLDisconnect(ByVal hdbc As IntPtr) As Short
            Return odbc_SQLDisconnect(hdbc)
        End Function

        Public Function SQLFreeConnect(ByVal hdbc As IntPtr) As Short
            Return odbc_SQLFreeConnect(hdbc)
        End Function

        Public Function SQLFreeEnv(ByVal henv As IntPtr) As Short
            Return odbc_SQLFreeEnv(henv)
        End Function

        ' ---------------------------------------------------------------- statements

        Public Function SQLAllocStmt(ByVal hdbc As IntPtr, ByRef phstmt As IntPtr) As Short
            Return odbc_SQLAllocStmt(hdbc, phstmt)
        End Function

        ''' <summary>
        ''' Runs one statement. UPDATE and DELETE that change no row return SQL_NO_DATA, as SQL
        ''' Anywhere reports SQLCODE 100 for them.
        ''' </summary>
        Public Function SQLExecDirect(ByVal hstmt As IntPtr, ByVal SqlCmd As String, ByVal CmdLen As Integer) As Short
            Dim sql As String = SqlCmd
            Dim args As New List(Of String)
            Dim rc As Short
            Dim i As Integer
            Dim nul As Integer = sql.IndexOf(ChrW(0))
            If nul >= 0 Then sql = sql.Substring(0, nul)
            If CmdLen >= 0 AndAlso CmdLen < sql.Length Then sql = sql.Substring(0, CmdLen)
            sql = RewriteStatement(sql, args)
            If args.Count = 0 Then
                rc = odbc_SQLExecDirectW(hstmt, WStr(sql), SQL_NTS)
            Else
                rc = odbc_SQLPrepareW(hstmt, WStr(sql), SQL_NTS)
                ' parameter buffers are read at SQLExecute, so they stay pinned until then
                Dim pins As New List(Of GCHandle)
                Dim lens(args.Count - 1) As Long
                pins.Add(GCHandle.Alloc(lens, GCHandleType.Pinned))
                For i = 0 To args.Count - 1
                    If rc <> SQL_SUCCESS AndAlso rc <> SQL_SUCCESS_WITH_INFO Then Exit For
                    Dim value As Byte() = WStr(args(i))
                    pins.Add(GCHandle.Alloc(value, GCHandleType.Pinned))
                    lens(i) = value.Length - 2
                    rc = odbc_SQLBindParameter(hstmt, CUShort(i + 1), SQL_PARAM_INPUT, SQL_C_WCHAR, SQL_WVARCHAR, Math.Max(args(i).Length, 1), 0,
                                               pins(i + 1).AddrOfPinnedObject(), value.Length, Marshal.UnsafeAddrOfPinnedArrayElement(lens, i))
                Next
                If rc = SQL_SUCCESS OrElse rc = SQL_SUCCESS_WITH_INFO Then rc = odbc_SQLExecute(hstmt)
                For Each h As GCHandle In pins
                    h.Free()
                Next
            End If
            If rc = SQL_SUCCESS AndAlso Regex.IsMatch(sql, "^\s*(update|delete)\s", RegexOptions.IgnoreCase) Then
                Dim n As Long
                If odbc_SQLRowCount(hstmt, n) = SQL_SUCCESS AndAlso n = 0 Then rc = SQL_NO_DATA
            End If
            Return rc
        End Function

        ''' <summary>
        ''' SQL Anywhere opens the requested keyset cursor; psqlODBC offers a static one, which
        ''' serves the read-only scrolling (FETCH ABSOLUTE) the same way.
        ''' </summary>
        Public Function SQLSetScrollOptions(ByVal hstmt As IntPtr, ByVal fConcurrency As Short, ByVal crowKeyset As Long, ByVal crowRowset As Short) As Short
            Dim rc As Short = odbc_SQLSetScrollOptions(hstmt, CUShort(fConcurrency), crowKeyset, CUShort(crowRowset))
            If rc <> SQL_SUCCESS AndAlso fConcurrency = SQL_CONCUR_READ_ONLY Then
                rc = odbc_SQLSetScrollOptions(hstmt, CUShort(fConcurrency), SQL_SCROLL_STATIC, CUShort(crowRowset))
            End If
            Return rc
        End Function

        Public Function SQLNumResultCols(ByVal hstmt As IntPtr, ByRef pccol As Short) As Short
            Return odbc_SQLNumResultCols(hstmt, pccol)
        End Function

        Public Function SQLDescribeCol(ByVal hstmt As IntPtr, ByVal icol As Short, ByRef szColName As String, ByVal cbColNameMax As Short,
                                       ByRef pcbColName As Short, ByRef pfSqlType As Short, ByRef pcbColDef As Long,
                                       ByRef pibScale As Short, ByRef pfNullable As Short) As Short
            Dim buf(Math.Max(CInt(cbColNameMax), 1) * 2 + 1) As Byte
            Dim rc As Short = odbc_SQLDescribeColW(hstmt, CUShort(icol), buf, cbColNameMax, pcbColName, pfSqlType, pcbColDef, pibScale, pfNullable)
            If rc = SQL_SUCCESS OrElse rc = SQL_SUCCESS_WITH_INFO Then szColName = PadTo(FromWStr(buf), szColName)
            Return rc
        End Function

        ''' <summary>The buffers must stay where they are (pinned or unmanaged) until the fetch.</summary>
        Public Function SQLBindCol(ByVal hstmt As IntPtr, ByVal icol As Short, ByVal fCType As Short, ByVal rgbValue As IntPtr,
                                   ByVal cbValueMax As Long, ByVal pcbValue As IntPtr) As Short
            Return odbc_SQLBindCol(hstmt, CUShort(icol), fCType, rgbValue, cbValueMax, pcbValue)
        End Function

        Public Function SQLFetch(ByVal hstmt As IntPtr) As Short
            Return odbc_SQLFetch(hstmt)
        End Function

        Public Function SQLExtendedFetch(ByVal hstmt As IntPtr, ByVal fFetchType As Short, ByVal irow As Long, ByRef pcrow As Long,
                                         ByRef rgfRowStatus As Short) As Short
            Dim status As UShort
            Dim rc As Short = odbc_SQLExtendedFetch(hstmt, CUShort(fFetchType), irow, pcrow, status)
            rgfRowStatus = CShort(status)
            Return rc
        End Function

        Public Function SQLFreeStmt(ByVal hstmt As IntPtr, ByVal fOption As Short) As Short
            Return odbc_SQLFreeStmt(hstmt, CUShort(fOption))
        End Function

        ''' <summary>
        ''' Returns the next message, with SQL Anywhere's SQLCODE as native error. Warnings (class
        ''' 01) come back with 0, so the caller maps them by SQLSTATE.
        ''' </summary>
        Public Function SqlError(ByVal henv As IntPtr, ByVal hdbc As IntPtr, ByVal hstmt As IntPtr, ByRef SqlState As String,
                                 ByRef NativeError As Integer, ByRef ErrMsg As String, ByVal ErrMsgMax As Short,
                                 ByRef ErrMsgRet As Short) As Short
            Dim st(13) As Byte
            Dim msg(Math.Max(CInt(ErrMsgMax), 1) * 2 + 1) As Byte
            Dim native As Integer
            Dim cb As Short
            Dim rc As Short = odbc_SQLErrorW(henv, hdbc, hstmt, st, native, msg, CShort(Math.Min(CInt(ErrMsgMax), Short.MaxValue)), cb)
            If rc = SQL_SUCCESS OrElse rc = SQL_SUCCESS_WITH_INFO Then
                Dim state As String = FromWStr(st)
                Dim text As String = FromWStr(msg)
                SqlState = PadTo(state, SqlState)
                ErrMsg = PadTo(text, ErrMsg)
                ErrMsgRet = CShort(Math.Min(text.Length, Short.MaxValue))
                NativeError = SqlCode(state, text)
            End If
            Return rc
        End Function

        ' ---------------------------------------------------------------- SQL Anywhere behaviour

        ''' <summary>SQL Anywhere's SQLCODE for a PostgreSQL SQLSTATE (and message, where the state is shared).</summary>
        Public Function SqlCode(ByVal state As String, ByVal text As String) As Integer
            If state.StartsWith("01") Then Return 0
            Select Case state
                Case "02000" : Return 100
                Case "23505"
                    ' primary key: -193; any other unique index: -196
                    If Regex.IsMatch(text, "_pkey""", RegexOptions.IgnoreCase) Then Return -193
                    Return -196
                Case "23503"
                    ' a referenced row deleted: -198; a missing referenced row: -194
                    If text.Contains("still referenced") Then Return -198
                    Return -194
                Case "23502" : Return -195
                Case "42P01" : Return -141
                Case "42703" : Return -143
                Case "42883" : Return -148
                Case "42501" : Return -121
                Case "42P07" : Return -110
                Case "42704" : Return -140
                Case "42601" : Return -131
                Case "28P01", "28000" : Return -103
                Case "40001", "40P01" : Return -306
                Case "55P03" : Return -210
                Case "22P02", "22007", "22008", "22003" : Return -157
            End Select
            If state.StartsWith("08") Then
                ' psqlODBC reports a refused login as 08001: invalid user ID or password
                If Regex.IsMatch(text, "authentication failed|no password supplied|role "".*"" does not exist|is not permitted to log in|no pg_hba.conf entry", RegexOptions.IgnoreCase) Then Return -103
                If state = "08001" OrElse state = "08004" Then Return -101
                Return -85
            End If
            Return -1
        End Function

        ''' <summary>
        ''' Rewrites what PostgreSQL can't accept (outside '...' literals). Values taken from the
        ''' statement for the user administration go into args, to be bound as parameters.
        ''' </summary>
        Public Function RewriteStatement(ByVal sql As String, ByVal args As List(Of String)) As String
            Dim m As Match
            sql = MapOutsideLiterals(sql, Function(s) Regex.Replace(s, "\bnow\s*\(\s*\*\s*\)", "now()", RegexOptions.IgnoreCase))
            m = Regex.Match(sql, "^\s*declare\s+local\s+temporary\s+table\s+(\w+)\s*(\(.*\))\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then Return "create temporary table if not exists " & m.Groups(1).Value & " " & m.Groups(2).Value & " on commit delete rows"
            m = Regex.Match(sql, "^\s*grant\s+connect\s+to\s+""?([^""\s]+)""?\s+identified\s+by\s+""?([^""]*)""?\s*$", RegexOptions.IgnoreCase)
            If m.Success Then
                args.Add(m.Groups(1).Value) : args.Add(m.Groups(2).Value)
                Return "select sa.sa_grant_connect(?, ?)"
            End If
            m = Regex.Match(sql, "^\s*(grant|revoke)\s+(connect|dba)\s+(to|from)\s+""?([^""\s]+)""?\s*$", RegexOptions.IgnoreCase)
            If m.Success Then
                args.Add(m.Groups(4).Value)
                Return "select sa.sa_" & LCase(m.Groups(1).Value) & "_" & LCase(m.Groups(2).Value) & "(?)"
            End If
            m = Regex.Match(sql, "^\s*select\s+top\s+(\d+)\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then sql = "select " & m.Groups(2).Value & " limit " & m.Groups(1).Value
            If Regex.IsMatch(sql, "^\s*(grant|revoke)\s", RegexOptions.IgnoreCase) Then
                ' user names are not case-sensitive: "HANS" is the role hans
                sql = MapOutsideLiterals(sql, Function(s) Regex.Replace(s, """([^""]*)""", Function(q) q.Value.ToLowerInvariant()))
            End If
            Return sql
        End Function

        Private Function MapOutsideLiterals(ByVal sql As String, ByVal f As Func(Of String, String)) As String
            Dim parts() As String = sql.Split("'"c)
            Dim i As Integer
            ' even parts stand outside '...' literals ('' inside a literal gives an empty odd part)
            For i = 0 To parts.Length - 1 Step 2
                parts(i) = f(parts(i))
            Next
            Return String.Join("'", parts)
        End Function

        Private Function Unquote(ByVal s As String) As String
            If s.Length >= 2 AndAlso s.StartsWith("""") AndAlso s.EndsWith("""") Then Return s.Substring(1, s.Length - 2)
            Return s
        End Function

        Private Function WStr(ByVal s As String) As Byte()
            Return Encoding.Unicode.GetBytes(s & ChrW(0))
        End Function

        Private Function FromWStr(ByVal b As Byte()) As String
            Dim s As String = Encoding.Unicode.GetString(b)
            Dim i As Integer = s.IndexOf(ChrW(0))
            If i >= 0 Then s = s.Substring(0, i)
            Return s
        End Function

        ''' <summary>Returns s in a caller's string buffer: zero-terminated, and no shorter than the buffer was.</summary>
        Private Function PadTo(ByVal s As String, ByVal buffer As String) As String
            Dim n As Integer = If(buffer Is Nothing, 0, buffer.Length)
            s = s & ChrW(0)
            If s.Length < n Then s = s & New String(ChrW(0), n - s.Length)
            Return s
        End Function

    End Module

End Namespace
