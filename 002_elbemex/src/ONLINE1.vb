' Holds the global state and shared helpers for one numbered line process that polls access
' devices and works through a database command queue. MainInit must run first. It reads the
' command line and the two ini files, loads the text table lg, checks that no other copy is
' running, loads the OEM table, sets up the global atoms and starts the database engine.
' Get_ELS_Config then checks the licence serial and turns the OPTIONEN bits into the edition and
' device flags. Each call to DoMainLoop does a slice of periodic work and polls the next device in
' turn. Most database reads go through ReadXRowsXFields, which uses the fixed statement name S1
' and cursor name C1, and the timers all use a tick masked to 30 bits.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Module ONLINE1
    ''' <summary>
    ''' Created by Create_DalbeVio and stays Nothing if that call fails.
    ''' </summary>
    Public dalbevio As dalvobex.dalbevio
    ''' <summary>
    ''' DoMainLoop closes this port on a 60-second tick when no device reports an online status of 1
    ''' or -1.
    ''' </summary>
    Public xcomm1 As skwcomm4.xcomm
    Public xxCOM(3) As Integer
    Public LineArray() As Integer
    Public komgehRec As CONFIG.KomGehRecType

    Public Const MAX_SZ As Integer = 326
    ''' <summary>
    ''' Numbered language texts. MainInit loads elbemex.lg into this table with MAX_SZ as the size,
    ''' and messages, table names and weekday names are read from it by index.
    ''' </summary>
    Public lg(MAX_SZ) As String
    ''' <summary>
    ''' Weekday texts with a trailing dot. Index 0 to 6 is filled from lg(28) to lg(34) in MainInit.
    ''' </summary>
    Public wtag(6) As String
    Public DB_SERV, DB_START As String
    Public TBL_LESER As String
    Public TBL_STAMMSATZ, TBL_ZUTRITTSRECHT As String
    Public TBL_AUFENTHALT, TBL_EREIGNIS, TBL_EREIGNISINFO As String
    Public TBL_ONLINE_CMD, TBL_HANDHELD_CMD, TBL_HANDHELD_STAMM, TBL_GRUPPENZUORDNUNG, TBL_KOMMANDO, TBL_ONLINESTAT As String
    Public MASTER_CARD, VALID_CHECK, VALID_LESER As String
    Public karte, leser As String

    Public AppDir0, AppDir, AppTitle, AppHelpFile, bediener As String
    Public OnlineLogFile As String
    Public ELS4_Inifile, LINE_Inifile As String
    Public OnlineLogXFile As String
    Public CaptLineExefile As String
    Public OBJECT_ID6, PC_NAME As String
    Public TYP_UM_RDR1, TYP_UM_RDR2, TYP_UM_RDR3, TYP_UM_RDR4 As String
    Public KUNDEN_SERIENNR As String
    Public KUNDEN_NAME As String
    ''' <summary>
    ''' Filled from the config view by Get_ELS_Config. MAX_LESER is the stored device count plus 25.
    ''' </summary>
    Public MAX_PERSON, MAX_USER, MAX_MANDANT, MAX_LESER, OPTIONEN As Integer
    Public ANLAGEN_NR As Integer
    Public DB_VERSION As String
    ''' <summary>
    ''' Set from the OPTIONEN bit mask in Get_ELS_Config. KOMGEH is true for bit 4 or bit 8, and
    ''' ELS_ZA_KOMGEH only when both are set.
    ''' </summary>
    Public AUSSENSTELLEN, USE_AREA_ZUO, KOMGEH, EXTERN_KOMGEH As Boolean, ELS_ZA_KOMGEH, SQLCLIENT, SQLSERVER As Boolean
    Public MANDANTEN_VERSION, MANDANTEN_SELECT, DEMO_VERSION, ELS_VERSION, OEM_VERSION, BUT_VERSION, ACM_VERSION, PRO_VERSION As Boolean
    Public PRO_TRSMODE_INDIZIERT, PRO_TRSMODE_INTELLIGENT, FENVOLIO_VERSION As Boolean
    Public XXX_ELS_DEVICES, XXX_V10_DEVICES, XXX_OEM_DEVICES, XXX_BUT_DEVICES, XXX_KDS_DEVICES, XXX_PTG_DEVICES, PTG_AVAILABLE As Boolean
    Public XXX_PRO_DEISTER, XXX_ACM_DEVICES, XXX_PRO_DEVICES As Boolean
    ''' <summary>
    ''' Bit 1 comes from option 2048 and bit 2 from option 4096, and only in the 8192 edition.
    ''' </summary>
    Public PRO_TRSCONFIG As Byte
    Public WINDOWS_8 As Boolean
    Public hForeGroundWindow As Integer
    Public SendAliveAll As Boolean
    Public SendAliveNone As Boolean
    Public FirstPSrvStartDone As Boolean
    Public NetworkAvailable As Boolean
    Public NetworkStateChanged As Boolean

    Public IsRuntimeEngine As Boolean
    Public DebugOn As Boolean
    ''' <summary>
    ''' Tick flags that are raised outside this module. They are cleared by their consumers:
    ''' Counter60xxx and Counter60 by DoMainLoop, Counter1 by FindOnlineCmdAtom, and Counter5 when
    ''' the command queue is found empty.
    ''' </summary>
    Public Counter1, Counter5, Counter60, Counter60xxx, Counter60kds As Boolean
    Public SendDateTime As Boolean
    Public EventsDeletedDate As Integer
    Public CheckAutoDial, CheckAppendZLog As Boolean
    ''' <summary>
    ''' DoMainLoop sets this to 0 at the start of every call. It sets it to 10 after a full device
    ''' round in which no TCP event atom, online command or message was pending.
    ''' </summary>
    Public SuspendTimer1 As Integer
    Public CancelProgram As Boolean
    Public xLG_PG As Integer
    Public xLG_DB As Integer
    Public Do_Dbstop, EventDeleteDone As Boolean
    Public xWAIT_Server As Integer
    Public LowHighDoAll As Boolean
    Public CommitRequired As Boolean
    ''' <summary>
    ''' After MainInit, xLineNr is between 1 and 32, taken from /LINE:, then from the ini file, then
    ''' defaulting to 1.
    ''' </summary>
    Public xLineNr, xLineCount As Integer
    Public WaitingForRD As Boolean
    Public ComParameterFound As Boolean
    Public PSrvPort As Integer
    Public CheckMsgDone As Boolean
    Public TagesWechselKds As Boolean
    Public CheckTheklaAlive As Boolean
    Public MASTERCARD_DELETE_1_OK, MASTERCARD_DELETE_ALL_OK, MASTERCARD_INSERT_OK As Boolean
    Public OBJECT_PWD As Integer
    Public SQLANY1X As Integer
    Public DisableLogFile As Boolean
    Public SystemStart As Boolean
    Public ButIdProgOk As Boolean
    Public DesktopOk As Boolean
    Public DoAreaConfig As Boolean
    Public NoMoreEventsAvailable As Boolean
    Public DisableNextCounter5 As Boolean

    ''' <summary>
    ''' Search state shared by FindWindowByEnum and its callback EnumWindowsProc. Because it lives
    ''' at module level, only one window search can run at a time.
    ''' </summary>
    Private WindowCaption As String
    Private WindowHWnd As Integer
    ''' <summary>
    ''' OnlineCmdAtomX is the null-terminated global atom name for this line, set by
    ''' InitOnlineCmdAtom. OnlineCmdAtomI caches the atom handle, and 0 means the atom was not
    ''' found.
    ''' </summary>
    Private OnlineCmdAtomX As String
    Private OnlineCmdAtomI As Short

    ''' <summary>
    ''' Every DoEvents call made in this module resolves here. Passing True adds a 1 ms sleep so
    ''' that busy-wait loops such as pause and Check_OnlineCmd give up the CPU between message
    ''' pumps.
    ''' </summary>
    Public Sub DoEvents(Optional ByVal DoSleep1 As Boolean = False)
        If (DoSleep1) Then
            System.Threading.Thread.Sleep(1)
        End If
        System.Windows.Forms.Application.DoEvents()
        My.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Writes nothing unless DebugOn is set. When the log write fails, the message returned by
    ''' WriteLineLogFile is shown.
    ''' </summary>
    Public Sub WriteLogfile(ByVal DebugMsg As String)
        Dim retMsg As String = ""
        Dim Ok As Boolean
        If Not DebugOn Then Exit Sub
        Ok = WriteLineLogFile(DebugMsg & vbCrLf, retMsg, True)
        If Not Ok Then
            MsgBox(retMsg, MsgBoxStyle.Exclamation)
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Formats a signed minute count as hours and minutes, with minutes padded to two digits. For
    ''' example, -135 becomes "-2h:15m" and 65 becomes "1h:05m".
    ''' </summary>
    Public Function hm60(ByVal mx As Integer) As String
        Dim sHour, sMinute As String, Value As Boolean
        If mx < 0 Then
            mx = Math.Abs(mx)
            Value = True
        End If
        sHour = mx \ 60
        mx = mx Mod 60
        If mx < 10 Then
            sMinute = "0" & mx
        Else
            sMinute = CStr(mx)
        End If
        If Value Then
            hm60 = "-" & sHour & "h:" & sMinute & "m"
        Else
            hm60 = sHour & "h:" & sMinute & "m"
        End If
    End Function

    ''' <summary>
    ''' Formats minutes as hh:mm with both parts zero-padded. For example, 75 becomes "01:15", and
    ''' 6000 becomes "100:00" because hours are only padded, never cut.
    ''' </summary>
    Public Function hhmm60(ByVal mx As Integer) As String
        Dim h As Integer, m As String
        h = mx \ 60
        mx = mx Mod 60
        If h < 10 Then
            m = "0" & h
        Else
            m = CStr(h)
        End If
        m = m & ":"
        If mx < 10 Then
            m = m & "0" & mx
        Else
            m = m & CStr(mx)
        End If
        hhmm60 = m
    End Function

    ''' <summary>
    ''' Formats seconds as mm:ss. For example, 125 becomes "02:05".
    ''' </summary>
    Public Function mmss60(ByVal sx As Integer) As String
        Dim m, s As Integer, ms As String
        s = sx Mod 60
        m = sx \ 60
        If m < 10 Then
            ms = "0" & m
        Else
            ms = CStr(m)
        End If
        ms = ms & ":"
        If s < 10 Then
            ms = ms & "0" & s
        Else
            ms = ms & CStr(s)
        End If
        mmss60 = ms
    End Function

    ''' <summary>
    ''' Wraps MsgBox for the service case. When running as a service without desktop access, nothing
    ''' is shown and Ok is returned, so callers never block on a dialog nobody can see.
    ''' </summary>
    Public Function MsgBox1(ByVal s As String, ByVal x As MsgBoxStyle, Optional ByVal xcaption As String = "") As MsgBoxResult
        If (RUN_SERVICE AndAlso Not DesktopOk) Then
            MsgBox1 = MsgBoxResult.Ok
            Exit Function
        End If
        System.Windows.Forms.Application.DoEvents()
        If xcaption = "" Then
            MsgBox1 = MsgBox(s, x)
        Else
            MsgBox1 = MsgBox(s, x, xcaption)
        End If
    End Function

    ''' <summary>
    ''' Returns the number in front of the first space. "12 abc" gives 12. "abc" (no space), " 12"
    ''' (space at position 1) and "x1 y" (not numeric) all give DefaultValue.
    ''' </summary>
    Public Function GetLeftNumeric(ByVal s As String, Optional ByVal DefaultValue As Integer = 0) As Integer
        Dim p As Integer, n1 As String
        p = InStr(1, s, " ", CompareMethod.Text)
        If p < 2 Then
            GetLeftNumeric = DefaultValue
            Exit Function
        End If
        n1 = Mid(s, 1, p - 1)
        If IsNumeric(n1) Then
            GetLeftNumeric = valI(n1)
            Exit Function
        End If
        GetLeftNumeric = DefaultValue
        Exit Function
    End Function

    ''' <summary>
    ''' Puts a dot between every pair of characters. For example, "123" becomes "1.2.3", and an
    ''' empty string stays empty.
    ''' </summary>
    Public Function InsertDots(ByVal s As String) As String
        Dim i, ls As Integer, s1 As String
        ls = Len(s)
        If ls = 0 Then Return ""
        s1 = ""
        For i = 1 To ls - 1
            s1 = s1 & Mid(s, i, 1) & "."
        Next
        s1 = s1 & Mid(s, ls, 1)
        InsertDots = s1
    End Function

    ''' <summary>
    ''' Translates only characters above 127 through ansiX. InitOemAndAnsi must have run first,
    ''' because until then every such entry is 0 and maps to Chr(0).
    ''' </summary>
    Public Function WinToOem(ByVal win1 As String) As String
        Dim oem1 As String
        If win1 = "" Then Return ""
        oem1 = win1
        Call AnsiToOemBuff(oem1, oem1, Len(oem1))
        WinToOem = oem1
    End Function

    Private oemX(255) As Byte
    Private ansiX(255) As Byte

    ''' <summary>
    ''' Loads the two 128-entry translation tables from OEMANSI.DAT in the application folder. It
    ''' returns True on success. On failure it returns False with ret holding the file-open error
    ''' number, or -1 when the file is not exactly 256 bytes. dd returns the path used, so the
    ''' caller can name the file in its message.
    ''' </summary>
    Public Function InitOemAndAnsi(ByRef dd As String, ByRef ret As Integer) As Boolean
        Dim b As Byte, i, xn As Integer

        dd = AppDir & "OEMANSI.DAT"
        xn = FreeFile()
        ' This first open only checks that the file exists and can be read. Its error number goes
        ' back through ret.
        On Error Resume Next
        FileOpen(xn, dd, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        ret = Err.Number
        On Error GoTo 0
        If ret <> 0 Then Exit Function
        FileClose(xn)

        xn = FreeFile()

        ' With a record length of 1, record i is byte i of the file, so the length check and the
        ' loops below count bytes.
        FileOpen(xn, dd, OpenMode.Random, OpenAccess.Read, OpenShare.Shared, 1)
        If LOF(xn) <> 256 Then
            FileClose(xn)
            ret = -1
            Exit Function
        End If
        ' Bytes 1 to 128 fill oemX(128..255), and bytes 129 to 256 fill ansiX(128..255). Entries 0
        ' to 127 stay zero because only characters above 127 are ever translated.
        For i = 1 To 128
            FileGet(xn, b, i)
            oemX(i + 127) = b
        Next i
        For i = 128 To 255
            FileGet(xn, b, i + 1)
            ansiX(i) = b
        Next i
        FileClose(xn)
        InitOemAndAnsi = True
    End Function

    ''' <summary>
    ''' Overwrites characters in OemStr in place with the Mid statement, so OemStr must already be
    ''' at least AnsiLen characters long. Characters below 128 are left unchanged.
    ''' </summary>
    Public Sub AnsiToOemBuff(ByVal AnsiStr As String, ByRef OemStr As String, ByVal AnsiLen As Integer)
        Dim xa, i As Integer
        For i = 1 To AnsiLen
            xa = Asc(Mid(AnsiStr, i, 1))
            If xa > 127 And xa < 256 Then Mid(OemStr, i, 1) = Chr(ansiX(xa))
        Next i
    End Sub

    Public Function Read_VarConfig(ByVal xfield As String, ByRef DbError As Boolean) As String
        ' Reads one column of the variable config table with no where clause, so it returns the
        ' value from the first row. It returns "" with DbError set when the query fails.
        Read_VarConfig = Get_Field("quadalin.ELS_VarConfig", xfield, "", DbError)
    End Function

    ''' <summary>
    ''' Sets the column on every row of the config table. xvalue is inserted verbatim into the SQL
    ''' text, so a string value must arrive already quoted. It returns False when the update fails.
    ''' </summary>
    Public Function Write_VarConfig(ByVal xfield As String, ByVal xvalue As String, Optional ByVal DoCommit As Boolean = True) As Boolean
        Dim xtable, cmd As String
        Dim StmtHandle As Boolean

        xtable = "quadalin.ELS_VarConfig"
        cmd = "update " & xtable & " set " & xfield & "=" & xvalue
        If Not SQL_ExecUpdateStatement(xtable, "", cmd, 0, StmtHandle, "", -1, DoCommit) Then
            Exit Function
        End If
        Write_VarConfig = True
    End Function

    ''' <summary>
    ''' Runs a select and copies up to maxrec rows of maxcol columns into dest, 1-based, with
    ''' recfound holding the number of rows read. The caller must size dest at least to (maxrec,
    ''' maxcol). S1 and C1 are fixed names, also used by CheckForRuntime, so two of these queries
    ''' must never overlap. It returns False when prepare, declare or open fails.
    ''' </summary>
    Public Function ReadXRowsXFields(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByVal xorder As String, ByVal maxcol As Integer, ByVal maxrec As Integer, ByRef dest(,) As String _
    , ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByRef recfound As Integer, ByRef moredata As Boolean, Optional ByVal SqlMaxRows As Integer = 0) As Boolean
        Dim lenstmt As Integer
        Dim cmd As String
        Dim i, j As Integer
        Dim reccnt As Integer
        Dim outx() As String
        Dim DbError1 As Boolean
        ' Only the first row of dest is blanked, because MinI(1, maxrec) is at most 1. Rows past
        ' recfound keep whatever the caller left in them.
        recfound = 0 : moredata = False
        For i = 1 To MinI(1, maxrec)
            For j = 1 To maxcol
                dest(i, j) = ""
            Next
        Next
        ' For MS SQL and Firebird, the field list and where clause go through Check_SQLSyntax.
        ' Firebird also gets the table name adjusted, and every "Parameter" is wrapped in double
        ' quotes.
        If USE_MSSQL Or USE_FBSQL Then
            xfield = Check_SQLSyntax(xfield)
            xwhere = Check_SQLSyntax(xwhere)
            If USE_FBSQL Then
                xtable = Check_SQLSyntax(xtable)
                xfield = Replace(xfield, "Parameter", AddChr34("Parameter"), 1, -1, CompareMethod.Text)
                xwhere = Replace(xwhere, "Parameter", AddChr34("Parameter"), 1, -1, CompareMethod.Text)
            End If
        End If
        cmd = "prepare S1 from select "
        ' Row limits are only added under ODBC: "first n" for Firebird and "top n" otherwise. When
        ' no order is given, a top query is ordered by its own field list.
        If (USE_ODBC And (SqlMaxRows > 0)) Then
            If USE_FBSQL Then
                cmd = cmd & "first " & SqlMaxRows & " " & xfield
            Else
                cmd = cmd & "top " & SqlMaxRows & " " & xfield
                If xorder = "" Then xorder = "order by " & xfield
            End If
        Else
            cmd = cmd & xfield
        End If
        If xtable <> "" Then cmd = cmd & " from " & xtable
        If xwhere <> "" Then cmd = cmd & " " & xwhere
        If xorder <> "" Then cmd = cmd & " " & xorder

        ' If prepare fails, nothing has been created yet, so the function returns at once. Later
        ' failures jump to Exit_SQL and return False without running CLOSE or DROP.
        If Not SendWsqlExec(cmd, lenstmt, 1, IgnoreRetDone) Then Exit Function

        If Not SendWsqlExec("DECLARE C1 CURSOR FOR S1", lenstmt, 0, IgnoreRetDone) Then GoTo Exit_SQL
        ' In the -143 mode, IgnoreRet is handed to the OPEN call. If SendWsqlExec reports through
        ' IgnoreRetDone that the tolerated code occurred, the call returns True with recfound 0
        ' and no rows fetched.
        If IgnoreRet = -143 Then
            If Not SendWsqlExec("OPEN C1", lenstmt, IgnoreRet, IgnoreRetDone) Then GoTo Exit_SQL
            If Not IgnoreRetDone Then GoTo Open_OK
            ReadXRowsXFields = True
            GoTo Exit_SQL
        Else
            If Not SendWsqlExec("OPEN C1", lenstmt, 0, IgnoreRetDone, cmd) Then GoTo Exit_SQL
        End If
Open_OK:
        ' outx is indexed from 1 to maxcol, matching dest's column numbering.
        ReDim outx(maxcol)
        Do
            reccnt = reccnt + 1
            ' The row count is checked before fetching, so at most maxrec rows are read and the
            ' cursor is never advanced past that limit.
            If reccnt > maxrec Then
                reccnt = reccnt - 1
                Exit Do
            End If
            ' A False result from FetchSqlDb ends the loop without counting the row. This is how
            ' an empty result gives recfound 0 while the function still returns True.
            If Not FetchSqlDb(reccnt, maxcol, outx, 1, IgnoreRet, IgnoreRetDone) Then
                reccnt = reccnt - 1
                Exit Do
            End If
            If reccnt > maxrec Then
                reccnt = reccnt - 1
                moredata = True
                Exit Do
            End If
            For j = 1 To maxcol
                dest(reccnt, j) = outx(j)
            Next
        Loop

        ' The results of CLOSE and DROP are collected in DbError1 and then ignored, so a failure
        ' here does not change the return value.
        SendWsqlExec("CLOSE C1", lenstmt, 0, DbError1)
        SendWsqlExec("DROP STATEMENT S1", lenstmt, 0, DbError1)
        recfound = reccnt
        ReadXRowsXFields = True
Exit_SQL:
        Exit Function
    End Function

    ''' <summary>
    ''' Creates the dalbevio object. On failure it logs and shows the lg(164) message, with the
    ''' class name, DLL name and error text filled in, and returns False.
    ''' </summary>
    Public Function Create_DalbeVio() As Boolean
        Dim DomObjDaten, DomObjWork As String
        On Error GoTo ErrorPath
        dalbevio = New dalvobex.dalbevio
        Create_DalbeVio = True
ErrorExit:
        Exit Function

ErrorPath:
        DomObjDaten = "dalbevio"
        DomObjWork = "dalvobex.dll"
        MsgBoxDbg(using2S(lg(164), DomObjDaten, DomObjWork) & vbCrLf & "(" & Err.Description & ")", MsgBoxStyle.Exclamation)
        Resume ErrorExit
    End Function

    Public Function DateGR() As String
        ' Current date as dd.MM.yyyy.
        DateGR = VB6.Format(Now, "dd.MM.yyyy")
    End Function

    Public Function DateToDB() As String
        Dim sYear, sMonth, sDay As String, s As String
        ' DateString is always MM-dd-yyyy, so the pieces are taken by fixed position and reordered
        ' into yyyy-MM-dd.
        s = DateString
        sYear = Mid(s, 7, 4)
        sMonth = Mid(s, 1, 2)
        sDay = Mid(s, 4, 2)
        DateToDB = sYear & "-" & sMonth & "-" & sDay
    End Function

    ''' <summary>
    ''' When PTG devices are present, this returns True only while the clock's seconds are 0 to 5.
    ''' Without them it is always True. DoMainLoop uses it to hold back the date and time broadcast.
    ''' </summary>
    Private Function TimeInFirst5SecondsIfPtg() As Boolean
        Dim s As String
        Dim Sekunden As Integer
        If XXX_PTG_DEVICES Then
            s = TimeString
            Sekunden = valI(Mid(s, 7, 2))
            If Sekunden <= 5 Then
                TimeInFirst5SecondsIfPtg = True
            End If
        Else
            TimeInFirst5SecondsIfPtg = True
        End If
    End Function

    ''' <summary>
    ''' Returns True as soon as any programming device reports an online status of 1.
    ''' </summary>
    Private Function TryCheckProgDevice() As Boolean
        Dim i As Integer
        For i = 1 To ActiveDevices
            If ProgGeraetDX(i) Then
                If xDevice(i).OnlineStatus = 1 Then
                    TryCheckProgDevice = True
                    Exit For
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Does one slice of work per call and keeps its state in Static variables between calls. In
    ''' order, it handles a pending commit, socket close and text list, then at most one of several
    ''' flag-driven jobs, each of which ends the call. After that it handles online commands and TCP
    ''' events and polls the next device in round-robin order. ci counts completed device rounds up
    ''' to 4, and command, event and message handling wait until it reaches 4.
    ''' </summary>
    Public Sub DoMainLoop()
        Static xm1, xm4, DevNr, i1, ci As Integer
        Static secndx, CheckMsg As Boolean
        Static oxm, oxm1, oxm2, CmdPara As String
        Static ox6 As Integer

        ' With DebugOn set, errors are not trapped, so they reach the debugger instead of closing
        ' the program. The numeric labels exist so that Erl() in Fehler1 can report where an error
        ' occurred.
        If Not DebugOn Then On Error GoTo Fehler1

300:
        ' Shows a pending area transponder list once and then clears the request index.
        If ShowAreaTrspListIdx > 0 Then
301:
            ShowAreaTrspList(ShowAreaTrspListIdx)
302:
            ShowAreaTrspListIdx = 0
303:
        End If
101:
        SuspendTimer1 = 0
102:
        ' A failed commit ends this call before any other work is done.
        If CommitRequired Then
103:
            If Not Commit() Then
104:
                Exit Sub
            End If
106:
        End If
107:
        If (DoCloseSockets) Then
108:
            CloseSockets()
109:
        End If
110:
        ' Keeps calling DoTextList until it returns False.
        Do
111:
            If Not onlineF.DoTextList() Then
112:
                Exit Do
            End If
114:
        Loop
115:
        ' On this tick xm1 stops at the first device whose online status is -1 or 1. If it runs
        ' past ActiveDevices, no device needs the serial port, so the port is closed.
        If Counter60xxx Then
116:
            Counter60xxx = False
117:
            For xm1 = 1 To ActiveDevices
118:
                If xDevice(xm1).OnlineStatus = -1 Or xDevice(xm1).OnlineStatus = 1 Then
119:
                    Exit For
                End If
121:
            Next
122:
            If xm1 > ActiveDevices Then
123:
                If xcomm1.PortOpen Then
124:
                    xcomm1.PortOpen = False
125:
                End If
126:
            End If
127:
            If Not Get_Handhelds_hDevice() Then
128:
                Exit Sub
            End If
130:
            For xm1 = 1 To ActiveDevices
131:
                ' The second argument is True only for device 1, so Set_LoHi_CheckValue can tell
                ' the first call of the pass from the others.
                Set_LoHi_CheckValue(xDevice(xm1), xm1 = 1)
132:
            Next
133:
            Exit Sub
        End If
135:
        ' The validity checks on master records run on the 60-second tick and take the whole call.
        If Counter60 Then
136:
            Counter60 = False
137:
            Check_StammGueltigVon()
138:
            Check_StammGueltigBis()
139:
            Check_StammGueltigX()
304:
            Check_StammTempRechteBis()
305:
            Check_StammTempRechteVon()
306:
            Check_StammAreaDuration(False)
140:
            Exit Sub
        End If
142:
        ' The CheckMsg flag is cleared even before the fourth round, and events are only read once
        ' ci has reached 4.
        If CheckMsg Then
143:
            CheckMsg = False
144:
            If ci = 4 Then
145:
                Call Read_Events_All()
146:
            End If
147:
            Exit Sub
        End If
400:
        If CheckTheklaAlive Then
401:
            ' The alive command waits until no TCP event atom is pending, unless the system is
            ' starting or an R1 command has just been done.
            If (TcpEventAtomI = 0) Or SystemStart Or R1_CmdDone Then
402:
                CheckTheklaAlive = False
403:
                SendTheklaAliveCmd_All()
404:
                R1_CmdDone = False
405:
                Exit Sub
            End If
407:
        End If
149:
        ' Reads version, EPROM type, battery state and door state from all devices in one call.
        If ReadVersionRequired Then
150:
            ReadVersionRequired = False
151:
            Read_Version_All()
152:
            Read_EpromType_All()
153:
            Read_BatteryStat_All()
500:
            Read_TuerStatus_Udp2()
            Exit Sub
        End If
155:
        ' The broadcast stays pending across calls until both the PTG time window and the event
        ' condition allow it.
        If SendDateTime Then
307:
            If TimeInFirst5SecondsIfPtg() Then
308:
                If (TcpEventAtomI = 0) Or SystemStart Then
156:
                    SendDateTime = False
157:
                    Send_DateTime_All()
158:
                    Exit Sub
                End If
159:
            End If
310:
        End If
160:
        ' These two jobs do not end the call, so device polling continues on the same tick.
        If EXTERN_KOMGEH Then
161:
            If CheckAppendZLog Then
162:
                CheckAppendZLog = False
163:
                AppendLogZutritt()
164:
            End If
165:
        End If
166:
        If AUSSENSTELLEN Then
167:
            If CheckAutoDial Then
168:
                CheckAutoDial = False
169:
                Check_AutoDial_All()
170:
            End If
171:
        End If
501:
        ' When the per-line atom exists (FindOnlineCmdAtom only looks on a Counter1 tick), command
        ' processing is forced on through Counter5.
        If Not Counter5 Then
502:
            If ci = 4 Then
503:
                FindOnlineCmdAtom()
504:
                If OnlineCmdAtomI <> 0 Then
505:
                    DisableNextCounter5 = True
506:
                    Counter5 = True
507:
                End If
508:
            End If
509:
        End If
172:
        ' Commands are only taken from the queue after four full device rounds. Check_OnlineCmd
        ' returns False only on a database error.
        If Counter5 And ci = 4 Then
173:
            If Not Check_OnlineCmd(oxm1, oxm2, oxm, DevNr, ox6, CmdPara) Then
174:
                Exit Sub
            End If
176:
            ' An empty command means the queue for this line is empty. The signal atom is removed
            ' and Counter5 is cleared until the next tick or signal.
            If oxm = "" Then
510:
                Call DeleteOnlineCmdAtom()
177:
                Counter5 = False
178:
            Else
179:
                Call Execute_OnlineCmd(oxm1, oxm2, oxm, DevNr, ox6, CmdPara)
180:
                ' Setting xm4 to 0 after RD or R1 makes the next poll start again at device 1. R1
                ' also ends the call.
                If oxm = "RD" Or oxm = "R1" Then
181:
                    xm4 = 0
182:
                End If
183:
                If oxm = "R1" Then Exit Sub
184:
            End If
185:
        End If
186:
        System.Windows.Forms.Application.DoEvents()
187:
        If ActiveDevices > 0 Then
188:
            ' xm4 walks the devices in turn. For example, with 3 devices it goes 1, 2, 3, 1 and so
            ' on.
            xm4 = xm4 + 1
189:
            If xm4 > ActiveDevices Then
190:
                xm4 = 1
191:
            End If
511:
            ' Start_RALVAVEL runs once, on the first call that finds at least one device.
            If Not FirstPSrvStartDone Then
512:
                FirstPSrvStartDone = True
513:
                Start_RALVAVEL()
514:
            End If
408:
            If ci = 4 Then
409:
                ' The TCP event atom is looked for only when xm4 is 1, 11, 21 and so on. The event
                ' file is compared at most every 5 seconds, and EventTimer fires on its very first
                ' poll because its statics start at 0.
                If (xm4 Mod 10) = 1 Then
410:
                    If TcpEventAtomI = 0 Then
411:
                        Call FindTcpEventAtom()
412:
                        If TcpEventAtomI = 0 Then
413:
                            If EventTimer(0, 2) Then
414:
                                If GetDiffTcpEventDat() Then
415:
                                    Call AddTcpEventAtom()
416:
                                End If
417:
                                EventTimer(5000, 1)
418:
                            End If
419:
                        End If
420:
                    End If
421:
                End If
422:
                ' Right after an online command was handled, events are processed up to three
                ' times, stopping early once the atom is cleared. Otherwise they are processed
                ' once. Each time the 5-second event timer is re-armed.
                If TcpEventAtomI Then
423:
                    If oxm <> "" Then
424:
                        For i1 = 1 To 3
425:
                            Call HandleTcpEvents()
426:
                            If TcpEventAtomI = 0 Then Exit For
427:
                        Next i1
428:
                    Else
429:
                        Call HandleTcpEvents()
                    End If
430:
                    Call EventTimer(5000, 1)
431:
                End If
432:
                ' During system start, every device slot also requests a message check.
                If SystemStart Then
433:
                    If Not CheckMsg Then
434:
                        CheckMsg = True
435:
                    End If
436:
                End If
437:
            End If
192:
            ' Polls the current device on every call where at least one device exists, whatever
            ' was handled above.
            Call Send_Status_Command(xDevice(xm4))
193:
            ' The following work happens once per complete round, when the last device has just
            ' been polled.
            If xm4 = ActiveDevices Then
194:
                If ci < 4 Then
195:
                    incrI(ci, 1)
196:
                End If
197:
                ' ProgDeviceWaiting counts down one per round. When it reaches 0 while a
                ' programming device is online, the wait is extended once by three more rounds
                ' (secndx), and then Prog_Devices runs.
                If ProgDeviceWaiting > 0 Then
198:
                    ProgDeviceWaiting = ProgDeviceWaiting - 1
199:
                    If ProgDeviceWaiting = 0 Then
200:
                        If Not secndx Then
201:
                            If TryCheckProgDevice() Then
202:
                                secndx = True
203:
                                ProgDeviceWaiting = 3
204:
                            End If
205:
                        End If
206:
                        If ProgDeviceWaiting = 0 Then
207:
                            secndx = False
208:
                            Prog_Devices()
209:
                        End If
210:
                    End If
211:
                End If
212:
                ' When xCheckForMsg reports nothing and no event or command is pending,
                ' SuspendTimer1 is set to 10.
                If xCheckForMsg(CBool(TcpEventAtomI)) Then
213:
                    CheckMsg = True
214:
                Else
438:
                    If TcpEventAtomI = 0 And Not Counter5 Then
439:
                        SuspendTimer1 = 10
440:
                    End If
215:
216:
                End If
217:
            End If
218:
        Else
219:
            ' With no devices, ci jumps straight to 4, so command and message handling is not held
            ' back.
            ci = 4
220:
        End If
221:
        Exit Sub
Fehler1:
        ' Erl() returns the last numeric label passed. For example, an error inside
        ' HandleTcpEvents is reported as "<DoMainLoop(425)>". The message is shown, the running
        ' flag in the registry is cleared and the process ends.
        xm1 = Erl()
        oxm2 = Now & vbCrLf
        oxm2 = oxm2 & "<DoMainLoop(" & xm1 & ")>" & vbCrLf & vbCrLf
        oxm2 = oxm2 & lg(145) & ": " & Err.Number & vbCrLf
        oxm2 = oxm2 & "(" & Err.Description & ")"
        SaveSetting(AppTitle, "Settings", "onlineF_Running", "0")
        MsgBox1(oxm2, MsgBoxStyle.Exclamation)
        onlineF.Close()
        End

    End Sub

    ''' <summary>
    ''' Returns True only when every character is printable ASCII (32 to 126). An empty string also
    ''' returns True.
    ''' </summary>
    Public Function IsAsciiString(ByVal s As String) As Boolean
        Dim i, a1, l As Integer
        l = Len(s)
        For i = 1 To l
            a1 = Asc(Mid(s, i, 1))
            If (a1 < 32) Then Exit Function
            If (a1 > 126) Then Exit Function
        Next i
        IsAsciiString = True
    End Function

    ''' <summary>
    ''' Counts rows through ReadXRowsXFields. A count of 0 and a query failure both return
    ''' DefaultValue, and only DbError separates the two cases.
    ''' </summary>
    Public Function Get_Count(ByVal xtable As String, ByVal xwhere As String, ByVal DefaultValue As Integer, ByRef DbError As Boolean) As Integer
        Dim fieldlist, orderstr As String
        Dim maxrec, maxcol As Integer
        Dim outx(,) As String
        Dim n1 As Integer
        Dim Ok, NoFound, morerecs As Boolean
        Dim reccnt As Integer

        DbError = False
        fieldlist = "Count(*)"
        orderstr = ""
        maxcol = 1 : maxrec = 1
        ReDim outx(maxrec, maxcol)
        Ok = ReadXRowsXFields(xtable, fieldlist, xwhere, orderstr, maxcol, maxrec, outx, 100, NoFound, reccnt, morerecs)
        If Not Ok Then
            Erase outx
            DbError = True
            Get_Count = DefaultValue
            Exit Function
        End If
        n1 = valI(outx(1, 1))
        If (n1 = 0) Then
            Get_Count = DefaultValue
        Else
            Get_Count = n1
        End If
        Erase outx
    End Function

    ''' <summary>
    ''' Callback for EnumWindows. Returning 0 stops the enumeration, and only a match leaves the
    ''' return value at 0. Returning 1 continues with the next window. A match stores its handle in
    ''' WindowHWnd.
    ''' </summary>
    Public Function EnumWindowsProc(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer
        Dim ret, n1, n2 As Integer, Found As Boolean, l As Integer
        Dim s As String
        ret = GetWindowTextLength(hwnd)
        If ret > 0 Then
            ' One extra character is allowed for the terminating null, and the text is then cut to
            ' the length GetWindowText actually copied.
            ret = ret + 1
            s = New String(Chr(0), ret)
            ret = GetWindowText(hwnd, s, ret)
            If ret > 0 Then
                s = Mid(s, 1, ret)
                n1 = InStr(1, s, WindowCaption, CompareMethod.Text)
                If (n1 > 0) Then
                    l = Len(WindowCaption)
                    ' In the find-only mode, a window matches when its title is exactly the
                    ' caption, or when the text right after the caption's length is " - Adaptive
                    ' Server Anywhere" or " - SQL Anywhere", or when the title starts with the
                    ' caption and contains "SQL Anywhere" later on.
                    If (ProcID = 1111) Then
                        Found = ((n1 = 1) And (ret = l))
                        If Not Found Then
                            Found = (Mid(s, l + 1, 27) = " - Adaptive Server Anywhere")
                        End If
                        If Not Found Then
                            Found = (Mid(s, l + 1, 15) = " - SQL Anywhere")
                        End If
                        If Not Found Then
                            ' Rel12
                            If (n1 = 1) Then
                                n2 = InStr(l + 1, s, "SQL Anywhere", CompareMethod.Text)
                                Found = (n2 > 0)
                            End If
                        End If
                        If Not Found Then
                            ' Do not exit for AppTitle
                            GoTo Fehler1
                        End If
                        WindowHWnd = hwnd
                        GoTo ExitFunction
                    End If
                    ' In the other mode, any title that contains the caption, ignoring case,
                    ' matches where no digit follows it ("ELS4 LINE1" is not "ELS4 LINE12").
                    If IsNumeric(Mid(s, n1 + l, 1)) Then GoTo Fehler1
                    WindowHWnd = hwnd
                    GoTo ExitFunction
                End If
            End If
        End If
Fehler1:
        EnumWindowsProc = 1
ExitFunction:
    End Function

    ''' <summary>
    ''' Searches all top-level windows for one whose title matches wCaption. FindOnly selects the
    ''' stricter matching in EnumWindowsProc. It returns True with hwnd set when a window was found.
    ''' </summary>
    Public Function FindWindowByEnum(ByVal wCaption As String, ByRef hwnd As Integer, Optional ByVal FindOnly As Boolean = False) As Boolean
        Dim Ret As Integer, Res As Integer
        WindowCaption = wCaption
        WindowHWnd = 0
        If FindOnly Then
            Ret = 1111
        Else
            Ret = 1234
        End If
        ' EnumWindows returns 0 when the callback stopped it, so a result of 0 together with a
        ' stored handle means a match.
        Res = EnumWindows(AddressOf EnumWindowsProc, Ret)
        If (Res = 0) AndAlso (WindowHWnd <> 0) Then
            hwnd = WindowHWnd
            FindWindowByEnum = True
        End If
    End Function

    ''' <summary>
    ''' Sets SybaseWin32Dir to the win32 folder of the first version, from 6 to 9, or only version
    ''' nr, whose ASANY# environment variable points to a folder containing both dbbackup.exe and
    ''' dbstop.exe. It stays "" when none qualifies.
    ''' </summary>
    Public Sub Check_Sybase6789Win32Dir(ByVal nr As Integer)
        Dim varx, s1, s2 As String, i, i1, i2 As Integer
        SybaseWin32Dir = ""
        If nr = 0 Then
            i1 = 6 : i2 = 9
        Else
            i1 = nr : i2 = nr
        End If
        For i = i1 To i2
            varx = using1I("ASANY#", i)
            s1 = Environ(varx)
            If s1 <> "" Then
                s2 = s1 & "\win32\"
                varx = s2 & "dbbackup.exe"
                If FileExists(varx, False) Then
                    varx = s2 & "dbstop.exe"
                    If FileExists(varx, False) Then
                        SybaseWin32Dir = s2
                        Exit For
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same search for versions 10 to 12, or only version nr, using the SQLANY# variables. Version
    ''' 10 uses \win32\ and later versions use \Bin32\. On success it also sets SQLANY1X to the
    ''' version found.
    ''' </summary>
    Public Sub Check_SqlAny1xWin32Dir(ByVal nr As Integer)
        Dim varx, s1, s2 As String, i, i1, i2 As Integer
        SybaseWin32Dir = ""
        If nr = 0 Then
            i1 = 10 : i2 = 12
        Else
            i1 = nr : i2 = nr
        End If
        For i = i1 To i2
            varx = using1I("SQLANY#", i)
            s1 = Environ(varx)
            If s1 Is Nothing Then s1 = ""
            ' The ini key and AppDir\sqlany12 fallbacks are used only when version 12 is asked for
            ' directly, not during the search from 10 to 12.
            If (s1 = "") And (nr = 12) Then
                s1 = SearchIniString(ELS4_Inifile, "Settings", "SQLAnywhere12", "")
                If (s1 = "") Then
                    s1 = AppDir & "sqlany12"
                End If
            End If
            If s1 <> "" Then
                If i = 10 Then
                    s2 = s1 & "\win32\"
                Else
                    s2 = s1 & "\Bin32\"
                End If
                varx = s2 & "dbbackup.exe"
                If FileExists(varx, False) Then
                    varx = s2 & "dbstop.exe"
                    If FileExists(varx, False) Then
                        SybaseWin32Dir = s2
                        SQLANY1X = i
                        Exit For
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the text after the last backslash or platform separator, or the whole string when
    ''' there is none.
    ''' </summary>
    Private Function ExtractFileName(ByVal dd As String) As String
        Dim i, l As Integer
        l = Len(dd)
        If (l = 0) Then Return ""
        For i = l To 1 Step -1
            If (Mid(dd, i, 1) = "\") Or (Mid(dd, i, 1) = IO.Path.DirectorySeparatorChar) Then Return Mid(dd, i + 1)
        Next
        Return dd
    End Function

    ''' <summary>
    ''' True for OS version 6.2 or 6.3, otherwise False.
    ''' </summary>
    Private Function IsWin8() As Boolean
        Dim vers As Version = Environment.OSVersion.Version
        If (vers.Major = 6) AndAlso ((vers.Minor = 2) Or (vers.Minor = 3)) Then Return True
        vers = Nothing
    End Function

    ''' <summary>
    ''' Startup sequence. It reads switches and ini settings, loads texts, checks the executable
    ''' name and any running copy, sets globals and flags, loads the OEM table, checks the service,
    ''' sets up atoms and ports, and starts the database. It returns False on any failure or when
    ''' another copy was found and brought to the front.
    ''' </summary>
    Public Function MainInit() As Boolean
        Dim varx, vbx As String, xline, v1 As String
        Dim i As Integer, hwnd, n1, n2, ic As Integer, LineStart As Integer
        Dim RetMsg, Cmd As String, file1, file2 As String

        WINDOWS_8 = IsWin8()
        AppTitle = My.Application.Info.Title
        AppTitle = ("ELS4 LINE")

        ' The command line is uppercased and padded with spaces so that switches such as " /ALL "
        ' also match as the first or last word.
        varx = " " & UCase(Command()) & " "
        hForeGroundWindow = GetForegroundWindow()

        DebugOn = False

        n1 = InStr(varx, " /ALL ")
        LowHighDoAll = (n1 > 0)

        CheckMsgDone = True

        n1 = InStr(varx, " /AREACONFIG ")
        DoAreaConfig = (n1 > 0)

        ' With /NET2ELS4, the working folder is three levels above the executable's folder.
        n1 = InStr(1, varx, " /NET2ELS4 ", CompareMethod.Text)
        If n1 > 0 Then
            ChDir(My.Application.Info.DirectoryPath)
            ChDir("..\" & "..\" & "..")
            AppDir0 = CurDir()
        Else
            AppDir0 = My.Application.Info.DirectoryPath

        End If
        If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0) ' a drive only where paths have one (not on Mono/Linux)
        ChDir(AppDir0)
        AppDir = AppDir0 : AddBS(AppDir)
        ELS4_Inifile = AppDir & "els4.ini"
        LINE_Inifile = AppDir & "elbemex.ini"

        ' Reads the digits right after /LINE:. StringToInt clamps the value to 0..33, and 0 or 33
        ' counts as missing. For example, /LINE:45 clamps to 33 and falls back to the ini file.
        LineStart = InStr(varx, " /LINE:")
        If (LineStart > 0) Then
            i = LineStart + 7
            vbx = ""
            Do
                v1 = Mid(varx, i, 1)
                If (v1 < "0") Then Exit Do
                If (v1 > "9") Then Exit Do
                vbx = vbx & Mid(varx, i, 1)
                i = i + 1
            Loop
            xLineNr = StringToInt(vbx, 0, 0, 33)
            If (xLineNr = 0) Or (xLineNr = 33) Then xLineNr = 0
        Else
            xLineNr = 0
        End If
        If xLineNr = 0 Then
            vbx = SearchIniString(LINE_Inifile, "Settings", "LineNr", "@")
            If vbx = "@" Then
                xLineNr = 1
            Else
                xLineNr = StringToInt(vbx, 0, 0, 33)
                If (xLineNr = 0) Or (xLineNr = 33) Then xLineNr = 1
            End If
        End If
        WriteIniString(LINE_Inifile, "Settings", "LineNr", CStr(xLineNr))

        ' The language comes from elbemex.ini, then from els4.ini. Any code not listed falls back
        ' to GR, which selects column 1 of the text file.
        xline = SearchIniString(LINE_Inifile, "Settings", "Language", "@@")
        If xline = "@@" Then
            xline = SearchIniString(ELS4_Inifile, "Settings", "Language", "@@")
        End If
        Select Case UCase(xline)
            Case "UK"
                xLG_PG = 2
            Case "NL"
                xLG_PG = 3
            Case "FR"
                xLG_PG = 4
            Case "SP"
                xLG_PG = 5
            Case "IT"
                xLG_PG = 6
            Case Else
                xline = "GR"
                xLG_PG = 1
        End Select

        ' Without elbemex.lg there are no lg texts, so this message is built from literal text and
        ' startup stops.
        file1 = AppDir & "elbemex.lg"
        If Not FileExists(file1, False) Then
            If StrEqual(xline, "GR") Then
                RetMsg = using1S("Textfile: # nicht gefunden !", file1)
            Else
                RetMsg = using1S("Language file: # not found !", file1)
            End If
            MsgBox(RetMsg, MsgBoxStyle.Critical, AppTitle)
            Exit Function
        End If
        If Not LoadTextFile(file1, xline, MAX_SZ) Then
            Exit Function
        End If

        ' Startup stops when the running file name differs from the assembly name plus ".exe". The
        ' comparison is done in lowercase.
        file2 = LCase(My.Application.Info.AssemblyName & ".EXE")
        file1 = ExtractFileName(System.Windows.Forms.Application.ExecutablePath)
        If StrUnEqual(file2, file1) Then
            RetMsg = using2S(lg(13), AddChr34(file2), AddChr34(file1)) & ".!" & vbCrLf
            RetMsg = RetMsg & lg(14)
            MsgBoxDbg(RetMsg, MsgBoxStyle.Critical)
            Exit Function
        End If

        ' The single-instance title is the application title plus the line number, for example
        ' "ELS4 LINE2". In area-config mode it is built from lg texts plus " - LINE2".
        vbx = using1S(lg(15), AppTitle)
        Cmd = AppTitle & CStr(xLineNr)
        If DoAreaConfig Then
            vbx = "LINE" & CStr(xLineNr)
            Cmd = Format2(lg(180), lg(198)) & " - " & vbx
        End If
        AppTitle = "ELBEMEX-MAIN"
        ' If a window with that title exists, it is restored when minimized (9) or shown (5) and
        ' then brought to the front. MainInit then returns False so this copy stops.
        If FindWindowByEnum(Cmd, hwnd) Then
            If (IsIconic(hwnd) <> 0) Then
                n2 = ShowWindow(hwnd, 9)
            Else
                n2 = ShowWindow(hwnd, 5)
            End If
            If (n2 <> 0) Then
                SetForegroundWindow(hwnd)
            End If
            GoTo ErrorExit
        End If
        AppTitle = Cmd

        DB_SERV = "els4db"
        DB_START = DB_SERV & ":els4"

        ' Tabellennamen entsprechend der Datenbank
        TBL_LESER = lg(146)
        TBL_STAMMSATZ = lg(16)
        TBL_ZUTRITTSRECHT = lg(17)
        TBL_AUFENTHALT = lg(18)
        TBL_EREIGNIS = lg(19)
        TBL_EREIGNISINFO = lg(20)
        TBL_KOMMANDO = lg(21)
        TBL_ONLINESTAT = lg(22)
        ' The online command table and the command table share the same text entry, lg(21).
        TBL_ONLINE_CMD = lg(21)
        TBL_HANDHELD_CMD = lg(23)
        TBL_HANDHELD_STAMM = lg(24)
        TBL_GRUPPENZUORDNUNG = lg(264)

        ' These three texts are escaped with CheckSql and cut to at most 20 characters.
        MASTER_CARD = StringMaxChars(CheckSql(lg(25)), 20)
        VALID_CHECK = StringMaxChars(CheckSql(lg(27)), 20)
        VALID_LESER = StringMaxChars(CheckSql(lg(190)), 20)

        wtag(0) = lg(28) & "."
        wtag(1) = lg(29) & "."
        wtag(2) = lg(30) & "."
        wtag(3) = lg(31) & "."
        wtag(4) = lg(32) & "."
        wtag(5) = lg(33) & "."
        wtag(6) = lg(34) & "."

        ' All record separators are set to "|" and the record ends with CR/LF.
        komgehRec.Initialize()
        komgehRec.tserv = "1"c
        komgehRec.sep0 = "|"c
        komgehRec.sep1 = komgehRec.sep0
        komgehRec.sep2 = komgehRec.sep0
        komgehRec.sep3 = komgehRec.sep0
        komgehRec.sep4 = komgehRec.sep0
        komgehRec.sep5 = komgehRec.sep0
        komgehRec.CrLf.Value = vbCrLf

        ZUTRITT_LOGFILE = AppDir & "zutritt.log"
        ZUTRITT_X_LOGFILE = AppDir & "zutrittx.log"

        ' These flags make the first calls of DoMainLoop reload handhelds, send the alive check
        ' and send the date and time.
        Counter60xxx = True
        CheckTheklaAlive = True
        SendDateTime = True

        OnlineLogFile = "elbemex.rtf"
        CaptLineExefile = "capt4line.exe"
        ' A negative n1 means the table file has the wrong length. Otherwise n1 is the error
        ' number from opening it.
        If Not InitOemAndAnsi(vbx, n1) Then
            If n1 < 0 Then
                MsgBoxDbg(vbx & " hat nicht die vorgeschriebene Länge von 256 Bytes!", MsgBoxStyle.Exclamation)
            Else
                MsgBoxDbg(vbx & vbCrLf & ErrorToString(n1), MsgBoxStyle.Exclamation)
            End If
            Exit Function
        End If
        ' Only the digits 1 to 8 are collected after /COM, and the value is clamped to 0..9 with 0
        ' and 9 counting as invalid. For example, /COM12 reads 12, clamps to 9 and falls back to
        ' the ini key. ComParameterFound is set only when the switch itself gives a valid port.
        LineStart = InStr(varx, " /COM")
        If (LineStart > 0) Then
            i = LineStart + 5
            vbx = ""
            Do
                v1 = Mid(varx, i, 1)
                If (v1 < "1") Then Exit Do
                If (v1 > "8") Then Exit Do
                vbx = vbx & Mid(varx, i, 1)
                i = i + 1
            Loop
            n1 = StringToInt(vbx, 0, 0, 9)
            If (n1 = 0) Or (n1 = 9) Then
                n1 = 0
            Else
                ComParameterFound = True
            End If
        Else
            n1 = 0
        End If
        If n1 = 0 Then
            vbx = SearchIniString(ELS4_Inifile, "Settings", "DeviceXX_ComPort", "@")
            If vbx = "@" Then
                n1 = 1
            Else
                n1 = StringToInt(vbx, 0, 0, 9)
                If (n1 = 0) Or (n1 = 9) Then n1 = 1
            End If
        End If

        ' The chosen port is always written back, so the ini file shows the port in use.
        WriteIniString(ELS4_Inifile, "Settings", "DeviceXX_ComPort", CStr(n1))

        ' /MIN stores window state 1 under this line's application title in the registry.
        If InStr(varx, " /MIN ") > 0 Then
            SaveSetting(AppTitle, "Settings", "onlineF_WindowState", CStr(1))
        End If

        ' /WAIT: sets xWAIT_Server, clamped to 0..120. A non-zero value skips the fixed wait after
        ' starting a database server.
        LineStart = InStr(varx, " /WAIT:")
        If (LineStart > 0) Then
            i = LineStart + 7
            vbx = ""
            Do
                v1 = Mid(varx, i, 1)
                If (v1 < "0") Then Exit Do
                If (v1 > "9") Then Exit Do
                vbx = vbx & Mid(varx, i, 1)
                i = i + 1
            Loop
            xWAIT_Server = StringToInt(vbx, 0, 0, 120)
        End If

        ' Only "1" enables ShutDownRF_Ok. Any value other than "0" or "1", including a missing
        ' key, is rewritten as "0".
        vbx = SearchIniString(LINE_Inifile, "Settings", "ShutDownRF", "@")
        ShutDownRF_Ok = False
        Select Case vbx
            Case "0"
            Case "1"
                ShutDownRF_Ok = True
            Case Else
                WriteIniString(LINE_Inifile, "Settings", "ShutDownRF", "0")
        End Select

        ' SendDevice is only initialized and built when the TCP_IP_ON_ACCESS section has a
        ' SendDevice key.
        vbx = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "SendDevice", "@")
        If vbx <> "@" Then
            SendDevice.Initialize()
            Build_SendDevice(vbx)
        End If

        ' Same pattern as above: logging is on only for "1", and invalid values are rewritten as
        ' "0".
        vbx = SearchIniString(LINE_Inifile, "Settings", "WriteLogFile", "@")
        DisableLogFile = True
        Select Case vbx
            Case "0"
            Case "1"
                DisableLogFile = False
            Case Else
                WriteIniString(LINE_Inifile, "Settings", "WriteLogFile", "0")
        End Select

        ' The service check is skipped in area-config mode and when DisableService is "1".
        ' Otherwise a failed check stops startup.
        If Not DoAreaConfig Then
            vbx = SearchIniString(ELS4_Inifile, "Settings", "DisableService", "0")
            If vbx = "1" Then
            Else
                If Not CheckMyService(varx) Then Exit Function
            End If
        End If

        vbx = SearchIniString(LINE_Inifile, "Settings", "WaitNextDialog", "0")
        WaitNextDialog = valI(vbx)
        ' WaitNextDialog is clamped to 0..200.
        If WaitNextDialog < 0 Then
            WaitNextDialog = 0
        ElseIf WaitNextDialog > 200 Then
            WaitNextDialog = 200
        End If

        vbx = SearchIniString(LINE_Inifile, "Settings", "AddTimeout", "0")
        ' AddTimeout is clamped to -500..10000 and then truncated to a multiple of 10. For
        ' example, 1234 becomes 1230 and -15 becomes -10.
        AddTimeout2 = valI(vbx)
        If AddTimeout2 < -500 Then
            AddTimeout2 = -500
        ElseIf AddTimeout2 > 10000 Then
            AddTimeout2 = 10000
        End If
        If AddTimeout2 Then AddTimeout2 = (AddTimeout2 \ 10) * 10


        vbx = SearchIniString(LINE_Inifile, "Settings", "MaxDialogRetry", "4")
        MaxDialogRetry = valI(vbx)
        ' DebugOn was cleared at the start of MainInit, so here the retry cap is 9 and
        ' MaxDialogRetry ends up between 1 and 9.
        If DebugOn Then
            ic = 19
        Else
            ic = 9
        End If
        If MaxDialogRetry < 1 Then
            MaxDialogRetry = 1
        ElseIf MaxDialogRetry > ic Then
            MaxDialogRetry = ic
        End If
        ' The atom name depends on xLineNr, so this must follow the line number logic above.
        InitOnlineCmdAtom()
        Call InitTcpEventAtom()
        AddTcpEventAtom()

        PServEventFile = AppDir & using1I("psrv-ev#.dat", xLineNr)
        vbx = SearchIniString(LINE_Inifile, "Settings", "PortNr", "")
        PSrvPort = valI(vbx)
        If (PSrvPort < 1024 Or PSrvPort > 65535) Then PSrvPort = 0
        If (PSrvPort = 0) Then
            PSrvPort = CInt(9600 + xLineNr)
            vbx = CStr(PSrvPort)
            WriteIniString(LINE_Inifile, "Settings", "PortNr", vbx)
        End If
        vbx = SearchIniString(LINE_Inifile, "Settings", "SendAliveAll", "0")
        SendAliveAll = (vbx = "1")
        vbx = SearchIniString(LINE_Inifile, "Settings", "SendAliveNone", "0")
        SendAliveNone = (vbx = "1")
        Randomize()
        SystemStart = True
        PServStartSek = TagesSekNow()
        SetProBatteryCheckTime()
        ' The database engine must be running before the PTG and TCP parts are initialized.
        If Not Start_els4db() Then Exit Function
        PTG_ACM_RDR_Initialize()
        Call PSRVTCP_Initialize()
        MainInit = True
ErrorExit:
        Exit Function
    End Function

    ''' <summary>
    ''' Converts each character code to two hex digits. For example, "AB" becomes "4142". A code
    ''' above 255 keeps only its last two hex digits through hex0.
    ''' </summary>
    Public Function StringToHex2x(ByVal s As String) As String
        Dim x As Integer, h As String, i As Integer
        Dim sx As String = ""
        For i = 1 To Len(s)
            x = Asc(Mid(s, i, 1))
            h = hex0(x, 2)
            sx = sx & h
        Next
        StringToHex2x = sx
    End Function

    ''' <summary>
    ''' Left-pads the hex form with zeros and keeps the rightmost stellen digits. For example,
    ''' hex0(10, 4) gives "000A" and hex0(&amp;H12345, 4) gives "2345".
    ''' </summary>
    Public Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
        hex0 = Right(StringS("0", stellen) & Hex(x), stellen)
    End Function

    ''' <summary>
    ''' Weekday's 1-based result (1 is Sunday in the default setting) is mapped onto lg(34) and then
    ''' lg(28) to lg(33), the same texts as wtag in a different order. The texts are cached on the
    ''' first call, so they must not be needed before lg is loaded.
    ''' </summary>
    Public Function TagDatumZeit(Optional ByVal DoFullTime As Boolean = False) As String
        Static wt(7) As String
        Static wtDone As Boolean
        Dim wd As Integer
        If Not wtDone Then
            wtDone = True
            wt(1) = lg(34)
            wt(2) = lg(28)
            wt(3) = lg(29)
            wt(4) = lg(30)
            wt(5) = lg(31)
            wt(6) = lg(32)
            wt(7) = lg(33)
        End If
        wd = Weekday(Now)
        If DoFullTime Then
            TagDatumZeit = wt(wd) & ". " & VB6.Format(Now, "dd.MM.yyyy HH:mm:ss")
        Else
            TagDatumZeit = wt(wd) & ". " & VB6.Format(Now, "dd.MM.yyyy HH:mm")
        End If
    End Function

    ''' <summary>
    ''' Same conversion as StringToHex2x: two hex digits per character.
    ''' </summary>
    Public Function StringToHex(ByVal s As String) As String
        Dim x As Integer, h As String, i As Integer
        Dim sx As String = ""
        For i = 1 To Len(s)
            x = Asc(Mid(s, i, 1))
            h = hex0(x, 2)
            sx = sx & h
        Next
        StringToHex = sx
    End Function

    ''' <summary>
    ''' Writes a decimal integer string as four hex digits with the low byte first. For example,
    ''' "258" (&amp;H0102) becomes "0201".
    ''' </summary>
    Public Function IntStringToHexLoHi(ByVal s As String) As String
        Dim h As String, v As Integer
        v = valI(s)
        h = hex0(v, 4)
        IntStringToHexLoHi = Mid(h, 3, 2) & Mid(h, 1, 2)
    End Function

    ''' <summary>
    ''' Decimal byte string to two hex digits. For example, "255" becomes "FF". Invalid input gives
    ''' "00" through valB.
    ''' </summary>
    Public Function ByteStringToHex(ByVal s As String) As String
        Dim v As Integer, h As String
        v = valB(s)
        h = hex0(v, 2)
        ByteStringToHex = h
    End Function

    ''' <summary>
    ''' Zero-padded to stellen digits and cut from the left when longer. For example, str0(7, 3)
    ''' gives "007" and str0(1234, 3) gives "234".
    ''' </summary>
    Public Function str0(ByVal x As Integer, ByVal stellen As Integer) As String
        str0 = Right(StringS("0", stellen) & CStr(x), stellen)
    End Function

    Public Function str0S(ByVal s As String, ByVal stellen As Integer) As String
        str0S = Right(StringS("0", stellen) & Trim(s), stellen)
    End Function

    ''' <summary>
    ''' Pads on the right instead. For example, str0SLeft("12", 4) gives "1200" and a longer input
    ''' is cut to its first stellen characters.
    ''' </summary>
    Public Function str0SLeft(ByVal s As String, ByVal stellen As Integer) As String
        str0SLeft = Left(Trim(s) & StringS("0", stellen), stellen)
    End Function

    ''' <summary>
    ''' Right-aligns in a field of stellen spaces. For example, strSpace(7, 3) gives "  7".
    ''' </summary>
    Public Function strSpace(ByVal x As Integer, ByVal stellen As Integer) As String
        strSpace = Right(StringS(" ", stellen) & CStr(x), stellen)
    End Function

    Public Function strSpaceS(ByVal s As String, ByVal stellen As Integer) As String
        strSpaceS = Right(StringS(" ", stellen) & Trim(s), stellen)
    End Function

    ''' <summary>
    ''' Left-aligns and pads with spaces on the right, cutting to stellen characters.
    ''' </summary>
    Public Function strSpaceSLeft(ByVal s As String, ByVal stellen As Integer) As String
        strSpaceSLeft = Left(Trim(s) & StringS(" ", stellen), stellen)
    End Function

    ''' <summary>
    ''' Converts with CInt and falls back to DefaultValue on a conversion error, then clamps to
    ''' MinValue..MaxValue. Bounds of 0 and 0 turn clamping off. For example, "45" with 0..33 gives
    ''' 33, and "abc" with default 0 gives 0.
    ''' </summary>
    Public Function StringToInt(ByVal s As String, ByVal DefaultValue As Integer, ByVal MinValue As Integer, ByVal MaxValue As Integer) As Integer
        Dim x As Integer
        On Error GoTo ErrorPath
        x = CInt(s)
ErrorExit:
        If MinValue = 0 And MaxValue = 0 Then
            StringToInt = x
            Exit Function
        End If
        StringToInt = MinI(MaxI(x, MinValue), MaxValue)
        Exit Function
ErrorPath:
        x = DefaultValue
        Resume ErrorExit
    End Function

    Public Function Get_TickCount() As Integer
        Dim t As Integer
        ' Masking to 30 bits keeps the tick non-negative. It wraps back to 0 about every 12.4 days
        ' (2^30 ms).
        t = My.Computer.Clock.TickCount
        t = t And &H3FFFFFFF
        Get_TickCount = t
    End Function

    ''' <summary>
    ''' Busy-waits for msec milliseconds while pumping messages, so event handlers can run during
    ''' the wait.
    ''' </summary>
    Public Sub pause(ByVal msec As Integer)
        PauseTimer(msec, 1)
        Do While Not PauseTimer(0, 2)
            DoEvents(True)
        Loop
    End Sub

    ''' <summary>
    ''' Mode 1 arms the timer and mode 2 returns True once the time has passed. A start tick above
    ''' the current tick (a wrap of Get_TickCount) counts as expired. The statics are shared, so
    ''' only one wait can be timed at once.
    ''' </summary>
    Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static StartTick, WaitMsec As Integer
        Dim t As Integer
        Select Case mode
            Case 1
                StartTick = Get_TickCount()
                WaitMsec = msec
            Case 2
                t = Get_TickCount()
                If StartTick > t OrElse (t - StartTick) >= WaitMsec Then
                    WaitMsec = 0
                    Return True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Same arm/poll pattern, used for DoMainLoop's 5-second TCP event checks. With its statics
    ''' still at 0, the first poll returns True.
    ''' </summary>
    Private Function EventTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static StartTick, WaitMsec As Integer
        Dim t As Integer
        Select Case mode
            Case 1
                StartTick = Get_TickCount()
                WaitMsec = msec
            Case 2
                t = Get_TickCount()
                If StartTick > t OrElse (t - StartTick) >= WaitMsec Then
                    WaitMsec = 0
                    Return True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Same arm/poll pattern, used by Start_els4db and Stop_els4db to bound their waits for
    ''' database windows.
    ''' </summary>
    Public Function xTimer1(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static StartTick, WaitMsec As Integer
        Dim t As Integer
        Select Case mode
            Case 1
                StartTick = Get_TickCount()
                WaitMsec = msec
            Case 2
                t = Get_TickCount()
                If StartTick > t OrElse (t - StartTick) >= WaitMsec Then
                    WaitMsec = 0
                    Return True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Same arm/poll pattern, used by Check_OnlineCmd to make each call last at least 80 ms.
    ''' </summary>
    Public Function xTimer2(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static StartTick, WaitMsec As Integer
        Dim t As Integer
        Select Case mode
            Case 1
                StartTick = Get_TickCount()
                WaitMsec = msec
            Case 2
                t = Get_TickCount()
                If StartTick > t OrElse (t - StartTick) >= WaitMsec Then
                    WaitMsec = 0
                    Return True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Same arm/poll pattern with its own separate state.
    ''' </summary>
    Public Function xTimer3(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static StartTick, WaitMsec As Integer
        Dim t As Integer
        Select Case mode
            Case 1
                StartTick = Get_TickCount()
                WaitMsec = msec
            Case 2
                t = Get_TickCount()
                If StartTick > t OrElse (t - StartTick) >= WaitMsec Then
                    WaitMsec = 0
                    Return True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Returns the first column of the first row as an integer. An empty result gives 0 because row
    ''' 1 is blanked and valI("") is 0. A query failure also gives 0, with DbError set.
    ''' </summary>
    Public Function Get_Result(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef DbError As Boolean) As Integer
        Dim orderstr As String
        Dim maxrec, maxcol As Integer
        Dim outx(,) As String
        Dim Ok, NoFound, morerecs As Boolean
        Dim reccnt As Integer

        DbError = False
        orderstr = ""
        maxcol = 1 : maxrec = 1
        ReDim outx(maxrec, maxcol)
        Ok = ReadXRowsXFields(xtable, xfield, xwhere, orderstr, maxcol, maxrec, outx, 100, NoFound, reccnt, morerecs)
        If Not Ok Then
            Erase outx
            DbError = True
            Exit Function
        End If
        Get_Result = valI(outx(1, 1))
        Erase outx
    End Function

    ''' <summary>
    ''' Returns the first column of the first row as text, or "" when there is no row. Firebird
    ''' needs a FROM clause, so a select without a table is run against rdb$database.
    ''' </summary>
    Public Function Get_Field(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef DbError As Boolean) As String
        Dim maxrec, maxcol As Integer
        Dim outx(,) As String
        Dim Ok, NoFound, morerecs As Boolean
        Dim reccnt As Integer

        DbError = False
        If USE_FBSQL AndAlso xtable = "" Then
            xtable = "rdb$database"
        End If
        maxcol = 1 : maxrec = 1
        ReDim outx(maxrec, maxcol)
        Ok = ReadXRowsXFields(xtable, xfield, xwhere, "", maxcol, maxrec, outx, 100, NoFound, reccnt, morerecs)
        If Not Ok Then
            Erase outx
            DbError = True
            Return ""
        End If
        Get_Field = outx(1, 1)
        Erase outx
    End Function

    ''' <summary>
    ''' Only for engines other than MS SQL and Firebird. A -148 result from prepare, or under ODBC
    ''' from open, makes it return True. Otherwise the probe statement is closed and dropped again.
    ''' </summary>
    Public Function CheckForRuntime() As Boolean
        Dim ret As Integer
        If Not (USE_MSSQL Or USE_FBSQL) Then
            ret = HLI.wsqlexec("prepare S1 from select user_name()")
            If ret = -148 Then
                CheckForRuntime = True
            ElseIf USE_ODBC Then
                ret = HLI.wsqlexec("declare C1 cursor for S1")
                ret = HLI.wsqlexec("open C1")
                If ret = -148 Then
                    CheckForRuntime = True
                Else
                    ret = HLI.wsqlexec("close C1")
                    ret = HLI.wsqlexec("drop statement S1")
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns True at once unless one of the PRO transfer modes is set. Otherwise it needs config
    ''' value I4. A database error returns False silently, and an empty value shows an error and
    ''' returns False.
    ''' </summary>
    Private Function Check_ObjectPWD() As Boolean
        Dim DbError As Boolean
        Dim s, msg As String
        If Not (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT) Then
            Return True
        End If
        s = Read_VarConfig("I4", DbError)
        If DbError Then Exit Function
        If s = "" Then
            msg = "Error: PRO_OBJECT_PWD not set.!"
            MsgBox1(msg, MsgBoxStyle.Critical)
            Return False
        End If
        OBJECT_PWD = valI(s)
        Return True
    End Function

    ''' <summary>
    ''' Reads the single licence row, checks the serial against OPTIONEN and the required option bit
    ''' 2, then sets the edition, device and feature flags. It returns False on any database error,
    ''' missing row, bad serial, missing bit or missing object password.
    ''' </summary>
    Public Function Get_ELS_Config() As Boolean
        Dim DbError As Boolean
        Dim xErr As Integer
        Dim NoFound, morerecs As Boolean
        Dim reccnt As Integer
        Dim ksnr As String
        Dim maxcol, maxrec As Integer
        Dim msg1, msg2 As String
        Dim outx(,) As String
        Dim xtable, fieldlist, xwhere, orderstr As String
        Dim n1 As Integer

        xtable = "quadalin.VELS_Config"
        fieldlist = "kunden_seriennr,kunden_name,max_personen,max_user,max_mandanten,max_geraete,optionen"
        xwhere = ""
        orderstr = ""
        maxrec = 1
        maxcol = 7
        ReDim outx(maxrec, maxcol)
        ' IgnoreRet 0 here, unlike the single-value helpers, which pass 100.
        If Not ReadXRowsXFields(xtable, fieldlist, xwhere, orderstr, maxcol, maxrec, outx, 0, NoFound, reccnt, morerecs) Then
            Erase outx
            Exit Function
        End If
        If reccnt = 0 Then
            xtable = "ELS_Config"
            MsgBox1(using1S(lg(35), xtable), MsgBoxStyle.Critical)
            Erase outx
            Exit Function
        End If
        ksnr = outx(1, 1)
        KUNDEN_NAME = outx(1, 2)
        MAX_PERSON = valI(outx(1, 3))
        MAX_USER = valI(outx(1, 4))
        MAX_MANDANT = valI(outx(1, 5))
        MAX_LESER = valI(outx(1, 6)) + 25
        OPTIONEN = valI(outx(1, 7))
        Erase outx
        If Not Check_KSNr(ksnr, xErr) Then
            msg1 = using1S(lg(36), ksnr)
            msg2 = using1I(lg(37), xErr)
            If DoAreaConfig Then
                MsgBox(msg1 & vbCrLf & msg2, MsgBoxStyle.Exclamation)
            Else
                onlineF.AddToText(msg1, 4, False, False)
                onlineF.AddToText(vbTab & msg2, 12, False, False)
                MsgBox1(msg1 & vbCrLf & msg2, MsgBoxStyle.Critical)
            End If
            Exit Function
        End If
        ' Without option bit 2, this program may not run, and the check ends here.
        If (OPTIONEN And 2) = 0 Then
            msg1 = lg(38)
            msg2 = using1S(lg(39), AppTitle)
            If DoAreaConfig Then
                MsgBox(msg1 & vbCrLf & msg2, MsgBoxStyle.Exclamation)
            Else
                onlineF.AddToText(msg1, 4, False, False)
                onlineF.AddToText(vbTab & msg2, 12, False, False)
                MsgBox1(msg1 & vbCrLf & msg2, MsgBoxStyle.Critical)
            End If
            Exit Function
        End If
        KOMGEH = (OPTIONEN And 12) > 0
        EXTERN_KOMGEH = (OPTIONEN And 8) = 8
        ELS_ZA_KOMGEH = (OPTIONEN And 12) = 12
        AUSSENSTELLEN = (OPTIONEN And 16) = 16
        USE_AREA_ZUO = (OPTIONEN And 32) = 32
        MANDANTEN_SELECT = (OPTIONEN And 128) = 128
        MANDANTEN_VERSION = MAX_MANDANT > 1
        XXX_ELS_DEVICES = False
        XXX_V10_DEVICES = False
        XXX_OEM_DEVICES = False
        XXX_BUT_DEVICES = False
        XXX_ACM_DEVICES = False
        XXX_PRO_DEVICES = False
        TYP_UM_RDR1 = "32"
        TYP_UM_RDR2 = "34"
        TYP_UM_RDR3 = "36"
        TYP_UM_RDR4 = "3C"
        PRO_TRSMODE_INDIZIERT = False
        PRO_TRSMODE_INTELLIGENT = False
        PRO_TRSCONFIG = 0
        OBJECT_PWD = 0
        ' The editions are tried in a fixed order, and the first match wins: 8192, 4096, 2048,
        ' 1024, 512, 256, and otherwise ELS. For example, OPTIONEN 4098 (2 + 4096) gives
        ' PRO_VERSION with TRSMODE_INDIZIERT and the PRO and ACM device families.
        PRO_VERSION = (OPTIONEN And 8192) = 8192
        If PRO_VERSION Then
            PRO_TRSMODE_INTELLIGENT = True
            XXX_PRO_DEVICES = True
            XXX_ACM_DEVICES = True
            If (OPTIONEN And 2048) = 2048 Then
                PRO_TRSCONFIG = 1
            End If
            If (OPTIONEN And 4096) = 4096 Then
                PRO_TRSCONFIG = PRO_TRSCONFIG Or CByte(2)
            End If
            If Not Check_ObjectPWD() Then Return False
        End If
        If Not PRO_VERSION Then
            PRO_VERSION = (OPTIONEN And 4096) = 4096
            If PRO_VERSION Then
                PRO_TRSMODE_INDIZIERT = True
                XXX_PRO_DEVICES = True
                XXX_ACM_DEVICES = True
            End If
            ' This runs even when 4096 is not set. Check_ObjectPWD then returns True at once
            ' because no transfer mode is on.
            If Not Check_ObjectPWD() Then Return False
        End If
        If Not PRO_VERSION Then
            PRO_VERSION = (OPTIONEN And 2048) = 2048
            If PRO_VERSION Then
                XXX_PRO_DEVICES = True
                XXX_ACM_DEVICES = True
            End If
        End If
        If Not PRO_VERSION Then
            ACM_VERSION = (OPTIONEN And 1024) = 1024
            If ACM_VERSION Then
                XXX_ACM_DEVICES = True
            End If
        End If
        If Not (PRO_VERSION Or ACM_VERSION) Then
            BUT_VERSION = (OPTIONEN And 512) = 512
            If BUT_VERSION Then
                XXX_BUT_DEVICES = True
            End If
        End If
        If Not (PRO_VERSION Or ACM_VERSION Or BUT_VERSION) Then
            OEM_VERSION = (OPTIONEN And 256) = 256
            If OEM_VERSION Then
                XXX_OEM_DEVICES = True
            End If
        End If
        ELS_VERSION = Not (OEM_VERSION Or BUT_VERSION Or ACM_VERSION Or PRO_VERSION)
        If ELS_VERSION Then
            XXX_ELS_DEVICES = True
        End If
        ' Config value S5 adds device families afterwards: 1 turns ELS on, 2 turns it off (checked
        ' after 1, so 2 wins), 4 OEM, 8 BUT, 16 ACM, 32 PRO.
        xErr = valI(Read_VarConfig("S5", DbError))
        If DbError Then Exit Function
        If (xErr And 1) = 1 Then XXX_ELS_DEVICES = True
        If (xErr And 2) = 2 Then XXX_ELS_DEVICES = False
        If (xErr And 4) = 4 Then XXX_OEM_DEVICES = True
        If (xErr And 8) = 8 Then XXX_BUT_DEVICES = True
        If (xErr And 16) = 16 Then XXX_ACM_DEVICES = True
        If (xErr And 32) = 32 Then XXX_PRO_DEVICES = True
        ' A positive I7 becomes a six-digit ID, for example 42 gives "000042". Otherwise the ID is
        ' six dashes.
        n1 = valI(Read_VarConfig("I7", DbError))
        If DbError Then Exit Function
        ButIdProgOk = n1 > 0
        If ButIdProgOk Then
            OBJECT_ID6 = str0(n1, 6)
        Else
            OBJECT_ID6 = StringS("-", 6)
        End If
        ' A positive I6 turns on PTG and becomes four hex digits, for example 300 gives "012C".
        ' Otherwise it becomes "0000".
        n1 = valI(Read_VarConfig("I6", DbError))
        If DbError Then Exit Function
        PTG_AVAILABLE = n1 > 0
        XXX_PRO_DEISTER = PTG_AVAILABLE
        If PTG_AVAILABLE Then
            PTG_CUSTOM_DATA = hex0(n1, 4)
        Else
            PTG_CUSTOM_DATA = hex0(0, 4)
        End If
        Get_ELS_Config = True
    End Function

    Public Function MaxI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a > b Then
            MaxI = a
        Else
            MaxI = b
        End If
    End Function

    Public Function MinI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a < b Then
            MinI = a
        Else
            MinI = b
        End If
    End Function

    ''' <summary>
    ''' Error 75 (57 under Mono) counts as success. Any other error shows a message and sets CancelProgram.
    ''' </summary>
    Public Function MkDirX(ByVal d As String) As Boolean
        Dim msg As String
        On Error GoTo ErrorPath
        MkDir(d)
        MkDirX = True
ErrorExit:
        Exit Function
ErrorPath:
        If Err.Number = 75 Or Err.Number = 57 Then
            MkDirX = True
        Else
            msg = Format2(CStr(Err.Number), Err.Description)
            MsgBox1(using2S(lg(40), msg, d), MsgBoxStyle.Critical)
            CancelProgram = True
        End If
        Resume ErrorExit
    End Function

    ''' <summary>
    ''' Joins as "name, first name", or returns only the name when the first name is blank.
    ''' </summary>
    Public Function NameVorname(ByVal xname As String, ByVal vorname As String) As String
        If Trim(vorname) <> "" Then
            Return xname & ", " & vorname
        End If
        Return xname
    End Function

    ''' <summary>
    ''' Appends with ", " unless s1 is empty.
    ''' </summary>
    Public Function AddByComma(ByVal s1 As String, ByVal s2 As String) As String
        If s1 = "" Then
            Return s2
        End If
        Return s1 & ", " & s2
    End Function

    ''' <summary>
    ''' Same as AddByComma but with a bare comma and no space.
    ''' </summary>
    Public Function AddByComma1(ByVal s1 As String, ByVal s2 As String) As String
        If s1 = "" Then
            AddByComma1 = s2
        Else
            AddByComma1 = s1 & "," & s2
        End If
    End Function

    ''' <summary>
    ''' Checksum: the sum of character codes modulo 256, as two hex digits. For example, "AB" gives
    ''' 65 + 66 = 131, which is "83".
    ''' </summary>
    Private Function Add_Check(ByVal s As String) As String
        Dim sum, i As Integer
        For i = 1 To Len(s)
            sum = sum + Asc(Mid(s, i, 1))
        Next
        sum = sum Mod 256
        Add_Check = hex0(sum, 2)
    End Function

    Public Sub CenterForm(ByVal f As System.Windows.Forms.Form)
        With f
            ' Only the location is set, so the 0 width and height are ignored.
            .SetBounds((ScreenWidth() - .Width) \ 2, (ScreenHeight() - .Height) \ 2, 0, 0, BoundsSpecified.Location)
        End With
    End Sub

    ''' <summary>
    ''' Returns sx as a number when it has exactly xLen characters. When it is shorter and ends in
    ''' 1, 2 or 3, that last digit is replaced by that many zeros, and the result is used only if it
    ''' then has exactly xLen characters. For example, xLen 4 and "152" give "1500", so 1500. Every
    ''' other case gives 0.
    ''' </summary>
    Private Function ExpandRightTo0(ByVal xLen As Integer, ByVal sx As String) As Integer
        Dim l As Integer, z, s1 As String
        l = Len(sx)
        If l > xLen Then Exit Function
        If l = xLen Then
            ExpandRightTo0 = valI(sx)
            Exit Function
        End If
        z = Right(sx, 1)
        Select Case z
            Case "1", "2", "3"
                l = Len(sx) - 1
                s1 = Left(sx, l) & StringS("0", valI(z))
                l = Len(s1)
                If l = xLen Then
                    ExpandRightTo0 = valI(s1)
                End If
        End Select
    End Function

    ''' <summary>
    ''' Checks the serial in the form part1-part2-part3-part4. It returns True only when lengths,
    ''' checksum, version, field limits and option bits all match OPTIONEN. xErr reports the last
    ''' step reached, from 1 to 13, or -1 after a runtime error.
    ''' </summary>
    Private Function Check_KSNr(ByVal KSNr As String, ByRef xErr As Integer) As Boolean
        Dim n As Integer
        Dim s1, chk As String
        Dim p0, e, p1, k, m, o, q As Integer
        Dim s4 As String
        Dim part(4) As String
        Dim u As String

        ' "0-0-0" has only two dashes, so the loop below leaves the function with True already
        ' set, DEMO_VERSION on and xErr 1.
        If KSNr = "0-0-0" Then
            DEMO_VERSION = True
            xErr = 0
            Check_KSNr = True
        Else
            DEMO_VERSION = False
        End If
        xErr = 1
        On Error GoTo ErrorPath
        p0 = 1
        ' Exactly three dashes are required. Fewer return at the missing dash, and a fourth dash
        ' returns when n reaches 4.
        Do
            p1 = InStr(p0, KSNr, "-", CompareMethod.Text)
            If p1 = 0 Then
                If n = 3 Then Exit Do
                Exit Function
            End If
            n = n + 1
            If n = 4 Then Exit Function
            part(n) = Mid(KSNr, p0, p1 - p0)
            p0 = p1 + 1
        Loop
        part(4) = Mid(KSNr, p0)
        ' A single-character part 2 is replaced by a four-digit layout string from the table. Any
        ' other part 2 is used as it stands.
        Select Case part(2)
            Case "0"
                part(2) = "3111"
            Case "1"
                part(2) = "3112"
            Case "2"
                part(2) = "3113"
            Case "3"
                part(2) = "3211"
            Case "4"
                part(2) = "3212"
            Case "5"
                part(2) = "3213"
            Case "6"
                part(2) = "4112"
            Case "7"
                part(2) = "4113"
            Case "8"
                part(2) = "4212"
            Case "9"
                part(2) = "4213"
            Case "A"
                part(2) = "4214"
            Case "B"
                part(2) = "5213"
            Case "C"
                part(2) = "5214"
            Case "D"
                part(2) = "4223"
            Case "E"
                part(2) = "5224"
            Case "F"
                part(2) = "5234"
            Case "G"
                part(2) = "3223"
        End Select
        xErr = 2
        If Len(part(1)) < 5 Then Exit Function
        xErr = 3
        If Len(part(2)) < 4 Then Exit Function
        xErr = 4
        If Len(part(3)) < 5 Then Exit Function
        xErr = 5
        If Len(part(4)) < 4 Then Exit Function
        ' A six-character part 4 keeps four option characters before its two checksum characters.
        ' Otherwise two option characters are kept.
        If Len(part(4)) = 6 Then
            e = 4
        Else
            e = 2
        End If
        xErr = 6
        chk = Right(part(4), 2)
        s1 = part(1) & part(2) & part(3) & Left(part(4), e)
        ' The checksum covers part 1, the mapped part 2, part 3 and the option characters of part
        ' 4.
        If Add_Check(s1) <> chk Then Exit Function
        m = Len(part(1))
        ' Everything except the last four characters of part 1 is hex and becomes ANLAGEN_NR. The
        ' last four give two hex bytes, which form DB_VERSION as "major.minor". For example, a
        ' tail of "0403" gives "4.3".
        ANLAGEN_NR = valHexStrI(Left(part(1), m - 4))
        xErr = 7
        s4 = Right(part(1), 4)
        o = valHexStrI(Left(s4, 2))
        q = valHexStrI(Right(s4, 2))
        DB_VERSION = o & "." & q
        ' The version must not be newer than this program's major.minor version.
        If o > My.Application.Info.Version.Major Then Exit Function
        If o = My.Application.Info.Version.Major Then
            If q > My.Application.Info.Version.Minor Then Exit Function
        End If
        p1 = 0
        ' Layout digits are read right to left. Each one is the width of the next field cut from
        ' the right end of part 3. The first three fields must not exceed 9500, 200 and 200. The
        ' fourth goes through ExpandRightTo0 and must not exceed 32000.
        For p0 = Len(part(2)) To 1 Step -1
            m = CInt(Mid(part(2), p0, 1))
            u = Right(part(3), m)
            p1 = p1 + 1
            Select Case p1
                Case 1
                    k = valI(u)
                    If k > 9500 Then
                        xErr = 8
                        Exit Function
                    End If
                Case 2
                    k = valI(u)
                    If k > 200 Then
                        xErr = 9
                        Exit Function
                    End If
                Case 3
                    k = valI(u)
                    If k > 200 Then
                        xErr = 10
                        Exit Function
                    End If
                Case 4
                    k = ExpandRightTo0(m, u)
                    If k > 32000 Then
                        xErr = 11
                        Exit Function
                    Else
                        Exit For
                    End If
                Case Else
                    xErr = 12
                    Exit Function
            End Select
            part(3) = Left(part(3), Len(part(3)) - m)
        Next
        xErr = 13
        ' The option characters of part 4, read as hex, must equal OPTIONEN exactly.
        n = valHexStrI(Left(part(4), e))
        If n = OPTIONEN Then
            Check_KSNr = True
        End If
ErrorExit:
        Exit Function
ErrorPath:
        xErr = -1
        Resume ErrorExit
    End Function

    ''' <summary>
    ''' Fetches the next command for this line from the OnlineCmd table. It returns True with
    ''' kommando "" when the queue is empty, and False only on a database error. It also sets
    ''' ShutDownRF to tell whether the following command is for a different device.
    ''' </summary>
    Private Function Check_OnlineCmd(ByRef LfdNr As String, ByRef datum As String, ByRef kommando As String, ByRef DeviceNr As Integer, ByRef StammNr As Integer, ByRef CmdPara As String) As Boolean
        Dim xtable, fieldlist, xwhere, orderstr As String
        Dim maxrec, maxcol, reccnt, n1 As Integer
        Dim outx(,) As String
        Dim NoFound, morerecs, DbError, Udp4Sort, Retried As Boolean

        kommando = ""
        ' The 80 ms timer is armed here and waited out at the end, so each call takes at least 80
        ' ms. The "X" in the status bar shows that a check is running.
        xTimer2(80, 1)
        onlineF.stb2.Items(2).Text = "X"
        onlineF.stb2.Refresh()
        xtable = "quadalin.OnlineCmd"
        fieldlist = "LfdNr"
        ' While waiting for RD, only XX commands and RD commands with a parameter are taken, in
        ' queue order. Otherwise priority decides first, and with UDP4 devices the device number
        ' is sorted descending next.
        If WaitingForRD Then
            xwhere = using1I("where LineNr=# and ((Kommando='XX') or (Kommando='RD' and Parameter is NOT null))", xLineNr)
            orderstr = "order by LfdNr"
        ElseIf Udp4DeviceCnt > 0 Then
            xwhere = "where LineNr=" & xLineNr
            orderstr = "order by Prioritaet,DeviceNr desc,LfdNr"
            Udp4Sort = True
        Else
            xwhere = "where LineNr=" & xLineNr
            orderstr = "order by Prioritaet,LfdNr"
        End If
        ShutDownRF = False
        ' Two rows are read so the next command's device can be compared. When only one row comes
        ' back, the read is repeated once after 40 ms. A single row on the second read sets
        ' ShutDownRF.
        If Udp4Sort Then
            fieldlist = "LfdNr,DeviceNr"
            maxrec = 2
            maxcol = 2
            Do
                ReDim outx(maxrec, maxcol)
                If Not ReadXRowsXFields(xtable, fieldlist, xwhere, orderstr, maxcol, maxrec, outx, 100, NoFound, reccnt, morerecs, 2) Then
                    Erase outx
                    Exit Function
                End If
                If reccnt = 0 Then
                    LfdNr = ""
                    Erase outx
                    Exit Do
                End If
                If reccnt <> 1 Then
                    LfdNr = outx(1, 1)
                    DeviceNr = valI(outx(1, 2))
                    n1 = valI(outx(2, 2))
                    ShutDownRF = Not (n1 = DeviceNr)
                    Exit Do
                End If
                If Retried Then
                    LfdNr = outx(1, 1)
                    ShutDownRF = True
                    Exit Do
                End If
                pause(40)
                Retried = True
            Loop
        Else
            maxrec = 1
            maxcol = 1
            ReDim outx(maxrec, maxcol)
            If Not ReadXRowsXFields(xtable, fieldlist, xwhere, orderstr, maxcol, maxrec, outx, 100, NoFound, reccnt, morerecs, 1) Then
                Erase outx
                Exit Function
            End If
            If reccnt = 0 Then
                LfdNr = ""
                Erase outx
            Else
                LfdNr = outx(1, 1)
            End If
        End If
        ' With pass control active, more than 30 queued commands for this line stop it.
        If LfdNr <> "" Then
            If PassControlActive Then
                xwhere = "where LineNr=" & xLineNr
                n1 = Get_Count(xtable, xwhere, 0, DbError)
                If DbError Then Exit Function
                If n1 > 30 Then
                    Stop_PassControl(True)
                    Counter60_UM = False
                    PassControlOk = False
                End If
            End If
            ' The full row is reread by its number, and this overwrites DeviceNr from the sorting
            ' query.
            fieldlist = "LfdNr,Datum,Kommando,DeviceNr,StammNr,Parameter"
            xwhere = "where LfdNr=" & LfdNr
            maxrec = 1
            maxcol = 6
            ReDim outx(maxrec, maxcol)
            If Not ReadXRowsXFields(xtable, fieldlist, xwhere, "", maxcol, maxrec, outx, 100, NoFound, reccnt, morerecs) Then
                Erase outx
                Exit Function
            End If
            LfdNr = outx(1, 1)
            datum = outx(1, 2)
            kommando = outx(1, 3)
            DeviceNr = valI(outx(1, 4))
            StammNr = valI(outx(1, 5))
            CmdPara = outx(1, 6)
            Erase outx
        End If
        ' Waits out the rest of the 80 ms started at the top.
        Do While Not xTimer2(0, 2)
            DoEvents(True)
        Loop
        onlineF.stb2.Items(2).Text = ""
        Check_OnlineCmd = True
    End Function

    ''' <summary>
    ''' Reads an ini value into a 256-character buffer, so longer values are cut off. The return
    ''' value of GetPrivateProfileString is the number of characters copied, and it returns the
    ''' default when the key is missing.
    ''' </summary>
    Public Function SearchIniString(ByVal Inifile As String, ByVal Section As String, ByVal SearchString As String, ByVal DefaultString As String) As String
        Dim xSection, xKey, xDefault, xBuffer, xFile As String
        Dim ret, lBuffer As Integer
        xSection = Section & vbNullChar
        xKey = SearchString & vbNullChar
        xDefault = DefaultString & vbNullChar
        lBuffer = 256
        xBuffer = New String(Chr(0), lBuffer)
        xFile = Inifile & vbNullChar
        ret = GetPrivateProfileString(xSection, xKey, xDefault, xBuffer, lBuffer, xFile)
        SearchIniString = Mid(xBuffer, 1, ret)
    End Function

    ''' <summary>
    ''' A file counts as existing only if it can be opened for reading. DisplayErrMsg decides
    ''' whether a failure is logged and shown.
    ''' </summary>
    Public Function FileExists(ByVal FileName As String, ByVal DisplayErrMsg As Boolean) As Boolean
        Dim xn As Integer, msg As String
        On Error GoTo ErrorPath
        xn = FreeFile()
        FileOpen(xn, FileName, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        FileClose(xn)
        FileExists = True
ErrorExit:
        Exit Function
ErrorPath:
        If DisplayErrMsg Then
            msg = Format2(CStr(Err.Number), Err.Description)
            MsgBoxDbg(using2S(lg(41), msg, FileName), MsgBoxStyle.Exclamation)
        End If
        Resume ErrorExit
    End Function

    Public Sub WriteIniString(ByVal Inifile As String, ByVal Section As String, ByVal KeyString As String, ByVal WriteString As String)
        Dim xSection, xKey, xValue, xFile As String
        xSection = Section & vbNullChar
        xKey = KeyString & vbNullChar
        xValue = WriteString & vbNullChar
        xFile = Inifile & vbNullChar
        WritePrivateProfileString(xSection, xKey, xValue, xFile)
    End Sub

    ''' <summary>
    ''' Tries the installed Firebird services first. Guardian is used when installed and its window
    ''' is absent, otherwise the server service. After a successful start it waits up to 10 × 500 ms
    ''' for the window. Outside service mode, it falls back to launching fbserver.exe with -a, from
    ''' SQLstart or the registry default instance.
    ''' </summary>
    Private Sub StartFbServer(ByVal DbServStart As String)
        Dim ret As Integer
        Dim exe As String
        Dim hwnd, i As Integer
        Dim DoStart As Boolean
        Dim ServiceName As String
        Dim WinTitle As String = ""
        Dim s As String

        ServiceName = "FirebirdGuardianDefaultInstance"
        If FindInstalledService(ServiceName, ret) <> 0 Then
            WinTitle = "Firebird Guardian"
            If Not FindWindowByEnum(WinTitle, hwnd, True) Then
                DoStart = True
            End If
        End If
        If Not DoStart Then
            WinTitle = "Firebird Server"
            ServiceName = "FirebirdServerDefaultInstance"
            DoStart = (FindInstalledService(ServiceName, ret) <> 0)
        End If
        If DoStart Then
            If StartInstalledService(ServiceName, ret) <> 0 Then
                For i = 1 To 10
                    pause(500)
                    If FindWindowByEnum(WinTitle, hwnd, True) Then Exit Sub
                Next
                Exit Sub
            End If
            If ret = 1056 Then Exit Sub
        End If
        ' Running as a service, no process is launched directly.
        If RUN_SERVICE Then Exit Sub
        exe = DbServStart
        If exe <> "" Then
            If InStr(1, exe, "fbserver.exe", CompareMethod.Text) = 0 Then
                exe = ""
            Else
                ' A trailing " -a" or " -s" is removed before checking that the file exists, and "
                ' -a" is added again when launching.
                If StrEqual(Right(exe, 3), " -a") Or StrEqual(Right(exe, 3), " -s") Then
                    s = exe
                    exe = Left(s, Len(s) - 3)
                End If
                If Not FileExists(exe, False) Then
                    exe = ""
                End If
            End If
        End If
        If exe = "" Then
            s = "SOFTWARE\Firebird Project\Firebird Server\Instances"
            ' &H80000002 is the HKEY_LOCAL_MACHINE root, and the instance folder gets
            ' bin\fbserver.exe appended.
            GetKeyValue(&H80000002, s, "DefaultInstance", exe)
            If exe <> "" Then
                s = Add_BS(exe)
                exe = s & "bin\fbserver.exe"
                If Not FileExists(exe, False) Then
                    exe = ""
                End If
            End If
        End If
        If exe <> "" Then
            s = exe
            exe = AddChr34(s) & " -a"
            Shell(exe, AppWinStyle.MinimizedNoFocus)
            s = "Firebird Server"
            For i = 1 To 10
                pause(500)
                If FindWindowByEnum(s, hwnd, True) Then Exit For
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads the database settings for DB_SERV from els4.ini, decides the client or server role,
    ''' and starts the engine unless its window, or for a server the ASANY service, is already
    ''' present. It returns False when SQLstart is missing, when launching fails, or when the engine
    ''' window does not appear in time. Do_Dbstop records whether Stop_els4db should shut the engine
    ''' down later.
    ''' </summary>
    Public Function Start_els4db() As Boolean
        Dim WaitState As Integer
        Dim ErrWinFound As Boolean
        Dim hwnd As Integer
        Dim i, p As Integer
        Dim IsDbEng, IsSrv50, IsDbSrv As Boolean
        Dim SqlStart, Exe0 As String
        Dim parts() As String
        Dim s1, s2 As String
        Dim vbx As String
        Dim ret As Integer

        Do_Dbstop = False
        SQLSERVER = False
        SQLCLIENT = False
        USE_MSSQL = False
        USE_FBSQL = False
        FB_DBNAME = ""
        SybaseWin32Dir = ""
        SQLANY1X = 0
        vbx = SearchIniString(ELS4_Inifile, "Settings", "SQLservername", "")
        If vbx <> "" Then
            DB_SERV = vbx
            DB_START = DB_SERV & ":els4"
        End If
        SqlStart = SearchIniString(ELS4_Inifile, DB_SERV, "SQLstart", "")
        If SqlStart = "" Then
            vbx = using1S(lg(148), ELS4_Inifile) & vbCrLf
            vbx = vbx & using2S(lg(149), "SQLstart", DB_SERV)
            MsgBox1(vbx, MsgBoxStyle.Exclamation)
            Exit Function
        End If
        ' "$(ODBC)" marks an ODBC connection. The MS SQL or Firebird dialect is chosen by the
        ' first five characters of DB_START, that is of the server name.
        USE_ODBC = InStr(1, SqlStart, "$(ODBC)", CompareMethod.Text) > 0
        If USE_ODBC Then
            vbx = Replace(SqlStart, "$(ODBC)", "", 1, 1, CompareMethod.Text)
            SqlStart = Trim(vbx)
            USE_MSSQL = StrEqual(Mid(DB_START, 1, 5), "MSSQL")
            USE_FBSQL = StrEqual(Mid(DB_START, 1, 5), "FBSQL")
            If USE_MSSQL Or USE_FBSQL Then
                ' "$(SERVER)" at the very start makes this process the server side. Anywhere else,
                ' or missing, means client.
                SQLSERVER = InStr(1, SqlStart, "$(SERVER)", CompareMethod.Text) = 1
                If Not SQLSERVER Then
                    SQLCLIENT = True
                End If
                If USE_FBSQL Then
                    ' For Firebird, everything after "$(DBNAME)" (9 characters) is the database
                    ' name. A server name other than LocalHost turns the role into client.
                    p = InStr(1, SqlStart, "$(DBNAME)", CompareMethod.Text)
                    If p > 0 Then
                        vbx = Trim(Mid(SqlStart, p + 9))
                        FB_DBNAME = vbx
                        If SQLSERVER Then
                            vbx = SelectFbServerName(FB_DBNAME)
                            If vbx <> "" Then
                                If StrUnEqual(vbx, "LocalHost") Then
                                    SQLSERVER = False
                                    SQLCLIENT = True
                                End If
                            End If
                        End If
                    End If
                    If SQLSERVER Then
                        s2 = "Firebird Server"
                        If Not FindWindowByEnum(s2, hwnd, True) Then
                            If p = 0 Then
                                s2 = Trim(Mid(SqlStart, 10))
                            Else
                                ' The start command is the text between "$(SERVER)" and
                                ' "$(DBNAME)", starting at character 10.
                                s2 = Trim(Mid(SqlStart, 10, p - 10))
                            End If
                            On Error GoTo ErrorPath
                            StartFbServer(s2)
                            On Error GoTo 0
                        End If
                    End If
                End If
                Start_els4db = True
                Exit Function
            End If
            ' Other ODBC engines only need the folder with dbstop.exe located. "$(CLIENT)" ends
            ' setup without starting anything.
            Check_Sybase6789Win32Dir(0)
            If SybaseWin32Dir = "" Then
                Check_SqlAny1xWin32Dir(0)
            End If
            SQLCLIENT = InStr(1, SqlStart, "$(CLIENT)", CompareMethod.Text) > 0
            If SQLCLIENT Then
                Start_els4db = True
                Exit Function
            End If
        End If
        ' The first word of SQLstart is the executable, and it decides the engine version checked
        ' below.
        parts = Split(SqlStart, " ", -1, CompareMethod.Text)
        If UBound(parts) = -1 Then
            Start_els4db = True
            Exit Function
        End If
        Exe0 = LCase(parts(0))
        vbx = Replace(SqlStart, "$(SQLservername)", DB_SERV, 1, 1, CompareMethod.Text)
        If vbx <> "" Then SqlStart = vbx
        ' Client mode comes from "dbclient" in the command or SQLclient=1. Server mode comes from
        ' dbsrv50, a dbsrvN name or SQLserver=1.
        SQLCLIENT = InStr(1, LCase(SqlStart), "dbclient", CompareMethod.Text) > 0
        If Not SQLCLIENT Then
            SQLCLIENT = (SearchIniString(ELS4_Inifile, DB_SERV, "SQLclient", "") = "1")
            If Not SQLCLIENT Then
                IsSrv50 = InStr(1, Exe0, "dbsrv50", CompareMethod.Text) > 0
                If Not IsSrv50 Then
                    ' The first match among dbengN and dbsrvN for N from 6 to 12 selects the
                    ' matching folder search.
                    For i = 6 To 12
                        s1 = using1I("dbeng#", i)
                        s2 = using1I("dbsrv#", i)
                        IsDbEng = InStr(1, Exe0, s1, CompareMethod.Text) > 0
                        IsDbSrv = InStr(1, Exe0, s2, CompareMethod.Text) > 0
                        If IsDbEng Or IsDbSrv Then
                            If i < 10 Then
                                Check_Sybase6789Win32Dir(i)
                            Else
                                Check_SqlAny1xWin32Dir(i)
                            End If
                            Exit For
                        End If
                    Next
                End If
                SQLSERVER = IsSrv50 Or IsDbSrv
                If Not SQLSERVER Then
                    SQLSERVER = (SearchIniString(ELS4_Inifile, DB_SERV, "SQLserver", "") = "1")
                End If
            End If
        End If
        ' When the engine window already exists, nothing is launched, and only Do_Dbstop is
        ' decided (further below).
        If Not FindWindowByEnum(DB_SERV, hwnd, True) Then
            If SQLSERVER Then
                Check_ASANYservice(ret)
                If ASANYServiceFound Then
                    Start_els4db = True
                    Exit Function
                End If
            End If
            If SqlStart <> "" Then
                On Error GoTo ErrorPath
                ' The engine is polled every 200 ms, with a 20-second limit measured by xTimer1.
                Shell(SqlStart, AppWinStyle.MinimizedNoFocus)
                On Error GoTo 0
                xTimer1(20000, 1)
                Do
                    pause(200)
                    If FindWindowByEnum(DB_SERV, hwnd, True) Then
                        pause(100)
                        Exit Do
                    End If
                    ' WaitState 0 is waiting. 1 means a product window is visible, and the timeout
                    ' is suspended while it stays. 2 means that window has closed, which re-arms
                    ' the timer for 1 s after an error window was seen or 5 s otherwise.
                    If WaitState <> 2 Then
                        vbx = ""
                        If SQLCLIENT Then
                            vbx = "Client"
                        ElseIf IsDbEng Or IsDbSrv Then
                            If SQLANY1X >= 10 Then
                                vbx = "SQL Anywhere"
                            Else
                                vbx = "Sybase Adaptive Server Anywhere"
                            End If
                        ElseIf Not SQLSERVER Then
                            vbx = "Sybase SQL Anywhere"
                        End If
                        If vbx <> "" Then
                            If FindWindowByEnum(vbx, hwnd, True) Then
                                WaitState = 1
                                If Not ErrWinFound Then
                                    If SQLCLIENT Then
                                        vbx = "Startup error"
                                        ErrWinFound = FindWindowByEnum(vbx, hwnd, True)
                                    Else
                                        vbx = "Error"
                                        ErrWinFound = FindWindowByEnum(vbx, hwnd, True)
                                        If Not ErrWinFound Then
                                            vbx = "Fehler"
                                            ErrWinFound = FindWindowByEnum(vbx, hwnd, True)
                                        End If
                                    End If
                                End If
                            ElseIf WaitState = 1 Then
                                WaitState = 2
                                If ErrWinFound Then
                                    xTimer1(1000, 1)
                                Else
                                    xTimer1(5000, 1)
                                End If
                            End If
                        End If
                    End If
                    If WaitState <> 1 Then
                        If xTimer1(0, 2) Then
                            MsgBox1(using1S(lg(150), DB_SERV), MsgBoxStyle.Critical)
                            GoTo ErrorExit
                        End If
                    End If
                Loop
                ' A started server gets a fixed settle time, 10 s for dbsrv50 and 5 s otherwise,
                ' unless /WAIT set xWAIT_Server. A locally started engine is marked for shutdown
                ' on exit.
                If SQLSERVER Then
                    If xWAIT_Server = 0 Then
                        If IsSrv50 Then
                            pause(10000)
                        Else
                            pause(5000)
                        End If
                    End If
                Else
                    Do_Dbstop = True
                End If
            End If
        ElseIf SqlStart <> "" Then
            ' With a window already present, only a client, or an rtdsk50 engine when not running
            ' as a service, is marked for shutdown.
            Do_Dbstop = SQLCLIENT
            If Not Do_Dbstop Then
                Do_Dbstop = InStr(1, LCase(SqlStart), "rtdsk50", CompareMethod.Text) > 0
                If Do_Dbstop Then
                    Do_Dbstop = Not RUN_SERVICE
                End If
            End If
        End If
        Start_els4db = True
ErrorExit:
        Exit Function
ErrorPath:
        MsgBox1(SqlStart & vbCrLf & vbCrLf & lg(145) & ": " & Err.Number & vbCrLf & Err.Description, MsgBoxStyle.Exclamation)
        Resume ErrorExit
    End Function

    ''' <summary>
    ''' Only when Start_els4db set Do_Dbstop. It runs dbstop -x against the server name and waits up
    ''' to about one second for the window to close. Errors are ignored.
    ''' </summary>
    Public Sub Stop_els4db()
        Dim hwnd As Integer, cmd As String
        If Not Do_Dbstop Then Exit Sub
        On Error GoTo ErrorPath
        pause(100)
        If Not FindWindowByEnum(DB_SERV, hwnd, True) Then Exit Sub
        cmd = SybaseWin32Dir & "dbstop.exe -x " & DB_SERV
        Shell(cmd, AppWinStyle.MinimizedNoFocus)
        xTimer1(1000, 1)
        Do
            pause(100)
            If Not FindWindowByEnum(DB_SERV, hwnd, True) Then Exit Sub
            If xTimer1(0, 2) Then Exit Sub
        Loop
ErrorExit:
        Exit Sub
ErrorPath:
        Resume ErrorExit
    End Sub

    ''' <summary>
    ''' Appends the text to elbemex.err between a timestamp line and a line of dashes. Any file
    ''' error is skipped silently.
    ''' </summary>
    Public Sub WriteDebugFile(ByVal d As String)
        Dim dd As String, xn As Integer
        On Error Resume Next
        dd = AppDir & "elbemex.err"
        xn = FreeFile()
        FileOpen(xn, dd, OpenMode.Append)
        Print(xn, StringS("-", 15) & " ")
        Print(xn, DateTimeDbToGr(DateTimeToDB(), False))
        PrintLine(xn, " " & StringS("-", 15))
        PrintLine(xn, d)
        PrintLine(xn, StringS("-", 48))
        FileClose(xn)
    End Sub

    ''' <summary>
    ''' Logs the text to elbemex.err first, so it is kept even when MsgBox1 shows nothing in service
    ''' mode.
    ''' </summary>
    Public Function MsgBoxDbg(ByVal s As String, ByVal x As MsgBoxStyle) As MsgBoxResult
        WriteDebugFile(s)
        MsgBoxDbg = MsgBox1(s, x)
    End Function

    Public Function DateToLong() As Integer
        Dim d As New VB6.FixedLengthString(10)
        Dim s As String, n As Integer
        ' DateString is MM-dd-yyyy, so the pieces are put together as yyyyMMdd and read as one
        ' integer.
        d.Value = DateString
        s = Mid(d.Value, 7, 4) & Mid(d.Value, 1, 2) & Mid(d.Value, 4, 2)
        n = valI(s)
        DateToLong = n
    End Function

    ''' <summary>
    ''' Reads the clock once. Minuten gets minutes since midnight and the return value is seconds.
    ''' For example, 13:45:10 gives 825 and 49510.
    ''' </summary>
    Public Function TimeToSeconds(ByRef Minuten As Integer) As Integer
        Dim hh, mm, ss As Integer, t As String
        t = TimeString
        hh = valI(Mid(t, 1, 2))
        mm = valI(Mid(t, 4, 2))
        ss = valI(Mid(t, 7, 2))
        Minuten = hh * 60 + mm
        TimeToSeconds = Minuten * 60 + ss
    End Function

    ''' <summary>
    ''' Current time as the integer HHmmss. For example, 13:45:10 gives 134510.
    ''' </summary>
    Public Function TimeToLong() As Integer
        Dim t As String, n As Integer
        t = TimeString
        n = valI(Mid(t, 1, 2) & Mid(t, 4, 2) & Mid(t, 7, 2))
        TimeToLong = n
    End Function

    ''' <summary>
    ''' When both hex digits of b are decimal digits, that is valid BCD, returns the value read as
    ''' decimal. For example, &amp;H25 gives 25, while &amp;H2A is returned unchanged as 42.
    ''' </summary>
    Public Function bcdB(ByVal b As Byte) As Byte
        Dim h As String, hiOk, loOk As Boolean, a1, a2 As Integer
        h = hex0(b, 2)
        a1 = Asc(Mid(h, 1, 1))
        a2 = Asc(Mid(h, 2, 1))
        hiOk = Not (a1 < 48 Or a1 > 57)
        loOk = Not (a2 < 48 Or a2 > 57)
        If Not (hiOk And loOk) Then
            bcdB = b
        Else
            bcdB = valB(h)
        End If
    End Function

    ''' <summary>
    ''' The val functions return 0 on any conversion error. An empty string fails silently, and
    ''' other bad input shows a message only in debug mode.
    ''' </summary>
    Public Function valB(ByVal v As String) As Byte
        Dim x As Byte
        On Error GoTo ErrorPath
        x = CByte(v)
ErrorExit:
        valB = x
        Exit Function
ErrorPath:
        If v = "" Then Resume ErrorExit
        If DebugOn Then
            MsgBox(using1S("Overflow in function valB(#)", v), MsgBoxStyle.Exclamation)
        End If
        Resume ErrorExit
    End Function

    Public Function valI(ByVal v As String) As Integer
        Dim x As Integer
        On Error GoTo ErrorPath
        x = CInt(v)
ErrorExit:
        valI = x
        Exit Function
ErrorPath:
        If v = "" Then Resume ErrorExit
        If DebugOn Then
            MsgBox(using1S("Overflow in function valI(#)", v), MsgBoxStyle.Exclamation)
        End If
        Resume ErrorExit
    End Function

    Public Function valL(ByVal v As String) As Long
        Dim x As Long
        On Error GoTo ErrorPath
        x = CLng(v)
ErrorExit:
        valL = x
        Exit Function
ErrorPath:
        If v = "" Then Resume ErrorExit
        If DebugOn Then
            MsgBox(using1S("Overflow in function valL(#)", v), MsgBoxStyle.Exclamation)
        End If
        Resume ErrorExit
    End Function

    Public Function valD(ByVal v As String) As Double
        Dim x As Double
        On Error GoTo ErrorPath
        x = CDbl(v)
ErrorExit:
        valD = x
        Exit Function
ErrorPath:
        If v = "" Then Resume ErrorExit
        If DebugOn Then
            MsgBox(using1S("Overflow in function valD(#)", v), MsgBoxStyle.Exclamation)
        End If
        Resume ErrorExit
    End Function

    ''' <summary>
    ''' Reads v as hex by adding "&amp;H". For example, "FF" gives 255, and an empty string gives 0
    ''' without a message.
    ''' </summary>
    Public Function valHexStrB(ByVal v As String) As Byte
        Dim x As Byte
        On Error GoTo ErrorPath
        x = CByte("&H" & v)
ErrorExit:
        valHexStrB = x
        Exit Function
ErrorPath:
        If v = "" Or v = "&H" Then Resume ErrorExit
        If DebugOn Then
            MsgBox(using1S("Overflow in function valHexStrB(#)", v), MsgBoxStyle.Exclamation)
        End If
        Resume ErrorExit
    End Function

    ''' <summary>
    ''' Hex to Integer through a Long. When the final CInt fails, On Error Resume Next leaves the
    ''' result at 0.
    ''' </summary>
    Public Function valHexStrI(ByVal v As String) As Integer
        Dim s As String, x As Long
        On Error GoTo ErrorPath
        s = "&H" & v
        x = CLng(s)
        If x > 2147483647 Then x = CLng(Val(s))
ErrorExit:
        On Error Resume Next
        valHexStrI = CInt(x)
        Exit Function
ErrorPath:
        If v = "" Or v = "&H" Then Resume ErrorExit
        If DebugOn Then
            MsgBox(using1S("Overflow in function valHexStrI(#)", v), MsgBoxStyle.Exclamation)
        End If
        Resume ErrorExit
    End Function

    ''' <summary>
    ''' Takes a yyyy-MM-dd HH:mm text of at least 16 characters and returns ddMMyyHHmm as a number,
    ''' so a leading zero of the day is lost. When the first two characters read below 20, the
    ''' digits "010100" and "0000" are used instead. Shorter input gives 0.
    ''' </summary>
    Public Function ShortDateTimeDbToDouble(ByVal d16 As String) As Double
        Dim sd, st As String, y As Integer
        If Len(d16) >= 16 Then
            y = valI(Mid(d16, 1, 2))
            If y < 20 Then
                sd = "010100"
                st = "0000"
            Else
                sd = Mid(d16, 9, 2) & Mid(d16, 6, 2) & Mid(d16, 3, 2)
                st = Mid(d16, 12, 2) & Mid(d16, 15, 2)
            End If
            ShortDateTimeDbToDouble = valD(sd & st)
        End If
    End Function

    Public Function DoubleDateTimeToGr(ByVal d10 As Double) As String
        Dim s As String
        ' Restores one leading zero, so a nine-digit value (day below 10) still gives ten digits.
        ' These are then shown as dd.MM.yy HH:mm. Any other length gives "".
        s = Right("0" & CStr(d10), 10)
        If Len(s) <> 10 Then Return ""
        DoubleDateTimeToGr = Mid(s, 1, 2) & "." & Mid(s, 3, 2) & "." & Mid(s, 5, 2) & " " & Mid(s, 7, 2) & ":" & Mid(s, 9, 2)
    End Function

    ''' <summary>
    ''' Appends a time-stamped line to elbemex.dbg. Before MainInit has set AppDir, the executable's
    ''' folder is used. File errors are skipped.
    ''' </summary>
    Public Sub WriteDbgFile(ByVal s As String)
        Dim dd, dbgFile As String, xn As Integer
        On Error Resume Next
        If AppDir = "" Then
            dd = My.Application.Info.DirectoryPath
            AddBS(dd)
        Else
            dd = AppDir
        End If
        dbgFile = dd & "elbemex.dbg"
        xn = FreeFile()
        FileOpen(xn, dbgFile, OpenMode.Append, OpenAccess.Write, OpenShare.Shared)
        PrintLine(xn, DateGR() & " " & TimeString & " " & s)
        FileClose(xn)
    End Sub

    Public Sub InitOnlineCmdAtom()
        OnlineCmdAtomX = using1I("LINE_#_CHECKCMD", xLineNr) & vbNullChar
    End Sub

    ''' <summary>
    ''' Looks up the atom at most once per Counter1 tick and keeps the handle once it is found. A
    ''' non-zero handle makes DoMainLoop process the command queue.
    ''' </summary>
    Private Sub FindOnlineCmdAtom()
        If Not Counter1 Then Exit Sub
        Counter1 = False
        If OnlineCmdAtomI = 0 Then
            OnlineCmdAtomI = GlobalFindAtom(OnlineCmdAtomX)
        End If
    End Sub

    ''' <summary>
    ''' Looks the atom up again and deletes it. GlobalDeleteAtom returns 0 on success, which resets
    ''' OnlineCmdAtomI so that the next signal can be found.
    ''' </summary>
    Private Sub DeleteOnlineCmdAtom()
        OnlineCmdAtomI = GlobalFindAtom(OnlineCmdAtomX)
        If OnlineCmdAtomI <> 0 Then
            OnlineCmdAtomI = GlobalDeleteAtom(OnlineCmdAtomI)
        End If
    End Sub
End Module
