Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Module WSQLLINE

    Public HLI As hli2odbc4.HLIFCT4
    Public DB_ConName As String
    Public SybaseWin32Dir As String
    Public UserConnName As String
    Public FB_DBNAME As String

    Public Const DB_NULL As String = "null"
    Public Const DB_NOW As String = "now(*)"
    Public Const DB_DATENOW As String = "date(now(*))"

    Public Const DB_CONNECTION As String = "LineCon"

    Public Const vbTime As Short = -1

    Public Const WSQL_C1 As Short = 1
    Public Const WSQL_C1_DECL As String = "DECLARE C1 CURSOR FOR S1"
    Public Const WSQL_C1_OPEN As String = "OPEN C1"
    Public Const WSQL_C1_CLOSE As String = "CLOSE C1"
    Public Const WSQL_C1_DROP As String = "DROP STATEMENT S1"

    Public Const WSQL_C2 As Short = 2
    Public Const WSQL_C2_DECL As String = "DECLARE C2 CURSOR FOR S2"
    Public Const WSQL_C2_OPEN As String = "OPEN C2"
    Public Const WSQL_C2_CLOSE As String = "CLOSE C2"
    Public Const WSQL_C2_DROP As String = "DROP STATEMENT S2"

    Public Const WSQL_C3 As Short = 3
    Public Const WSQL_C3_DECL As String = "DECLARE C3 CURSOR FOR S3"
    Public Const WSQL_C3_OPEN As String = "OPEN C3"
    Public Const WSQL_C3_CLOSE As String = "CLOSE C3"
    Public Const WSQL_C3_DROP As String = "DROP STATEMENT S3"

    Public Const MAX_CURSORS As Short = 3

    Public LastPrepare(MAX_CURSORS) As String

    Public Const SQL_servername As String = "SQLservername"
    Public Const SQL_start As String = "SQLstart"

    Public Const SQL_SUCCESS_WITH_INFO As Integer = 1

    Public Const IGNORE_NOTHING As Integer = 0
    Public Const CHECK_ROWNOTFOUND As Integer = 100100
    Public Const CHECK_INFOSUCCESS As Integer = 100101

    Public Const IGNORE_ROWNOTFOUND As Integer = 100
    Public Const IGNORE_INVALID_LOGIN As Integer = -103
    Public Const IGNORE_HASGRANT_PERMISSION As Integer = -120
    Public Const IGNORE_NO_PERMISSION As Integer = -121
    Public Const IGNORE_COLUMN_NOT_FOUND As Integer = -143
    Public Const IGNORE_PRIMARYKEY_ERROR As Integer = -193
    Public Const IGNORE_FOREIGNKEY_ERROR As Integer = -194
    Public Const IGNORE_UNIQUE_ERROR As Integer = -196
    Public Const IGNORE_REFERENZ_ERROR As Integer = -198

    Public Const COMMUNICATION_LINK_FAILURE As Integer = -85
    Public Const NOT_CONNECTED As Integer = -101
    Public Const INVALID_LOGIN As Integer = -103
    Public Const NO_PERMISSION As Integer = -121
    Public Const UNKNOWN_FUNCTION As Integer = -148

    Public LastSqlError As Integer

    Public RowNotFound As Boolean
    Public ELSlineConnected As Boolean
    Public MultiServerOk As Boolean
    Public ValidCheckDisabled As Boolean

    Public USE_ODBC As Boolean
    Public IsFirstDbConnect As Boolean

    Public USE_MSSQL As Boolean
    Public MSSQL_2005 As Boolean
    Public USE_FBSQL As Boolean

    Private cx(MAX_CURSORS) As String
    Private IsFetchCommand As Boolean
    Private IsActionCommand As Boolean
    Private NoPermission As Boolean
    Private StartDatabase As Boolean
    Private UserConnected As Boolean

    Public Function Get_FieldList(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef DbError As Boolean, Optional ByVal IgnoreValueTruncated As Boolean = False) As String

        Dim h As Integer
        Dim k, pos As Integer
        Dim sqlarr(,) As String
        Dim retstring, ord As String
        Dim IgnoreRetDone, dummy As Boolean
        Dim anzFields As Integer

        Get_FieldList = ""

        k = Get_Result(xtable, using1S("count(#)", xfield), xwhere, DbError)
        If DbError Then Exit Function
        If k = 0 Then Exit Function

        pos = InStr(1, LTrim(xfield), "distinct", CompareMethod.Text)
        If pos = 1 Then
            ord = ""
        Else
            ord = "order by " & xfield
        End If
        h = 1
        ReDim sqlarr(k, h)
        If Not ReadXRowsXFields(xtable, xfield, xwhere, ord, h, k, sqlarr, 0, IgnoreRetDone, anzFields, dummy, 0) Then
            DbError = True
            Exit Function
        End If

        retstring = ""
        For pos = 1 To anzFields
            If pos = 1 Then
                retstring = sqlarr(pos, 1)
            Else
                retstring = retstring & "," & sqlarr(pos, 1)
                If Len(retstring) > 500 Then
                    If IgnoreValueTruncated Then Exit For
                End If
            End If
        Next
        Erase sqlarr

        Get_FieldList = retstring
    End Function

    Public Function Get_Fields(ByVal xtable As String, ByVal xfield1 As String, ByVal xfield2 As String, ByVal xfield3 As String, ByVal xwhere As String, ByRef DbError As Boolean) As String

        Dim h, anz, pos As Integer
        Dim sqlarr(,) As String
        Dim retstring As String
        Dim IgnoreRetDone, dummy As Boolean
        Dim anzFields As Integer

        Dim xsel As String

        Get_Fields = ""

        xsel = xfield1 & "," & xfield2
        If xfield3 = "" Then
            anz = 2
        Else
            xsel = xsel & "," & xfield3
            anz = 3
        End If

        h = 1
        ReDim sqlarr(h, anz)
        If Not ReadXRowsXFields(xtable, xsel, xwhere, "", anz, h, sqlarr, IGNORE_ROWNOTFOUND, IgnoreRetDone, anzFields, dummy, 0) Then
            DbError = True
            Exit Function
        End If

        retstring = ""
        For pos = 1 To anzFields
            retstring = retstring & sqlarr(pos, 1) & sqlarr(pos, 2)
            If anz = 3 Then retstring = retstring & sqlarr(pos, 3)
        Next
        Erase sqlarr

        Get_Fields = retstring
    End Function

    Public Function Get_DatabaseName(ByRef DbError As Boolean) As String

        Dim cstring As String
        Dim pos As Integer

        Get_DatabaseName = ""

        MSSQL_2005 = True
        If USE_MSSQL Then
            Dim MSSQL_VERSION As String
            MSSQL_VERSION = Get_Field("", "@@VERSION", "", DbError)
            If DbError Then Exit Function
            pos = InStr(1, MSSQL_VERSION, " 2000 ", CompareMethod.Text)
            If pos > 0 Then
                If pos < 30 Then MSSQL_2005 = False
            End If
        End If

        cstring = Get_Field("", "DB_NAME()", "", DbError)
        Get_DatabaseName = cstring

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

    Public Function Check_SQLSyntax(ByVal xsql As String) As String


        If USE_MSSQL = False And USE_FBSQL = False Then
            Check_SQLSyntax = xsql
        Else
            Dim pos As Integer
            Dim cstring As String

            Check_SQLSyntax = xsql

            pos = InStr(1, Check_SQLSyntax, DB_DATENOW, CompareMethod.Text)
            If pos > 0 Then
                If USE_FBSQL Then
                    Check_SQLSyntax = Replace(Check_SQLSyntax, DB_DATENOW, "current_date", 1, -1, CompareMethod.Text)
                Else
                    Check_SQLSyntax = Replace(Check_SQLSyntax, DB_DATENOW, "convert(varchar(10),current_timestamp,120)", 1, -1, CompareMethod.Text)
                End If
            End If
            pos = InStr(1, Check_SQLSyntax, DB_NOW, CompareMethod.Text)
            If pos > 0 Then
                Check_SQLSyntax = Replace(Check_SQLSyntax, DB_NOW, "current_timestamp", 1, -1, CompareMethod.Text)
            End If

            If USE_FBSQL Then
                cstring = "quadalin."
                pos = InStr(1, Check_SQLSyntax, cstring, CompareMethod.Text)
                If pos > 0 Then
                    Check_SQLSyntax = Replace(Check_SQLSyntax, cstring, "", 1, -1, CompareMethod.Text)
                End If
            End If
        End If
    End Function

    Public Function Get_User_DBAauth(ByVal Username As String) As Boolean

        Dim cstring As String
        Dim got_ora_user, bAdmin As Boolean

        cstring = Get_DatabaseName(got_ora_user)
        If got_ora_user Then Exit Function

        Dim nofb, h, k As Integer
        Dim sqlarr(,) As String
        Dim xfield As String
        Dim rowb As Byte
        Dim where, ord, xtable As String
        Dim IgnoreRetDone, dummy As Boolean

        h = 1
        nofb = 1
        ReDim sqlarr(h, nofb)
        where = "where user_name=" & AddHk(Username)
        ord = ""
        If USE_MSSQL Then
            If MSSQL_2005 Then
                xtable = ""
                xfield = using1S("IS_ROLEMEMBER('db_owner', '#')", Replace(Username, "'", "''"))
                where = ""
            Else
                xtable = "sysusers"
                xfield = "roles"
                where = "where name='" & Replace(Username, "'", "''") & "'"
            End If
        ElseIf USE_FBSQL Then
            xtable = "Users"
            xfield = "Zugriffsrechte"
        Else
            xtable = "sys.sysuserperms"
            xfield = "dbaauth"
        End If

        If Not ReadXRowsXFields(xtable, xfield, where, ord, nofb, h, sqlarr, IGNORE_ROWNOTFOUND, IgnoreRetDone, k, dummy, 0) Then
            Erase sqlarr
            Exit Function
        End If

        If k <> 0 Then
            If USE_MSSQL Then
                If MSSQL_2005 Then
                    bAdmin = (sqlarr(1, 1) = "1")
                Else
                    rowb = valHexStrB(Mid(sqlarr(1, 1), 1, 2))
                    bAdmin = (rowb And 1) = 1
                End If
            ElseIf USE_FBSQL Then
                bAdmin = (sqlarr(1, 1) = StringS(UCase("o"), 60))
            Else
                bAdmin = (sqlarr(1, 1) = "Y")
            End If
        End If


        Erase sqlarr

        Get_User_DBAauth = bAdmin
    End Function

    Public Function ConnectAsUser(ByVal pn As String, ByVal pw As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean

        Dim j As Integer
        Dim cstring, u2 As String
        ConnectAsUser = False

        bediener = UCase(pn)
        If HLI Is Nothing Then
            If Not InitSQL() Then Exit Function
        End If

        StartDatabase = True

        u2 = DB_START
        If USE_FBSQL AndAlso FB_DBNAME <> "" Then
            u2 = DB_START & ";DBNAME=" & FB_DBNAME
        End If

        If USE_MSSQL Or USE_FBSQL Then
            cstring = "START USING DATABASE " & u2 & " as " & UserConnName & " user " & pn & " identified by " & pw
        Else
            cstring = "START USING DATABASE " & u2 & " as " & UserConnName & " user """ & pn & """ identified by """ & pw & """"
        End If

        If Not SendWsqlExec(cstring, j, IgnoreRet, IgnoreRetDone) Then Exit Function
        If IgnoreRetDone Then Exit Function

        cstring = "SET CONNECTION " & UserConnName
        If Not SendWsqlExec(cstring, j, IGNORE_NOTHING, IgnoreRetDone) Then Exit Function

        UserConnected = True
        ConnectAsUser = True

    End Function

    Public Sub DisconnectUser()
        If UserConnected Then
            Dim dummy As Boolean
            Dim k As Integer
            Dim cstring As String
            cstring = "STOP USING DATABASE " & UserConnName
            dummy = SendWsqlExec(cstring, k, IGNORE_NOTHING, dummy)
        End If

        bediener = ""
        HLI = Nothing
        UserConnected = False
    End Sub

    Private Function Create_HLI2ODBC() As Boolean

        On Error GoTo LCH
        Dim cm1, objName As String

        cm1 = "HLIFCT4"
        objName = "hli2odbc4.dll"

        HLI = New hli2odbc4.HLIFCT4
        Create_HLI2ODBC = True

Exit_Changes:
        Exit Function
LCH:
        MsgBoxDbg(using2S(lg(164), cm1, objName) & vbCrLf & "(" & Err.Description & ")", MsgBoxStyle.Exclamation)
        Resume Exit_Changes
    End Function

    Private Function Get_ComputerName() As String
        Dim tstring As String : tstring = New String(Chr(0), 256)
        Dim dlen, r As Integer

        dlen = 256
        r = GetComputerName(tstring, dlen)
        Get_ComputerName = LCase(Remove0(tstring))
    End Function

    Public Sub Read_Lines(ByVal CheckValid As Boolean, ByRef DbError As Boolean)

        Dim h, i, k As Integer
        Dim sqlarr(,) As String
        Dim ord As String
        Dim where, xfield As String
        Dim IgnoreRetDone, dummy As Boolean
        Dim anzFields As Integer

        where = "where LineNr >0"
        xLineCount = Get_Count("quadalin.Lines", where, 1, DbError)
        If DbError Then Exit Sub
        k = MaxI(xLineCount, 1)
        ReDim LineArray(k)

        xfield = "LineNr"
        ord = "order by LineNr"
        h = 1
        ReDim sqlarr(k, h)
        If Not ReadXRowsXFields("quadalin.Lines", xfield, where, ord, h, k, sqlarr, IGNORE_ROWNOTFOUND, IgnoreRetDone, anzFields, dummy, 0) Then
            Erase sqlarr
            DbError = True
            Exit Sub
        End If

        For i = 1 To anzFields
            LineArray(i) = valI(sqlarr(i, 1))
            'Check first (lowest) record
            If i = 1 Then
                If CheckValid Then
                    ValidCheckDisabled = (xLineNr <> LineArray(i))
                End If
            End If
        Next
        Erase sqlarr
    End Sub

    Public Function Get_LineNr(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer

        Dim cstring As String
        Dim where As String

        where = "where DeviceNr=" & DeviceNr
        cstring = Get_Field("quadalin.Devices", "LineNr", where, DbError)
        Get_LineNr = StringToInt(cstring, 0, 0, 0)
    End Function

    Public Function Check_PSrvPortDb() As Boolean

        Dim DbError, result As Boolean
        Dim cstring, where, xfield, xsql As String

        cstring = Get_Field("quadalin.Lines", "LX_I2", "where LineNr=" & xLineNr, DbError)
        If DbError Then Exit Function

        If cstring <> "" Then
            If CStr(PSrvPort) = cstring Then Return True
        End If

        where = "where LineNr=" & xLineNr
        xfield = using2S("LX_I2=# #", CStr(PSrvPort), where)
        xsql = using2S("update # set #", "quadalin.Lines", xfield)
        Check_PSrvPortDb = SQL_ExecUpdateStatement("", "", xsql, 0, result, "", -1, True)
    End Function

    Public Function Check_IPAddr2() As Boolean

        Dim k As Integer
        Dim cstring, ip2DB, ip2Local As String
        Dim DbError As Boolean

        Dim ipf As New IP_FCT

        ip2Local = ""

        ip2DB = Get_Field("quadalin.Lines", "LX_C2", "where LineNr=" & xLineNr, DbError)
        If DbError Then Exit Function

        cstring = Get_ComputerName()

        If ip2DB = "" Then
            ip2Local = ipf.Get_RemoteIP(cstring, 0)
        Else
            For k = 0 To 3
                ip2Local = ipf.Get_RemoteIP(cstring, k)
                If ip2Local = "" Then Exit For
                If ip2Local = ip2DB Then Exit For
                ip2Local = ""
            Next

            If ip2Local = "" Then
                ip2Local = ipf.Get_RemoteIP(cstring, 0)
            Else
                If k > 0 Then
                    xsockTCP(0).LocalHostIP2 = ip2Local
                    xsockUDP.LocalHostIP2 = ip2Local
                End If
            End If
        End If

        If ip2Local = "127.0.0.1" Then ip2Local = ""
        If ip2Local <> "" Then WriteIniString(LINE_Inifile, "Settings", "IPAddress", ip2Local)
        PServIP = ip2Local

        ipf = Nothing

        Check_IPAddr2 = True
    End Function

    Public Function Get_ThisLineNr() As Boolean

        Dim cstring, compname, r As String
        Dim DbError, pfound As Boolean

        MultiServerOk = (SQLCLIENT Or SQLSERVER Or xLineNr > 1 Or xLineCount > 1)

        If Not MultiServerOk Then
            Get_ThisLineNr = True
            Exit Function
        End If

        ' Check PC-Name 
        compname = Get_ComputerName()
        cstring = "quadalin.Lines"
        r = "where PC_Name=" & AddHk(compname) & " and LineNr=" & xLineNr
        pfound = (Get_Count(cstring, r, 0, DbError) = 1)
        If DbError Then Exit Function

        Dim updatepc, pc As String

        If pfound Then
            'OK
            updatepc = compname
        Else
            ' is there a valid PC-Name for the configured LineNr ?
            r = "where LineNr=" & xLineNr
            updatepc = Get_Field(cstring, "PC_Name", r, DbError)
            If DbError Then Exit Function

            If updatepc <> "" Then
                Dim tmp As String
                Dim f As String
                tmp = Format2(AppTitle, CStr(xLineNr))
                f = using2S(lg(168), updatepc, tmp) & vbCrLf & vbCrLf
                f = f & using2S(lg(169), tmp, compname) & ", "
                f = f & using2S(lg(170), "ELS4", CStr(xLineNr))
                MsgBoxDbg(f, MsgBoxStyle.Critical)
                Exit Function
            End If
        End If

        If updatepc <> compname Then
            Dim xx As String
            Dim r2 As Boolean
            xx = "update " & cstring & " set PC_Name=" & AddHk(compname)
            xx = xx & " where LineNr=" & xLineNr
            If Not SQL_ExecUpdateStatement(cstring, "", xx, 0, r2, "", -1, True) Then Exit Function
        End If
        PC_NAME = compname

        Dim nr As Integer

        r = "where LineNr=" & xLineNr
        pc = Get_Field(cstring, "LX_S1", r, DbError)
        If DbError Then Exit Function

        If pc <> CStr(xxCOM(2)) Then
            nr = StringToInt(pc, 0, 0, 9)
            If nr = 0 Or nr = 9 Then nr = 0

            If ComParameterFound = True Or nr = 0 Then
                ' update required /New (ComParameterFound = False = WnMgr-Release )
                Dim xx As String
                Dim r1 As Boolean
                xx = "update " & cstring & " set LX_S1=" & xxCOM(2)
                xx = xx & " where LineNr=" & xLineNr
                If Not SQL_ExecUpdateStatement(cstring, "", xx, 0, r1, "", -1, True) Then Exit Function
            Else
                xxCOM(2) = valI(pc)
                WriteIniString(ELS4_Inifile, "Settings", "DeviceXX_ComPort", CStr(nr))
            End If
        End If

        r = "where LineNr=" & xLineNr
        pc = Get_Field(cstring, "LX_S2", r, DbError)
        If DbError Then Exit Function

        If pc <> "" Then
            If pc <> CStr(xxCOM(3)) Then
                nr = StringToInt(pc, 0, 0, 9)
                If nr = 0 Or nr = 9 Then nr = 0

                If nr = 0 Then
                    ' update required 
                    Dim xx As String
                    Dim r1 As Boolean

                    xx = "update " & cstring & " set LX_S2=" & xxCOM(3)
                    xx = xx & " where LineNr=" & xLineNr
                    If Not SQL_ExecUpdateStatement(cstring, "", xx, 0, r1, "", -1, True) Then Exit Function
                Else
                    xxCOM(3) = valI(pc)
                    WriteIniString(ELS4_Inifile, "Settings", "Mod_ISDN_ComPort", CStr(nr))
                End If
            End If
        End If

        r = "where LineNr=" & xLineNr
        updatepc = Get_Field(cstring, "LX_C1", r, DbError)
        If DbError Then Exit Function
        If StrUnEqual(updatepc, AppDir0) Then
            Dim xx As String
            Dim r1 As Boolean
            xx = "update " & cstring & " set LX_C1=" & AddHk(LCase(AppDir0))
            xx = xx & " where LineNr=" & xLineNr
            If Not SQL_ExecUpdateStatement(cstring, "", xx, 0, r1, "", -1, True) Then Exit Function
        End If

        r = "where LineNr >0"
        updatepc = Get_Field(cstring, "min(LineNr)", r, DbError)
        If DbError Then Exit Function
        ValidCheckDisabled = (updatepc <> CStr(xLineNr))

        Get_ThisLineNr = True
    End Function


    Public Function Get_DB_I8_VERSION(ByRef DbError As Boolean) As Boolean

        Dim OK As Boolean
        Dim k As Integer
        Dim cstring, vers As String
        Dim i8 As Integer

        i8 = valI(Read_VarConfig("I8", DbError))
        If DbError Then Exit Function

        vers = CStr(i8)
        k = Len(vers)

        DB_VERSION = Left(vers, k - 4) & "." & Val(Mid(vers, k - 3, 2)) & "." & Val(Mid(vers, k - 1, 2))

        k = 40100
        OK = (i8 >= k)
        If Not OK Then
            cstring = using1S(lg(161), DB_VERSION) & vbCrLf
            cstring = cstring & using2I(lg(162), My.Application.Info.Version.Minor, 0) & vbCrLf & vbCrLf
            cstring = cstring & lg(163)

            MsgBoxDbg(cstring, MsgBoxStyle.Critical)
            Exit Function
        End If

        Get_DB_I8_VERSION = True
    End Function


    Public Function Write_Journal(ByVal SqlWhat As String, ByVal tbl As String, ByVal journal As String, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean

        Dim jtext, ttext, jtbl, r, f As String

        If MandantNr < 0 Then
            Write_Journal = True
            Exit Function
        End If

        Select Case SqlWhat
            Case "D"
                f = CheckSql(lg(120))
            Case "I"
                f = CheckSql(lg(121))
            Case "O"
                f = CheckSql(lg(151))
            Case "U"
                f = CheckSql(lg(122))
            Case Else
                Exit Function
        End Select

        jtext = f & " (" & CheckSql(tbl) & ") : " & CheckSql(journal)
        If USE_MSSQL Then
            ttext = "current_timestamp,'"
        Else
            ttext = "null, now(*),'"
        End If

        ttext = ttext & SqlWhat & "','"
        ttext = ttext & jtext & "','"
        ttext = ttext & Replace(uid, "'", "''") & "',"
        ttext = ttext & MandantNr

        jtbl = "quadalin.Journal"

        r = using2S("insert into # values(#)", jtbl, ttext)
        Write_Journal = SQL_ExecSqlStatement(r, 0, False, DoCommit)
    End Function

    Public Function CheckAlphaNum(ByVal s As String) As String
        Dim cstring, pc As String
        Dim pos, val_obj As Integer

        cstring = ""
        For pos = 1 To Len(s)
            pc = Mid(s, pos, 1)

            val_obj = Asc(pc)
            'ASCII: 0...9
            If val_obj >= 48 Then
                If val_obj <= 57 Then
                    cstring = cstring & pc
                    GoTo next_pc
                End If
            End If
            'A...Z
            If val_obj >= 65 Then
                If val_obj <= 90 Then
                    cstring = cstring & pc
                    GoTo next_pc
                End If
            End If
            'a...z
            If val_obj >= 97 Then
                If val_obj <= 122 Then
                    cstring = cstring & pc
                End If
            End If

next_pc:
        Next

        CheckAlphaNum = cstring
    End Function


    Public Function CheckSql(ByVal s1 As String) As String
        Dim pos As Integer
        Dim cstring, pc As String

        cstring = Trim(s1)
        For pos = 1 To Len(cstring)
            pc = Mid(cstring, pos, 1)
            If pc = "'" Then
                Mid(cstring, pos, 1) = "´"
            End If
        Next pos

        CheckSql = cstring
    End Function

    Public Sub checkNUM(ByRef z As Integer, ByVal vbType As Integer)
        Select Case vbType
            Case VariantType.Short
                Select Case z
                    Case 8, 48 To 57 : Exit Sub
                    Case Else
                        Beep()
                        z = 0
                End Select
            Case VariantType.Date
                Select Case z
                    Case 8, 46, 48 To 57 : Exit Sub
                    Case Else
                        Beep()
                        z = 0
                End Select
            Case vbTime 'z.B. für die Zeit 15:20
                Select Case z
                    Case 8, 48 To 58 : Exit Sub
                    Case Else
                        Beep()
                        z = 0
                End Select
            Case VariantType.Array
                Select Case z
                    Case 8, 44, 45, 48 To 57 : Exit Sub
                    Case Else
                        Beep()
                        z = 0
                End Select
        End Select
    End Sub
    Public Function XDateGR(ByVal db As String) As String
        Dim s, gr As String
        s = db
        While Len(s) < 10
            s = "0" & s
        End While
        gr = Mid(s, 9, 2) & "." & Mid(s, 6, 2) & "." & Mid(s, 1, 4)
        XDateGR = gr
    End Function

    Public Function XDateDB(ByVal gr As String) As String
        Dim s, db As String
        s = gr
        While Len(s) < 10
            s = "0" & s
        End While
        db = Mid(s, 7, 4) & "-" & Mid(s, 4, 2) & "-" & Mid(s, 1, 2)
        XDateDB = db
    End Function

    Public Function XDtDb(ByVal enclose As Boolean) As String
        Dim h, m, s As String
        s = (Microsoft.VisualBasic.DateString)
        h = Mid$(s, 7, 4) & "-" & Mid$(s, 1, 2) & "-" & Mid$(s, 4, 2)
        m = (Microsoft.VisualBasic.TimeString)
        s = Mid$(m, 1, 2) & ":" & Mid$(m, 4, 2) & ":" & Mid$(m, 7, 2) & ".000"
        If enclose Then
            XDtDb = "'" & h & " " & s & "'"
        Else
            XDtDb = h & " " & s
        End If
    End Function

    Public Function Commit() As Boolean
        Dim r1 As Boolean
        Dim k As Integer
        Dim cstring As String

        CommitRequired = False
        EventTablesLocked = False

        cstring = "COMMIT"
        If Not SendWsqlExec(cstring, k, 0, r1) Then Exit Function

        Commit = True
    End Function

    Private Function BA2S(ByVal b() As Byte) As String
        Dim pos1, pos2, k, z As Integer
        Dim h, h1 As String
        Dim i(15) As Byte

        On Error Resume Next
        pos1 = -1
        For pos2 = 17 To 24
            pos1 = pos1 + 1 : i(pos1) = b(pos2) \ 16
            pos1 = pos1 + 1 : i(pos1) = b(pos2) Mod 16
        Next pos2

        k = b(16) - IGNORE_ROWNOTFOUND

        h = ""
        For pos1 = 0 To 15
            z = b(i(pos1))
            h = h & hex0(z, 2)
        Next pos1

        h1 = ""
        For pos1 = 1 To (k * 2) Step 2
            z = valHexStrB(Mid(h, pos1, 2))
            pos2 = pos1 Mod 8
            Select Case pos2
                Case 0 : z = z - 21
                Case 1 : z = z - 32
                Case 2 : z = z - 16
                Case 3 : z = z - 43
                Case 4 : z = z - 27
                Case 5 : z = z - 17
                Case 6 : z = z - 33
                Case 7 : z = z - 23
            End Select
            h1 = h1 & Chr(z)
        Next pos1
        BA2S = h1
    End Function

    Private Sub GDNP(ByRef pn As String, ByRef pw As String)
        Dim b1() As Byte

        If USE_FBSQL Then
            pn = "ELSDBA"
            ' encoded password bytes
            Dim b2() As Byte = New Byte(24) {}
            b1 = b2
        Else
            pn = "elsline"
            ' encoded password bytes
            Dim b2() As Byte = New Byte(24) {}
            b1 = b2
        End If

        pw = BA2S(b1)
    End Sub

    Public Function ConnectAsELSline(ByVal LineCon As String) As Boolean

        Dim pn, pw, cstring, u2 As String
        Dim dummy As Boolean
        Dim j As Integer

        ConnectAsELSline = False

        OnlineF.AddToText(lg(123), 9, False, False)
        pn = "" : pw = ""
        GDNP(pn, pw)

        bediener = UCase(pn)
        If HLI Is Nothing Then
            If Not InitSQL() Then Exit Function
        End If

        StartDatabase = True

        u2 = DB_START
        If USE_FBSQL Then
            If FB_DBNAME <> "" Then u2 = DB_START & ";DBNAME=" & FB_DBNAME
            bediener = UCase("elsline")
        End If

        If USE_MSSQL Or USE_FBSQL Then
            cstring = "START USING DATABASE " & u2 & " as " & LineCon & " user " & pn & " identified by " & pw
        Else
            cstring = "START USING DATABASE " & u2 & " as " & LineCon & " user """ & pn & """ identified by """ & pw & """"
        End If

        If SendWsqlExec(cstring, j, IGNORE_INVALID_LOGIN, dummy) Then
            If dummy Then
                cstring = lg(124) & vbCrLf
                cstring = cstring & lg(125)
                MsgBox1(cstring, MsgBoxStyle.Exclamation, "")
            Else
                cstring = "SET CONNECTION " & LineCon
                SendWsqlExec(cstring, j, IGNORE_NOTHING, dummy)
                ELSlineConnected = True
                ConnectAsELSline = True
            End If
        End If
    End Function


    Public Function DateTimeToDB() As String
        Dim h, m As String
        h = (Microsoft.VisualBasic.DateString)
        m = (Microsoft.VisualBasic.TimeString)
        DateTimeToDB = Mid$(h, 7, 4) & "-" & Mid$(h, 1, 2) & "-" & Mid$(h, 4, 2) & " " & m
    End Function

    Public Function DateDbToGr(ByVal d As String) As String
        Dim r As String
        'DB : 2005-12-31 -> GR: 31.12.2005
        If Len(d) = 10 Then
            r = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4)
        Else
            r = d
        End If
        DateDbToGr = r
    End Function

    Public Function DateTimeDbToGr(ByVal d As String, Optional ByVal IncludeSeconds As Boolean = False) As String
        Dim r, s As String

        If Len(d) < 19 Then
            DateTimeDbToGr = d
        Else
            If IncludeSeconds Then
                s = Mid(d, 12, 8)
            Else
                s = Mid(d, 12, 5)
            End If

            r = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & s
            DateTimeDbToGr = r
        End If
    End Function

    Public Function DateTimeDbToGrSS(ByVal d As String) As String
        Dim r As String

        If Len(d) < 19 Then
            DateTimeDbToGrSS = d
        Else
            r = Mid(d, 9, 2) & "." & Mid(d, 6, 2) & "." & Mid(d, 1, 4) & " " & Mid(d, 12, 8)
            DateTimeDbToGrSS = r
        End If
    End Function

    Public Function DateTimeDbToSort(ByVal d As String) As String
        'DB : 2005-12-31 23:59:59.000' -> Sort: 2005-12-31 23:59
        If Len(d) < 19 Then
            DateTimeDbToSort = d
        Else
            DateTimeDbToSort = Mid(d, 1, 16)
        End If
    End Function

    'Durchgeführt bei Intialisierung und bei Fehler in SendWsqlExec: Disconnect : EXIT (mit Commit)
    Private DisconnectELSlineActive As Boolean
    Public Sub DisconnectELSline(ByVal LineCon As String)
        Dim r1 As Boolean
        Dim k As Integer
        Dim cstring As String

        If DisconnectELSlineActive Then Exit Sub
        DisconnectELSlineActive = True

        ' STOP SQL - Connection
        'ELS 4.0  Connection zu quadalin Datenbank wird getrennt ...
        If ELSlineConnected Then
            OnlineF.AddToText(lg(126), 9, False, False)
            Set_TuerStat(0, DB_NULL, True)
            cstring = "STOP USING DATABASE " & LineCon
            SendWsqlExec(cstring, k, IGNORE_NOTHING, r1)
        End If

        HLI = Nothing
        ELSlineConnected = False

        DisconnectELSlineActive = False
    End Sub

    Public Function EncloseOrNull(ByVal s1 As String) As String
        Dim s As String

        s = Trim(s1)
        If s = "" Then
            EncloseOrNull = DB_NULL
        Else
            EncloseOrNull = AddHk(s)
        End If
    End Function

    Public Function Read_BinData(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef dest As String, ByVal datalen As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        Dim k As Integer
        Dim cstring As String
        Dim rval, r1 As Boolean

        If USE_FBSQL Then xtable = Remove_QuadaLin(xtable)

        cstring = using2S("PREPARE S3 FROM SELECT # FROM #", xfield, xtable)
        If xwhere <> "" Then cstring = cstring & " " & xwhere
        If Not SendWsqlExec(cstring, k, WSQL_C3, IgnoreRetDone) Then Exit Function

        If Not SendWsqlExec(WSQL_C3_DECL, k, IGNORE_NOTHING, IgnoreRetDone) Then Exit Function
        If Not SendWsqlExec(WSQL_C3_OPEN, k, IGNORE_NOTHING, IgnoreRetDone, cstring) Then Exit Function

        If (BinFetchSqlDb(dest, WSQL_C3, datalen, IgnoreRet, IgnoreRetDone)) Then
            rval = True
        Else
            dest = ""
            rval = IgnoreRetDone
        End If

        SendWsqlExec(WSQL_C3_CLOSE, k, IGNORE_NOTHING, r1)
        SendWsqlExec(WSQL_C3_DROP, k, IGNORE_NOTHING, r1)

        Read_BinData = rval
    End Function

    Public Function BinFetchSqlDb(ByRef dest As String, ByVal c As Integer, ByVal datalen As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean

        Dim y As Integer
        Dim errtext, cstring As String
        Dim coltype As Short
        Dim retval As Boolean

        Static SqlErrorMsg1 As New VB6.FixedLengthString(8194)
        Static SqlErrorMsg2 As New VB6.FixedLengthString(1026)

        RowNotFound = False

        cstring = using1S("FETCH ABSOLUTE 1 #", cx(c))
        IsFetchCommand = True
        retval = SendWsqlExec(cstring, y, IgnoreRet, IgnoreRetDone)
        IsFetchCommand = False
        If Not retval Then Exit Function

        If y <> 0 Then
            If y = IGNORE_ROWNOTFOUND Then
                RowNotFound = True
                SqlErrorMsg2.Value = " "
                y = HLI.wsqllasterror(SqlErrorMsg2.Value, Len(SqlErrorMsg2.Value) - 2, 0)
                If Not IgnoreRet = IGNORE_ROWNOTFOUND Then
                    errtext = LastPrepare(c) & vbCrLf & cstring & vbCrLf & vbCrLf

                    errtext = errtext & using2S("SQL Error # : #", CStr(y), Remove0(SqlErrorMsg2.Value))
                    MsgBox1(errtext, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "SQL-FETCH")
                End If
            Else
                SqlErrorMsg2.Value = " "
                y = HLI.wsqllasterror(SqlErrorMsg2.Value, Len(SqlErrorMsg2.Value) - 2, 0)
                errtext = cstring & vbCrLf & vbCrLf
                errtext = errtext & using2S("SQL Error # : #", CStr(y), Remove0(SqlErrorMsg2.Value))
                MsgBox1(errtext, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "SQL-FETCH")
            End If

        Else
            ' *** get binary data ***
            y = HLI.wsqlgetfield(cx(c), 0, coltype, SqlErrorMsg1.Value, datalen + 2)
            If y <> 0 Then
                SqlErrorMsg2.Value = " "
                y = HLI.wsqllasterror(SqlErrorMsg2.Value, Len(SqlErrorMsg2.Value) - 2, 0)
                errtext = "WSqlGetField()" & vbCrLf & vbCrLf
                errtext = errtext & using2S("SQL Error # : #", CStr(y), Remove0(SqlErrorMsg2.Value))
                MsgBox1(errtext, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "SQL-GETFIELD")
            Else
                dest = Mid(SqlErrorMsg1.Value, 1, datalen)
                BinFetchSqlDb = True
            End If
        End If
    End Function

    Public Function FetchSqlDb(ByVal LfdNr As Integer, ByVal anz As Integer, ByRef record() As String, ByVal c As Integer, _
                                                        ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        Dim k As Integer
        Dim i, y As Integer
        Dim cstring, msg2 As String
        Dim coltype As Short
        Dim retval As Boolean

        Static szQueryErrors As New VB6.FixedLengthString(1026)
        Static SqlErrorMsg As New VB6.FixedLengthString(514)

        RowNotFound = False

        cstring = "FETCH " & cx(c)
        IsFetchCommand = True

        retval = SendWsqlExec(cstring, k, IgnoreRet, IgnoreRetDone)
        IsFetchCommand = False
        If retval = False Then Exit Function

        If k <> 0 Then
            If k = IGNORE_ROWNOTFOUND Then
                RowNotFound = True
                szQueryErrors.Value = " "
                k = HLI.wsqllasterror(szQueryErrors.Value, Len(szQueryErrors.Value) - 2, 0)
                If Not IgnoreRet = IGNORE_ROWNOTFOUND Then
                    msg2 = LastPrepare(c) & vbCrLf & cstring & vbCrLf
                    msg2 = msg2 & using2S("SQL Error # : #", CStr(k), Remove0(szQueryErrors.Value))
                    MsgBox1(msg2, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "SQL-FETCH")
                End If
            Else
                szQueryErrors.Value = " "
                k = HLI.wsqllasterror(szQueryErrors.Value, Len(szQueryErrors.Value) - 2, 0)

                msg2 = cstring & vbCrLf
                msg2 = msg2 & using2S("SQL Error # : #", CStr(k), Remove0(szQueryErrors.Value))

                MsgBox1(msg2, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "SQL-FETCH")
            End If

            Exit Function
        End If

        ' *** get datas ***
        For i = 1 To anz
            SqlErrorMsg.Value = " "
            y = HLI.wsqlgetfield(cx(c), i - 1, coltype, SqlErrorMsg.Value, Len(SqlErrorMsg.Value) - 2)
            If y <> 0 Then
                szQueryErrors.Value = " "
                k = HLI.wsqllasterror(szQueryErrors.Value, Len(szQueryErrors.Value) - 2, 0)

                msg2 = "WSqlGetField()" & vbCrLf
                msg2 = msg2 & using2S("SQL Error # : #", CStr(k), Remove0(szQueryErrors.Value))

                MsgBox1(msg2, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "SQL-GETFIELD")
                Exit Function
            End If
            record(i) = Remove0(SqlErrorMsg.Value)
        Next

        FetchSqlDb = True
    End Function

    Public Function Remove_QuadaLin(ByVal s As String) As String
        Dim hk As Integer
        Dim res As String

        res = s

        hk = InStr(1, s, "quadalin.", CompareMethod.Text)
        If hk > 0 Then
            If hk = 1 Then
                res = Mid(s, 11)
            Else
                res = Mid(s, 1, hk - 1) & Mid(s, hk + 10)
            End If
        End If

        Remove_QuadaLin = res
    End Function

    Public Function Remove0(ByVal cstring As String) As String
        Dim k As Integer
        k = InStr(1, cstring, Chr(0), CompareMethod.Text)
        If k > 0 Then
            If k > 1 Then
                Return Mid(cstring, 1, k - 1)
            End If
        Else
            Return RTrim(cstring)
        End If
        Return ""
    End Function

    Public Sub Rollback()
        Dim r1 As Boolean
        Dim k As Integer
        Dim cstring As String

        CommitRequired = False
        EventTablesLocked = False

        cstring = "ROLLBACK"
        SendWsqlExec(cstring, k, IGNORE_NOTHING, r1)
    End Sub

    Public Function SendWsqlExec(ByVal cmd As String, ByRef ret As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, Optional ByVal xsql As String = "") As Boolean

        Dim i As Integer
        Dim k As Boolean
        Dim twsqlTxt, errBuf, errBuf2, cstring As String
        Dim SqlErrorMsg As New VB6.FixedLengthString(1026)

        If HLI Is Nothing Then Exit Function

        If StartDatabase Then
            k = True
            StartDatabase = False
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
        If ret = 0 Then
            SendWsqlExec = True : Exit Function
        End If

        If (USE_MSSQL Or USE_FBSQL) AndAlso ret <> IgnoreRet Then
            If ret = IGNORE_PRIMARYKEY_ERROR Then
                Select Case IgnoreRet
                    Case IGNORE_REFERENZ_ERROR, IGNORE_UNIQUE_ERROR, IGNORE_FOREIGNKEY_ERROR
                        IgnoreRet = IGNORE_PRIMARYKEY_ERROR
                End Select
            End If
        End If

        If ret = IgnoreRet Then
            If Not IsFetchCommand Then
                SqlErrorMsg.Value = " "
                i = HLI.wsqllasterror(SqlErrorMsg.Value, Len(SqlErrorMsg.Value) - 2, 0)
            End If
            IgnoreRetDone = True
            SendWsqlExec = True
            Exit Function

        ElseIf ret = IGNORE_PRIMARYKEY_ERROR AndAlso IgnoreRet = IGNORE_FOREIGNKEY_ERROR Then

            SqlErrorMsg.Value = " "
            i = HLI.wsqllasterror(SqlErrorMsg.Value, Len(SqlErrorMsg.Value) - 2, 0)

            IgnoreRetDone = True
            SendWsqlExec = True
            Exit Function
        ElseIf ret = IGNORE_ROWNOTFOUND AndAlso IsFetchCommand Then
            SendWsqlExec = True
            Exit Function
        End If

        SqlErrorMsg.Value = " "
        ret = HLI.wsqllasterror(SqlErrorMsg.Value, Len(SqlErrorMsg.Value) - 2, 0)
        errBuf = using2S("SQL Error # : #", CStr(ret), Remove0(SqlErrorMsg.Value))
        If USE_ODBC Then
            errBuf = Replace(errBuf, vbCrLf, " - ", 1, -1, CompareMethod.Text)
            errBuf = Replace(errBuf, vbLf, " - ", 1, -1, CompareMethod.Text)
            errBuf = Replace(errBuf, " -  - ", " - ", 1, -1, CompareMethod.Text)
        End If

        Select Case ret
            Case NOT_CONNECTED, COMMUNICATION_LINK_FAILURE
                If DoAreaConfig Then
                    cstring = "SQL-EXEC : " & cmd & vbCrLf & errBuf & vbCrLf & vbCrLf
                    cstring = cstring & using1S(lg(127), DB_START)
                    MsgBox(cstring, MsgBoxStyle.Critical)
                    HLI = Nothing
                    End
                End If

                Beep()
                OnlineF.AddToText("SQL-EXEC : " & cmd, 4, False, False)
                OnlineF.AddToText(vbTab & errBuf, 12, False, False)

                twsqlTxt = using1S(lg(127), DB_START)
                OnlineF.AddToText(vbTab & twsqlTxt, 12, False, False)
                ELSlineConnected = False
                CommitRequired = False
                EventTablesLocked = False
                HLI = Nothing
            Case INVALID_LOGIN
                Beep()
                If DoAreaConfig Then
                    twsqlTxt = lg(129) & vbCrLf
                    twsqlTxt = twsqlTxt & lg(130)
                    MsgBox(twsqlTxt, MsgBoxStyle.Exclamation)
                Else
                    twsqlTxt = lg(129) & " "
                    twsqlTxt = twsqlTxt & lg(130)
                    OnlineF.AddToText("SQL-EXEC : " & twsqlTxt, 12, False, False)
                    CancelProgram = True
                End If
            Case NO_PERMISSION
                If IsActionCommand Then
                    NoPermission = True
                    CancelProgram = True
                Else
                    Beep()
                    If DoAreaConfig Then
                        twsqlTxt = "SQL-EXEC : " & cmd & vbCrLf & errBuf
                        MsgBox(twsqlTxt, MsgBoxStyle.Exclamation)
                    Else
                        OnlineF.AddToText("SQL-EXEC : " & cmd, 4, False, False)
                        OnlineF.AddToText(vbTab & errBuf, 12, False, False)

                        DisconnectELSline(DB_ConName)
                    End If
                End If
            Case Else
                ' *** at this point the ELS line is configured ?
                If k Then
                    If (USE_MSSQL And LastSqlError = SQL_SUCCESS_WITH_INFO) Then
                        SendWsqlExec = True
                        Exit Function
                    End If

                    If DoAreaConfig Then
                        twsqlTxt = errBuf & vbCrLf
                        twsqlTxt = twsqlTxt & using2S(lg(131), DB_START, LCase(bediener))
                        MsgBox(twsqlTxt, MsgBoxStyle.Exclamation)
                    Else
                        twsqlTxt = using2S(lg(131), DB_START, LCase(bediener))
                        OnlineF.AddToText("SQL-EXEC : " & errBuf, 4, False, False)
                        OnlineF.AddToText(vbTab & twsqlTxt, 12, False, False)

                        cstring = "SQL-EXEC : " & errBuf & vbCrLf & twsqlTxt

                        If IsFirstDbConnect Then
                            MsgBoxDbg(cstring, MsgBoxStyle.Critical) ' Falsche DB - Instanz / Felhibas adatbázis példány / Wrong DB - Instance
                        Else
                            Beep()
                            WriteDebugFile(cstring)
                        End If
                    End If
                Else

                    If (USE_MSSQL And LastSqlError = SQL_SUCCESS_WITH_INFO And IgnoreRet = CHECK_INFOSUCCESS) Then

                        'execution with success
                        If DebugOn Then
                            OnlineF.AddToText("SQL-EXEC : " & cmd, 5, False, False)
                            OnlineF.AddToText(vbTab & errBuf, 5, False, False)
                        End If

                        SendWsqlExec = True
                        Exit Function
                    End If

                    If USE_FBSQL AndAlso LastSqlError = SQL_SUCCESS_WITH_INFO AndAlso IgnoreRet = IGNORE_ROWNOTFOUND AndAlso ret = IGNORE_ROWNOTFOUND Then
                        SendWsqlExec = True
                        Exit Function
                    End If

                    If DoAreaConfig Then
                        errBuf2 = "SQL-EXEC : " & cmd & vbCrLf & errBuf
                        MsgBox(errBuf2, MsgBoxStyle.Exclamation)
                    Else
                        OnlineF.AddToText("SQL-EXEC : " & Format2(cmd, xsql), 4, False, False)
                        OnlineF.AddToText(vbTab & errBuf, 12, False, False)
                        Beep()
                        DisconnectELSline(DB_ConName)
                    End If
                End If
        End Select
    End Function

    Public Function SQL_ExecDeleteStatement(ByVal tbl As String, ByVal journal As String, ByVal xsql As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean

        Dim DbError, retval As Boolean
        Dim c, k, i As Integer

        If USE_MSSQL Or USE_FBSQL Then
            xsql = Check_SQLSyntax(xsql)
        End If

        If IgnoreRet = CHECK_ROWNOTFOUND Then
            Dim cwhere, cfrom As String
            Dim z As String

            cfrom = ""
            cwhere = ""
            For i = 13 To Len(xsql)
                z = Mid(xsql, i, 1)
                If z = " " Then
                    cwhere = Mid(xsql, i + 1)
                    Exit For
                Else
                    cfrom = cfrom & z
                End If
            Next

            c = Get_Count(cfrom, cwhere, 0, DbError)
            If DbError Then Exit Function
            If c = 0 Then
                IgnoreRetDone = True
                SQL_ExecDeleteStatement = True
                Exit Function
            End If

            IgnoreRet = IGNORE_ROWNOTFOUND
        End If

        If USE_FBSQL Then
            If InStr(1, xsql, "Parameter", CompareMethod.Text) > 0 Then
                If InStr(1, xsql, """Parameter""", CompareMethod.Text) = 0 Then
                    xsql = Replace(xsql, "Parameter", """Parameter""", 1, -1, CompareMethod.Text)
                End If
            End If
        End If

        IsActionCommand = True
        retval = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, k, IgnoreRet, IgnoreRetDone)
        IsActionCommand = False
        If retval = False Then
            If NoPermission Then
                MsgBox1(using1S(lg(132), tbl), MsgBoxStyle.Exclamation, "")
            End If
            Exit Function
        End If

        If IgnoreRetDone = False Then
            Write_Journal("D", tbl, journal, uid, MandantNr, DoCommit)
            If DoCommit Then
                If Commit() = False Then
                    Rollback()
                    Exit Function
                End If
            Else
                CommitRequired = True
            End If
        End If

        SQL_ExecDeleteStatement = True
    End Function

    Public Function SQL_ExecInsertStatement(ByVal tbl As String, ByVal journal As String, ByVal xsql As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean

        Dim retval As Boolean
        Dim i As Integer

        If USE_MSSQL Or USE_FBSQL Then
            xsql = Check_SQLSyntax(xsql)
        End If

        IsActionCommand = True
        retval = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, i, IgnoreRet, IgnoreRetDone)
        IsActionCommand = False
        If retval = False Then
            If NoPermission Then
                MsgBox1(using1S(lg(133), tbl), MsgBoxStyle.Exclamation, "")
            End If
            Exit Function
        End If

        If IgnoreRetDone = False Then
            Write_Journal("I", tbl, journal, uid, MandantNr, DoCommit)
            If DoCommit Then
                If Commit() = False Then
                    Rollback()
                    Exit Function
                End If
            Else
                CommitRequired = True
            End If
        End If

        SQL_ExecInsertStatement = True
    End Function

    Public Function SQL_ExecUpdateStatement(ByVal tbl As String, ByVal journal As String, ByVal xsql As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean

        Dim c, k, pos As Integer
        Dim cwhere, cfrom As String
        Dim z As String
        Dim DbError, retval As Boolean

        If USE_MSSQL Or USE_FBSQL Then
            xsql = Check_SQLSyntax(xsql)
        End If

        If IgnoreRet = CHECK_ROWNOTFOUND Then
            cfrom = ""
            cwhere = ""
            For pos = 8 To Len(xsql)
                z = Mid(xsql, pos, 1)
                If z = " " Then
                    z = LCase(xsql)
                    k = InStr(pos, z, " where ", CompareMethod.Text)

                    If k > pos Then cwhere = Mid(xsql, k + 1)
                    Exit For
                Else
                    cfrom = cfrom & z
                End If
            Next

            c = Get_Count(cfrom, cwhere, 0, DbError)
            If DbError Then Exit Function
            If c = 0 Then
                IgnoreRetDone = True
                SQL_ExecUpdateStatement = True
                Exit Function
            End If

            IgnoreRet = IGNORE_ROWNOTFOUND
        End If

        IsActionCommand = True
        retval = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, k, IgnoreRet, IgnoreRetDone)
        IsActionCommand = False
        If retval = False Then
            If NoPermission Then
                MsgBox1(using1S(lg(134), tbl), MsgBoxStyle.Exclamation, "")
            End If
            Exit Function
        End If

        If IgnoreRetDone = False Then
            Write_Journal("U", tbl, journal, uid, MandantNr, DoCommit)
            If DoCommit Then
                If Commit() = False Then
                    Rollback()
                    Exit Function
                End If
            Else
                CommitRequired = True
            End If
        End If

        SQL_ExecUpdateStatement = True
    End Function

    Public Function SQL_ExecSqlStatement(ByVal xsql As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean) As Boolean
        Dim retval As Boolean
        Dim i As Integer

        If USE_MSSQL Or USE_FBSQL Then
            xsql = Check_SQLSyntax(xsql)
        End If

        IsActionCommand = True
        retval = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, i, IgnoreRet, IgnoreRetDone)
        IsActionCommand = False
        If retval = False Then
            If NoPermission Then
                MsgBox1(using1S(lg(135), xsql), MsgBoxStyle.Exclamation, "")
            End If
            Exit Function
        End If

        If IgnoreRetDone = False Then
            If DoCommit Then
                If Commit() = False Then
                    Rollback()
                    Exit Function
                End If
            Else
                CommitRequired = True
            End If
        End If

        SQL_ExecSqlStatement = True
    End Function

    Public Function InitSQL() As Boolean

        Dim i As Integer

        For i = 1 To MAX_CURSORS
            cx(i) = using1I("C#", i)
        Next

        If Not Create_HLI2ODBC() Then Exit Function

        HLI.Set_ODBC_Mode(USE_ODBC, USE_MSSQL, USE_FBSQL)

        InitSQL = True
    End Function

    Public Function SelectFbServerName(ByVal FbDbName As String) As String
        Dim p1, p2 As Integer

        If Not USE_FBSQL Then Return ""

        p1 = InStr(1, FbDbName, ":", CompareMethod.Text)
        p2 = InStr(1, FbDbName, ":\", CompareMethod.Text)
        If p1 < p2 AndAlso p1 > 1 Then
            Return Mid(FbDbName, 1, p1 - 1) 'ServerName
        End If
        Return "" 'FileDb
    End Function

End Module
