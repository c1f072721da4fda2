' Wraps the ODBC call interface in a small statement and cursor layer with three fixed slots, each
' found by a symbolic statement name or cursor name. The usual order of calls is: ConnectDatabase
' creates SqlEnv and SqlDbc, which every later call uses; PrepareStatement stores SQL under a
' name; DeclareCursor attaches a cursor name to that slot; OpenCursor allocates a handle, executes
' and sizes per-column byte buffers; FetchCursor or FetchCursorAbsolute rebinds and fetches a row;
' GetField or GetFields copy the bytes out as NUL-terminated strings. Every failing ODBC call goes
' through Set_ErrInfo, which maps driver codes and queues text with PutErrMsg until GetErrMsg
' reads and resets it. A cursor named "C3" with one column uses the single shared buffer buf_8k
' instead of per-column buffers. Option Compare Text makes every "=" string comparison here
' case-insensitive, including the slot lookups and the duplicate-message check.
Option Compare Text
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Each instance holds one environment handle, one connection handle and three statement slots, so
''' separate connections need separate instances.
''' </summary>
Friend Class ODBCFCT4

    ''' <summary>
    ''' 8192 data bytes plus two spare bytes, the same two-byte headroom OpenCursor adds to every
    ''' column buffer; ByteArrayToBuf subtracts them again when the driver cannot report a length.
    ''' </summary>
    Private Const MAX_BUFLEN_8k As Integer = (8192 + 2)
    ''' <summary>
    ''' Slot loops run from 1 to MAX_STMT, so at most three statements can be prepared at once and
    ''' PrepareStatement returns 0 for a fourth distinct name.
    ''' </summary>
    Private Const MAX_STMT As Integer = 3
    ''' <summary>
    ''' Declared with upper bound MAX_STMT, so indexes 0 to 3 exist; only 1 to 3 are ever searched,
    ''' and a slot whose Stmt is "" counts as free.
    ''' </summary>
    Private SqlStmt(MAX_STMT) As StmtType
    ''' <summary>
    ''' Fetch target for the "C3" single-column case; DescribeColumns also writes its descriptor
    ''' text here, and DropStatement releases it when any slot with columns is dropped.
    ''' </summary>
    Private buf_8k As BufType_8k

    ''' <summary>
    ''' Only stored and returned through ConName; nothing else in this class reads it.
    ''' </summary>
    Private HliCon As String = ""
    ''' <summary>
    ''' Goes into the DSN= part of the connection string and into the function name of connect error
    ''' messages.
    ''' </summary>
    Private OdbcDsn As String = ""
    ''' <summary>
    ''' Together with xSqlState and xSqlErr, this holds the queued error text built by PutErrMsg;
    ''' after the second message, xSqlErr alone carries the whole accumulated text.
    ''' </summary>
    Private xSqlFct As String = ""
    Private xSqlState As String = ""
    Private xSqlErr As String = ""
    ''' <summary>
    ''' ODBC state shown in the header of GetErrMsg; PutErrMsg sets it to the first state seen and
    ''' lets later non-empty states other than "01000" replace it.
    ''' </summary>
    Private xSqlStateX As String = ""
    ''' <summary>
    ''' Last function, state and text concatenated, used by PutErrMsg to drop a message identical to
    ''' the one just queued.
    ''' </summary>
    Private LastSqlErrMsg As String = ""
    ''' <summary>
    ''' Both handles stay IntPtr.Zero until ConnectDatabase allocates them, and DisconnectDatabase
    ''' sets them back to zero after freeing.
    ''' </summary>
    Private SqlEnv As IntPtr
    Private SqlDbc As IntPtr
    ''' <summary>
    ''' Numeric code returned by GetErrMsg; only messages whose state is not a "01" warning replace
    ''' it after the first one.
    ''' </summary>
    Private LastSqlNErr As Integer = 0
    ''' <summary>
    ''' Never assigned, so both keep IntPtr.Zero and are passed where no connection or statement
    ''' handle applies.
    ''' </summary>
    Private SQL_NULL_DBC As IntPtr
    Private SQL_NULL_STMT As IntPtr
    ''' <summary>
    ''' Count of queued messages since the last GetErrMsg; PutErrMsg formats differently for the
    ''' first, second and later ones.
    ''' </summary>
    Private ErrMsgCnt As Integer = 0
    ''' <summary>
    ''' Set only after SQLDriverConnect succeeds, so DisconnectDatabase commits and disconnects only
    ''' for a live connection.
    ''' </summary>
    Private DbConnected As Boolean = False
    ''' <summary>
    ''' USE_MSSQL and USE_FBSQL select driver-specific error mapping, message-prefix stripping and
    ''' literal rewriting; Set_ErrInfo tests USE_MSSQL first, while ConvertToUnicodeSQL tests
    ''' USE_FBSQL first.
    ''' </summary>
    Private USE_MSSQL As Boolean = False
    Private USE_FBSQL As Boolean = False
    ''' <summary>
    ''' No setter exists here, so it stays True: wide character columns are bound as SQL_C_WCHAR and
    ''' decoded as two bytes per character.
    ''' </summary>
    Private USE_UNICODE As Boolean = True

    '***************************************************************************
    '* PutErrMsg - Setzen/Akkumulieren der von ODBC-Fct (SQL.......() gel.e-   *
    '*             Fehlermeldungen (ab Ver. 3.88, April 92)                    *
    '*           --------------------------------------------------            *
    '* Rueckgabe keine (indirekt m.HILFE von Fehlervar.)                       *
    '* Parameter SqlFct - ODBC-Fct, die Fehler gemeldet hat, SqlState = Code,  *
    '*           SqlErr = Fehlermeldung, NErr = Zugehoerige ODBCFCT4-Errornr.  *
    '* Fehlervar.: xSqlState, xSqlErr, xSqlFct, LastSqlNErr                    *
    '***************************************************************************
    Private Sub PutErrMsg _
        (ByVal SqlFct As String _
        , ByVal SqlState As String _
        , ByVal SqlErr As String _
        , ByVal NErr As Integer)

        ' Appends one diagnostic to the queue read by GetErrMsg; Set_ErrInfo calls it for each
        ' record the driver reports, and other methods call it directly for their own errors.
        Dim strStored As String

        ' Only the message just before is compared, and the comparison ignores case, so the same
        ' text repeated in a row is stored once but repeats with another message in between are
        ' kept.
        strStored = SqlFct & SqlState & SqlErr
        ' A dropped duplicate does not raise ErrMsgCnt, so the formatting below still treats the
        ' next distinct message as second, third and so on.
        If strStored = LastSqlErrMsg Then Exit Sub
        ErrMsgCnt = ErrMsgCnt + 1
        ' The first message is kept in separate fields so GetErrMsg can put the function name on
        ' its own line; its NErr is taken even for a "01" warning.
        If ErrMsgCnt = 1 Then
            xSqlFct = SqlFct
            xSqlState = SqlState
            xSqlErr = SqlErr
            LastSqlNErr = NErr
        ElseIf ErrMsgCnt = 2 Then
            ' On the second message, the first is folded into xSqlErr as "function CRLF state -
            ' text" plus a blank line, and the new one is appended in the same layout; from here
            ' on xSqlFct and xSqlState are no longer read by GetErrMsg.
            xSqlErr = _
              xSqlFct & vbCrLf _
            & xSqlState & " - " & xSqlErr & vbCrLf _
            & vbCrLf
            xSqlErr = _
              xSqlErr & SqlFct & vbCrLf _
            & SqlState & " - " & SqlErr
            ' A warning of class "01" or a message without state keeps the earlier numeric code,
            ' so a later informational record cannot hide a real error code.
            If Not SqlState = "" Then
                If Mid(SqlState, 1, 2) <> "01" Then
                    LastSqlNErr = NErr
                End If
            End If
        Else
            ' From the third message on, each entry is separated by a blank line, e.g. "f1 CRLF s1
            ' - e1 CRLF CRLF f2 CRLF s2 - e2 CRLF CRLF f3 CRLF s3 - e3".
            xSqlErr = _
              xSqlErr & vbCrLf _
            & vbCrLf _
            & SqlFct & vbCrLf _
            & SqlState & " - " & SqlErr
            If Not SqlState = "" Then
                If Mid(SqlState, 1, 2) <> "01" Then
                    LastSqlNErr = NErr
                End If
            End If
        End If
        ' The state starts as the first one seen, even if empty; later a non-empty state replaces
        ' it unless it is the generic "01000" warning, so the header shows the most specific
        ' latest state.
        If xSqlStateX = "" Then
            xSqlStateX = SqlState
        ElseIf Not SqlState = "" Then
            If Not SqlState = "01000" Then
                xSqlStateX = SqlState
            End If
        End If

        LastSqlErrMsg = strStored

    End Sub

    '***************************************************************************
    '* Remove0 - Einen String bis zum ersten Zero-Byte zurueckliefern, das     *
    '*           Zero-Byte selbst und alle folgenden Zeichen selbst am Stringe *
    '*           ende werden abgeschnitten! (cf. "SysIni")                     *
    '*         - Die ODBC-konformen FixedLengthStrings beinhalten immer die    *
    '*           max. moegliche Anzahl Zeichen mit blanks aufgefuellt. Zero-   *
    '*           Byte sind unzulaessig!                                        *
    '*           Um einen verarbeitungsfaehigen VB-String zu erhalten, muessen *
    '*           jetzt alle nachgestellten blanks abgeschnitten werden. Sollte *
    '*           der Fix-String selbst blanks enthalten, duerfen diese aller-  *
    '*           dings NICHT abgeschnitten werden! Also vorher noch auf Zero-  *
    '*           Byte pruefen und ev. abschneiden!                             *
    '*           --------------------------------------------------            *
    '* Rueckgabe [Name ohne Zero-Byte und alle folgenden Zeichen]             *
    '* Parameter [Name mit Zero-Byte]                                         *
    '***************************************************************************
    Private Function Remove0 _
        (ByVal s1 As String _
        ) As String

        ' Turns a fixed-length or NUL-terminated buffer into a plain string: it cuts at the first
        ' NUL, or, when there is none, trims trailing blanks.
        Dim I As Integer
        Dim Sout As String
        Dim Sin As String

        Sin = s1
        ' With a NUL present, blanks before it are kept: "ab  " & NUL & "xx" gives "ab  ", while
        ' "ab  " without NUL gives "ab".
        I = InStr(1, Sin, vbNullChar, CompareMethod.Text)
        If I > 0 Then
            ' A NUL in the first position gives an empty result, which is how an empty driver
            ' buffer comes back.
            If I = 1 Then
                Sout = ""
            Else
                Sout = Mid(Sin, 1, I - 1)
            End If
        Else
            Sout = RTrim(Sin)
        End If

        Remove0 = Sout

    End Function

    '**********************************************************************
    '* Set_ErrInfo - Die von einer ODBC-Funktion abgesetzten ERROR-Codes  *
    '*             - und Meldungen sammeln; die ODBC-Fehlermeldung wird   *
    '*             - durch Sammeln und ev. Loeschen von Mehrfachfehlern   *
    '*               in der Sequenz verjuengt                             *
    '*                                  --------------                    *
    '* Rueckgabe  0 = kein Fehler, -1 = Fehler ohne eigenen Fehlercode,   *
    '*                sonst gemappter Fehlercode                          *
    '* Parameter  Dbc = Datenbankconnect-Deskriptor                       *
    '*            Stmt = Statement-Deskriptor                             *
    '*            SqlFct = Fehlermeldungsziel-FctName                     *
    '*            IgnoreState = SqlState, dessen Meldung unterdrueckt     *
    '*                          wird                                      *
    '* indir.Parameter  Fehlervar.: xSqlState , xSqlErr, SqlFct           *
    '*                                                                    *
    '* Externe Funktionen                                                 *
    '*                                                                    *
    '* Remove0()                                                          *
    '* PutErrMsg()                                                        *
    '**********************************************************************
    Private Function Set_ErrInfo _
        (ByVal rcode As Short _
        , ByVal dbc As IntPtr _
        , ByVal Stmt As IntPtr _
        , ByVal SqlFct As String _
        , Optional ByVal IgnoreState As String = "" _
        ) As Integer

        ' Reads every diagnostic record for a failed or warning ODBC call, maps the driver's
        ' native codes to this layer's numbers, queues the texts and returns the number the caller
        ' should report.
        Dim IsOk As Short
        Dim SQLErrCode As Integer
        Dim i As Integer
        Dim xs1 As String
        Dim xs2 As String
        Dim SqlState As New VB6.FixedLengthString(6)
        Dim SqlMessage As New VB6.FixedLengthString(1024 + 1)
        Dim MyErr As Integer

        ' Default result -1 is returned for the fixed cases below that set no other code; a call
        ' with SQL_SUCCESS would land in Case Else and also give -1, so callers pass only
        ' non-success codes.
        MyErr = -1
        Select Case rcode
            Case SQL_SUCCESS_WITH_INFO, SQL_ERROR
                'Alle verursachten(!) Sql-Errors/Warnings ablesen
                i = 0
                ' SQLError hands out the next record on each call and reports SQL_NO_DATA_FOUND
                ' once none are left, so the loop ends on that result or on any failure of
                ' SQLError itself.
                Do
                    i = i + 1
                    ' Assigning one blank refills the fixed-length buffer with spaces, so text
                    ' from the previous record cannot show through a shorter message.
                    SqlMessage.Value = " "
                    'Value und Address v. SqlState steht fest.
                    '(s. Prototype!)
                    IsOk = SqlError(SqlEnv, dbc, Stmt, SqlState.Value, SQLErrCode, SqlMessage.Value, Len(SqlMessage.Value) - 1, 0)
                    If IsOk = SQL_SUCCESS Then
                        'Einen Meldungssatz uebernommen; jetzt ev. speichern
                        xs1 = Remove0(SqlState.Value)
                        ' Im Falle von MS-Error auf FHD-Error mappen, weil im HLI sonst
                        ' kein Connectfall beim Connect wg. Passwortfehler erkannt wird
                        If rcode = SQL_ERROR Then
                            If USE_MSSQL Then
                                Select Case xs1
                                    Case "23000"
                                        ' Integrity constraint vaioliation)
                                        SQLErrCode = -193
                                End Select
                            ElseIf USE_FBSQL Then
                                ' Firebird Connect:
                                ' No permission for... vom Firebird-ODBC-Client mit dieser Meldung vor dem interaktiven User-ID Prompt ablehnen
                                If SQLErrCode = -902 And xs1 = "08004" Then
                                    ' For native -902 with state "08004", only this message text
                                    ' turns the code into -103; other -902 messages keep -902.
                                    If InStr(1, SqlMessage.Value, "Your user name and password are not defined", CompareMethod.Text) > 0 Then
                                        SQLErrCode = -103
                                    End If
                                ElseIf SQLErrCode = -803 And xs1 = "23000" Then
                                        ' Verletzung von (auch `zusammengesetzten`) Eindeutigkeitsbedingungen
                                        ' (Fehler kommt vom Firebird-ODBC-Client)
                                        SQLErrCode = -193
                                ElseIf SQLErrCode = -530 And xs1 = "23000" Then
                                    ' Verletzung einer Referenzierungsbedingung
                                    ' (Fehler kommt vom Firebird-ODBC-Client)
                                    SQLErrCode = -198
                                ElseIf SQLErrCode = -204 And xs1 = "42S02" Then
                                    ' Tabelle bzw. Objekt existiert nicht
                                    SQLErrCode = -141
                                End If
                            Else
                                Select Case SQLErrCode
                                    Case -308
                                        ' "Connection rejected by remote side."
                                        SQLErrCode = -101
                                End Select
                            End If
                        End If
                        ' Ev. (siehe SqlESQLCODE() in ABLock0.CPY) mappen...
                        If SQLErrCode = 0 Then
                            Select Case xs1
                                Case "01S03"
                                    SQLErrCode = 100
                                Case "01004"
                                    SQLErrCode = 101
                                Case Else
                                    SQLErrCode = -1
                            End Select
                        End If
                        ' The first record always sets the result; later records replace it only
                        ' when they are not "01" warnings. Example: records "01004" (101) then
                        ' "23000" (-193) return -193, but "23000" then "01004" also return -193.
                        If i = 1 Then
                            MyErr = SQLErrCode
                        ElseIf Mid(xs1, 1, 2) <> "01" Then
                            MyErr = SQLErrCode
                        End If

                        ' Wenn konkreter SQLState mit IgnoreState die Meldungsausgabe/Fehlerkodeliefe-
                        ' rung unterdr.soll zieht die Sperrung der Fehlermeld.des zugeh.Satzes nach sich 
                        If xs1 = IgnoreState Then
                            MyErr = 0
                        Else
                            'Meldungsausschrift auseinandersortieren...
                            xs2 = Remove0(SqlMessage.Value)
                            If USE_MSSQL Then
                                xs2 = Replace(xs2, "[Microsoft][ODBC SQL Server Driver]", "", 1, 1)
                                xs2 = Replace(xs2, "[SQL Server]", "", 1, 1)
                            ElseIf USE_FBSQL Then
                                xs2 = Replace(xs2, "[ODBC Firebird Driver]", "", 1, 1)
                                xs2 = Replace(xs2, "[Firebird]", "", 1, 1)
                            Else
                                xs2 = Replace(xs2, "[Sybase][ODBC Driver]", "", 1, 1)
                                xs2 = Replace(xs2, "[Adaptive Server Anywhere]", "", 1, 1)
                                xs2 = Replace(xs2, "[SQL Anywhere]", "", 1, 1)
                            End If
                            If Left(xs2, 2) = ": " Then xs2 = Mid(xs2, 3)

                            'Meldung speichern...(PutErrMsg())
                            PutErrMsg(SqlFct, xs1, xs2, SQLErrCode)
                        End If
                    ElseIf IsOk = SQL_NO_DATA_FOUND Then
                        Exit Do
                    Else
                        'Irgendein(!) Defektfall
                        PutErrMsg(SqlFct, "", "SQLError() - Error: " & CStr(IsOk), -1)
                        Exit Do
                    End If
                Loop
            ' Return codes that have no diagnostic records get a fixed pseudo-state "S1000" and a
            ' text, and the result stays -1.
            Case SQL_INVALID_HANDLE
                PutErrMsg(SqlFct, "S1000", "INVALID HANDLE", -1)
            Case SQL_STILL_EXECUTING
                PutErrMsg(SqlFct, "S1000", "STILL EXECUTING", -1)
            Case SQL_NEED_DATA
                PutErrMsg(SqlFct, "S1000", "NEED DATA", -1)
            ' End of data is queued as state "02000" with code 100 and returned as 100, which
            ' FetchCursor passes on to signal that no row is left.
            Case SQL_NO_DATA_FOUND
                PutErrMsg(SqlFct, "02000", "No data found", 100)
                MyErr = 100
            Case Else
                PutErrMsg(SqlFct, "S1000", "UNKNOWN ERROR: " & CStr(rcode), -1)
        End Select

        Set_ErrInfo = MyErr

    End Function

    ''' <summary>
    ''' Copies one bound column of a fetched row into the caller's string and returns 0, or 101 when
    ''' data was cut. ind receives the full length only when the caller's BufLen was too small. The
    ''' string must already be long enough, since the Mid statement overwrites characters but never
    ''' lengthens the string.
    ''' </summary>
    Private Function ByteArrayToBuf _
        (ByVal StmtIndex As Integer _
        , ByVal cCol As Integer _
        , ByRef ind As Short _
        , ByRef buf As String _
        , ByVal BufLen As Integer _
        ) As Integer

        Dim slen As Integer
        Dim retval As Integer
        Dim bLen As Integer
        Dim rLen As Integer
        Dim Index As Integer
        Dim IsBinary As Boolean
        Dim i1 As Integer
        Dim i2 As Integer
        Dim i3 As Integer

        Index = StmtIndex
        ind = 0
        retval = 0
        With SqlStmt(Index)
            ' For "C3" with one column, the shared buf_8k is the bound buffer, so its length
            ' fields are used instead of the slot's column entry.
            If .Curs = "C3" And .Cols = 1 Then
                rLen = buf_8k.rLen
                bLen = MAX_BUFLEN_8k
            Else
                ' Only wide character columns are decoded two bytes per character, and only while
                ' USE_UNICODE is set, matching BindColumns binding them as SQL_C_WCHAR.
                Select Case .buf(cCol).sqlType
                    Case SQL_WVARCHAR, SQL_WCHAR
                        IsBinary = USE_UNICODE
                End Select
                rLen = .buf(cCol).rLen
                bLen = .buf(cCol).bLen
            End If
            ' rLen holds the length indicator the driver wrote at fetch time; a NULL value comes
            ' back as a string starting with NUL and ind 0, so it looks the same as an empty
            ' value.
            Select Case rLen
                Case SQL_NULL_DATA
                    '-1: Das von ODBC-"fetchn" vorgefundene Spaltenelement ist NULL
                    '    -> die Daten sind abzulegen und der fetch() fuer die "NULL"-Spalte
                    '       muss akzeptiert werden
                    'Anmerkung: -1 ist KEIN ODBC-Unterscheidungsfall, wenn die geholten Spalten-
                    '           elemente CHAR oder VARCHAR-basic sind.
                    Mid(buf, 1, 1) = vbNullChar
                    ByteArrayToBuf = retval
                    Exit Function
                ' With no total length available, the copy takes the buffer minus its two spare
                ' bytes, e.g. 8192 of 8194 for buf_8k.
                Case SQL_NO_TOTAL
                    'Das "Anzahl Bytes" ist nicht bestimmbar(ist auch eine Fehlersituation
                    slen = bLen - 2
                Case Else
                    '-9,-8? -> LONGVARBIN, LONGVARCHAR
                    If rLen < 1 Then
                        Mid(buf, 1, 1) = vbNullChar
                        ByteArrayToBuf = retval
                        Exit Function
                    End If
                    ' An indicator at or above the buffer length means the driver had more data
                    ' than fit, so the copy takes the whole buffer and reports 101; e.g. bLen 34
                    ' and rLen 40 copy 34 bytes.
                    If rLen < bLen Then
                        slen = rLen
                    Else
                        retval = 101
                        slen = bLen
                    End If
            End Select
            ' Byte count becomes character count for wide data: 10 bytes give 5 characters.
            If IsBinary Then slen = slen \ 2
            ' When the caller's buffer is smaller, the result is cut to BufLen, 101 is returned
            ' and ind gets the full character count masked to 15 bits, e.g. 40000 becomes 7232.
            If slen > BufLen Then
                retval = 101
                ind = slen And &H7FFF
                slen = BufLen
            End If
            If .Curs = "C3" And .Cols = 1 Then
                CopyArrayToString(buf, buf_8k.b(0), slen)
            ElseIf IsBinary Then
                ' Builds each UTF-16 code unit from a byte pair, low byte first: bytes 41 00 give
                ' code 65, "A"; i3 starts at 0 and counts output characters.
                For i1 = 1 To slen * 2 Step 2
                    i2 = .buf(cCol).b(i1)
                    i2 = i2 * 256
                    i2 = i2 + .buf(cCol).b(i1 - 1)
                    i3 = i3 + 1
                    Mid(buf, i3, 1) = ChrW(i2)
                Next
            Else
                CopyArrayToString(buf, .buf(cCol).b(0), slen)
            End If
        End With
        ' When the data fills the caller's whole string, the NUL overwrites its last character, so
        ' a string of length 10 filled with 10 characters shows 9; otherwise the NUL goes right
        ' after the data.
        If slen = BufLen AndAlso buf.Length = BufLen Then
            Mid(buf, slen, 1) = vbNullChar
        Else
            Mid(buf, slen + 1, 1) = vbNullChar
        End If
        ByteArrayToBuf = retval

    End Function

    ''' <summary>
    ''' Copies every column of the current row into BufArray(1) to BufArray(FieldCount) as
    ''' single-byte text, with no wide decoding, no "C3" special case and no length indicator. Each
    ''' element must already be long enough for the Mid statement.
    ''' </summary>
    Private Function ByteArraysToBufArrays _
        (ByVal StmtIndex As Integer _
        , ByVal FieldCount As Integer _
        , ByRef BufArray() As String _
        , ByVal BufLen As Integer _
        ) As Integer
        ' function ByteArraysToBufArrays - Alle Spaltenelemete eines FETCH(n) aus SqlStmt[Index].buf[i].b in
        '                            den Speicher bzw. unbed.zw.Speicherelem.BufArray(i) kopieren
        ' Rückgabe;     0 - fehlerfrei
        '             101 - Nutzdaten mind. einmal gekürzt
        ' Parameter:    StmtIndex - 
        '               FieldCount - 
        '               BufArray() - Auf Stingspeicher übergebende Variable, hier NICHT als ByVal!
        '               BufLen -    Anzahl Bytes, die nur in den einzelnen BufArray(i) zusammengetragen
        '                           werden können. Das Array selbst ist eine unbed.geschaffene Verein-
        '                           barung des Aufrufers, die nur stimmen muss, daR FieldCount an
        '                           BufArray übergeben antisprechend oft indiziert werden kann
        '
        ' Externe Funktionen: keine

        Dim slen As Integer ' Anz.zu kopierender Bytes !a lt BufLen
        Dim retval As Integer ' Fehlercode
        Dim bLen As Integer
        Dim rLen As Integer
        Dim Index As Integer ' Temp.-Wert; Array-Indizierungen, hier oberaus lesbarer Code
        Dim i As Integer ' Zaehler und Index, eine bessere Idee ... jederzeit willkommen ...

        Index = StmtIndex
        retval = 0
     ' A single cut column makes the whole call return 101; the value is never reset within the
     ' loop.
     With SqlStmt(Index)
        For i = 1 To FieldCount
            'Einzelspaltenelementangaben
            rLen = .buf(i).rLen
            bLen = .buf(i).bLen
            'Fehlertests f. Attribut -9,-8??
            Select Case rLen
                Case SQL_NULL_DATA
                    '-1: Das von ODBC-"fetchn" vorgefundene Spaltenelement ist NULL
                    '    -> die Daten sind abzulegen und der fetch() fuer die "NULL"-Spalte
                    '       muss akzeptiert werden
                    'Anmerkung: -1 ist KEIN ODBC-Unterscheidungsfall, wenn die geholten Spalten-
                    '           elemente CHAR oder VARCHAR-basic sind.
                    Mid(BufArray(i), 1, 1) = vbNullChar

                    'Nächste Spalte ansprechen
                    Continue For
                    
                ' Unlike ByteArrayToBuf, a missing total length copies the full buffer length
                ' here, including the two spare bytes.
                Case SQL_NO_TOTAL
                    'Das "Anzahl Bytes" ist nicht bestimmbar(ist auch eine Fehlersituation
                    slen = bLen
                Case Else
                    '-9,-8? -> LONGVARBIN, LONGVARCHAR
                    If rLen < 1 Then
                        Mid(BufArray(i), 1, 1) = vbNullChar
                        ' Nächste Spalte ansprechen
                        Continue For
                    End If
                    ' Same rule as ByteArrayToBuf: an indicator not below the buffer length means
                    ' the driver cut the value, e.g. bLen 34 with rLen 34 copies 34 bytes and
                    ' reports 101.
                    If rLen < bLen Then
                        slen = rLen
                    Else
                        retval = 101
                        slen = bLen
                    End If
            End Select
            ' Per element, BufLen caps the copy, so a 102-byte column with BufLen 80 yields 80
            ' characters and 101.
            If slen > BufLen Then
                retval = 101
                slen = BufLen
            End If
            'Kopieren, Resultat i.n.C.
            CopyArrayToString(BufArray(i), .buf(i).b(0), slen)
            'Abstoppen
            If slen = BufLen Then
                Mid(BufArray(i), slen, 1) = vbNullChar
            Else
                Mid(BufArray(i), slen + 1, 1) = vbNullChar
            End If
        Next i
     End With
        ByteArraysToBufArrays = retval

    End Function

    ''' <summary>
    ''' Switches the Firebird-specific branches on or off for error mapping, prefix stripping and
    ''' literal handling; set it before connecting so connect errors are mapped.
    ''' </summary>
    Public Property UseFBSQL() As Boolean
        Get
            UseFBSQL = USE_FBSQL
        End Get
        Set(ByVal Value As Boolean)
            USE_FBSQL = Value
        End Set
    End Property

    ''' <summary>
    ''' Switches the MSSQL branches on or off, which also turns non-Latin-1 literals into N'...'
    ''' literals instead of UNISTR calls.
    ''' </summary>
    Public Property UseMSSQL() As Boolean
        Get
            UseMSSQL = USE_MSSQL
        End Get
        Set(ByVal Value As Boolean)
            USE_MSSQL = Value
        End Set
    End Property

    Public Property DsnName() As String
        Get
            DsnName = OdbcDsn
        End Get
        Set(ByVal Value As String)
            ' Only the first colon is replaced: "a:b:c" is stored as "a-b:c" and used that way in
            ' the DSN= part of the connection string.
            OdbcDsn = Replace(Value, ":", "-", 1, 1)
        End Set
    End Property

    Public Property ConName() As String
        Get
            ConName = HliCon
        End Get
        Set(ByVal Value As String)
            HliCon = Value
        End Set
    End Property

    ''' <summary>
    ''' Closes the open result set and then unbinds the columns, stopping at the first step that
    ''' fails and returning Set_ErrInfo's mapped code, or 0.
    ''' </summary>
    Private Function Sql_CloseStmt _
        (ByVal Stmt As IntPtr _
        ) As Integer

        Dim IsOK As Short

        IsOK = SQLFreeStmt(Stmt, SQL_CLOSE)
        If IsOK <> SQL_SUCCESS Then
            Sql_CloseStmt = Set_ErrInfo(IsOK, SqlDbc, Stmt, "SQLFreeStmt(SQL_CLOSE)")
        Else
            IsOK = SQLFreeStmt(Stmt, SQL_UNBIND)
            If IsOK <> SQL_SUCCESS Then
                Sql_CloseStmt = Set_ErrInfo(IsOK, SqlDbc, Stmt, "SQLFreeStmt(SQL_UNBIND)")
            Else
                Sql_CloseStmt = 0
            End If
        End If

    End Function

    ''' <summary>
    ''' Frees the statement handle and always sets the caller's variable to IntPtr.Zero, even on
    ''' failure; the slot lookups rely on a zero handle to mean "not open".
    ''' </summary>
    Private Function Sql_DropStmt _
        (ByRef Stmt As IntPtr _
        , Optional ByVal IgnoreState As String = "" _
        ) As Integer

        Dim IsOK As Short

        IsOK = SQLFreeStmt(Stmt, SQL_DROP)
        If IsOK <> SQL_SUCCESS Then
            Sql_DropStmt = Set_ErrInfo(IsOK, SqlDbc, Stmt, "SQLFreeStmt(SQL_DROP)", IgnoreState)
        Else
            Sql_DropStmt = 0
        End If
        ' Because Stmt is ByRef, passing SqlStmt(i).SqlStmt clears the slot's own handle field.
        Stmt = IntPtr.Zero

    End Function

    ''' <summary>
    ''' Runs one SQL text on a temporary handle and frees it again. It returns 0 on success, 1 when
    ''' the driver added information (the text is still queued for GetErrMsg), or the mapped error
    ''' code; it needs ConnectDatabase first.
    ''' </summary>
    Public Function ExecuteStatement(ByVal xsql As String) As Integer

        Dim Stmt As IntPtr
        Dim IsOK As Short
        Dim RtnCode As Integer

        IsOK = SQLAllocStmt(SqlDbc, Stmt)
        If IsOK <> SQL_SUCCESS Then
            ' No handle exists yet, so diagnostics are read with a null statement handle from the
            ' connection.
            ExecuteStatement = Set_ErrInfo(IsOK, SqlDbc, SQL_NULL_STMT, "SQLAllocStmt()")
            Exit Function
        End If

        ' String literals are rewritten for the active driver before execution, see
        ' ConvertToUnicodeSQL.
        xsql = ConvertToUnicodeSQL(xsql)
        ' An explicit NUL is appended and SQL_NTS tells the driver to read up to it.
        IsOK = SQLExecDirect(Stmt, xsql & vbNullChar, SQL_NTS)
        Select Case IsOK
            Case SQL_SUCCESS
                ExecuteStatement = 0
            Case SQL_SUCCESS_WITH_INFO
                RtnCode = Set_ErrInfo(IsOK, SqlDbc, Stmt, "SQLExecDirect()")
                ExecuteStatement = 1
            Case Else
                ExecuteStatement = Set_ErrInfo(IsOK, SqlDbc, Stmt, "SQLExecDirect()")
        End Select
        ' The result of the drop is not checked, and a failure with state "S1000" is not queued,
        ' so the execution's return value stands.
        Sql_DropStmt(Stmt, "S1000")

    End Function

    ''' <summary>
    ''' Rewrites single-quoted literals that hold characters above code 255 so the server receives
    ''' them as Unicode; the Firebird dialect is passed through unchanged, and without USE_UNICODE
    ''' such characters become "?".
    ''' </summary>
    Private Function ConvertToUnicodeSQL(ByVal xsql As String) As String

        Dim Unclosed As Boolean
        Dim i As Integer
        Dim p1 As Integer
        Dim p2 As Integer
        Dim Literals As New List(Of String)
        Dim UniStr As String
        Dim Literal As String

        If USE_FBSQL Then Return xsql
        If Not USE_UNICODE Then Return ReplaceUnicodeChar(xsql)

        'Alle Stringliterale des Statements sammeln
        Do
            Unclosed = False
            p1 = InStr(p2 + 1, xsql, "'", CompareMethod.Binary)
            If p1 = 0 Then Exit Do
            Unclosed = True
            p2 = InStr(p1 + 1, xsql, "'", CompareMethod.Binary)
            If p2 = 0 Then Exit Do
            Literal = Mid(xsql, p1, p2 - p1 + 1)
            If Literal <> "''" AndAlso Not Literals.Contains(Literal) Then
                Literals.Add(Literal)
            End If
        Loop
        'Nicht abgeschlossenes Literal: Statement unveraendert lassen
        If Unclosed Then Return xsql

        ' Only literals with a character above 255 change, and Replace changes every occurrence of
        ' that literal text in the statement, e.g. 'xy' becomes N'xy' in the USE_MSSQL branch.
        For i = 0 To Literals.Count - 1
            If ContainsUnicodeChar(Literals(i)) Then
                If USE_MSSQL Then
                    xsql = Replace(xsql, Literals(i), "N" & Literals(i))
                Else
                    UniStr = AnywhereUniStr(Literals(i))
                    xsql = Replace(xsql, Literals(i), UniStr)
                End If
            End If
        Next i

        Return xsql

    End Function

    ''' <summary>
    ''' Turns a quoted literal into a UNISTR call with one four-digit hex escape per character; the
    ''' first and last characters, the quotes, are skipped.
    ''' </summary>
    Private Function AnywhereUniStr(ByVal s As String) As String

        Dim Chars() As Char = s.ToCharArray()
        Dim Code As Integer
        Dim i As Integer
        Dim Result As String = "UNISTR('"

        For i = 1 To Chars.Length - 2
            Code = AscW(Chars(i))
            Result = Result & "\u" & Right("000" & Hex(Code), 4)
        Next i
        Result &= "')"

        Return Result

    End Function

    ''' <summary>
    ''' True as soon as one UTF-16 code unit lies above 255, i.e. outside Latin-1; an empty string
    ''' gives False.
    ''' </summary>
    Private Function ContainsUnicodeChar(ByVal s As String) As Boolean

        Dim c As Char
        Dim Chars() As Char = s.ToCharArray()
        Dim Code As Integer

        For Each c In Chars
            Code = AscW(c)
            If Code > 255 Then Return True
        Next

        Return False

    End Function

    ''' <summary>
    ''' Replaces each UTF-16 code unit above 255 with "?", one per unit, so a character built from a
    ''' surrogate pair becomes "??"; the string length never changes.
    ''' </summary>
    Private Function ReplaceUnicodeChar(ByVal s As String) As String

        Dim c As Char
        Dim Code As Integer
        Dim i As Integer

        If s = "" Then Return s

        For i = 1 To s.Length
            c = CChar(Mid(s, i, 1))
            Code = AscW(c)
            If Code > 255 Then
                Mid(s, i, 1) = "?"
            End If
        Next i

        Return s

    End Function

    ''' <summary>
    ''' Reads one column of the current row of a cursor into buf; Index counts from 0, columns in
    ''' the slot from 1. It returns -180 for a declared but unopened cursor, -170 for an unknown
    ''' name, -188 for an index beyond the column count, otherwise ByteArrayToBuf's 0 or 101.
    ''' </summary>
    Public Function GetField _
        (ByVal Curs As String _
        , ByVal Index As Integer _
        , ByRef ind As Short _
        , ByRef buf As String _
        , ByVal BufLen As Integer _
        ) As Integer

        Dim i As Integer
        Dim cCol As Integer

        ' The first slot whose cursor name matches (ignoring case) decides; the loop ends with i =
        ' MAX_STMT + 1, i.e. 4, when no slot matches.
        For i = 1 To MAX_STMT
            If SqlStmt(i).Curs = Curs Then
                If SqlStmt(i).SqlStmt = 0 Then
                    GetField = -180 ' Cursor  nicht open
                    Exit Function
                Else
                    Exit For
                End If
            End If
        Next i
        If i > MAX_STMT Then
            GetField = -170 ' Cursor  nicht deklariert
            Exit Function
        End If

        ' Index 0 is column 1, so with 3 columns the valid indexes are 0 to 2 and Index 3 gives
        ' -188.
        cCol = Index + 1
        If cCol > SqlStmt(i).Cols Then
            GetField = -188
        Else
            GetField = ByteArrayToBuf(i, cCol, ind, buf, BufLen)
        End If

    End Function

    ''' <summary>
    ''' Reads all columns of the current row at once; the same lookup codes apply as in GetField,
    ''' and FieldCount must equal the column count.
    ''' </summary>
    Public Function GetFields _
        (ByVal Curs As String _
        , ByVal FieldCount As Integer _
        , ByRef BufArray() As String _
        , ByVal BufLen As Integer _
        ) As Integer

        Dim i As Integer

        For i = 1 To MAX_STMT
            If SqlStmt(i).Curs = Curs Then
                If SqlStmt(i).SqlStmt = 0 Then
                    GetFields = -180 ' Cursor  nicht open
                    Exit Function
                Else
                    Exit For
                End If
            End If
        Next i
        If i > MAX_STMT Then
            GetFields = -170 ' Cursor  nicht deklariert
            Exit Function
        End If

        ' FieldCount must equal the number of result columns, otherwise -188 is returned.
        If FieldCount <> SqlStmt(i).Cols Then
            GetFields = -188
        Else
            ' BufArray must be indexable from 1 to FieldCount, since index 0 is never written.
            GetFields = ByteArraysToBufArrays(i, FieldCount, BufArray, BufLen)
        End If

    End Function

    ''' <summary>
    ''' Binds each column buffer of a slot to its statement handle before a fetch. Both fetch
    ''' methods call it before every fetch and call UnpinColumns right after, so each fetch works on
    ''' a fresh binding. It returns SQL_SUCCESS, -86 for no columns, or the mapped code of the first
    ''' failing bind.
    ''' </summary>
    Private Function BindColumns _
        (ByVal StmtIndex As Integer _
        ) As Integer

        Dim i As Short
        Dim SQLBuflen As Integer
        Dim SQL_CTYPE As Short
        Dim rc As Short
        Dim ErrFct As String
        Dim ErrMy As Integer
        Dim Stmt As Integer ' Temp.-Wert; Array-Indizierungen, hier oberaus lesbarer Code

        Stmt = StmtIndex

        ' A slot without columns, e.g. after DropStatement reset Cols, is refused with -86 and a
        ' queued message.
        If SqlStmt(Stmt).Cols < 1 Then '.cols = 0!
            ErrFct = "SQLBindCol(" & CStr(SqlStmt(Stmt).Cols) & ")"
            ErrMy = -86
            PutErrMsg(ErrFct, "S1000", "Column error in BindColumns()", ErrMy)
            BindColumns = ErrMy
            Exit Function
        ElseIf SqlStmt(Stmt).Curs = "C3" And SqlStmt(Stmt).Cols = 1 Then
                ' "C3" with one column binds column 1 as character data into buf_8k with the full
                ' 8194-byte length.
                SQLBuflen = MAX_BUFLEN_8k
                i = 1
                SQL_CTYPE = SQL_C_CHAR
                rc = SQLBindCol(SqlStmt(Stmt).SqlStmt, i _
                   , SQL_CTYPE, PinBuffer(SqlStmt(Stmt), buf_8k.b), SQLBuflen, PinIndicator(SqlStmt(Stmt), i))
                If rc <> SQL_SUCCESS Then
                    ErrFct = "SQLBindCol(" & CStr(i) & ")"
                    BindColumns = Set_ErrInfo(rc, SqlDbc _
                       , SqlStmt(Stmt).SqlStmt, ErrFct)
                    Exit Function
                End If
        Else
            For i = 1 To SqlStmt(Stmt).Cols
                SQLBuflen = SqlStmt(Stmt).buf(i).bLen
                ' The driver converts each column into the C type given here, so numbers and dates
                ' arrive as text, and wide columns arrive as UTF-16 only while USE_UNICODE is set.
                Select Case SqlStmt(Stmt).buf(i).sqlType
                    Case SQL_WVARCHAR, SQL_WCHAR
                        If USE_UNICODE Then
                            SQL_CTYPE = SQL_C_WCHAR
                        Else
                            SQL_CTYPE = SQL_C_CHAR
                        End If
                    Case Else
                        SQL_CTYPE = SQL_C_CHAR
                End Select
                ' The length bound is the bLen stored in the slot, which OpenCursor or a later
                ' DescribeColumns set; the indicator receives the length that ByteArrayToBuf
                ' reads.
                rc = SQLBindCol(SqlStmt(Stmt).SqlStmt, i _
                   , SQL_CTYPE, PinBuffer(SqlStmt(Stmt), SqlStmt(Stmt).buf(i).b), SQLBuflen _
                   , PinIndicator(SqlStmt(Stmt), i))
                If rc <> SQL_SUCCESS Then
                    'ev. Messages expandieren und Funktion verlassen
                    ErrFct = "SQLBindCol(" & CStr(i) & ")"
                    BindColumns = Set_ErrInfo(rc, SqlDbc _
                       , SqlStmt(Stmt).SqlStmt, ErrFct)
                    Exit Function
                End If
            Next i
        End If
        BindColumns = SQL_SUCCESS

    End Function

    ''' <summary>
    ''' Replaces the data of each column buffer with a descriptor "size type nullable name", so a
    ''' following GetField or GetFields returns the column descriptions instead of row data. The
    ''' three numbers are right-aligned in four characters, e.g. size 20, type 12, nullable 1, name
    ''' NAME gives "  20  12   1NAME".
    ''' </summary>
    Private Function DescribeColumns _
        (ByVal StmtIndex As Integer _
        ) As Integer

        Dim NameLen As Short
        Dim sqlType As Short
        Dim ScaleMemo As Short
        Dim NullableMemo As Short
        Dim ColSize As Integer
        Dim SqlName As String
        Dim MyErr As Integer
        Dim Index As Integer
        Dim NamePart As String
        Dim SizePart As String
        Dim TypePart As String
        Dim slen As Integer
        Dim B1Len As Integer
        Dim i1 As Integer
        Dim i As Short
        Dim rc As Short
        Dim ErrFct As String

        Index = StmtIndex

        ' Same guard as BindColumns: without columns there is nothing to describe, and -86 is
        ' returned.
        If SqlStmt(Index).Cols < 1 Then '.cols = 0!
            ErrFct = "SQLDescribeCol(" & CStr(SqlStmt(Index).Cols) & ")"
            MyErr = -86
            PutErrMsg(ErrFct, "S1000", "Column error in DescribeColumns()", MyErr)
            DescribeColumns = MyErr
            Exit Function
        End If

        If SqlStmt(Index).Curs = "C3" And SqlStmt(Index).Cols = 1 Then
            i = 1
            ' The name buffer is prefilled with NULs and its size of 64 is passed, so Remove0 cuts
            ' the name at the driver's terminator.
            SqlName = StrDup(64, vbNullChar)
            rc = SQLDescribeCol(SqlStmt(Index).SqlStmt, i, SqlName, 64, NameLen, sqlType, ColSize, ScaleMemo, NullableMemo)
            If rc <> SQL_SUCCESS Then
                ErrFct = "SQLDescribeCol(" & CStr(i) & ")"
                DescribeColumns = Set_ErrInfo(rc, SqlDbc, SqlStmt(Index).SqlStmt, ErrFct)
                Exit Function
            End If
            ' Sizes above 9999 are shown as "9999" so the field keeps four characters; NamePart
            ' holds the size and SizePart the nullable flag.
            If ColSize > 9999 Then
                NamePart = "9999"
            Else
                NamePart = Right(Space(3) & ColSize, 4)
            End If
            TypePart = Right(Space(3) & sqlType, 4)
            SizePart = Right(Space(3) & NullableMemo, 4)
            SqlName = NamePart & TypePart & SizePart & Remove0(SqlName)
            ' The descriptor is written byte by byte with Asc, and rLen is set to its length so
            ' ByteArrayToBuf copies exactly that many bytes.
            For i1 = 1 To Len(SqlName)
                buf_8k.b(i1 - 1) = Asc(Mid(SqlName, i1, 1))
                buf_8k.rLen = Len(SqlName)
            Next i1
        Else
            For i = 1 To SqlStmt(Index).Cols
                SqlName = StrDup(64 + 2, vbNullChar)
                rc = SQLDescribeCol(SqlStmt(Index).SqlStmt, i, SqlName, 64, NameLen, sqlType, ColSize, ScaleMemo, NullableMemo)
                If rc <> SQL_SUCCESS Then
                    ErrFct = "SQLDescribeCol(" & CStr(i) & ")"
                    DescribeColumns = Set_ErrInfo(rc, SqlDbc, SqlStmt(Index).SqlStmt, ErrFct)
                    Exit Function
                End If
                If ColSize > 9999 Then
                    NamePart = "9999"
                Else
                    NamePart = Right(Space(3) & ColSize, 4)
                End If
                TypePart = Right(Space(3) & sqlType, 4)
                SizePart = Right(Space(3) & NullableMemo, 4)
                'ColumnElement / Spaltenelemente-Array entsprechend precharchieren
                SqlName = NamePart & TypePart & SizePart & Remove0(SqlName)
                slen = Len(SqlName)
                ' Wide columns get the descriptor as UTF-16 low byte first, the layout
                ' ByteArrayToBuf decodes; rLen is in bytes, e.g. 16 characters give rLen 32 and
                ' bLen 34, and rLen below bLen avoids the 101 code.
                If USE_UNICODE AndAlso (SqlStmt(Index).buf(i).sqlType = SQL_WVARCHAR OrElse SqlStmt(Index).buf(i).sqlType = SQL_WCHAR) Then
                    SqlStmt(Index).buf(i).rLen = slen * 2
                    B1Len = slen * 2 + 2
                    SqlStmt(Index).buf(i).bLen = B1Len
                    ' ReDim replaces the fetch buffer sized by OpenCursor, and the bLen stored
                    ' here is what BindColumns binds on the next fetch.
                    ReDim SqlStmt(Index).buf(i).b(B1Len - 1)
                    For i1 = 1 To slen
                        ' Low byte, then code divided by 256 as high byte: character code 8364
                        ' stores 172 and 32.
                        SqlStmt(Index).buf(i).b(2 * i1 - 2) = AscW(Mid(SqlName, i1, 1)) And &HFF
                        SqlStmt(Index).buf(i).b(2 * i1 - 1) = AscW(Mid(SqlName, i1, 1)) \ 256
                    Next i1
                Else
                    ' Non-wide columns store one byte per character with two spare bytes, so rLen
                    ' is always below bLen.
                    SqlStmt(Index).buf(i).rLen = slen
                    B1Len = slen + 2
                    SqlStmt(Index).buf(i).bLen = B1Len
                    ReDim SqlStmt(Index).buf(i).b(B1Len - 1)
                    For i1 = 1 To slen
                        SqlStmt(Index).buf(i).b(i1 - 1) = Asc(Mid(SqlName, i1, 1))
                    Next i1
                End If
            Next i
        End If

        DescribeColumns = SQL_SUCCESS

    End Function

    '*************
    '* Cursoren  | (s. a. postgres.ec, sql.doc und hli2informix1.vb
    '------------+---------------------------------------------------------

    '***************************************************************
    '* FORTRAN-Funktion SqlFetchCursorAbsolute() - Einen Daten-    *
    '*                  satz eines Cursors holen [bel. Abstand]    *
    '*                  --------------                             *
    '* Rueckgabe ODBCFCT4-Errorcode direkt; Buf-Info faktiv        *
    '***************************************************************

    Public Function FetchCursorAbsolute(ByVal Curs As String, ByVal xRow As Integer) As Integer

        Dim RowsFetched As Integer
        Dim rc As Short
        Dim errcode As Integer
        Dim i As Integer

        '/* ------------------------------------ *
        ' * Zugehoerige Deklaration im Speicher *
        ' * lokalisieren                        *
        ' * -----------------------------------*/
        For i = 1 To MAX_STMT
            If SqlStmt(i).Curs = Curs Then
                If SqlStmt(i).SqlStmt = 0 Then
                    FetchCursorAbsolute = -180 ' Cursor  nicht open
                    Exit Function
                Else
                    Exit For
                End If
            End If
        Next i
        If i > MAX_STMT Then
            FetchCursorAbsolute = -170 ' Cursor  nicht deklariert
            Exit Function
        End If
        '/* -------------------------------------------------------- *
        ' * Vorbereitende (bind) fuer SQLExtendedFetch() durchfuehren
        ' * -------------------------------------------------------- *
    errcode = BindColumns(i)

        If errcode <> SQL_SUCCESS Then
            FetchCursorAbsolute = errcode
            Exit Function
        End If

        'Den Datensatz fetchen
        ' -------------------- 
        rc = SQLExtendedFetch(SqlStmt(i).SqlStmt, SQL_FETCH_ABSOLUTE, _
        xRow, RowsFetched, -1)
        ' The unpin runs right after the fetch and before the result is checked, so it happens on
        ' success and failure alike.
        UnpinColumns(SqlStmt(i), buf_8k)
    ' Any result other than plain success goes through Set_ErrInfo, so a truncation warning
    ' "01004" without a native code returns 101 even though the row was fetched.
    If rc <> SQL_SUCCESS Then
        FetchCursorAbsolute = Set_ErrInfo(rc, SqlDbc, SqlStmt(i).SqlStmt, _
        "SQLExtendedFetch()")
        Exit Function
    End If

        FetchCursorAbsolute = SQL_SUCCESS
        Exit Function

    End Function
    
    '***************************************************************
    '* FORTRAN-Funktion SqlFetchCursor() - Einen Datensatz eines   *
    '*                  Cursors forward holen                      *
    '*                  --------------                             *
    '* Rueckgabe ODBCFCT4-Errorcode direkt; Buf-Info faktiv        *
    '***************************************************************

    Public Function FetchCursor(ByVal Curs As String) As Integer

        Dim rc As Short
        Dim errcode As Integer
        Dim i As Integer

        '/* ------------------------------------ *
        ' * Zugehoerige Deklaration im Speicher *
        ' * lokalisieren                        *
        ' * -----------------------------------*/
        For i = 1 To MAX_STMT
            If SqlStmt(i).Curs = Curs Then
                If SqlStmt(i).SqlStmt = 0 Then
                    FetchCursor = -180 ' Cursor  nicht open
                    Exit Function
                Else
                    Exit For
                End If
            End If
        Next i
        If i > MAX_STMT Then
            FetchCursor = -170 ' Cursor  nicht deklariert
            Exit Function
        End If

        '/* -------------------------------------------------------- *
        ' * Vorbereitende (bind) fuer SQLFetch() durchfuehren ...
        ' * -------------------------------------------------------- *
        errcode = BindColumns(i)

        If errcode <> SQL_SUCCESS Then
            FetchCursor = errcode
            Exit Function
        End If

        'Den Datensatz fetchen
    ' -------------------- 
    rc = SQLFetch(SqlStmt(i).SqlStmt)
        ' Unpinning follows every fetch, paired with the BindColumns call above.
        UnpinColumns(SqlStmt(i), buf_8k)

        If rc <> SQL_SUCCESS Then
            FetchCursor = Set_ErrInfo(rc, SqlDbc, SqlStmt(i).SqlStmt, "SQLFetch()")
            Exit Function
        End If

        FetchCursor = SQL_SUCCESS

    End Function

    '***************************************************************
    '* FORTRAN-Funktion SqlDescribeCursor()  - Alle Spalten eines
    '*                  geoeffneten Cursors beschreiben;
    '*                  die Infos stehen im SQLBuf in Form einer
    '*                  Zeichenkette von folgenden Daten zur
    '*                  Verfuegung:
    '*                     LAENGE-SDT-NULLABLE-NAME
    '*                     (je Spalte ein Element)
    '*                  --------------
    '* Rueckgabe ODBCFCT4-Errorcode direkt; SQLBuf faktiv
    '***************************************************************

    Public Function DescribeCursor(ByVal Curs As String) As Integer

        Dim errcode As Integer
        Dim i As Integer

        '/* ------------------------------------ *
        ' * Zugehoerige Deklaration im Speicher *
        ' * lokalisieren                        *
        ' * -----------------------------------*/
        For i = 1 To MAX_STMT
            If SqlStmt(i).Curs = Curs Then
                If SqlStmt(i).SqlStmt = 0 Then
                    DescribeCursor = -180 ' Cursor  nicht open
                    Exit Function
                Else
                    Exit For
                End If
            End If
        Next i
        If i > MAX_STMT Then
            DescribeCursor = -170 ' Cursor  nicht deklariert
            Exit Function
        End If
        '/* -------------------------------------------------------- *
        ' * Vorbereitende (bind) fuer SQLDescribe() durchfuehren ...
        ' * -------------------------------------------------------- *
    errcode = DescribeColumns(i)

        If errcode <> SQL_SUCCESS Then
            DescribeCursor = errcode
            Exit Function
        End If

        DescribeCursor = SQL_SUCCESS

    End Function

    '***************************************************************
    '* FORTRAN-Funktion SqlDropStatement() - Ein Statement loeschen;
    '*                  --------------
    '* Einreichen: Stmt - symbolischer Name des Statements
    '* Rueckgabe ODBCFCT4-Errorcode direkt.
    '***************************************************************

    Public Function DropStatement(ByVal Stmt As String) As Integer

        Dim i As Integer
        Dim ErrCode As Integer

        '/* ------------------------------------ *
        ' * Zugehoerige Deklaration im Speicher *
        ' * lokalisieren                        *
        ' * -----------------------------------*/
        For i = 1 To MAX_STMT
            If SqlStmt(i).Stmt = Stmt Then
                If SqlStmt(i).SqlStmt = 0 Then '                SqlGetStmtType(Symbol) oder
                    DropStatement = -180 ' Cursor  nicht open,   SqlOpenCursor() nicht erfolgt?
                    Exit Function
                Else
                    Exit For
                End If
            End If
        Next i

        If i > MAX_STMT Then
            DropStatement = -170 ' Cursor  nicht deklariert
            Exit Function
        End If

        'fertig - ueberzaehlige Statements.loeschoperieren
        ' -------------------- 
        ErrCode = Sql_DropStmt(SqlStmt(i).SqlStmt)

        ' A non-zero column count counts as True; the shared buf_8k is released along with this
        ' slot's buffers, and the slot name, SQL and column count are cleared while the cursor
        ' name stays.
        If SqlStmt(i).Cols Then
            'In vorausgehenden OpenCursor eingerichtete fetch-Puffer,
            'describe-Puffer freigeben.
            'Cursorname im Deklarationsfilar freigeben.

            'freigeben ist erst noetig, wenn es bed.geschafft wurde
            If buf_8k.b IsNot Nothing Then buf_8k.b = Nothing
            If SqlStmt(i).buf IsNot Nothing Then SqlStmt(i).buf = Nothing
            SqlStmt(i).Cols = 0
            SqlStmt(i).Stmt = ""
            SqlStmt(i).xsql = ""
        End If
        DropStatement = ErrCode

    End Function

    '***************************************************************
    '* FORTRAN-Funktion SqlCloseCursor() - Einen Cursor loeschen;
    '*                  --------------
    '* Eireichen: Schluessel: Ein Symbolischer Name ist 8      *
    '*            Stellen lang.
    '* Rueckgabe ODBCFCT4-Errorcode direkt.
    '***************************************************************

    Public Function CloseCursor(ByVal Curs As String) As Integer

        Dim i As Integer

        '/* ------------------------------------ *
        ' * Zugehoerige Deklaration im Speicher *
        ' * lokalisieren                        *
        ' * -----------------------------------*/
        For i = 1 To MAX_STMT
            If SqlStmt(i).Curs = Curs Then
                If SqlStmt(i).SqlStmt = 0 Then
                    CloseCursor = -180 ' Cursor nicht open,
                    Exit Function   '              SqlOpenCursor() nicht erfolgt?
                Else
                    Exit For
                End If
            End If
        Next i

        If i > MAX_STMT Then
            CloseCursor = -170 ' Cursor nicht deklariert
            Exit Function
        End If

        '/* ------------------------------------ *
        ' * Cursorzuordnung aufheben            *
        ' * -----------------------------------*/
        SqlStmt(i).Curs = ""
        CloseCursor = 0
        Exit Function

    End Function

    '***************************************************************
    '* FORTRAN-Funktion SqlOpenCursor() - Einen deklarierten       *
    '*                  Cursor oeffnen                             *
    '*                  --------------                             *
    '* Eireichen: Schluesselworte: Curs- einer symbolischer Namen  *
    '*            sind bis zu 8 Stellen lang.                      *
    '* Rueckgabe ODBCFCT4-Errorcode direkt.                        *
    '***************************************************************

    Public Function OpenCursor(ByVal Curs As String) As Integer

        Dim Cols As Short
        Dim NameLen As Short
        Dim sqlType As Short
        Dim ScaleMemo As Short
        Dim NullableMemo As Short
        Dim ColSize As Integer
        Dim SqlName As String
        Dim errcode As Integer
        Dim i As Integer
        Dim j As Integer
        Dim i1 As Short

        '/* ------------------------------------ *
        ' * Zugehoerige Deklaration im Speicher *
        ' * lokalisieren                        *
        ' * -----------------------------------*/
        For i = 1 To MAX_STMT
            If SqlStmt(i).Curs = Curs Then
                ' A non-zero handle means the cursor is already open, and -172 is returned without
                ' touching it.
                If SqlStmt(i).SqlStmt <> IntPtr.Zero Then
                    OpenCursor = -172 ' Cursor  schon open
                    Exit Function
                Else
                    Exit For
                End If
            End If
        Next i
        If i > MAX_STMT Then
            OpenCursor = -170 ' Cursor  nicht deklariert
            Exit Function
        End If

        '/* ------------------------------------ *
        ' * Statement-Index erzeugen; Cursor mit*
        ' * Scroll-Option READ ONLY/KEYSET oeffn.*
        ' * ----------------------------------- */
        errcode = SQLAllocStmt(SqlDbc, SqlStmt(i).SqlStmt)
        If errcode <> SQL_SUCCESS Then
            OpenCursor = Set_ErrInfo(errcode, SqlDbc, SQL_NULL_STMT, "SQLAllocStmt()")
            Exit Function
        End If

    'Optimistic scrolling unterbindet die Funktion "DeleteCursor", also "DELETE WHERE
    'Current Of LWPRUEFT1", sonst bleibt zwar der Scrollcursor unbeishaedigt, aber der
    'umzuordnende Satz im Streifen wird leider "unwiederruflich" entfernt. -Reparatur-
    ' gibt es nicht!

        errcode = SQLSetScrollOptions(SqlStmt(i).SqlStmt, SQL_CONCUR_READ_ONLY, SQL_SCROLL_KEYSET_DRIVEN, 1)
        If errcode <> SQL_SUCCESS Then
            OpenCursor = Set_ErrInfo(errcode, SqlDbc, SqlStmt(i).SqlStmt, "SQLSetScrollOptions()")
            Sql_DropStmt(SqlStmt(i).SqlStmt, "S1000")
            Exit Function
        End If

        'Query starten
        SqlStmt(i).xsql = ConvertToUnicodeSQL(SqlStmt(i).xsql)
        errcode = SQLExecDirect(SqlStmt(i).SqlStmt, SqlStmt(i).xsql & vbNullChar, SQL_NTS)
        If errcode <> SQL_SUCCESS Then
            ' The open continues only when Set_ErrInfo returns 0, e.g. when the driver reports
            ' nothing but "01S02"; any other warning gives a non-zero code and the cursor is
            ' dropped.
            j = Set_ErrInfo(errcode, SqlDbc, SqlStmt(i).SqlStmt, "SQLExecDirect()", "01S02")
            If j <> 0 Then
                Sql_DropStmt(SqlStmt(i).SqlStmt, "S1000")
                OpenCursor = j
                Exit Function
            End If
        End If

        '...aber vorher immer(?) describen bzw. informixgemaess "sqlda" fuellen
        ' -------------------- 
        errcode = SQLNumResultCols(SqlStmt(i).SqlStmt, SqlStmt(i).Cols)
        If errcode <> SQL_SUCCESS Then
            OpenCursor = Set_ErrInfo(errcode, SqlDbc, SqlStmt(i).SqlStmt, "SQLNumResultCols()")
            Sql_DropStmt(SqlStmt(i).SqlStmt, "S1000")
            Exit Function
        End If

        'Allokation des(der) Fetchbuffer(s)
        Cols = SqlStmt(i).Cols
        ' Statements without a result set report 0 columns and are refused with -86, so OpenCursor
        ' only accepts queries that return rows.
        If Cols < 1 Then
            PutErrMsg("SQLNumResultCols(" & CStr(Cols) & ")", "S1000", _
                      "Column error in OpenCursor()", -86)
            OpenCursor = -86
            Sql_DropStmt(SqlStmt(i).SqlStmt, "S1000")
            Exit Function
        End If

        ' The "C3" single-column case needs no description; it gets the full 8194-byte shared
        ' buffer.
        If (SqlStmt(i).Curs = "C3" And Cols = 1) Then
            ReDim buf_8k.b(MAX_BUFLEN_8k - 1)
        Else
            'Spalten ab Index 1
            ReDim SqlStmt(i).buf(Cols)
            For i1 = 1 To Cols
                SqlName = StrDup(64 + 2, vbNullChar)
                errcode = SQLDescribeCol(SqlStmt(i).SqlStmt, i1, SqlName, 64, NameLen, sqlType, ColSize, ScaleMemo, NullableMemo)
                If errcode <> SQL_SUCCESS Then
                    OpenCursor = Set_ErrInfo(errcode, SqlDbc, SqlStmt(i).SqlStmt, "SQLDescribeCol(" & CStr(i1) & ")")
                    Sql_DropStmt(SqlStmt(i).SqlStmt, "S1000")
                    Exit Function
                End If
                Select Case sqlType
                    Case SQL_WVARCHAR, SQL_WCHAR
                        ' Anpassung der Laenge mit Verdoppelung
                        If USE_UNICODE Then
                            ' Wide columns need two bytes per character while USE_UNICODE is set,
                            ' so a 100-character wide column needs 200 bytes.
                            ColSize *= 2
                        End If
                End Select
                ' Buffer size rules: up to 32 gives 34 bytes, 8192 or more gives 8194, anything
                ' between gives size plus 2, e.g. 100 gives 102 and a 5000-character wide column
                ' gives 8194.
                If ColSize <= 32 Then
                    j = 32 + 2
                ElseIf ColSize >= (8192) Then
                    j = MAX_BUFLEN_8k
                Else
                    j = ColSize + 2 'muss wg. /*pub1004*/ vorgesehen werden.
                End If
                SqlStmt(i).buf(i1).bLen = j
                ' The SQL type is stored so BindColumns and ByteArrayToBuf treat wide columns the
                ' same way.
                SqlStmt(i).buf(i1).sqlType = sqlType
                ReDim SqlStmt(i).buf(i1).b(j - 1)
            Next i1
        End If
        OpenCursor = SQL_SUCCESS

    End Function

    '***************************************************************
    '* FORTRAN-Funktion SqlDeclareCursor() - Statement einem Cursor*
    '*                  zuweisen                                   *
    '*                  --------------                             *
    '* Eireichen: Schluesselworte: Curs- und Stmt-Namen in symbo-  *
    '*            lischer Form.                                    *
    '* Rueckgabe [Stmt-Index 1-n], 0 = Stmt nicht gefunden.        *
    '***************************************************************

    Public Function DeclareCursor(ByVal Stmt As String, ByVal NewCurs As String) As Integer

        Dim i As Integer

        '/* ------------------------------------ *
        ' * Konfliktcursor loeschen             *
        ' * -----------------------------------*/
        For i = 1 To MAX_STMT
            If SqlStmt(i).Curs = NewCurs Then
                SqlStmt(i).Curs = ""
            End If
        Next i
        '/* ------------------------------------ *
        ' * Zugehoerige Deklaration im Speicher *
        ' * lokalisieren                        *
        ' * -----------------------------------*/
        For i = 1 To MAX_STMT
            If SqlStmt(i).Stmt = Stmt Then
                ' A slot holds one cursor name, so declaring another cursor for the same statement
                ' replaces the old name.
                SqlStmt(i).Curs = NewCurs
                DeclareCursor = i
                Exit Function
            End If
        Next i
        DeclareCursor = 0

    End Function

    '***************************************************************
    '* FORTRAN-Funktion SqlPrepareStatement() - Eine Statement     *
    '*                  aufbereiten u. dem Deklarationsfile zuo.   *
    '*                  --------------                             *
    '* Eireichen: Schluesselworte: NewStmt- einer symbolischer Name*
    '*            ist bis zu 11 Stellen lang.                      *
    '*            Mittels NewXSql wird das Statement selbst       *
    '*            uebermittelt.                                   *
    '* Rueckgabe [Stmt-Index 1-n], 0 = Stmt kann nicht eingetragen*
    '*            werden (3/1992).                                *
    '***************************************************************

    Public Function PrepareStatement(ByVal NewStmt As String, ByVal NewXSql As String) As Integer

        Dim i As Integer

        '/* ------------------------------------ *
        ' * zugehoerige Deklaration lokalisieren*
        ' * -----------------------------------*/
        For i = 1 To MAX_STMT
            If SqlStmt(i).Stmt = NewStmt Then
                '/* ------------------------------------ *
                ' * Vorhandene Deklaration neu fuellen  *
                ' * -----------------------------------*
                SqlStmt(i).xsql = NewXSql
                PrepareStatement = i
                Exit Function
            End If
        Next i

        '/* ------------------------------------ *
        ' * Zugehoerige Deklaration freien Platz*
        ' * im Speicher suchen                  *
        ' * -----------------------------------*/
        For i = 1 To MAX_STMT
            If SqlStmt(i).Stmt = "" Then
                '/* ------------------------------------ *
                ' * Neue Deklaration einspeichern      *
                ' * -----------------------------------*/
                SqlStmt(i).Stmt = NewStmt
                SqlStmt(i).xsql = NewXSql
                PrepareStatement = i
                Exit Function
            End If
        Next i
        PrepareStatement = 0

    End Function

    '************************
    '* Fehler-Ermittlung... | unsere Version "PartKey" 4.2 fuer SQL Anywhere (keine Name-Wiederholung)
    '----------------------+---------------------------------------------------

    '*****************************************************************
    '* FORTRAN-Function SqlGetErrMsg() - von Sql.-Funktionen abges.  *
    '*                  Fehlermeldung(en) zus.stelln u. verschicken  *
    '*                  --------------                               *
    '* Retourniert: Sql-Errorcode der letztwertigen, semantisch ge- *
    '*              haltenen Fehlermeldung, Meldungstext selbst in  *
    '*              Form eines Fehlervektors.     30.3.92           *
    '*****************************************************************

    Public Function GetErrMsg _
      (ByRef ErrMsg As String _
      ) As Integer

        Dim Msg As String

        If ErrMsgCnt = 0 Then
            ErrMsg = "No error" & vbNullChar
            GetErrMsg = 0 'kein Fehler
            Exit Function
        End If

        ' The header state comes first, e.g. "ODBC-State: 23000" and a blank line, followed by the
        ' function name and text for one message or the accumulated text for several.
        Msg = "ODBC-State: " & xSqlStateX & vbCrLf & vbCrLf
        If ErrMsgCnt = 1 Then
            Msg = Msg & xSqlFct & vbCrLf & xSqlErr & vbNullChar
        Else
            Msg = Msg & xSqlErr & vbNullChar
        End If

        ' LastSqlNErr is not reset, but the next first message overwrites it before it is read
        ' again.
        xSqlStateX = ""
        LastSqlErrMsg = ""
        ErrMsgCnt = 0
        ErrMsg = Msg
        GetErrMsg = LastSqlNErr

    End Function

    '***************************************************************
    '* FORTRAN-Funktion SqlSwitchAutoCommit() - Autocommit an und  *
    '*                  ausschalten                                *
    '*                  --------------                             *
    '* Rueckgabe ODBCFCT4-Errorcode direkt.                        *
    '***************************************************************

    Public Function SwitchAutoCommit _
        (ByVal SwitchOn As Boolean _
        ) As Integer

        Dim IsOK As Short

        Dim RtnCode As Integer
        Dim MyRtn As Integer
        Dim SqlFct As String
        Dim i_SwitchOn As Integer

        ' Je nachdem ob das Argument mit("-1e0") oder ohne Minus zurückgllifert wird ...
        i_SwitchOn = Math.Abs(-CInt(SwitchOn))

        IsOK = SQLSetConnectOption(SqlDbc, SQL_AUTOCOMMIT, i_SwitchOn)

        Select Case IsOK
            Case SQL_SUCCESS
                MyRtn = 0
            Case SQL_SUCCESS_WITH_INFO
                SqlFct = "SQLSetConnectOption(SQL_AUTOCOMMIT=" & CStr(i_SwitchOn) & ")"
                RtnCode = Set_ErrInfo(IsOK, SqlDbc, SQL_NULL_STMT, SqlFct)
                MyRtn = 1
            Case Else
                SqlFct = "SQLSetConnectOption(SQL_AUTOCOMMIT=" & CStr(i_SwitchOn) & ")"
                MyRtn = Set_ErrInfo(IsOK, SqlDbc, SQL_NULL_STMT, SqlFct)
        End Select

        SwitchAutoCommit = MyRtn

    End Function

    '***************************************************************
    '* FORTRAN-Funktion SqlGetSqlInfo() - Informationen ueber den  *
    '*                  aktiven ODBC-Treiber abrufen               *
    '*                  --------------                             *
    '* Rueckgabe ODBCFCT4-Errorcode direkt;                        *
    '***************************************************************

    Public Function GetSqlInfo(ByVal fInfoType As Short, ByRef InfoData As String) As Integer

        ' rufende funktion muss char, info mit sufID als uebergabe setzen !
        ' ------------------ 
    Dim InfoDataPtr As New VB6.FixedLengthString(1024 + 1)
        Dim IsOK As Short
        Dim pcbInfoValue As Short
        Dim SqlFct As String

        InfoDataPtr.Value = " "
        ' The buffer holds 1025 characters and 1024 are offered, keeping room for the terminating
        ' NUL.
        IsOK = SQLGetInfo(SqlDbc, fInfoType, InfoDataPtr.Value, Len(InfoDataPtr.Value) - 1, pcbInfoValue)
        If IsOK <> SQL_SUCCESS Then
            SqlFct = "SQLGetInfo(SQL_INFOTYPE=" & CStr(fInfoType) & ")"
            GetSqlInfo = Set_ErrInfo(IsOK, SqlDbc, SQL_NULL_STMT, SqlFct)
            Exit Function
        End If

        SqlFct = "" 'nicht schoen, ist aber o.k.
        ' A reported length of 0 gives an empty string instead of the space-filled buffer.
        If pcbInfoValue > 0 Then SqlFct = Mid(InfoDataPtr.Value, 1, pcbInfoValue)
        InfoData = SqlFct
        GetSqlInfo = 0

        '*************************************************************************
        '*   defines for SQLGetInfo                                              *
        '*   Driver Information                                                  *
        '*************************************************************************
        'SQL_ACTIVE_connectionS                 0  -1 = Beliebig
        'SQL_ACTIVE_STATEMENTS                  1
        'SQL_DATA_SOURCE_NAME                  2
        'SQL_DRIVER_HDBC                       3 Numeric value
        'SQL_DRIVER_HENV                       4 Numeric value
        'SQL_DRIVER_HSTMT                      5 Numeric value
        'SQL_DRIVER_NAME                      6
        'SQL_DRIVER_VER                       7
        'SQL_FETCH_DIRECTION                   8 (SQL_FETCH_NEXT)
        'SQL_ODBC_API_CONFORMANCE             9 (SQL_OAC_NONE)
        'SQL_ODBC_VER                       10
        'SQL_ROW_UPDATES                    11
        '*************************************************************************
    End Function

    ''' <summary>
    ''' Commits the open transaction on the connection. SqlFct1 is put in front of the function name
    ''' in any error message, e.g. "DisconnectDatabase() - SQLTransact(COMMIT)", and IgnoreState
    ''' lets the caller suppress one state.
    ''' </summary>
    Public Function CommitCommand _
        (Optional ByVal SqlFct1 As String = "" _
        , Optional ByVal IgnoreState As String = "" _
        ) As Integer

        Dim IsOK As Short
        Dim SqlFct As String

        SqlFct = ""
        IsOK = SQLTransact(SqlEnv, SqlDbc, SQL_COMMIT)
        If IsOK <> SQL_SUCCESS Then
            If SqlFct1 <> "" Then SqlFct = SqlFct1 & " - "
            SqlFct = SqlFct & "SQLTransact(COMMIT)"
            CommitCommand = Set_ErrInfo(IsOK, SqlDbc, SQL_NULL_STMT, SqlFct, IgnoreState)
        Else
            CommitCommand = 0
        End If

    End Function

    ''' <summary>
    ''' Rolls back the open transaction; the same prefix rule as CommitCommand applies, but no state
    ''' is suppressed.
    ''' </summary>
    Public Function RollbackCommand _
        (Optional ByVal SqlFct1 As String = "" _
        ) As Integer

        Dim IsOK As Short
        Dim SqlFct As String

        SqlFct = ""
        IsOK = SQLTransact(SqlEnv, SqlDbc, SQL_ROLLBACK)
        If IsOK <> SQL_SUCCESS Then
            If SqlFct1 <> "" Then SqlFct = SqlFct1 & " - "
            SqlFct = SqlFct & "SQLTransact(ROLLBACK)"
            RollbackCommand = Set_ErrInfo(IsOK, SqlDbc, SQL_NULL_STMT, SqlFct)
        Else
            RollbackCommand = 0
        End If

    End Function

    ''' <summary>
    ''' Tears down in child-to-parent order: commit, drop every slot handle, disconnect, free the
    ''' connection, free the environment. Each handle is zeroed after its step, so a second call
    ''' skips what is already gone. It returns 0 when no step failed, otherwise the code held by
    ''' RtnCode at the end.
    ''' </summary>
    Public Function DisconnectDatabase() As Integer

        Dim IsOK As Short
        Dim RtnCode As Integer
        Dim MyRtn As Boolean
        Dim i As Integer

        MyRtn = False

        If DbConnected Then
            ' Uncommitted work is committed, not rolled back, before disconnecting; a failure with
            ' state "S1000" is not queued.
            RtnCode = CommitCommand("DisconnectDatabase()", "S1000")
            If RtnCode Then MyRtn = True
        Else
            'keine Implikation, keine Nacharbeit
        End If

        For i = 1 To MAX_STMT
            ' Results of these drops are ignored; slot names, SQL and buffers stay as they are.
            If SqlStmt(i).SqlStmt <> IntPtr.Zero Then Sql_DropStmt(SqlStmt(i).SqlStmt, "S1000")
        Next i

        If DbConnected Then
            ' ------------------ 
            IsOK = SQLDisconnect(SqlDbc)
            If IsOK <> SQL_SUCCESS Then
                RtnCode = Set_ErrInfo(IsOK, SqlDbc, SQL_NULL_STMT, "SQLDisconnect()", "S1000")
                ' MyRtn only records that some step failed; RtnCode is overwritten by each later
                ' failing step, so the returned code is the one from the last failure checked.
                If MyRtn = False Then MyRtn = Not RtnCode = 0
            End If
            DbConnected = False
        End If

        If SqlDbc <> IntPtr.Zero Then
            IsOK = SQLFreeConnect(SqlDbc)
            If IsOK <> SQL_SUCCESS Then
                RtnCode = Set_ErrInfo(IsOK, SqlDbc, SQL_NULL_STMT, "SQLFreeConnect()", "S1010")
                If MyRtn = False Then MyRtn = Not RtnCode = 0
            End If
            ' The connection handle is zeroed even when the free fails, so the environment free
            ' below still runs.
            SqlDbc = IntPtr.Zero
        End If

        If SqlEnv <> IntPtr.Zero Then
            IsOK = SQLFreeEnv(SqlEnv)
            If IsOK <> SQL_SUCCESS Then
                RtnCode = Set_ErrInfo(IsOK, SQL_NULL_DBC, SQL_NULL_STMT, "SQLFreeEnv()", "S1010")
                If MyRtn = False Then MyRtn = Not RtnCode = 0
            End If
            SqlEnv = IntPtr.Zero
        End If

        If MyRtn = False Then
            DisconnectDatabase = 0
        Else
            DisconnectDatabase = RtnCode
        End If

    End Function

    ''' <summary>
    ''' Allocates the environment and connection, connects through the DSN with the given user and
    ''' password without any prompt, and turns autocommit off, so changes need CommitCommand. It
    ''' returns 0, SQL_SUCCESS_WITH_INFO when the driver added information, -82 when a handle cannot
    ''' be allocated, -1 when autocommit cannot be switched off, or the mapped connect error.
    ''' </summary>
    Public Function ConnectDatabase _
        (ByVal uid As String _
        , ByVal pwd As String _
        ) As Integer

        Dim IsOK As Short
        Dim SqlConStrg As String
        Dim SqlConStrgLen As Short
        Dim OutConStrgLen As Short
        Dim OutConStrg As New VB6.FixedLengthString(1024 + 1)
        Dim RtnCode As Integer

        IsOK = SQLAllocEnv(SqlEnv)
        If IsOK <> SQL_SUCCESS Then
            ' Without an environment there is nothing to free, so the function returns -82 at
            ' once; the diagnostic is still queued.
            Call Set_ErrInfo(IsOK, SQL_NULL_DBC, SQL_NULL_STMT, "SQLAllocEnv()")
            ConnectDatabase = -82
            Exit Function
        End If

        IsOK = SQLAllocConnect(SqlEnv, SqlDbc)
        If IsOK <> SQL_SUCCESS Then
            Call Set_ErrInfo(IsOK, SQL_NULL_DBC, SQL_NULL_STMT, "SQLAllocConnect()")
            ' DisconnectDatabase frees the environment allocated above, so no handle stays behind
            ' after a failed connection.
            Call DisconnectDatabase()
            ConnectDatabase = -82
            Exit Function
        End If

    ' SQL anywhere32 aufrufen
    SqlConStrg = "DSN=" & OdbcDsn & ";UID=" & uid & ";PWD=" & pwd
        SqlConStrgLen = Len(SqlConStrg)

        'SqlConStMax (WORD?) - Max-Size f.vollst.Output-ConStr immer > 0
        'sonst kein "SQLConnectIn" moeglich; sonst kann jede groessere Zahl(z.-Bsp 255)
        'genommen werden.

        ' ------------------ 
        OutConStrg.Value = " "
        ' The window handle 0 together with SQL_DRIVER_NOPROMPT means the driver never shows a
        ' dialog and fails instead when data is missing.
        IsOK = SQLDriverConnect(SqlDbc, 0, SqlConStrg, SqlConStrgLen, OutConStrg.Value, Len(OutConStrg.Value) - 1, OutConStrgLen, SQL_DRIVER_NOPROMPT)
        Select Case IsOK
            Case SQL_SUCCESS
                ConnectDatabase = 0
            Case SQL_SUCCESS_WITH_INFO
                RtnCode = Set_ErrInfo(IsOK, SqlDbc, SQL_NULL_STMT, "SQLConnect(" & OdbcDsn & ")")
                ConnectDatabase = SQL_SUCCESS_WITH_INFO
            Case Else
                RtnCode = Set_ErrInfo(IsOK, SqlDbc, SQL_NULL_STMT, "SQLConnect(" & OdbcDsn & ")")
                Call DisconnectDatabase()
                ' An unmapped connect error (-1) becomes -82; mapped codes such as -103 or -101
                ' from Set_ErrInfo are returned as they are.
                If RtnCode = -1 Then RtnCode = -82
                ConnectDatabase = RtnCode
                Exit Function
        End Select
        ' Set before the autocommit switch, so a failure there still makes DisconnectDatabase
        ' disconnect the live connection.
        DbConnected = True

        ' Autocommit is off after every successful connect, so changes stay open until
        ' CommitCommand or are rolled back by RollbackCommand.
        IsOK = SQLSetConnectOption(SqlDbc, SQL_AUTOCOMMIT, 0)
        If IsOK <> SQL_SUCCESS Then
            Call Set_ErrInfo(IsOK, SqlDbc, SQL_NULL_STMT, "SQLSetConnectOption(SQL_AUTOCOMMIT=0)")
            Call DisconnectDatabase()
            ConnectDatabase = -1
        End If

    End Function

    '***************************************************************************
    '* QueryUnload - Wenn die Implementation terminiert, muessen gehaltene     *
    '*           ODBC-Datenverbindungen abgebaut werden.                       *
    '*           --------------------------------------------------------------*
    '* Rueckgabe: keine                                                        *
    '*                                                                         *
    '* Externe Funktionen                                                      *
    '*                                                                         *
    '* DisconnectDatabase()                                                    *
    '***************************************************************************
    Public Sub QueryUnload()
        ' Releases all handles through DisconnectDatabase; its return code is discarded, while its
        ' messages remain queued for GetErrMsg.
        DisconnectDatabase()
    End Sub

End Class
