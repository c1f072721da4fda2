''' <summary>
''' Turns raw event blocks read from devices into logged events. Get_Events fetches a batch of
''' blocks from one device through DC.Send_DalbeVio. Write_History then decodes each block's
''' timestamp and device code according to the device family, maps the code to an internal event
''' number and resolves the card holder. It writes event, event-info, presence, booking, rights and
''' blacklist changes and then commits or rolls back. Read_Events_All drives Get_Events over all
''' online devices in a request round and a collect round, first with command "W" and then with "V".
''' Read_EventDesc and Read_ZEBucDesc fill the xEventDesc, xLogNr and xZEBucDesc tables that all
''' decoding relies on, and Lock_EventTables must succeed before events are written. Module-level
''' state such as ValidToData, EventTablesLocked and the pass-control fields of PTG_ACM_RDR carries
''' information from one block or call to the next.
''' </summary>
Module HISTORY

    ''' <summary>
    ''' Event number that Write_History assigns when a device code cannot be mapped; it lies inside
    ''' the 0..299 bounds of xEventDesc, so looking up its description stays in range.
    ''' </summary>
    Public Const UNKNOWN_EVENT As Integer = 256

    ''' <summary>
    ''' Event numbers 257 and 258 are among the numbers for which Write_History raises an alarm atom
    ''' after a successful commit.
    ''' </summary>
    Public Const EV_NO_CONNECTION As Integer = 257
    Public Const EV_CONNECTION_OK As Integer = 258

    Public Const MAX_EREIGNISGRUPPE As Integer = 5
    ''' <summary>
    ''' Upper index of the event tables below; Read_EventDesc rejects event numbers from the
    ''' database outside 0..299 with a warning instead of storing them.
    ''' </summary>
    Public Const MAX_EREIGNISNR As Integer = 299
    Public Const MAX_GERAETETYP As Integer = 10
    Public Const MAX_TRANSPONDERTYP As Integer = 10
    ''' <summary>
    ''' Highest booking code for which Write_History appends a booking description to the display
    ''' line; Read_ZEBucDesc stores codes 0 to 4 only.
    ''' </summary>
    Public Const MAX_ZE_BUCHUNG As Integer = 4

    Public Const MAX_EREIGNISSE_PRO_BLOCK As Integer = 8

    ''' <summary>
    ''' Log category values held in xLogNr; Write_History treats 1 as a card read, 2 as an access
    ''' attempt, and files I/O changes and unknown events under 4.
    ''' </summary>
    Public Const LOG_SYSTEM As Integer = 0
    Public Const LOG_ZUTRITT As Integer = 1
    Public Const LOG_ZVERSUCH As Integer = 2
    Public Const LOG_ALARM As Integer = 3
    Public Const LOG_SONSTIG As Integer = 4

    ''' <summary>
    ''' Description text per event number, filled by Read_EventDesc and read by Write_History when
    ''' it builds the display line.
    ''' </summary>
    Public xEventDesc(MAX_EREIGNISNR) As String
    ''' <summary>
    ''' Booking descriptions indexed by booking code, filled by Read_ZEBucDesc for codes 0 to 4.
    ''' </summary>
    Public xZEBucDesc(MAX_EREIGNISNR) As String

    ''' <summary>
    ''' Log category per event number. A value of -1 marks a number for which Read_EventDesc found
    ''' no row; Write_HistoryX refuses such numbers and Write_History reports them as UNKNOWN_EVENT.
    ''' </summary>
    Public xLogNr(MAX_EREIGNISNR) As Integer
    ''' <summary>
    ''' Random-access file that receives fixed-length booking records when no time-system table is
    ''' attached; AppendLogZutritt moves its records into ZUTRITT_X_LOGFILE.
    ''' </summary>
    Public ZUTRITT_LOGFILE As String
    Public ZUTRITT_X_LOGFILE As String
    ''' <summary>
    ''' Time of day as HH:MM, set by Get_LastEventDeleteDateAndMore; it stays empty when no value is
    ''' configured.
    ''' </summary>
    Public EvtAutoTime As String
    ''' <summary>
    ''' Today's date as a yyyymmdd integer, compared with event dates in CheckIfEventInDateRange.
    ''' </summary>
    Public xActualDate As Integer
    ''' <summary>
    ''' When True, WriteLineLogFile rebuilds its dated file path before the next write.
    ''' </summary>
    Public CheckLogFile As Boolean
    ''' <summary>
    ''' Set by Lock_EventTables after the lock update succeeded; while it is True, further lock
    ''' requests return at once without touching the database.
    ''' </summary>
    Public EventTablesLocked As Boolean

    ''' <summary>
    ''' Worker thread that runs LockThread; it is set back to Nothing after the wait loop in
    ''' Lock_EventTables.
    ''' </summary>
    Private EventLockThread As System.Threading.Thread

    ''' <summary>
    ''' Pending valid-to dates collected by HandleValidToData1 as '_'-separated entries, each an
    ''' 8-character device serial followed by a 19-character yyyy-MM-dd HH:mm:ss date;
    ''' HandleValidToData2 consumes the entry of one device.
    ''' </summary>
    Private ValidToData As String

    ''' <summary>
    ''' Result written by LockThread: 0 while the update runs, 1234 on success, -1 on SQL failure.
    ''' </summary>
    Private LockThreadResult As Integer

    ''' <summary>
    ''' Tick count at which LockPauseTimer was started.
    ''' </summary>
    Private be As Integer
    ''' <summary>
    ''' Wait duration in milliseconds for LockPauseTimer; reset to 0 once it has expired.
    ''' </summary>
    Private bf As Integer

    ''' <summary>
    ''' Stage markers recorded in WriteLineLogFile so its error handler can tell whether opening,
    ''' printing or closing failed.
    ''' </summary>
    Private Const FINFO_OPEN As String = "(open)"
    Private Const FINFO_PRINT As String = "(print)"
    Private Const FINFO_CLOSE As String = "(close)"

    'Kopie der Stammansatz-Daten in Tabelle quadalin.Stamm_History
    'Diese Tabelle ist unabhängig von "quadalin.Stamms"
    'kann so verwendet werden, um die Rechtegruppe und Zutrittsbereich der Personen zu erkennen!
    Public Function Write_StammHistory_X(ByVal StammNr As Integer, ByVal uid As String, ByVal DoCommit As Boolean) As Boolean
        ' Copies one person row into the history table. It reads eight columns of the row with
        ' StammNr from Stamms and hands them to Write_StammHistory, returning False if the read
        ' fails or finds no row. ReadXRowsXFields fills the array from index 1 for both row and
        ' field, so uArr1(1, 1) is TransponderTyp and uArr1(1, 8) is MandantNr.
        Const AnzRows As Integer = 1
        Const AnzFields As Integer = 8

        'Read Stamm
        Const fldZ1 As String = "TransponderTyp,TransponderSNr,KartenNr,Name,Vorname,StammTyp,ZE_Buchung_Ok,MandantNr"
        Dim wc1 As String = "where StammNr=" & CStr(StammNr)
        Dim uArr1(,) As String
        ReDim uArr1(AnzRows, AnzFields)

        Dim RowsFetched As Boolean
        Dim ok2 As Boolean
        Dim FoundAnz As Integer

        ' The field order in fldZ1 fixes the column positions used below, so changing that list
        ' means adjusting every uArr1 index.
        If ONLINE1.ReadXRowsXFields("quadalin.Stamms", fldZ1, wc1, "", AnzFields, AnzRows, uArr1, 100, ok2, FoundAnz, RowsFetched, 0) = False Then
            Return False
        End If
        If FoundAnz <= 0 Then Return False

        Dim tTypSNr As String

        ' Type and serial are joined into one key; for example, type '0C' and serial '12AB34CD'
        ' give '0C12AB34CD'.
        tTypSNr = uArr1(1, 1) & uArr1(1, 2)

        ' ZE_Buchung_Ok and MandantNr arrive as text and are converted with valI before they go
        ' into the insert.
        Return Write_StammHistory(tTypSNr, uArr1(1, 3), uArr1(1, 4), uArr1(1, 5), StammNr, _
                                  uArr1(1, 6), ONLINE1.valI(uArr1(1, 7)), uid, ONLINE1.valI(uArr1(1, 8)), DoCommit)

    End Function

    ''' <summary>
    ''' Inserts one row into Stamm_History with the database time as its first value. Values are
    ''' passed positionally, so their order must match the table's column order. Text values are
    ''' quoted through AddHk or EncloseOrNull, numbers are written with CStr. DoCommit is forwarded
    ''' to SQL_ExecInsertStatement, so a caller that batches several writes can pass False and
    ''' commit once itself.
    ''' </summary>
    Public Function Write_StammHistory(ByVal tTypSNr As String, ByVal KartenNr As String, ByVal xName As String, _
                                       ByVal xVorname As String, ByVal StammNr As Integer, ByVal StammTyp As String, _
                                       ByVal ZE_Buchung_Ok As Integer, ByVal uid As String, ByVal StammMndt As Integer, _
                                       ByVal DoCommit As Boolean) As Boolean
        Dim SQLErr As Boolean

        Dim SBatch As String
        ' now(*) is evaluated by the database, so the history time comes from the database rather
        ' than from this machine's clock.
        Dim SqlVal As String = "now(*)," + FUNCTIONS.AddHk(tTypSNr) + "," + WSQLLINE.EncloseOrNull(KartenNr) + ","

        SqlVal = SqlVal + FUNCTIONS.AddHk(xName) + "," + WSQLLINE.EncloseOrNull(xVorname) + ","
        SqlVal = SqlVal + CStr(StammNr) + "," + FUNCTIONS.AddHk(StammTyp) + ","

        SqlVal = SqlVal + CStr(ZE_Buchung_Ok) + "," + FUNCTIONS.AddHk(uid) + "," + CStr(StammMndt)

        SBatch = USINGX.using2S("insert into # values (#)", "quadalin.Stamm_History", SqlVal)

        Return WSQLLINE.SQL_ExecInsertStatement("quadalin.Stamm_History", "", SBatch, 0, SQLErr, "", -1, DoCommit)

    End Function

    ''' <summary>
    ''' Launches the export executable from the application directory with the argument '
    ''' mode=auto'. For backends other than MSSQL it first checks that config value C5 names a
    ''' folder holding the event database file. Any failed check writes an error line and returns
    ''' without starting the program.
    ''' </summary>
    Public Sub Start_EVT4EXPORT()

        Dim LpDesktop As String
        Dim IntRet As Short
        Dim DbError As Boolean
        Dim CmdX As String
        Dim FDatexpX As String

        Dim Txt1 As String = USINGX.using1S(lg(249), "evt4-export.exe") + "..."
        onlineF.AddToText(Txt1, 9, False, False)

        Dim V1 As String

        If Not WSQLLINE.USE_MSSQL Then

            V1 = ONLINE1.Read_VarConfig("C5", DbError)
            If DbError Then Exit Sub

            ' An empty C5 means no folder is configured; the file name chosen here only feeds the
            ' error text.
            If V1 = "" Then

                If WSQLLINE.USE_FBSQL Then
                    FDatexpX = "evt4.fdb"
                Else
                    FDatexpX = "evt4.db"
                End If

                Txt1 = vbTab + USINGX.using1S("Error: Path to # not specified.!", FUNCTIONS.AddChr34(FDatexpX))
                onlineF.AddToText(Txt1, 12, False, False)
                Exit Sub

            End If

            FUNCTIONS.AddBS(V1)

            ' With Firebird the .fdb file is preferred and a .db file in the same folder is
            ' accepted next; if neither exists, the .fdb name is kept so the not-found message
            ' shows it.
            If WSQLLINE.USE_FBSQL Then
                FDatexpX = V1 & "evt4.fdb"
                If ONLINE1.FileExists(FDatexpX, False) = False Then
                    FDatexpX = V1 & "evt4.db" 'falls evt4.db als FIREBIRD-Datenbank!
                    If ONLINE1.FileExists(FDatexpX, False) = False Then
                        FDatexpX = V1 & "evt4.fdb"
                    End If
                End If
            Else
                FDatexpX = V1 & "evt4.db"
            End If

            ' For the non-Firebird backends only the .db name is checked here.
            If ONLINE1.FileExists(FDatexpX, False) = False Then
                Txt1 = vbTab + USINGX.using1S("Error: # not found.!", FUNCTIONS.AddChr34(FDatexpX))
                onlineF.AddToText(Txt1, 12, False, False)
                Exit Sub
            End If

        End If

        ' The executable must sit in the application directory; if it is missing, an error line is
        ' written and nothing is started.
        CmdX = ONLINE1.AppDir & "evt4-export.exe"

        If ONLINE1.FileExists(CmdX, False) = False Then
            Txt1 = vbTab + USINGX.using1S("Error: # not found.!", FUNCTIONS.AddChr34(CmdX))
            onlineF.AddToText(Txt1, 12, False, False)
            Exit Sub
        End If

        ' A fixed string with a terminating null character is registered as a global atom only
        ' when no atom of that name exists yet, so repeated starts do not add it again.
        LpDesktop = "SZTWV93621" & vbNullChar

        If DECLARES.GlobalFindAtom(LpDesktop) = 0 Then
            IntRet = DECLARES.GlobalAddAtom(LpDesktop)
        End If

        'hier kann (...4-export.exe mode=auto)geändert werden,
        'da evt4-export.exe dynamische Prüfung nun integriert!
        Dim CommandLineParas As String = " mode=auto"

        THEKLA1.StartProgramm(onlineF, CmdX, CommandLineParas, False)

    End Sub

    ''' <summary>
    ''' Resets the delete tracking that CheckIfEventInDateRange reads and then loads config value S6
    ''' into EvtAutoTime. In multi-server mode with the valid check disabled, it returns right after
    ''' the reset and leaves EvtAutoTime empty. DbError reports a failed config read to the caller.
    ''' </summary>
    Public Sub Get_LastEventDeleteDateAndMore(ByRef DbError As Boolean)

        ONLINE1.EventDeleteDone = False
        ONLINE1.EventsDeletedDate = 0
        EvtAutoTime = ""

        If WSQLLINE.MultiServerOk Then
            If WSQLLINE.ValidCheckDisabled Then Exit Sub
        End If

        Dim V1 As String

        V1 = ONLINE1.Read_VarConfig("S6", DbError)
        If DbError Or V1 = "" Then Exit Sub

        ' S6 holds the time as a number: '830' is formatted to four characters by str0 as '0830'
        ' and becomes '08:30'.
        Dim V2 As String = ONLINE1.str0(ONLINE1.valI(V1), 4)
        EvtAutoTime = Mid(V2, 1, 2) & ":" & Mid(V2, 3, 2)

    End Sub

    ''' <summary>
    ''' Decides whether an event date (yyyymmdd) may be stored. A date later than xActualDate is
    ''' accepted only after 23:45 and only if it is exactly the next day. For example, with
    ''' xActualDate 20241231 at 23:50, an event dated 20250101 passes because DateSerial(2024, 12,
    ''' 32) rolls over to 1 January 2025. Once EventDeleteDone is set, any accepted date must also
    ''' not lie before EventsDeletedDate. Result starts as False, so every early Return rejects the
    ''' event.
    ''' </summary>
    Public Function CheckIfEventInDateRange(ByVal EventDate As Integer) As Boolean
        Dim Result As Boolean

        If EventDate > xActualDate Then
            'EVENT DATE > xACTUAL DATE

            Dim DateNow As Date
            Dim DateEvent As Date

            'Nur kurz vor Mitternacht (nach 23:45) wird ein Event vom nächsten Tag akzeptiert!
            Dim TimeNow As Integer

            ' TimeString is HH:mm:ss, so characters 1-2 and 4-5 give HHMM; for example, 23:50:10
            ' becomes 2350, which passes the 2345 limit.
            TimeNow = ONLINE1.valI(Mid(TimeString, 1, 2) & Mid(TimeString, 4, 2)) 'HHMM
            If TimeNow <= 2345 Then Return Result

            'DateNow + 1
            Dim xyear As Integer
            Dim xmonth As Integer
            Dim xday As Integer
            Dim DateStr As String = CStr(xActualDate)

            xyear = ONLINE1.valI(Mid(DateStr, 1, 4))
            xmonth = ONLINE1.valI(Mid(DateStr, 5, 2))
            xday = ONLINE1.valI(Mid(DateStr, 7, 2))

            ' Adding 1 to the day lets DateSerial carry over month and year ends.
            DateNow = DateSerial(xyear, xmonth, xday + 1)

            'DateEvent
            DateStr = CStr(EventDate)

            xyear = ONLINE1.valI(Mid(DateStr, 1, 4))
            xmonth = ONLINE1.valI(Mid(DateStr, 5, 2))
            xday = ONLINE1.valI(Mid(DateStr, 7, 2))

            DateEvent = DateSerial(xyear, xmonth, xday)

            If DateEvent <> DateNow Then Return Result
        End If

        ' After Get_LastEventDeleteDateAndMore, EventDeleteDone is False, so every date that
        ' reaches this point is accepted.
        If ONLINE1.EventDeleteDone = False Then
            Result = True
        Else
            Result = EventDate >= ONLINE1.EventsDeletedDate
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Treats every year divisible by 4 as a leap year; Write_History uses this to decide whether
    ''' 29 February is a valid event date.
    ''' </summary>
    Public Function IsSchaltjahr(ByVal jahr As Integer) As Boolean
        IsSchaltjahr = (jahr Mod 4) = 0
    End Function

    ''' <summary>
    ''' Loads event descriptions and log categories from Ereignis_Nummern into xEventDesc and
    ''' xLogNr. It first requests the language-specific column Beschreibung_n, with n taken from
    ''' xLG_DB. If that read reports an error while EndRowNr still holds the sentinel -143, it
    ''' switches to the plain Beschreibung column, sets xLG_DB to 1 and reads again. Event numbers
    ''' without a row keep log category -1. An empty table or a database error returns False after
    ''' xLogNr has already been cleared to zeros.
    ''' </summary>
    Public Function Read_EventDesc() As Boolean

        Dim DBError As Boolean
        Dim ErrFlag As Boolean
        Dim ClearDB As Boolean
        Dim FoundRows As Integer

        onlineF.AddToText(lg(57), 9, False, False) 'Read event-types..."

        ' xLogNr is cleared before anything else, so after an early failure every number maps to
        ' category 0 rather than -1.
        System.Array.Clear(xLogNr, 0, xLogNr.Length)

        Dim ERowCount As Integer
        Dim EndRowNr As Integer
        Dim fld As String
        Dim wc As String
        Dim ord As String

        Const MaxFields As Integer = 3
        Dim uArr(,) As String

        Dim TableName1 As String
        TableName1 = "quadalin.Ereignis_Nummern"
        ' The row count sizes the result array, so the read below can return every row in one
        ' call.
        ERowCount = ONLINE1.Get_Count(TableName1, "", 0, DBError)

        If DBError = True Then
            Return False
        ElseIf ERowCount = 0 Then
            ONLINE1.MsgBox1(lg(58), MsgBoxStyle.Critical, "")
            uArr = Nothing
            Return False
        End If

        'Fetch records
        wc = ""
        ord = ""

        ' The column order must stay number, description, log category, because the loop reads
        ' uArr(row, 1..3) by position.
        fld = USINGX.using1I("EreignisNr,Beschreibung_#,EreignisLogNr", ONLINE1.xLG_DB) 'Feldreihenfolge muss so sein!!

        ' -143 is passed in EndRowNr as a marker of the first, language-specific attempt; the loop
        ' condition tests for it together with ErrFlag.
        EndRowNr = -143

        ReDim uArr(ERowCount, MaxFields)

        '-------------------------------------------------------------------------------------
        Do
            If ONLINE1.ReadXRowsXFields(TableName1, fld, wc, ord, MaxFields, ERowCount, uArr, _
                                        EndRowNr, ErrFlag, FoundRows, ClearDB, 0) = False Then
                uArr = Nothing
                Return False
            End If

            ' The loop repeats only when the language-specific attempt failed with EndRowNr still
            ' at -143; the retry starts with EndRowNr 0 and the plain column name.
            If Not (EndRowNr = -143 And ErrFlag) Then Exit Do

            fld = "EreignisNr,Beschreibung,EreignisLogNr"
            EndRowNr = 0
            ONLINE1.xLG_DB = 1
        Loop

        System.Array.Clear(xEventDesc, 0, xEventDesc.Length)

        Dim i As Integer

        ' -1 marks event numbers without a database row; Write_HistoryX refuses them and
        ' Write_History reports them as unknown.
        For i = 0 To MAX_EREIGNISNR
            xLogNr(i) = -1
        Next

        Dim tmpDesc As String
        Dim row As Integer
        Dim Key1 As Integer

        ' MASTER_CARD is set here only when the BUT device flag is on and all the other
        ' device-family flags are off; the text passes CheckSql and is cut to 20 characters.
        If ONLINE1.XXX_BUT_DEVICES = True Then
            If ONLINE1.XXX_ELS_DEVICES = False Then
                If ONLINE1.XXX_V10_DEVICES = False Then
                    If ONLINE1.XXX_OEM_DEVICES = False Then
                        If ONLINE1.XXX_ACM_DEVICES = False Then
                            If ONLINE1.XXX_PRO_DEVICES = False Then
                                tmpDesc = "<" + lg(173) + ">"
                                ONLINE1.MASTER_CARD = FUNCTIONS.StringMaxChars(WSQLLINE.CheckSql(tmpDesc), 20)
                            End If
                        End If
                    End If
                End If
            End If
        End If

        For row = 1 To FoundRows

            Key1 = ONLINE1.valI(uArr(row, 1))

            Select Case Key1
                Case 0 To MAX_EREIGNISNR
                    ' The $(MID) placeholder is replaced at its first occurrence only, ignoring
                    ' case, with the MASTER_CARD text prepared above.
                    If InStr(1, uArr(row, 2), "$(MID)", CompareMethod.Text) > 0 Then
                        tmpDesc = Replace(uArr(row, 2), "$(MID)", ONLINE1.MASTER_CARD, 1, 1, CompareMethod.Text)
                    Else
                        tmpDesc = uArr(row, 2)
                    End If

                    xEventDesc(Key1) = tmpDesc
                    xLogNr(Key1) = ONLINE1.valI(uArr(row, 3))

                ' Numbers outside 0..299 cannot index the tables, so they are reported and
                ' skipped, and loading continues with the next row.
                Case Else
                    ONLINE1.MsgBox1(USINGX.using2S(lg(59), CStr(Key1), uArr(row, 2)), MsgBoxStyle.Exclamation, "")
            End Select

        Next row

        uArr = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Loads booking descriptions from ZE_Buchungen into xZEBucDesc. Only codes 0 to 4 are stored;
    ''' other codes are reported and skipped. An empty table shows a critical message and returns
    ''' False, and so does any read error.
    ''' </summary>
    Public Function Read_ZEBucDesc() As Boolean

        Dim DBError As Boolean
        Dim ok2 As Boolean
        Dim ClearDB As Boolean
        Dim FoundRows As Integer

        Dim TableX As String = "quadalin.ZE_Buchungen"
        Dim ERowCount As Integer = ONLINE1.Get_Count(TableX, "", 0, DBError)
        If DBError = True Then Return False

        Const MaxFields As Integer = 2
        Dim uArr(,) As String

        ' An empty table is treated as a configuration fault, because Write_History would then
        ' have no booking texts to show.
        If ERowCount = 0 Then
            ONLINE1.MsgBox1(lg(60), MsgBoxStyle.Critical, "")
            uArr = Nothing
            Return False
        End If

        Dim fld As String
        Dim wc As String
        Dim ord As String

        'Fetch records
        fld = "ZE_Buchung,Beschreibung"
        wc = ""
        ord = ""

        ReDim uArr(ERowCount, MaxFields)

        '-------------------------------------------------------------------------------------
        If ONLINE1.ReadXRowsXFields(TableX, fld, wc, ord, MaxFields, ERowCount, uArr, _
                                    100, ok2, FoundRows, ClearDB, 0) = False Then
            uArr = Nothing
            Return False
        End If

        System.Array.Clear(xZEBucDesc, 0, xZEBucDesc.Length)

        Dim i As Integer

        Dim Key1 As Integer

        For i = 1 To FoundRows
            Key1 = ONLINE1.valI(uArr(i, 1))
            Select Case Key1
                ' Codes 0 to 4 match the indexes Write_History uses when it appends a booking
                ' description.
                Case 0, 1, 2, 3, 4
                    xZEBucDesc(Key1) = uArr(i, 2)

                Case Else
                    ONLINE1.MsgBox1(USINGX.using2S(lg(61), CStr(Key1), uArr(i, 2)), MsgBoxStyle.Exclamation, "")
            End Select
        Next i

        uArr = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Writes a booking record through Write_KomGeh1 and retries up to 8 times, one second apart,
    ''' while the failure is error 70. Any other outcome, including a False result with err1 still
    ''' 0, ends the loop and writes a message with the error number, its text and ZUTRITT_LOGFILE.
    ''' </summary>
    Private Sub Write_KomGeh(ByVal erDatum As String, ByVal KartenNr As String, ByVal EreignisInfo As String, _
                             ByVal LeserNr As String, ByVal ZEBuchung As Integer, ByVal DoCommit As Boolean)

        Dim err1 As Integer
        Dim errDesc As String = ""
        Dim MsgTxt As String

        Dim RetVal As Boolean
        Dim RepCntX As Integer

        ' RetVal starts as False, so the loop always makes at least one attempt.
        While (RetVal = False)

            RetVal = Write_KomGeh1(erDatum, KartenNr, EreignisInfo, LeserNr, ZEBuchung, err1, errDesc, DoCommit)
            If RetVal = True Then Exit While

            'Fehler aufgetreten
            If err1 = 70 And RepCntX < 8 Then 'Permission denied
                RepCntX = RepCntX + 1
                ONLINE1.pause(1000)
            Else
                MsgTxt = USINGX.using2S(lg(41), FUNCTIONS.Format2(CStr(err1), errDesc), ZUTRITT_LOGFILE)
                onlineF.AddToText(MsgTxt, 12, False, False)
                Exit While
            End If
        End While

    End Sub

    ''' <summary>
    ''' Fills ONLINE1.komgehRec from the event and stores it. When ELS_ZA_KOMGEH is set, it goes as
    ''' a row into ZE_TransferDaten; otherwise it is appended as a new fixed-length record to
    ''' ZUTRITT_LOGFILE. The result is True only after the store succeeded. Runtime errors are
    ''' caught and passed back through err1 and errDesc, so Write_KomGeh can decide whether to
    ''' retry.
    ''' </summary>
    Private Function Write_KomGeh1(ByVal erDatum As String, ByVal KartenNr As String, ByVal EreignisInfo As String, _
                                   ByVal LeserNr As String, ByVal ZEBuchung As Integer, ByRef err1 As Integer, ByRef errDesc As String, _
                                   ByVal DoCommit As Boolean) As Boolean
        'WRITE-KOMGEH-FILE
        Dim SqlBatchX As String
        Dim SqlErr As Boolean

        err1 = 0
        errDesc = ""

        With ONLINE1.komgehRec
            ' erDatum is yyyy-MM-dd HH:mm:ss, so '2024-03-15 10:42:17' yields datum '20240315' and
            ' zeit '104217'.
            .datum.Value = Mid(erDatum, 1, 4) & Mid(erDatum, 6, 2) & Mid(erDatum, 9, 2)
            .zeit.Value = Mid(erDatum, 12, 2) & Mid(erDatum, 15, 2) & Mid(erDatum, 18, 2)
            ' Card and reader numbers are parsed to integers and zero-padded; for example, card
            ' '42' becomes '000042' and reader '7' becomes '007'.
            .karte.Value = ONLINE1.str0S(CStr(ONLINE1.StringToInt(KartenNr, 0, 0, 0)), 6)
            .leser.Value = ONLINE1.str0S(CStr(ONLINE1.StringToInt(LeserNr, 0, 0, 0)), 3)
        End With

        Dim lngth As Integer
        Dim mynum As Integer
        Dim strc As Integer
        Dim x4 As Integer

        With ONLINE1.komgehRec
            lngth = Len(EreignisInfo)
            ' EreignisInfo arrives as a quoted SQL literal, so its first and last characters are
            ' dropped; input shorter than two characters leaves a single blank as the name.
            If lngth >= 2 Then
                'EreignisInfo = '<NAME>'
                If ONLINE1.ELS_ZA_KOMGEH = True Then
                    .nameA.Value = Trim(Mid(EreignisInfo, 2, lngth - 2))
                Else
                    .nameA.Value = ONLINE1.WinToOem(Trim(Mid(EreignisInfo, 2, lngth - 2)))
                End If
                ' The marker characters 174, 178 and 185, which Write_History prepends for device
                ' reloads and area control, are removed from the front of the stored name; only
                ' one leading marker is removed.
                Select Case Mid(Trim(Mid(EreignisInfo, 2, lngth - 2)), 1, 1)
                    Case Chr(174), Chr(178), Chr(185)
                        .nameA.Value = Mid(.nameA.Value, 2)
                End Select
            Else
                .nameA.Value = " "
            End If
            ' Only booking codes 1 to 4 produce a record; any other code leaves with the result
            ' still False and no error number set.
            Select Case ZEBuchung
                Case 1
                    .aktion.Value = "KO"
                Case 2
                    .aktion.Value = "GE"
                Case 3
                    .aktion.Value = "KG"
                Case 4
                    .aktion.Value = "DG"
                Case Else
                    Exit Function
            End Select

        End With

        On Error GoTo Write_komgeh_err

        If ONLINE1.ELS_ZA_KOMGEH = True Then 'Zeitanlage angebunden!

            Dim valus As String
            ' For MSSQL the row starts with the data string; other backends get an extra leading
            ' null value. All record fields are concatenated into one quoted string.
            If WSQLLINE.USE_MSSQL = True Then
                valus = "'"
            Else
                valus = "null,'"
            End If

            valus = valus & _
                    ONLINE1.komgehRec.datum.Value & _
                    ONLINE1.komgehRec.zeit.Value & _
                    ONLINE1.komgehRec.karte.Value & _
                    ONLINE1.komgehRec.leser.Value & _
                    ONLINE1.komgehRec.aktion.Value & _
                    RTrim(ONLINE1.komgehRec.nameA.Value) & "'"

            SqlBatchX = "insert into quadalin.ZE_TransferDaten values (" & valus & ")"

            If WSQLLINE.SQL_ExecInsertStatement("ZE_TransferDaten", _
                                             "", SqlBatchX, 0, SqlErr, "", -1, DoCommit) = False Then Exit Function

        Else

            Dim rec As String = KomGehRecord()
            x4 = Len(rec)

            mynum = FreeFile()

            ' The file's record length equals one composed record, so LOF divided by it plus one
            ' is the next free record number; for example, 640 bytes with 64-byte records gives
            ' record 11.
            FileOpen(mynum, ZUTRITT_LOGFILE, OpenMode.Random, OpenAccess.Write, OpenShare.Shared, x4)

            strc = CInt(LOF(mynum)) \ x4 + 1

            FilePut(mynum, rec, strc, True)
            FileClose(mynum)

        End If

        Write_KomGeh1 = True

Write_komgeh_out1:
        Exit Function

Write_komgeh_err:
        err1 = Err.Number
        errDesc = Err.Description
        Resume Write_komgeh_out1

    End Function

    ''' <summary>
    ''' komgehRec as one record of zutritt.log (64 characters): VB's file I/O takes no structure
    ''' with FixedLengthString fields ("File I/O of a structure with field 'datum' ... is not valid").
    ''' </summary>
    Private Function KomGehRecord() As String
        ' The fields are concatenated in file order with their separators. Write_KomGeh1 and
        ' AppendLogZutritt both use the length of this string as the record size, so both rely on
        ' the komgehRec fields keeping a fixed length.
        With ONLINE1.komgehRec
            Return .tserv & .sep0 & .datum.Value & .sep1 & .zeit.Value & .sep2 & .karte.Value & .sep3 & .nameA.Value & .sep4 & .leser.Value & .sep5 & .aktion.Value & .CrLf.Value
        End With
    End Function

    ''' <summary>
    ''' Moves every record from ZUTRITT_LOGFILE to the end of ZUTRITT_X_LOGFILE and then empties the
    ''' source. Both files are opened with LockReadWrite for the copy. If either open fails, the
    ''' method returns silently and the records stay where they are. Nothing is done when bookings
    ''' go to the database instead, that is, when ELS_ZA_KOMGEH is set.
    ''' </summary>
    Public Sub AppendLogZutritt()

        If ONLINE1.ELS_ZA_KOMGEH = True Then Exit Sub

        Dim x1 As Integer
        Dim x2 As Integer
        Dim x3 As Integer
        Dim x5 As Integer

        ' The record size must equal the one used when writing, or the record numbers below would
        ' not line up.
        Dim x4 As Integer = Len(KomGehRecord())

        Dim hFILTIN As Integer = FreeFile()

        On Error Resume Next

        FileOpen(hFILTIN, ZUTRITT_LOGFILE, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite, x4)

        x1 = Err.Number

        On Error GoTo 0

        If x1 <> 0 Then
            Exit Sub
        End If

        ' Only whole records are counted; a trailing partial record is ignored by the integer
        ' division.
        x2 = CInt(LOF(hFILTIN)) \ x4

        If x2 = 0 Then
            'kein neuer Datensatz
            FileClose(hFILTIN)
            Exit Sub
        End If

        Dim hFILTOUT As Integer = FreeFile()

        On Error Resume Next

        'OpenShare.LockReadWrite auch hier!
        FileOpen(hFILTOUT, ZUTRITT_X_LOGFILE, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite, x4)

        x1 = Err.Number

        On Error GoTo 0

        If x1 <> 0 Then
            'Bei Fehler:
            FileClose(hFILTIN)
            Exit Sub
        End If

        ' Copies are appended after the existing records; for example, 3 source records with 10
        ' target records are written to positions 11, 12 and 13.
        x3 = CInt(LOF(hFILTOUT)) \ x4

        Dim rec As String = Space(x4)
        For x5 = 1 To x2
            FileGet(hFILTIN, rec, x5, True)
            FilePut(hFILTOUT, rec, x5 + x3, True)
        Next x5

        FileClose(hFILTOUT)
        FileClose(hFILTIN)

        hFILTIN = FreeFile()

        ' Reopening the source in Output mode truncates it to zero length once the copy has been
        ' closed.
        FileOpen(hFILTIN, ZUTRITT_LOGFILE, OpenMode.Output, OpenAccess.Write, OpenShare.LockReadWrite, -1)
        FileClose(hFILTIN)

    End Sub

    ''' <summary>
    ''' Links an event-info row to a device in Ereignis_Info_Devices. With MSSQL or Firebird it
    ''' first looks for an existing pair and returns True without inserting if one is found; OK1 set
    ''' by Get_Field is treated as a query error and returns False. Other backends insert directly.
    ''' </summary>
    Private Function Insert_EreignisInfoDevice(ByVal EreignisInfoNr As Integer, ByVal DeviceNr As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim SQLErr As Boolean
        Dim TableNameX As String = "quadalin.Ereignis_Info_Devices"

        Dim SqlFields As String
        Dim SBatchX As String
        Dim KeyFld As String

        If WSQLLINE.USE_MSSQL Or WSQLLINE.USE_FBSQL Then

            Dim OK1 As Boolean

            KeyFld = "DeviceNr"

            SqlFields = ONLINE1.Get_Field(TableNameX, KeyFld, "where EreignisInfoNr=" + CStr(EreignisInfoNr) + " and DeviceNr=" + CStr(DeviceNr), OK1)
            If OK1 = True Then
                'Error
                Exit Function
            ElseIf SqlFields <> "" Then
                'DeviceNr exists!
                Insert_EreignisInfoDevice = True
                Exit Function
            End If

        End If

        ' The values are the info number and the device number, in that column order.
        SqlFields = CStr(EreignisInfoNr) + "," + CStr(DeviceNr)

        SBatchX = USINGX.using2S("insert into # values(#)", TableNameX, SqlFields)

        If WSQLLINE.SQL_ExecInsertStatement(TableNameX, "", SBatchX, -194, SQLErr, "", -1, DoCommit) = False Then
            Exit Function
        End If

        Insert_EreignisInfoDevice = True

    End Function

    ''' <summary>
    ''' Finds or creates the Ereignis_Infos row for the given person, card, info text and client,
    ''' returns its number in ErInfoNr, moves its EreignisDatum forward, and links it to the device.
    ''' The literal 'null' as EreignisInfo means no info: the number becomes '0' and the client 0.
    ''' Writes here pass False for committing, so the caller's commit or rollback covers these rows.
    ''' </summary>
    Private Function Write_EreignisInfo(ByVal EreignisNr As Integer, ByVal StammNr As Integer, ByVal DeviceNr As Integer, _
                                        ByVal KartenNr As String, ByVal EreignisInfo As String, ByVal erDatum As String, _
                                        ByRef ErInfoNr As String, ByVal MandantNr As Integer) As Boolean

        Dim GetErr As Boolean
        Dim SQLErr As Boolean
        Dim EInfoX As String
        Dim xKart As String
        Dim KeyFld As String 'für Get_Field

        Dim TableNameX As String = "quadalin.Ereignis_Infos"
        Dim WhereClx As String
        Dim SBatchX As String
        Dim UVCx As String

        ' 'null' is compared as text because callers pass SQL literals, not raw strings.
        If EreignisInfo = "null" Then
            ErInfoNr = "0"
            MandantNr = 0

        Else    'EreignisInfo exists!
            ' EreignisInfo is already a quoted literal. Above 82 characters the opening quote is
            ' dropped, the rest is cut to 80 characters and quoted again, so at most 80 characters
            ' of content remain.
            If Len(EreignisInfo) > 82 Then
                EInfoX = FUNCTIONS.AddHk(FUNCTIONS.StringMaxChars(Mid(EreignisInfo, 2), 80))
            Else
                EInfoX = EreignisInfo
            End If

            ' Without a card number the filter and the insert use an empty quoted string instead
            ' of null.
            If KartenNr = "null" Then
                xKart = "''"
            Else
                xKart = FUNCTIONS.AddHk(KartenNr)
            End If

            KeyFld = "EreignisInfoNr"
            WhereClx = "where StammNr=" + CStr(StammNr) + " and KartenNr=" + xKart + " and EreignisInfo=" + EInfoX
            WhereClx = WhereClx + " and MandantNr=" + CStr(MandantNr)

            ' An empty result means no matching row exists; a query error returns False with
            ' ErInfoNr set to '0'.
            ErInfoNr = ONLINE1.Get_Field(TableNameX, KeyFld, WhereClx, GetErr)
            If GetErr Then
                ErInfoNr = "0"
                Exit Function
            End If

            If ErInfoNr = "" Then

                ' For MSSQL the values start with the date; other backends get an extra leading
                ' null value first.
                If WSQLLINE.USE_MSSQL Then
                    UVCx = WSQLLINE.Convert_DateTime(erDatum) & "," & CStr(StammNr) & ","
                Else
                    UVCx = "null," & WSQLLINE.Convert_DateTime(erDatum) & "," & CStr(StammNr) & ","
                End If

                UVCx = UVCx + xKart + "," & EInfoX & "," & CStr(MandantNr)

                SBatchX = USINGX.using2S("insert into # values(#)", TableNameX, UVCx)

                If WSQLLINE.SQL_ExecInsertStatement(ONLINE1.TBL_EREIGNISINFO, "", SBatchX, -196, _
                                                    SQLErr, "", -1, False) = False Then
                    Exit Function
                End If

                ' The number is read again with the same filter after the insert, because the
                ' insert does not return it.
                ErInfoNr = ONLINE1.Get_Field(TableNameX, KeyFld, WhereClx, GetErr)
                If GetErr Or ErInfoNr = "" Then
                    ErInfoNr = "0"
                    Exit Function
                End If

            End If
        End If

        'Wenn EreignisDatum=Null oder älter als erDatum ist, dann auf erDatum setzen!
        UVCx = "EreignisDatum=" & WSQLLINE.Convert_DateTime(erDatum) & ",MandantNr=" & CStr(MandantNr)

        ' The update also sets MandantNr, so the row always carries the client of the latest
        ' event.
        SBatchX = USINGX.using2S("update # set # ", TableNameX, UVCx)
        SBatchX = SBatchX & "where EreignisInfoNr=" + ErInfoNr

        ' The date moves forward, or back from a date in the future: a row is updated when its
        ' EreignisDatum is older than erDatum or later than the database time. For number '0',
        ' rows with a null date are included as well.
        SBatchX = SBatchX + " and (EreignisDatum < " + WSQLLINE.Convert_DateTime(erDatum)
        SBatchX = SBatchX + " or EreignisDatum > now(*)"

        If ErInfoNr = "0" Then
            SBatchX = SBatchX + " or EreignisDatum is null)"
        Else
            SBatchX = SBatchX + ")"
        End If

        If WSQLLINE.SQL_ExecUpdateStatement(ONLINE1.TBL_EREIGNISINFO, "", SBatchX, 100, SQLErr, "", -1, False) = False Then
            Exit Function
        End If

        ' The function result is the device-link result, so a failed link makes Write_History roll
        ' back.
        Write_EreignisInfo = Insert_EreignisInfoDevice(ONLINE1.valI(ErInfoNr), DeviceNr, False)

    End Function

    ''' <summary>
    ''' Records a valid-to date decoded from a device event so that HandleValidToData2 can use it
    ''' later. It acts only in intelligent transponder mode and only for device types 3E and 3F.
    ''' Each call appends one entry; for example, serial 'A1B2C3D4' with 31 December 2025 23:59:00
    ''' adds 'A1B2C3D42025-12-31 23:59:00', separated from earlier entries by '_'.
    ''' </summary>
    Private Sub HandleValidToData1(ByVal DeviceTyp2 As String, ByVal DeviceSNr8 As String, ByVal vtTag As Integer, ByVal vtMonat As Integer, ByVal vtJahr As Integer, ByVal vtStunde As Integer, ByVal vtMinute As Integer, ByVal vtSekunde As Integer)
        If Not ONLINE1.PRO_TRSMODE_INTELLIGENT Then Exit Sub
        Dim ValiDat As String
        Select Case DeviceTyp2
            Case "3E", "3F" 'ENFBW-0C, ENFBDU-1
                ValiDat = ONLINE1.str0(vtJahr, 4) & "-" & ONLINE1.str0(vtMonat, 2) & "-" & ONLINE1.str0(vtTag, 2) & " "
                ValiDat = ValiDat & ONLINE1.str0(vtStunde, 2) & ":" & ONLINE1.str0(vtMinute, 2) & ":" & ONLINE1.str0(vtSekunde, 2)
                If ValidToData = "" Then
                    ValidToData = DeviceSNr8 & ValiDat
                Else
                    ValidToData = ValidToData & "_" & DeviceSNr8 & ValiDat
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Consumes the ValidToData entry of this device and writes it to the person: the event time
    ''' goes to ST_T1 and the valid-to date to ST_T2. Every entry whose first 8 characters match the
    ''' serial is removed; if there are several, the last one supplies the date. Only a 19-character
    ''' date is written. The remaining entries are joined back into ValidToData, so dates queued for
    ''' other devices survive.
    ''' </summary>
    Private Sub HandleValidToData2(ByVal DeviceTyp2 As String, ByVal DeviceSNr8 As String, ByVal StammNr As Integer, ByVal erDatum As String, ByRef DbError As Boolean, ByVal DoCommit As Boolean)
        If Not ONLINE1.PRO_TRSMODE_INTELLIGENT Then Exit Sub
        Dim i As Integer
        Dim sqlErr As Boolean
        Dim delta As Integer
        Dim ValiArr As String()
        Dim DatVal As String
        Dim UpDate1 As Boolean
        Dim Whclause As Integer
        Dim dateFrom As String
        Dim dateTo As String
        Dim SBatch As String

        Select Case DeviceTyp2
            Case "3E", "3F" 'ENFBW-0C, ENFBDU-1
                If ValidToData = "" Then Exit Sub
                ValiArr = Split(ValidToData, "_")
                DatVal = ""
                For i = 0 To UBound(ValiArr)
                    ' Matching is by the first 8 characters, so the serial passed in must have the
                    ' same 8-character form used by HandleValidToData1.
                    If Left(ValiArr(i), 8) = DeviceSNr8 Then
                        DatVal = Mid(ValiArr(i), 9)
                        ValiArr(i) = ""
                    End If
                Next i
                'first handle DatVal with T1 T2
                delta = DEVICE2.SelectSecondsToNow(erDatum)
                ' An event 0 to 19 seconds old, per SelectSecondsToNow, overwrites both columns
                ' unconditionally. An older event only writes them when ST_T2 is null or earlier
                ' than the new date, so it never lowers a later ST_T2 already stored.
                UpDate1 = (delta >= 0) And (delta < 20)
                If DatVal <> "" Then
                    If Len(DatVal) = 19 Then
                        dateFrom = WSQLLINE.Convert_DateTime(erDatum)
                        dateTo = WSQLLINE.Convert_DateTime(DatVal)

                        SBatch = USINGX.using1S("update # set ", "quadalin.Stamms")
                        SBatch = SBatch & USINGX.using2S("ST_T1=#, ST_T2=# ", dateFrom, dateTo)

                        If UpDate1 Then
                            SBatch = SBatch & USINGX.using1I("where StammNr=#", StammNr)
                            Whclause = 0
                        Else
                            SBatch = SBatch & USINGX.using2S("where StammNr=# and ((ST_T2 is null) or (ST_T2 < #))", CStr(StammNr), dateTo)
                            Whclause = 100
                        End If

                        If Not WSQLLINE.SQL_ExecUpdateStatement(ONLINE1.TBL_STAMMSATZ, "", SBatch, Whclause, sqlErr, "", -1, DoCommit) Then
                            DbError = True
                        End If
                    End If
                End If
                'end of T1 T2 handle

                ValidToData = ""
                ' Entries blanked in the first loop are left out, and the rest are joined again
                ' with '_'.
                For i = 0 To UBound(ValiArr)
                    If ValiArr(i) <> "" Then
                        If ValidToData = "" Then
                            ValidToData = ValiArr(i)
                        Else
                            ValidToData = ValidToData + "_" + ValiArr(i)
                        End If
                    End If
                Next i
        End Select
    End Sub

    ''' <summary>
    ''' Unpacks a packed 4-byte timestamp starting at buffer(idx): day 5 bits, month 4 bits, year 6
    ''' bits as an offset from 2000, hour 5 bits, minute 6 bits and second 6 bits. For example,
    ''' bytes &amp;H4B &amp;H2C &amp;HE7 &amp;H8F give day 9, month 3*2+0 = 6, year 22+2000 = 2022,
    ''' hour 0*16+14 = 14, minute 7*4+2 = 30 and second 15.
    ''' </summary>
    Private Sub Convert_OEM_ACM_PRO_DateTime(ByVal buffer() As Byte, ByVal idx As Integer, _
                                             ByRef xtag As Integer, ByRef xmonat As Integer, ByRef xjahr As Integer, _
                                             ByRef xstunde As Integer, ByRef xminute As Integer, ByRef xsekunde As Integer)

        xtag = (buffer(idx) And &HF8) \ 8
        xmonat = (buffer(idx) And &H7) * 2 + (buffer(idx + 1) And &H80) \ &H80
        xjahr = (buffer(idx + 1) And &H7E) \ 2 + 2000
        xstunde = (buffer(idx + 1) And &H1) * 16 + (buffer(idx + 2) And &HF0) \ 16
        xminute = (buffer(idx + 2) And 15) * 4 + (buffer(idx + 3) And &HC0) \ &H40
        xsekunde = buffer(idx + 3) And &H3F

    End Sub

    ''' <summary>
    ''' Decodes one event block from a device and logs it. The device type selects the block layout
    ''' (8 or 10 bytes), how the timestamp is decoded, and the table that maps device codes to event
    ''' numbers; blocks with invalid dates are skipped with True. The card type and number are built
    ''' per layout, person data is looked up for card events, and events not enabled on the device
    ''' are dropped unless special handling keeps them. Enabled events are written with info,
    ''' booking, presence, rights, blacklist and area updates. Any database failure jumps to
    ''' write_history_end.
    ''' </summary>
    Public Function Write_History(ByRef xdev1 As DeviceType, ByVal er As String, ByVal aTag As Integer, ByVal aMonat As Integer, ByVal aJahr As Integer, ByRef InsertDone As Boolean, ByVal DoCommit As Boolean) As Boolean

        Dim AreaNr As Integer
        Dim ReaderNr As Integer
        Dim erByte(10) As Byte
        Dim Leerdatei As Boolean
        Dim err4 As Boolean
        Dim err12 As Boolean
        Dim zeit1 As String
        Dim ErrFlag As Boolean
        Dim StammBlacklisted As Boolean
        Dim xDeviceNr As Integer
        Dim HasAreaCtrl As Boolean
        Dim StammFound As Boolean
        Dim IsStammDel1 As Boolean
        Dim IsStammDelAll As Boolean
        Dim taktiv As Boolean
        Dim IsStammInsMaster As Boolean
        Dim UmCardSet As Boolean
        Dim SetValidToData As Boolean
        Dim xactiv As Boolean

        Dim IS_MT12EU As Boolean
        Dim IS_IA12EU As Boolean
        Dim IS_OEMCOMP As Boolean
        Dim Is2CC As Boolean
        Dim IS_STZ4RDX As Boolean
        Dim IS_ACMPRO As Boolean
        Dim IS_OEMPROT As Boolean

        Dim xJahr As Integer
        Dim xMonat As Integer
        Dim xTag As Integer
        Dim xStunde As Integer
        Dim xMinute As Integer
        Dim xSekunde As Integer

        Dim TagStr As String
        Dim MonatStr As String
        Dim JahrStr As String
        Dim StundeStr As String
        Dim MinuteStr As String
        Dim SekundeStr As String

        Dim xDat1 As String
        Dim IoName As String
        Dim x3 As Integer
        Dim eventx As Integer
        Dim evtNr As Integer
        Dim x11 As Integer
        Dim IoLevel As Integer

        Dim tSerNr As String
        Dim tPersNr1 As String
        Dim tErInfoNr As String
        Dim StammNr As Integer
        Dim StammMndt As Integer
        Dim ZE_Ok As Boolean

        Dim PtgTrsNr As Integer
        Dim ReloadDev As Integer
        Dim TagesSekDiff1 As Integer

        Dim devZE_Buchung As Integer
        Dim xZeBucBez As String
        Dim ZeBuchung As Integer

        Dim tt1 As String
        Dim tt3 As String
        Dim valus_KeyNr As String
        Dim CardId As String
        Dim TextX As String
        Dim Prefix1 As String
        Dim Info27 As String
        Dim TableNameX As String
        Dim SBatch1 As String
        Dim SqlErr As Boolean
        Dim EType As Boolean
        Dim WhereClx As String
        Dim StS1 As Integer
        Dim BlackId As String

        Dim vtTag As Integer
        Dim vtMonat As Integer
        Dim vtJahr As Integer
        Dim vtStunde As Integer
        Dim vtMinute As Integer
        Dim vtSekunde As Integer

        Dim xdev As DeviceType
        xdev.Initialize()

        'Reset Thekla-Index-Direktzugriff aller Geräte!
        PTG_ACM_RDR.PtgUmCard.DeviceIndex = 0
        PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0

        tSerNr = ""
        tPersNr1 = ""
        tErInfoNr = ""
        InsertDone = False
        taktiv = True
        Leerdatei = True
        IoName = "null"

        ' Decoding works on xdev. Values that must reach the caller's device entry, such as
        ' LowHighLevelDone, the re-online flag and OnlineStatus, are written through xdev1.
        xdev = xdev1

        ' Device types without a case here use the 8-byte layout decoded in the first branch
        ' below.
        Select Case xdev.DeviceTyp.Value

            Case "14" 'MT12EU/TR
                IS_MT12EU = True

            Case "15" 'IA12EU/TR
                IS_IA12EU = True

            Case "16" 'Oem-Comp35
                IS_OEMCOMP = True

            Case "18" '2CC
                Is2CC = True

            Case "22" 'Oem-Prot
                IS_STZ4RDX = True
                IS_OEMPROT = True

            Case "32", "34", "36", "3C", "3E", "3F" '2CV, 3LD/2CD/ACM, PRO, ENFBW, ENFBDU
                IS_ACMPRO = True

            Case "4B", "4F" 'LE-PTG-MOD-XX
                IS_OEMPROT = True

        End Select

        ' Legacy 8-byte layout: byte 1 is the event code, the value 255 marks an empty slot, and
        ' the year is not stored in the block.
        If Not (IS_MT12EU Or IS_IA12EU Or IS_OEMCOMP Or Is2CC Or IS_ACMPRO Or IS_OEMPROT) Then

            For x11 = 1 To 8
                erByte(x11) = CByte(Asc(Mid(er, x11, 1)))
                If Leerdatei Then Leerdatei = (erByte(x11) = 255)
            Next x11

            x3 = erByte(1)
            Leerdatei = (x3 = 255)

            If Leerdatei Then Return True

            ' The day is the top 5 bits of byte 2 and the month the high nibble of byte 4; the low
            ' nibble of byte 4 is kept as the transponder type used further down.
            xTag = (erByte(2) And 248) \ 8 'Tag-Stunde/32
            xMonat = erByte(4) \ 16 'Monat/256
            erByte(4) = erByte(4) And CByte(15)
            ' The year is taken from today and reduced by one when the event's month and day lie
            ' after today; for example, today 10 March 2024 and an event in month 12 give 2023.
            If xJahr = 0 Then xJahr = aJahr
            If xJahr = aJahr Then
                If xMonat > aMonat Then
                    xJahr = xJahr - 1
                ElseIf xMonat = aMonat Then
                    If xTag > aTag Then xJahr = xJahr - 1
                End If
            End If
            ' The hour combines the low 3 bits of byte 2 with the top 2 bits of byte 3; for
            ' example, byte 2 &H7B and byte 3 &H5E give day 15, hour 3*4+1 = 13 and minute 30.
            xStunde = (erByte(2) And 7) * 4 + (erByte(3) And &HC0) \ &H40
            xMinute = erByte(3) And &H3F
            xSekunde = 0

        ElseIf IS_OEMCOMP Then

            For x11 = 1 To 8
                erByte(x11) = CByte(Asc(Mid(er, x11, 1)))
                If Leerdatei Then Leerdatei = (erByte(x11) = 255)
            Next x11
            x3 = erByte(3)

            ' An OEM-Comp block is empty when all bytes are 255 or when bytes 4 to 8 are all zero.
            If Not Leerdatei Then Leerdatei = (erByte(4) = 0) And (erByte(5) = 0) And (erByte(6) = 0) And (erByte(7) = 0) And (erByte(8) = 0)

            If Leerdatei Then Return True

            ' The year is byte 5 shifted right by one plus 2000. The month spans bit 0 of byte 5
            ' and the top 3 bits of byte 4, and the day is the low 5 bits of byte 4. For example,
            ' byte 5 = 48 and byte 4 = 106 give 10 March 2024. The time bytes are converted with
            ' ONLINE1.bcdB.
            xJahr = erByte(5) \ 2
            xJahr = xJahr + 2000
            xMonat = (erByte(5) And 1) * 8 + erByte(4) \ 32
            xTag = erByte(4) And 31
            xStunde = ONLINE1.bcdB(erByte(6))
            xMinute = ONLINE1.bcdB(erByte(7))
            xSekunde = ONLINE1.bcdB(erByte(8))

        ElseIf Is2CC Then

            For x11 = 1 To 10
                erByte(x11) = CByte(Asc(Mid(er, x11, 1)))
            Next x11

            x3 = erByte(1)
            ' Code 232 carries version data, not an event. It is handed to Build_PtgVersion and
            ' the method ends without a display line or event row.
            If x3 = 232 Then
                If PTG_ACM_RDR.Build_PtgVersion(xdev1, erByte, DoCommit) = False Then
                    ErrFlag = True
                End If
                GoTo write_history_end
            End If

            xTag = erByte(2)
            xMonat = erByte(3)
            ' The year is stored as century and year bytes; for example, 20 and 24 give 2024.
            xJahr = erByte(4) * 100 + erByte(5)
            xStunde = erByte(6)
            xMinute = erByte(7)
            xSekunde = 0

        ElseIf IS_OEMPROT Then

            ' The OEM-Prot layout has no empty-slot check, so every block is decoded.
            For x11 = 1 To 10
                erByte(x11) = CByte(Asc(Mid(er, x11, 1)))
            Next x11
            x3 = erByte(1)

            Convert_OEM_ACM_PRO_DateTime(erByte, 2, xTag, xMonat, xJahr, xStunde, xMinute, xSekunde)

        Else

            ' The remaining 10-byte layouts keep the event code in byte 1 and are empty when it is
            ' 255; the timestamp is packed in bytes 2 to 5.
            For x11 = 1 To 10
                erByte(x11) = CByte(Asc(Mid(er, x11, 1)))
                If Leerdatei Then Leerdatei = (erByte(x11) = 255)
            Next x11
            x3 = erByte(1)
            Leerdatei = (x3 = 255)
            If Not Leerdatei Then
                Leerdatei = (erByte(2) = 0) And (erByte(3) = 0) And (erByte(4) = 0) And (erByte(5) = 0)
                If Leerdatei Then Leerdatei = False
            End If
            If Leerdatei Then Return True

            Convert_OEM_ACM_PRO_DateTime(erByte, 2, xTag, xMonat, xJahr, xStunde, xMinute, xSekunde)

        End If

        ' Day and month ranges are checked first, so the Select below only sees days 1-31 and
        ' months 1-12.
        If xTag < 1 Or xTag > 31 Then err4 = True

        If Not err4 Then
            If xMonat < 1 Or xMonat > 12 Then err4 = True
        End If

        If Not err4 Then
            Select Case xTag
                Case 29
                    If xMonat = 2 Then
                        ' CInt(True) is -1, so Abs gives 1 for a leap year and 0 otherwise; 29
                        ' February is therefore rejected only in years IsSchaltjahr does not
                        ' accept.
                        err4 = Math.Abs(CInt(IsSchaltjahr(xJahr))) = 0
                    End If
                Case 30
                    If xMonat = 2 Then err4 = True
                Case 31
                    Select Case xMonat
                        Case 2, 4, 6, 9, 11
                            err4 = True
                    End Select
            End Select
        End If

        If Not err4 Then
            ' A valid date with an impossible time sets a separate flag, but both flags lead to
            ' the same skip below.
            If xStunde > 23 Or xMinute > 59 Or xSekunde > 59 Then err12 = True
        End If

        TagStr = ONLINE1.str0(xTag, 2)
        MonatStr = ONLINE1.str0(xMonat, 2)
        JahrStr = CStr(xJahr)
        StundeStr = ONLINE1.str0(xStunde, 2)
        MinuteStr = ONLINE1.str0(xMinute, 2)
        SekundeStr = ONLINE1.str0(xSekunde, 2)

        'Jahr-Monat-Tag
        xDat1 = JahrStr & "-" & MonatStr & "-" & TagStr & " " & StundeStr & ":" & MinuteStr & ":" & SekundeStr

        'Tag.Monat.Jahr Anzeige
        zeit1 = TagStr & "." & MonatStr & "." & JahrStr & " " & StundeStr & ":" & MinuteStr
        If ONLINE1.DebugOn Then zeit1 = zeit1 & ":" & SekundeStr

        ' Blocks with an invalid date or time are dropped and reported as handled (True), so one
        ' bad block does not stop the batch; in debug mode the raw bytes are shown.
        If err4 Or err12 Then
            If ONLINE1.DebugOn Then
                TextX = "Date/Time-Error: "
                TextX = TextX & DC.StrHexAscii(er)
                onlineF.AddToText(zeit1 & " - " & DEVICE1.LeserNameX20(xdev) & " - " & TextX, 13, True, False)
            End If
            Return True
        End If

        xDeviceNr = xdev.DeviceNr

        ' Get_DeviceInfo fills the reader number, description, booking mode and client for the
        ' event time; the device number is put back afterwards if the call changed it.
        DEVICE1.Get_DeviceInfo(xDat1, FUNCTIONS.AddHk(xdev.DeviceTyp.Value), FUNCTIONS.AddHk(xdev.DeviceSNr.Value), _
                               xdev.DeviceNr, xdev.LeserNr, xdev.DeviceDesc, _
                               xdev.ZE_Buchung, xdev.DeviceMndt)

        If xdev.DeviceNr <> xDeviceNr Then
            xdev.DeviceNr = xDeviceNr
        End If

        'Thekla-Online!
        If xdev1.TheklaReOnline Then
            xdev1.TheklaReOnline = False
            TagesSekDiff1 = PSRVTCP.TagesSekDiff(xdev.TagesSek(1))
            If TagesSekDiff1 > 20 Then
                TagesSekDiff1 = 0
            Else
                xdev1.LowHighLevelDone = 0
                If PTG_ACM_RDR.PassControlActive AndAlso ONLINE1.TYP_UM_RDR1 = "32" AndAlso xdev.UmStatus > 0 Then
                    TagesSekDiff1 = DEVICE2.SelectSecondsToNow(xDat1)
                    If TagesSekDiff1 > 20 Then
                        PTG_ACM_RDR.PassDeniedCntX = 20
                    End If
                End If
            End If
        End If

        ' eventx keeps the raw device code for display and later checks, while x3 is rewritten
        ' below to the internal event number.
        eventx = x3
        evtNr = xLogNr(x3)

        If xdev.DeviceTyp.Value = "12" Then 'MS14/16

            ' MS14/16 I/O codes fold pairs into one input index and a level. Code 96 gives
            ' |96-105| = 9, index 9\2 = 4, level 0 because 9 is odd, and event 99+4 = 103. Code
            ' 103 gives 2, index 1, level 1 and event 100.
            Select Case x3
                Case 96 To 103
                    evtNr = 4
                    x3 = Math.Abs(x3 - 105)
                    x11 = x3 \ 2
                    IoLevel = Math.Abs(CInt(x3 Mod 2 = 0))
                    IoName = SPS.Get_SPS_IO_Desc(False, xdev.SPS_ConfigNr, x11 + 4, IoLevel, False)
                    x3 = 99 + x11

                ' Codes 104-111 use the same folding with offset 113 and map to events 96 to 99.
                Case 104 To 111
                    evtNr = 4
                    x3 = Math.Abs(x3 - 113)
                    x11 = x3 \ 2
                    IoLevel = Math.Abs(CInt(x3 Mod 2 = 0))
                    IoName = SPS.Get_SPS_IO_Desc(False, xdev.SPS_ConfigNr, x11, IoLevel, False)
                    x3 = 95 + x11

            End Select

        ElseIf xdev.DeviceTyp.Value = "13" Then 'MS12/16

            Select Case x3

                Case 110
                    x3 = 96
                    evtNr = 4
                    IoName = lg(152)

                Case 111
                    x3 = 96
                    evtNr = 4
                    IoName = lg(153)

                Case 185
                    x3 = 176
                    evtNr = xLogNr(x3)

                Case 186
                    x3 = 177
                    evtNr = xLogNr(x3)

                Case 187
                    x3 = 183
                    evtNr = xLogNr(x3)

                Case 188
                    x3 = 184
                    evtNr = xLogNr(x3)

            End Select

        ElseIf IS_MT12EU Then 'MT12EU / LE-PTG-MOD-14

            ' MT12EU codes 96-103 and 112-119 compute an I/O description and then return True, so
            ' these blocks produce neither a display line nor an event row.
            Select Case x3

                Case 96 To 103
                    evtNr = 4
                    x3 = x3 - 94
                    x11 = x3 \ 2
                    IoLevel = Math.Abs(CInt(x3 Mod 2 = 0))
                    IoName = SPS.Get_SPS_IO_Desc(False, xdev.SPS_ConfigNr, x11 + 4, IoLevel, False)
                    x3 = 99 + x11
                    Return True

                Case 112 To 119
                    evtNr = 4
                    x3 = x3 - 110
                    x11 = x3 \ 2
                    IoLevel = Math.Abs(CInt(x3 Mod 2 = 0))
                    IoName = SPS.Get_SPS_IO_Desc(False, xdev.SPS_ConfigNr, x11, IoLevel, False)
                    x3 = 95 + x11
                    Return True

                Case 128 To 131
                    Select Case x3
                        Case 128, 129
                            x3 = 132
                            evtNr = xLogNr(x3)

                        Case 130, 131
                            x3 = 133
                            evtNr = xLogNr(x3)
                    End Select

                Case 144
                    x3 = 147
                    evtNr = xLogNr(x3)

                Case 178
                    x3 = 198
                    evtNr = xLogNr(x3)

                Case 181
                    x3 = 201
                    evtNr = xLogNr(x3)

                Case 182
                    x3 = 202
                    evtNr = xLogNr(x3)

            End Select

        ElseIf IS_IA12EU OrElse IS_ACMPRO Then

            ' IA12/ACM/PRO codes below 100 are I/O changes filed under category 4. Codes 0-3 are
            ' the first inputs (code 0 gives x3 2, index 1, level 1), codes 4-31 are additional
            ' inputs, codes 32-35 further inputs, and codes 36-99 additional outputs.
            If x3 < 4 Then

                evtNr = 4
                x3 = x3 + 2
                x11 = x3 \ 2
                IoLevel = Math.Abs(CInt(x3 Mod 2 = 0))
                IoName = SPS.Get_SPS_IO_Desc(True, xdev.SPS_ConfigNr, x11, IoLevel, IS_ACMPRO)
                x3 = 104

            ElseIf x3 < 32 Then

                evtNr = 4
                ' Additional input numbers start at 1 for code 4; a lookup error ends processing
                ' through write_history_end.
                x11 = x3 - 3
                IoName = SPS.Get_AddInputDesc(xdev.DeviceNr, x11, ErrFlag)
                If ErrFlag Then GoTo write_history_end
                x3 = 104

            ElseIf x3 < 36 Then

                evtNr = 4
                x3 = x3 - 30
                x11 = x3 \ 2
                IoLevel = Math.Abs(CInt(x3 Mod 2 = 0))
                IoName = SPS.Get_SPS_IO_Desc(True, xdev.SPS_ConfigNr, x11 + 2, IoLevel, IS_ACMPRO)
                x3 = 105

            ElseIf x3 < 100 Then

                ' Output codes are folded like inputs: code 36 gives 2, index 1, level 1; code 99
                ' gives 65, index 32, level 0.
                evtNr = 4
                x3 = x3 - 34
                x11 = x3 \ 2
                IoLevel = Math.Abs(CInt(x3 Mod 2 = 0))
                IoName = SPS.Get_AddOutputDesc(xdev.DeviceNr, x11, IoLevel, ErrFlag)
                If ErrFlag Then GoTo write_history_end
                x3 = 105

            Else

                ' Codes 100 and above are translated one by one into internal event numbers; case
                ' 128 keeps its code unchanged. Unlisted codes set the sentinel -2, so the event
                ' is reported as unknown instead of reading xLogNr.
                Select Case x3

                    Case 109 'Relais9 kurz EIN
                        x3 = 218
                        IoName = lg(271)

                    Case 110 'Relais9 lang EIN
                        x3 = 218
                        IoName = lg(272)

                    Case 111 'Relais10 kurz EIN
                        x3 = 219
                        IoName = lg(273)

                    Case 112 'Relais10 lang EIN
                        x3 = 219
                        IoName = lg(274)

                    Case 113 'Relais11 kurz EIN
                        x3 = 220

                    Case 114 'Relais12 kurz EIN
                        x3 = 221

                    Case 115 'Alarm Beginn
                        x3 = 15

                    Case 116 'Alarm Ende
                        x3 = 164

                    Case 117
                        x3 = 176
                        IoName = "<" + lg(1) + ">"

                    Case 118
                        x3 = 177
                        IoName = "<" + lg(1) + ">"

                    Case 119
                        x3 = 183
                        IoName = "<" + lg(1) + ">"

                    Case 120
                        x3 = 184
                        IoName = "<" + lg(1) + ">"

                    Case 121
                        x3 = 176
                        IoName = "<" + lg(165) + ">"

                    Case 122
                        x3 = 177
                        IoName = "<" + lg(165) + ">"

                    Case 123
                        x3 = 163

                    Case 124
                        x3 = 82

                    Case 125
                        x3 = 80

                    Case 126
                        x3 = 83

                    Case 127
                        x3 = 162

                    Case 128
                        'Transponder --> OK relay 1

                    Case 129
                        x3 = 147

                    Case 130
                        x3 = 146

                    Case 131
                        x3 = 149

                    Case 132
                        x3 = 150

                    Case 144
                        x3 = 203

                    Case 145
                        x3 = 202

                    Case 146
                        x3 = 202

                    Case 147, 148
                        x3 = 180

                    Case 149
                        x3 = 201

                    Case 150
                        x3 = 201

                    Case 151, 152
                        x3 = 179

                    Case 153, 154
                        x3 = 178

                    Case 157
                        x3 = 27
                        ' The second timestamp in bytes 7 to 10 is a valid-to date. It is shown in
                        ' the description and queued by HandleValidToData1 until a later card
                        ' event of the same device writes it to the person.
                        Convert_OEM_ACM_PRO_DateTime(erByte, 7, vtTag, vtMonat, vtJahr, vtStunde, vtMinute, vtSekunde)
                        IoName = lg(320) + " = " + ONLINE1.str0(vtTag, 2) + "." + ONLINE1.str0(vtMonat, 2) + "." + ONLINE1.str0(vtJahr, 4) + " " + ONLINE1.str0(vtStunde, 2) + ":" + ONLINE1.str0(vtMinute, 2)
                        HandleValidToData1(xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, vtTag, vtMonat, vtJahr, vtStunde, vtMinute, vtSekunde)

                    Case 158
                        x3 = 27
                        IoName = lg(145) + ".!"

                    Case 160, 161
                        x3 = 34

                    Case 168
                        x3 = 194

                    Case 169
                        x3 = 195

                    Case 176
                        x3 = 10

                    Case 177
                        x3 = 11

                    Case 178
                        x3 = 12

                    Case 184
                        x3 = 17

                    Case 185
                        x3 = 16

                    Case 186
                        x3 = 23

                    Case 192, 193
                        x3 = 2

                    Case 194, 195
                        x3 = 1

                    Case 196, 197
                        x3 = 3

                    Case 205
                        x3 = 234

                    Case 206
                        x3 = 145

                    Case 208
                        x3 = 48

                    Case 209
                        x3 = 49

                    Case 210
                        x3 = 64

                    Case 211
                        x3 = 4

                    Case 212
                        x3 = 14

                    Case 213
                        x3 = 52

                    Case 224
                        ' Marks the card for removal from the blacklist, which happens after the
                        ' event row has been stored.
                        StammBlacklisted = True
                        x3 = 166

                    Case 231
                        x3 = 26
                        IoName = lg(296)

                    Case 232
                        x3 = 26
                        IoName = lg(297)

                    Case 233
                        x3 = 26
                        IoName = lg(298)

                    Case 234
                        x3 = 26
                        IoName = lg(296) + "-2"

                    Case 236
                        x3 = 26
                        IoName = lg(299)

                    Case 237
                        x3 = 24
                        IoName = lg(300) + ", " + lg(301) + ", " + lg(302)

                    Case 238
                        x3 = 151
                        IoName = lg(303)

                    Case Else
                        evtNr = -2
                End Select

                ' The sentinel becomes -1 here, which the common unknown-event handling below
                ' recognises.
                If evtNr = -2 Then
                    evtNr = -1
                Else
                    evtNr = xLogNr(x3)
                End If

            End If

        ElseIf IS_OEMCOMP Then 'Oem-Comp35

            ' OEM-Comp codes use their own numbering and are mapped to internal event numbers;
            ' unlisted codes become unknown events.
            Select Case x3

                Case 1
                    x3 = 128

                Case 2
                    x3 = 147

                Case 3
                    x3 = 146

                Case 4
                    x3 = 81

                Case 5
                    x3 = 83

                Case 6
                    x3 = 176

                Case 7
                    x3 = 177

                Case 8
                    x3 = 183

                Case 9
                    x3 = 184

                Case 10
                    x3 = 180

                Case 11
                    x3 = 179

                Case 12
                    x3 = 178

                Case 13
                    x3 = 34

                Case 14
                    x3 = 148

                Case 15
                    x3 = 203

                Case 16
                    x3 = 162

                Case 17
                    x3 = 176
                    IoName = "<" + lg(174) + ">"

                Case 18
                    x3 = 177
                    IoName = "<" + lg(174) + ">"

                Case 19
                    x3 = 183
                    IoName = "<" + lg(174) + ">"

                Case 20
                    x3 = 184
                    IoName = "<" + lg(174) + ">"

                Case 21
                    x3 = 2

                Case 22
                    x3 = 80

                Case 23
                    x3 = 6

                Case 24
                    x3 = 5

                Case 32
                    x3 = 202

                Case 33
                    x3 = 201

                Case 34
                    x3 = 10

                Case 35
                    x3 = 13

                Case 36
                    x3 = 11

                Case 37
                    x3 = 12

                Case 38
                    x3 = 72
                    ' Codes 38 and 39 append byte 2 to the text as a decimal number.
                    IoName = lg(81) + ": " + CStr(erByte(2))

                Case 39
                    x3 = 73
                    IoName = lg(81) + ": " + CStr(erByte(2))

                Case 64
                    x3 = 50

                Case 65
                    x3 = 51

                Case 66
                    x3 = 48

                Case 67
                    x3 = 64

                Case 68
                    x3 = 65

                Case 69
                    x3 = 16

                Case 70
                    x3 = 66

                Case 71
                    x3 = 17

                Case 72
                    x3 = 1

                Case 73
                    x3 = 67

                Case 74
                    x3 = 68

                Case 75
                    x3 = 69

                Case 76
                    x3 = 70

                Case 77
                    x3 = 71

                Case Else
                    evtNr = -2

            End Select

            If evtNr = -2 Then
                evtNr = -1
            Else
                evtNr = xLogNr(x3)
            End If

        ElseIf IS_OEMPROT Then 'Oem-Prot (STZ4X), LE-PTG-MOD-4B/4F

            ' OEM-Prot devices and the LE-PTG 4B/4F modules share this table. Where IS_STZ4RDX is
            ' set, several codes map to a different event number, for example 207 instead of 206
            ' and 30 instead of 20.
            Select Case x3

                Case 100
                    x3 = 22
                    ' Code 100 shows bytes 7 to 10 as an 8-digit hexadecimal number.
                    IoName = ONLINE1.hex0(erByte(7), 2) + ONLINE1.hex0(erByte(8), 2) + ONLINE1.hex0(erByte(9), 2) + ONLINE1.hex0(erByte(10), 2) 'ZK-Nummer

                Case 113
                    x3 = 220

                Case 116
                    x3 = 168

                Case 117
                    x3 = 176

                Case 118
                    x3 = 177

                Case 119
                    x3 = 183

                Case 120
                    x3 = 184

                Case 121
                    x3 = 72
                    IoName = lg(290)

                Case 122
                    x3 = 73
                    IoName = lg(290)

                Case 123
                    x3 = 163

                Case 127
                    x3 = 162

                Case 128
                    'Transponder --> OK relay 1

                Case 129
                    x3 = 147

                Case 130
                    x3 = 146

                Case 131
                    x3 = 149

                Case 133
                    x3 = 165

                Case 137
                    x3 = 176
                    IoName = "<" + lg(174) + ">"

                Case 138
                    x3 = 177
                    IoName = "<" + lg(174) + ">"

                Case 139
                    x3 = 183
                    IoName = "<" + lg(174) + ">"

                Case 140
                    x3 = 184
                    IoName = "<" + lg(174) + ">"

                Case 141
                    x3 = 25
                    IoName = "<" + lg(318) + ">"

                Case 142
                    x3 = 25
                    IoName = "<" + lg(319) + ">"

                Case 144
                    x3 = 203

                Case 145
                    x3 = 202

                Case 146
                    x3 = 202

                Case 147, 148
                    x3 = 180

                Case 149
                    x3 = 201

                Case 150
                    x3 = 201

                Case 151, 152
                    x3 = 179

                Case 153, 154
                    x3 = 178

                Case 155
                    x3 = 205

                Case 156
                    x3 = 204

                Case 160, 161
                    x3 = 34

                Case 163
                    x3 = 174

                Case 164
                    x3 = 175

                Case 170
                    x3 = 210

                Case 171
                    x3 = 211

                Case 176
                    x3 = 10

                Case 177
                    x3 = 11

                Case 178
                    x3 = 12

                Case 184
                    x3 = 17

                Case 185
                    x3 = 16

                Case 186
                    x3 = 23

                Case 192, 193
                    x3 = 2

                Case 194, 195
                    x3 = 1

                Case 196, 197
                    x3 = 3

                Case 198
                    x3 = 206
                    If IS_STZ4RDX Then x3 = 207
                    ' Code 198 shows the text that PROTECTOR.RFQualityString returns for byte 10.
                    IoName = PROTECTOR.RFQualityString(erByte(10))

                Case 199
                    x3 = 206
                    If IS_STZ4RDX Then x3 = 207
                    IoName = lg(308)

                Case 200
                    x3 = 206
                    If IS_STZ4RDX Then x3 = 207
                    IoName = lg(309)

                Case 201
                    x3 = 206
                    If IS_STZ4RDX Then x3 = 207
                    IoName = lg(310)

                Case 202
                    x3 = 28

                Case 203
                    x3 = 29

                Case 206
                    x3 = 145

                Case 208
                    x3 = 48

                Case 209
                    x3 = 49

                Case 210
                    x3 = 64

                Case 213
                    x3 = 52

                Case 214
                    x3 = 83

                Case 215
                    x3 = 80

                Case 216
                    x3 = 80
                    IoName = lg(305)

                Case 217
                    x3 = 211

                Case 218
                    x3 = 210
                    IoName = lg(306)

                Case 219
                    x3 = 82

                Case 220
                    x3 = 18

                Case 221
                    x3 = 19
                    IoName = USINGX.using1I(lg(291), 1)

                Case 222
                    x3 = 19
                    IoName = USINGX.using1I(lg(291), 2)

                Case 223
                    x3 = 19
                    IoName = USINGX.using1I(lg(291), 3)

                Case 224
                    StammBlacklisted = True
                    x3 = 166

                Case 225
                    x3 = 167

                Case 226
                    x3 = 20
                    If IS_STZ4RDX Then x3 = 30
                    IoName = lg(292)

                Case 227
                    x3 = 20
                    If IS_STZ4RDX Then x3 = 30
                    IoName = lg(293)

                Case 228
                    x3 = 20
                    If IS_STZ4RDX Then x3 = 30
                    IoName = lg(294)

                Case 229
                    x3 = 21
                    IoName = lg(295)

                Case 230
                    x3 = 20
                    If IS_STZ4RDX Then x3 = 30
                    IoName = lg(290)

                Case 231
                    x3 = 20
                    If IS_STZ4RDX Then x3 = 30
                    IoName = lg(296)

                Case 232
                    x3 = 20
                    If IS_STZ4RDX Then x3 = 30
                    IoName = lg(297)

                Case 233
                    x3 = 20
                    If IS_STZ4RDX Then x3 = 30
                    IoName = lg(298)

                Case 234
                    x3 = 20
                    If IS_STZ4RDX Then x3 = 30
                    IoName = lg(296) + "-2"

                Case 235
                    x3 = 68

                Case 236
                    x3 = 20
                    If IS_STZ4RDX Then x3 = 30
                    IoName = lg(299)

                Case 237
                    x3 = 24
                    IoName = lg(300) + ", " + lg(301) + ", " + lg(302)

                Case 238
                    x3 = 151
                    IoName = lg(303)

                Case Else
                    evtNr = -2

            End Select

            If evtNr = -2 Then
                evtNr = -1
            Else
                evtNr = xLogNr(x3)
            End If

        End If

        ' Unknown codes are logged as UNKNOWN_EVENT under category 4 with the raw code in the
        ' description; raw code 157 shows as '(157)', and for OEM-Comp bytes 0x12 and 0x34 with
        ' code 0x9D the text is '(0x9D-0x1234)'.
        If evtNr = -1 Then

            x3 = UNKNOWN_EVENT

            If ONLINE1.DebugOn Then
                If Is2CC Then
                    TextX = USINGX.using1S("Unknown data (#) received.!", ONLINE1.dalbevio.PTG_UnknownData)
                    onlineF.AddToText(zeit1 & " - " & DEVICE1.LeserNameX20(xdev) & " - " & TextX, 13, True, False)
                End If
            End If

            If IS_OEMCOMP Then
                TextX = "0x" & ONLINE1.hex0(erByte(1), 2)
                TextX = TextX & ONLINE1.hex0(erByte(2), 2)
                IoName = "(0x" & ONLINE1.hex0(eventx, 2) & "-" & TextX & ")"
            Else
                IoName = "(" & CStr(eventx) & ")"
            End If

            evtNr = 4

        End If

        'Transpondertyp und Kartennummer bilden
        If Not (IS_MT12EU Or IS_IA12EU Or IS_OEMCOMP Or Is2CC Or IS_ACMPRO Or IS_OEMPROT) Then

            ' Legacy blocks keep the transponder type in the low nibble of byte 4, where 15 means
            ' no card, so both values become the SQL literal null. Otherwise the card number is
            ' bytes 5 to 8 as 8 quoted hex digits, for example '00A1B2C3'.
            tt1 = ONLINE1.hex0(erByte(4), 2)
            If erByte(4) = 15 Then
                tt3 = "null"
                valus_KeyNr = "null"
            Else
                tt3 = "'" & tt1 & "'"
                valus_KeyNr = "'"
                For x11 = 5 To 8
                    valus_KeyNr = valus_KeyNr & ONLINE1.hex0(erByte(x11), 2)
                Next x11
                valus_KeyNr = valus_KeyNr & "'"
            End If

        ElseIf IS_OEMCOMP Then

            ' OEM-Comp card numbers are bytes 1 and 2 behind four zeros, for example '0000ABCD'.
            ' '0000FFFF' means no card; any other value is stored with type '0A'.
            CardId = FUNCTIONS.StringS("0", 4)
            CardId = CardId & ONLINE1.hex0(erByte(1), 2)
            CardId = CardId & ONLINE1.hex0(erByte(2), 2)
            If CardId = "0000FFFF" Then
                tt1 = "FF"
            Else
                tt1 = "0A"
            End If

            If tt1 = "FF" Then
                tt3 = "null"
                valus_KeyNr = "null"
            Else
                tt3 = FUNCTIONS.AddHk(tt1) 'Transpondertyp
                valus_KeyNr = FUNCTIONS.AddHk(CardId) 'ZK_Nummer
            End If

        ElseIf Is2CC Then

            ' 2CC blocks carry a 24-bit card number in bytes 8 to 10, where all 255 means none.
            ' For example, bytes 0, 1, 2 give 258, written as hex '0102' behind PTG_CUSTOM_DATA,
            ' and the transponder type is looked up for that card.
            If erByte(8) <> 255 Or erByte(9) <> 255 Or erByte(10) <> 255 Then
                tt1 = "0X"
            Else
                tt1 = "FF"
            End If
            If tt1 = "FF" Then
                tt3 = "null"
                valus_KeyNr = "null"
            Else
                PtgTrsNr = erByte(8) * 65536 + erByte(9) * 256 + erByte(10)
                CardId = PTG_ACM_RDR.PTG_CUSTOM_DATA & ONLINE1.hex0(PtgTrsNr, 4)
                tt1 = STAMM.Get_PtgTrspndrTyp(xDat1, CardId, ErrFlag)

                If ErrFlag Then GoTo write_history_end

                tt3 = FUNCTIONS.AddHk(tt1) 'Transpondertyp
                valus_KeyNr = FUNCTIONS.AddHk(CardId) 'ZK_Nummer

                ' Pass control for 2CC readers: event 128 on a device with UmStatus bit 1 and an
                ' index from 1 to 254 queues the card. Event 250 either queues the card as free in
                ' mode 2, or counts distinct consecutive card numbers in PassDeniedCntX, which
                ' makes Get_Events stop pass control at 20.
                If PTG_ACM_RDR.PassControlActive Then
                    If x3 = 128 Then
                        If (xdev.UmStatus And 1) = 1 Then
                            If Not (xdev.Index < 1 Or xdev.Index > 254) Then
                                PTG_ACM_RDR.PtgUmCard.DeviceIndex = xdev.Index
                                PTG_ACM_RDR.PtgUmCard.CardNumber = PtgTrsNr
                                PTG_ACM_RDR.PtgUmCard.SetCardFree = False
                                UmCardSet = True
                            End If
                        End If
                    ElseIf x3 = 250 AndAlso xdev.UmStatus > 0 AndAlso PTG_ACM_RDR.PassDeniedCntX < 20 Then
                        If PTG_ACM_RDR.PassControlMode2 Then
                            If Not (xdev.Index < 1 Or xdev.Index > 254) Then
                                PTG_ACM_RDR.PtgUmCard.DeviceIndex = xdev.Index
                                PTG_ACM_RDR.PtgUmCard.CardNumber = PtgTrsNr
                                PTG_ACM_RDR.PtgUmCard.SetCardFree = True
                            End If
                        Else
                            'Thekla passage terminal configuration
                            If PTG_ACM_RDR.PassDeniedCntX = 0 Then
                                PTG_ACM_RDR.PassDeniedSekX = PSRVTCP.TagesSekNow()
                                PTG_ACM_RDR.LastPtgTrsNr = 0
                            End If

                            If PtgTrsNr <> PTG_ACM_RDR.LastPtgTrsNr Then
                                PTG_ACM_RDR.PassDeniedCntX = PTG_ACM_RDR.PassDeniedCntX + 1
                                PTG_ACM_RDR.LastPtgTrsNr = PtgTrsNr
                            End If

                            ' Get_Events parks PassDeniedCntAll at -1000 after its device check,
                            ' so this time stamp is only refreshed once the count has climbed back
                            ' to 0, that is, after 1000 further counted events.
                            If PTG_ACM_RDR.PassDeniedCntAll = 0 Then PTG_ACM_RDR.PassDeniedSekAll = PSRVTCP.TagesSekNow()
                            PTG_ACM_RDR.PassDeniedCntAll = PTG_ACM_RDR.PassDeniedCntAll + 1
                        End If
                    End If
                End If

            End If

        ElseIf IS_ACMPRO Or IS_OEMPROT Then

            ' Byte 6 holds the transponder type in its low 6 bits and a reader index in its top 2
            ' bits; for example, &H8C gives type '0C' and reader 2. For reader 1 to 3, the
            ' reader-specific number, description and booking mode replace the device values.
            tt1 = ONLINE1.hex0(erByte(6), 2) 'Transpondertyp

            If tt1 = "FF" Then
                tt3 = "null"
                valus_KeyNr = "null"
            Else
                tt1 = ONLINE1.hex0(erByte(6) And 63, 2)
                'Transpondertyp mit Reader-Index
                ReaderNr = erByte(6) \ 64

                If ReaderNr > 0 Then DEVICE1.Get_DeviceReaderInfo(xdev.DeviceTyp.Value, xDat1, xdev.DeviceNr, ReaderNr, xdev.LeserNr, xdev.DeviceDesc, xdev.ZE_Buchung)

                tt3 = FUNCTIONS.AddHk(tt1)
                valus_KeyNr = "'"

                For x11 = 7 To 10
                    valus_KeyNr = valus_KeyNr & ONLINE1.hex0(erByte(x11), 2)
                Next x11
                valus_KeyNr = valus_KeyNr & "'"

                ' ACM/PRO pass control works like the 2CC case, but uses event 150 for the
                ' counting branch and type plus serial as the card key. An event older than 60
                ' seconds sets PassDeniedCntX to 20, so pass control is stopped.
                If IS_ACMPRO And PTG_ACM_RDR.PassControlActive AndAlso xdev.UmStatus > 0 Then
                    If PTG_ACM_RDR.PassDeniedCntX < 20 Then
                        If TagesSekDiff1 = 0 Then TagesSekDiff1 = DEVICE2.SelectSecondsToNow(xDat1)
                        If TagesSekDiff1 > 60 Then
                            'Stop PassControl
                            PTG_ACM_RDR.PassDeniedCntX = 20
                        End If
                    End If

                    If PTG_ACM_RDR.PassDeniedCntX < 20 Then
                        If x3 = 128 Then
                            If (xdev.UmStatus And 1) = 1 Then
                                PTG_ACM_RDR.AcmUmCard.DeviceIndex = xdev.Index
                                PTG_ACM_RDR.AcmUmCard.TrspTyp2.Value = tt1
                                PTG_ACM_RDR.AcmUmCard.TrspSNr8.Value = Mid(valus_KeyNr, 2, 8)
                                PTG_ACM_RDR.AcmUmCard.SetCardFree = False
                                UmCardSet = True
                            End If
                        ElseIf x3 = 150 Then
                            If PTG_ACM_RDR.PassControlMode2 Then
                                PTG_ACM_RDR.AcmUmCard.DeviceIndex = xdev.Index
                                PTG_ACM_RDR.AcmUmCard.TrspTyp2.Value = tt1
                                PTG_ACM_RDR.AcmUmCard.TrspSNr8.Value = Mid(valus_KeyNr, 2, 8)
                                PTG_ACM_RDR.AcmUmCard.SetCardFree = True
                            Else
                                'Thekla passage terminal configuration
                                If PTG_ACM_RDR.PassDeniedCntX = 0 Then
                                    PTG_ACM_RDR.PassDeniedSekX = PSRVTCP.TagesSekNow()
                                    PTG_ACM_RDR.LastAcmTrsTypSNr = ""
                                End If

                                TextX = tt1 & Mid(valus_KeyNr, 2, 8) 'Typ+SNr

                                If TextX <> PTG_ACM_RDR.LastAcmTrsTypSNr Then
                                    PTG_ACM_RDR.PassDeniedCntX = PTG_ACM_RDR.PassDeniedCntX + 1
                                    PTG_ACM_RDR.LastAcmTrsTypSNr = TextX
                                End If

                                If PTG_ACM_RDR.PassDeniedCntAll = 0 Then PTG_ACM_RDR.PassDeniedSekAll = PSRVTCP.TagesSekNow()
                                PTG_ACM_RDR.PassDeniedCntAll = PTG_ACM_RDR.PassDeniedCntAll + 1
                            End If
                        End If
                    End If
                End If

            End If

        Else

            tt1 = ONLINE1.hex0(erByte(6), 2) 'Transpondertyp
            If tt1 = "FF" Then
                tt3 = "null"
                valus_KeyNr = "null"
            Else
                tt3 = FUNCTIONS.AddHk(tt1)
                valus_KeyNr = "'"

                For x11 = 7 To 10
                    valus_KeyNr = valus_KeyNr & ONLINE1.hex0(erByte(x11), 2)
                Next x11
                valus_KeyNr = valus_KeyNr & "'"
            End If

        End If

        ' Events with a known number are filtered by the device's enable flags for the category
        ' (SP_EreigLogs) and for the event (SP_Ereignis). Here taktiv True means skip: if it is
        ' still True after the special cases, the block ends with True. A special case that clears
        ' taktiv keeps the event for processing, but it gets no event row and is shown with '[x] '
        ' unless taktiv is set again later.
        If x3 < UNKNOWN_EVENT Then

            'NICHT relevante Ereignisse werden hier ausgefiltert
            If evtNr = 1 And xdev.ZE_Buchung > 0 Then 'Zeiterfassung

                ' Card reads on booking devices are always processed; taktiv only records whether
                ' the event itself is enabled, and a confirmed booking sets it again further down.
                xactiv = True

                If Not (xdev.SP_EreigLogs(evtNr) = 1 And xdev.SP_Ereignis(x3) = 1) Then taktiv = False

            ElseIf Not (xdev.SP_EreigLogs(evtNr) = 1 And xdev.SP_Ereignis(x3) = 1) Then

                ' Disabled card reads are still processed when they feed send devices, random
                ' devices, area control on events 128-133, or intelligent mode on types 3E/3F.
                ' Disabled access attempts are kept the same way on one-day-visitor devices and on
                ' types 3E/3F.
                If evtNr = 1 Then
                    If Not DC.ModemProgIsActive Then

                        If xdev.IsSendDevice Or xdev.IsRandomDevice Then
                            taktiv = False
                        End If

                        If DEVICE2.AreaCtrl_AreaCount > 0 Then
                            Select Case x3
                                Case 128, 129, 130, 131, 132, 133
                                    For AreaNr = 1 To DEVICE2.AreaCtrl_AreaCount
                                        If xdev.ausgZeit(AreaNr) <> 0 Then
                                            HasAreaCtrl = True
                                            taktiv = False
                                            Exit For
                                        End If
                                    Next
                            End Select
                        End If

                        If ONLINE1.PRO_TRSMODE_INTELLIGENT Then
                            Select Case xdev.DeviceTyp.Value
                                Case "3E", "3F"
                                    taktiv = False
                            End Select
                        End If
                    End If
                ElseIf evtNr = 2 Then
                    If Not DC.ModemProgIsActive Then

                        If xdev.IsVisitor1DayDevice Then
                            taktiv = False
                        End If

                        If ONLINE1.PRO_TRSMODE_INTELLIGENT Then
                            Select Case xdev.DeviceTyp.Value
                                Case "3E", "3F"
                                    taktiv = False
                            End Select
                        End If

                    End If
                ElseIf eventx = 111 Then
                    If Not DC.ModemProgIsActive Then
                        If xdev.IsRandomDevice Then taktiv = False
                    End If
                ElseIf eventx = 157 Then
                    If Not DC.ModemProgIsActive Then
                        Select Case xdev.DeviceTyp.Value
                            Case "3E", "3F"
                                taktiv = False
                        End Select
                    End If
                ElseIf x3 = 104 AndAlso Not DC.ModemProgIsActive AndAlso (eventx = 0 Or eventx = 4) AndAlso xdev.IsRandomDevice Then
                    taktiv = False
                End If

                ' A card queued for pass control on event 128 is processed even when the event is
                ' disabled.
                If PTG_ACM_RDR.PassControlActive AndAlso x3 = 128 AndAlso (xdev.UmStatus And 1) = 1 Then
                    taktiv = False
                End If

                ' Reaching this Return with taktiv still True drops the block silently and counts
                ' it as handled.
                If taktiv Then Return True
            End If
        End If

        ' Only booking modes 1 and 2 are passed to the presence record; any other mode is stored
        ' as 0 with a null description.
        Select Case xdev.ZE_Buchung
            Case 1, 2
                devZE_Buchung = xdev.ZE_Buchung
                xZeBucBez = xZEBucDesc(devZE_Buchung)

            Case Else
                devZE_Buchung = 0
                xZeBucBez = "null"

        End Select

        ' The person number of the queued ACM card starts at 0 and is filled below only when a
        ' valid index can be derived.
        PTG_ACM_RDR.AcmUmCard.StammNr = 0

        Select Case evtNr
            Case 1 'Transponder-Einlesung

                ' For card reads, person data is looked up by type and number; StammNr, card
                ' number, display name, booking permission and client come back through the ByRef
                ' arguments.
                If STAMM.Get_StammInfo(xDat1, tt3, valus_KeyNr, StammNr, tSerNr, tPersNr1, IoName, ZE_Ok, StammMndt) Then
                    StammFound = True

                    SetValidToData = (xdev.DeviceTyp.Value = "3E" OrElse xdev.DeviceTyp.Value = "3F")

                    ' A card queued during decoding is kept only if a device index can be derived.
                    ' For type 3C with card types 02/03, the last 4 hex digits of the serial minus
                    ' one must lie in 0..31999; serial '0000007D' gives 125-1 = 124, sent as
                    ' '007C'. For type 36 in indexed mode, card type 0C needs a person index.
                    ' Otherwise the queue entry is dropped and no pass-control hint is added to
                    ' the text.
                    If PTG_ACM_RDR.AcmUmCard.DeviceIndex > 0 Then
                        If xdev.DeviceTyp.Value = "3C" Then
                            Select Case tt1

                                Case "02", "03"
                                    Dim TrsIdx As Integer = ONLINE1.valHexStrI(Mid(PTG_ACM_RDR.AcmUmCard.TrspSNr8.Value, 5, 4))
                                    TrsIdx = TrsIdx - 1
                                    If TrsIdx < 0 OrElse TrsIdx > 31999 Then
                                        PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                        UmCardSet = False
                                    Else
                                        PTG_ACM_RDR.AcmUmCard.StammNr = StammNr
                                        PTG_ACM_RDR.AcmUmCard.TrspIdx4.Value = ONLINE1.hex0(TrsIdx, 4)
                                    End If

                                Case Else
                                    PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                    UmCardSet = False

                            End Select
                        ElseIf ONLINE1.PRO_TRSMODE_INDIZIERT Then
                            Select Case xdev.DeviceTyp.Value
                                Case "36"   '36-PRO

                                    If tt1 = "0C" Then
                                        Dim StammIdx As Integer
                                        If STAMM.Get_StammIndexNr(StammNr, StammIdx, ErrFlag) Then
                                            PTG_ACM_RDR.AcmUmCard.StammNr = StammNr
                                            PTG_ACM_RDR.AcmUmCard.TrspIdx4.Value = ONLINE1.hex0(StammIdx, 4)
                                        Else
                                            If ErrFlag Then GoTo write_history_end
                                            PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                            UmCardSet = False
                                        End If
                                    Else
                                        PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                        UmCardSet = False
                                    End If

                                Case "32", "34"

                                Case Else
                                    PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                    UmCardSet = False

                            End Select
                        End If
                    End If
                Else
                    'Transponder unbekannt!
                    PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                    UmCardSet = False
                End If

                If Not DC.ModemProgIsActive Then

                    ' A random device with both level bits set is re-randomized once: XOR 2 clears
                    ' bit 2 in the caller's device state. When RandomizeDevice returns a device to
                    ' reload, marker Chr(174) is prepended to the name and the event is kept even
                    ' if disabled; the reload command is sent after the event has been stored.
                    If xdev.IsRandomDevice AndAlso (xdev.LowHighLevelDone And 3) = 3 Then
                        xdev1.LowHighLevelDone = xdev1.LowHighLevelDone Xor 2

                        DEVICE2.RandomizeDevice(xdev.Index, tSerNr, ReloadDev, x3, StammFound)

                        If ReloadDev > 0 Then
                            TextX = IoName
                            IoName = Chr(174) & TextX
                            taktiv = True
                        End If
                    End If

                    ' For area control, each area with a non-zero ausgZeit prepends one marker to
                    ' the name, Chr(178) for -1 and Chr(185) otherwise, so a device used in two
                    ' areas gets two markers.
                    If DEVICE2.AreaCtrl_AreaCount > 0 Then
                        Select Case x3
                            Case 128, 129, 130, 131, 132, 133

                                If StammFound Then
                                    If HasAreaCtrl = False Then
                                        For AreaNr = 1 To DEVICE2.AreaCtrl_AreaCount
                                            If xdev.ausgZeit(AreaNr) <> 0 Then
                                                HasAreaCtrl = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                    If HasAreaCtrl Then
                                        For AreaNr = 1 To DEVICE2.AreaCtrl_AreaCount
                                            If xdev.ausgZeit(AreaNr) <> 0 Then
                                                TextX = IoName
                                                If xdev.ausgZeit(AreaNr) = -1 Then
                                                    IoName = Chr(178) & TextX
                                                Else
                                                    IoName = Chr(185) & TextX
                                                End If
                                            End If
                                        Next
                                    End If
                                End If

                        End Select
                    End If

                End If

            Case 2  'Zutrittsversuch

                ' Event 220 is an access attempt that is logged without a person lookup.
                If x3 <> 220 Then

                    If STAMM.Get_StammInfo(xDat1, tt3, valus_KeyNr, StammNr, tSerNr, tPersNr1, IoName, ZE_Ok, StammMndt) Then

                        SetValidToData = (xdev.DeviceTyp.Value = "3E" OrElse xdev.DeviceTyp.Value = "3F")

                        ' For access attempts, only cards queued as free (SetCardFree) keep their
                        ' queue entry, with the same index rules as for card reads.
                        If PTG_ACM_RDR.AcmUmCard.DeviceIndex > 0 AndAlso PTG_ACM_RDR.AcmUmCard.SetCardFree Then
                            If xdev.DeviceTyp.Value = "3C" Then
                                Select Case tt1
                                    Case "02", "03"
                                        Dim TrsIdx As Integer = ONLINE1.valHexStrI(Mid(PTG_ACM_RDR.AcmUmCard.TrspSNr8.Value, 5, 4))
                                        TrsIdx = TrsIdx - 1
                                        If TrsIdx < 0 OrElse TrsIdx > 31999 Then
                                            PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                        Else
                                            PTG_ACM_RDR.AcmUmCard.StammNr = StammNr
                                            PTG_ACM_RDR.AcmUmCard.TrspIdx4.Value = ONLINE1.hex0(TrsIdx, 4)
                                        End If
                                    Case Else
                                        PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                End Select
                            ElseIf ONLINE1.PRO_TRSMODE_INDIZIERT AndAlso xdev.DeviceTyp.Value = "36" Then
                                If tt1 = "0C" Then
                                    Dim StammIdx As Integer
                                    If STAMM.Get_StammIndexNr(StammNr, StammIdx, ErrFlag) Then
                                        PTG_ACM_RDR.AcmUmCard.StammNr = StammNr
                                        PTG_ACM_RDR.AcmUmCard.TrspIdx4.Value = ONLINE1.hex0(StammIdx, 4)
                                    Else
                                        If ErrFlag Then GoTo write_history_end
                                        PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                    End If
                                Else
                                    PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                                End If
                            End If
                        End If

                        ' A successful one-day visitor validation prefixes the name with Chr(177).
                        If Not DC.ModemProgIsActive AndAlso xdev.IsVisitor1DayDevice AndAlso _
                           DEVICE2.Validate1DayStamm(xDat1, xdev.DeviceNr, StammNr, tSerNr, StammMndt) Then
                            TextX = IoName
                            IoName = Chr(177) & TextX
                        End If

                    End If

                End If

            Case Else

                ' Other categories look up the person only for listed events that carry a card,
                ' that is, when tt3 is not the null literal.
                Select Case x3  'Erweiterte Infos

                    Case 27
                        If tt3 <> "null" Then
                            Info27 = ""
                            ' For event 27 the person text is looked up into Info27 and combined
                            ' with the description prepared during decoding.
                            STAMM.Get_StammInfo(xDat1, tt3, valus_KeyNr, StammNr, tSerNr, tPersNr1, Info27, ZE_Ok, StammMndt)
                            IoName = FUNCTIONS.Format2(IoName, Info27)
                        End If

                    Case 29, 35, 174, 175, 176, 177, 183, 184
                        If tt3 <> "null" Then
                            STAMM.Get_StammInfo(xDat1, tt3, valus_KeyNr, StammNr, tSerNr, tPersNr1, IoName, ZE_Ok, StammMndt)
                        End If

                    Case 1, 2, 3

                        ' Card types 08 and 09 show type and serial; a serial starting with '00'
                        ' is shown as a PC entry.
                        If tt1 = "08" Or tt1 = "09" Then
                            If Mid(valus_KeyNr, 2, 2) = "00" Then
                                IoName = USINGX.using2S("#.# <PC>", tt1, Mid(valus_KeyNr, 2, 8))
                            Else
                                IoName = USINGX.using2S(lg(62), tt1, Mid(valus_KeyNr, 2, 8))
                            End If
                        End If

                    Case 14
                        ' Event 14 shows type and serial as one value passed through InsertDots
                        ' and AddHdLR.
                        IoName = FUNCTIONS.AddHdLR(ONLINE1.InsertDots(tt1 & Mid(valus_KeyNr, 2, 8)))

                    Case 82
                        If Is2CC Then
                            If PtgTrsNr > 0 Then
                                STAMM.Get_StammInfo(xDat1, tt3, valus_KeyNr, StammNr, tSerNr, tPersNr1, IoName, ZE_Ok, StammMndt)
                            End If
                        End If

                    Case 96
                        If Not DC.ModemProgIsActive Then
                            ' Random devices are re-randomized on raw code 111, which clears bit
                            ' 1, or on raw codes 0 or 4 mapped to 104, which clears both bits;
                            ' reloads are handled as for card reads.
                            If eventx = 111 AndAlso xdev.IsRandomDevice AndAlso (xdev.LowHighLevelDone And 3) = 3 Then
                                xdev1.LowHighLevelDone = xdev1.LowHighLevelDone Xor 1

                                DEVICE2.RandomizeDevice(xdev.Index, "", ReloadDev, x3, False)

                                If ReloadDev > 0 Then
                                    TextX = IoName
                                    IoName = Chr(174) & TextX
                                    taktiv = True
                                End If
                            End If
                        End If

                    Case 104
                        If Not DC.ModemProgIsActive Then
                            If (eventx = 0 Or eventx = 4) AndAlso xdev.IsRandomDevice AndAlso (xdev.LowHighLevelDone And 3) = 3 Then
                                xdev1.LowHighLevelDone = xdev1.LowHighLevelDone Xor 3

                                DEVICE2.RandomizeDevice(xdev.Index, "", ReloadDev, 96, False)

                                If ReloadDev > 0 Then
                                    TextX = IoName
                                    IoName = Chr(174) & TextX
                                    taktiv = True
                                End If
                            End If
                        End If

                    Case 178 'Alle Geräterechte löschen
                        IsStammDelAll = True

                    ' For this event, card types 04/05 are logged as event 281 without a person
                    ' lookup; for any other card the person's right on this device is removed
                    ' after the event row.
                    Case 179 'Geräterecht löschen
                        Select Case tt1
                            Case "04", "05"
                                x3 = 281
                                IoName = USINGX.using2S("#.#", tt1, Mid(valus_KeyNr, 2, 8))
                            Case Else
                                If STAMM.Get_StammInfo(xDat1, tt3, valus_KeyNr, StammNr, tSerNr, tPersNr1, IoName, ZE_Ok, StammMndt) Then
                                    IsStammDel1 = True
                                End If
                        End Select

                    ' For supported card types the person is looked up, or else a dummy person is
                    ' inserted with the MASTER_CARD text and looked up again without a date; that
                    ' person is then granted the device right after the event row. Card types
                    ' 04/05 become event 280.
                    Case 180 'Master-Card
                        Select Case tt1
                            Case "00", "02", "03", "0A", "0C", "2A", "2B"
                                If STAMM.Get_StammInfo(xDat1, tt3, valus_KeyNr, StammNr, tSerNr, tPersNr1, IoName, ZE_Ok, StammMndt) Then
                                    IsStammInsMaster = True
                                ElseIf STAMM.Insert_Stamm_Dummy("00", tt3, valus_KeyNr, ONLINE1.MASTER_CARD, xdev.DeviceMndt, False) AndAlso _
                                       STAMM.Get_StammInfo("", tt3, valus_KeyNr, StammNr, tSerNr, tPersNr1, IoName, ZE_Ok, StammMndt) Then
                                    IsStammInsMaster = True
                                End If
                            Case "01"
                                IoName = USINGX.using2S("#.# <Hitag-1>", tt1, Mid(valus_KeyNr, 2, 8))
                            Case "04", "05"
                                x3 = 280
                                IoName = USINGX.using2S(lg(62), tt1, Mid(valus_KeyNr, 2, 8))
                            Case Else
                                IoName = USINGX.using1S(lg(63), tt1)
                        End Select

                    ' Events 181 and 182 become 201 and 202 on every device type except 13; card
                    ' types 04/05 map to 281 and 280 instead.
                    Case 181
                        Select Case tt1
                            Case "04", "05"
                                x3 = 281
                                IoName = USINGX.using2S("#.#", tt1, Mid(valus_KeyNr, 2, 8))
                            Case Else
                                IoName = USINGX.using2S("#.#", tt1, Mid(valus_KeyNr, 2, 8))
                                If xdev.DeviceTyp.Value <> "13" Then x3 = 201
                        End Select

                    Case 182
                        IoName = USINGX.using2S("#.#", tt1, Mid(valus_KeyNr, 2, 8))
                        Select Case tt1
                            Case "04", "05"
                                x3 = 280
                            Case Else
                                If xdev.DeviceTyp.Value <> "13" Then x3 = 202
                        End Select

                    ' For events 201 and 202, card types 06 to 09 map to 281 and 280.
                    Case 201
                        IoName = USINGX.using2S("#.#", tt1, Mid(valus_KeyNr, 2, 8))
                        Select Case tt1
                            Case "06", "07"
                                x3 = 281
                            Case "08", "09"
                                x3 = 281
                                If Mid(valus_KeyNr, 2, 2) = "00" Then
                                    IoName = USINGX.using2S("#.# <PC>", tt1, Mid(valus_KeyNr, 2, 8))
                                End If
                        End Select

                    Case 202
                        IoName = USINGX.using2S("#.#", tt1, Mid(valus_KeyNr, 2, 8))
                        Select Case tt1
                            Case "06", "07"
                                x3 = 280
                            Case "08", "09"
                                x3 = 280
                                If Mid(valus_KeyNr, 2, 2) = "00" Then
                                    IoName = USINGX.using2S("#.# <PC>", tt1, Mid(valus_KeyNr, 2, 8))
                                End If
                        End Select

                    Case 203
                        IoName = USINGX.using2S("#.#", tt1, Mid(valus_KeyNr, 2, 8))

                    Case 204
                        ' Bytes 9 and 10 form a 16-bit number; for example, 1 and 44 give 300.
                        IoName = lg(311) + ": " + CStr(erByte(9) * 256 + erByte(10))

                    Case 205
                        IoName = lg(311) + ": " + CStr(erByte(9) * 256 + erByte(10))

                End Select

        End Select

        ' A booking is made only for processed card reads on booking devices whose person has
        ' booking permission, and it forces the event to be stored.
        If xactiv And ZE_Ok Then
            ZeBuchung = xdev.ZE_Buchung
            taktiv = True
        Else
            ZeBuchung = 0
        End If

        TextX = xEventDesc(x3)

        If ZeBuchung > 0 And ZeBuchung <= MAX_ZE_BUCHUNG Then TextX = TextX + " [" + xZEBucDesc(ZeBuchung) + "]"

        ' For 2CC readers the card number field holds the decimal card number.
        If Is2CC AndAlso PtgTrsNr > 0 Then tPersNr1 = CStr(PtgTrsNr)

        If UmCardSet Then TextX = TextX + " " + lg(182)

        ' 'null' is the literal for no name. Otherwise the display shows the card name for known
        ' persons, and IoName is then turned into a quoted SQL literal for all later writes.
        If IoName <> "null" Then
            If StammNr > 0 Then
                TextX = TextX + " - " + STAMM.KartenName20(StammNr, tPersNr1, IoName)
            Else
                TextX = TextX + " - <" + IoName + ">"
            End If
            IoName = FUNCTIONS.AddHk(WSQLLINE.CheckSql(IoName))
        End If

        ' Enabled events are still not stored when CheckIfEventInDateRange rejects their date;
        ' they are shown with '[x] '.
        If taktiv Then taktiv = CheckIfEventInDateRange(ONLINE1.valI(JahrStr & MonatStr & TagStr))

        If taktiv Then
            Prefix1 = ""
        Else
            Prefix1 = "[x] "
        End If

        ' During the repeated 02:00-03:00 hour at the end of summer time, the line is tagged [2A]
        ' or [2B] while the clock still shows hour 02. StundeStr is overwritten only for this
        ' test; xDat1 was built earlier and stays unchanged.
        If (DEVICE2.HandleSummerTime And DEVICE2.LastSundayInOctober) AndAlso _
           (DEVICE2.RunningHour2A Or DEVICE2.RunningHour2B) AndAlso _
           StundeStr = "02" Then

            StundeStr = Mid(TimeString, 1, 2)

            If StundeStr = "02" Then
                If DEVICE2.RunningHour2A Then
                    Prefix1 = Prefix1 & "[2A] "
                Else
                    Prefix1 = Prefix1 & "[2B] "
                End If
            End If
        End If

        ' The second argument is 1 for event numbers below 128 and 0 otherwise.
        onlineF.AddToText(zeit1 & " - " & Prefix1 & DEVICE1.LeserNameX20(xdev) & " - " & TextX, Math.Abs(CInt(x3 < 128)), False, False)

        If taktiv Then

            TableNameX = "quadalin.Ereignisse"

            ' The info row must exist first, because its number goes into the event row.
            If Not Write_EreignisInfo(x3, StammNr, xdev.DeviceNr, tPersNr1, IoName, xDat1, tErInfoNr, xdev.DeviceMndt) Then
                ErrFlag = True
                GoTo write_history_end
            End If

            ' Values follow the column order of Ereignisse; backends other than MSSQL get a
            ' leading null value before the time stamp, and the final null fills the last column.
            If WSQLLINE.USE_MSSQL Then
                TextX = "current_timestamp,"
            Else
                TextX = "null,now(*),"
            End If

            TextX = TextX & WSQLLINE.Convert_DateTime(xDat1) & ","
            TextX = TextX & CStr(x3) & ","
            TextX = TextX & CStr(evtNr) & ","
            TextX = TextX & CStr(xdev.DeviceNr) & ",'"
            TextX = TextX & xdev.DeviceTyp.Value & "','"
            TextX = TextX & xdev.DeviceSNr.Value & "',"
            TextX = TextX & WSQLLINE.EncloseOrNull(xdev.LeserNr) & ",'"
            TextX = TextX & Replace(xdev.DeviceDesc, "'", "''") & "',"
            TextX = TextX & CStr(StammNr) & ","
            TextX = TextX & tt3 & ","
            TextX = TextX & valus_KeyNr & ","
            TextX = TextX & WSQLLINE.EncloseOrNull(tPersNr1) & ","
            TextX = TextX & tErInfoNr & ","
            TextX = TextX & CStr(ZeBuchung) & ","
            TextX = TextX & CStr(xdev.DeviceMndt) & ","
            TextX = TextX & "null"

            SBatch1 = USINGX.using2S("insert into # values(#)", TableNameX, TextX)

            If WSQLLINE.SQL_ExecInsertStatement(ONLINE1.TBL_EREIGNIS, "", SBatch1, 0, SqlErr, "", -1, False) = False Then
                ErrFlag = True
                GoTo write_history_end
            End If
        End If

        ' Booking records go to the external file or table only after the event row has been
        ' written.
        If ZeBuchung > 0 AndAlso ONLINE1.EXTERN_KOMGEH Then Write_KomGeh(xDat1, tPersNr1, IoName, xdev.LeserNr, ZeBuchung, False)

        ' The first two branches only catch failures. When the presence insert succeeds or no
        ' person was found, and the delete-all step succeeds or does not apply, the Else block
        ' runs as the normal continuation.
        If StammFound AndAlso Not STAMM.Insert_Aufenthalt(StammNr, xDat1, xdev.DeviceNr, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, _
                                                          xdev.LeserNr, xdev.DeviceDesc, devZE_Buchung, xZeBucBez, IoName, _
                                                          tt3, valus_KeyNr, tPersNr1, False) Then
            ErrFlag = True

        ElseIf IsStammDelAll AndAlso ONLINE1.MASTERCARD_DELETE_ALL_OK AndAlso _
               Not STAMM.Delete_Device_Rechte(-1, xdev.DeviceNr, ONLINE1.MASTER_CARD, xdev.DeviceMndt, False) Then
            ErrFlag = True

        Else

            'Geräterecht des Stammsatzes löschen
            If IsStammDel1 AndAlso ONLINE1.MASTERCARD_DELETE_1_OK Then
                If Not STAMM.Delete_Device_Rechte(StammNr, xdev.DeviceNr, ONLINE1.MASTER_CARD, xdev.DeviceMndt, False) Then
                    ErrFlag = True
                    GoTo write_history_end
                End If
                ' In indexed mode with card type 0C and ST_S1 = 1 on the person, an online command
                ' 'ZU' with argument '0' is queued for the device.
                If ONLINE1.PRO_TRSMODE_INDIZIERT AndAlso tt1 = "0C" Then
                    WhereClx = "where StammNr=" + CStr(StammNr)
                    StS1 = ONLINE1.Get_Result("quadalin.Stamms", "ST_S1", WhereClx, ErrFlag)
                    If ErrFlag Then GoTo write_history_end
                    If StS1 = 1 Then
                        DC.Insert_OnlineCmd("ZU", ONLINE1.xLineNr, xdev.DeviceNr, StammNr, "0", False)
                    End If
                End If
            End If

            If IsStammInsMaster AndAlso ONLINE1.MASTERCARD_INSERT_OK Then
                If Not STAMM.Insert_Device_Rechte(StammNr, xdev.DeviceNr, 32, ONLINE1.MASTER_CARD, xdev.DeviceMndt, False) Then
                    ErrFlag = True
                    GoTo write_history_end
                End If

                If Not STAMM.Update_StammAenderung(StammNr, ONLINE1.MASTER_CARD, False) Then
                    ErrFlag = True
                    GoTo write_history_end
                End If

                If ONLINE1.PRO_TRSMODE_INDIZIERT AndAlso tt1 = "0C" Then
                    WhereClx = "where StammNr=" + CStr(StammNr)
                    StS1 = ONLINE1.Get_Result("quadalin.Stamms", "ST_S1", WhereClx, ErrFlag)
                    If ErrFlag Then GoTo write_history_end
                    ' Two 'ZU' commands are queued, first with '0' and then with '32', the same
                    ' value given to Insert_Device_Rechte.
                    If StS1 = 1 Then
                        DC.Insert_OnlineCmd("ZU", ONLINE1.xLineNr, xdev.DeviceNr, StammNr, "0", False)
                        DC.Insert_OnlineCmd("ZU", ONLINE1.xLineNr, xdev.DeviceNr, StammNr, CStr(32), False)
                    End If
                End If
            End If

            'Blacklisted-Eintrag
            If StammBlacklisted AndAlso tt3 <> "null" Then
                ' The blacklist key is type plus serial without quotes; for example, tt3 '0C' and
                ' key '12AB34CD' give '0C12AB34CD'.
                BlackId = Mid(tt3, 2, 2) & Mid(valus_KeyNr, 2, 8)
                If Not PROTECTOR.DeInit_StammBlacklisted(BlackId, 1, xDat1, ONLINE1.bediener, False) Then
                    ErrFlag = True
                    GoTo write_history_end
                End If
            End If

            ' Applies to the person a valid-to date queued by an earlier event 157 of this device;
            ' this happens only for types 3E/3F and card type 0C.
            If SetValidToData AndAlso tt1 = "0C" Then
                HandleValidToData2(xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, StammNr, xDat1, ErrFlag, False)
                If ErrFlag Then GoTo write_history_end
            End If

            If Not DC.ModemProgIsActive Then

                ' Remote-host forwarding, device reloads and area updates are skipped while the
                ' modem program is active.
                If DEVICE1.SendDeviceAnz > 0 AndAlso evtNr = 1 Then
                    If StammFound AndAlso xdev.IsSendDevice Then
                        DC.Send_RemoteHost(StammNr, xdev.DeviceNr, xDat1, IoName, _
                                           tPersNr1, xdev.LeserNr, xdev.DeviceTyp.Value, _
                                           ReaderNr)
                    End If
                End If

                If ReloadDev > 0 Then
                    DEVICE1.Send_DeviceCmd(ReloadDev, "M", "")
                End If

                If HasAreaCtrl Then
                    If StammFound Then
                        For AreaNr = 1 To DEVICE2.AreaCtrl_AreaCount
                            If xdev.ausgZeit(AreaNr) <> 0 AndAlso _
                               Not DEVICE2.InsertOrUpdateAreaControl(xDat1, xdev.Index, AreaNr, xDeviceNr, StammNr, StammMndt) Then
                                ErrFlag = True
                                GoTo write_history_end
                            End If
                        Next
                    End If
                End If
            End If

            ' While TCP events are being handled, a device with OnlineStatus above 2 is set to 3
            ' when this event is less than 20 seconds old.
            If PSRVTCP.HandleTcpEventsBusy AndAlso xdev.OnlineStatus > 2 Then
                TagesSekDiff1 = DEVICE2.SelectSecondsToNow(xDat1)
                If TagesSekDiff1 < 20 Then xdev1.OnlineStatus = 3
            End If

        End If

write_history_end:
        ' The rollback happens only when this call owns the transaction (DoCommit); Get_Events
        ' passes False and commits or rolls back the whole batch itself.
        If ErrFlag Then
            If DoCommit Then WSQLLINE.Rollback()
            Return False
        End If

        If DoCommit AndAlso Not WSQLLINE.Commit() Then Return False

        EType = True

        ' Only the listed event numbers raise an alarm atom. InsertDone is set for every block
        ' that reaches this point, including 2CC version blocks.
        Select Case x3
            Case 80, 81, 82, 83, 144, 146, 147, 149, 163, 167, 210, EV_NO_CONNECTION, EV_CONNECTION_OK
            Case Else
                EType = False
        End Select

        If EType Then PSRVTCP.AddAlarmAtom()
        InsertDone = True

        Return True

    End Function

    ''' <summary>
    ''' Logs an event generated by the program itself rather than read from a device. The event
    ''' number must have a log category. The event tables are then locked, the time is taken from
    ''' erDatumXX or the database clock, card data is added when StammNr &gt; 0, and the info and
    ''' event rows are inserted. After an optional commit, the event is offered to the remote-host
    ''' check outside modem mode, and an alarm atom is always added.
    ''' </summary>
    Public Function Write_HistoryX(ByRef xdev As DeviceType, ByVal EreignisNr As Integer, ByVal EreignisInfo As String, ByVal StammNr As Integer, _
                                   ByVal DoCommit As Boolean, ByVal DoSeconds As Boolean, Optional ByVal erDatumXX As String = "") As Boolean

        Dim erDatum As String
        Dim Err3 As Boolean
        Dim SqlErr As Boolean
        Dim tPersNr1 As String
        Dim tSerNr As String
        Dim tTyp As String = ""
        Dim tErInfoNr As String

        Dim EreigNr As Integer
        Dim TableName1 As String
        Dim SBatch1 As String
        Dim ErrTxt As String

        tSerNr = ""
        tPersNr1 = ""
        tErInfoNr = ""

        ' Numbers without a category (-1) are refused with a beep and a message, before any
        ' database work.
        EreigNr = xLogNr(EreignisNr)

        If EreigNr = -1 Then
            Beep()
            ErrTxt = USINGX.using1I(lg(64), EreignisNr)
            onlineF.AddToText(ErrTxt, 12, False, False)
            Return False
        End If

        ' The lock must be held before the info and event rows are written; a failed lock returns
        ' False.
        If HISTORY.Lock_EventTables() = False Then Return False

        If erDatumXX <> "" Then
            ' A supplied date is cut to yyyy-MM-dd HH:mm:ss.
            erDatum = Left(erDatumXX, 19)
        Else
            Dim tablename4 As String = ""
            ' Get_Field with an empty table name and now(*) reads the database time.
            Dim fld4 As String = "now(*)"
            ErrTxt = ONLINE1.Get_Field(tablename4, fld4, "", Err3)
            If Err3 Then Return False 'SQL-ERROR!

            If DoSeconds Then
                erDatum = Left(ErrTxt, 19)
            Else
                ' Without seconds, the last two digits are replaced; for example, '2024-03-15
                ' 10:42:17' becomes '2024-03-15 10:42:00'.
                erDatum = Left(ErrTxt, 17) & "00"
            End If
        End If

        If StammNr > 0 Then
            STAMM.Get_tTyp_tSNr_KartenNr(StammNr, tTyp, tSerNr, tPersNr1, Err3)
            If Err3 Then Return False 'SQL-ERROR!
        Else
            ' Without a person, the SQL literal null is stored for type, serial and card number.
            tTyp = "null"
            tSerNr = "null"
            tPersNr1 = "null"
        End If

        If Write_EreignisInfo(EreignisNr, StammNr, xdev.DeviceNr, tPersNr1, EreignisInfo, erDatum, tErInfoNr, xdev.DeviceMndt) = False Then
            Return False
        End If

        TableName1 = "quadalin.Ereignisse"

        If WSQLLINE.USE_MSSQL Then
            ErrTxt = "current_timestamp,"
        Else
            ErrTxt = "null,now(*),"
        End If

        ' The column order is the same as in the insert in Write_History, with the booking value
        ' fixed at 0.
        ErrTxt = ErrTxt & WSQLLINE.Convert_DateTime(erDatum) & "," & CStr(EreignisNr) & "," & CStr(EreigNr) & "," & CStr(xdev.DeviceNr) & _
                 ",'" & xdev.DeviceTyp.Value & "','" & xdev.DeviceSNr.Value & "'," & WSQLLINE.EncloseOrNull(xdev.LeserNr) & _
                 ",'" & Replace(xdev.DeviceDesc, "'", "''") & "'," & CStr(StammNr) & "," & tTyp & "," & tSerNr & "," & tPersNr1 & _
                 "," + tErInfoNr + ",0," + CStr(xdev.DeviceMndt) + ","
        ErrTxt += "null"

        SBatch1 = USINGX.using2S("insert into # values(#)", TableName1, ErrTxt)

        If WSQLLINE.SQL_ExecInsertStatement(ONLINE1.TBL_EREIGNIS, "", SBatch1, -196, SqlErr, "", -1, False) = False Then
            Return False 'SQL-ERROR!
        End If

        If DoCommit Then
            If WSQLLINE.Commit() = False Then Return False
        End If

        If Not DC.ModemProgIsActive Then
            DEVICE2.Check_SendNoConnectionRemoteHostDX(EreignisNr, EreignisInfo, xdev)
        End If

        PSRVTCP.AddAlarmAtom()

        Return True

    End Function

    ''' <summary>
    ''' Waits msec milliseconds while passing control to ONLINE1.DoEvents. The timer state is kept
    ''' in the module fields be and bf, so only one pause can run at a time.
    ''' </summary>
    Private Sub LockPause(ByVal msec As Integer)
        LockPauseTimer(msec, 1)
        Do Until LockPauseTimer(0, 2)
            ONLINE1.DoEvents(True)
        Loop
    End Sub

    ''' <summary>
    ''' Mode 1 stores the start tick and the duration. Mode 2 returns True once the duration has
    ''' passed or the tick count has dropped below the start value. Every other case returns False.
    ''' </summary>
    Private Function LockPauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Select Case mode
            Case 1 'Set Timer
                be = ONLINE1.Get_TickCount()
                bf = msec
            Case 2 'Check Timer
                Dim n1 As Integer = ONLINE1.Get_TickCount()
                If (be > n1) OrElse ((n1 - be) >= bf) Then
                    bf = 0
                    Return True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Increments LockNr in Ereignis_LockNr with its commit flag False and leaves the outcome in
    ''' LockThreadResult for Lock_EventTables to poll: 1234 on success, -1 on failure.
    ''' </summary>
    Private Sub LockThread()
        Dim sqlErr As Boolean
        Dim SqlCmd As String

        SqlCmd = "update quadalin.Ereignis_LockNr set LockNr = LockNr + 1"

        If Not WSQLLINE.SQL_ExecUpdateStatement("quadalin.Ereignis_LockNr", _
                                                "", SqlCmd, 0, sqlErr, "", -1, False) Then
            LockThreadResult = -1
            Exit Sub
        End If

        LockThreadResult = 1234
    End Sub

    ''' <summary>
    ''' Obtains the event-table lock by running the LockNr update on a separate thread while this
    ''' thread keeps processing events. With more than two lines, a 100 ms pause comes first. The
    ''' wait ends when the thread reports a result or the line connection drops. Only the result
    ''' 1234 sets EventTablesLocked and returns True; anything else returns False.
    ''' </summary>
    Public Function Lock_EventTables() As Boolean
        If EventTablesLocked Then Return True

        If ONLINE1.xLineCount > 2 Then LockPause(100)

        LockThreadResult = 0
        EventLockThread = New System.Threading.Thread(AddressOf LockThread)
        EventLockThread.IsBackground = False
        EventLockThread.Start()
        Do While LockThreadResult = 0
            ONLINE1.DoEvents(True)
            ' If the connection drops while the update is pending, the loop stops waiting and the
            ' function returns False even if the thread finishes later.
            If WSQLLINE.ELSlineConnected = False Then Exit Do
        Loop
        EventLockThread = Nothing

        If LockThreadResult = 1234 Then
            EventTablesLocked = True
            Return True
        End If
    End Function

    ''' <summary>
    ''' Writes the last known read pointer back to the device: TagesSek(2) minus one, never below 0,
    ''' written with command 'B' after setting the EPROM address (2, 76). The pointer is sent low
    ''' byte first, so 6699 gives hex '1A2B', sent as '2B1A'. The result is that of the send.
    ''' </summary>
    Private Function RestoreButReadPtr(ByRef xdev As DeviceType) As Boolean
        Dim Cmdx As String
        Dim bstr1 As String
        Dim LpTxt1 As String
        Dim bstr2 As String
        Dim xret1 As String

        Dim TSekNow As Integer = xdev.TagesSek(2) - 1
        If TSekNow < 0 Then
            TSekNow = 0
        End If

        bstr1 = ONLINE1.hex0(TSekNow, 4)
        bstr2 = Mid(bstr1, 3, 2) & Mid(bstr1, 1, 2)

        LpTxt1 = DEVICE1.LeserNameX20(xdev) + " >>> " + USINGX.using2S("RESTORING READ-PTR TO 0x# (#)", bstr1, CStr(TSekNow))
        onlineF.AddToText(LpTxt1, 4, False, False)

        Cmdx = "B"
        ONLINE1.dalbevio.Set_EpromAddr(2, 76)
        ONLINE1.dalbevio.Set_EpromHexBuf(bstr2)

        xret1 = ""
        Return DC.Send_DalbeVio(xdev, Cmdx, -1, 2, xret1, False)

    End Function

    'xdev.TagesSek(2) ist Merker für den Lesezeiger
    Public Function Get_Events(ByVal DataRequest As Integer, ByRef xdev As DeviceType, ByVal cmd As String, ByRef Found As Integer, ByRef inserted As Integer) As Boolean

        ' Reads one batch of event blocks from a device and logs each one through Write_History.
        ' DataRequest 1 only sends the request; a later call with another value collects the reply
        ' in TagesSek1 and processes it. Type 16 devices first answer with their read and write
        ' pointers into a 28000-byte ring buffer, and the events are then fetched with a second
        ' 'W' request. Found returns the number of blocks and inserted the number stored.
        Found = 0
        inserted = 0

        Dim yearNow As Integer
        Dim monNow As Integer
        Dim dayNow As Integer
        Dim datx1 As String
        Dim xact As Boolean
        Dim xptr9 As Integer
        Dim BlockCnt As Integer
        Dim i As Integer
        Dim InsertDoneX As Boolean
        Dim HM_LoHi As Boolean = (cmd = "V")
        Dim EXLEN As Integer
        Dim LpTxt1 As String
        Dim OUTPTR_Hi As Byte
        Dim INPTR_Hi As Byte
        Dim OutPtrHex As String
        Dim OUTPTR_Lo As Byte
        Dim INPTR_Lo As Byte
        Dim xptr2 As Integer
        Dim x9 As Integer
        Dim TagesSek1 As String = ""
        Dim readcount As Integer
        Dim xptr1 As Integer

        If DC.Send_DalbeVio(xdev, cmd, -1, DataRequest, TagesSek1, False) = False Then Return False

        ' An empty reply in the collect phase means there is nothing to read and counts as
        ' success.
        Select Case DataRequest
            Case 1
                Return True

            Case Else
                If TagesSek1 = "" Then Return True

        End Select

        ' The block length depends on the device type: 10 bytes for the listed types and 8 for all
        ' others. A reply that is not a whole number of blocks is rejected.
        Select Case xdev.DeviceTyp.Value

            Case "14", "15", "16", "18", "22", "32", "34", "36", "3C", "3E", "3F", "4B", "4F"
                EXLEN = 10

            Case Else
                EXLEN = 8

        End Select

        readcount = Len(TagesSek1)

        If readcount Mod EXLEN <> 0 Then

            LpTxt1 = DEVICE1.LeserNameX20(xdev) + " >>> " + USINGX.using1I("GET_EVENTS: MOD#-ERROR", EXLEN)
            onlineF.AddToText(LpTxt1, 12, False, False)

            Return False

        End If

        ' Type 16 replies must be exactly one block holding the two pointers; anything else is
        ' reported as a pointer error.
        If xdev.DeviceTyp.Value = "16" Then
            If Len(TagesSek1) <> EXLEN Then
                LpTxt1 = DEVICE1.LeserNameX20(xdev) + " >>> " + USINGX.using1S("GET_EVENTS: R/W-PTR-ERROR (#)", TagesSek1)
                onlineF.AddToText(LpTxt1, 12, False, False)
                Return False
            End If

            ' The pointer reply is four hex-coded bytes, low byte first: the read pointer, then
            ' the write pointer. For example, '10002000' gives read 16 and write 32.
            OUTPTR_Lo = ONLINE1.valB("&H" & Mid(TagesSek1, 1, 2))
            OUTPTR_Hi = ONLINE1.valB("&H" & Mid(TagesSek1, 3, 2))
            xptr2 = 256 * OUTPTR_Hi + OUTPTR_Lo 'Lesezeiger

            INPTR_Lo = ONLINE1.valB("&H" & Mid(TagesSek1, 5, 2))
            INPTR_Hi = ONLINE1.valB("&H" & Mid(TagesSek1, 7, 2))
            xptr1 = 256 * INPTR_Hi + INPTR_Lo 'Schreibzeiger

            ' A write pointer at or beyond 28000 makes the call fail; an invalid read pointer is
            ' repaired by restoring the stored one.
            If (xptr2 >= 28000) Or (xptr1 >= 28000) Then
                LpTxt1 = DEVICE1.LeserNameX20(xdev) + " >>> " + USINGX.using2S("GET_EVENTS: R/W-PTR-ERROR - R=0x# / W=0x#", ONLINE1.hex0(xptr2, 4), ONLINE1.hex0(xptr1, 4))
                onlineF.AddToText(LpTxt1, 12, False, False)
                If xptr2 < 28000 Then Return False
                Return RestoreButReadPtr(xdev)
            End If

            ' TagesSek(2) stores the read pointer plus one, so 0 means not yet known; a mismatch
            ' is reported but not corrected.
            If xdev.TagesSek(2) > 0 Then
                x9 = xdev.TagesSek(2) - 1
                If xptr2 <> x9 Then
                    LpTxt1 = DEVICE1.LeserNameX20(xdev) + " >>> " + USINGX.using2S("GET_EVENTS: R/R-PTR-ERROR - R(old)=0x# / R(now)=0x#", ONLINE1.hex0(x9, 4), ONLINE1.hex0(xptr2, 4))
                    onlineF.AddToText(LpTxt1, 12, False, False)
                End If
            End If

            ' Equal pointers mean no new events: the pointer is remembered and nothing is
            ' processed.
            If xptr2 = xptr1 Then
                xdev.TagesSek(2) = xptr2 + 1
                readcount = 0
            Else

                ' Pending bytes wrap around the buffer end; for example, read 27992 and write 16
                ' give 28000+16-27992 = 24 bytes, three 8-byte blocks. A count not divisible by 8
                ' triggers a pointer restore.
                If xptr2 < xptr1 Then
                    xptr9 = xptr1 - xptr2
                Else
                    xptr9 = 28000 + xptr1 - xptr2
                End If

                'Event-Bloecke
                If xptr9 Mod 8 <> 0 Then
                    LpTxt1 = DEVICE1.LeserNameX20(xdev) + " >>> " + USINGX.using2S("GET_EVENTS: R/W-PTR-ERROR - R=0x# / W=0x#", ONLINE1.hex0(xptr2, 4), ONLINE1.hex0(xptr1, 4))
                    onlineF.AddToText(LpTxt1, 12, False, False)
                    Return RestoreButReadPtr(xdev)
                End If

                ' The pointer reply is sent back as buffer content with the 'W' request that
                ' returns the event data.
                ONLINE1.dalbevio.Set_EpromAddr(4, -1)
                ONLINE1.dalbevio.Set_EpromHexBuf(TagesSek1)

                cmd = "W"

                If DC.Send_DalbeVio(xdev, cmd, -1, DataRequest, TagesSek1, False) = False Then Return False

                readcount = Len(TagesSek1)
                If readcount Mod EXLEN <> 0 Then
                    LpTxt1 = DEVICE1.LeserNameX20(xdev) + " >>> " + USINGX.using1I("GET_EVENTS: MODULUS-#-ERROR", EXLEN)
                    onlineF.AddToText(LpTxt1, 12, False, False)
                    Return False
                End If

                If readcount > 0 Then

                    ' The last two bytes of the data are the read pointer, with bit 7 of the high
                    ' byte set; a clear bit 7 means an invalid reply.
                    OUTPTR_Lo = CByte(Asc(Mid(TagesSek1, readcount - 1, 1)))
                    OUTPTR_Hi = CByte(Asc(Mid(TagesSek1, readcount, 1)))

                    If CShort(OUTPTR_Hi - 128) < 0 Then
                        ONLINE1.MsgBoxDbg(USINGX.using1S("GET_EVENTS: READ-PTR-ERROR - R=0x#", ONLINE1.hex0(OUTPTR_Hi, 2) + ONLINE1.hex0(OUTPTR_Lo, 2)), MsgBoxStyle.Critical)
                        Return False
                    End If

                    'Bit7 entfernen
                    OUTPTR_Hi = CByte(OUTPTR_Hi - 128)

                    xptr2 = 256 * OUTPTR_Hi + OUTPTR_Lo

                    If xptr2 >= 28000 Then
                        LpTxt1 = DEVICE1.LeserNameX20(xdev) + " >>> " + USINGX.using1S("GET_EVENTS: READ-PTR-ERROR - R=0x#", ONLINE1.hex0(xptr2, 4))
                        onlineF.AddToText(LpTxt1, 12, False, False)
                        Return RestoreButReadPtr(xdev)
                    End If

                    ' The pointer is advanced by 8 and wraps to 0 at 28000. The new value is
                    ' written back with command 'B' to EPROM address (2, 76), so the next read
                    ' starts after these blocks.
                    ONLINE1.dalbevio.IncrLoHi(OUTPTR_Lo, OUTPTR_Hi, 8)
                    xptr2 = 256 * OUTPTR_Hi + OUTPTR_Lo

                    If xptr2 >= 28000 Then
                        OUTPTR_Lo = 0
                        OUTPTR_Hi = 0
                        xptr2 = 0
                    End If

                    OutPtrHex = ONLINE1.hex0(OUTPTR_Lo, 2) + ONLINE1.hex0(OUTPTR_Hi, 2)
                    xdev.TagesSek(2) = xptr2 + 1

                    Dim DToNow As String
                    cmd = "B"
                    ONLINE1.dalbevio.Set_EpromAddr(2, 76)
                    ONLINE1.dalbevio.Set_EpromHexBuf(OutPtrHex)

                    DToNow = ""
                    If DC.Send_DalbeVio(xdev, cmd, -1, DataRequest, DToNow, False) = False Then
                        Return False
                    End If

                End If
            End If
        End If

        BlockCnt = readcount \ EXLEN 'Event-Bloecke

        ' Bits in LowHighLevelDone are cleared with Or followed by Xor. A 'V' read of more than
        ' one block clears bit 2, and any other read of more than four blocks clears bit 1;
        ' Write_History checks both bits before re-randomizing a device.
        If BlockCnt > 1 Then
            If HM_LoHi Then
                xdev.LowHighLevelDone = xdev.LowHighLevelDone Or 2
                xdev.LowHighLevelDone = xdev.LowHighLevelDone Xor 2
            ElseIf BlockCnt > 4 Then
                xdev.LowHighLevelDone = xdev.LowHighLevelDone Or 1
                xdev.LowHighLevelDone = xdev.LowHighLevelDone Xor 1
            End If
        End If

        ' DateString is MM-dd-yyyy, so '03-15-2024' gives day 15, month 3 and year 2024;
        ' Write_History uses these values to infer the year of 8-byte blocks.
        datx1 = DateString 'MM-dd-yyyy

        dayNow = ONLINE1.valI(Mid(datx1, 4, 2))
        monNow = ONLINE1.valI(Mid(datx1, 1, 2))
        yearNow = ONLINE1.valI(Mid(datx1, 7, 4))

        ' Blocks are written with DoCommit False and committed together after the loop.
        If Lock_EventTables() = False Then Return False

        For i = 1 To readcount Step EXLEN

            ' A failed block ends the loop; the commit below still covers the blocks written
            ' before it.
            If Write_History(xdev, Mid(TagesSek1, i, EXLEN), dayNow, monNow, yearNow, InsertDoneX, False) = False Then
                xact = True
                Exit For
            End If

            If InsertDoneX Then inserted = inserted + 1

            ' For reader type 32, a card queued by a block is reported right after that block, or
            ' pass control is stopped once PassDeniedCntX reaches 20. The first counted attempt
            ' triggers a device check, after which PassDeniedCntAll is parked at -1000.
            If PTG_ACM_RDR.PassControlActive AndAlso ONLINE1.TYP_UM_RDR1 = "32" Then
                If PTG_ACM_RDR.PassDeniedCntX >= 20 Then
                    PTG_ACM_RDR.Stop_PassControl(False)
                ElseIf PTG_ACM_RDR.AcmUmCard.DeviceIndex > 0 Then
                    PTG_ACM_RDR.MakeAcmUMMELD()
                    PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                End If

                If PTG_ACM_RDR.PassControlActive AndAlso PTG_ACM_RDR.PassDeniedCntAll >= 1 Then
                    PTG_ACM_RDR.Check_TheklaDevices(-1)
                    PTG_ACM_RDR.PassDeniedCntAll = -1000
                End If
            End If
        Next i

        ' Only a failed commit leads to a rollback and a False result.
        If WSQLLINE.Commit() = False Then
            WSQLLINE.Rollback()
            xact = True
        End If

        ' For reader type 18, only a card queued by the last block is reported, because
        ' Write_History clears the queue at the start of each block.
        If PTG_ACM_RDR.PassControlActive AndAlso ONLINE1.TYP_UM_RDR1 = "18" Then
            If PTG_ACM_RDR.PassDeniedCntX >= 20 Then
                PTG_ACM_RDR.Stop_PassControl(False)
            ElseIf PTG_ACM_RDR.PtgUmCard.DeviceIndex > 0 Then
                PTG_ACM_RDR.MakePtgUMMELD()
                PTG_ACM_RDR.PtgUmCard.DeviceIndex = 0
            End If
        End If

        ' Found counts every block received, including blocks that were skipped.
        Found = readcount \ EXLEN
        Return (xact = False)

    End Function

    ''' <summary>
    ''' Polls every online device for events in two passes, first with command 'W' and then with
    ''' 'V'. Each pass sends requests to all devices flagged in CheckForMsg (bit 1 for 'W', bit 2
    ''' for 'V'), waits once for all replies, and then collects and logs them; devices with more
    ''' pending data are polled again. Finished devices get OnlineStatus -2 during the pass and are
    ''' set back to -1 at the end. A failed exchange sets the status to 0 in modem mode and to 1
    ''' otherwise.
    ''' </summary>
    Public Sub Read_Events_All()
        Dim x7 As String
        Dim NotTransAkt As Boolean

        Dim ErgebnisDone As Boolean
        Dim ErOutPtr As Integer
        Dim ErSekFrei As Integer
        Dim ErCnt As Integer
        Dim OutOfSeq As Boolean
        Dim RepCnt As Integer
        Dim i As Integer
        Dim BoP As Boolean
        Dim Lp3Txt As String

        ' At system start or in modem mode, type 16 devices are checked by reading from EPROM
        ' address (3, &H88). The first three bytes of the reply are reversed and compared with
        ' OBJECT_ID6; for example, reply 'CCBBAA' gives 'AABBCC'. A mismatch sets the device's
        ' status to 0.
        If ONLINE1.SystemStart Or DC.ModemProgIsActive Then

            Dim LpTxt1 As String
            Dim bstr2 As String

            For i = 1 To DEVICE1.ActiveDevices
                If DEVICE1.xDevice(i).DeviceTyp.Value = "16" AndAlso DEVICE1.xDevice(i).OnlineStatus = -1 Then

                    ONLINE1.dalbevio.Set_EpromAddr(3, &H88)

                    LpTxt1 = ""
                    If DC.Send_DalbeVio(DEVICE1.xDevice(i), "C", -1, 2, LpTxt1, False) Then
                        bstr2 = Mid(LpTxt1, 5, 2) & Mid(LpTxt1, 3, 2) & Mid(LpTxt1, 1, 2)

                        If bstr2 <> ONLINE1.OBJECT_ID6 Then
                            Lp3Txt = DEVICE1.LeserNameX(DEVICE1.xDevice(i)) & ": " & USINGX.using1S(lg(175), bstr2)
                            onlineF.AddToText(Lp3Txt, 12, False, False)
                            Lp3Txt = vbTab & "-> " & lg(176)
                            onlineF.AddToText(Lp3Txt, 9, False, False)
                            DEVICE1.xDevice(i).OnlineStatus = 0
                        End If
                    ElseIf DC.ModemProgIsActive Then
                        DEVICE1.xDevice(i).OnlineStatus = 0
                    Else
                        DEVICE1.xDevice(i).OnlineStatus = 1 'Komm.Fehler oder System in Reset!
                    End If
                End If
            Next
        End If

        ' The start check above runs only once per start, because the flag is cleared here.
        ONLINE1.SystemStart = False

        x7 = "W"
        Do

            Do

                ErCnt = 0
                ErgebnisDone = False

                For i = 1 To DEVICE1.ActiveDevices
                    If DEVICE1.xDevice(i).OnlineStatus = -1 Then

                        ' In the 'W' pass, a device without bit 1 but with bit 2 is marked
                        ' finished at once, so it only takes part in the 'V' pass.
                        If x7 = "W" Then
                            NotTransAkt = (DEVICE1.xDevice(i).CheckForMsg And 1) > 0
                            If NotTransAkt = False Then
                                If (DEVICE1.xDevice(i).CheckForMsg And 2) > 0 Then
                                    DEVICE1.xDevice(i).OnlineStatus = -2
                                    ErCnt = i
                                    DEVICE1.xDevice(i).Step1Done = True
                                End If
                            End If
                        Else
                            NotTransAkt = (DEVICE1.xDevice(i).CheckForMsg And 2) > 0
                        End If

                        If NotTransAkt Then

                            ' In the request phase, ErCnt ends as the highest device index
                            ' handled, which bounds the collect loop below.
                            If Get_Events(1, DEVICE1.xDevice(i), x7, ErOutPtr, ErSekFrei) = True Then

                                ErCnt = i
                                DEVICE1.xDevice(i).Step1Done = True
                                ErgebnisDone = True

                                If DC.IPDeviceIncluded = False Then
                                    DC.IPDeviceIncluded = (DEVICE1.xDevice(i).IP_Adresse <> "")
                                End If

                            ElseIf DC.ModemProgIsActive = True Then
                                DEVICE1.xDevice(i).OnlineStatus = 0
                            Else
                                'Komm.Fehler oder System in Reset!
                                DEVICE1.xDevice(i).OnlineStatus = 1
                            End If
                        End If
                    End If

                    If ONLINE1.CancelProgram Then Exit For

                Next

                ' Do_WaitData waits once for all requested devices instead of once per device.
                If ErgebnisDone Then DC.Do_WaitData(x7, ErCnt)

                OutOfSeq = False
                For i = 1 To ErCnt
                    If DEVICE1.xDevice(i).OnlineStatus = -1 Then

                        If x7 = "W" Then
                            NotTransAkt = (DEVICE1.xDevice(i).CheckForMsg And 1) > 0
                        Else
                            NotTransAkt = (DEVICE1.xDevice(i).CheckForMsg And 2) > 0
                        End If

                        If NotTransAkt Then

                            ' In the collect phase, eight or more blocks mean the device may hold
                            ' more, so the round is repeated. Type 18 devices are repeated for any
                            ' non-zero count and set BoP.
                            If Get_Events(2, DEVICE1.xDevice(i), x7, ErOutPtr, ErSekFrei) Then

                                If ErOutPtr >= 8 Then
                                    OutOfSeq = True
                                ElseIf DEVICE1.xDevice(i).DeviceTyp.Value = "18" Then
                                    If ErOutPtr = 0 Then
                                        DEVICE1.xDevice(i).OnlineStatus = -2
                                    Else
                                        OutOfSeq = True
                                        BoP = True
                                    End If
                                Else
                                    DEVICE1.xDevice(i).OnlineStatus = -2
                                End If

                            ElseIf DC.ModemProgIsActive = True Then
                                DEVICE1.xDevice(i).OnlineStatus = 0
                            Else
                                'Komm.Fehler oder System in Reset!
                                DEVICE1.xDevice(i).OnlineStatus = 1
                            End If
                        End If
                    End If
                Next

                If ONLINE1.CancelProgram Then Exit Do

                ' Outside modem mode a repeat happens only after a type 18 device set BoP, and the
                ' loop ends when RepCnt reaches 4. In modem mode rounds repeat until no device
                ' reports more data or the program is cancelled.
                If OutOfSeq = False Then Exit Do

                If DC.ModemProgIsActive = False Then
                    If BoP = False Then Exit Do
                    RepCnt = RepCnt + 1
                    If RepCnt = 4 Then Exit Do
                End If

            Loop

            NotTransAkt = False
            For i = 1 To DEVICE1.ActiveDevices
                If DEVICE1.xDevice(i).OnlineStatus = -2 Then

                    ' The 'W' pass sets LowHighLevelDone bits 1 and 4, and the 'V' pass bits 2 and
                    ' 8; after 'V', a device with bits 1 and 2 both set gets its status time
                    ' refreshed.
                    If x7 = "W" Then
                        If (DEVICE1.xDevice(i).CheckForMsg And 1) > 0 Then
                            DEVICE1.xDevice(i).CheckForMsg = DEVICE1.xDevice(i).CheckForMsg Xor 1
                        End If
                        DEVICE1.xDevice(i).LowHighLevelDone = DEVICE1.xDevice(i).LowHighLevelDone Or 1
                        DEVICE1.xDevice(i).LowHighLevelDone = DEVICE1.xDevice(i).LowHighLevelDone Or 4
                    Else
                        If (DEVICE1.xDevice(i).CheckForMsg And 2) > 0 Then
                            DEVICE1.xDevice(i).CheckForMsg = DEVICE1.xDevice(i).CheckForMsg Xor 2
                        End If
                        DEVICE1.xDevice(i).LowHighLevelDone = DEVICE1.xDevice(i).LowHighLevelDone Or 2
                        DEVICE1.xDevice(i).LowHighLevelDone = DEVICE1.xDevice(i).LowHighLevelDone Or 8
                    End If

                    DEVICE1.xDevice(i).OnlineStatus = -1

                    If x7 = "V" AndAlso (DEVICE1.xDevice(i).LowHighLevelDone And 3) = 3 Then
                        DEVICE1.xDevice(i).LastStatusTime = ONLINE1.Get_TickCount()
                    End If

                End If

                If NotTransAkt = False Then NotTransAkt = (DEVICE1.xDevice(i).OnlineStatus = -1)

            Next

            ' The 'V' pass runs only after 'W', only if the program is not cancelled, and only if
            ' at least one device is still online.
            If ONLINE1.CancelProgram OrElse x7 <> "W" OrElse NotTransAkt = False Then Exit Do

            x7 = "V"

        Loop

    End Sub

    ''' <summary>
    ''' Appends one line to a daily text log under the application directory: a folder per year with
    ''' a month subfolder, and the day as the file name. For example, DateString '03-15-2024' gives
    ''' a path ending in '-2024\03\15.TXT'. When logging is disabled, the call returns True without
    ''' writing unless WriteAnyWay is set.
    ''' </summary>
    Public Function WriteLineLogFile(ByVal s As String, ByRef errDesc As String, ByVal WriteAnyWay As Boolean) As Boolean
        Dim monatnow As String
        Dim wt1 As Integer
        Dim stateX As String
        Dim xdat1 As String
        Dim xtemp As String
        Dim xtemp1 As String
        Dim msgtx0 As String
        Dim mynum As Integer
        Dim trys2 As Integer

        If ONLINE1.DisableLogFile Then
            If Not WriteAnyWay Then Return True
        End If

        ' The path is rebuilt only when CheckLogFile is set or no path exists yet, so it keeps its
        ' date until something sets CheckLogFile again.
        If CheckLogFile Or ONLINE1.OnlineLogXFile = "" Then

            'SET LOG-FILE
            monatnow = DateString 'MM-dd-yyyy

            xdat1 = "Els-Line-Log-" & Mid(monatnow, 7, 4)
            xtemp = "\" & Mid(monatnow, 1, 2)
            xtemp1 = "\" & Mid(monatnow, 4, 2) & ".TXT"

            ONLINE1.OnlineLogXFile = ONLINE1.AppDir & xdat1 & xtemp & xtemp1

            CheckLogFile = False
        End If

        On Error GoTo WriteLineLogFile_err

WriteLineLogFile_Retry:

        mynum = FreeFile()
        stateX = FINFO_OPEN
        FileOpen(mynum, ONLINE1.OnlineLogXFile, OpenMode.Append, _
                 OpenAccess.ReadWrite, OpenShare.Shared, -1)

        stateX = FINFO_PRINT
        Print(mynum, s)

        stateX = FINFO_CLOSE
        FileClose(mynum)

        WriteLineLogFile = True

WriteLineLogFile_out:
        Exit Function

WriteLineLogFile_err:
        wt1 = Err.Number
        msgtx0 = FUNCTIONS.Format2(CStr(wt1), Err.Description)

        Select Case wt1
            ' Error 70 while opening is retried up to three times, one second apart.
            Case 70 'Permission denied
                If stateX = FINFO_OPEN Then
                    trys2 = trys2 + 1
                    If trys2 < 4 Then
                        ONLINE1.pause(1000)
                        Resume WriteLineLogFile_Retry
                    End If
                End If

            ' Error 76 creates the year folder and then the month folder and retries the open; if
            ' a folder cannot be created, the function returns False without setting errDesc.
            Case 76 'directory/path not found
                If Not ONLINE1.MkDirX(ONLINE1.AppDir & xdat1) Then Resume WriteLineLogFile_out
                If Not ONLINE1.MkDirX(ONLINE1.AppDir & xdat1 & xtemp) Then Resume WriteLineLogFile_out
                Resume WriteLineLogFile_Retry

        End Select

        ' An open failure is reported only through errDesc; a failure after the file was opened
        ' shows a critical message and sets CancelProgram.
        If stateX = FINFO_OPEN Then
            errDesc = USINGX.using2S(lg(41), msgtx0, ONLINE1.OnlineLogXFile)
        Else
            errDesc = lg(145) & ": " & msgtx0 & vbCrLf & stateX & vbCrLf & ONLINE1.OnlineLogXFile
            ONLINE1.MsgBox1(errDesc, MsgBoxStyle.Critical, "")
            ONLINE1.CancelProgram = True
        End If

        Resume WriteLineLogFile_out

    End Function

End Module
