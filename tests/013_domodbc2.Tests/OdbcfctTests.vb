' odbcfct against the database of scripts/els-db.sh (DSN els4db-els4, operator dba / SQL).
Public Class OdbcfctTests

    <Fact>
    Public Sub ConnectAndRead_ReturnsRowsAndColumnDescriptions()
        Dim odbc As New domodbc2.odbcfct
        Dim rows(10, 2) As String
        Dim cols As Short
        Dim truncated As Boolean
        Assert.True(odbc.ODBC_Connect("els4db-els4", "dba", "SQL"))
        Dim found As Integer = odbc.HandleSQLExec(0, "select DeviceTyp, Beschreibung from quadalin.Device_Typen where DeviceTyp in ('04','05','06') order by DeviceTyp", 10, 2, rows, cols, truncated)
        odbc.ODBC_Disconnect()
        Assert.Equal(3, found)
        Assert.Equal(2, cols)
        Assert.Equal({"04", "Handheld (Vendo 22-88)", "06", "Handheld (FGR 115)"}, {rows(1, 1), rows(1, 2), rows(3, 1), rows(3, 2)})
        Assert.EndsWith("devicetyp", rows(0, 1))
        Assert.False(truncated)
    End Sub

    ''' <summary>
    ''' A connect on which the driver warns (SQL_SUCCESS_WITH_INFO; here a data source whose connect
    ''' settings the server rejects) is a connect: ODBC_Connect and ODBC_Connect_X returned False.
    ''' </summary>
    <Fact>
    Public Sub Connect_DriverWarns_ReportsConnected()
        Dim ini As String = IO.Path.GetTempFileName(), before As String = Environment.GetEnvironmentVariable("ODBCINI")
        IO.File.WriteAllText(ini, "[els4db-warns]" & vbLf & "Driver=PostgreSQL Unicode" & vbLf & "Servername=127.0.0.1" & vbLf & "Database=els4" & vbLf & "ConnSettings=set no_such_setting = 1" & vbLf)
        Environment.SetEnvironmentVariable("ODBCINI", ini)
        Dim odbc As New domodbc2.odbcfct
        Dim state As String = ""
        Dim plain As Boolean = odbc.ODBC_Connect("els4db-warns", "dba", "SQL")
        Dim withState As Boolean = odbc.ODBC_Connect_X("els4db-warns", "dba", "SQL", state)
        odbc.ODBC_Disconnect()
        Environment.SetEnvironmentVariable("ODBCINI", before)
        IO.File.Delete(ini)
        Assert.Equal({True, True}, {plain, withState})
    End Sub

    ''' <summary>
    ''' A statement on which the driver warns (SQL_SUCCESS_WITH_INFO; here a notice the session asks for) has run:
    ''' HandleSQLExec gave -1 for it, as a statement without result (mode 1) and as a select.
    ''' </summary>
    <Fact>
    Public Sub Exec_DriverWarns_Runs()
        Dim odbc As New domodbc2.odbcfct
        Dim rows(1, 1) As String
        Dim cols As Short
        Dim truncated As Boolean
        Assert.True(odbc.ODBC_Connect("els4db-els4", "dba", "SQL"))
        Dim ran As Integer = odbc.HandleSQLExec(1, "set client_min_messages = notice; drop table if exists no_such_table", 0, 1, rows, cols, truncated)
        Dim found As Integer = odbc.HandleSQLExec(0, "select 'x' from to_tsquery('english', 'the')", 1, 1, rows, cols, truncated)
        odbc.ODBC_Disconnect()
        Assert.Equal({0, 1}, {ran, found})
        Assert.Equal("x", rows(1, 1))
    End Sub

    ''' <summary>
    ''' Umlauts come back decoded, also from a select whose last characters are umlauts (Mono copied
    ''' the Declare's ByVal String back after SQLExecDirect by its character count from UTF-8 bytes
    ''' and threw "Partial byte sequence" out of the call).
    ''' </summary>
    <Fact>
    Public Sub Read_TextWithUmlaut_DecodesTheDriversUtf8()
        Dim odbc As New domodbc2.odbcfct
        Dim rows(1, 3) As String
        Dim cols As Short
        Dim truncated As Boolean
        Assert.True(odbc.ODBC_Connect("els4db-els4", "dba", "SQL"))
        Dim found As Integer = odbc.HandleSQLExec(0, "select 'QF Tür', char_length('QF Tür'), 'äöü'", 1, 3, rows, cols, truncated)
        odbc.ODBC_Disconnect()
        Assert.Equal(1, found)
        Assert.Equal({"QF Tür", "6", "äöü"}, {rows(1, 1), rows(1, 2), rows(1, 3)})
    End Sub

    ''' <summary>
    ''' GetFromUserTable lists a schema's tables of one type through SQLTables; the catalog is passed as
    ''' vbNullString, which Mono's marshalling of a Declare's ByVal String could not pass (NullReferenceException).
    ''' </summary>
    <Fact>
    Public Sub GetFromUserTable_ListsTheTablesOfASchema()
        Dim odbc As New domodbc2.odbcfct
        Dim rows(100, 5) As String
        Dim cols As Short
        Assert.True(odbc.ODBC_Connect("els4db-els4", "dba", "SQL"))
        Dim found As Integer = odbc.GetFromUserTable("quadalin", "TABLE", 100, 5, rows, cols)
        odbc.ODBC_Disconnect()
        Assert.InRange(found, 1, 100)
        Assert.Equal("TABLE_NAME", rows(0, 3))
        Dim names As New List(Of String)
        For i As Integer = 1 To found
            names.Add(rows(i, 3))
        Next
        Assert.Contains("devices", names)
    End Sub

    ''' <summary>
    ''' What GetErrMsg hands out names the ODBC call that failed and its column, as the message
    ''' ODBC_DescribeCol (ODBC_BindCol, ODBC_NumResultCols) builds for it: it got only the select's
    ''' context, the built "SQLDescribeCol(3)" was never shown. A successful SwitchAutoCommit leaves
    ''' no message; it left "UNKNOWN ERROR: 0".
    ''' </summary>
    <Fact>
    Public Sub ErrorMessages_NameTheFailingCallAndNoneAfterSuccess()
        Dim odbc As New domodbc2.odbcfct
        Dim rows(10, 3) As String
        Dim cols As Short
        Dim truncated As Boolean
        Dim s1 As String = "", s2 As String = "", s3 As String = "", s4 As String = "", state As String = ""
        Assert.True(odbc.ODBC_Connect("els4db-els4", "dba", "SQL"))
        Dim found As Integer = odbc.HandleSQLExec(0, "select 1, 2", 10, 3, rows, cols, truncated)
        odbc.GetErrMsg(s1, s2, s3, s4)
        Dim failed As String = s1
        Dim rc As Short = odbc.SwitchAutoCommit(True, state)
        odbc.GetErrMsg(s1, s2, s3, s4)
        odbc.ODBC_Disconnect()
        Assert.Equal(-1, found)
        Assert.EndsWith("SQLDescribeCol(3)", failed)
        Assert.Equal({"0", ""}, {CStr(rc), s3})
    End Sub

End Class
