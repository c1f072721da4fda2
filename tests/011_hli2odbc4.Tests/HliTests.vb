' Runs the HLI commands of 002's WSQLLINE (and 001's database layer) through HLIFCT4 in ODBC mode,
' against the database that scripts/els-db.sh starts (DSN els4db-els4, operator DBA / SQL).
Public Class HliTests

    Private Const DB_START As String = "els4db:els4"

    Private Shared Function Connect(ByVal con As String, ByVal user As String, ByVal pw As String, ByRef ret As Integer) As hli2odbc4.HLIFCT4
        Dim HLI As New hli2odbc4.HLIFCT4
        HLI.Set_ODBC_Mode(True, False, False)
        ret = HLI.wsqlexec("START USING DATABASE " & DB_START & " as " & con & " user """ & user & """ identified by """ & pw & """")
        Return HLI
    End Function

    Private Shared Function LastError(ByVal HLI As hli2odbc4.HLIFCT4, ByRef text As String) As Integer
        Dim buf As String = New String(" "c, 1026)
        LastError = HLI.wsqllasterror(buf, Len(buf) - 2, 0)
        text = Left(buf, InStr(buf & vbNullChar, vbNullChar) - 1)
    End Function

    Private Shared Function GetField(ByVal HLI As hli2odbc4.HLIFCT4, ByVal curs As String, ByVal index As Integer) As String
        Dim coltype As Short
        Dim buf As String = New String(" "c, 514)
        Assert.Equal(0, HLI.wsqlgetfield(curs, index, coltype, buf, Len(buf) - 2))
        Return Left(buf, InStr(buf & vbNullChar, vbNullChar) - 1)
    End Function

    <Fact>
    Public Sub PrepareOpenFetchLoop_ReadsAllRowsThenRowNotFound()
        Dim ret As Integer
        Dim HLI = Connect("T_LOOP", "DBA", "SQL", ret)
        Assert.Equal(0, ret)
        Assert.Equal(0, HLI.wsqlexec("SET CONNECTION T_LOOP"))
        Assert.Equal(0, HLI.wsqlexec("PREPARE S1 FROM select DeviceTyp,Beschreibung from quadalin.Device_Typen where DeviceTyp like '0[4-6]' order by DeviceTyp"))
        Assert.Equal(0, HLI.wsqlexec("DECLARE C1 CURSOR FOR S1"))
        Assert.Equal(0, HLI.wsqlexec("OPEN C1"))
        Dim rows As New List(Of String)
        ret = HLI.wsqlexec("FETCH C1")
        Do While ret = 0
            rows.Add(GetField(HLI, "C1", 0) & "=" & GetField(HLI, "C1", 1))
            ret = HLI.wsqlexec("FETCH C1")
        Loop
        Dim text As String = ""
        Assert.Equal(100, ret)
        Assert.Equal(100, LastError(HLI, text))
        Assert.Equal({"04=Handheld (Vendo 22-88)", "05=Handheld (FGR 100)", "06=Handheld (FGR 115)"}, rows.ToArray())
        Assert.Equal(0, HLI.wsqlexec("CLOSE C1"))
        Assert.Equal(0, HLI.wsqlexec("DROP STATEMENT S1"))
        Assert.Equal(0, HLI.wsqlexec("STOP USING DATABASE T_LOOP"))
    End Sub

    <Fact>
    Public Sub FetchAbsoluteC3_ReadsTheSingleColumnBuffer()
        Dim ret As Integer
        Dim HLI = Connect("T_C3", "DBA", "SQL", ret)
        Assert.Equal(0, ret)
        Assert.Equal(0, HLI.wsqlexec("PREPARE S3 FROM SELECT Kunden_SerienNr FROM quadalin.VELS_Config"))
        Assert.Equal(0, HLI.wsqlexec("DECLARE C3 CURSOR FOR S3"))
        Assert.Equal(0, HLI.wsqlexec("OPEN C3"))
        Assert.Equal(0, HLI.wsqlexec("FETCH ABSOLUTE 1 C3"))
        Assert.Equal("0-0-0", GetField(HLI, "C3", 0))
        Assert.Equal(100, HLI.wsqlexec("FETCH ABSOLUTE 2 C3"))
        HLI.QueryUnload()
    End Sub

    <Fact>
    Public Sub UpdateWithCommit_IsSeenByAnotherConnection()
        Dim ret As Integer
        Dim HLI = Connect("T_UPD", "DBA", "SQL", ret)
        Assert.Equal(0, ret)
        Dim value As String = "x" & Environment.TickCount
        Assert.Equal(0, HLI.wsqlexec("EXECUTE IMMEDIATE update quadalin.ELS_VarConfig set C6='" & value & "'"))
        Assert.Equal(0, HLI.wsqlexec("COMMIT"))
        Dim other = Connect("T_UPD2", "DBA", "SQL", ret)
        Assert.Equal(0, ret)
        Assert.Equal(0, other.wsqlexec("PREPARE S1 FROM select C6 from quadalin.ELS_VarConfig"))
        Assert.Equal(0, other.wsqlexec("DECLARE C1 CURSOR FOR S1"))
        Assert.Equal(0, other.wsqlexec("OPEN C1"))
        Assert.Equal(0, other.wsqlexec("FETCH C1"))
        Assert.Equal(value, GetField(other, "C1", 0))
        ' an update that finds no row is SQLCODE 100
        Assert.Equal(100, HLI.wsqlexec("EXECUTE IMMEDIATE update quadalin.ELS_VarConfig set C6=null where 1=0"))
        Assert.Equal(0, HLI.wsqlexec("EXECUTE IMMEDIATE update quadalin.ELS_VarConfig set C6=null"))
        Assert.Equal(0, HLI.wsqlexec("COMMIT"))
        HLI.QueryUnload()
        other.QueryUnload()
    End Sub

    <Fact>
    Public Sub FailingStatement_ReturnsCodeAndTextThroughLastError()
        Dim ret As Integer
        Dim HLI = Connect("T_ERR", "DBA", "SQL", ret)
        Assert.Equal(0, ret)
        Dim text As String = ""
        Assert.Equal(-141, HLI.wsqlexec("EXECUTE IMMEDIATE delete from quadalin.NoSuchTable"))
        Assert.Equal(-141, LastError(HLI, text))
        Assert.Contains("nosuchtable", text)
        ' the connection goes on after the error (statement-level rollback)
        Assert.Equal(0, HLI.wsqlexec("EXECUTE IMMEDIATE update quadalin.ELS_VarConfig set C6=C6"))
        Assert.Equal(0, HLI.wsqlexec("ROLLBACK"))
        HLI.QueryUnload()
    End Sub

    <Fact>
    Public Sub Login_WrongPasswordIs103_UserNameNotCaseSensitive()
        Dim ret As Integer
        Dim text As String = ""
        Dim HLI = Connect("T_BAD", "DBA", "wrong", ret)
        Assert.Equal(-103, ret)
        Assert.Equal(-103, LastError(HLI, text))
        Dim ok = Connect("T_OK", "dba", "SQL", ret)
        Assert.Equal(0, ret)
        ok.QueryUnload()
    End Sub

    <Fact>
    Public Sub GrantConnect_NewOperatorLogsIn_RevokeConnectLocksOut()
        Dim ret As Integer
        ' as 001's user administration runs it: connected as quadalin (ConnectAsQuadalin), whose
        ' password is empty in this copy
        Dim HLI = Connect("T_ADM", "quadalin", "", ret)
        Assert.Equal(0, ret)
        Assert.Equal(0, HLI.wsqlexec("EXECUTE IMMEDIATE grant connect to ""TESTOP"" identified by ""Pw 1'x"""))
        Assert.Equal(0, HLI.wsqlexec("EXECUTE IMMEDIATE grant select on quadalin.Stamms to ""TESTOP"""))
        Assert.Equal(0, HLI.wsqlexec("COMMIT"))
        Dim op = Connect("T_OP", "TestOp", "Pw 1'x", ret)
        Assert.Equal(0, ret)
        Assert.Equal(0, op.wsqlexec("PREPARE S1 FROM select count(*) from quadalin.Stamms"))
        Assert.Equal(0, op.wsqlexec("DECLARE C1 CURSOR FOR S1"))
        Assert.Equal(0, op.wsqlexec("OPEN C1"))
        op.QueryUnload()
        Assert.Equal(0, HLI.wsqlexec("EXECUTE IMMEDIATE revoke connect from ""TESTOP"""))
        Assert.Equal(0, HLI.wsqlexec("COMMIT"))
        op = Connect("T_OP3", "TestOp", "Pw 1'x", ret)
        Assert.Equal(-103, ret)
        HLI.QueryUnload()
    End Sub
    <Fact>
    Public Sub DuplicateKeyInsert_Is193()
        Dim ret As Integer
        Dim HLI = Connect("T_DUP", "DBA", "SQL", ret)
        Assert.Equal(0, ret)
        Assert.Equal(-193, HLI.wsqlexec("EXECUTE IMMEDIATE insert into quadalin.Mandanten values(0, 'again', now(*), 'DBA')"))
        Assert.Equal(0, HLI.wsqlexec("ROLLBACK"))
        HLI.QueryUnload()
    End Sub

    <Fact>
    Public Sub NowStarAndMinutes_InValuesAndSelectList()
        Dim ret As Integer
        Dim HLI = Connect("T_NOW", "DBA", "SQL", ret)
        Assert.Equal(0, ret)
        Assert.Equal(0, HLI.wsqlexec("EXECUTE IMMEDIATE insert into quadalin.Journal values(null, now(*),'I','now(*) Müller €','DBA',0)"))
        Assert.Equal(0, HLI.wsqlexec("PREPARE S1 FROM select Vorgang, date(Datum) - date(now(*)), minutes(Datum, now(*)) from quadalin.Journal where Vorgang like 'now(*)%'"))
        Assert.Equal(0, HLI.wsqlexec("DECLARE C1 CURSOR FOR S1"))
        Assert.Equal(0, HLI.wsqlexec("OPEN C1"))
        Assert.Equal(0, HLI.wsqlexec("FETCH C1"))
        Assert.Equal("now(*) Müller €", GetField(HLI, "C1", 0))
        Assert.Equal("0", GetField(HLI, "C1", 1))
        Assert.Equal("0", GetField(HLI, "C1", 2))
        Assert.Equal(0, HLI.wsqlexec("ROLLBACK"))
        HLI.QueryUnload()
    End Sub

End Class
