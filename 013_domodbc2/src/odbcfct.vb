''' <summary>
''' Wraps the ODBC 2.x call-level API from odbc32.dll in a COM-visible class that holds one
''' environment, one connection and one shared statement handle. ODBC_Connect or ODBC_Connect_X
''' allocates these in order and switches autocommit off. ODBC_Disconnect commits, drops the shared
''' statement and frees the handles in reverse order, guided by three flags. Queries run through
''' HandleSQLExec and GetFromUserTable, which bind 502-byte buffers, fetch row by row and copy each
''' column as text into a caller-supplied two-dimensional string array whose row 0 describes the
''' columns; SQL_Get_BinData and SQL_Put_BinData move one binary value on a statement of their own.
''' Every buffer handed to the driver is pinned through PinBuffer and PinLength until ODBC_DropStmt
''' releases all pins at once, and failing ODBC calls are reported through ODBC_ErrInfo into
''' collected message lists that GetErrMsg hands out and clears.
''' </summary>
<System.Runtime.InteropServices.ProgId("odbcfct_NET.odbcfct")> Public Class odbcfct

    Private Const sp_0 = ""
    Private Const sp_1 = " "
    Private Const tr_3 = " - "
    ''' <summary>
    ''' Text that ByteArray returns for a column whose indicator is SQL_NULL_DATA, unless
    ''' DisplayNullInfo(False) switched NULL display off.
    ''' </summary>
    Private Const DB_NULL = "<null>"
    ''' <summary>
    ''' ReDim x(cStrLen) creates indices 0 to 501, that is cStrLen1 = 502 bytes; 502 is passed to
    ''' SQLBindCol as the buffer length, while SQLGetInfo is told 501 so one character of its
    ''' 502-character buffer stays spare.
    ''' </summary>
    Private Const cStrLen = 501
    Private Const cStrLen1 = 502

    ''' <summary>
    ''' Collected diagnostics, each a CRLF-separated list filled by PutErrMsg and emptied by
    ''' GetErrMsg: s1x holds call labels, s2x SQL states, s3x message texts; s4x holds a single
    ''' chosen state and s1x2x3x the last reported triple, used to suppress an immediate repeat.
    ''' </summary>
    Private s3x As String
    Private s1x As String
    Private s2x As String
    Private s4x As String
    Private s1x2x3x As String
    ''' <summary>
    ''' State of the most recent diagnostic stored by ODBC_ErrInfo; it changes only when a new
    ''' record is stored, so reading it after a successful call yields the state of an earlier
    ''' diagnostic.
    ''' </summary>
    Private LastSqlState As String
    ''' <summary>
    ''' Never assigned, so both stay IntPtr.Zero and are passed to SQLError and friends when no
    ''' connection or statement applies.
    ''' </summary>
    Private SQL_NULL_DBC As IntPtr
    Private SQL_NULL_STMT As IntPtr
    ''' <summary>
    ''' Set by SQLAllocEnv and SQLAllocConnect in ODBC_Connect(_X); sqldbc goes back to zero only
    ''' after a successful SQLFreeConnect, and the GetXxx info functions treat zero as "not
    ''' connected".
    ''' </summary>
    Private sqlenv As IntPtr
    Private sqldbc As IntPtr
    ''' <summary>
    ''' Shared statement allocated by ODBC_ExecXStmt and fetched from by SQLExec; ODBC_DropStmt
    ''' zeroes it on success, so a non-zero value means a handle that still needs SQL_DROP.
    ''' </summary>
    Private xstmt As IntPtr
    ' Bound buffers stay pinned (and the lengths the driver writes, SQLLEN, in BindLen) until the fetch.
    Private BindLen(255) As Long
    ''' <summary>
    ''' Every GCHandle made by PinBuffer and PinLength lands here; the handle of BindLen is kept at
    ''' index 0 so PinLength can see whether it is already pinned, and UnpinBuffers frees the whole
    ''' list together.
    ''' </summary>
    Private BindPins As New List(Of System.Runtime.InteropServices.GCHandle)
    ''' <summary>
    ''' Teardown flags, each set right after its allocation step succeeds; ODBC_Disconnect reads and
    ''' clears them to run only the commit, SQLDisconnect, SQLFreeConnect and SQLFreeEnv steps that
    ''' a possibly half-finished connect actually reached.
    ''' </summary>
    Private SQL_AllocEnv As Boolean
    Private SQL_PassAllocConnect As Boolean
    Private SQL_PassConnect As Boolean
    ''' <summary>
    ''' True makes ByteArray return an empty string for NULL columns instead of DB_NULL; it starts
    ''' False, so NULLs show as "&lt;null&gt;" until DisplayNullInfo(False) is called.
    ''' </summary>
    Private DisableNull As Boolean

    ''' <summary>
    ''' Receive buffer for one result column: x gets the driver's bytes, and rlen is loaded from
    ''' BindLen after each fetch so ByteArray knows how many of them are valid.
    ''' </summary>
    Private Structure cString
        <VBFixedArray(cStrLen)> Dim x() As Byte ' cStrLen1 bytes aufnehmen
        Dim rlen As Integer
        ''' <summary>
        ''' VBFixedArray does not allocate the array inside a structure, so Initialize must run on
        ''' every element before its buffer is pinned, as HandleSQLExec and GetFromUserTable do for
        ''' each element.
        ''' </summary>
        Public Sub Initialize()
            ReDim x(cStrLen)
        End Sub
    End Structure

    ''' <summary>
    ''' Parameter buffer for the file name in SQL_Put_BinData; ReDim x(256) gives 257 bytes, of
    ''' which at most the first 256 are filled.
    ''' </summary>
    Private Structure cStr256
        <VBFixedArray(256)> Dim x() As Byte  '256 bytes aufnehmen
        Public Sub Initialize()
            ReDim x(256)
        End Sub
    End Structure

    ''' <summary>
    ''' Two-byte buffer for the one-character fourth parameter of SQL_Put_BinData; only x(0) is ever
    ''' set.
    ''' </summary>
    Private Structure cStr1
        <VBFixedArray(1)> Dim x() As Byte ' 1 byte aufnehmen
        Public Sub Initialize()
            ReDim x(1)
        End Sub
    End Structure

    ' #################################################################
    '   SQL_xx - Konstanten in ODBC - Library
    ' #################################################################
    ' SQLGetInfo Values
    Const SQL_DRIVER_NAME As Short = 6
    Const SQL_DATABASE_NAME As Short = 16
    Const SQL_DATA_SOURCE_READ_ONLY As Short = 25
    Const SQL_CATALOG_TERM As Short = 42
    ' SQLAllocConnect / AllocEnv / RETCODE-Rückkehrcodes
    Const SQL_SUCCESS As Short = 0
    Const SQL_ERROR As Short = -1
    Const SQL_INVALID_HANDLE As Short = -2
    Const SQL_SUCCESS_WITH_INFO As Short = 1
    Const SQL_STILL_EXECUTING As Short = 2
    Const SQL_NEED_DATA As Short = 99
    Const SQL_NO_DATA_FOUND As Short = 100
    ' SQLGetData / -Put -  Data-At-Drivers
    Const SQL_NTS As Short = (-3) ' Die Länge muß als Null - terminierte Zeichenkette angenommen werden.
    Const SQL_NULL_DATA As Short = (-1) ' NULL Wert
    Const SQL_DATA_AT_EXEC As Short = (-2) 'Gesamtlänge größer als 32767 Bytes
    Const SQL_NO_TOTAL As Short = (-4)
    ' SQLSetXxx - Statement /Connect - Attribute
    Const SQL_QUERY_TIMEOUT As Short = 0
    Const SQL_MAX_ROWS As Short = 1
    Const SQL_NOSCAN As Short = 2
    Const SQL_MAX_LENGTH As Short = 3
    Const SQL_ASYNC_ENABLE As Short = 4
    Const SQL_BIND_TYPE As Short = 5
    Const SQL_ACCESS_MODE As Short = 101
    Const SQL_AUTOCOMMIT As Short = 102
    Const SQL_LOGIN_TIMEOUT As Short = 103
    Const SQL_OPT_TRACE As Short = 104
    Const SQL_OPT_TRACEFILE As Short = 105
    Const SQL_TRANSLATE_DLL As Short = 106
    Const SQL_TRANSLATE_OPTION As Short = 107
    Const SQL_TXN_ISOLATION As Short = 108
    Const SQL_CONNECT_OPT_DRVR_START As Short = 1000
    ' SQLTransaction
    Const SQL_COMMIT As Short = 0
    Const SQL_ROLLBACK As Short = 1
    ' SQLFreeStmt Option
    Const SQL_CLOSE As Short = 0
    Const SQL_DROP As Short = 1
    Const SQL_UNBIND As Short = 2
    Const SQL_RESET_PARAMS As Short = 3
    ' SQL - Datentypen, Beginn von Datentypdefinitionen im Header
    Const SQL_TYPE_NULL As Short = 0
    ' interne Datentypen und deren Werte: (SQL92 - Typen, falls bekannt)
    Const SQL_CHAR As Short = 1  ' nchar 
    Const SQL_NUMERIC As Short = 2
    Const SQL_DECIMAL As Short = 3
    Const SQL_INTEGER As Short = 4
    Const SQL_SMALLINT As Short = 5
    Const SQL_FLOAT As Short = 6
    Const SQL_REAL As Short = 7
    Const SQL_DOUBLE As Short = 8
    Const SQL_DATE As Short = 9
    Const SQL_TIME As Short = 10
    Const SQL_TIMESTAMP As Short = 11
    Const SQL_VARCHAR As Short = 12   ' nvarchar
    ' andere Datentypen für SQL 3.0: (SQL3 - Typen, falls bekannt)
    Const SQL_BIT As Short = (-7)
    Const SQL_TINYINT As Short = (-6)
    Const SQL_BIGINT As Short = (-5)
    Const SQL_LONGVARBINARY As Short = (-4)    ' SQL3 image
    Const SQL_VARBINARY As Short = (-3)       ' SQL3 binary
    Const SQL_BINARY As Short = (-2)         ' SQL3 bit (1-bit groups)
    Const SQL_LONGVARCHAR As Short = (-1)   ' SQL3 text
    ' C/C++ Programm-Datentypen:
    Const SQL_C_DEFAULT As Short = 99  'Default - Umwandlungstyp vom Treiber bestimmt
    Const SQL_SIGNED_OFFSET As Short = (-20)
    Const SQL_UNSIGNED_OFFSET As Short = (-22)
    ' Konstante für SQL-Typen
    Const SQL_TYPE_MIN As Short = (-7)
    Const SQL_TYPE_MAX As Short = 12
    ' Constants for SQLGetTypeInfo()
    Const SQL_ALL_TYPES As Short = 0
    ' Konstante für C-Datentypen
    Const SQL_C_CHAR As Short = SQL_CHAR
    Const SQL_C_LONG As Short = SQL_INTEGER
    Const SQL_C_SHORT As Short = SQL_SMALLINT
    Const SQL_C_FLOAT As Short = SQL_REAL
    Const SQL_C_DOUBLE As Short = SQL_DOUBLE
    Const SQL_C_DATE As Short = SQL_DATE
    Const SQL_C_TIME As Short = SQL_TIME
    Const SQL_C_TIMESTAMP As Short = SQL_TIMESTAMP
    Const SQL_C_BINARY As Short = SQL_BINARY
    Const SQL_C_BIT As Short = SQL_BIT
    Const SQL_C_TINYINT As Short = SQL_TINYINT
    Const SQL_C_ULONG As Int32 = (SQL_C_LONG + SQL_UNSIGNED_OFFSET)   '  -18
    ' ODBC 2.0 Bind - Typen: SQLBindParameter
    Const SQL_PARAM_TYPE_UNKNOWN As Short = 0
    Const SQL_PARAM_INPUT As Short = 1
    Const SQL_PARAM_INPUT_OUTPUT As Short = 2
    Const SQL_RESULT_COL As Short = 3
    Const SQL_PARAM_OUTPUT As Short = 4
    Const SQL_RETURN_VALUE As Short = 5

    ' ******************************** API Block ********************************
    ' ##################################################
    '     ODBC - Environment and Connection Functions
    ' ##################################################

    Private Declare Function SQLTables Lib "odbc32.dll" ( _
                                       ByVal hstmt As IntPtr, _
                                       <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal szTableQualifier As String, _
                                       ByVal cbTableQualifier As Short, _
                                       <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal szTableOwner As String, _
                                       ByVal cbTableOwner As Short, _
                                       <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal szTableName As String, _
                                       ByVal cbTableName As Short, _
                                       <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal szTableType As String, _
                                       ByVal cbTableType As Short) As Short

    ''' <summary>
    ''' These Declares use VB's default ANSI string marshaling, so SQL text, data source names and
    ''' passwords reach the driver as single-byte strings; callers also append vbNullChar and pass
    ''' SQL_NTS so the driver reads up to the terminator.
    ''' </summary>
    Private Declare Function SQLAllocEnv Lib "odbc32.dll" (ByRef phenv As IntPtr) As Short
    Private Declare Function SQLFreeEnv Lib "odbc32.dll" (ByVal henv As IntPtr) As Short
    Private Declare Function SQLAllocConnect Lib "odbc32.dll" (ByVal henv As IntPtr, ByRef phdbc As IntPtr) As Short
    Private Declare Function SQLFreeConnect Lib "odbc32.dll" (ByVal hdbc As IntPtr) As Short
    Private Declare Function SQLConnect Lib "odbc32.dll" ( _
                                        ByVal hdbc As IntPtr, _
                                        ByVal DbaseName As String, _
                                        ByVal para1 As Short, _
                                        ByVal UserId As String, _
                                        ByVal para2 As Short, _
                                        ByVal PWord As String, _
                                        ByVal para3 As Short) As Short

    ''' <summary>
    ''' vParam is a VB Long (64 bits); in this class it carries only 0 or 1 for SQL_AUTOCOMMIT.
    ''' </summary>
    Private Declare Function SQLSetConnectOption Lib "odbc32.dll" _
                     (ByVal hdbc As IntPtr, _
                      ByVal fOption As Short, _
                      ByVal vParam As Long) As Short

    Private Declare Function SQLDisconnect Lib "odbc32.dll" (ByVal hdbc As IntPtr) As Short
    Private Declare Function SQLAllocStmt Lib "odbc32.dll" (ByVal hdbc As IntPtr, ByRef phstmt As IntPtr) As Short
    Private Declare Function SQLFreeStmt Lib "odbc32.dll" (ByVal hstmt As IntPtr, ByVal para1 As Short) As Short

    ' ################################################################################
    '  Function SQLExec
    ' ################################################################################
    Private Declare Function SQLExecDirect Lib "odbc32.dll" ( _
                                            ByVal hstmt As IntPtr, _
                                            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal SqlCmd As String, _
                                            ByVal CmdLen As Integer) As Short

    ''' <summary>
    ''' Buffer and indicator are raw IntPtr values, so the caller must pass addresses of pinned
    ''' memory from PinBuffer and PinLength; the driver writes through them at each later SQLFetch,
    ''' not during this call.
    ''' </summary>
    Public Declare Function SQLBindCol Lib "odbc32.dll" _
                          (ByVal hstmt As IntPtr, _
                           ByVal icol As Short, _
                           ByVal iCType As Short, _
                           ByVal ValuePtr As IntPtr, _
                           ByVal ValueMax As Long, _
                           ByVal RetValue As IntPtr) As Short

    ''' <summary>
    ''' Same IntPtr convention as SQLBindCol; the driver reads the value and indicator at
    ''' SQLExecute, so both must remain pinned until then.
    ''' </summary>
    Private Declare Function SQLBindParameter Lib "odbc32.dll" _
                                  (ByVal hstmt As IntPtr, _
                                   ByVal ipar As Short, _
                                   ByVal ioType As Short, _
                                   ByVal vType As Short, _
                                   ByVal pType As Short, _
                                   ByVal cSize As Long, _
                                   ByVal dDigits As Short, _
                                   ByVal ValuePtr As IntPtr, _
                                   ByVal ValueMax As Long, _
                                   ByVal RetValue As IntPtr) As Short

    Private Declare Function SQLFetch Lib "odbc32.dll" (ByVal hstmt As IntPtr) As Short
    Private Declare Function SQLNumResultCols Lib "odbc32.dll" (ByVal hstmt As IntPtr, ByRef ccol As Short) As Short
    Private Declare Function SQLPrepare Lib "odbc32.dll" (ByVal hstmt As IntPtr, ByVal szSqlStr As String, ByVal cbSqlStr As Integer) As Short

    Private Declare Function SQLSetParam Lib "odbc32.dll" _
                    (ByVal hstmt As IntPtr, _
                     ByVal ipar As Short, _
                     ByVal fCType As Short, _
                     ByVal fSqlType As Short, _
                     ByVal cbColDef As Long, _
                     ByVal ibScale As Short, _
                     ByVal rgbValue As IntPtr, _
                     ByVal pcbValue As IntPtr) As Short

    Private Declare Function SQLExecute Lib "odbc32.dll" (ByVal hstmt As IntPtr) As Short
    Private Declare Function SQLTransact Lib "odbc32.dll" (ByVal henv As IntPtr, ByVal hdbc As IntPtr, ByVal fType As Short) As Short

    ''' <summary>
    ''' Each successful SQLError call returns and removes one diagnostic record, which is why
    ''' ODBC_ErrInfo calls it in a loop until SQL_NO_DATA_FOUND.
    ''' </summary>
    Private Declare Function SqlError Lib "odbc32.dll" Alias "SQLError" _
                   (ByVal henv As IntPtr, _
                    ByVal hdbc As IntPtr, _
                    ByVal hstmt As IntPtr, _
                    ByVal SqlState As String, _
                    ByRef NativeError As Integer, _
                    ByVal ErrMsg As String, _
                    ByVal ErrMsgMax As Short, _
                    ByRef ErrMsgRet As Short) As Short


    Private Declare Function SQLDescribeCol Lib "odbc32.dll" _
                            (ByVal hstmt As IntPtr, _
                            ByVal icol As Short, _
                            ByVal szColName As String, _
                            ByVal cbColNameMax As Short, _
                            ByRef cbColName As Short, _
                            ByRef fSqlType As Short, _
                            ByRef cbColDef As Long, _
                            ByRef ibScale As Short, _
                            ByRef fNullable As Short) As Short

    ''' <summary>
    ''' Called only with string-valued info types; the text goes into the string buffer and its byte
    ''' count into pcbInfoValue.
    ''' </summary>
    Public Declare Function SQLGetInfo Lib "odbc32.dll" (ByVal hdbc As IntPtr, ByVal fInfoType As Int16, ByVal rgbInfoValue As String, ByVal cbInfoValueMax As Int16, ByRef pcbInfoValue As Int16) As Int16


    ''' <summary>
    ''' True shows NULL columns as DB_NULL, False as empty strings; the setting holds for every
    ''' later ByteArray conversion.
    ''' </summary>
    Sub DisplayNullInfo(ByVal xbool As Boolean)
        DisableNull = Not xbool
    End Sub

    ' ##################################################################################
    '  Function PutErrMsg
    ' ##################################################################################
    Private Sub PutErrMsg(ByVal s1 As String, ByVal s2 As String, ByVal s3 As String)
        Dim x As String
        x = s1 & s2 & s3
        ' Only the immediately preceding report is compared, so an identical triple is stored
        ' again as soon as a different report comes between the two.
        If x = s1x2x3x Then Exit Sub ' don't put equal reports twice
        ' Beginne mit der Sammlung:
        If s1x = sp_0 Then s1x = s1 Else s1x = s1x & vbCrLf & s1
        If s2x = sp_0 Then s2x = s2 Else s2x = s2x & vbCrLf & s2
        ' s4x keeps one state: the first reported, then any later state other than "01000"
        ' replaces it, so a general warning never displaces an earlier error state while an error
        ' state does displace an earlier warning.
        If s4x = sp_0 Then
            s4x = s2
        Else
            If s2 <> "01000" Then s4x = s2 ' zugunsten der wichtigeren Error-Mitteilung
        End If
        If s3x = sp_0 Then s3x = s3 Else s3x = s3x & vbCrLf & s3
        s1x2x3x = x
    End Sub

    ' ---------------------------------------------------------------------------------------
    ' Sub GetErrMsg
    ' Übergabe aller Fehlermeldungen und löscht sie anschließend
    ' s2 ist das SQLState (Fehlernummer)
    ' ---------------------------------------------------------------------------------------
    Sub GetErrMsg(ByRef s1 As String, ByRef s2 As String, ByRef s3 As String, ByRef s4 As String)
        ' Hands out all four collected values and resets them, including the repeat-check key, so
        ' the next PutErrMsg starts a fresh collection and may report the same error again.
        s1 = s1x
        s2 = s2x
        s3 = s3x
        s4 = s4x
        s1x = ""
        s2x = ""
        s3x = ""
        s4x = ""
        s1x2x3x = ""
    End Sub

    ' ---------------------------------------------------------------------------------------
    ' Function ExchangeChr0
    ' ---------------------------------------------------------------------------------------
    Function ExchangeChr0(ByVal s1 As String) As String
        ' Turns a fixed-length buffer filled by the driver into a plain string: text is cut before
        ' the first null, so a five-letter state followed by a null and padding yields just the
        ' five letters; a buffer with no null only loses its trailing spaces.
        Dim p As Integer
        Dim m As String
        m = s1
        p = InStr(m, vbNullChar)
        If (p > 0) Then
            ExchangeChr0 = Mid(m, 1, p - 1)
        Else
            ExchangeChr0 = RTrim(m)
        End If
    End Function

    ' ---------------------------------------------------------------------------------------
    ' Function ByteArray
    ' ---------------------------------------------------------------------------------------
    Private Function ByteArray(ByRef cb As cString) As String
        ' Converts a fetched column buffer to UTF-8 text by its indicator in rlen. Examples: rlen
        ' 5 decodes bytes 0 to 4; rlen 700 decodes all 502 bytes; SQL_NO_TOTAL (-4) also decodes
        ' 502 bytes; SQL_NULL_DATA (-1) gives DB_NULL or "" by DisableNull; 0 and other negatives
        ' give "".
        Dim found As Integer
        Select Case cb.rlen
            Case -1
                If (DisableNull = True) Then
                    ByteArray = ""
                Else
                    ByteArray = DB_NULL
                End If
                Exit Function
            Case -4
                found = cStrLen
            Case Else
                If (cb.rlen < 1) Then
                    ByteArray = ""
                    Exit Function
                End If
                If (cb.rlen > cStrLen1) Then
                    found = cStrLen
                Else
                    found = cb.rlen - 1
                End If
        End Select
        ' found is the last index to decode, so found + 1 is the byte count; capping found at
        ' cStrLen keeps GetString inside the 502-byte array.
        ByteArray = System.Text.Encoding.UTF8.GetString(cb.x, 0, found + 1)
    End Function

    ' ------------------------------------------------------------------------------
    '   Function SQLExec(mode,..) - SQL Select ausführen und Ergebnisse aufsammeln
    '   Argument: mode As Integer, <>0 SQLExec(), =0 SQLExec(#)
    '             sel As String, Parameter stammen von da
    '             maxcolumn As Integer, Anzahl der Rückgabefelder
    '             cRecord() As cString  Entgegnahmestruktur
    ' ------------------------------------------------------------------------------
    Private Function SQLExec(ByVal mode As Integer, _
                                 ByVal sel As String, _
                                 ByVal maxcolumn As Integer, _
                                 ByRef cRecord() As cString, _
                                 ByRef rRecord(,) As String, _
                                 ByVal maxrec As Integer, _
                                 ByRef recfound As Integer, _
                                     ByRef anzcolumn As Short, _
                                     ByRef DataTruncated As Boolean) As Boolean

        ' Executes sel on the shared statement xstmt; with mode 0 it then fills rRecord: row 0
        ' with a description of each column, rows 1 to maxrec with fetched values as text. rRecord
        ' must be sized at least (maxrec, maxcolumn) and cRecord must hold initialized elements up
        ' to maxcolumn. The statement stays open afterwards; the next ODBC_ExecXStmt or
        ' ODBC_Disconnect drops it.
        Dim ccol As Short
        Dim cbScale As Short
        Dim cbLenInfo As Integer
        Dim cc2 As Integer
        Dim c As Integer
        Dim xrc As Short
        Dim result As Boolean
        Dim fct As String
        Dim xcol As Short
        Dim xcolName As String
        Dim xx, xx2, xx3 As String

        result = False
        fct = "SQLExec()"
        If Not (ODBC_ExecXStmt(fct, sel)) Then GoTo quit
        ' A non-zero mode only executes the statement and returns True without touching anzcolumn,
        ' recfound or rRecord.
        If mode <> 0 Then
            result = True
            GoTo quit
        End If
        fct = using1S("SQLExec(#)", sel)
        ' anzcolumn reports the real column count to the caller, but the loops use maxcolumn,
        ' which must not exceed it: describing or binding a nonexistent column fails and ends the
        ' call with False.
        If Not ODBC_NumResultCols(fct, xstmt, anzcolumn) Then GoTo quit
        ' hole die Beschreibung der Tab.-Spalte
        Dim fSqlType(maxcolumn) As Short
        For cc2 = 1 To maxcolumn
            xcolName = sp_0
            If Not ODBC_DescribeCol(fct, (xstmt), cc2, xcolName, cbLenInfo, fSqlType(cc2), cbScale) Then GoTo quit
            ' Each header cell starts with three right-aligned 4-character fields: length, SQL
            ' type and scale. Example: length 30, type 12, scale 0 and name CITY give "  30  12
            ' 0CITY"; lengths above 9999 are written as "9999", so the name always starts at
            ' character 13.
            If (cbLenInfo > 9999) Then
                xx = "9999"
            Else
                xx = Right(Space(2) + Str(cbLenInfo), 4)
            End If
            xx2 = Right(Space(2) + Str(fSqlType(cc2)), 4)
            xx3 = Right(Space(2) + Str(cbScale), 4)
            rRecord(0, cc2) = xx + xx2 + xx3 + xcolName
        Next cc2
        '  hole alle Datenfelder
        c = 0
loop1:
        ' Verarbeitung unterbrechen, dann aber schnell wieder freigeben
        System.Windows.Forms.Application.DoEvents()
        c = c + 1
        ' Columns are rebound before every fetch with their buffers cleared (rlen 0, first byte
        ' 0); each bind pins its buffer anew, so BindPins grows by one handle per column per row
        ' until the statement is next dropped.
        For cc2 = 1 To maxcolumn
            cRecord(cc2).rlen = 0
            cRecord(cc2).x(0) = 0
            If Not ODBC_BindCol(fct, (xstmt), cc2, fSqlType(cc2), cRecord(cc2)) Then GoTo quit
        Next cc2
        ' SQLFetch fills the bound buffers and writes each column's length or indicator into
        ' BindLen(column).
        xrc = SQLFetch(xstmt)
        Select Case xrc
            Case SQL_SUCCESS
            ' c was already advanced for this attempt, so c - 1 rows were stored; three rows end
            ' with c = 4 and recfound = 3.
            Case SQL_NO_DATA_FOUND
                recfound = c - 1
                result = True
                GoTo quit
            ' Every other result, SQL_SUCCESS_WITH_INFO included, is reported; only when the last
            ' recorded state is 01004 (string data right-truncated) is the row kept and
            ' DataTruncated set, any other state ends the call with False.
            Case Else
                ODBC_ErrInfo(xrc, sqldbc, xstmt, using1S("SQLFetch() - #", fct), "")
                If LastSqlState = "01004" Then
                    DataTruncated = True
                    GoTo somedata
                End If
                GoTo quit
        End Select
somedata:
        '  übertrage in rRecord() Array
        For cc2 = 1 To maxcolumn
            ' The driver's indicator is copied into rlen so ByteArray can decide how many bytes to
            ' decode.
            cRecord(cc2).rlen = CInt(BindLen(cc2))
            rRecord(c, cc2) = ByteArray(cRecord(cc2))
        Next cc2
        ' Reaching maxrec stops fetching with recfound = maxrec; any remaining rows stay unfetched
        ' on the open statement.
        If c = maxrec Then
            recfound = c
            result = True
            GoTo quit
        End If
        GoTo loop1
quit:
        SQLExec = result
    End Function

    ' ---------------------------------------------------------------------------------------
    '     SQL_Get_BinData()
    '          Holt Zeichenketten die größer als 255 Bytes sind
    ' ---------------------------------------------------------------------------------------
    Public Function SQL_Get_BinData(ByVal xtable As String, _
                                    ByVal xfield As String, _
                                    ByVal xwhere As String, _
                                    ByRef bindata() As Byte, _
                                    ByVal binlen As Integer, _
                                    ByRef DataTruncated As Boolean) As Boolean

        Dim Busy As Boolean
        Dim RetValue As Integer
        Dim crec As IntPtr
        Dim fct As String
        Dim result As Boolean
        Dim rc As Short
        Dim xsql As String

        ' Reads one binary column of the first fetched row into bindata on a statement of its own,
        ' leaving xstmt alone. xwhere is appended exactly as given, so it must carry its own where
        ' clause; xsql only labels the statement when it is dropped.
        fct = sp_0
        xsql = using2S("SQL_Get_BinData(#, #, ...)", xtable, xwhere)
        DataTruncated = False
        If Busy Then
            PutErrMsg(fct, "GBUSY", "SQL_Get_BinData() aready in use ...")
            Exit Function
        End If
        Busy = True
        ' If (rc) treats every non-zero return, SQL_SUCCESS_WITH_INFO included, as failure.
        rc = SQLAllocStmt(sqldbc, crec)
        If (rc) Then
            ODBC_ErrInfo(rc, sqldbc, SQL_NULL_STMT, "SQLAllocStmt(binstmt)", "")
            Busy = False
            Exit Function
        End If
        ' Example: xfield BINDATA, xtable DOCS and xwhere "where ID = 7" produce "select BINDATA
        ' from DOCS where ID = 7".
        fct = using2S("select # from # ", xfield, xtable) & xwhere
        rc = SQLExecDirect(crec, fct & vbNullChar, SQL_NTS)
        If (rc) Then
            fct = "SQLExecDirect(" & fct & ")"
            ODBC_ErrInfo(rc, sqldbc, crec, fct, "")
            GoTo quit
        End If
        ' Bytes land from bindata(1) onward, so the array needs at least binlen + 1 elements and
        ' element 0 is not written; binlen is the buffer size given to the driver, and the byte
        ' count or indicator goes into BindLen(0).
        rc = SQLBindCol(crec, 1, SQL_C_BINARY, PinBuffer(bindata, 1), _
                            binlen, PinLength(0))
        If (rc) Then
            fct = "SQLBindCol(" & fct & ")"
            ODBC_ErrInfo(rc, sqldbc, crec, fct, "")
            GoTo quit
        End If
        rc = SQLFetch(crec)
        Select Case rc
            Case 0
                '    do nothing
            Case 100
                ' No matching row leaves the Select and reaches somedata, so after the beep the
                ' function returns True with bindata unchanged.
                Beep()
            Case Else
                fct = "SQLFetch(" & fct & ")"
                ODBC_ErrInfo(rc, sqldbc, crec, fct, "")
                ' A truncated value (01004) also returns True, flagged through DataTruncated;
                ' every other fetch failure returns False.
                If LastSqlState = "01004" Then
                    DataTruncated = True
                    GoTo somedata
                End If
                GoTo quit
        End Select
somedata:
        result = True
quit:
        ' Every path past the allocation drops the statement here, which also releases all pinned
        ' buffers, including any pinned for other statements.
        ODBC_DropStmt(xsql, crec)
        Busy = False
        SQL_Get_BinData = result
    End Function

    ' ---------------------------------------------------------------------------------------
    '     SQL_Put_BinData()
    '          Bindata wird in Tabelle eingefügt und als Dom-Referenz verwendet
    ' ---------------------------------------------------------------------------------------
    Public Function SQL_Put_BinData(ByVal xtable As String, _
                                    ByVal keyNr As Byte, _
                                    ByRef bindata() As Byte, _
                                    ByVal FileName As String, _
                                    ByVal binLen As Byte, _
                                    ByVal DoCommit As Boolean) As Boolean

        ' Static keeps Busy across calls, so a nested call made while an insert is in progress is
        ' refused with a PBUSY report and returns False.
        Static Busy As Boolean
        Dim crec As IntPtr
        Dim param1 As Integer
        Dim param2 As Integer
        Dim param3 As Integer
        Dim param4 As Integer
        Dim param5 As Integer

        ' The file name and the single fixed character are bound from these byte buffers, whose
        ' arrays exist only after Initialize.
        Dim filename256 As cStr256
        filename256.Initialize()
        Dim mandant1 As cStr1
        mandant1.Initialize()

        Dim fct As String
        Dim xsql As String
        fct = sp_0
        ' Label for commit, rollback and drop reports; keyNr is turned into text on its way into
        ' using2S.
        xsql = using2S("SQL_Put_BinData(#, #, ...)", xtable, keyNr)
        Dim rc As Short
        Dim result As Boolean
        Dim sql_insert As String
        ' Five positional parameters, bound below in order: key, file name, data length, one fixed
        ' character, data.
        sql_insert = using1S("insert into # values (?,?,?,?,?)", xtable)
        If Busy Then
            PutErrMsg(sql_insert, "PBUSY", "SQL_Put_BinData() aready in use ...")
            Exit Function
        End If
        Busy = True
        Dim i As Integer
        ' Copies at most 256 characters of FileName, one byte per character through Asc, into the
        ' 257-byte buffer; longer names are cut at 256.
        For i = 1 To Len(FileName)
            filename256.x(i - 1) = Asc(Mid(FileName, i, 1))
            If (i = 256) Then Exit For
        Next
        ' Fixed byte value sent as the one-character fourth parameter, with length 1.
        mandant1.x(0) = 43
        rc = SQLAllocStmt(sqldbc, crec)
        If (rc) Then
            sql_insert = "SQLAllocStmt(binstmt)"
            ODBC_ErrInfo(rc, sqldbc, SQL_NULL_STMT, sql_insert, "")
            Busy = False
            Exit Function
        End If
        ' Prepared rather than executed directly so that all five parameters can be bound before
        ' SQLExecute runs it.
        rc = SQLPrepare(crec, sql_insert & vbNullChar, SQL_NTS)
        If (rc) Then
            sql_insert = "SQLPrepare()"
            ODBC_ErrInfo(rc, sqldbc, crec, sql_insert, "")
            GoTo quit
        End If
        ' Each parameter gets a pinned value buffer and the address of BindLen(n), where PinLength
        ' stores the length or indicator: 0 for the two integers, Len(FileName) for the name, 1
        ' for the single character and binLen for the data.
        param1 = 0
        ' keyNr and binLen travel as 4-byte integers of SQL type 4 from temporary arrays; their
        ' GCHandles in BindPins keep those arrays alive and in place until ODBC_DropStmt, after
        ' SQLExecute has read them.
        rc = SQLBindParameter(crec, 1, SQL_PARAM_INPUT, _
        SQL_C_ULONG, 4, 0, 0, PinBuffer(BitConverter.GetBytes(CInt(keyNr)), 0), 0, PinLength(1, param1))
        If (rc) Then
            sql_insert = "SQLBindParameter(heinnr)"
            ODBC_ErrInfo(rc, sqldbc, crec, sql_insert, "")
            GoTo quit
        End If

        param2 = Len(FileName)
        rc = SQLBindParameter(crec, 2, SQL_PARAM_INPUT, _
        SQL_C_CHAR, SQL_CHAR, 256, 0, PinBuffer(filename256.x, 0), 0, PinLength(2, param2))
        If (rc) Then
            sql_insert = "SQLBindParameter(BinFile_Name)"
            ODBC_ErrInfo(rc, sqldbc, crec, sql_insert, "")
            GoTo quit
        End If

        param3 = 0
        rc = SQLBindParameter(crec, 3, SQL_PARAM_INPUT, _
        SQL_C_ULONG, 4, 0, 0, PinBuffer(BitConverter.GetBytes(CInt(binLen)), 0), 0, PinLength(3, param3))
        If (rc) Then
            sql_insert = "SQLBindParameter(BinFile_Len)"
            ODBC_ErrInfo(rc, sqldbc, crec, sql_insert, "")
            GoTo quit
        End If

        param4 = 1
        rc = SQLBindParameter(crec, 4, SQL_PARAM_INPUT, _
        SQL_C_CHAR, SQL_CHAR, 1, 0, PinBuffer(mandant1.x, 0), 0, PinLength(4, param4))
        If (rc) Then
            sql_insert = "SQLBindParameter(mandant)"
            ODBC_ErrInfo(rc, sqldbc, crec, sql_insert, "")
            GoTo quit
        End If

        param5 = binLen
        ' The data is read from bindata(1) onward for binLen bytes, so bindata needs binLen + 1
        ' elements; binLen is a Byte, which limits one call to 255 bytes.
        rc = SQLBindParameter(crec, 5, SQL_PARAM_INPUT, _
        SQL_C_BINARY, SQL_LONGVARBINARY, binLen, 0, PinBuffer(bindata, 1), 0, PinLength(5, param5))
        If (rc) Then
            sql_insert = "SQLBindParameter(bindata)"
            ODBC_ErrInfo(rc, sqldbc, crec, sql_insert, "")
            GoTo quit
        End If

        rc = SQLExecute(crec)
        If (rc) Then
            sql_insert = "SQLExecute(" & sql_insert & ")"
            ODBC_ErrInfo(rc, sqldbc, crec, sql_insert, "")
            GoTo quit
        End If

        ' With DoCommit the insert is committed here, and a failed commit triggers a rollback and
        ' a False result; without it the insert stays in the open transaction until a later commit
        ' or rollback, unless autocommit was switched on.
        If DoCommit Then
            If ODBC_Commit(xsql) Then
                result = True
            Else
                ODBC_Rollback(xsql)
            End If
        Else
            result = True
        End If

quit:
        ' As in SQL_Get_BinData, the prepared statement is dropped and every pinned buffer
        ' released on all paths past the allocation.
        ODBC_DropStmt(xsql, crec)
        Busy = False

        SQL_Put_BinData = result
    End Function

    ' -----------------------------------------------------------------------------
    ' Function HandleSQLExec
    '  SQL Select als String vollzogen und zurückgeliefert
    '  mode = 0  SQLExec(#)
    ' -----------------------------------------------------------------------------
    Public Function HandleSQLExec(ByVal mode As Short, ByVal sel As String, ByVal max_field As Integer, ByVal max_colmn As Integer, ByRef rRecord(,) As String, ByRef anzcolumn As Short, ByRef DataTruncated As Boolean) As Integer
        ' Public entry to SQLExec: returns the number of data rows stored in rRecord, 0 when mode
        ' is non-zero, or -1 on failure or when a call is already running. max_field is the row
        ' limit and max_colmn the number of columns read; the column buffers live only for this
        ' call.
        Dim recfound As Integer
        Static Busy As Boolean
        Dim cRecord() As cString
        ' Static Busy refuses nested calls, which can arrive while SQLExec yields through
        ' DoEvents; the refusal is stored as an HBUSY report.
        If Busy Then
            PutErrMsg(sel, "HBUSY", "HandleSQLExec() aready in use ...")
            HandleSQLExec = -1
            Exit Function
        End If
        Busy = True
        ' Elements 0 to max_colmn are allocated and each gets a 502-byte buffer; SQLExec uses
        ' elements 1 to max_colmn.
        ReDim cRecord(max_colmn)
        Dim i As Integer
        For i = 0 To max_colmn
            cRecord(i).Initialize()
        Next i
        If Not SQLExec(mode, sel, max_colmn, cRecord, rRecord, _
                       max_field, recfound, anzcolumn, DataTruncated) Then
            HandleSQLExec = -1
            Busy = False
            Exit Function
        End If
        Erase cRecord
        HandleSQLExec = recfound
        Busy = False
    End Function

    ''' <summary>
    ''' Lists tables through SQLTables on a statement of its own and copies the catalog rows as text
    ''' into rRecord: row 0 gets column names, rows 1 to maxrec the values. Returns False after any
    ''' ODBC failure and True otherwise, always dropping the statement once it was allocated.
    ''' </summary>
    Private Function ReadUserTable(ByVal xuser As String, ByVal xtable As String, _
                                   ByVal maxcolumn As Short, ByRef cRecord() As cString, _
                                   ByRef rRecord(,) As String, ByVal maxrec As Short, _
                                   ByRef recfound As Integer, ByRef anzcolumn As Short) As Boolean
        Dim rc As Short
        Dim cc As Integer
        Dim cc2 As Short
        Dim xcc As cString
        Dim xtcidx As Integer
        Dim xcol As Short
        Dim xcolName As String
        Dim cbScale As Short
        Dim fSqlType As Short
        Dim cbLenInfo As Integer
        Dim c, result As Boolean
        Dim fct As String
        Dim xxx As String
        ' Beginn
        Dim xret As Int32
        Dim xstmt1 As IntPtr

        fct = using2S("ReadUserTable(#.#)", xuser, xtable)
        rc = SQLAllocStmt(sqldbc, xstmt1)
        If (rc) Then
            ODBC_ErrInfo(rc, sqldbc, SQL_NULL_STMT, "SQLAllocStmt(xstmt)", "")
            Exit Function
        End If

        ' An empty xtable (VB treats "" and vbNullString as equal) passes null for every argument;
        ' otherwise xuser is the owner pattern, "%" the table-name pattern and xtable goes into
        ' the fourth, table-type argument.
        If xtable = vbNullString Then
            rc = SQLTables(xstmt1, vbNullString, 0, vbNullString, 0, vbNullString, 0, vbNullString, 0)
        Else
            rc = SQLTables(xstmt1, vbNullString, 0, _
                           xuser, Len(xuser), "%", 1, xtable, Len(xtable))
        End If

        If (rc) Then
            xxx = "SQLtables()"
            ODBC_ErrInfo(rc, sqldbc, xstmt1, xxx, "")
            ODBC_DropStmt(fct, xstmt1)
            Exit Function
        End If
        ' Unlike SQLExec, columns are bound once before the loop, all as type 1 so ODBC_BindCol
        ' asks for SQL_C_CHAR, and row 0 receives bare column names without the length, type and
        ' scale fields.
        If Not ODBC_NumResultCols(fct, (xstmt1), anzcolumn) Then
            ODBC_DropStmt(fct, xstmt1)
            Exit Function
        End If

        ' hole die Beschreibung der Tab.-Spalte
        For xcol = 1 To maxcolumn
            If Not ODBC_BindCol(fct, (xstmt1), xcol, 1, cRecord(xcol)) Then
                ODBC_DropStmt(fct, xstmt1)
                Exit Function
            End If
            xcolName = sp_0
            If Not ODBC_DescribeCol(fct, (xstmt1), xcol, xcolName, cbLenInfo, fSqlType, cbScale) Then
                ODBC_DropStmt(fct, xstmt1)
                Exit Function
            End If
            rRecord(0, xcol) = xcolName
        Next xcol

        ' hole alle Tabellen
        xtcidx = 0

loop1:
        System.Windows.Forms.Application.DoEvents()
        ' Same row loop as SQLExec: xtcidx counts fetch attempts, so end of data leaves xtcidx - 1
        ' stored rows.
        xtcidx = xtcidx + 1


        rc = SQLFetch(xstmt1)

        Select Case rc
            Case SQL_SUCCESS
            Case SQL_NO_DATA_FOUND
                recfound = xtcidx - 1
                result = True
                GoTo quit
            ' Any other fetch result, SQL_SUCCESS_WITH_INFO included, drops the statement and
            ' returns False; unlike SQLExec, truncation is not tolerated here.
            Case Else
                xxx = using1S("SQLFetch() - #", fct)
                ODBC_ErrInfo(rc, sqldbc, xstmt1, xxx, "")
                ODBC_DropStmt(fct, xstmt1)
                Exit Function
        End Select

        ' übertragen in rRecord() Array
        For cc = 1 To maxcolumn
            cRecord(cc).rlen = CInt(BindLen(cc))
            rRecord(xtcidx, cc) = ByteArray(cRecord(cc))

        Next cc
        If xtcidx = maxrec Then
            recfound = xtcidx
            result = True
            GoTo quit
        End If
        GoTo loop1

quit:
        ODBC_DropStmt(fct, xstmt1)
        ReadUserTable = True
    End Function

    ' -----------------------------------------------------------------------------------------------
    '   Function GetDriverName
    ' -----------------------------------------------------------------------------------------------
    Public Function GetDriverName(ByRef SqlError As Boolean) As String
        ' Asks SQLGetInfo for the driver name into a 502-character buffer, allowing 501 bytes, and
        ' keeps the first pcbValue characters. Without a connection handle it returns "" at once
        ' with SqlError False; a failing call returns "" with SqlError True and a stored report.
        Dim pcbValue As Short
        Dim vrc As Short
        Dim vDriverName As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(cStrLen1)
        SqlError = False
        If (sqldbc = 0) Then Return ""
        vrc = SQLGetInfo(sqldbc, SQL_DRIVER_NAME, vDriverName.Value, CShort(cStrLen), pcbValue)
        If (vrc <> 0) Then
            ODBC_ErrInfo(vrc, sqldbc, SQL_NULL_STMT, "SQLGetInfo(SQL_DRIVER_NAME)", "")
            SqlError = True
            Return ""
        Else
            If (pcbValue > 0) Then
                GetDriverName = Mid(vDriverName.Value, 1, pcbValue)
            Else
                Return ""
            End If
        End If
    End Function

    ' -----------------------------------------------------------------------------------------------
    '   Function GetDataSourceReadOnly
    ' -----------------------------------------------------------------------------------------------
    Public Function GetDataSourceReadOnly(ByRef SqlError As Boolean) As String
        ' Same pattern as GetDriverName for SQL_DATA_SOURCE_READ_ONLY, which ODBC answers with the
        ' one-character string "Y" or "N".
        Dim pcbValue As Short
        Dim vrc As Short
        Dim vDriverName As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(cStrLen1)
        SqlError = False
        If (sqldbc = 0) Then Return ""
        vrc = SQLGetInfo(sqldbc, SQL_DATA_SOURCE_READ_ONLY, vDriverName.Value, CShort(cStrLen), pcbValue)
        If (vrc <> 0) Then
            ODBC_ErrInfo(vrc, sqldbc, SQL_NULL_STMT, "SQLGetInfo(SQL_DATA_SOURCE_READ_ONLY)", "")
            SqlError = True
            Return ""
        Else
            If (pcbValue > 0) Then
                GetDataSourceReadOnly = Mid(vDriverName.Value, 1, pcbValue)
            Else
                Return ""
            End If
        End If
    End Function

    ' -----------------------------------------------------------------------------------------------
    '   Function GetCatalogTerm
    ' -----------------------------------------------------------------------------------------------
    Public Function GetCatalogTerm(ByRef SqlError As Boolean) As String
        ' Same pattern as GetDriverName for SQL_CATALOG_TERM; a pcbValue of 0 yields "".
        Dim pcbValue As Short
        Dim vrc As Short
        Dim vDriverName As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(cStrLen1)
        SqlError = False
        If (sqldbc = 0) Then Return ""
        vrc = SQLGetInfo(sqldbc, SQL_CATALOG_TERM, vDriverName.Value, CShort(cStrLen), pcbValue)
        If (vrc <> 0) Then
            ODBC_ErrInfo(vrc, sqldbc, SQL_NULL_STMT, "SQLGetInfo(SQL_CATALOG_TERM)", "")
            SqlError = True
            Return ""
        Else
            If (pcbValue > 0) Then
                GetCatalogTerm = Mid(vDriverName.Value, 1, pcbValue)
            Else
                Return ""
            End If
        End If
    End Function

    '   Function GetDatabaseName
    ' -----------------------------------------------------------------------------------------------
    Public Function GetDatabaseName(ByRef SqlError As Boolean) As String
        ' Same pattern as GetDriverName for SQL_DATABASE_NAME, the name of the current database on
        ' this connection.
        Dim pcbValue As Short
        Dim vrc As Short
        Dim vDriverName As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(cStrLen1)
        SqlError = False
        If (sqldbc = 0) Then Return ""
        vrc = SQLGetInfo(sqldbc, SQL_DATABASE_NAME, vDriverName.Value, CShort(cStrLen), pcbValue)
        If (vrc <> 0) Then
            ODBC_ErrInfo(vrc, sqldbc, SQL_NULL_STMT, "SQLGetInfo(SQL_DATABASE_NAME)", "")
            SqlError = True
            Return ""
        Else
            If (pcbValue > 0) Then
                GetDatabaseName = Mid(vDriverName.Value, 1, pcbValue)
            Else
                Return ""
            End If
        End If
    End Function

    ' --------------------------------------------------------------------------------
    '  Function GetFromUserTable
    ' --------------------------------------------------------------------------------
    Public Function GetFromUserTable(ByVal xuser As String, ByVal xtable As String, ByVal max_field As Short, ByVal max_colmn As Short, ByRef rRecord(,) As String, ByRef anzcolumn As Short) As Integer
        ' Public entry to ReadUserTable: creates and initializes max_colmn + 1 column buffers,
        ' lists with max_field as the row limit and returns the row count, or -1 on failure.
        Dim recfound As Integer
        Dim cRecord() As cString
        ReDim cRecord(max_colmn)
        Dim i As Integer
        For i = 0 To max_colmn
            cRecord(i).Initialize()
        Next i
        Dim xxstate As String
        If Not ReadUserTable(xuser, xtable, max_colmn, cRecord, _
                                rRecord, max_field, recfound, anzcolumn) Then
            ' A failure whose last state is S1C00 (driver not capable) is not treated as an error;
            ' the function then returns recfound, which is 0 because the failing paths never set
            ' it.
            If LastSqlState <> "S1C00" Then
                Array.Clear(cRecord, 0, cRecord.Length)
                GetFromUserTable = -1
                Exit Function
            End If
        End If
        Erase cRecord
        GetFromUserTable = recfound
    End Function

    ''' <summary>
    ''' Stores the diagnostics of a failed ODBC call under the label xsql. For SQL_ERROR and
    ''' SQL_SUCCESS_WITH_INFO it drains the driver's records one by one, setting LastSqlState for
    ''' each; other codes are stored as fixed text with an empty state. Returns True only when a
    ''' record with state IgnoreState is met, which ends the loop without storing that record;
    ''' records read before it remain stored.
    ''' </summary>
    Private Function ODBC_ErrInfo(ByVal rcode As Short, ByVal dbc As IntPtr, _
             ByVal stmt As IntPtr, ByVal xsql As String, ByVal IgnoreState As String) As Boolean
        Dim hstmt As IntPtr
        Dim hdbc As IntPtr
        Dim henv As IntPtr
        ' Ident takes the five-character SQL state plus terminator; ErrMsg takes the message, its
        ' 1024-character length also being passed as the maximum.
        Dim Ident As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(6)
        Dim ErrMsg As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(1024)
        Dim ErrMsglen As Short
        Dim Result As Short
        Dim NativeError As Integer
        Dim rRes As Short
        Dim xrc As Short

        Select Case rcode
            Case SQL_ERROR, SQL_SUCCESS_WITH_INFO
                Do
                    ' sqlenv is always passed as the environment; the records come from stmt when
                    ' it is non-zero, otherwise from dbc, otherwise from the environment.
                    xrc = SqlError(sqlenv, dbc, stmt, Ident.Value, _
                                   NativeError, ErrMsg.Value, Len(ErrMsg.Value), rRes)
                    Select Case xrc
                        Case SQL_SUCCESS
                            ' ExchangeChr0 strips terminator and padding so the state compares as
                            ' plain text against IgnoreState.
                            If ExchangeChr0(Ident.Value) = IgnoreState Then
                                ODBC_ErrInfo = True
                                Exit Do
                            Else
                                LastSqlState = ExchangeChr0(Ident.Value)
                                PutErrMsg(xsql, LastSqlState, ExchangeChr0((ErrMsg.Value)))
                            End If
                        Case SQL_NO_DATA_FOUND
                            Exit Do
                        ' Any other SQLError result, SQL_SUCCESS_WITH_INFO included, is stored
                        ' with its code and ends the loop; a return of -2 gives "SQLError() -
                        ' Error: -2".
                        Case Else
                            PutErrMsg(xsql, sp_0, using1I16("SQLError() - Error: #", xrc))
                            Exit Do
                    End Select
                Loop Until (xrc > 0)
            Case SQL_INVALID_HANDLE
                PutErrMsg(xsql, sp_0, "INVALID HANDLE")
            Case SQL_STILL_EXECUTING
                PutErrMsg(xsql, sp_0, "STILL EXECUTING")
            Case SQL_NEED_DATA
                PutErrMsg(xsql, sp_0, "NEED DATA")
            ' SQLExec and the two binary functions test for SQL_NO_DATA_FOUND themselves before
            ' calling here.
            Case SQL_NO_DATA_FOUND
                PutErrMsg(xsql, sp_0, "NO DATA FOUND")
            ' An unlisted code is stored as text; code 5 gives "UNKNOWN ERROR: 5".
            Case Else
                PutErrMsg(xsql, sp_0, using1I16("UNKNOWN ERROR: #", rcode))
        End Select
    End Function

    ''' <summary>
    ''' Commits the current transaction on sqldbc; fct only labels a failure report. Returns True
    ''' for SQL_SUCCESS and False for any other code, SQL_SUCCESS_WITH_INFO included.
    ''' </summary>
    Function ODBC_Commit(ByVal fct As String) As Boolean
        Dim lrc As Short
        lrc = SQLTransact(sqlenv, sqldbc, SQL_COMMIT)
        If (lrc) Then
            Dim msgo As String
            msgo = fct + " - SQLTransact(COMMIT)"
            ODBC_ErrInfo(lrc, sqldbc, SQL_NULL_STMT, msgo, "")
            Exit Function
        End If
        Return True
    End Function

    ''' <summary>
    ''' Rolls back the current transaction on sqldbc with the same return rule and reporting as
    ''' ODBC_Commit.
    ''' </summary>
    Function ODBC_Rollback(ByVal fct As String) As Boolean
        Dim lrc As Short
        lrc = SQLTransact(sqlenv, sqldbc, SQL_ROLLBACK)
        If (lrc) Then
            Dim msgo As String
            msgo = fct + " - SQLTransact(ROLLBACK)"
            ODBC_ErrInfo(lrc, sqldbc, SQL_NULL_STMT, msgo, "")
            Exit Function
        End If
        Return True
    End Function

    ''' <summary>
    ''' Allocates a statement on the current connection into stmt and reports a failure under fct;
    ''' the handle then belongs to the caller, to be released with ODBC_DropStmt.
    ''' </summary>
    Private Function ODBC_AllocStmt(ByRef fct As String, ByRef stmt As IntPtr) As Boolean
        Dim lrc As Short

        lrc = SQLAllocStmt(sqldbc, stmt)
        If (lrc) Then
            Dim msgo As String

            msgo = fct + " - SQLAllocStmt()"
            ODBC_ErrInfo(lrc, sqldbc, SQL_NULL_STMT, msgo, "")
            Exit Function
        End If
        Return True
    End Function

    ' ##################################################################################
    '  Function ODBC_BindCol()
    '  ccol = Spalten-Nr in erserAbfrage, nach SQLExec( )
    '         = Spalten-Nr in Tabelle, nach ReadUserTable()
    '  Achtung: Assoziierung muß neu erfolgen bei erneutem Satz SQLFetch( )
    ' ##################################################################################
    Private Function ODBC_BindCol(ByVal fct As String, ByVal stmt As IntPtr, _
                                  ByVal ccol As Short, _
                                  ByVal fSqlType As Short, _
                                  ByRef xfield As cString) As Boolean

        ' Binds one result column to xfield's 502-byte buffer with its indicator in BindLen(ccol),
        ' so ccol must lie within 0 to 255; the pins made here last until the next ODBC_DropStmt.
        Dim iCType As Short
        Dim lrc As Short
        ' Binary SQL types are fetched as raw bytes; every other type, numbers and dates included,
        ' is requested as SQL_C_CHAR so the driver converts it to text.
        Select Case fSqlType
            Case SQL_BINARY, SQL_VARBINARY, SQL_LONGVARBINARY
                iCType = SQL_C_BINARY
            Case Else
                iCType = SQL_C_CHAR
        End Select

        ' The driver may use all 502 bytes; for character data the terminating null lies inside
        ' that space, so at most 501 bytes of text arrive.
        lrc = SQLBindCol(stmt, ccol, iCType, PinBuffer(xfield.x, 0), cStrLen1, PinLength(ccol))
        If (lrc) Then
            Dim msgo As String
            msgo = using1I16("SQLBindCol(#)", ccol)
            ODBC_ErrInfo(lrc, sqldbc, stmt, fct & " - " & msgo, "")
            Exit Function
        End If
        Return True
    End Function

    ' ##################################################################################
    '  Function ODBC_DescribeCol()
    ' ##################################################################################
    Private Function ODBC_DescribeCol(ByVal fct As String, ByVal stmt As IntPtr, _
                                      ByVal ccol As Short, _
                                      ByRef ColName As String, _
                                      ByRef cbColDef As Integer, _
                                      ByRef fSqlType As Short, _
                                      ByRef ibScale As Short) As Boolean
        ' Reads a column's name, size, SQL type and scale into the caller's variables; the name
        ' buffer is 64 characters, so the driver returns at most 63 characters of name, which
        ' ExchangeChr0 then cuts at the terminator.
        Dim lrc As Short
        Dim cbColName As Short
        Dim fNullable As Short
        Dim result As Boolean
        Dim msgo As String
        Dim xxx As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(64)
        ' Assigning one space fills the FixedLengthString with 64 spaces, giving the driver a
        ' full-width buffer.
        xxx.Value = sp_1
        lrc = SQLDescribeCol(stmt, ccol, xxx.Value, 64, cbColName, fSqlType, cbColDef, ibScale, fNullable)
        If (lrc) Then
            msgo = using1I16("SQLDescribeCol(#)", ccol)
            ODBC_ErrInfo(lrc, sqldbc, stmt, fct & " - " & msgo, "")
            Exit Function
        End If
        ColName = ExchangeChr0(xxx.Value)
        result = True
        Return result
    End Function

    Private Function ODBC_NumResultCols(ByVal fct As String, ByVal stmt As IntPtr, _
                                        ByRef ccol As Short) As Boolean

        Dim lrc As Short

        ' SQLNumResultCols reports 0 for a statement that produced no result set.
        lrc = SQLNumResultCols(stmt, ccol)
        If (lrc) Then
            Dim msgo As String

            msgo = "SQLNumResultCols()"
            ODBC_ErrInfo(lrc, sqldbc, stmt, fct & " - " & msgo, "")
            Exit Function
        End If
        Return True
    End Function

    ''' <summary>
    ''' SQL_CLOSE closes the cursor but keeps the statement handle and its bindings; unlike
    ''' ODBC_DropStmt it releases no pins.
    ''' </summary>
    Private Function ODBC_CloseStmt(ByRef fct As String, ByVal stmt As IntPtr) As Boolean
        Dim lrc As Short

        lrc = SQLFreeStmt(stmt, SQL_CLOSE)
        If (lrc) Then
            Dim msgo As String

            msgo = fct + " - SQLFreeStmt(SQL_CLOSE)"
            ODBC_ErrInfo(lrc, sqldbc, stmt, msgo, "")
            Exit Function
        End If
        Return True
    End Function

    ''' <summary>
    ''' Frees a statement with SQL_DROP and then releases every pin in BindPins, not only those of
    ''' this statement, even when the free failed; unpinning after the free means the driver no
    ''' longer holds bound addresses when buffers become movable. stmt is zeroed only on success,
    ''' which ODBC_ExecXStmt and ODBC_Disconnect test. State S1000 is not reported.
    ''' </summary>
    Private Function ODBC_DropStmt(ByVal fct As String, ByRef stmt As IntPtr) As Boolean
        Dim lrc As Short

        lrc = SQLFreeStmt(stmt, SQL_DROP)
        UnpinBuffers()
        If (lrc) Then
            Dim msgo As String

            msgo = fct + " - SQLFreeStmt(SQL_DROP)"
            ODBC_ErrInfo(lrc, sqldbc, stmt, msgo, "S1000")
            Exit Function
        End If
        stmt = 0
        Return True
    End Function

    ''' <summary>
    ''' Pins b with a GCHandle so the garbage collector can neither move nor collect it while the
    ''' driver holds its address, records the handle for UnpinBuffers and returns the address of
    ''' element index; index 1 makes the driver start at the array's second byte.
    ''' </summary>
    Private Function PinBuffer(ByVal b() As Byte, ByVal index As Integer) As IntPtr
        BindPins.Add(System.Runtime.InteropServices.GCHandle.Alloc(b, System.Runtime.InteropServices.GCHandleType.Pinned))
        Return System.Runtime.InteropServices.Marshal.UnsafeAddrOfPinnedArrayElement(b, index)
    End Function

    ''' <summary>
    ''' Pins BindLen once per batch of bindings, stores value as the starting length or indicator of
    ''' slot index and returns that slot's address. Example: PinLength(3, 0) right after
    ''' UnpinBuffers pins BindLen, sets BindLen(3) = 0 and returns the address of element 3.
    ''' </summary>
    Private Function PinLength(ByVal index As Integer, Optional ByVal value As Long = 0) As IntPtr
        ' Arguments are evaluated left to right, so PinBuffer may have added a handle first;
        ' checking Target at index 0 catches that case and inserts BindLen's handle in front,
        ' keeping it pinned exactly once.
        If BindPins.Count = 0 OrElse BindPins(0).Target IsNot BindLen Then
            BindPins.Insert(0, System.Runtime.InteropServices.GCHandle.Alloc(BindLen, System.Runtime.InteropServices.GCHandleType.Pinned))
        End If
        BindLen(index) = value
        Return System.Runtime.InteropServices.Marshal.UnsafeAddrOfPinnedArrayElement(BindLen, index)
    End Function

    ''' <summary>
    ''' Frees every handle and empties the list, so the next PinLength pins BindLen again;
    ''' ODBC_DropStmt is its only caller.
    ''' </summary>
    Private Sub UnpinBuffers()
        For Each h As System.Runtime.InteropServices.GCHandle In BindPins
            h.Free()
        Next
        BindPins.Clear()
    End Sub

    ''' <summary>
    ''' Turns autocommit on (1) or off (0) and returns the raw ODBC return code, 0 meaning success;
    ''' SqlState receives LastSqlState, which after a successful call still holds the state of an
    ''' earlier diagnostic.
    ''' </summary>
    Public Function SwitchAutoCommit(ByVal SwitchOn As Boolean, _
                                     ByRef SqlState As String) As Short
        Dim rRes As Short
        If SwitchOn Then
            rRes = SQLSetConnectOption(sqldbc, SQL_AUTOCOMMIT, 1)
            If rRes Then ODBC_ErrInfo(rRes, sqldbc, SQL_NULL_STMT, "SQLSetConnectOption(SQL_AUTOCOMMIT=1)", "")
        Else
            rRes = SQLSetConnectOption(sqldbc, SQL_AUTOCOMMIT, 0)
            If rRes Then ODBC_ErrInfo(rRes, sqldbc, SQL_NULL_STMT, "SQLSetConnectOption(SQL_AUTOCOMMIT=0)", "")
        End If
        SqlState = LastSqlState
        SwitchAutoCommit = rRes
    End Function

    ''' <summary>
    ''' Runs sel directly on a freshly allocated xstmt, dropping the previous one first, which
    ''' discards its open result and every pinned buffer. SQL_SUCCESS_WITH_INFO is reported but
    ''' counts as success; other failures return False with xstmt still allocated, to be dropped by
    ''' the next call or ODBC_Disconnect.
    ''' </summary>
    Public Function ODBC_ExecXStmt(ByVal fct As String, ByVal sel As String) As Boolean
        Dim xxx As String
        Dim lrc As Short

        If xstmt <> 0 Then ODBC_DropStmt(fct, xstmt)

        lrc = SQLAllocStmt(sqldbc, xstmt)
        If (lrc) Then
            ODBC_ErrInfo(lrc, sqldbc, SQL_NULL_STMT, "SQLAllocStmt(xstmt)", "")
            Exit Function
        End If
        ' sel goes out as one null-terminated ANSI string, and SQL_NTS lets the driver find its
        ' end.
        lrc = SQLExecDirect(xstmt, sel & vbNullChar, SQL_NTS)
        If (lrc) Then
            xxx = "SQLExecDirect(" & sel & ")"
            ODBC_ErrInfo(lrc, sqldbc, xstmt, xxx, "")
            If lrc <> SQL_SUCCESS_WITH_INFO Then Exit Function
        End If
        Return True
    End Function

    ' --------------------------------------------------------------------------------
    '   Function ODBC_Connect
    '      return true/false
    ' --------------------------------------------------------------------------------
    Public Function ODBC_Connect(ByVal odbcname As String, _
                                ByVal uid As String, ByVal pwd As String) As Boolean
        ' Opens a connection to data source odbcname: environment, connection handle and login
        ' follow in that order, each success setting its teardown flag. Autocommit is then
        ' switched off, so changes stay uncommitted until ODBC_Commit, SQL_Put_BinData with
        ' DoCommit, or ODBC_Disconnect commits them.
        Dim rc As Short
        Dim xxx As String
        Dim xcx, xcy As String

        ' Releases the handles of any earlier connection first, committing its pending work,
        ' before new handles are allocated.
        Call ODBC_Disconnect()

        rc = SQLAllocEnv(sqlenv)
        If (rc) Then
            ODBC_ErrInfo(rc, SQL_NULL_DBC, SQL_NULL_STMT, "SQLAllocEnv()", "")
            Exit Function
        End If
        SQL_AllocEnv = True

        rc = SQLAllocConnect(sqlenv, sqldbc)
        If (rc) Then
            ODBC_ErrInfo(rc, SQL_NULL_DBC, SQL_NULL_STMT, "SQLAllocConnect()", "")
            Exit Function
        End If
        SQL_PassAllocConnect = True

        rc = SQLConnect(sqldbc, odbcname & vbNullChar, SQL_NTS, uid & vbNullChar, _
            SQL_NTS, pwd & vbNullChar, SQL_NTS)
        Select Case rc
            Case SQL_SUCCESS
                ODBC_Connect = True
            Case SQL_SUCCESS_WITH_INFO
                ODBC_ErrInfo(rc, sqldbc, 0, "SQLConnect(" & odbcname & ")", "")
                ODBC_Connect = True
            Case Else
                ' Only state 28000 (invalid authorization) is singled out: it is replaced by a
                ' login-refused message naming user and data source, and all handles are released.
                ' Other connect failures return False with environment and connection handle still
                ' allocated; ODBC_Disconnect or the next connect frees them.
                If ODBC_ErrInfo(rc, sqldbc, 0, "SQLConnect(" & odbcname & ")", "28000") Then

                    xcx = using2S("Anmeldung als '#' an '#' wurde abgelehnt.", uid, odbcname)
                    xcy = "Bitte Benutzername und Kennwort überprüfen."
                    PutErrMsg(xcx, sp_0, xcy)
                    ODBC_Disconnect()
                    Exit Function
                End If
                Exit Function
        End Select

        rc = SQLSetConnectOption(sqldbc, SQL_AUTOCOMMIT, 0)
        If (rc) Then
            ODBC_ErrInfo(rc, sqldbc, SQL_NULL_STMT, _
                         "SQLSetConnectOption(SQL_AUTOCOMMIT=0)", "")
            ' S1C00 (driver not capable) is tolerated here, so a driver that cannot switch
            ' autocommit off still gets SQL_PassConnect set.
            If LastSqlState <> "S1C00" Then
                Exit Function
            End If
        End If
        SQL_PassConnect = True

    End Function

    Public Function ODBC_Connect_X(ByVal odbcname As String, _
                                ByVal uid As String, ByVal pwd As String, ByRef SqlState As String) As Boolean
        ' Same sequence as ODBC_Connect, but SqlState tells the caller why the connect failed:
        ' "28000" for a refused login, otherwise LastSqlState. A failure to switch autocommit off
        ' is not tolerated here for any state.
        Dim rc As Short
        Dim xxx As String
        Dim xcx, xcy As String


        Call ODBC_Disconnect()

        rc = SQLAllocEnv(sqlenv)
        If (rc) Then
            ODBC_ErrInfo(rc, SQL_NULL_DBC, SQL_NULL_STMT, "SQLAllocEnv()", "")
            Exit Function
        End If
        SQL_AllocEnv = True

        rc = SQLAllocConnect(sqlenv, sqldbc)
        If (rc) Then
            ODBC_ErrInfo(rc, SQL_NULL_DBC, SQL_NULL_STMT, "SQLAllocConnect()", "")
            Exit Function
        End If
        SQL_PassAllocConnect = True

        rc = SQLConnect(sqldbc, odbcname & vbNullChar, SQL_NTS, uid & vbNullChar, _
            SQL_NTS, pwd & vbNullChar, SQL_NTS)
        Select Case rc
            Case SQL_SUCCESS
                ODBC_Connect_X = True
            Case SQL_SUCCESS_WITH_INFO
                ODBC_ErrInfo(rc, sqldbc, 0, "SQLConnect(" & odbcname & ")", "")
                ODBC_Connect_X = True
            Case Else
                If ODBC_ErrInfo(rc, sqldbc, 0, "SQLConnect(" & odbcname & ")", "28000") Then

                    xcx = using2S("Anmeldung als '#' an '#' wurde abgelehnt.", uid, odbcname)
                    xcy = "Bitte UserID und Kennwort überprüfen."
                    PutErrMsg(xcx, sp_0, xcy)
                    ODBC_Disconnect()
                    SqlState = "28000"
                    Exit Function
                End If
                SqlState = LastSqlState
                Exit Function
        End Select

        rc = SQLSetConnectOption(sqldbc, SQL_AUTOCOMMIT, 0)
        If (rc) Then
            ODBC_ErrInfo(rc, sqldbc, SQL_NULL_STMT, _
                         "SQLSetConnectOption(SQL_AUTOCOMMIT=0)", "")
            Exit Function
        End If
        SQL_PassConnect = True
    End Function

    Public Sub ODBC_Disconnect()
        ' Undoes what ODBC_Connect achieved, in reverse order: commit of pending work, drop of
        ' xstmt, SQLDisconnect, SQLFreeConnect, SQLFreeEnv, each step guarded by its flag or
        ' handle so a second call skips what is already done. Because the commit comes first,
        ' uncommitted work is saved rather than rolled back.
        Dim rc As Short

        If SQL_PassConnect Then
            Call ODBC_Commit("ODBC_Disconnect()")
        End If

        '   Hier auch Stmt freigeben über HDL
        If xstmt <> 0 Then
            Call ODBC_DropStmt("xstmt", xstmt)
        End If
        If SQL_PassConnect Then
            SQL_PassConnect = False
            rc = SQLDisconnect(sqldbc)
            If (rc) Then
                ' S1000 is not reported for the disconnect; SQL_PassConnect was cleared before the
                ' call, so it is not tried again.
                ODBC_ErrInfo(rc, sqldbc, SQL_NULL_STMT, "SQLDisconnect()", "S1000")
            End If
        End If

        If SQL_PassAllocConnect Then
            SQL_PassAllocConnect = False
            rc = SQLFreeConnect(sqldbc)
            If (rc) Then
                ' S1010 (function sequence error) is not reported; sqldbc is zeroed only on
                ' success, and the GetXxx info functions rely on that zero.
                ODBC_ErrInfo(rc, sqldbc, SQL_NULL_STMT, "SQLFreeConnect()", "S1010")
            Else
                sqldbc = 0
            End If
        End If
        If SQL_AllocEnv Then
            SQL_AllocEnv = False
            rc = SQLFreeEnv(sqlenv)
            If (rc) Then
                ODBC_ErrInfo(rc, SQL_NULL_DBC, SQL_NULL_STMT, "SQLFreeEnv()", "S1010")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Repeats the first character of c count times; using1I and using2I build their Format
    ''' patterns with it, e.g. StringS("@", 3) gives "@@@".
    ''' </summary>
    Public Function StringS(ByVal c As String, ByVal count As Integer) As String
        Return New String(CChar(c), count)
    End Function

    ''' <summary>
    ''' Widens p1 to Integer and formats it through using1I.
    ''' </summary>
    Public Function using1I16(ByVal u As String, ByVal p1 As Int16) As String
        Dim tp1 As Integer = p1
        using1I16 = using1I(u, tp1)
    End Function

    ''' <summary>
    ''' Fills the first run of # in u with p1: the run length is the field width, the digits are
    ''' right-aligned by the @ placeholders, and spaces are inserted before the run when the number
    ''' is wider. Example: "SQLBindCol(#)" with 12 becomes "SQLBindCol( #)", then its two-character
    ''' field becomes "12", giving "SQLBindCol(12)". A template without # is returned unchanged.
    ''' </summary>
    Public Function using1I(ByVal u As String, ByVal p1 As Integer) As String
        Dim i, xxl, px, pdiff, mi, rl As Integer
        Dim xu As String
        xu = u
        px = InStr(1, u, "#", vbTextCompare)
        mi = 1 ' Muster - Länge
        If (px = 0) Then
            using1I = xu
            Exit Function
        End If

        ' Counts consecutive # after the first one; InStr returning a later position or 0 ends the
        ' run.
        For i = px + 1 To Len(u)
            pdiff = InStr(i, u, "#", vbTextCompare)
            If pdiff <> i Then Exit For
            mi = mi + 1
        Next i

        ' Str puts a space before non-negative numbers, so LTrim gives the printed width; 12 and
        ' -5 both measure 2.
        xxl = Len(LTrim(Str(p1)))
        If (xxl > mi) Then
            rl = xxl - mi
            xu = Mid(xu, 1, px - 1) & _
                Space(rl) & Mid(xu, px)
            mi = xxl
        End If

        Mid(xu, px, mi) = Microsoft.VisualBasic.Compatibility.VB6.Support.Format(p1, StringS("@", mi))
        using1I = xu
    End Function

    ''' <summary>
    ''' String version of using1I: p1 is left-aligned and padded with spaces to the field width, and
    ''' the field widens when p1 is longer. Example: "SQLExec(#)" with "select 1" gets 7 spaces
    ''' inserted and yields "SQLExec(select 1)".
    ''' </summary>
    Public Function using1S(ByVal u As String, ByVal p1 As String) As String
        Dim i, xxl, px, pdiff, mi, rl As Integer
        Dim xu As String
        xu = u
        px = InStr(1, u, "#", vbTextCompare)
        mi = 1 ' Muster - Länge
        If (px = 0) Then
            using1S = xu
            Exit Function
        End If

        For i = px + 1 To Len(u)
            pdiff = InStr(i, u, "#", vbTextCompare)
            If pdiff <> i Then Exit For
            mi = mi + 1
        Next i

        xxl = Len(p1)
        If (xxl > mi) Then
            rl = xxl - mi
            xu = Mid(xu, 1, px - 1) & _
                Space(rl) & Mid(xu, px)
            mi = xxl
        End If

        Mid(xu, px, mi) = p1 & Space(mi - xxl)
        using1S = xu
    End Function

    ''' <summary>
    ''' Widens both values to Integer and formats them through using2I.
    ''' </summary>
    Public Function using2I16(ByVal u As String, ByVal p1 As Int16, ByVal p2 As Int16) As String
        Dim tp1 As Integer = p1
        Dim tp2 As Integer = p2
        using2I16 = using2I(u, tp1, tp2)
    End Function

    ''' <summary>
    ''' Fills two # runs in u with p1 and p2, each right-aligned as in using1I; the second run is
    ''' located from pdiff, the position of the next # found while measuring the first run.
    ''' </summary>
    Public Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String
        Dim i, xxl, px, pdiff, mi, rl, e1, ry As Integer
        Dim xu As String
        xu = u
        px = InStr(1, u, "#", vbTextCompare)
        mi = 1 ' Muster - Länge
        If (px = 0) Then
            using2I = xu
            Exit Function
        End If
        For i = px + 1 To Len(u)
            pdiff = InStr(i, u, "#", vbTextCompare)
            If pdiff <> i Then Exit For
            mi = mi + 1
        Next i
        xxl = Len(LTrim(Str(p1)))
        If (xxl > mi) Then
            rl = xxl - mi
            ' Inserting rl spaces for the first field moves the second run right by rl, so pdiff
            ' is shifted to keep pointing at it.
            pdiff = pdiff + rl
            xu = Mid(xu, 1, px - 1) & _
                Space(rl) & Mid(xu, px)
            mi = xxl
        End If
        Mid(xu, px, mi) = Microsoft.VisualBasic.Compatibility.VB6.Support.Format(p1, StringS("@", mi))
        e1 = pdiff
        ry = 1
        If (e1 < px) Then
            using2I = xu
            Exit Function
        End If
        For i = e1 + 1 To Len(xu)
            pdiff = InStr(i, xu, "#", vbTextCompare)
            If pdiff <> i Then Exit For
            ry = ry + 1
        Next i
        xxl = Len(LTrim(Str(p2)))
        If (xxl > ry) Then
            rl = xxl - ry
            xu = Mid(xu, 1, e1 - 1) & _
                Space(rl) & Mid(xu, e1)
            ry = xxl
        End If
        Mid(xu, e1, ry) = Microsoft.VisualBasic.Compatibility.VB6.Support.Format(p2, StringS("@", ry))
        using2I = xu
    End Function

    ''' <summary>
    ''' Fills two # runs with p1 and p2, each left-aligned as in using1S. Example: "select # from #
    ''' " with "name" and "t1": the first field widens by 3 spaces and takes "name", the second #
    ''' moves from position 15 to 18, widens by 1 and takes "t1", giving "select name from t1 ".
    ''' </summary>
    Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
        Dim i, xxl, px, pdiff, mi, rl, e1, ry As Integer
        Dim xu As String
        xu = u
        px = InStr(1, u, "#", vbTextCompare)
        mi = 1 ' Muster - Länge
        If (px = 0) Then
            using2S = xu
            Exit Function
        End If
        For i = px + 1 To Len(u)
            pdiff = InStr(i, u, "#", vbTextCompare)
            If pdiff <> i Then Exit For
            mi = mi + 1
        Next i
        xxl = Len(p1)
        If (xxl > mi) Then
            rl = xxl - mi
            pdiff = pdiff + rl
            xu = Mid(xu, 1, px - 1) & _
                Space(rl) & Mid(xu, px)
            mi = xxl
        End If
        Mid(xu, px, mi) = p1 & Space(mi - xxl)
        e1 = pdiff
        ry = 1
        If (e1 < px) Then
            using2S = xu
            Exit Function
        End If
        For i = e1 + 1 To Len(xu)
            pdiff = InStr(i, xu, "#", vbTextCompare)
            If pdiff <> i Then Exit For
            ry = ry + 1
        Next i
        xxl = Len(p2)
        If (xxl > ry) Then
            rl = xxl - ry
            xu = Mid(xu, 1, e1 - 1) & _
                Space(rl) & Mid(xu, e1)
            ry = xxl
        End If
        Mid(xu, e1, ry) = p2 & Space(ry - xxl)
        using2S = xu
    End Function

    Private Sub TerminateClass()
        ' Releases every ODBC handle through ODBC_Disconnect, which commits pending work first.
        Call ODBC_Disconnect()
    End Sub

End Class
