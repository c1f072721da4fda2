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

    <Fact>
    Public Sub Read_TextWithUmlaut_DecodesTheDriversUtf8()
        Dim odbc As New domodbc2.odbcfct
        Dim rows(1, 2) As String
        Dim cols As Short
        Dim truncated As Boolean
        Assert.True(odbc.ODBC_Connect("els4db-els4", "dba", "SQL"))
        Dim found As Integer = odbc.HandleSQLExec(0, "select 'QF Tür', char_length('QF Tür')", 1, 2, rows, cols, truncated)
        odbc.ODBC_Disconnect()
        Assert.Equal(1, found)
        Assert.Equal({"QF Tür", "6"}, {rows(1, 1), rows(1, 2)})
    End Sub

End Class
