Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' ODBC declarations of ODBCFCT4: constants, the statement slot and its fetch buffers. The ODBC
''' functions (SQLAllocEnv ... SqlError) are those of the SQL Anywhere ODBC driver stand-in,
''' module saodbc.SAODBC (stubs/saodbc), with handles as IntPtr and SQLLEN/SQLULEN as Long.
''' </summary>
Friend Module ODBC32

    Public Const SQL_SUCCESS As Short = 0
    Public Const SQL_SUCCESS_WITH_INFO As Short = 1
    Public Const SQL_ERROR As Short = -1
    Public Const SQL_INVALID_HANDLE As Short = -2
    Public Const SQL_STILL_EXECUTING As Short = 2
    Public Const SQL_NEED_DATA As Short = 99
    Public Const SQL_NO_DATA_FOUND As Short = 100
    Public Const SQL_NULL_DATA As Integer = -1
    Public Const SQL_NO_TOTAL As Integer = -4
    Public Const SQL_NTS As Integer = -3
    Public Const SQL_AUTOCOMMIT As Short = 102
    Public Const SQL_CLOSE As Short = 0
    Public Const SQL_DROP As Short = 1
    Public Const SQL_UNBIND As Short = 2
    Public Const SQL_C_CHAR As Short = 1
    Public Const SQL_C_WCHAR As Short = -8
    Public Const SQL_WCHAR As Short = -8
    Public Const SQL_WVARCHAR As Short = -9
    Public Const SQL_FETCH_ABSOLUTE As Short = 5
    Public Const SQL_CONCUR_READ_ONLY As Short = 1
    Public Const SQL_SCROLL_KEYSET_DRIVEN As Integer = -1
    Public Const SQL_COMMIT As Short = 0
    Public Const SQL_ROLLBACK As Short = 1
    Public Const SQL_DRIVER_NOPROMPT As Short = 0

    ''' <summary>One bound result column: data bytes b, their length rLen (SQLLEN), bLen and type.</summary>
    Public Structure BufType
        Public b() As Byte
        Public rLen As Long
        Public bLen As Integer
        Public sqlType As Short
    End Structure

    ''' <summary>The single-column buffer of cursor C3 (binary data as hex text, up to 8 KB).</summary>
    Public Structure BufType_8k
        Public b() As Byte
        Public rLen As Long
    End Structure

    ''' <summary>
    ''' A prepared statement: name Stmt, SQL text xsql, cursor name Curs, ODBC handle SqlStmt (zero
    ''' while not open), result columns buf(1..Cols). Ind and Pins keep the bound buffers in place
    ''' from SQLBindCol until the fetch has written them.
    ''' </summary>
    Public Structure StmtType
        Public SqlStmt As IntPtr
        Public Stmt As String
        Public Curs As String
        Public xsql As String
        Public Cols As Short
        Public buf() As BufType
        Public Ind() As Long
        Public Pins As List(Of GCHandle)
    End Structure

    ''' <summary>Pins buffer b until UnpinColumns and returns its address for SQLBindCol.</summary>
    Public Function PinBuffer(ByRef st As StmtType, ByVal b() As Byte) As IntPtr
        If st.Pins Is Nothing Then st.Pins = New List(Of GCHandle)
        st.Pins.Add(GCHandle.Alloc(b, GCHandleType.Pinned))
        Return st.Pins(st.Pins.Count - 1).AddrOfPinnedObject()
    End Function

    ''' <summary>Address of the pinned length/indicator of column col (SQLLEN).</summary>
    Public Function PinIndicator(ByRef st As StmtType, ByVal col As Integer) As IntPtr
        If st.Ind Is Nothing Then
            st.Ind = New Long(st.Cols) {}
            If st.Pins Is Nothing Then st.Pins = New List(Of GCHandle)
            st.Pins.Add(GCHandle.Alloc(st.Ind, GCHandleType.Pinned))
        End If
        Return Marshal.UnsafeAddrOfPinnedArrayElement(st.Ind, col)
    End Function

    ''' <summary>
    ''' After a fetch: hands the lengths the driver wrote on to buf(i).rLen (or to the C3 buffer)
    ''' and releases the pins.
    ''' </summary>
    Public Sub UnpinColumns(ByRef st As StmtType, ByRef buf_8k As BufType_8k)
        Dim i As Integer
        If st.Ind IsNot Nothing Then
            If st.Curs = "C3" And st.Cols = 1 Then
                buf_8k.rLen = st.Ind(1)
            Else
                For i = 1 To Math.Min(st.Cols, st.Ind.Length - 1)
                    st.buf(i).rLen = st.Ind(i)
                Next
            End If
        End If
        If st.Pins IsNot Nothing Then
            For Each h As GCHandle In st.Pins
                If h.IsAllocated Then h.Free()
            Next
            st.Pins.Clear()
        End If
        st.Ind = Nothing
    End Sub

    ''' <summary>Copies n fetched bytes (SQL_C_CHAR, UTF-8) into the start of buf; the rest is zeros.</summary>
    Public Sub CopyArrayToString(ByRef buf As String, ByRef b As Byte, ByVal n As Integer)
        Dim a(Math.Max(n, 1) - 1) As Byte
        Dim s As String
        If n > 0 Then CopyBytes(a, b, New IntPtr(n))
        s = System.Text.Encoding.UTF8.GetString(a, 0, Math.Max(n, 0))
        If s.Length < n Then s = s & New String(vbNullChar, n - s.Length)
        If n > 0 Then Mid(buf, 1, n) = s
    End Sub

    Private Declare Function CopyBytes Lib "libc" Alias "memmove" (ByVal dest() As Byte, ByRef src As Byte, ByVal n As IntPtr) As IntPtr

    ' Native HLI of SQL Anywhere (used only while Set_ODBC_Mode is off; Windows runtime DLL).
    Public Declare Ansi Function hli_wsqlexec Lib "wsqlcalt.dll" Alias "wsqlexec" (ByVal HliCmd As String) As Integer
    Public Declare Ansi Function hli_wsqlgetfield Lib "wsqlcalt.dll" Alias "wsqlgetfield" (ByVal Curs As String, ByVal Index As Integer, ByRef ind As Short, ByVal buf As String, ByVal BufLen As Integer) As Integer
    Public Declare Ansi Function hli_wsqllasterror Lib "wsqlcalt.dll" Alias "wsqllasterror" (ByVal buf As String, ByVal BufLen As Integer) As Integer

End Module
