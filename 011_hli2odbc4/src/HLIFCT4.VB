Option Compare Text

Imports System.Runtime.InteropServices

<ProgId("HLIFCT4_NET.HLIFCT4")> _
Public Class HLIFCT4

    Const MAX_XCON As Integer = 8

    Dim OdbcFctObj(MAX_XCON) As ODBCFCT4
    Dim InternalErr As Integer = 0
    Dim xCon As Integer = 0
    Dim USE_ODBC As Boolean = False
    Dim USE_MSSQL As Boolean = False
    Dim USE_FBSQL As Boolean = False


    Public Sub New()
        Initialize_Class()
    End Sub

    'Constructor
    <ComVisible(False)> _
    Private Sub Initialize_Class()

    End Sub


    Public Sub Set_ODBC_Mode(ByVal UseODBC As Boolean, _
                                ByVal UseMSSQL As Boolean,
                                ByVal UseFBSQL As Boolean)
        USE_ODBC = UseODBC
        USE_MSSQL = UseMSSQL
        USE_FBSQL = UseFBSQL
    End Sub


    Public Function wsqlexec(ByVal HliCmd As String) As Integer
        Dim CmdText As String
        Dim ChkText As String
        Dim CmdArray() As String
        Dim CmdCount As Integer
        Dim RetCode As Integer


        If USE_ODBC = False Then
            wsqlexec = hli_wsqlexec(HliCmd)
            Exit Function
        End If 'NOT USE_ODBC


        CmdText = HliCmd
        Do While (InStr(1, CmdText, "  ") <> 0)
            ChkText = CmdText
            CmdText = Replace(ChkText, "  ", Chr(32))
        Loop
        CmdArray = Split(CmdText, Chr(32))
        CmdCount = UBound(CmdArray) + 1

        Select Case CmdCount

            Case 0
                RetCode = wsqllasterror("", 0, -400)

            Case 1
                Select Case CmdArray(0)
                    Case "COMMIT"
                        If xCon = 0 Then
                            RetCode = wsqllasterror("", 0, -74)
                        Else
                            RetCode = OdbcFctObj(xCon).CommitCommand("", "")
                        End If
                    Case "ROLLBACK"
                        If xCon = 0 Then
                            RetCode = wsqllasterror("", 0, -74)
                        Else
                            RetCode = OdbcFctObj(xCon).RollbackCommand("")
                        End If
                    Case "AUTOCOMMIT_ON"
                        If xCon = 0 Then
                            RetCode = wsqllasterror("", 0, -74)
                        Else
                            RetCode = OdbcFctObj(xCon).SwitchAutoCommit(True)
                        End If
                    Case "AUTOCOMMIT_OFF"
                        If xCon = 0 Then
                            RetCode = wsqllasterror("", 0, -74)
                        Else
                            RetCode = OdbcFctObj(xCon).SwitchAutoCommit(False)
                        End If
                    Case Else
                        RetCode = wsqllasterror("", 0, -400)
                End Select

            Case 2
                Select Case CmdArray(0)
                    Case "CLOSE"
                        RetCode = Close_Cursor(CmdArray(1))
                    Case "FETCH"
                        RetCode = Fetch_Cursor(CmdArray(1))
                    Case "OPEN"
                        RetCode = Open_Cursor(CmdArray(1))
                    Case "DESCRIBE"
                        RetCode = Describe_Cursor(CmdArray(1))
                    Case Else
                        RetCode = wsqllasterror("", 0, -400)
                End Select


            Case 3
                Select Case CmdArray(0)
                    Case "DROP"
                        RetCode = Drop_Statement(CmdArray)
                    Case "EXECUTE"
                        RetCode = Execute_Statement(HliCmd)
                    Case "SET"
                        RetCode = Set_Connection(CmdArray)
                    Case Else
                        RetCode = wsqllasterror("", 0, -400)
                End Select


            Case 4
                Select Case CmdArray(0)
                    Case "EXECUTE"
                        RetCode = Execute_Statement(HliCmd)
                    Case "FETCH"
                        RetCode = Fetch_CursorAbsolute(CmdArray)
                    Case "PREPARE"
                        RetCode = Prepare_Statement(CmdArray(1), HliCmd)
                    Case "STOP"
                        RetCode = Stop_Database(CmdArray)
                    Case "SET"
                        RetCode = Set_Identity(HliCmd)
                    Case Else
                        RetCode = wsqllasterror("", 0, -400)
                End Select


            Case 5
                Select Case CmdArray(0)
                    Case "DECLARE"
                        RetCode = Declare_Cursor(CmdArray)
                    Case "EXECUTE"
                        RetCode = Execute_Statement(HliCmd)
                    Case "PREPARE"
                        RetCode = Prepare_Statement(CmdArray(1), HliCmd)
                    Case "SET"
                        RetCode = Set_Identity(HliCmd)
                    Case Else
                        RetCode = wsqllasterror("", 0, -400)
                End Select


            Case Else
                Select Case CmdArray(0)

                    Case "EXECUTE"
                        RetCode = Execute_Statement(HliCmd)
                    Case "PREPARE"
                        RetCode = Prepare_Statement(CmdArray(1), HliCmd)
                    Case "START"
                        RetCode = Start_Database(CmdArray, CmdCount, HliCmd)
                    Case Else
                        RetCode = wsqllasterror("", 0, -400)
                End Select


        End Select

        wsqlexec = RetCode

    End Function

    Public Function wsqlgetfield(ByVal Curs As String, _
                                ByVal Index As Integer, _
                                ByRef ind As Int16, _
                                ByRef buf As String, _
                                ByVal BufLen As Integer) As Integer
        Dim odbcerr As Integer


        If USE_ODBC = False Then
            wsqlgetfield = hli_wsqlgetfield(Curs, Index, ind, buf, BufLen)
            Exit Function
        End If  'NOT USE_ODBC


        If xCon = 0 Then
            wsqlgetfield = wsqllasterror("", 0, -74)
            Exit Function
        End If

        odbcerr = OdbcFctObj(xCon).GetField(Curs, Index, ind, buf, BufLen)

        Select Case odbcerr
            Case 0
                wsqlgetfield = 0
            Case -170
                wsqlgetfield = wsqllasterror("", 0, odbcerr)
            Case -180
                wsqlgetfield = wsqllasterror("", 0, odbcerr)
            Case -188
                wsqlgetfield = wsqllasterror("", 0, odbcerr)
            Case 101
                wsqlgetfield = wsqllasterror("", 0, odbcerr)
            Case Else
                wsqlgetfield = odbcerr
        End Select

    End Function


    Public Function wsqlgetfields(ByVal Curs As String, _
                                ByVal FieldCount As Integer, _
                                ByRef BufArray() As String, _
                                ByVal BufLen As Integer) As Integer
        Dim odbcerr As Integer


        If USE_ODBC = False Then
            wsqlgetfields = wsqllasterror("", 0, -134) 'Function not implemented
            Exit Function
        End If  'NOT USE_ODBC


        If xCon = 0 Then
            wsqlgetfields = wsqllasterror("", 0, -74)
            Exit Function
        End If


        odbcerr = OdbcFctObj(xCon).GetFields(Curs, FieldCount, BufArray, BufLen)

        Select Case odbcerr
            Case 0
                wsqlgetfields = 0
            Case -170
                wsqlgetfields = wsqllasterror("", 0, odbcerr)
            Case -180
                wsqlgetfields = wsqllasterror("", 0, odbcerr)
            Case -188
                wsqlgetfields = wsqllasterror("", 0, odbcerr)
            Case 101
                wsqlgetfields = wsqllasterror("", 0, odbcerr)
            Case Else
                wsqlgetfields = odbcerr
        End Select

    End Function

    Public Function wsqllasterror(ByRef buf As String, _
                                ByVal BufLen As Integer, _
                                Optional ByRef SetInternalErr As Integer = 0) As Integer

        If USE_ODBC = False Then
            wsqllasterror = hli_wsqllasterror(buf, BufLen)
            Exit Function
        End If  'NOT USE_ODBC


        If SetInternalErr <> 0 Then
            InternalErr = SetInternalErr
            wsqllasterror = InternalErr
            Exit Function
        End If 'Internal Error set by function


        If InternalErr <> 0 Then

            Select Case InternalErr
                Case -410 : buf = "Connection in use" & Chr(0)
                Case -402 : buf = "Statement not found" & Chr(0)
                Case -400 : buf = "Invalid command syntax" & Chr(0)
                Case -188 : buf = "Not enough values for host variables" & Chr(0)
                Case -180 : buf = "Cursor not open" & Chr(0)
                Case -172 : buf = "Cursor already open" & Chr(0)
                Case -170 : buf = "Cursor not declared" & Chr(0)
                Case -134 : buf = "Function not implemented" & Chr(0)
                Case -109 : buf = "Still active connections" & Chr(0)
                Case -108 : buf = "Connection not found" & Chr(0)
                Case -102 : buf = "Too many connections" & Chr(0)
                Case -101 : buf = "Not connected" & Chr(0)
                Case -86 : buf = "No memory" & Chr(0)
                Case -74 : buf = "Database not active" & Chr(0)
                Case 101 : buf = "Value truncated" & Chr(0)
                Case Else : buf = "Unknown internal error " & InternalErr & Chr(0)
            End Select
            wsqllasterror = InternalErr
            InternalErr = 0
            Exit Function
        End If 'Error from internal command

        If xCon = 0 Then
            buf = "No error" & Chr(0)
            wsqllasterror = 0
            Exit Function
        End If

        'Error from ODBC function
        wsqllasterror = OdbcFctObj(xCon).GetErrMsg(buf)

    End Function

    Public Function odbc32_SQLGetInfo(ByVal fInfoType As Int16, _
                                        ByRef InfoData As String) As Integer

        Dim retcode As Integer

        If USE_ODBC = False Then
            odbc32_SQLGetInfo = wsqllasterror("", 0, -400)
            Exit Function
        End If  'NOT USE_ODBC


        If xCon = 0 Then
            odbc32_SQLGetInfo = wsqllasterror("", 0, -74)
            Exit Function
        End If

        retcode = OdbcFctObj(xCon).GetSqlInfo(fInfoType, InfoData)
        odbc32_SQLGetInfo = retcode

    End Function
    '
    'Fetches the cursor with absolute value
    '
    <ComVisible(False)> _
    Private Function Fetch_CursorAbsolute(ByVal CmdArray() As String) As Integer
        Dim retcode As Integer
        Dim altCode As Integer
        Dim CursorName As String
        Dim PosValue As String

        If CmdArray(1) <> "ABSOLUTE" Then
            Fetch_CursorAbsolute = wsqllasterror("", 0, -400)
            Exit Function
        End If


        If xCon = 0 Then
            Fetch_CursorAbsolute = wsqllasterror("", 0, -74)
            Exit Function
        End If

        CursorName = CmdArray(3)
        PosValue = CmdArray(2)
        If IsNumeric(PosValue) = False Then
            Fetch_CursorAbsolute = wsqllasterror("", 0, -400)
            Exit Function
        End If

        retcode = OdbcFctObj(xCon).FetchCursorAbsolute(CursorName, Val(PosValue))

        Select Case retcode
            Case -170 : altCode = wsqllasterror("", 0, retcode)
            Case -180 : altCode = wsqllasterror("", 0, retcode)
            Case Else : altCode = retcode
        End Select

        Fetch_CursorAbsolute = altCode

    End Function


    '
    'Fetches a cursor (next row)
    '
    <ComVisible(False)> _
    Private Function Fetch_Cursor(ByVal Curs As String) As Integer
        Dim retcode As Integer
        Dim altCode As Integer

        If xCon = 0 Then
            Fetch_Cursor = wsqllasterror("", 0, -74)
            Exit Function
        End If

        retcode = OdbcFctObj(xCon).FetchCursor(Curs)
        Select Case retcode
            Case -170 : altCode = wsqllasterror("", 0, retcode)
            Case -180 : altCode = wsqllasterror("", 0, retcode)
            Case Else : altCode = retcode
        End Select

        Fetch_Cursor = altCode

    End Function

    '
    'Describes a cursor
    '
    <ComVisible(False)> _
    Private Function Describe_Cursor(ByVal Curs As String) As Integer
        Dim retcode As Integer
        Dim altCode As Integer

        If xCon = 0 Then
            Describe_Cursor = wsqllasterror("", 0, -74)
            Exit Function
        End If

        retcode = OdbcFctObj(xCon).DescribeCursor(Curs)
        Select Case retcode
            Case -170 : altCode = wsqllasterror("", 0, retcode)
            Case -180 : altCode = wsqllasterror("", 0, retcode)
            Case Else : altCode = retcode
        End Select

        Describe_Cursor = altCode

    End Function


    '
    ' Drops a prepared statement
    '
    <ComVisible(False)> _
    Private Function Drop_Statement(ByVal CmdArray() As String) As Integer
        Dim retcode As Integer
        Dim altCode As Integer

        If CmdArray(1) <> "STATEMENT" Then
            Drop_Statement = wsqllasterror("", 0, -400)
            Exit Function
        End If

        If xCon = 0 Then
            Drop_Statement = wsqllasterror("", 0, -74)
            Exit Function
        End If

        retcode = OdbcFctObj(xCon).DropStatement(CmdArray(2))
        Select Case retcode
            Case -170 : altCode = wsqllasterror("", 0, retcode)
            Case -180 : altCode = wsqllasterror("", 0, retcode)
            Case Else : altCode = retcode
        End Select

        Drop_Statement = altCode

    End Function

    '
    ' Closes a cursor
    '
    <ComVisible(False)> _
    Private Function Close_Cursor(ByVal Curs As String) As Integer
        Dim retcode As Integer
        Dim altCode As Integer

        If xCon = 0 Then
            altCode = wsqllasterror("", 0, -74)
            Close_Cursor = altCode
            Exit Function
        End If

        retcode = OdbcFctObj(xCon).CloseCursor(Curs)
        Select Case retcode
            Case -170 : altCode = wsqllasterror("", 0, retcode)
            Case -180 : altCode = wsqllasterror("", 0, retcode)
            Case Else : altCode = retcode
        End Select

        Close_Cursor = altCode

    End Function

    '
    ' Opens a cursor
    '
    <ComVisible(False)> _
    Private Function Open_Cursor(ByVal Curs As String) As Integer
        Dim retcode As Integer
        Dim altCode As Integer

        If xCon = 0 Then
            Open_Cursor = wsqllasterror("", 0, -74)
            Exit Function
        End If

        retcode = OdbcFctObj(xCon).OpenCursor(Curs)
        Select Case retcode
            Case -170 : altCode = wsqllasterror("", 0, retcode)
            Case -172 : altCode = wsqllasterror("", 0, retcode)  'Cursor already open
            Case Else : altCode = retcode
        End Select

        Open_Cursor = altCode

    End Function


    <ComVisible(False)> _
    Private Function Declare_Cursor(ByVal CmdArray() As String) As Integer
        Dim CleanName As String
        Dim CleanStmt As String
        Dim retcode As Integer

        If CmdArray(2) <> "CURSOR" Then
            Declare_Cursor = wsqllasterror("", 0, -400)
            Exit Function
        End If

        If CmdArray(3) <> "FOR" Then
            Declare_Cursor = wsqllasterror("", 0, -400)
            Exit Function
        End If

        If xCon = 0 Then
            Declare_Cursor = wsqllasterror("", 0, -74)
            Exit Function
        End If

        CleanName = CmdArray(1)
        CleanStmt = CmdArray(4)

        retcode = OdbcFctObj(xCon).DeclareCursor(CleanStmt, CleanName)
        If retcode = 0 Then
            Declare_Cursor = wsqllasterror("", 0, -402) 'Statement not found
            Exit Function
        End If

        Declare_Cursor = 0

    End Function


    <ComVisible(False)> _
    Private Function Prepare_Statement(ByVal Stmt As String, ByVal HliCmd As String) As Integer
        Dim CleanCmd As String
        Dim p As Integer
        Dim i As Integer

        p = InStr(10, HliCmd, " FROM ")
        If p = 0 Then
            Prepare_Statement = wsqllasterror("", 0, -400)
            Exit Function
        End If
        p = p + 6

        If xCon = 0 Then
            Prepare_Statement = wsqllasterror("", 0, -74)
            Exit Function
        End If

        CleanCmd = Mid(HliCmd, p)
        i = OdbcFctObj(xCon).PrepareStatement(Stmt, CleanCmd)
        If i = 0 Then
            Prepare_Statement = wsqllasterror("", 0, -86) 'No memory
            Exit Function
        End If

        Prepare_Statement = 0  'No error

    End Function

    <ComVisible(False)> _
    Private Function Start_Database(ByVal CmdArray() As String, _
                                    ByVal CmdCount As Integer, _
                                    ByVal HliCmd As String) As Integer
        Dim DB_PathName As String
        Dim con_usr As String
        Dim con_pswd As String
        Dim x As Integer
        Dim UseAs As Boolean
        Dim retcode As Integer
        Dim DB_start As Integer
        Dim con_usr_start As Integer
        Dim con_pswd_start As Integer
        Dim i As Integer

        If CmdCount < 11 Then
            Start_Database = wsqllasterror("", 0, -400)
            Exit Function
        End If


        If CmdArray(1) <> "USING" Then
            Start_Database = wsqllasterror("", 0, -400)
            Exit Function
        End If
        If CmdArray(2) <> "DATABASE" Then
            Start_Database = wsqllasterror("", 0, -400)
            Exit Function
        End If


        If Not (CmdArray(4) = "AS" And CmdArray(6) = "USER") Then
            If CmdCount = 11 Then
                Start_Database = wsqllasterror("", 0, -400)
                Exit Function
            End If
            UseAs = True
        End If
        If CmdCount > 11 Then
            con_usr_start = InStr(30, HliCmd, " USER ")
            If con_usr_start = 0 Then
                Start_Database = wsqllasterror("", 0, -400)
                Exit Function
            End If
            con_usr_start = con_usr_start + 6
            con_pswd_start = InStr(con_usr_start + 2, HliCmd, " IDENTIFIED ")
            If con_pswd_start = 0 Then
                Start_Database = wsqllasterror("", 0, -400)
                Exit Function
            End If
            x = InStr(con_pswd_start + 11, HliCmd, " BY ")
            If x = 0 Then
                Start_Database = wsqllasterror("", 0, -400)
                Exit Function
            End If
            x = x + 4
            con_usr = Mid(HliCmd, con_usr_start, (con_pswd_start - con_usr_start))
            con_pswd = Mid(HliCmd, x)
            If UseAs = True Then
                DB_start = InStr(12, HliCmd, " DATABASE ")
                If DB_start = 0 Then
                    Start_Database = wsqllasterror("", 0, -400)
                    Exit Function
                End If
                DB_start = DB_start + 10
                x = InStr(30, HliCmd, " AS ")
                If x = 0 Then
                    Start_Database = wsqllasterror("", 0, -400)
                    Exit Function
                End If
                CmdArray(3) = Mid(HliCmd, DB_start, (x - DB_start))
                x = x + 4
                con_usr_start = con_usr_start - 6
                CmdArray(5) = Mid(HliCmd, x, (con_usr_start - x))
            End If
        Else
            If CmdArray(8) <> "IDENTIFIED" Then
                Start_Database = wsqllasterror("", 0, -400)
                Exit Function
            End If
            If CmdArray(9) <> "BY" Then
                Start_Database = wsqllasterror("", 0, -400)
                Exit Function
            End If
            con_usr = CmdArray(7)
            con_pswd = CmdArray(10)
        End If

        'Check if connection name already exists
        For i = 1 To MAX_XCON
            If Not OdbcFctObj(i) Is Nothing Then
                If OdbcFctObj(i).ConName = CmdArray(5) Then
                    Start_Database = wsqllasterror("", 0, -410)
                    Exit Function
                End If
            End If
        Next

        For i = 1 To MAX_XCON
            If Not OdbcFctObj(i) Is Nothing Then
                If OdbcFctObj(i).DsnName = "" Then
                    OdbcFctObj(i) = Nothing
                End If
            End If
            If OdbcFctObj(i) Is Nothing Then
                xCon = i
                OdbcFctObj(i) = New ODBCFCT4
                OdbcFctObj(i).DsnName = CmdArray(3)
                OdbcFctObj(i).ConName = CmdArray(5)
                OdbcFctObj(i).UseMSSQL = USE_MSSQL
                OdbcFctObj(i).UseFBSQL = USE_FBSQL
                retcode = OdbcFctObj(i).ConnectDatabase(con_usr, con_pswd)
                If retcode <> 0 Then
                    If retcode <> 1 Then
                        OdbcFctObj(i).DsnName = ""
                        OdbcFctObj(i).ConName = ""
                    End If
                End If
                Start_Database = retcode
                Exit Function
            End If
        Next

        Start_Database = wsqllasterror("", 0, -102)      'Too many connections


    End Function
    '
    ' Stop a database
    '
    <ComVisible(False)> _
    Private Function Stop_Database(ByVal CmdArray() As String) As Integer
        Dim ConName As String 'con_id
        Dim i As Integer
        Dim retcode As Integer

        If CmdArray(1) <> "USING" Then
            Stop_Database = wsqllasterror("", 0, -400)
            Exit Function
        End If

        If CmdArray(2) <> "DATABASE" Then
            Stop_Database = wsqllasterror("", 0, -400)
            Exit Function
        End If

        If xCon = 0 Then
            Stop_Database = wsqllasterror("", 0, -74)
            Exit Function
        End If

        ConName = CmdArray(3)      'con_id

        For i = 1 To MAX_XCON
            If Not OdbcFctObj(i) Is Nothing Then
                If OdbcFctObj(i).ConName = ConName Then
                    If i <> xCon Then
                        Stop_Database = wsqllasterror("", 0, -109) 'Still active connections
                        Exit Function
                    End If
                    retcode = OdbcFctObj(i).DisconnectDatabase()
                    OdbcFctObj(i).DsnName = ""
                    OdbcFctObj(i).ConName = ""
                    Stop_Database = retcode
                    Exit Function
                End If
            End If
        Next

        Stop_Database = wsqllasterror("", 0, -108) 'Connection not found

    End Function
    '
    'Sets the active database connection
    '
    <ComVisible(False)> _
    Private Function Set_Connection(ByVal CmdArray() As String) As Integer
        Dim ConName As String
        Dim i As Integer

        If CmdArray(1) <> "CONNECTION" Then
            Set_Connection = wsqllasterror("", 0, -400)
            Exit Function
        End If

        ConName = CmdArray(2)
        For i = 1 To MAX_XCON
            If Not OdbcFctObj(i) Is Nothing Then
                If OdbcFctObj(i).ConName = ConName Then
                    xCon = i
                    Exit Function
                End If
            End If
        Next

        Set_Connection = wsqllasterror("", 0, -108)  'Connection not found

    End Function

    <ComVisible(False)> _
    Private Function Set_Identity(ByVal HliCmd As String) As Integer
        Dim retcode As Integer

        If xCon = 0 Then
            Set_Identity = wsqllasterror("", 0, -74)
            Exit Function
        End If

        retcode = OdbcFctObj(xCon).ExecuteStatement(HliCmd)
        Set_Identity = retcode

    End Function

    <ComVisible(False)> _
    Private Function Execute_Statement(ByVal HliCmd As String) As Integer
        Dim retcode As Integer
        Dim CleanCmd As String

        Dim p As Integer
        p = InStr(8, HliCmd, " IMMEDIATE ")
        If p = 0 Then
            Execute_Statement = wsqllasterror("", 0, -400)
            Exit Function
        End If
        p = p + 11

        If xCon = 0 Then
            Execute_Statement = wsqllasterror("", 0, -74)
            Exit Function
        End If

        CleanCmd = Mid(HliCmd, p)

        retcode = OdbcFctObj(xCon).ExecuteStatement(CleanCmd)
        Execute_Statement = retcode

    End Function

    'Called to free up all resources associated with the current object
    Public Sub QueryUnload()
        Dim i As Integer

        For i = 1 To MAX_XCON
            If Not OdbcFctObj(i) Is Nothing Then
                OdbcFctObj(i).QueryUnload()
                OdbcFctObj(i) = Nothing
            End If
        Next

    End Sub


End Class
