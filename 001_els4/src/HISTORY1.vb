' Collects raw event records from devices and turns them into history rows. Get_Events and
' Insert_EventBlock cut device data into fixed-length records and pass each one to Write_History.
' Write_History decodes the date and event code for each device family, maps the code onto the
' shared event numbering, resolves transponder and person, suppresses duplicates and inserts into
' the event tables. Read_EventDesc and Read_ZEBucDesc must fill xEventDesc, xLogNr and xZEBucDesc
' first, because decoding and Get_Events_lv1 index those arrays directly. Writers hold
' Lock_EventTables and commit in batches. Further functions keep person and device change history,
' the transponder blacklist and a time-attendance export record, and fill list views.
Imports VB = Microsoft.VisualBasic
Imports DATE_CHK = GenTrsData.clsDateTimeConversion
Imports DC = els4.DomBase
Imports MM = Microsoft.VisualBasic.MsgBoxStyle
Imports MR = Microsoft.VisualBasic.MsgBoxResult


Module HISTORY1

    ''' <summary>
    ''' Event number given to raw codes that no mapping table knows. Because its value is 256, the
    ''' code also uses it as the weight of a high byte, as in hi * UNKNOWN_EVENT + lo for two-byte
    ''' device pointers and counters.
    ''' </summary>
    Public Const UNKNOWN_EVENT As Integer = 256

    ''' <summary>
    ''' Upper bounds of the lookup arrays: xEventDesc and xLogNr run 0..MAX_EREIGNISNR, and
    ''' xZEBucDesc runs 0..MAX_ZE_BUCHUNG. The loaders report numbers outside these ranges and skip
    ''' them, so every event number used as an index must stay inside them.
    ''' </summary>
    Public Const MAX_EREIGNISGRUPPE As Short = 5
    Public Const MAX_EREIGNISNR As Short = 299
    Public Const MAX_GERAETETYP As Short = 20
    Public Const MAX_ZE_BUCHUNG As Short = 4

    ''' <summary>
    ''' Values of EreignisLogNr, the event category stored with each event. Write_History takes it
    ''' from xLogNr or from the device mapping. Get_Events_lv1 filters on 0..4 and chooses the list
    ''' icon from it.
    ''' </summary>
    Public Const LOG_SYSTEM As Integer = 0
    Public Const LOG_ZUTRITT As Integer = 1
    Public Const LOG_ZVERSUCH As Integer = 2
    Public Const LOG_ALARM As Integer = 3
    Public Const LOG_SONSTIG As Integer = 4

    ''' <summary>
    ''' Image indexes for list items in Get_Events_lv1. ICON_STAMM marks the grouping header rows
    ''' that are inserted when the list is grouped by person.
    ''' </summary>
    Private Const ICON_ALARM As Integer = 1
    Private Const ICON_ZUTRITT As Integer = 2
    Private Const ICON_ZVERSUCH As Integer = 3
    Private Const ICON_SYSTEM As Integer = 4
    Private Const ICON_STAMM As Integer = 5
    Private Const ICON_OTHEREVENT As Integer = 6

    ''' <summary>
    ''' Two history form instances and their loaded flags, addressed through the hIndex argument of
    ''' Get_Events_lv1.
    ''' </summary>
    Public historyFX(1) As historyF
    Public historyFX_loaded(1) As Boolean

    ''' <summary>
    ''' ZUTRITT_LOGFILE is the file Write_KomGeh1 appends to, and ZUTRITT_X_LOGFILE is the file
    ''' AppendLogZutritt moves those records into. komgehRec is the single shared record buffer that
    ''' both rely on.
    ''' </summary>
    Public ZUTRITT_LOGFILE, ZUTRITT_X_LOGFILE As String
    Public komgehRec As KomGehRecType

    ''' <summary>
    ''' yyyymmdd integers cached by CheckIfEventInDateRange. They describe the valid window only for
    ''' the DateString value cached with them.
    ''' </summary>
    Public xActualDate As Integer
    Public xValidDate As Integer
    ''' <summary>
    ''' Filled by Read_EventDesc with the event text and the event category for each event number. A
    ''' category of -1 marks a number without a description row, and Write_History treats such an
    ''' event as unknown.
    ''' </summary>
    Public xEventDesc(MAX_EREIGNISNR) As String
    Public xZEBucDesc(MAX_ZE_BUCHUNG) As String
    Public xLogNr(MAX_EREIGNISNR) As Integer
    Public xLfdNr As Integer

    ''' <summary>
    ''' Worker thread that exists only while Lock_EventTables waits for the lock update.
    ''' </summary>
    Private EventLockThread As Threading.Thread
    ''' <summary>
    ''' Pending validity dates, written by HandleValidToData1 and consumed by HandleValidToData2.
    ''' Each entry is an 8-character device serial followed by a 19-character date and time, and
    ''' entries are joined by underscores.
    ''' </summary>
    Private ValidToData As String

    ''' <summary>
    ''' Returns True when the transponder has a blacklist row whose DeInitialisiert value is "0" or
    ''' "1". A missing row yields an empty field and therefore False. On a database error DbError is
    ''' set and the result stays False.
    ''' </summary>
    Public Function Get_StammBlacklisted(ByVal tTypSNr10 As String, ByRef DbError As Boolean) As Boolean
        Dim FldVal, TblNam, CndStr As String

        TblNam = "quadalin.Stamm_Blacklist"
        FldVal = "DeInitialisiert"
        CndStr = "where TransponderTypSNr=" & AddHk(tTypSNr10)
        FldVal = Get_Field(TblNam, FldVal, CndStr, DbError, False)
        If DbError Then Exit Function

        ' Only these two texts count. Any other stored value, like an empty field, leaves the
        ' result False.
        Select Case FldVal
            Case "0", "1"
                Get_StammBlacklisted = True
        End Select

    End Function

    ''' <summary>
    ''' Marks a blacklisted transponder as de-initialised with the event date, but only if that
    ''' event is not older than the row's last change. Example: with LetzteAenderung_am at
    ''' 2024-05-01, an event from 2024-04-30 is skipped, while one from 2024-05-02 sets
    ''' DeInitialisiert and BL_TS. Outside the intelligent mode, with no row, or with an older
    ''' event, the function returns True without writing. Only a read or update failure returns
    ''' False.
    ''' </summary>
    Public Function DeInit_StammBlacklisted(ByVal tTypSNr10 As String, ByVal DeInitFlag As Integer, ByVal erDatum As String, ByVal uid As String, ByVal DoCommit As Boolean) As Boolean
        Dim FldVal, TblNam, CndStr, Fields, dbStr As String
        Dim InBlacklist_BL_TS As Double
        Dim InsBlacklistDate As Double, DbError, ExecError As Boolean

        If Not PRO_TRSMODE_INTELLIGENT Then
            DeInit_StammBlacklisted = True
            Exit Function
        End If

        TblNam = "quadalin.Stamm_Blacklist"
        FldVal = "LetzteAenderung_am"
        CndStr = "where TransponderTypSNr=" & AddHk(tTypSNr10)
        FldVal = Get_Field(TblNam, FldVal, CndStr, DbError, False)
        If DbError Then Exit Function

        If FldVal = "" Then
            '-------------------------------------
            ' Es wurde keine Eintrag gefunden,
            ' oder der Tranponder ist gelöscht.
            '-------------------------------------
            DeInit_StammBlacklisted = True
            Exit Function
        End If

        ' Both timestamps become doubles through DateTimeDbToDouble, so the age test below is a
        ' plain numeric comparison.
        InsBlacklistDate = DATE_CHK.DateTimeDbToDouble(erDatum)
        InBlacklist_BL_TS = DATE_CHK.DateTimeDbToDouble(FldVal)

        If (InsBlacklistDate < InBlacklist_BL_TS) Then
            '-------------------------------------
            ' Der Eintrag ist jünger als die Blacklist-Einträge
            '-------------------------------------
            DeInit_StammBlacklisted = True
            Exit Function
        End If

        ' Only DeInitialisiert and BL_TS change. LetzteAenderung_am keeps its value, so later
        ' calls still compare against the original change date.
        Fields = "DeInitialisiert=" & DeInitFlag

        Fields = Fields & ",BL_TS=" & Convert_DateTime(erDatum)

        dbStr = using2S("update # set # ", TblNam, Fields) & CndStr

        ' DoCommit is passed through, so a caller such as Write_History (which passes False) keeps
        ' this update inside its own transaction.
        If Not SQL_ExecUpdateStatement(TblNam, "", "", dbStr, 0, ExecError, "", -1, DoCommit) Then Exit Function

        DeInit_StammBlacklisted = True

    End Function

    ''' <summary>
    ''' Adds a transponder to the blacklist, or refreshes an existing entry when UpdateIfExists is
    ''' set. In both cases it sends the BL online command with the serial and the name cut to 20
    ''' characters. Calls with IndexNr other than -1, and calls outside the intelligent mode, do
    ''' nothing and return True. InBlacklistFound tells the caller whether a row already existed.
    ''' The result is False when the read, the write or the command send fails.
    ''' </summary>
    Public Function Write_StammBlacklisted(ByVal tTypSNr10 As String, ByVal IndexNr As Integer, ByVal DeInitFlag As Integer, _
                                           ByVal NameVorname As String, ByVal ProgDateTime As String, ByVal ProgGUbis As String, ByVal UpdateIfExists As Boolean, _
                                           ByRef InBlacklistFound As Boolean, ByVal uid As String, ByVal StammMndt As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim FldVal, TblNam, CndStr, CmdStr, Fields, Vals As String
        Dim AllFields As String
        Dim DbError, ExecError As Boolean

        InBlacklistFound = False
        If Not PRO_TRSMODE_INTELLIGENT Then
            Write_StammBlacklisted = True
            Exit Function
        End If

        ' Only IndexNr -1 leads to a blacklist write. Every other index returns success without
        ' touching the table.
        If (IndexNr <> -1) Then
            Write_StammBlacklisted = True
            Exit Function
        End If

        TblNam = "quadalin.Stamm_Blacklist"
        FldVal = "DeInitialisiert"
        CndStr = "where TransponderTypSNr=" & AddHk(tTypSNr10)
        FldVal = Get_Field(TblNam, FldVal, CndStr, DbError, False)
        If DbError Then Exit Function

        ' A non-empty DeInitialisiert value means the row exists, whether the flag holds 0 or 1.
        If (FldVal <> "") Then
            '-------------------------------------
            ' Transponder bereits in Blacklist 
            '-------------------------------------
            InBlacklistFound = True

            ' Without UpdateIfExists the stored row is left unchanged, but the online command
            ' below is still sent.
            If UpdateIfExists Then

                Fields = "DeInitialisiert=" & DeInitFlag
                Fields = Fields & ",NameVorname=" & AddHk(NameVorname)
                Fields = Fields & ",Programmiert_am=" & Convert_DateTime(ProgDateTime)
                Fields = Fields & ",Prog_Gueltig_bis=" & Convert_DateTime(ProgGUbis)
                Fields = Fields & ",LetzteAenderung_am=now(*)"
                Fields = Fields & ",LetzteAenderung_von=" & AddHk(uid)
                Fields = Fields & ",MandantNr=" & StammMndt

                CmdStr = using2S("update # set # ", TblNam, Fields) & CndStr

                If Not SQL_ExecUpdateStatement(TblNam, "", "", CmdStr, 0, ExecError, "", -1, DoCommit) Then Exit Function
            End If

            AllFields = tTypSNr10 & StringMaxChars(NameVorname, 20)
            ' The command payload is the 10-character key directly followed by the name, cut to 20
            ' characters by StringMaxChars.
            If Not Send_OnlineCmd("BL", 0, DeInitFlag, AllFields, DoCommit, 0, False) Then Exit Function

            Write_StammBlacklisted = True
            Exit Function
        End If

        ' The insert is positional: serial, flag, name, programmed date, valid-to date, five
        ' columns left null, change timestamp, user and client number. This sequence must match
        ' the column order of the blacklist table.
        Fields = AddHk(tTypSNr10) & ","

        Fields = Fields & DeInitFlag & ","
        Fields = Fields & AddHk(NameVorname) & ","
        Fields = Fields & Convert_DateTime(ProgDateTime) & ","
        Fields = Fields & Convert_DateTime(ProgGUbis) & ","

        Fields = Fields & "null,null,null,null,null,"

        Fields = Fields & "now(*),"
        Fields = Fields & AddHk(uid) & ","
        Fields = Fields & StammMndt

        Vals = using2S("insert into # values (#)", TblNam, Fields)

        If Not SQL_ExecInsertStatement(TblNam, "", "", Vals, 0, ExecError, "", -1, DoCommit) Then Exit Function

        AllFields = tTypSNr10 & StringMaxChars(NameVorname, 20)
        If Not Send_OnlineCmd("BL", 0, DeInitFlag, AllFields, DoCommit, 0, False) Then Exit Function

        Write_StammBlacklisted = True
    End Function

    ''' <summary>
    ''' Loads the current person row by StammNr and forwards its fields to Write_StammHistory. Field
    ''' indexes are 1-based in FlGrpLst order, so StammData(1, 1) &amp; StammData(1, 2) joins type
    ''' and serial into the transponder key. Returns False when the read fails or the person is not
    ''' found.
    ''' </summary>
    Public Function Write_StammHistory_X(ByVal StammNr As Integer, ByVal uid As String, ByVal DoCommit As Boolean) As Boolean

        Dim RowMax As Integer = 1
        Dim MaxFld_X As Integer = 8
        Dim CndStr, FlGrpLst, tTypSNr As String
        Dim StammDataCnt As Integer
        Dim DbError As Boolean
        Dim StammData(RowMax, MaxFld_X) As String

        FlGrpLst = "TransponderTyp,TransponderSNr,KartenNr,Name,Vorname,StammTyp,ZE_Buchung_Ok,MandantNr"
        CndStr = WhereStammNr(StammNr)

        If Not ReadXRowsXFields("quadalin.Stamms", FlGrpLst, CndStr, "", MaxFld_X, RowMax, StammData, 100, StammDataCnt, DbError, 0, 0) Then Exit Function

        ' A missing person returns False without writing any history row.
        If StammDataCnt <= 0 Then Exit Function

        tTypSNr = StammData(1, 1) & StammData(1, 2)
        Write_StammHistory_X = Write_StammHistory(tTypSNr, StammData(1, 3), StammData(1, 4), StammData(1, 5), StammNr, _
                                                  StammData(1, 6), valI(StammData(1, 7)), uid, valI(StammData(1, 8)), DoCommit)

    End Function

    ''' <summary>
    ''' Appends one snapshot row to the person history: current time, transponder key, card number,
    ''' names cut to 40 characters, person type, booking flag, user and client number. EncloseOrNull
    ''' lets the card number and first name become null. The insert is positional and follows the
    ''' column order of the history table.
    ''' </summary>
    Public Function Write_StammHistory(ByVal tTypSNr As String, ByVal KartenNr As String, ByVal xName As String, ByVal xVorname As String, ByVal StammNr As Integer, _
                                       ByVal StammTyp As String, ByVal ZE_Buchung_Ok As Integer, ByVal uid As String, ByVal StammMndt As Integer, ByVal DoCommit As Boolean) As Boolean

        Dim tName As String = StringMaxChars(xName, 40)
        Dim tVorname As String = StringMaxChars(xVorname, 40)
        Dim Fields, CmdStr As String
        Dim DbError As Boolean

        Fields = "now(*)," & AddHk(tTypSNr) & "," & EncloseOrNull(KartenNr) & ","
        Fields = Fields & AddHk(tName) & "," & EncloseOrNull(tVorname) & ","
        Fields = Fields & StammNr & "," & AddHk(StammTyp) & ","
        Fields = Fields & ZE_Buchung_Ok & "," & AddHk(uid) & "," & StammMndt

        CmdStr = using2S("insert into # values (#)", "quadalin.Stamm_History", Fields)
        Write_StammHistory = SQL_ExecInsertStatement("quadalin.Stamm_History", "", "", CmdStr, 0, DbError, "", -1, DoCommit)

    End Function

    ''' <summary>
    ''' Device counterpart of Write_StammHistory_X. It reads type, serial, reader number,
    ''' description, booking mode and client number of one device and hands them to
    ''' Write_DeviceHistory. Field indexes follow FlGrpLst, 1-based.
    ''' </summary>
    Public Function Write_DeviceHistory_X(ByVal DeviceNr As Integer, ByVal uid As String, ByVal DoCommit As Boolean) As Boolean

        Dim RowMax As Integer = 1
        Dim MaxFld_X As Integer = 6
        Dim CndStr, FlGrpLst, dTypSNr As String
        Dim DeviceDataCnt As Integer
        Dim DbError As Boolean
        Dim DeviceData(RowMax, MaxFld_X) As String

        FlGrpLst = "DeviceTyp,DeviceSerienNr,LeserNr,Beschreibung,ZE_Buchung,MandantNr"
        CndStr = "where DeviceNr=" & DeviceNr

        If Not ReadXRowsXFields("quadalin.Devices", FlGrpLst, CndStr, "", MaxFld_X, RowMax, DeviceData, 100, DeviceDataCnt, DbError, 0, 0) Then Exit Function

        If DeviceDataCnt <= 0 Then
            '---------------------------------------------
            ' DeviceNr wurde nicht gefunden - Kein Übertrag der Daten
            '---------------------------------------------
            Exit Function
        End If

        dTypSNr = DeviceData(1, 1) & DeviceData(1, 2)
        Write_DeviceHistory_X = Write_DeviceHistory(dTypSNr, DeviceData(1, 3), DeviceData(1, 4), DeviceNr, CShort(DeviceData(1, 5)), uid, valI(DeviceData(1, 6)), DoCommit)

    End Function

    ''' <summary>
    ''' Appends a device snapshot row with the current time. The description is cut to 60
    ''' characters, and LeserNr may become null through EncloseOrNull.
    ''' </summary>
    Public Function Write_DeviceHistory(ByVal dTypSNr As String, ByVal LeserNr As String, ByVal DeviceDesc As String, ByVal DeviceNr As Integer, _
                                        ByVal ZE_Buchung As Integer, ByVal uid As String, ByVal DeviceMndt As Integer, ByVal DoCommit As Boolean) As Boolean

        Dim tDesc As String = StringMaxChars(DeviceDesc, 60)
        Dim Fields, CmdStr As String
        Dim DbError As Boolean

        Fields = "now(*)," & AddHk(dTypSNr) & "," & EncloseOrNull(LeserNr) & ","
        Fields = Fields & AddHk(tDesc) & ","
        Fields = Fields & DeviceNr & "," & ZE_Buchung & ","
        Fields = Fields & AddHk(uid) & "," & DeviceMndt

        CmdStr = using2S("insert into # values (#)", "quadalin.Device_History", Fields)
        Write_DeviceHistory = SQL_ExecInsertStatement("quadalin.Device_History", "", "", CmdStr, 0, DbError, "", -1, DoCommit)

    End Function

    ''' <summary>
    ''' Fills the event list view in one of three modes. With IsSearchCondition it builds a where
    ''' clause from xxLfdNr and the selections on searchF. Otherwise, an xxLfdNr other than -1 reads
    ''' only events newer than that LfdNr, and -1 reloads everything with the current sort. Rows
    ''' come from the events view, up to MaxListEntries of them, and each is inserted at position 0,
    ''' so the first row read ends up at the bottom. With date grouping the rows are reordered
    ''' through a temporary table and placed under one header per person. Returns True when the list
    ''' was filled or nothing matched.
    ''' </summary>
    Public Function Get_Events_lv1(ByVal hIndex As Integer, ByVal lv1 As ctrl_lv, ByVal sb As StatusStrip, _
                                   ByVal IsSearchCondition As Boolean, _
                                   ByVal xxLfdNr As Integer, Optional ByVal xDeviceList As String = "") As Boolean

        Dim ValRowMax, ValFldMax As Integer
        Dim ValData(,) As String
        Dim IdxData(,) As String = Nothing
        Dim StammDateSearch, SelectTitle As String
        Dim k, l As Integer
        Dim RecCnt, ValuesChk As Integer
        Dim TBLNAM, CmdStr As String
        Dim FldList As String
        Dim OrderBy As String
        Dim lvx As ListViewItem
        Dim Found, TmpTab As Boolean
        Dim optCnt, lvNr As Integer
        Dim xScan As Boolean
        Dim EventKey, EventDesc, TTypSNr, KartenNr, LeserNr, StammName, CurInfo As String
        Dim SearchComand, EventDeviceList, ErInfoNr, EreignisInfo As String
        Dim eventlognr, DeviceSelectCount, ErInfoSelectCount As Integer
        Dim LVlogNr, ZE_Buchung, CurStammNr, LastStammNr As Integer
        Dim S(5) As String
        Dim DoDate As Boolean
        Dim DateFrom, DateBis As String
        Dim s1 As Integer

        EventDeviceList = ""
        ErInfoNr = ""
        EventDesc = ""
        SearchComand = ""
        OrderBy = ""
        EreignisInfo = ""
        StammName = ""
        DateFrom = ""
        DateBis = ""

        '---------------------------------------------------
        ' Event-Liste löschen, falls schon belegt
        ' dazu Refresh, da manchmal das Löschen nicht sofort
        ' ausgeführt wird!
        '---------------------------------------------------
        If lv1.ListItems.Count > 0 Then
            lv1.Clear(False)
            lv1.Refresh()
        End If
        lv1.SortKey = -1

        If sb.Items(0).Text <> "" Then
            sb.Items(0).Text = ""
        End If

        If IsSearchCondition Then
            '----------------------------------------------------------
            '                     SEARCH CONDITIONS
            '----------------------------------------------------------

            Select Case xxLfdNr
                ' Negative xxLfdNr values select a category: -1 all events, -2..-6 EreignisLogNr
                ' 0..4, and -7 access events with a time booking, which also switches on date
                ' grouping (DoDate). Any other value filters on that single event number and takes
                ' its title from xEventDesc.
                Case -1
                    SelectTitle = LG(649)
                Case -2
                    S(3) = "EreignisLogNr=0"
                    SelectTitle = LG(233)
                Case -3
                    S(3) = "EreignisLogNr=1"
                    SelectTitle = LG(234)
                Case -4
                    S(3) = "EreignisLogNr=2"
                    SelectTitle = LG(235)
                Case -5
                    S(3) = "EreignisLogNr=3"
                    SelectTitle = LG(236)
                Case -6
                    S(3) = "EreignisLogNr=4"
                    SelectTitle = LG(237)
                Case -7
                    DoDate = True
                    S(3) = "EreignisLogNr=1 and ZE_Buchung >0"
                    SelectTitle = LG(636)
                Case Else
                    S(3) = using1I("EreignisNr=#", xxLfdNr)
                    SelectTitle = LG(650) & " :" & xEventDesc(xxLfdNr)
            End Select

            ' S(1)..S(5) collect the optional conditions: from-date, to-date, category or event
            ' number, selected info entries and selected devices. They are joined below in that
            ' index order, each through WhereOrAnd.
            With searchF
                With .lvEreignisInfo
                    ErInfoSelectCount = searchF.Get_ErInfoSelectCount
                    ' The info filter applies only when some, but not all, entries are selected.
                    ' Selecting everything adds no condition.
                    If ErInfoSelectCount > 0 And ErInfoSelectCount < .ListItems.Count Then
                        For l = 0 To .ListItems.Count - 1
                            If .ListItems(l).Selected Then
                                ' k counts the selected entries, so the title shows the first two
                                ' names and then ", ....." once. Example: selections A, B, C give
                                ' "A, B, ....."; a fourth adds nothing.
                                If ErInfoNr = "" Then
                                    ErInfoNr = .ListItems(l).Tag
                                    k = 1
                                Else
                                    ErInfoNr = ErInfoNr & ", " & .ListItems(l).Tag
                                    k = k + 1
                                End If
                                Select Case k
                                    Case 1
                                        EventDesc = .ListItems(l).Text
                                    Case 2
                                        EventDesc = EventDesc & ", " & .ListItems(l).Text
                                    Case 3
                                        EventDesc = EventDesc & ", ....."
                                End Select
                            End If
                        Next
                        S(4) = "EreignisInfoNr in (" & ErInfoNr & ")"
                        SelectTitle = SelectTitle & " (" & EventDesc & ")"
                    End If
                End With

                With .lvEreigInfoDevice
                    ' Unlike the info list, any device selection adds a condition, even when every
                    ' device is selected. The first selected device resets k and EventDesc, so
                    ' device names replace the info names in this second title part.
                    DeviceSelectCount = searchF.Get_ErDeviceSelectCount
                    If DeviceSelectCount > 0 Then
                        For l = 0 To .ListItems.Count - 1
                            If .ListItems(l).Selected Then
                                If EventDeviceList = "" Then
                                    EventDeviceList = .ListItems(l).Tag
                                    k = 1
                                Else
                                    EventDeviceList = EventDeviceList & ", " & .ListItems(l).Tag
                                    k = k + 1
                                End If
                                Select Case k
                                    Case 1
                                        EventDesc = .ListItems(l).Text
                                    Case 2
                                        EventDesc = EventDesc & ", " & .ListItems(l).Text
                                    Case 3
                                        EventDesc = EventDesc & ", ....."
                                End Select
                            End If
                        Next
                        S(5) = "DeviceNr in (" & EventDeviceList & ")"
                        SelectTitle = SelectTitle & " (" & EventDesc & ")"
                    End If
                End With
                ' s1 is a bit set: bit 1 adds the from-date and bit 2 the to-date. For example, s1
                ' = 2 filters only by the upper bound. Any non-zero value adds the date span to
                ' the title.
                .Get_DateSelect(s1, DateFrom, DateBis)
                If (s1 And 1) = 1 Then S(1) = "EreignisDatum >= " & Convert_DateTime(DateFrom)
                If (s1 And 2) = 2 Then S(2) = "EreignisDatum <= " & Convert_DateTime(DateBis)
                If s1 <> 0 Then SelectTitle = SelectTitle & using2S(" (# - #)", DateTimeDbToGr(DateFrom), DateTimeDbToGr(DateBis))

                ' Joins S(1) to S(5) in order, skipping empty slots; e.g. only S(3) and S(5) set
                ' give "where EreignisLogNr=2 and DeviceNr in (…)", assuming WhereOrAnd adds the
                ' first keyword.
                k = 1
                Do
                    If S(k) <> "" Then
                        WhereOrAnd(SearchComand)
                        SearchComand = SearchComand & S(k)
                    End If

                    k = k + 1

                Loop Until k > 5
            End With

            ' Applies only when the user chose no category or event number. A chosen category in
            ' S(3) overrides this restriction.
            If USER1.ZUGRIFFSRECHT(26) = 0 AndAlso S(3) = "" Then
                'Einschränkung "Systemmeldungen"
                WhereOrAnd(SearchComand)
                SearchComand = SearchComand & "not (EreignisLogNr=1)"
            End If

            ' The " ..." suffix stays in the title while the read runs. The sort caption is added
            ' below through Format2.
            historyFX(hIndex).lblTitle.Text = SelectTitle & " ..."

        ElseIf xxLfdNr <> -1 Then
            '---------------------------------------------------
            '           LESE NUR NEUE EREIGNISSE
            '---------------------------------------------------
            SearchComand = "where LfdNr > " & xxLfdNr
            xxLfdNr = -1    '-- um rekursives Suchen zu verhindern

            If xDeviceList <> "" Then
                '---------------------------------------------------
                ' Sub-Einschränkung auf Devices, falls der User
                ' welche ausgewählt hat, AUCH, wenn neue Events gesucht!
                '---------------------------------------------------
                SearchComand = SearchComand & using1S(" and DeviceNr in (#)", xDeviceList)
            End If

            historyFX(hIndex).lblTitle.Text = LG(651)
            ' Newest first. Because every row is inserted at position 0, the newest event ends up
            ' at the bottom of the list.
            OrderBy = "order by LfdNr desc"
            ' xScan skips the sort options below, so a new-events read always orders by LfdNr.
            xScan = True

        Else
            '---------------------------------------------------
            '           WE ONLY UPDATE EVENT_DESC
            '---------------------------------------------------
            historyFX(hIndex).lblTitle.Text = LG(652)
        End If
        historyFX(hIndex).lblTitle.Refresh()

        ' ValData field positions follow FldList, 1-based: 1 LfdNr, 2 EreignisDatum, 3 EreignisNr,
        ' 4 EreignisLogNr, 5 LeserNr, 6 DeviceDesc, 7 KartenNr, 8 EreignisInfo, 9 ZE_Buchung, 10
        ' StammNr, 11 SystemDatum, 12 DeviceNr, 13 MandantNr. The loop below reads by these
        ' numbers.
        Dim StammGrpTab As String = "quadalin.VEreignisse"
        FldList = "LfdNr,EreignisDatum,EreignisNr,EreignisLogNr,LeserNr,DeviceDesc,KartenNr,EreignisInfo,ZE_Buchung,StammNr,SystemDatum,DeviceNr,MandantNr"

        If Not xScan Then

            If searchF.optSort(0).Checked Then
                '---------------------------------------------
                ' Sortierreihenfolge nach Datum
                '---------------------------------------------
                OrderBy = "order by EreignisDatum desc, LfdNr desc"
            Else
                ' When none of these device families is configured, the sort option also restricts
                ' the event number range. optSort(1) keeps numbers below 128, and the other
                ' non-date option keeps 128 and above.
                If Not (XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES) Then
                    '---------------------------------------------
                    ' Filter so früh wie geht, nur System- oder nur Stammdaten-Ereignisse, (< / >= 128)
                    '---------------------------------------------
                    WhereOrAnd(SearchComand)
                    If searchF.optSort(1).Checked Then
                        '---------------------------------------------
                        ' System-Ereignisse
                        '---------------------------------------------
                        SearchComand = SearchComand & "EreignisNr < 128"

                    Else
                        '---------------------------------------------
                        ' Stammdaten-Ereignisse 
                        '---------------------------------------------
                        SearchComand = SearchComand & "EreignisNr > 127"
                    End If

                End If
                '---------------------------------------------
                ' Sortierreihenfolge nach LfdNr (so schnell es geht)
                '---------------------------------------------
                OrderBy = "order by LfdNr desc"
            End If

            ' Puts the caption of the first checked sort option (index 0 to 2) into the title
            ' through Format2. If none is checked, the title is left as it is.
            SelectTitle = historyFX(hIndex).lblTitle.Text
            optCnt = 0
            Do

                If searchF.optSort(optCnt).Checked Then
                    historyFX(hIndex).lblTitle.Text = Format2(SelectTitle, searchF.optSort(optCnt).Text)
                    Exit Do
                End If

                optCnt = optCnt + 1
            Loop Until optCnt > 2
        End If

        '---------------------------------------------
        ' Vorbereitung zum Lesen der Ereignisse für ListView
        '---------------------------------------------
        ValFldMax = 13
        ValRowMax = MaxListEntries
        ReDim ValData(ValRowMax, ValFldMax)
        CheckMandant = True

        If Not ReadXRowsXFields(StammGrpTab, FldList, SearchComand, OrderBy, ValFldMax, ValRowMax, ValData, 100, RecCnt, TmpTab, 0, MaxListEntries) Then
            '---------------------------------------------
            ' Fehler beim Lesen der Daten
            '---------------------------------------------
            ValData = Nothing

        ElseIf RecCnt = 0 Then
            '---------------------------------------------
            ' Nichts gefunden
            '---------------------------------------------
            If SearchComand <> "" AndAlso xDeviceList = "" Then
                ' The "nothing found" message appears only for a real filter without a device
                ' restriction, so a new-events read limited to devices stays silent. This user
                ' flag decides whether the message shows the where clause itself.
                If UserIsQuadalin Then
                    MsgBox1(using1S(LG(653), SearchComand), MsgBoxStyle.Information, "")
                Else
                    MsgBox1(LG(654), MsgBoxStyle.Information, "")
                End If
            End If
            ValData = Nothing
            sb.Items(0).Text = LG(432)

            '---------------------------------------------------
            ' Die Events wurden aus der Datenbank gesucht!
            '---------------------------------------------------
            Get_Events_lv1 = True
            Exit Function

        Else
            ' Date grouping copies the rows read into TEMP_ZE_Ereignisse, each with its position
            ' as RecIdx. It reads them back ordered by info text, person, date and LfdNr, and
            ' RecIdx then drives the list order. On MSSQL or FBSQL a permanent table is emptied
            ' first; elsewhere a connection-local temporary table is declared.
            If DoDate Then
                If USE_MSSQL Or USE_FBSQL Then
                    Commit()
                    TBLNAM = "quadalin.TEMP_ZE_Ereignisse"
                    CmdStr = "delete from " & TBLNAM
                    If Not SQL_ExecDeleteStatement(TBLNAM, "", "", CmdStr, 100, Found, "", -1, False) Then GoTo error1

                Else
                    TBLNAM = "TEMP_ZE_Ereignisse"
                    CmdStr = using1S("declare local temporary table # (", TBLNAM)
                    CmdStr = CmdStr & "EreignisInfo char(80), StammNr INT, EreignisDatum timestamp, LfdNr INT, RecIdx INT,"
                    CmdStr = CmdStr & "PRIMARY KEY( EreignisInfo,StammNr,EreignisDatum,LfdNr ))"

                    If Not SQL_ExecSqlStatement(CmdStr, -110, Found, False) Then
                        ValData = Nothing
                        Exit Function
                    End If

                    ' A commit is requested only when the declare statement reports Found.
                    If Found Then
                        If Not Commit() Then
                            ValData = Nothing
                            Exit Function
                        End If
                    End If
                End If

                CmdStr = using1S("insert into # values (", TBLNAM)
                ' Each insert stores the info text with quotes doubled, StammNr, event date, LfdNr
                ' and the loop index as RecIdx. For example, row 3 with info A'B becomes
                ' 'A''B',…,3.
                For l = 1 To RecCnt
                    FldList = CmdStr & "'" & Replace(ValData(l, 8), "'", "''") & "'," & ValData(l, 10) & "," & _
                              Convert_DateTime(ValData(l, 2)) & "," & ValData(l, 1) & "," & CStr(l) & ")"

                    If Not SQL_ExecSqlStatement(FldList, 0, Found, False) Then GoTo error1
                Next

                FldList = "RecIdx"
                SearchComand = ""
                ' Reading back only RecIdx in this order yields, for each list position, the row
                ' number in ValData to show there.
                OrderBy = "order by EreignisInfo desc, StammNr desc, EreignisDatum desc, LfdNr desc"
                ValRowMax = RecCnt
                ValFldMax = 1
                ReDim IdxData(ValRowMax, ValFldMax)

                If Not ReadXRowsXFields(TBLNAM, FldList, SearchComand, OrderBy, ValFldMax, ValRowMax, IdxData, 100, ValuesChk, TmpTab, 0, 0) Then GoTo error1

                ' If the number of index rows read back differs from the number written, grouping
                ' is dropped (DoDate False) and the rows are listed in read order.
                If ValuesChk <> RecCnt Then
                    If USE_MSSQL Or USE_FBSQL Then
                        Rollback()
                    Else
                        Commit()
                    End If
                    DoDate = False
                End If
            End If

            ' optCnt now holds the number of subitem columns. Header rows receive that many blank
            ' subitems, so they have as many cells as event rows.
            optCnt = lv1.Columns.Count - 1
            For l = 1 To RecCnt

                ' With grouping, IdxData(l, 1) is the original row number in ValData, so lvNr
                ' walks the rows in person order instead of read order.
                If DoDate Then
                    lvNr = valI(IdxData(l, 1))
                Else
                    lvNr = l
                End If

                ' The item key is "E-" followed by LfdNr. Header rows reuse such a key with "..."
                ' appended.
                EventKey = "E-" & ValData(lvNr, 1)

                If DoDate Then
                    CurStammNr = valI(ValData(lvNr, 10))
                    CurInfo = ValData(lvNr, 8)

                    ' A header row for the previous group is inserted whenever StammNr or the info
                    ' text changes. Because every item goes to position 0, that header ends
                    ' directly above its own rows and below the later groups. Its key is the
                    ' group's last EventKey plus "...", which Get_StammFromEvent rejects.
                    If Not (CurStammNr = LastStammNr) Or Not (CurInfo = StammName) Then
                        If l <> 1 Then
                            lvx = lv1.ListItems.Insert(0, EreignisInfo & "...", StammName, ICON_STAMM)
                            For k = 1 To optCnt
                                lvx.SubItems.Add(" ")
                            Next
                        End If
                        LastStammNr = CurStammNr
                        StammName = CurInfo
                    End If

                    EreignisInfo = EventKey
                End If

                ' MinI caps the event number at MAX_EREIGNISNR, so a number above it from the
                ' database cannot index past xEventDesc.
                LVlogNr = MinI(valI(ValData(lvNr, 3)), MAX_EREIGNISNR)
                EventDesc = xEventDesc(LVlogNr)

                ' EreignisLogNr chooses the icon. For category 1, a booking type from 1 to
                ' MAX_ZE_BUCHUNG appends its text in brackets; for example, booking 2 adds " [" &
                ' xZEBucDesc(2) & "]".
                Select Case ValData(lvNr, 4)
                    Case 0
                        eventlognr = ICON_SYSTEM
                    Case 1
                        eventlognr = ICON_ZUTRITT
                        ZE_Buchung = valI(ValData(lvNr, 9))
                        If ZE_Buchung > 0 And ZE_Buchung <= MAX_ZE_BUCHUNG Then
                            EventDesc = EventDesc & " [" & xZEBucDesc(ZE_Buchung) & "]"
                        End If
                    Case 2
                        eventlognr = ICON_ZVERSUCH
                    Case 3
                        eventlognr = ICON_ALARM
                    Case Else
                        eventlognr = ICON_OTHEREVENT
                End Select

                ' Despite the names, TTypSNr receives field 5 (LeserNr) and LeserNr receives field
                ' 6 (DeviceDesc). An empty reader number is padded to DEVICE1.LeserNrLen spaces
                ' and an empty card number to STAMM1.KartenNrLen spaces, so the columns stay
                ' aligned.
                TTypSNr = ValData(lvNr, 5)
                If TTypSNr = "" Then
                    If DEVICE1.LeserNrLen > 0 Then
                        TTypSNr = StringS(" ", DEVICE1.LeserNrLen)
                    Else
                        TTypSNr = " "
                    End If
                End If
                LeserNr = ValData(lvNr, 6)

                KartenNr = ValData(lvNr, 7)
                If KartenNr = "" Then
                    If STAMM1.KartenNrLen > 0 Then
                        KartenNr = StringS(" ", STAMM1.KartenNrLen)
                    Else
                        KartenNr = " "
                    End If
                End If


                ' Debug mode shows the event date with seconds.
                If DO_DEBUGMODE Then
                    StammDateSearch = DateTimeDbToGrSS(ValData(lvNr, 2))
                Else
                    StammDateSearch = DateTimeDbToGr(ValData(lvNr, 2))
                End If


                ' The subitems are added in display order: reader number, description, card
                ' number, event text and info. The column layout of lv1 must follow this order.
                lvx = lv1.ListItems.Insert(0, EventKey, StammDateSearch, eventlognr)

                lvx.SubItems.Add(TTypSNr)
                lvx.SubItems.Add(LeserNr)
                lvx.SubItems.Add(KartenNr)
                lvx.SubItems.Add(EventDesc)
                lvx.SubItems.Add(ValData(lvNr, 8))  ' EreignisInfo
                ' Database administrators get three extra columns: system date, DeviceNr and
                ' StammNr, the last two left blank when 0. The subitem count therefore depends on
                ' UserIsDBA and ShowMandant.
                If UserIsDBA Then
                    If DO_DEBUGMODE Then
                        lvx.SubItems.Add(Mid(ValData(lvNr, 11), 1, 19))
                    Else
                        lvx.SubItems.Add(DateTimeDbToSort(ValData(lvNr, 11)))
                    End If
                    If ValData(lvNr, 12) = "0" Then
                        lvx.SubItems.Add("")
                    Else
                        lvx.SubItems.Add(ValData(lvNr, 12))
                    End If
                    If ValData(lvNr, 10) = "0" Then
                        lvx.SubItems.Add("")
                    Else
                        lvx.SubItems.Add(ValData(lvNr, 10))
                    End If
                End If

                lvx.SubItems.Add(ValData(lvNr, 1))
                If ShowMandant Then lvx.SubItems.Add(ValData(lvNr, 13))
            Next

            ' The last group gets its header after the loop, because the change test inside the
            ' loop only fires when the next group starts.
            If DoDate AndAlso StammName <> "" Then
                lvx = lv1.ListItems.Insert(0, EreignisInfo & "...", StammName, ICON_STAMM)
                For k = 1 To optCnt
                    lvx.SubItems.Add(" ")
                Next
            End If

            ValData = Nothing

            ' Focuses the bottom item, which is the first row read.
            If lv1.ListItems.Count > 0 Then xSetFocused(lv1.ListItems(lv1.ListItems.Count - 1), False)
            ' Reaching MaxListEntries picks a different status text, since further matching rows
            ' were not read.
            If RecCnt >= MaxListEntries Then
                sb.Items(0).Text = using1I(LG(655), RecCnt)
            Else
                sb.Items(0).Text = using1I(LG(76), RecCnt)
            End If

            Get_Events_lv1 = True
' Reached both after success and by GoTo from a failed temp-table step; on the GoTo path the
' result stays False. Temp-table work ends with Rollback on MSSQL/FBSQL and with Commit elsewhere.
error1:
            If DoDate Then
                If USE_MSSQL Or USE_FBSQL Then
                    Rollback()
                Else
                    Commit()
                End If
                IdxData = Nothing

            End If
            ValData = Nothing

        End If

    End Function

    ''' <summary>
    ''' Returns the highest LfdNr in the event table through valI, or 0 when the read fails or
    ''' returns no row.
    ''' </summary>
    Public Function Get_Last_LfdNr() As Integer
        Dim ValuesChk, ValFldMax, ValRowMax As Integer
        Dim ValData(,) As String
        Dim Found As Boolean
        Dim TBLNAM As String
        Dim CndStr, FldVal, SortStr As String

        TBLNAM = "quadalin.Ereignisse"
        FldVal = "max(lfdnr)"
        CndStr = ""
        SortStr = ""
        ValFldMax = 1
        ValRowMax = 1
        ReDim ValData(ValRowMax, ValFldMax)
        Found = ReadXRowsXFields(TBLNAM, FldVal, CndStr, SortStr, ValFldMax, ValRowMax, ValData, 100, ValuesChk, False, 0, 0)
        If Not Found OrElse ValuesChk = 0 Then
            Get_Last_LfdNr = 0
            ValData = Nothing
            Exit Function
        End If
        Get_Last_LfdNr = valI(ValData(1, 1))

    End Function

    ''' <summary>
    ''' Resolves the person behind a list entry. It reads StammNr and transponder of the event, then
    ''' looks up the person currently holding that transponder, and succeeds only when both StammNr
    ''' values agree; StammTyp then comes from the current row. Keys ending in "..." are group
    ''' headers from Get_Events_lv1 and return False at once, with StammNr 0 and StammTyp "00".
    ''' </summary>
    Public Function Get_StammFromEvent(ByVal lfdnr As String, ByRef StammNr As Integer, ByRef StammTyp As String) As Boolean
        Dim TblNam, CndStr, FldVal, SortStr As String
        Dim ValuesChk, ValFldMax, ValRowMax As Integer
        Dim ValData(,) As String
        Dim TTypSNr, TNummer As String
        Dim Found As Boolean
        Dim StNr2 As Integer

        StammNr = 0
        StammTyp = "00"

        If Right(lfdnr, 3) = "..." Then Exit Function

        TblNam = "quadalin.Ereignisse"
        FldVal = "StammNr,TransponderTyp,TransponderSNr"
        CndStr = using1S("where LfdNr=#", lfdnr)
        SortStr = ""
        ValFldMax = 3
        ValRowMax = 1
        ReDim ValData(ValRowMax, ValFldMax)
        Found = ReadXRowsXFields(TblNam, FldVal, CndStr, SortStr, ValFldMax, ValRowMax, ValData, 100, ValuesChk, False, 0, 0)
        ' An event without a person leaves StammNr 0 and returns False.
        If Not Found OrElse ValuesChk = 0 OrElse ValData(1, 1) = "" Then
            ValData = Nothing
            Exit Function
        End If

        StammNr = valI(ValData(1, 1))
        TTypSNr = ValData(1, 2)
        TNummer = ValData(1, 3)

        TblNam = "quadalin.Stamms"
        FldVal = "StammNr,StammTyp"
        CndStr = using2S("where TransponderTyp='#' and TransponderSNr='#'", TTypSNr, TNummer)
        SortStr = ""
        ValFldMax = 2
        ValRowMax = 1
        ReDim ValData(ValRowMax, ValFldMax)
        ' CheckMandant is set only before the person lookup, not before the event read above.
        CheckMandant = True
        Found = ReadXRowsXFields(TblNam, FldVal, CndStr, SortStr, ValFldMax, ValRowMax, ValData, 100, ValuesChk, False, 0, 0)
        If Not Found OrElse ValuesChk = 0 Then
            ValData = Nothing
            Exit Function
        End If

        StNr2 = valI(ValData(1, 1))
        If StammNr = StNr2 Then
            StammTyp = ValData(1, 2)
            Get_StammFromEvent = True
        End If

        ValData = Nothing

    End Function

    ''' <summary>
    ''' Loads event descriptions from the language column chosen by xLG_DB into xEventDesc, and the
    ''' category of each event into xLogNr. Numbers without a row keep "(n)" and category -1. A
    ''' "$(MID)" wildcard is replaced once by MASTER_CARD. Rows outside 0..MAX_EREIGNISNR are
    ''' reported and ignored. Returns False on a count or read error or an empty table; in those
    ''' cases xLogNr keeps the zeros from the Clear below.
    ''' </summary>
    Public Function Read_EventDesc() As Boolean
        Dim ValuesChk, RowMax, ereignisNr, i As Integer
        Dim TmpTab As Boolean
        Dim TableName, FldStr, CndStr, srtStr As String
        Dim EventData(,) As String

        System.Array.Clear(xLogNr, 0, xLogNr.Length)

        TableName = "quadalin.Ereignis_Nummern"
        ' Get_Count sizes the array. TmpTab is its error flag here.
        RowMax = Get_Count(TableName, "", 0, TmpTab)
        If TmpTab Then
            Exit Function

        ElseIf RowMax = 0 Then
            '---------------------------------------------
            ' Nichts gefunden
            '---------------------------------------------
            MsgBoxDbg(LG(656), MsgBoxStyle.Critical, "")
            EventData = Nothing
            Exit Function

        Else
            '---------------------------------------------
            ' Vorbereitung zum Lesen der Ereignis-Beschreibungen
            '---------------------------------------------
            FldStr = using1I("EreignisNr,Beschreibung_#,EreignisLogNr", xLG_DB)
            CndStr = ""
            srtStr = ""
            ValuesChk = 3
            ReDim EventData(RowMax, ValuesChk)
            ' RowMax is passed again as the result count, so after the read it holds the number of
            ' rows actually returned and bounds the loop below.
            If Not ReadXRowsXFields(TableName, FldStr, CndStr, srtStr, ValuesChk, RowMax, EventData, 0, RowMax, TmpTab, 0, 0) Then
                EventData = Nothing
                Exit Function
            End If

            System.Array.Clear(xEventDesc, 0, xEventDesc.Length)
            ' Defaults are set before the rows are applied, e.g. event 42 without a row keeps text
            ' "(42)" and category -1.
            For i = 0 To MAX_EREIGNISNR
                xLogNr(i) = -1
                xEventDesc(i) = "(" & CStr(i) & ")"
            Next

            Dim WildCard As String = "$(MID)"
            Dim EventText As String
            For i = 1 To RowMax
                ereignisNr = valI(EventData(i, 1))
                Select Case ereignisNr
                    Case 0 To MAX_EREIGNISNR
                        EventText = EventData(i, 2)
                        If InStr(1, EventData(i, 2), WildCard, CompareMethod.Text) > 0 Then
                            EventText = Replace(EventData(i, 2), WildCard, MASTER_CARD, 1, 1, CompareMethod.Text)
                        End If
                        xEventDesc(ereignisNr) = EventText
                        xLogNr(ereignisNr) = valI(EventData(i, 3))

                    Case Else
                        MsgBoxDbg(using2S(LG(657), CStr(ereignisNr), EventData(i, 2)), MsgBoxStyle.Exclamation, "")
                End Select
            Next

            EventData = Nothing
            Read_EventDesc = True
        End If

    End Function

    ''' <summary>
    ''' Same pattern as Read_EventDesc, for booking types: xZEBucDesc gets the description for each
    ''' booking number 0..MAX_ZE_BUCHUNG, and numbers outside that range are reported. Entries
    ''' without a row stay Nothing after the Clear.
    ''' </summary>
    Public Function Read_ZEBucDesc() As Boolean

        Dim ValuesChk, RowMax, ereignisNr, i As Integer
        Dim TmpTab As Boolean
        Dim TableName, FldStr, CndStr, srtStr As String
        Dim EventData(,) As String

        TableName = "quadalin.ZE_Buchungen"
        RowMax = Get_Count(TableName, "", 0, TmpTab)
        If TmpTab Then
            Exit Function

        ElseIf RowMax = 0 Then
            '---------------------------------------------
            ' Nichts gefunden
            '---------------------------------------------
            MsgBoxDbg(LG(658), MsgBoxStyle.Critical, "")
            EventData = Nothing
            Exit Function

        Else
            '---------------------------------------------
            ' Vorbereitung zum Lesen der ZE-Buchungsarten
            '---------------------------------------------

            FldStr = "ZE_Buchung,Beschreibung"
            CndStr = ""
            srtStr = ""
            ValuesChk = 2
            ReDim EventData(RowMax, ValuesChk)
            If Not ReadXRowsXFields(TableName, FldStr, CndStr, srtStr, ValuesChk, RowMax, EventData, 100, RowMax, TmpTab, 0, 0) Then
                EventData = Nothing
                Exit Function
            End If

            System.Array.Clear(xZEBucDesc, 0, xZEBucDesc.Length)

            For i = 1 To RowMax
                ereignisNr = valI(EventData(i, 1))
                Select Case ereignisNr
                    Case 0 To MAX_ZE_BUCHUNG
                        xZEBucDesc(ereignisNr) = EventData(i, 2)

                    Case Else
                        MsgBoxDbg(using2S(LG(659), CStr(ereignisNr), EventData(i, 2)), MsgBoxStyle.Exclamation, "")
                End Select
            Next

            EventData = Nothing
            Read_ZEBucDesc = True
        End If

    End Function

    ''' <summary>
    ''' Writes a text file with one line per record of the block that Insert_EventBlock just
    ''' processed. The file goes to the EventLogs folder under AppDir and is named from the device
    ''' number and the current date and time. Each line holds a tab-separated running number, the
    ''' decoded date, the transponder as type.serial and the event text. Types 11 to 13 use 3-digit
    ''' numbers and dates without year and seconds; other types use 4 digits and include both.
    ''' Returns True when the file was written; errors are shown and the result is False.
    ''' </summary>
    Private Function Write_EventLog(ByRef xdev As DeviceType, ByVal EreigCnt As Integer, ByRef xlog() As EreigLogDataType) As Boolean

        Dim eventdesc, eventdesc2, ereig_log_file As String
        Dim lf, seq_no, ID, format_len, idmax As Integer
        Dim strPad, Fath, jJetzt, zJetzt As String, newfile As Boolean
        Dim sonde, tTypSNr As String

        ' The same device-type split decides the date format below: newfile adds the 2-digit year
        ' and the seconds.
        Select Case xdev.DeviceTyp.Value
            Case "11", "12", "13"
                newfile = False
                idmax = 3
            Case Else
                newfile = True
                idmax = 4
        End Select

        ' The folder is created on every call; an already existing folder is caught by
        ' error_erstmgrp.
        Fath = AppDir & "EventLogs"

        On Error GoTo error_erstmgrp
        MkDir(Fath)
        On Error GoTo 0

        ' Date and zero-padded 6-digit time become part of the file name, so two blocks of one
        ' device in the same second would share a file.
        jJetzt = CStr(DATE_CHK.DateToInteger)
        strPad = str0(DATE_CHK.TimeToInteger6, 6)

        On Error GoTo error2
        ereig_log_file = Fath & "\" & Format2(CStr(xdev.DeviceNr), jJetzt & " " & strPad) & ".txt"

        lf = FreeFile()
        FileOpen(lf, ereig_log_file, OpenMode.Output)
        PrintLine(lf, StringS("-", 76))
        PrintLine(lf, LG(452) & ": " & Now)
        PrintLine(lf, LG(204) & ": " & Format2(CStr(xdev.DeviceNr), xdev.DeviceDesc))
        PrintLine(lf, StringS("-", 76))

        For ID = 1 To EreigCnt

            ' The printed number counts from the last empty-record marker (254). seq_no is 0 until
            ' such a record and then holds that record's lfdnr. Example: a marker at 40 makes
            ' record 43 print as 003 or 0003.
            format_len = xlog(ID).lfdnr - seq_no
            sonde = str0(format_len, idmax)

            ' EreigNr values set by Write_History decide the line: -1 is Insert_EventBlock's
            ' preset, left when decoding stopped early; 253 is an event filtered by the device's
            ' event settings; 254 is an empty-record marker; 255 is an unused slot. Each gets its
            ' own filler characters.
            Select Case xlog(ID).EreigNr
                Case -1
                    'Date/Time Overflow
                    BeepX()
                    If newfile Then
                        eventdesc2 = StringS("?", 12)
                    Else
                        eventdesc2 = StringS("?", 14)
                    End If
                    tTypSNr = StringS("?", 11)
                    zJetzt = StringS("?", 11)

                Case 253
                    'StammOutOfDate
                    eventdesc2 = str0(xlog(ID).erTag, 2) & "." & str0(xlog(ID).erMonat, 2) & "."
                    If newfile Then eventdesc2 = eventdesc2 & Right(CStr(xlog(ID).erJahr), 2)
                    eventdesc2 = eventdesc2 & " " & str0(xlog(ID).erStunde, 2) & ":" & str0(xlog(ID).erMinute, 2)
                    If newfile Then eventdesc2 = eventdesc2 & ":" & str0(xlog(ID).erSekunde, 2)

                    tTypSNr = StringS("x", 11)
                    zJetzt = StringS("x", 11)

                Case 254
                    'EmptyRecord
                    seq_no = xlog(ID).lfdnr
                    sonde = StringS("-", idmax)
                    If newfile Then
                        eventdesc2 = StringS("-", 12)
                    Else
                        eventdesc2 = StringS("-", 14)
                    End If
                    tTypSNr = StringS("-", 11)
                    zJetzt = StringS("-", 11)

                Case 255
                    'UnbenutzterPtr
                    If newfile Then
                        eventdesc2 = StringS(".", 12)
                    Else
                        eventdesc2 = StringS(".", 14)
                    End If
                    tTypSNr = StringS(".", 11)
                    zJetzt = StringS(".", 11)

                Case Else
                    eventdesc2 = str0(xlog(ID).erTag, 2) & "." & str0(xlog(ID).erMonat, 2) & "."
                    If newfile Then eventdesc2 = eventdesc2 & Right(CStr(xlog(ID).erJahr), 2)
                    eventdesc2 = eventdesc2 & " " & str0(xlog(ID).erStunde, 2) & ":" & str0(xlog(ID).erMinute, 2)
                    If newfile Then eventdesc2 = eventdesc2 & ":" & str0(xlog(ID).erSekunde, 2)

                    If xlog(ID).tTypSNr = "" Then
                        tTypSNr = StringS("-", 11)
                    Else
                        tTypSNr = xlog(ID).tTypSNr
                    End If

                    ' The event text goes through Format2 with the stored info. EreigInfo already
                    ' carries the SQL quoting added in Write_History.
                    zJetzt = Format2(xEventDesc(xlog(ID).EreigNr), xlog(ID).EreigInfo)
            End Select

            ' Columns are separated by tab plus blank: number, date, transponder, text.
            eventdesc = sonde & Chr(9) & " " & eventdesc2 & Chr(9) & " " & tTypSNr & Chr(9) & zJetzt

            PrintLine(lf, eventdesc)

        Next ID

        FileClose(lf)
        Write_EventLog = True

Error1:
        Exit Function

error2:
        '----------------------------------
        ' Fehler beim Oeffnen des Files   -
        '----------------------------------
        If lf <> 0 Then FileClose(lf)
        Display_ErrMsg(Err, "HISTORY1", "Write_EventLog", ereig_log_file, False)
        Resume Error1

error_erstmgrp:
        ' Error 75 (57 under Mono) means the folder already exists, so writing goes on.
        If Err.Number = 75 Or Err.Number = 57 Then
            Resume Next     ' Fehler-ID: File or Path already exists !
        End If

        '----------------------------------
        ' Unbehandelter Fehler            -
        '----------------------------------
        Display_ErrMsg(Err, "HISTORY1", "Write_EventLog", Fath, False)
        Resume Error1

    End Function

    ''' <summary>
    ''' Imports one block of raw event records read at once from a device or PDA. ereig is cut into
    ''' EreigCnt records of ModValue characters; for example, 1392 characters with ModValue 8 give
    ''' 174 records. Starting with the record after ptrIn and wrapping round to ptrIn, each record
    ''' goes through Write_History, with a commit and a fresh lock every 16 records. inserted is
    ''' reset, while duplicated and NotInDate are added to. If any event lies outside the date
    ''' window, the block is also written to an event log file. Returns True only when the final
    ''' commit succeeds.
    ''' </summary>
    Public Function Insert_EventBlock(ByVal SourceIsPDA As Boolean, ByRef xdev As DeviceType, ByVal pbX As ProgressBar, ByVal ptrIn As Integer, ByVal ModValue As Integer, _
                               ByVal ereig As String, ByRef inserted As Integer, ByRef duplicated As Integer, ByRef NotInDate As Integer, _
                               ByVal IsBlockInsert As Boolean) As Boolean
        Dim LenOfString, EreigCnt, TagJetzt, MonatJetzt, JahrJetzt As Integer
        Dim xTag, xMonat, xJahr As Integer
        Dim EreigText(), tmp As String
        Dim EreigLog() As EreigLogDataType, seq_nr As Integer
        Dim RecIn, i, j As Integer
        Dim jf() As Integer
        Dim PtrOK As Boolean
        Dim InsertHistoryDone As Boolean = False
        Dim EventNotInDateRange As Boolean = False
        Dim IsEmptyEvent As Boolean = False
        Dim AnyNotInDate, BlockDeviceAllowed As Boolean
        Dim BlockDateChk As Double

        inserted = 0

        LenOfString = Len(ereig)
        ' Integer division drops a trailing partial record. EreigText, EreigLog and jf are 1-based
        ' with index 0 unused.
        EreigCnt = LenOfString \ ModValue
        ReDim EreigLog(EreigCnt)

        ReDim EreigText(EreigCnt)
        ReDim jf(EreigCnt)

        seq_nr = 0

        For i = 1 To LenOfString Step ModValue
            seq_nr = seq_nr + 1
            EreigText(seq_nr) = Mid(ereig, i, ModValue)
        Next i

        ' DateString is MM-dd-yyyy, so day, month and year come from positions 4, 1 and 7.
        tmp = DateString
        TagJetzt = valI(Mid(tmp, 4, 2))
        MonatJetzt = valI(Mid(tmp, 1, 2))
        JahrJetzt = valI(Mid(tmp, 7, 4))

        ' For these types, and for PDA transfers, the block always starts after its last record
        ' (ptrIn = EreigCnt). Other devices must deliver one of the listed record counts, where a
        ' ptrIn of 0 also means the last record. An unexpected count is only reported.
        Select Case xdev.DeviceTyp.Value
            Case "15"   'BDE MCS/O
                ptrIn = EreigCnt
            Case "16"   'SAZ GT 40K
                ptrIn = EreigCnt
            Case "20", "21", "22"
                ptrIn = EreigCnt
            Case "32", "34", "36", "3C", "3E", "3F"
                ptrIn = EreigCnt
            Case "40", "41", "42", "49", "4B", "4D", "4F"
                ptrIn = EreigCnt
            Case Else
                If SourceIsPDA Then
                    ptrIn = EreigCnt
                Else
                    Select Case EreigCnt
                        Case 173, 174, 349, 500, 760, 771
                            If ptrIn = 0 Then ptrIn = EreigCnt
                        Case Else
                            tmp = using2S(LG(660), CStr(xdev.DeviceNr), xdev.DeviceDesc) & vbCrLf
                            tmp = tmp & using1I(LG(661), EreigCnt)
                            MsgBoxDbg(tmp, MsgBoxStyle.Exclamation, "")
                    End Select
                End If
        End Select

        ' A pointer outside 1..EreigCnt is reported and replaced by EreigCnt, so the loops below
        ' always terminate.
        PtrOK = (ptrIn >= 1 And ptrIn <= EreigCnt)
        If Not PtrOK Then
            tmp = using2S(LG(660), CStr(xdev.DeviceNr), xdev.DeviceDesc) & vbCrLf
            tmp = tmp & using1I(LG(662), EreigCnt) & vbCrLf
            tmp = tmp & using1I(LG(663), ptrIn)
            MsgBoxDbg(tmp, MsgBoxStyle.Exclamation, "")
            ptrIn = EreigCnt
        End If

        ' Records of types 11 to 13 carry no year. Walking backwards from ptrIn, Find_HistoryYear
        ' fits each record's year against the date found last and, on success, moves
        ' xTag/xMonat/xJahr to that record. Example: today 2024-02-05 and a record from 10 March
        ' gives 2023; the next older record from 20 December then gets 2022. A record that cannot
        ' be decoded gets xJahr - 4.
        Select Case xdev.DeviceTyp.Value
            Case "11", "12", "13"
                j = ptrIn
                xTag = TagJetzt
                xMonat = MonatJetzt
                xJahr = JahrJetzt
                Do
                    If SourceIsPDA Then
                        '------------------------------
                        ' Check auf LeerRecord bei Transfer via PDA
                        '------------------------------
                        If IsBlockInsert AndAlso Not BlockDeviceAllowed Then
                            Dim byt1, byt2 As Integer
                            byt1 = Asc(Mid(EreigText(j), 1, 1))
                            byt2 = Asc(Mid(EreigText(j), 2, 1))
                            If byt1 = 254 AndAlso byt2 = 254 Then
                                xTag = TagJetzt
                                xMonat = MonatJetzt
                                xJahr = JahrJetzt
                                BlockDateChk = 0
                                BlockDeviceAllowed = True
                            End If
                        End If
                    End If

                    ' BlockDateChk carries the last decoded date as the upper limit for the next
                    ' older record; 0 means "now".
                    If Find_HistoryYear(EreigText(j), xTag, xMonat, xJahr, BlockDateChk) Then
                        jf(j) = xJahr
                    Else
                        jf(j) = xJahr - 4
                    End If

                    j = j - 1
                    If j = 0 Then j = EreigCnt

                Loop Until j = ptrIn
        End Select

        ' seq_nr starts at -1 and j one after ptrIn, so the loop visits every record exactly once
        ' and stops after handling ptrIn itself.
        j = ptrIn
        seq_nr = -1
        Do

            j = j + 1
            If j > EreigCnt Then j = 1

            seq_nr = seq_nr + 1
            ' Every 16 records the work so far is committed and Lock_EventTables is taken again;
            ' the lock is also taken before the first record. If the commit or the lock fails, the
            ' block stops and the function returns False.
            If seq_nr Mod 16 = 0 Then
                If seq_nr > 0 Then
                    If Not Commit() Then
                        Rollback()
                        GoTo MultiInsertDone
                    End If
                End If
                If Not Lock_EventTables() Then GoTo MultiInsertDone
            End If

            ' The progress bar steps once every ModValue records and never past its Maximum.
            If seq_nr Mod ModValue = 0 Then
                If pbX.Value < pbX.Maximum Then
                    pbX.Value = pbX.Value + 1
                    pbX.Refresh()
                End If
            End If

            ' EreigLog is filled for Write_EventLog: lfdnr is the 1-based position in processing
            ' order, and EreigNr stays -1 until Write_History sets it.
            RecIn = seq_nr + 1
            EreigLog(RecIn).lfdnr = RecIn
            EreigLog(RecIn).EreigNr = -1

            ' On a failed record the user decides. Yes continues with the next record; any other
            ' answer commits what was written and stops with False.
            If Not Write_History(xdev, EreigLog(RecIn), EreigText(j), jf(j), TagJetzt, MonatJetzt, JahrJetzt, InsertHistoryDone, EventNotInDateRange, IsEmptyEvent, False, IsBlockInsert) Then
                tmp = LG(664) & vbCrLf
                tmp = tmp & LG(665)
                If MsgBoxDbg(tmp, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                    If Commit() Then
                        GoTo MultiInsertDone
                    Else
                        Rollback()
                        GoTo MultiInsertDone
                    End If
                End If
            End If

            If InsertHistoryDone Then inserted = inserted + 1

            ' A record outside the date window counts only as NotInDate. A record that was neither
            ' inserted nor empty counts as duplicated, which also covers events skipped by the
            ' device's event settings.
            If EventNotInDateRange Then
                AnyNotInDate = True
                NotInDate = NotInDate + 1
            ElseIf Not InsertHistoryDone AndAlso Not IsEmptyEvent Then
                duplicated = duplicated + 1
            End If

        Loop Until j = ptrIn

        ' The final commit covers the records after the last 16-record batch. Only after it
        ' succeeds is the out-of-window log written and xdev.EventsOutOfDate increased.
        If Not Commit() Then
            Rollback()
        Else
            If AnyNotInDate Then
                If Not Write_EventLog(xdev, EreigCnt, EreigLog) Then GoTo MultiInsertDone
                incrI(xdev.EventsOutOfDate, 1)
            End If
            Insert_EventBlock = True

        End If

MultiInsertDone:
        EreigText = Nothing
        EreigLog = Nothing

    End Function

    ''' <summary>
    ''' Moves all fixed-length records from ZUTRITT_LOGFILE to the end of ZUTRITT_X_LOGFILE and then
    ''' empties the first file. Nothing happens when the export goes to the database (ELS_ZA_KOMGEH)
    ''' or when either file cannot be opened with the lock; the next call tries again. Example: with
    ''' 64-character records, a 640-byte log yields 10 records, written after the records already in
    ''' the second file.
    ''' </summary>
    Public Sub AppendLogZutritt()

        Dim i, ErrNo, rest, logFileLen, tmpFileLen As Integer
        Dim LogFile3, tmpLogFile3 As Integer

        If ELS_ZA_KOMGEH Then Exit Sub

        ' The record length is taken from KomGehRecord, so it always matches what Write_KomGeh1
        ' writes.
        logFileLen = Len(KomGehRecord())

        LogFile3 = FreeFile()

        On Error Resume Next
        ' While this lock is held, Write_KomGeh1's shared open fails, and Write_KomGeh handles
        ' that error.
        FileOpen(LogFile3, ZUTRITT_LOGFILE, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite, logFileLen)

        ErrNo = Err.Number
        On Error GoTo 0

        If ErrNo Then
            '---------------------------------------------------
            ' Lese-Versuch von ZUTRITT_LOGFILE fehlgeschlagen
            ' Fehler wird ignoriert und aufs Neue versucht
            '---------------------------------------------------
            Exit Sub
        End If

        ' Integer division counts only whole records.
        rest = CInt(LOF(LogFile3)) \ logFileLen

        If rest = 0 Then
            '-----------------------------------------------
            ' FILE ist leer; dann gleich zurück
            '-----------------------------------------------
            FileClose(LogFile3)
            Exit Sub
        End If

        tmpLogFile3 = FreeFile()

        On Error Resume Next
        FileOpen(tmpLogFile3, ZUTRITT_X_LOGFILE, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite, logFileLen)

        ErrNo = Err.Number
        On Error GoTo 0

        If ErrNo Then
            '---------------------------------------------------
            ' Wenn Schreib-Versuch von ZUTRITT_X_LOGFILE fehlschlägt,
            ' wird ZUTRITT_LOGFILE geschlossen und
            ' der Fehler wird ignoriert und aufs Neue versucht
            '---------------------------------------------------
            FileClose(LogFile3)
            Exit Sub
        End If

        ' Existing records in the target are counted, so new ones go to positions tmpFileLen + 1
        ' onward.
        tmpFileLen = CInt(LOF(tmpLogFile3)) \ logFileLen

        Dim rec As String = Space(logFileLen)
        For i = 1 To rest

            ' With the last argument True, FileGet and FilePut treat rec as a fixed-length string
            ' of logFileLen characters.
            FileGet(LogFile3, rec, i, True)
            FilePut(tmpLogFile3, rec, i + tmpFileLen, True)

        Next i

        FileClose(tmpLogFile3)

        FileClose(LogFile3)

        LogFile3 = FreeFile()

        ' Opening for Output truncates the source to zero length once all its records have been
        ' copied.
        FileOpen(LogFile3, ZUTRITT_LOGFILE, OpenMode.Output, OpenAccess.Write, OpenShare.LockReadWrite)
        FileClose(LogFile3)

    End Sub

    ''' <summary>
    ''' Writes one time-attendance record through Write_KomGeh1. On error 70 it retries up to four
    ''' times with a one-second pause. Other errors, and error 70 after the retries, show one
    ''' message and remember the time in oldTimeStr5. A later error 70 in that same minute returns
    ''' at once, without retry or message. A success clears the remembered time.
    ''' </summary>
    Public Sub Write_KomGeh(ByVal erDatum As String, ByVal KartenNr As String, ByVal EreignisInfo As String, ByVal LeserNr As String,
                            ByVal ZEBuchung As Integer, ByVal DoCommit As Boolean)

        ' Kept across calls. The fixed length of 5 holds only the HH:mm part of the TimeString
        ' assigned to it.
        Static oldTimeStr5 As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(5)
        Dim ErrNo, RetryCount As Integer

        Dim ErrInfo As String = ""

        Do
            If Write_KomGeh1(erDatum, KartenNr, EreignisInfo, LeserNr, ZEBuchung, ErrNo, ErrInfo, DoCommit) Then
                oldTimeStr5.Value = ""
                Exit Do
            End If

            ' RetryCount counts only these retries within one call, so at most four pauses of one
            ' second each are added.
            If ErrNo = 70 And RetryCount < 4 Then
                If Mid(TimeString, 1, 5) = oldTimeStr5.Value Then
                    '------------------------------------------
                    ' Nur eine Meldung pro Minute
                    '------------------------------------------
                    Exit Sub
                End If
                RetryCount = RetryCount + 1
                pause(1000)
            Else
                MsgBoxDbg(using2S(LG(715), Format2(CStr(ErrNo), ErrInfo), ZUTRITT_LOGFILE), MsgBoxStyle.Exclamation, "")
                oldTimeStr5.Value = TimeString
                Exit Do
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Builds komgehRec from the event and stores it either as a row in the transfer table
    ''' (ELS_ZA_KOMGEH) or as a fixed-length record appended to ZUTRITT_LOGFILE. erDatum must be
    ''' "yyyy-MM-dd HH:mm:ss"; for example, "2024-04-10 10:29:05" gives datum 20240410 and zeit
    ''' 102905. err1 and ErrDesc report failures to Write_KomGeh.
    ''' </summary>
    Private Function Write_KomGeh1(ByVal erDatum As String, ByVal KartenNr As String, ByVal EreignisInfo As String, ByVal LeserNr As String,
                             ByVal ZEBuchung As Integer, ByRef err1 As Integer, ByRef ErrDesc As String, ByVal DoCommit As Boolean) As Boolean

        Dim n As Integer
        Dim LogFile1, rest As Integer
        Dim logFileLen As Integer

        Dim dbStr As String
        Dim DbError As Boolean

        err1 = 0
        ErrDesc = ""

        With komgehRec
            .datum.Value = Mid(erDatum, 1, 4) & Mid(erDatum, 6, 2) & Mid(erDatum, 9, 2)
            .zeit.Value = Mid(erDatum, 12, 2) & Mid(erDatum, 15, 2) & Mid(erDatum, 18, 2)

            ' Card and reader numbers become zero-padded numbers of 6 and 3 digits through
            ' StringToInt and str0.
            .karte.Value = str0(StringToInt(KartenNr, 0, 0, 0), 6)
            .leser.Value = str0(StringToInt(LeserNr, 0, 0, 0), 3)

            ' EreignisInfo arrives enclosed, so Mid(…, 2, n - 2) drops the first and last
            ' character: 'ABC' gives ABC. A text shorter than 2 characters gives a single blank.
            ' For the file, the text is converted with WinToOem.
            n = Len(EreignisInfo)
            If n < 2 Then
                .nameA.Value = " "
            Else
                If ELS_ZA_KOMGEH Then
                    .nameA.Value = Trim(Mid(EreignisInfo, 2, n - 2))
                Else
                    .nameA.Value = WinToOem(Trim(Mid(EreignisInfo, 2, n - 2)))
                End If
            End If

            ' The booking code maps to a two-letter action: -1 "++", 1 "KO", 2 "GE", 3 "KG", 4
            ' "DG". Any other value fails before anything is written.
            Select Case ZEBuchung
                Case -1
                    .aktion.Value = "++"
                Case 1
                    .aktion.Value = "KO"
                Case 2
                    .aktion.Value = "GE"
                Case 3
                    .aktion.Value = "KG"
                Case 4
                    .aktion.Value = "DG"
                Case Else
                    err1 = &H2710       ' =10000 (dez)
                    ErrDesc = using1I("<Invalid value: ZEBuchung = #>", ZEBuchung)
                    Exit Function
            End Select
        End With

        On Error GoTo err_write_komgeh
        ' From here any runtime error lands in err_write_komgeh, which returns False with the
        ' error number and text.
        If ELS_ZA_KOMGEH Then
            Dim tmpStr, tmpStr2 As String

            ' Without MSSQL the row starts with an explicit null for the first column. All record
            ' fields are then joined into one quoted text value.
            If USE_MSSQL Then
                tmpStr2 = "'"
            Else
                tmpStr2 = "null,'"
            End If
            tmpStr = tmpStr2 & komgehRec.datum.Value
            tmpStr = tmpStr & komgehRec.zeit.Value
            tmpStr = tmpStr & komgehRec.karte.Value
            tmpStr = tmpStr & komgehRec.leser.Value
            tmpStr = tmpStr & komgehRec.aktion.Value
            tmpStr = tmpStr & RTrim(komgehRec.nameA.Value)
            tmpStr = tmpStr & "'"

            dbStr = "insert into quadalin.ZE_TransferDaten values (" & tmpStr & ")"
            If Not SQL_ExecInsertStatement("ZE_TransferDaten", "", "", dbStr, 0, DbError, "", -1, DoCommit) Then
                ErrDesc = "<insert into ZE_TransferDaten not done>"
                Exit Function
            End If
        Else

            ' The record text comes from the shared komgehRec just filled, so its length defines
            ' the record size.
            Dim rec As String = KomGehRecord()
            logFileLen = Len(rec)

            LogFile1 = FreeFile()

            FileOpen(LogFile1, ZUTRITT_LOGFILE, OpenMode.Random, OpenAccess.Write, OpenShare.Shared, logFileLen)

            '--- Ermittelt die Position des Datensatzes
            rest = CInt(LOF(LogFile1) \ logFileLen + 1)
            ' Appends after the last whole record; for example, a 128-byte file with 64-character
            ' records gets the new record at position 3.
            FilePut(LogFile1, rec, rest, True)

            FileClose(LogFile1)
        End If

        Write_KomGeh1 = True

err_write_komgeh2:
        Exit Function

err_write_komgeh:
        err1 = Err.Number
        ErrDesc = Err.Description
        Resume err_write_komgeh2

    End Function

    ''' <summary>
    ''' komgehRec as one record of ZUTRITT.LOG (64 characters): VB's file I/O takes no structure
    ''' with FixedLengthString fields ("File I/O of a structure with field 'datum' ... is not valid").
    ''' </summary>
    Private Function KomGehRecord() As String
        ' Field order of the record: tserv, datum, zeit, karte, nameA, leser and aktion, separated
        ' by sep0..sep5 and ending with CrLf. AppendLogZutritt takes its record length from this
        ' text.
        With komgehRec
            Return .tserv & .sep0 & .datum.Value & .sep1 & .zeit.Value & .sep2 & .karte.Value & .sep3 & .nameA.Value & .sep4 & .leser.Value & .sep5 & .aktion.Value & .CrLf.Value
        End With
    End Function

    ''' <summary>
    ''' Finds or creates the info row for the combination of StammNr, card text, info text and
    ''' client number, and returns its number in ErInfoNr ("0" for no info). Write_History passes
    ''' StammName in the KartenNr argument. The row's EreignisDatum then moves to erDatum when that
    ''' is newer, or when the stored date lies in the future. Finally the info is linked to the
    ''' device through MANDANT1.Insert_EreignisInfoDevice, whose result is returned.
    ''' </summary>
    Private Function Write_EreignisInfo(ByVal EreignisNr As Integer, ByVal StammNr As Integer, _
                                        ByVal DeviceNr As Integer, ByVal KartenNr As String, _
                                        ByVal EreignisInfo As String, ByVal erDatum As String, ByRef ErInfoNr As String, ByVal MandantNr As Integer) As Boolean
        Dim FldVal, TblNam, CndStr, CmdStr, EvIn, Vals, KartenStr As String
        Dim AllFields As String
        Dim DbError, InfoFound As Boolean

        TblNam = "quadalin.Ereignis_Infos"

        ' "null" is the literal SQL text used for a missing info. It maps to number 0 and client
        ' 0.
        If EreignisInfo = "null" Then
            ErInfoNr = "0"
            MandantNr = 0
        Else
            '-------------------------------------------------------------
            ' Make sure, text size is max. 80-1 bytes long
            '-------------------------------------------------------------
            If Len(EreignisInfo) > 82 Then
                ' Info longer than 82 characters, counting its enclosing characters, is cut: Mid
                ' from position 2 drops the opening one, StringMaxChars keeps 80, and AddHk
                ' encloses the result again.
                EvIn = AddHk(StringMaxChars(Mid(EreignisInfo, 2), 80))
            Else
                EvIn = EreignisInfo
            End If

            ' The "null" card text becomes an empty literal, so the lookup condition and the
            ' insert stay valid SQL.
            If KartenNr = "null" Then
                KartenStr = "''"
            Else
                KartenStr = AddHk(KartenNr)
            End If

            FldVal = "EreignisInfoNr"
            CndStr = "where StammNr=" & StammNr & " and KartenNr=" & KartenStr & " and EreignisInfo=" & EvIn
            CndStr = CndStr & " and MandantNr=" & MandantNr

            ErInfoNr = Get_Field(TblNam, FldVal, CndStr, DbError, False)
            If DbError Then
                ErInfoNr = "0"
                Exit Function
            End If

            ' With no row found, one is inserted (on MSSQL without the key column, elsewhere with
            ' null for it) and read back by the same condition to obtain the new number.
            If ErInfoNr = "" Then
                If USE_MSSQL Then
                    AllFields = Convert_DateTime(erDatum) & "," & StammNr & ","
                Else
                    AllFields = "null," & Convert_DateTime(erDatum) & "," & StammNr & ","
                End If

                AllFields = AllFields & KartenStr & "," & EvIn & "," & MandantNr

                Vals = using2S("insert into # values(#)", TblNam, AllFields)
                If Not SQL_ExecInsertStatement(TBL_EREIGNISINFO, "", "", Vals, -196, InfoFound, "", -1, False) Then
                    Exit Function
                End If

                ErInfoNr = Get_Field(TblNam, FldVal, CndStr, DbError, False)
                ' A missing number after the insert ends with False and ErInfoNr "0".
                If DbError Or (ErInfoNr = "") Then
                    ErInfoNr = "0"
                    Exit Function
                End If
            End If
        End If

        AllFields = "EreignisDatum=" & Convert_DateTime(erDatum) & ",MandantNr=" & MandantNr

        CmdStr = using2S("update # set # ", TblNam, AllFields)

        CmdStr = CmdStr & "where EreignisInfoNr=" & ErInfoNr
        ' The date only moves forward, or is corrected when it lies after now(*). For the shared
        ' entry 0, a null date is filled in as well.
        CmdStr = CmdStr & " and (EreignisDatum < " & Convert_DateTime(erDatum)
        CmdStr = CmdStr & " or EreignisDatum > now(*)"
        If ErInfoNr = "0" Then
            CmdStr = CmdStr & " or EreignisDatum is null)"
        Else
            CmdStr = CmdStr & ")"
        End If

        If Not SQL_ExecUpdateStatement(TBL_EREIGNISINFO, "", "", CmdStr, 100, InfoFound, "", -1, False) Then Exit Function

        ' Runs for real infos and for entry 0 alike, so every event device gets its info link.
        Write_EreignisInfo = MANDANT1.Insert_EreignisInfoDevice(valI(ErInfoNr), DeviceNr, False)

    End Function

    ''' <summary>
    ''' Tells whether a yyyymmdd date lies between the first day of the month eleven months back and
    ''' today. The window is recomputed only when DateString changes; for example, on 03-15-2024 it
    ''' runs from 20230401 to 20240315. With EventDeleteDone the lower bound is raised to the
    ''' configured date D1 when that is later. ClearLastDate forgets the cached day and returns
    ''' False, so the next call recomputes and rereads D1.
    ''' </summary>
    Public Function CheckIfEventInDateRange(ByVal EventDate As Integer, ByVal ClearLastDate As Boolean) As Boolean
        Static xDateX As String
        Dim tmp As String
        Dim xDate, actualMonth, actualYear, actualday, i, validdate As Integer
        Dim DbError As Boolean

        If ClearLastDate Then
            xDateX = ""
            Exit Function
        End If

        tmp = DateString
        If tmp <> xDateX Then
            actualYear = valI(Mid(tmp, 7, 4))
            actualMonth = valI(Mid(tmp, 1, 2))
            actualday = valI(Mid(tmp, 4, 2))
            xActualDate = valI(CStr(actualYear) & str0(actualMonth, 2) & str0(actualday, 2))
            ' Eleven month steps back with a year wrap: March 2024 passes 2, 1, 12 (2023) and ends
            ' at April 2023.
            For i = 1 To 11
                actualMonth = actualMonth - 1
                If actualMonth = 0 Then
                    actualMonth = 12
                    actualYear = actualYear - 1
                End If
            Next
            xDateX = tmp
            tmp = CStr(actualYear) & str0(actualMonth, 2) & "01"       ' 11 Monate vor akt. Jahr+Monat, Tag 1
            validdate = valI(tmp)

            If EventDeleteDone Then
                tmp = Read_VarConfig("D1", DbError)
                ' D1 is read as "yyyy-MM-dd…" and reduced to yyyymmdd for the comparison with
                ' validdate.
                xDate = valI(Mid(tmp, 1, 4) & Mid(tmp, 6, 2) & Mid(tmp, 9, 2))
                xValidDate = MaxI(validdate, xDate) ' spez. Datum
            Else
                xValidDate = validdate
            End If
        End If

        CheckIfEventInDateRange = ((EventDate >= xValidDate) And (EventDate <= xActualDate))

    End Function


    ''' <summary>
    ''' Year-fitting variant returning the year instead of updating the references. An invalid or
    ''' future date falls back to the year taken from the first four digits of DbTime, and erDatumX
    ''' is set to DbTime. A record of eight 255 bytes returns 0. When erDatumX is 0 on entry, the
    ''' current time is used as the limit.
    ''' </summary>
    Private Function Find_HistoryYear_XXX(ByVal er As String, ByVal aTag As Integer, ByVal aMonat As Integer, ByVal aJahr As Integer, ByRef erDatumX As Double) As Integer
        Dim i_tmp, min, std, tag, mon, jahr As Integer
        Dim CheckDate, ChkTime, BinEventFound As Boolean
        Dim erByte(8) As Byte
        Dim erDatum As String
        Dim DbTime As Double

        If erDatumX = 0 Then
            DbTime = DATE_CHK.DateTimeDbToDouble(DATE_CHK.DateTimeToDB)
            erDatumX = DbTime
        Else
            DbTime = erDatumX
        End If

        BinEventFound = True
        For i_tmp = 1 To 8
            erByte(i_tmp) = CByte(Asc(Mid(er, i_tmp, 1)))
            If BinEventFound Then BinEventFound = (erByte(i_tmp) = 255)
        Next
        If BinEventFound Then
            '=======================================
            ' NO Event Data, just empty RecList found
            '=======================================
            ' Müssen jetzt kein Datum abchecken
            '=======================================
        Else
            ' Same bit layout as Find_HistoryYear. Unlike that function, invalid parts only set
            ' CheckDate or ChkTime and decoding continues.
            tag = (erByte(2) And &HF8) \ 8

            If tag < 1 Or tag > 31 Then CheckDate = True

            mon = erByte(4) \ 16
            ' jetzt Stunden Überlauf auf Monat eliminieren (0-31 / 0-23)
            erByte(4) = CByte(erByte(4) And &HF)

            If mon < 1 Or mon > 12 Then CheckDate = True

            jahr = aJahr
            If mon > aMonat Then
                jahr = jahr - 1
            ElseIf mon = aMonat Then
                If tag > aTag Then jahr = jahr - 1
            End If

            Select Case tag
                Case 29
                    If mon = 2 Then
                        CheckDate = (DATE_CHK.IsSchaltjahr(jahr) = False)
                    End If
                Case 30
                    If mon = 2 Then CheckDate = True
                Case 31
                    Select Case mon
                        Case 2, 4, 6, 9, 11
                            CheckDate = True
                    End Select
            End Select

            std = ((erByte(2) And &H7) * 4) + ((erByte(3) And &HC0) \ 64)
            If std > 23 Then
                ChkTime = True
            Else
                min = erByte(3) And &H3F
            End If
            If min > 59 Then ChkTime = True

            erDatum = CStr(jahr) & "-" & str0(mon, 2) & "-" & str0(tag, 2) & " " & str0(std, 2) & ":" & str0(min, 2) & ":00"
            erDatumX = DATE_CHK.DateTimeDbToDouble(erDatum)
            If erDatumX > DbTime Or CheckDate Or ChkTime Then
                jahr = CShort(Mid(CStr(DbTime), 1, 4))
                erDatumX = DbTime       ' Event-Daten liegen in der Zukunft oder sind ungültig, setze Datum auf jetzt
            End If
            Find_HistoryYear_XXX = jahr

        End If

    End Function

    ''' <summary>
    ''' Decodes day, month, hour and minute of an 8-byte record that has no year, and fits the year
    ''' against the reference in erTagX/erMonatX/erJahrX. A later month, or the same month with a
    ''' later day, means the previous year. On success the references become this record's date and
    ''' erDatumX holds it as a double, ready as the upper limit for the next older record. Empty,
    ''' impossible or future dates return False and set erDatumX to the limit DbTime.
    ''' </summary>
    Private Function Find_HistoryYear(ByVal er As String, ByRef erTagX As Integer, ByRef erMonatX As Integer, _
                                      ByRef erJahrX As Integer, ByRef erDatumX As Double) As Boolean
        Dim tag, mon, jahr, i_tmp As Integer
        Dim CheckDate, ChkTime, BinEventFound As Boolean
        Dim erByte(8) As Byte
        Dim erDatum As String
        Dim DbTime As Double

        Dim std, min As Integer

        ' An erDatumX of 0 means "no limit yet", so the current time becomes the limit.
        If erDatumX = 0 Then
            DbTime = DATE_CHK.DateTimeDbToDouble(DATE_CHK.DateTimeToDB)
            erDatumX = DbTime
        Else
            DbTime = erDatumX
        End If

        ' A record of eight 255 bytes is an unused slot and returns False.
        BinEventFound = True
        For i_tmp = 1 To 8
            erByte(i_tmp) = CByte(Asc(Mid(er, i_tmp, 1)))
            If BinEventFound Then BinEventFound = (erByte(i_tmp) = 255)
        Next

        If BinEventFound Then
            '=======================================
            ' NO Event Data, just empty RecList found
            '=======================================
            erDatumX = DbTime
            Exit Function
        End If

        ' Bit layout: day in the top 5 bits of byte 2; hour in the low 3 bits of byte 2 and the
        ' top 2 bits of byte 3; minute in the low 6 bits of byte 3; month in the high nibble of
        ' byte 4. Example: bytes &H52, &H9E, &H30 give day 10, hour 10, minute 30, month 3.
        tag = (erByte(2) And &HF8) \ 8
        If tag < 1 Or tag > 31 Then
            '-------------------------
            ' Day not inside range - WrongData
            '-------------------------
            erDatumX = DbTime
            Exit Function
        End If

        mon = erByte(4) \ 16
        ' jetzt Stunden Überlauf auf Monat eliminieren (0-31 / 0-23)
        erByte(4) = CByte(erByte(4) And &HF)

        If mon < 1 Or mon > 12 Then
            '-------------------------
            ' Month not inside range - WrongData
            '-------------------------
            erDatumX = DbTime
            Exit Function
        End If

        jahr = erJahrX
        ' Example: with the reference at 5 February 2024, a record from 10 March gets 2023, and
        ' one from 5 February keeps 2024, because an equal day counts as the same year.
        If mon > erMonatX Then
            jahr = jahr - 1
        ElseIf mon = erMonatX Then
            If tag > erTagX Then jahr = jahr - 1
        End If

        ' 29 February is tested against the fitted year, so the year has to be fitted before this
        ' check.
        Select Case tag
            Case 29
                If mon = 2 Then
                    CheckDate = (DATE_CHK.IsSchaltjahr(jahr) = False)
                End If
            Case 30
                If mon = 2 Then CheckDate = True
            Case 31
                Select Case mon
                    Case 2, 4, 6, 9, 11
                        CheckDate = True
                End Select
        End Select

        If CheckDate Then
            '-------------------------
            ' Wrong Datum (z.B. 30.febr) - WrongData
            '-------------------------
            erDatumX = DbTime
            Exit Function
        End If

        std = ((erByte(2) And &H7) * 4) + ((erByte(3) And &HC0) \ 64)
        If std > 23 Then
            ChkTime = True
        Else
            min = erByte(3) And &H3F
            If min > 59 Then ChkTime = True
        End If

        If ChkTime Then
            '-------------------------
            ' Wrong Time (Stunde oder Minute) - WrongData
            '-------------------------
            erDatumX = DbTime
            Exit Function
        End If

        ' The decoded date must not be newer than the limit; a record after its successor is
        ' treated as wrong data.
        erDatum = CStr(jahr) & "-" & str0(mon, 2) & "-" & str0(tag, 2) & " " & str0(std, 2) & ":" & str0(min, 2) & ":00"
        erDatumX = DATE_CHK.DateTimeDbToDouble(erDatum)
        If erDatumX > DbTime OrElse CheckDate OrElse ChkTime Then
            '-------------------------
            ' Datum liegt in der Zukunft - WrongData
            '-------------------------
            erDatumX = DbTime
        Else
            erTagX = tag
            erMonatX = mon
            erJahrX = jahr
            Find_HistoryYear = True
        End If

    End Function

    ''' <summary>
    ''' For devices 3E and 3F in the intelligent mode, appends the device serial and the decoded
    ''' validity date as one entry to ValidToData. For example, serial 00001234 with 10.04.2024
    ''' 10:29:05 adds "000012342024-04-10 10:29:05". HandleValidToData2 consumes the entry when the
    ''' matching access event of that device arrives.
    ''' </summary>
    Private Sub HandleValidToData1(ByVal DeviceTyp2 As String, ByVal DeviceSNr8 As String, ByVal vtTag As Integer, ByVal vtMonat As Integer, ByVal vtJahr As Integer, _
                                  ByVal vtStunde As Integer, ByVal vtMinute As Integer, ByVal vtSekunde As Integer)

        If Not PRO_TRSMODE_INTELLIGENT Then Exit Sub

        Dim vtStr As String

        Select Case DeviceTyp2
            Case "3E", "3F"
                '-----------------------------
                ' Sichern der maximal gültigen Event-Datumswerte 
                ' während der TransportEvents
                '-----------------------------
                vtStr = str0(vtJahr, 4) & "-" & str0(vtMonat, 2) & "-" & str0(vtTag, 2) & " "
                vtStr = vtStr & str0(vtStunde, 2) & ":" & str0(vtMinute, 2) & ":" & str0(vtSekunde, 2)
                ' Several pending dates, possibly from several devices, are kept side by side,
                ' joined by underscores.
                If ValidToData = "" Then
                    ValidToData = DeviceSNr8 & vtStr
                Else
                    ValidToData = ValidToData & "_" & DeviceSNr8 & vtStr
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Consumes ValidToData for one device. Every entry whose first 8 characters equal DeviceSNr8
    ''' is removed. If the last such entry has a 19-character date, that date goes to the person's
    ''' ST_T2, with erDatum in ST_T1. The update applies only when ST_T2 is null or older, so a
    ''' later validity date is never lowered. Entries of other devices are rejoined for their own
    ''' events. DbError is set on a failed update.
    ''' </summary>
    Private Sub HandleValidToData2(ByVal DeviceTyp2 As String, ByVal DeviceSNr8 As String, ByVal StammNr As Integer, ByVal erDatum As String, _
                                  ByRef DbError As Boolean, ByVal DoCommit As Boolean)

        If Not PRO_TRSMODE_INTELLIGENT Then Exit Sub

        Dim i As Integer
        Dim evAr() As String

        Select Case DeviceTyp2
            Case "3E", "3F"
                If ValidToData = "" Then Exit Sub

                '-----------------------------
                ' UPDATE der ENTFERNTEN TRANSPONDER
                '-----------------------------
                evAr = Split(ValidToData, "_")
                ' When several entries match, TrOUT keeps the last one, which is the most recently
                ' added.
                Dim TrOUT As String = ""
                For i = 0 To UBound(evAr)
                    If Left(evAr(i), 8) = DeviceSNr8 Then
                        TrOUT = Mid(evAr(i), 9)
                        evAr(i) = ""
                    End If
                Next

                If TrOUT <> "" AndAlso Len(TrOUT) = 19 Then
                    Dim Found As Boolean
                    Dim field1, field2 As String

                    field1 = Convert_DateTime(erDatum)
                    field2 = Convert_DateTime(TrOUT)

                    Dim UpdstmtString = using1S("update # set ", "quadalin.Stamms")
                    UpdstmtString = UpdstmtString & using2S("ST_T1=#, ST_T2=# ", field1, field2)
                    UpdstmtString = UpdstmtString & using2S("where StammNr=# and ((ST_T2 is null) or (ST_T2 < #))", CStr(StammNr), field2)
                    If Not SQL_ExecUpdateStatement("", "", "", UpdstmtString, 100, Found, "", -1, DoCommit) Then
                        DbError = True
                    End If
                End If

                ' Rebuilds ValidToData from the entries that were not cleared, keeping their
                ' order.
                ValidToData = ""
                For i = 0 To UBound(evAr)
                    If evAr(i) <> "" Then
                        If ValidToData = "" Then
                            ValidToData = evAr(i)
                        Else
                            ValidToData = ValidToData & "_" & evAr(i)
                        End If
                    End If
                Next
        End Select

    End Sub

    ''' <summary>
    ''' Unpacks the 4-byte date format starting at buffer(idx): 5 bits day, 4 bits month, 6 bits
    ''' year after 2000, 5 bits hour, 6 bits minute and 6 bits second. Example: &amp;H52, &amp;H30,
    ''' &amp;HA7, &amp;H45 give day 10, month 4, year 2024, hour 10, minute 29, second 5.
    ''' </summary>
    Private Sub Convert_OEM_ACM_PRO_DateTime(ByVal buffer() As Byte, ByVal idx As Integer, _
                                          ByRef xtag As Integer, ByRef xmonat As Integer, ByRef xjahr As Integer, _
                                          ByRef xstunde As Integer, ByRef xminute As Integer, ByRef xsekunde As Integer)

        xtag = (buffer(idx) And &HF8) \ 8
        xmonat = ((buffer(idx) And &H7) * 2) + ((buffer(idx + 1) And &H80) \ 128)
        xjahr = ((buffer(idx + 1) And &H7E) \ 2) + 2000

        xstunde = (buffer(idx + 1) And &H1) * 16 + (buffer(idx + 2) And &HF0) \ 16
        xminute = ((buffer(idx + 2) And &HF) * 4) + ((buffer(idx + 3) And &HC0) \ 64)
        xsekunde = buffer(idx + 3) And &H3F

    End Sub

    ''' <summary>
    ''' Decodes one raw event record of device xdev1 and, unless it is empty, filtered or already
    ''' stored, writes it to the event table together with its info entry and follow-up changes.
    ''' Steps: choose the layout from the device type, detect empty records, decode and validate
    ''' date and time, and map the device code to the shared numbering with a category from xLogNr.
    ''' Then resolve transponder and person, build a unique key, insert, and update stays, device
    ''' rights, blacklist and validity dates. Returns True also for skipped records;
    ''' InsertHistoryDone is True only for a written event.
    ''' </summary>
    Public Function Write_History(ByRef xdev1 As DeviceType, ByRef xlog As EreigLogDataType, ByVal er As String, ByVal erJahr As Integer,
                                  ByVal aTag As Integer, ByVal aMonat As Integer, ByVal aJahr As Integer, ByRef InsertHistoryDone As Boolean,
                                  ByRef EventNotInDateRange As Boolean, ByRef IsEmptyEvent As Boolean, ByVal DoCommit As Boolean,
                                  Optional ByVal IsBlockInsert As Boolean = False) _
                                  As Boolean

        Dim erByte(10) As Byte
        Dim EmptyChk As Boolean
        Dim wrongDate, wrongTime As Boolean
        Dim evDate, actDate As Double
        Dim Err10 As Boolean
        Dim BlacklistedDeInit As Boolean
        Dim DelFound As Boolean
        Dim DeviceNr As Integer
        Dim RelaisOn As Boolean
        Dim DevOut_DelAll, DevOut_Del, DevOut_Ins As Boolean
        Dim WriteEvent As Boolean
        Dim ValidToDevice As Boolean
        Dim ZE_DatensatzOK As Boolean
        Dim erDatum As String
        Dim erEreignis As Integer
        Dim erTag, erMonat, erStunde, erMinute, erSekunde As Integer
        Dim StammOutOfDate As Boolean
        Dim InsFound, InsRight, InsChanged As Boolean
        Dim newOeme, bdeI, panicmode, panicHdlg, sbDevice, acmDevice, zmDevice As Boolean
        Dim PtgVal, Stamm_Mndt, StammNr As Integer
        Dim StammZE_OK As Boolean
        Dim vtTag, vtMonat, vtJahr, vtStunde, vtMinute, vtSekunde As Integer
        Dim EreignisNr_tmp As Integer
        Dim erST, erMI, erSE, erTA2, erMO2, erJA2 As String
        Dim i, IOpair, IOhilo As Integer
        Dim LeaderNr As Integer
        Dim xLogNr_value As Integer
        Dim ZEBucNr As Integer
        Dim ZEBucDesc As String
        Dim StammGueltig As Boolean
        Dim PtgNr, TNummer, tmp10bytes, tTypSNr, CardTypNr, Fields As String
        Dim EventLeMaxDate As Boolean
        Dim EventInstance As Integer
        Dim CmdStr, TBLNAM, AllFields, KartenNr As String
        Dim myKomGeh As Integer
        Dim EreignisText As String
        Dim Resp As String

        Dim xdev As New DeviceType
        xdev.Initialize()
        Dim StammName As String = ""
        Dim StTyp As String = ""
        Dim ErInfoNr As String = ""

        ' All out-parameters are reset first, so a caller that reuses them across records sees
        ' only this record's outcome.
        InsertHistoryDone = False
        EventNotInDateRange = False
        IsEmptyEvent = False
        WriteEvent = True
        EmptyChk = True
        EreignisText = "null"

        xdev = xdev1

        ' The device type selects the record layout. Types 20 to 22 set both zmDevice and
        ' acmDevice, and types not listed here use the older 8-byte layout.
        Select Case xdev.DeviceTyp.Value
            Case "14"   'LetsTime / LetsTime Net
                newOeme = True
            Case "15"   'BDE MCS/O
                bdeI = True
            Case "16"   'SAZ GT 40K
                panicmode = True
            Case "18"   'Panic Handling
                panicHdlg = True
            Case "20", "21", "22"
                zmDevice = True
                acmDevice = True
            Case "32", "34", "36", "3C", "3E", "3F"
                sbDevice = True
            Case "40", "41", "42", "49", "4B", "4D", "4F"
                acmDevice = True
        End Select

        ' Older layout: byte 1 is the event code, and date and time are packed as in
        ' Find_HistoryYear, without a year.
        If Not (newOeme Or bdeI Or panicmode Or panicHdlg Or sbDevice Or acmDevice) Then
            '-------------------------------------------
            ' Ältere Geräte mit 8-Byte-Events
            '-------------------------------------------
            EventLeMaxDate = False
            For i = 1 To 8
                erByte(i) = CByte(Asc(Mid(er, i, 1)))
            Next
            erEreignis = erByte(1)
            ' An event code of 255 marks an unused slot; it is logged as 255 and nothing is
            ' written.
            EmptyChk = (erEreignis = 255)
            If EmptyChk Then
                xlog.EreigNr = 255
                IsEmptyEvent = True
                Write_History = True
                GoTo Write_Hist
            End If
            If erByte(1) = 254 Then
                If IsBlockInsert AndAlso erByte(2) = 254 Then
                    '-------------------------------------------------------------
                    ' Beim Transfer via PDA kann ein Leer-Record entstehen;
                    ' dieser wird im Event-Log vermerkt
                    '-------------------------------------------------------------
                    xlog.EreigNr = 254
                    IsEmptyEvent = True
                    Write_History = True
                    GoTo Write_Hist
                End If
            End If

            erTag = (erByte(2) And &HF8) \ 8
            erMonat = erByte(4) \ 16
            ' jetzt Stunden Überlauf auf Monat eliminieren (0-31 / 0-23)
            erByte(4) = CByte(erByte(4) And &HF)

            ' erJahr comes from Insert_EventBlock's year walk, or is 0 and becomes today's year.
            ' Only a year equal to today's is moved back when the day lies after today; a year
            ' from the walk for an older record is kept.
            If erJahr = 0 Then erJahr = aJahr
            If erJahr = aJahr Then
                If erMonat > aMonat Then
                    erJahr = erJahr - 1
                ElseIf erMonat = aMonat AndAlso erTag > aTag Then
                    erJahr = erJahr - 1
                End If
            End If

            ' The hour uses byte 2 before any masking; the month nibble of byte 4 was already
            ' removed above. Seconds are not stored in this layout.
            erStunde = ((erByte(2) And &H7) * 4) + ((erByte(3) And &HC0) \ 64)
            erMinute = erByte(3) And &H3F
            erSekunde = 0

        ElseIf panicmode Then
            ' Panic-mode layout: event code in byte 3, a number in bytes 1-2, date packed in bytes
            ' 4-5, and time in bytes 6-8 converted with bcdB. Eight 255 bytes, or zero bytes 4-8,
            ' count as empty.
            EventLeMaxDate = IsBlockInsert
            For i = 1 To 8
                erByte(i) = CByte(Asc(Mid(er, i, 1)))
                If EmptyChk Then EmptyChk = (erByte(i) = 255)
            Next
            erEreignis = erByte(3)
            If Not EmptyChk Then
                EmptyChk = (erByte(4) = 0 And erByte(5) = 0 And erByte(6) = 0 And erByte(7) = 0 And erByte(8) = 0)
            End If
            If EmptyChk Then
                xlog.EreigNr = 255
                IsEmptyEvent = True
                Write_History = True
                GoTo Write_Hist
            End If

            ' Year = byte 5 \ 2 + 2000; month = low bit of byte 5 times 8 plus the top 3 bits of
            ' byte 4; day = low 5 bits of byte 4. Example: byte 4 = &H6A and byte 5 = &H30 give
            ' day 10, month 3, year 2024.
            erJahr = erByte(5) \ 2
            erJahr = erJahr + 2000
            erMonat = (erByte(5) And 1) * 8 + erByte(4) \ 32
            erTag = erByte(4) And 31
            erStunde = bcdB(erByte(6))
            erMinute = bcdB(erByte(7))
            erSekunde = bcdB(erByte(8))

        ElseIf panicHdlg Then
            ' One field per byte: event, day, month, year as byte 4 * 100 + byte 5 (20 and 24 give
            ' 2024), hour and minute. Bytes 8-10 hold the number used as transponder below.
            EventLeMaxDate = False
            For i = 1 To 10
                erByte(i) = CByte(Asc(Mid(er, i, 1)))
            Next
            erEreignis = erByte(1)
            erTag = erByte(2)
            erMonat = erByte(3)
            erJahr = erByte(4) * 100 + erByte(5)
            erStunde = erByte(6)
            erMinute = erByte(7)
            erSekunde = 0

        ElseIf acmDevice Then
            ' Event code in byte 1 and the packed date from byte 2 through
            ' Convert_OEM_ACM_PRO_DateTime. No empty-record check is made for this layout.
            EventLeMaxDate = IsBlockInsert
            For i = 1 To 10
                erByte(i) = CByte(Asc(Mid(er, i, 1)))
            Next
            erEreignis = erByte(1)
            Convert_OEM_ACM_PRO_DateTime(erByte, 2, erTag, erMonat, erJahr, erStunde, erMinute, erSekunde)

        Else
            ' Remaining 10-byte layouts: an event code of 255, or zero date bytes 2-5, counts as
            ' empty.
            EventLeMaxDate = IsBlockInsert
            For i = 1 To 10
                erByte(i) = CByte(Asc(Mid(er, i, 1)))
                If EmptyChk Then EmptyChk = (erByte(i) = 255)
            Next
            erEreignis = erByte(1)
            EmptyChk = (erEreignis = 255)
            If Not EmptyChk Then
                EmptyChk = (erByte(2) = 0 And erByte(3) = 0 And erByte(4) = 0 And erByte(5) = 0)
            End If
            If EmptyChk Then
                xlog.EreigNr = 255
                IsEmptyEvent = True
                Write_History = True
                GoTo Write_Hist
            End If
            Convert_OEM_ACM_PRO_DateTime(erByte, 2, erTag, erMonat, erJahr, erStunde, erMinute, erSekunde)
        End If

        ' Validation runs in order: day, month, day of month, time. Each later test runs only
        ' while no earlier one has failed.
        If erTag < 1 Or erTag > 31 Then
            '-------------------------
            ' Day not inside range - WrongData
            '-------------------------
            wrongDate = True
        End If

        If Not wrongDate AndAlso (erMonat < 1 Or erMonat > 12) Then
            '-------------------------
            ' Month not inside range - WrongData
            '-------------------------
            wrongDate = True
        End If

        If Not wrongDate Then
            Select Case erTag
                Case 29
                    If erMonat = 2 Then wrongDate = (DATE_CHK.IsSchaltjahr(erJahr) = False)

                Case 30
                    If erMonat = 2 Then wrongDate = True

                Case 31
                    Select Case erMonat
                        Case 2, 4, 6, 9, 11
                            wrongDate = True
                    End Select
            End Select
        End If

        If Not wrongDate AndAlso (erStunde > 23 Or erMinute > 59 Or erSekunde > 59) Then
            wrongTime = True
        End If

        ' xlog keeps the decoded values even when they are invalid, so the event log shows what
        ' the device sent.
        xlog.erTag = erTag
        xlog.erMonat = erMonat
        xlog.erJahr = erJahr
        xlog.erStunde = erStunde
        xlog.erMinute = erMinute
        xlog.erSekunde = erSekunde

        ' An invalid date or time is replaced by 1 January of aJahr - 1 at 00:00:00. When aJahr is
        ' the current year, that date always lies before CheckIfEventInDateRange's window (on
        ' 03-15-2024 the window starts at 20230401 and this date is 20230101), so the event counts
        ' as not in range and is not inserted.
        If wrongDate Or wrongTime Then
            '-------------------------
            ' Wrong Datum (z.B. 30.febr) or Time (Stunde oder Minute) - WrongData
            '-------------------------
            If DO_DEBUGMODE Then
                Resp = CStr(erTag) & "." & CStr(erMonat) & "." & CStr(erJahr) & " "
                Resp = Resp & CStr(erStunde) & ":" & CStr(erMinute) & ":" & CStr(erSekunde)
                MsgBoxDbg(using1S("Date/Time Overflow in Write_History(#)", Resp), MsgBoxStyle.Exclamation, "")
            End If

            erTag = 1
            erMonat = 1
            erJahr = aJahr - 1
            erStunde = 0
            erMinute = 0
            erSekunde = 0
        End If

        erTA2 = str0(erTag, 2)
        erMO2 = str0(erMonat, 2)
        erJA2 = CStr(erJahr)

        erST = str0(erStunde, 2)
        erMI = str0(erMinute, 2)
        erSE = str0(erSekunde, 2)

        ' erDatum is built as "yyyy-MM-dd HH:mm:ss", the form that Convert_DateTime, Write_KomGeh1
        ' and the unique key below slice by position.
        erDatum = erJA2 & "-" & erMO2 & "-" & erTA2 & " " & erST & ":" & erMI & ":" & erSE

        DeviceNr = xdev.DeviceNr

        ' Get_DeviceInfo fills reader number, description, booking mode and client of the device
        ' valid at erDatum. DeviceNr is saved before the call and restored if the call changed it,
        ' so the event keeps the device it was read from.
        Get_DeviceInfo(erDatum, "'" & xdev.DeviceTyp.Value & "'", "'" & xdev.DeviceSNr.Value & "'",
                       xdev.DeviceNr, xdev.LeserNr, xdev.DeviceDesc, xdev.ZE_Buchung, xdev.DeviceMndt)

        If xdev.DeviceNr <> DeviceNr Then xdev.DeviceNr = DeviceNr

        ' The raw device code feeds the unique key and the "(n)" text of unknown events.
        EreignisNr_tmp = erEreignis                 '-- Original-Ereignis für später
        ' xLogNr is indexed with the raw byte (0..255) before mapping. Mappings that change the
        ' number look up the category again.
        xLogNr_value = xLogNr(erEreignis)

        ' Each device family has its own code table. I/O events become a pair and a level: type 12
        ' code 96 gives |96 - 105| = 9, IOpair 4, IOhilo 0, a description from Get_SPS_IO_Desc for
        ' pair 8, and event 103. CInt(True) is -1, so Abs(CInt(x Mod 2 = 0)) is 1 for even and 0
        ' for odd values.
        Select Case xdev.DeviceTyp.Value
            Case "12"
                Select Case erEreignis
                    Case 96 To 103  '-- internal inputs
                        xLogNr_value = 4
                        erEreignis = System.Math.Abs(erEreignis - 105)
                        IOpair = erEreignis \ 2
                        IOhilo = System.Math.Abs(CInt(erEreignis Mod 2 = 0))
                        EreignisText = SPS1.Get_SPS_IO_Desc(xdev.DeviceTyp.Value, xdev.SPS_ConfigNr, IOpair + 4, IOhilo)
                        erEreignis = 99 + IOpair

                    Case 104 To 111
                        xLogNr_value = 4
                        erEreignis = System.Math.Abs(erEreignis - 113)
                        IOpair = erEreignis \ 2
                        IOhilo = System.Math.Abs(CInt(erEreignis Mod 2 = 0))
                        EreignisText = SPS1.Get_SPS_IO_Desc(xdev.DeviceTyp.Value, xdev.SPS_ConfigNr, IOpair, IOhilo)
                        erEreignis = 95 + IOpair
                End Select

            ' Type 13 renames a few codes. Codes not listed keep their number and the category
            ' read above.
            Case "13"
                Select Case erEreignis
                    Case 110
                        erEreignis = 96
                        xLogNr_value = 4
                        EreignisText = LG(280)
                    Case 111
                        erEreignis = 96
                        xLogNr_value = 4
                        EreignisText = LG(283)
                    Case 185
                        erEreignis = 176
                        xLogNr_value = xLogNr(erEreignis)
                    Case 186
                        erEreignis = 177
                        xLogNr_value = xLogNr(erEreignis)
                    Case 187
                        erEreignis = 183
                        xLogNr_value = xLogNr(erEreignis)
                    Case 188
                        erEreignis = 184
                        xLogNr_value = xLogNr(erEreignis)
                End Select

            Case Else
                ' Inputs 96-103 subtract 94; for example, 96 becomes 2, pair 1, level 1, event
                ' 100, with the description taken for pair 5. Outputs 112-119 subtract 110. Other
                ' listed codes are renamed and take their category from xLogNr; unlisted codes
                ' keep their number and category.
                If newOeme Then
                    Select Case erEreignis
                        Case 96 To 103   '-- internal inputs
                            xLogNr_value = 4
                            erEreignis = erEreignis - 94
                            IOpair = erEreignis \ 2
                            IOhilo = System.Math.Abs(CInt(erEreignis Mod 2 = 0))
                            EreignisText = SPS1.Get_SPS_IO_Desc(xdev.DeviceTyp.Value, xdev.SPS_ConfigNr, IOpair + 4, IOhilo)
                            erEreignis = 99 + IOpair

                        Case 112 To 119    '-- internal outputs
                            xLogNr_value = 4
                            erEreignis = erEreignis - 110
                            IOpair = erEreignis \ 2
                            IOhilo = System.Math.Abs(CInt(erEreignis Mod 2 = 0))
                            EreignisText = SPS1.Get_SPS_IO_Desc(xdev.DeviceTyp.Value, xdev.SPS_ConfigNr, IOpair, IOhilo)
                            erEreignis = 95 + IOpair

                        Case 128, 129
                            erEreignis = 132
                            xLogNr_value = xLogNr(erEreignis)
                        Case 130, 131
                            erEreignis = 133
                            xLogNr_value = xLogNr(erEreignis)
                        Case 144
                            erEreignis = 147
                            xLogNr_value = xLogNr(erEreignis)
                        Case 178
                            erEreignis = 198
                            xLogNr_value = xLogNr(erEreignis)
                        Case 181
                            erEreignis = 201
                            xLogNr_value = xLogNr(erEreignis)
                        Case 182
                            erEreignis = 202
                            xLogNr_value = xLogNr(erEreignis)
                    End Select

                ElseIf bdeI OrElse sbDevice Then
                    ' These codes are coded by range: below 4 internal inputs (event 104), below
                    ' 32 external inputs with their text from Get_AddInputDesc for pair code - 3,
                    ' below 36 internal outputs, and below 100 external outputs (event 105).
                    ' Example: code 33 gives 3, pair 1, level 0 and the description for pair 3. A
                    ' failed external lookup jumps to ErrorExit.
                    If erEreignis < 4 Then                  '-- internal inputs
                        xLogNr_value = 4
                        erEreignis = erEreignis + 2
                        IOpair = erEreignis \ 2
                        IOhilo = System.Math.Abs(CInt(erEreignis Mod 2 = 0))
                        EreignisText = SPS1.Get_SPS_IO_Desc(xdev.DeviceTyp.Value, xdev.SPS_ConfigNr, IOpair, IOhilo)
                        erEreignis = 104
                    ElseIf erEreignis < 32 Then             '-- external inputs
                        xLogNr_value = 4
                        IOpair = erEreignis - 3
                        EreignisText = Get_AddInputDesc(xdev.DeviceNr, IOpair, Err10)
                        If Err10 Then GoTo ErrorExit
                        erEreignis = 104
                    ElseIf erEreignis < 36 Then             '-- internal outputs
                        xLogNr_value = 4
                        erEreignis = erEreignis - 30
                        IOpair = erEreignis \ 2
                        IOhilo = System.Math.Abs(CInt(erEreignis Mod 2 = 0))
                        EreignisText = SPS1.Get_SPS_IO_Desc(xdev.DeviceTyp.Value, xdev.SPS_ConfigNr, IOpair + 2, IOhilo)
                        erEreignis = 105
                    ElseIf erEreignis < 100 Then            '-- external outputs
                        xLogNr_value = 4
                        erEreignis = erEreignis - 34
                        IOpair = erEreignis \ 2
                        IOhilo = System.Math.Abs(CInt(erEreignis Mod 2 = 0))
                        EreignisText = Get_AddOutputDesc(xdev.DeviceNr, IOpair, IOhilo, Err10)
                        If Err10 Then GoTo ErrorExit
                        erEreignis = 105
                    Else
                        ' Codes from 100 up are translated through this table. Any code not in it
                        ' gets -2, which becomes -1 (unknown) below, while listed codes take the
                        ' category of their new number. Code 128 keeps its number.
                        Select Case erEreignis
                            Case 109
                                erEreignis = 218
                                EreignisText = LG(1349)
                            Case 110
                                erEreignis = 218
                                EreignisText = LG(1350)
                            Case 111
                                erEreignis = 219
                                EreignisText = LG(1351)
                            Case 112
                                erEreignis = 219
                                EreignisText = LG(1352)
                            Case 113
                                erEreignis = 220
                            Case 114
                                erEreignis = 221
                            Case 115
                                erEreignis = 15
                            Case 116
                                erEreignis = 164
                            Case 117
                                erEreignis = 176
                                EreignisText = "<" & LG(12) & ">"
                            Case 118
                                erEreignis = 177
                                EreignisText = "<" & LG(12) & ">"
                            Case 119
                                erEreignis = 183
                                EreignisText = "<" & LG(12) & ">"
                            Case 120
                                erEreignis = 184
                                EreignisText = "<" & LG(12) & ">"
                            Case 121
                                erEreignis = 176
                                EreignisText = "<" & LG(119) & ">"
                            Case 122
                                erEreignis = 177
                                EreignisText = "<" & LG(119) & ">"
                            Case 123
                                erEreignis = 163
                            Case 124
                                erEreignis = 82
                            Case 125
                                erEreignis = 80
                            Case 126
                                erEreignis = 83
                            Case 127
                                erEreignis = 162
                            Case 128
                            Case 129
                                erEreignis = 147
                            Case 130
                                erEreignis = 146
                            Case 131
                                erEreignis = 149
                            Case 132
                                erEreignis = 150
                            Case 144
                                erEreignis = 203
                            Case 145
                                erEreignis = 202
                            Case 146
                                erEreignis = 202
                            Case 147, 148
                                erEreignis = 180
                            Case 149
                                erEreignis = 201
                            Case 150
                                erEreignis = 201
                            Case 151, 152
                                erEreignis = 179
                            Case 153, 154   'Block beendet - mit/ohne vorh. Block
                                erEreignis = 178

                            Case 157
                                erEreignis = 27
                                ' Code 157 carries a second packed date from byte 7. It is shown
                                ' in the text and, for types 3E and 3F, kept by HandleValidToData1
                                ' for the next access event of this device.
                                Convert_OEM_ACM_PRO_DateTime(erByte, 7, vtTag, vtMonat, vtJahr, vtStunde, vtMinute, vtSekunde)
                                EreignisText = LG(1170) & " = " & str0(vtTag, 2) & "." & str0(vtMonat, 2) & "." & _
                                               str0(vtJahr, 4) & " " & str0(vtStunde, 2) & ":" & str0(vtMinute, 2)
                                HandleValidToData1(xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, vtTag, vtMonat, vtJahr, vtStunde, vtMinute, vtSekunde)

                            Case 158
                                erEreignis = 27
                                EreignisText = LG(1323) & ".!"

                            Case 160, 161
                                erEreignis = 34

                            Case 168
                                erEreignis = 194
                            Case 169
                                erEreignis = 195

                            Case 176
                                erEreignis = 10
                            Case 177
                                erEreignis = 11
                            Case 178
                                erEreignis = 12
                            Case 184
                                erEreignis = 17
                            Case 185
                                erEreignis = 16
                            Case 186
                                erEreignis = 23

                            Case 192, 193
                                erEreignis = 2
                            Case 194, 195
                                erEreignis = 1
                            Case 196, 197
                                erEreignis = 3

                            Case 205
                                erEreignis = 234
                            Case 206
                                erEreignis = 145

                            Case 208
                                erEreignis = 48
                            Case 209
                                erEreignis = 49

                            Case 210
                                erEreignis = 64
                            Case 211
                                erEreignis = 4
                            Case 212
                                erEreignis = 14

                            Case 213
                                erEreignis = 52

                            Case 224
                                ' Code 224 also requests the blacklist de-initialisation after the
                                ' insert.
                                BlacklistedDeInit = True
                                erEreignis = 166

                            Case 231 'System Alternativ Reader
                                erEreignis = 26
                                EreignisText = LG(1250)

                            Case 232 'System D-Button
                                erEreignis = 26
                                EreignisText = LG(204)

                            Case 233 'System Service
                                erEreignis = 26
                                EreignisText = LG(1442)

                            Case 234 'System Local Supply Off
                                erEreignis = 26
                                EreignisText = LG(1250) & "-2"

                            Case 236 'System Reset after failure
                                erEreignis = 26
                                EreignisText = LG(1444)

                            Case 237 'System Inputerweiterung
                                erEreignis = 24
                                EreignisText = LG(334) & ", " & LG(335) & ", " & LG(1224)

                            Case 238 'Unzulässige Abwesenheitsbuchung
                                erEreignis = 151
                                EreignisText = LG(1101)

                            Case Else
                                xLogNr_value = -2
                        End Select
                        ' The -2 marker avoids looking up xLogNr for a code that was not mapped.
                        If xLogNr_value = -2 Then
                            xLogNr_value = -1
                        Else
                            xLogNr_value = xLogNr(erEreignis)
                        End If
                    End If

                ElseIf panicmode Then
                    ' Panic-mode codes 1-77 map to shared numbers, with the same -2/-1 convention
                    ' for unlisted codes. Codes 38 and 39 show byte 2 in the text.
                    Select Case erEreignis
                        Case 1
                            erEreignis = 128
                        Case 2
                            erEreignis = 147
                        Case 3
                            erEreignis = 146
                        Case 4
                            erEreignis = 81
                        Case 5
                            erEreignis = 83
                        Case 6
                            erEreignis = 176
                        Case 7
                            erEreignis = 177
                        Case 8
                            erEreignis = 183
                        Case 9
                            erEreignis = 184
                        Case 10
                            erEreignis = 180
                        Case 11
                            erEreignis = 179
                        Case 12
                            erEreignis = 178
                        Case 13
                            erEreignis = 34
                        Case 14
                            erEreignis = 148
                        Case 15
                            erEreignis = 203
                        Case 16
                            erEreignis = 162
                        Case 17
                            erEreignis = 176
                            EreignisText = "<" & LG(1232) & ">"
                        Case 18
                            erEreignis = 177
                            EreignisText = "<" & LG(1232) & ">"
                        Case 19
                            erEreignis = 183
                            EreignisText = "<" & LG(1232) & ">"
                        Case 20
                            erEreignis = 184
                            EreignisText = "<" & LG(1232) & ">"
                        Case 21
                            erEreignis = 2
                        Case 22
                            erEreignis = 80
                        Case 23
                            erEreignis = 6
                        Case 24
                            erEreignis = 5
                        Case 32
                            erEreignis = 202
                        Case 33
                            erEreignis = 201
                        Case 34
                            erEreignis = 10
                        Case 35
                            erEreignis = 13
                        Case 36
                            erEreignis = 11
                        Case 37
                            erEreignis = 12
                        Case 38
                            erEreignis = 72
                            EreignisText = LG(539) & ": " & CStr(erByte(2))
                        Case 39
                            erEreignis = 73
                            EreignisText = LG(539) & ": " & CStr(erByte(2))
                        Case 64
                            erEreignis = 50
                        Case 65
                            erEreignis = 51
                        Case 66
                            erEreignis = 48
                        Case 67
                            erEreignis = 64
                        Case 68
                            erEreignis = 65
                        Case 69
                            erEreignis = 16
                        Case 70
                            erEreignis = 66
                        Case 71
                            erEreignis = 17
                        Case 72
                            erEreignis = 1
                        Case 73
                            erEreignis = 67
                        Case 74
                            erEreignis = 68
                        Case 75
                            erEreignis = 69
                        Case 76
                            erEreignis = 70
                        Case 77
                            erEreignis = 71
                        Case Else
                            xLogNr_value = -2
                    End Select
                    If xLogNr_value = -2 Then
                        xLogNr_value = -1
                    Else
                        xLogNr_value = xLogNr(erEreignis)
                    End If

                ElseIf acmDevice Then
                    ' Same -2/-1 convention. On types 20-22 (zmDevice), several codes map to 207
                    ' or 30 instead of 206 or 20. Code 100 shows bytes 7-10 as hex, and code 198
                    ' shows a text built from byte 10.
                    Select Case erEreignis
                        Case 100
                            erEreignis = 22
                            EreignisText = hex0(erByte(7), 2) & hex0(erByte(8), 2) & hex0(erByte(9), 2) & hex0(erByte(10), 2)
                        Case 113
                            erEreignis = 220
                        Case 116
                            erEreignis = 168
                        Case 117
                            erEreignis = 176
                        Case 118
                            erEreignis = 177
                        Case 119
                            erEreignis = 183
                        Case 120
                            erEreignis = 184
                        Case 121
                            erEreignis = 72
                            EreignisText = LG(1284)
                        Case 122
                            erEreignis = 73
                            EreignisText = LG(1284)
                        Case 123
                            erEreignis = 163
                        Case 127
                            erEreignis = 162
                        Case 128
                        Case 129
                            erEreignis = 147
                        Case 130
                            erEreignis = 146
                        Case 131
                            erEreignis = 149
                        Case 133
                            erEreignis = 165
                        Case 137
                            erEreignis = 176
                            EreignisText = "<" & LG(1232) & ">"
                        Case 138
                            erEreignis = 177
                            EreignisText = "<" & LG(1232) & ">"
                        Case 139
                            erEreignis = 183
                            EreignisText = "<" & LG(1232) & ">"
                        Case 140
                            erEreignis = 184
                            EreignisText = "<" & LG(1232) & ">"
                        Case 141
                            erEreignis = 25
                            EreignisText = "<" & LG(249) & ">"
                        Case 142
                            erEreignis = 25
                            EreignisText = "<" & LG(248) & ">"
                        Case 144
                            erEreignis = 203
                        Case 145
                            erEreignis = 202
                        Case 146
                            erEreignis = 202
                        Case 147, 148
                            erEreignis = 180
                        Case 149
                            erEreignis = 201
                        Case 150
                            erEreignis = 201
                        Case 151, 152
                            erEreignis = 179
                        Case 153, 154
                            erEreignis = 178
                        Case 155
                            erEreignis = 205
                        Case 156
                            erEreignis = 204
                        Case 160, 161
                            erEreignis = 34
                        Case 163
                            erEreignis = 174
                        Case 164
                            erEreignis = 175
                        Case 170
                            erEreignis = 210
                        Case 171
                            erEreignis = 211
                        Case 176
                            erEreignis = 10
                        Case 177
                            erEreignis = 11
                        Case 178
                            erEreignis = 12
                        Case 184
                            erEreignis = 17
                        Case 185
                            erEreignis = 16
                        Case 186
                            erEreignis = 23
                        Case 192, 193
                            erEreignis = 2
                        Case 194, 195
                            erEreignis = 1
                        Case 196, 197
                            erEreignis = 3
                        Case 198
                            erEreignis = 206
                            If zmDevice Then erEreignis = 207
                            EreignisText = DEVICE2.RFQualityString(erByte(10))
                        Case 199
                            erEreignis = 206
                            If zmDevice Then erEreignis = 207
                            EreignisText = LG(1464)
                        Case 200
                            erEreignis = 206
                            If zmDevice Then erEreignis = 207
                            EreignisText = LG(1465)
                        Case 201
                            erEreignis = 206
                            If zmDevice Then erEreignis = 207
                            EreignisText = LG(1466)
                        Case 202
                            erEreignis = 28
                        Case 203
                            erEreignis = 29
                        Case 206
                            erEreignis = 145
                        Case 208
                            erEreignis = 48
                        Case 209
                            erEreignis = 49
                        Case 210
                            erEreignis = 64
                        Case 213
                            erEreignis = 52
                        Case 214
                            erEreignis = 83
                        Case 215
                            erEreignis = 80
                        Case 216
                            erEreignis = 80
                            EreignisText = LG(1462)
                        Case 217
                            erEreignis = 211
                        Case 218
                            erEreignis = 210
                            EreignisText = LG(294)
                        Case 219
                            erEreignis = 82
                        Case 220
                            erEreignis = 18
                        Case 221
                            erEreignis = 19
                            EreignisText = using1I(LG(1364), 1)
                        Case 222
                            erEreignis = 19
                            EreignisText = using1I(LG(1364), 2)
                        Case 223
                            erEreignis = 19
                            EreignisText = using1I(LG(1364), 3)
                        Case 224
                            BlacklistedDeInit = True
                            erEreignis = 166
                        Case 225
                            erEreignis = 167
                        Case 226
                            erEreignis = 20
                            If zmDevice Then erEreignis = 30
                            EreignisText = LG(1370)
                        Case 227
                            erEreignis = 20
                            If zmDevice Then erEreignis = 30
                            EreignisText = LG(1365)
                        Case 228
                            erEreignis = 20
                            If zmDevice Then erEreignis = 30
                            EreignisText = LG(1366)
                        Case 229
                            erEreignis = 21
                            EreignisText = LG(1367)
                        Case 230
                            erEreignis = 20
                            If zmDevice Then erEreignis = 30
                            EreignisText = LG(1284)
                        Case 231
                            erEreignis = 20
                            If zmDevice Then erEreignis = 30
                            EreignisText = LG(1250)
                        Case 232
                            erEreignis = 20
                            If zmDevice Then erEreignis = 30
                            EreignisText = LG(204)
                        Case 233
                            erEreignis = 20
                            If zmDevice Then erEreignis = 30
                            EreignisText = LG(1442)
                        Case 234
                            erEreignis = 20
                            If zmDevice Then erEreignis = 30
                            EreignisText = LG(1250) & "-2"
                        Case 235
                            erEreignis = 68
                        Case 236
                            erEreignis = 20
                            If zmDevice Then erEreignis = 30
                            EreignisText = LG(1444)
                        Case 237
                            erEreignis = 24
                            EreignisText = LG(334) & ", " & LG(335) & ", " & LG(1224)
                        Case 238
                            erEreignis = 151
                            EreignisText = LG(1101)
                        Case Else
                            xLogNr_value = -2
                    End Select
                    If xLogNr_value = -2 Then
                        xLogNr_value = -1
                    Else
                        xLogNr_value = xLogNr(erEreignis)
                    End If
                End If
        End Select

        ' An unknown event is stored as UNKNOWN_EVENT with category 4 and its raw code as text;
        ' for example, raw 77 gives "(77)". In panic mode the two number bytes are added: code
        ' &H4D with bytes 01 02 gives "(0x4D-0x0102)".
        If xLogNr_value = -1 Then
            '---------------------------------------------
            ' Unbekanntes Ereignis
            '---------------------------------------------
            erEreignis = UNKNOWN_EVENT
            If DO_DEBUGMODE Then
                If panicHdlg Then
                    MsgBoxDbg(using1S("Unknown data (#) received.!", DC.dalbevio.PTG_UnknownData), MsgBoxStyle.Exclamation, "")
                End If
            End If
            If panicmode Then
                Resp = "0x" & hex0(erByte(1), 2)
                Resp = Resp & hex0(erByte(2), 2)
                EreignisText = "(0x" & hex0(EreignisNr_tmp, 2) & "-" & Resp & ")"
            Else
                EreignisText = "(" & CStr(EreignisNr_tmp) & ")"
            End If

            xLogNr_value = 4    '-- Sonstiges Ereignis
        End If

        '----------------------------------------------
        ' Feststellen, ob Event vor dem bisherigen MaxDate liegt
        '----------------------------------------------
        If xdev.MaxEventDateDb > 0 Then
            ' EventLeMaxDate marks events that may already be stored: not newer than the device's
            ' highest stored date, or any event when that maximum lies in the future. It matters
            ' only if the unique key is taken, and then turns the record into a skip.
            evDate = DATE_CHK.DateTimeDbToDouble(erDatum)
            actDate = DATE_CHK.DateTimeDbToDouble(DATE_CHK.DateTimeToDB)
            EventLeMaxDate = (evDate <= xdev.MaxEventDateDb Or xdev.MaxEventDateDb > actDate)
        End If

        ' The date is checked as yyyymmdd; for example, "2024", "04", "10" give 20240410.
        If Not CheckIfEventInDateRange(valI(erJA2 & erMO2 & erTA2), False) Then EventNotInDateRange = True

        '---------------------------------------------------------
        ' Transponder-Typ und -Nummer ermitteln
        '---------------------------------------------------------
        If Not (newOeme Or bdeI Or panicmode Or panicHdlg Or sbDevice Or acmDevice) Then
            ' Transponder type and serial become quoted hex literals, or the text null. In the
            ' older layout the low nibble left in byte 4 is the type, 15 means no transponder, and
            ' bytes 5-8 give the 8-digit serial.
            tmp10bytes = hex0(erByte(4), 2)
            If erByte(4) = 15 Then
                tTypSNr = "null"
                TNummer = "null"
            Else
                tTypSNr = AddHk(tmp10bytes)
                TNummer = "'"
                For i = 5 To 8
                    TNummer = TNummer & hex0(erByte(i), 2)
                Next
                TNummer = TNummer & "'"
            End If
        ElseIf panicmode Then
            ' The number in bytes 1-2 is padded to 8 digits. "0000FFFF" means no transponder; any
            ' other value is stored with type 0A.
            PtgNr = StringS("0", 4)
            PtgNr = PtgNr & hex0(erByte(1), 2)
            PtgNr = PtgNr & hex0(erByte(2), 2)
            If PtgNr = "0000FFFF" Then
                tmp10bytes = "FF"
            Else
                tmp10bytes = "0A"
            End If
            If tmp10bytes = "FF" Then
                tTypSNr = "null"
                TNummer = "null"
            Else
                tTypSNr = AddHk(tmp10bytes)
                TNummer = AddHk(PtgNr)
            End If
        ElseIf panicHdlg Then
            ' If any of bytes 8-10 is not 255 a number is present. It is combined as byte 8 *
            ' 65536 + byte 9 * 256 + byte 10 and prefixed with PTG_CUSTOM_DATA, and
            ' Get_PtgTrspndrTyp supplies the type.
            If Not (erByte(8) = 255) Or Not (erByte(9) = 255) Or Not (erByte(10) = 255) Then
                tmp10bytes = "0X"
            Else
                tmp10bytes = "FF"
            End If
            If tmp10bytes = "FF" Then
                tTypSNr = "null"
                TNummer = "null"
            Else
                PtgVal = erByte(8) * 65536 + erByte(9) * UNKNOWN_EVENT + erByte(10)
                PtgNr = PTG_CUSTOM_DATA & hex0(PtgVal, 4)

                tmp10bytes = Get_PtgTrspndrTyp(erDatum, PtgNr, Err10)
                If Err10 Then GoTo ErrorExit

                tTypSNr = AddHk(tmp10bytes)
                TNummer = AddHk(PtgNr)
            End If
        ElseIf sbDevice Or acmDevice Then
            ' Byte 6 holds the type in its low 6 bits and a reader index 0-3 in its top 2 bits.
            ' For example, &H4C gives type 0C and index 1, for which Get_DeviceReaderInfo replaces
            ' reader number, description and booking mode. &HFF means no transponder.
            tmp10bytes = hex0(erByte(6), 2)
            If tmp10bytes = "FF" Then
                tTypSNr = "null"
                TNummer = "null"
            Else
                tmp10bytes = hex0(erByte(6) And 63, 2)
                LeaderNr = erByte(6) \ 64       ' 0 - 3
                If LeaderNr > 0 Then
                    Get_DeviceReaderInfo(xdev.DeviceTyp.Value, erDatum, xdev.DeviceNr, LeaderNr,
                                         xdev.LeserNr, xdev.DeviceDesc, xdev.ZE_Buchung)
                End If
                tTypSNr = AddHk(tmp10bytes)
                TNummer = "'"
                For i = 7 To 10
                    TNummer = TNummer & hex0(erByte(i), 2)
                Next
                TNummer = TNummer & "'"
            End If
        Else
            tmp10bytes = hex0(erByte(6), 2)
            If tmp10bytes = "FF" Then
                tTypSNr = "null"
                TNummer = "null"
            Else
                tTypSNr = AddHk(tmp10bytes)
                TNummer = "'"
                For i = 7 To 10
                    TNummer = TNummer & hex0(erByte(i), 2)
                Next
                TNummer = TNummer & "'"
            End If
        End If

        ' Only known events are checked against the device settings SP_EreigLogs and SP_Ereignis.
        ' For category 1 on a booking device, a disabled event stays a booking record and is
        ' written only if the person allows bookings. Other disabled events become 253 and are
        ' skipped without an insert.
        If erEreignis < UNKNOWN_EVENT Then
            If xLogNr_value = 1 And xdev.ZE_Buchung > 0 Then
                ' ZE_Datensatz
                ZE_DatensatzOK = True
                If Not (xdev.SP_EreigLogs(xLogNr_value) = 1 And xdev.SP_Ereignis(erEreignis) = 1) Then
                    WriteEvent = False
                End If
            ElseIf Not (xdev.SP_EreigLogs(xLogNr_value) = 1 And xdev.SP_Ereignis(erEreignis) = 1) Then
                xlog.EreigNr = 253
                StammOutOfDate = True
            End If
        End If


        ' Only booking modes 1 and 2 pass a booking number and text to Insert_Aufenthalt; other
        ' modes give 0 and the text null.
        Select Case xdev.ZE_Buchung
            Case 1, 2
                ZEBucNr = xdev.ZE_Buchung
                ZEBucDesc = xZEBucDesc(ZEBucNr)
            Case Else
                ZEBucNr = 0
                ZEBucDesc = "null"
        End Select

        ' The person lookup depends on the category. Access events also set RelaisOn for the stay
        ' update. Access events and attempts (except event 220) on 3E/3F devices enable the
        ' validity-date update. Other categories look up the person only for the event numbers
        ' listed below.
        Select Case xLogNr_value
            Case 1      '-- Zutritt
                If Get_StammInfo(erDatum, tTypSNr, TNummer, StammNr, _
                                 StTyp, StammName, EreignisText, _
                                 StammZE_OK, Stamm_Mndt) Then
                    RelaisOn = True
                    ValidToDevice = (xdev.DeviceTyp.Value = "3E" OrElse xdev.DeviceTyp.Value = "3F")
                End If

            Case 2      '-- Zutrittsversuch
                If erEreignis <> 220 Then
                    If Get_StammInfo(erDatum, tTypSNr, TNummer, StammNr,
                                     StTyp, StammName, EreignisText,
                                     StammZE_OK, Stamm_Mndt) Then
                        ValidToDevice = (xdev.DeviceTyp.Value = "3E" OrElse xdev.DeviceTyp.Value = "3F")
                    End If
                End If

            Case Else
                Select Case erEreignis
                    Case 27 ' Geräte-Freigabezeit aktiviert
                        If tTypSNr <> "null" Then
                            KartenNr = ""
                            Get_StammInfo(erDatum, tTypSNr, TNummer, StammNr, _
                                          StTyp, StammName, KartenNr, _
                                          StammZE_OK, Stamm_Mndt)
                            ' Event 27 fetches the card number into KartenNr and puts it into the
                            ' text through Format2.
                            EreignisText = Format2(EreignisText, KartenNr)
                        End If

                    Case 29, 35, 174, 175, 176, 177, 183, 184
                        ' An- und Abmeldung als Leader / Alleinarbeiter
                        If tTypSNr <> "null" Then
                            Get_StammInfo(erDatum, tTypSNr, TNummer, StammNr, _
                                          StTyp, StammName, EreignisText, _
                                          StammZE_OK, Stamm_Mndt)
                        End If

                    ' For transponder types 08 and 09 the serial is shown, and a serial starting
                    ' with 00 is marked "<PC>". Mid(TNummer, 2, 8) skips the opening quote of the
                    ' literal.
                    Case 1, 2, 3
                        If tmp10bytes = "08" Or tmp10bytes = "09" Then
                            If Mid(TNummer, 2, 2) = "00" Then
                                EreignisText = using2S("#.# <PC>", tmp10bytes, Mid(TNummer, 2, 8))
                            Else
                                EreignisText = using2S(LG(666), tmp10bytes, Mid(TNummer, 2, 8))
                            End If
                        End If

                    Case 14
                        EreignisText = AddHdLR(InsertDots(tmp10bytes & Mid(TNummer, 2, 8)))

                    Case 68
                        If acmDevice Then
                            If tmp10bytes = "08" Or tmp10bytes = "09" Then
                                If Mid(TNummer, 2, 2) = "00" Then
                                    EreignisText = using2S("#.# <PC>", tmp10bytes, Mid(TNummer, 2, 8))
                                Else
                                    EreignisText = using2S(LG(666), tmp10bytes, Mid(TNummer, 2, 8))
                                End If
                            End If
                        End If

                    Case 82
                        If panicHdlg Then
                            If PtgVal > 0 Then
                                Get_StammInfo(erDatum, tTypSNr, TNummer, StammNr, _
                                              StTyp, StammName, EreignisText, _
                                              StammZE_OK, Stamm_Mndt)
                            End If
                        End If

                    ' Event 178 requests deleting all rights of this device, done after the
                    ' insert.
                    Case 178
                        DevOut_DelAll = True

                    ' Events 179 and 180 change device rights: 179 removes the person's right, and
                    ' 180 adds one, first creating a dummy person when the transponder is unknown.
                    ' Types 04 and 05 are recorded as events 280 and 281 instead.
                    Case 179
                        Select Case tmp10bytes
                            Case "04", "05"    ' AUFZUG OG / DG
                                erEreignis = 281
                                EreignisText = using2S("#.#", tmp10bytes, Mid(TNummer, 2, 8))
                            Case Else
                                If Get_StammInfo(erDatum, tTypSNr, TNummer, StammNr, _
                                                 StTyp, StammName, EreignisText, _
                                                 StammZE_OK, Stamm_Mndt) Then
                                    DevOut_Del = True
                                End If
                        End Select

                    Case 180
                        Select Case tmp10bytes
                            Case "00", "02", "03", "0A", "0C", "2A", "2B"
                                If Get_StammInfo(erDatum, tTypSNr, TNummer, StammNr, _
                                                 StTyp, StammName, EreignisText, _
                                                 StammZE_OK, Stamm_Mndt) Then
                                    DevOut_Ins = True
                                Else
                                    '-----------------------------------------------
                                    ' Dummy-Stammdatensatz anlegen
                                    '-----------------------------------------------
                                    Dim StNum As Integer = -1
                                    Dim LrNr As String = "00"
                                    Dim TrTyp As String = tTypSNr
                                    Dim Name As String = ""
                                    Dim Vorn As String = ""
                                    Dim Perso As String = ""
                                    Dim Text1 As String = ""
                                    Dim Text2 As String = ""
                                    Dim retCardNr As String = ""
                                    ' The dummy person gets StammNr from Insert_Stamm_Dummy and is
                                    ' looked up again, so the rights insert has complete person
                                    ' data.
                                    If Insert_Stamm_Dummy(StNum, LrNr, TrTyp, TNummer, Name, Vorn, Perso,
                                                          Text1, Text2, retCardNr, MASTER_CARD, xdev.DeviceMndt, StammNr, False) AndAlso
                                       Get_StammInfo("", tTypSNr, TNummer, StammNr, StTyp, StammName, EreignisText, StammZE_OK, Stamm_Mndt) Then
                                        DevOut_Ins = True
                                    End If
                                End If

                            Case "01"
                                EreignisText = using2S("#.# <Hitag-1>", tmp10bytes, Mid(TNummer, 2, 8))

                            Case "04", "05"    ' AUFZUG OG / DG
                                erEreignis = 280
                                EreignisText = using2S("#.#", tmp10bytes, Mid(TNummer, 2, 8))
                            Case Else
                                EreignisText = using1S(LG(667), tmp10bytes)
                        End Select

                    Case 181
                        Select Case tmp10bytes
                            Case "04", "05"    ' AUFZUG OG / DG
                                erEreignis = 281
                                EreignisText = using2S("#.#", tmp10bytes, Mid(TNummer, 2, 8))
                            Case Else
                                EreignisText = using2S("#.#", tmp10bytes, Mid(TNummer, 2, 8))
                                ' Type 13 keeps event 181; other types store it as 201.
                                If xdev.DeviceTyp.Value <> "13" Then erEreignis = 201
                        End Select

                    Case 182
                        EreignisText = using2S("#.#", tmp10bytes, Mid(TNummer, 2, 8))
                        Select Case tmp10bytes
                            Case "04", "05"    ' AUFZUG OG / DG
                                erEreignis = 280
                            Case Else
                                If xdev.DeviceTyp.Value <> "13" Then erEreignis = 202
                        End Select

                    Case 201
                        EreignisText = using2S("#.#", tmp10bytes, Mid(TNummer, 2, 8))
                        Select Case tmp10bytes
                            Case "06", "07"    ' AUFZUG Ok / Negativ
                                erEreignis = 281

                            Case "08", "09"   ' AUFZUG Ok / Negativ PC
                                erEreignis = 281
                                If Mid(TNummer, 2, 2) = "00" Then
                                    EreignisText = using2S("#.# <PC>", tmp10bytes, Mid(TNummer, 2, 8))
                                End If
                        End Select

                    Case 202
                        EreignisText = using2S("#.#", tmp10bytes, Mid(TNummer, 2, 8))
                        Select Case tmp10bytes
                            Case "06", "07"    ' AUFZUG Ok / Negativ
                                erEreignis = 280

                            Case "08", "09"   ' AUFZUG Ok / Negativ PC
                                erEreignis = 280
                                If Mid(TNummer, 2, 2) = "00" Then
                                    EreignisText = using2S("#.# <PC>", tmp10bytes, Mid(TNummer, 2, 8))
                                End If
                        End Select

                    Case 203
                        EreignisText = using2S("#.#", tmp10bytes, Mid(TNummer, 2, 8))

                    ' Events 204 and 205 show the two-byte value byte 9 * 256 + byte 10.
                    Case 204
                        EreignisText = LG(436) & ": " & CStr(erByte(9) * UNKNOWN_EVENT + erByte(10))

                    Case 205
                        EreignisText = LG(436) & ": " & CStr(erByte(9) * UNKNOWN_EVENT + erByte(10))
                End Select
        End Select

        ' From here on EreignisText is an SQL literal or the text null, prepared by CheckSql and
        ' AddHk for the insert.
        If EreignisText <> "null" Then
            EreignisText = AddHk(CheckSql(EreignisText, True))
        End If

        ' A booking record is written with the device booking mode as KomGeh value only when the
        ' person allows bookings, and this overrides a WriteEvent that the event settings turned
        ' off.
        If ZE_DatensatzOK And StammZE_OK Then
            myKomGeh = xdev.ZE_Buchung
            WriteEvent = True
        Else
            myKomGeh = 0
        End If

        ' For panic-handling devices the combined number is stored in the name column.
        If panicHdlg AndAlso PtgVal > 0 Then
            StammName = CStr(PtgVal)
        End If

        If Not StammOutOfDate Then
            xlog.EreigNr = erEreignis
        End If

        ' xlog.tTypSNr is "type.serial" without quotes, e.g. "0C.12345678", for Write_EventLog.
        If tTypSNr <> "null" Then
            xlog.tTypSNr = Mid(tTypSNr, 2, 2) & "." & Mid(TNummer, 2, 8)
        End If

        If EreignisText <> "null" Then xlog.EreigInfo = EreignisText

        ' Out-of-window and filtered events stop here. xlog is filled for the event log, nothing
        ' is written, and the result is True with InsertHistoryDone False.
        If EventNotInDateRange Or StammOutOfDate Then
            Write_History = True
            GoTo Write_Hist
        End If

        ' Unique key: date and time as yyyyMMddHHmmss, an instance letter, the 3-digit raw code,
        ' device type and serial, then card type and serial or FF00000000. Example: 2024-04-10
        ' 10:29:05, code 157, type 3E, serial S and card 0C12345678 give "20240410102905A1573E" &
        ' S & "0C12345678". A taken key tries B, C and so on up to Z, unless EventLeMaxDate marks
        ' the event as already stored.
        If WriteEvent Then
            '-------------------------------
            ' Doppelte Events erkennen (UniqueCheck mit Zähler A..Z)
            '-------------------------------
            EventInstance = Asc("A")
            Do
                TBLNAM = "quadalin.Ereignisse"

                Fields = Mid(erDatum, 1, 4) & Mid(erDatum, 6, 2) & Mid(erDatum, 9, 2)
                Fields = Fields & Mid(erDatum, 12, 2) & Mid(erDatum, 15, 2) & erSE & Chr(EventInstance)
                Fields = Fields & str0(EreignisNr_tmp, 3) & xdev.DeviceTyp.Value & xdev.DeviceSNr.Value

                If tTypSNr = "null" Then
                    Fields = Fields & "FF00000000"
                Else
                    CardTypNr = Mid(tTypSNr, 2, 2) & Mid(TNummer, 2, 8)
                    Fields = Fields & CardTypNr
                End If

                ' A read error ends the record through ErrorExit; an empty result means the key is
                ' free.
                Resp = Get_Field(TBLNAM, "UniqueCheck", "where UniqueCheck='" & Fields & "'", Err10, False)
                If Err10 Then GoTo ErrorExit
                If Resp = "" Then GoTo UniqueCheckFree

                If EventLeMaxDate Then
                    Write_History = True
                    GoTo Write_Hist
                End If
                incrI(EventInstance, 1)

            Loop While EventInstance < 91

            ' After Z the key is cleared, and the row is inserted with an empty UniqueCheck
            ' through EncloseOrNull.
            Fields = ""

UniqueCheckFree:
            ' The info row must exist first, because its number ErInfoNr is part of the event row.
            If Not Write_EreignisInfo(erEreignis, StammNr, xdev.DeviceNr, StammName, EreignisText, erDatum, ErInfoNr, xdev.DeviceMndt) Then
                Err10 = True
                GoTo ErrorExit
            End If

            ' The insert is positional and the order must match quadalin.Ereignisse. On MSSQL the
            ' first column is left out; elsewhere it gets null.
            If USE_MSSQL Then
                AllFields = "current_timestamp,"
            Else
                AllFields = "null,now(*),"
            End If

            AllFields = AllFields & Convert_DateTime(erDatum) & ","
            AllFields = AllFields & erEreignis & ","
            AllFields = AllFields & xLogNr_value & ","
            AllFields = AllFields & xdev.DeviceNr & ",'"
            AllFields = AllFields & xdev.DeviceTyp.Value & "','"
            AllFields = AllFields & xdev.DeviceSNr.Value & "',"
            AllFields = AllFields & EncloseOrNull(xdev.LeserNr) & ",'"
            AllFields = AllFields & Replace(xdev.DeviceDesc, "'", "''") & "',"
            AllFields = AllFields & StammNr & ","
            AllFields = AllFields & tTypSNr & ","
            AllFields = AllFields & TNummer & ","
            AllFields = AllFields & EncloseOrNull(StammName) & ","
            AllFields = AllFields & ErInfoNr & ","
            AllFields = AllFields & myKomGeh & ","
            AllFields = AllFields & xdev.DeviceMndt & ","
            AllFields = AllFields & EncloseOrNull(Fields)

            CmdStr = using2S("insert into # values(#)", TBLNAM, AllFields)
            If Not SQL_ExecInsertStatement(TBL_EREIGNIS, "", "", CmdStr, 0, InsFound, "", -1, False) Then
                Err10 = True
                GoTo ErrorExit
            End If

        End If

        ' The external time-attendance record is written only for booking events, and only with
        ' EXTERN_KOMGEH set. Its failures are reported by Write_KomGeh and do not undo the event.
        If myKomGeh > 0 AndAlso EXTERN_KOMGEH Then
            Write_KomGeh(erDatum, StammName, EreignisText, xdev.LeserNr, myKomGeh, False)
        End If

        ' The stay update runs only for access events with a known person. If it fails, Err10 is
        ' set and the rights, blacklist and validity updates below are skipped.
        If RelaisOn AndAlso Not Insert_Aufenthalt(StammNr, erDatum, xdev.DeviceNr, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.LeserNr, xdev.DeviceDesc,
                                                  ZEBucNr, ZEBucDesc, EreignisText, tTypSNr, TNummer, StammName, False) Then
            Err10 = True
        Else
            '-----------------------------------
            ' Da nun Stammdaten und Gerätedaten da sind, können
            ' die Geräterechte direkt geändert werden
            '-----------------------------------
            If DevOut_DelAll AndAlso MASTERCARD_DELETE_ALL_OK Then
                StammGueltig = True
                ' StammNr -1 with MASTER_CARD requests the delete of all rights on this device.
                If Not Delete_Device_Rechte(-1, xdev.DeviceNr, MASTER_CARD, xdev.DeviceMndt, False, StammGueltig, True, False, DelFound) Then
                    Err10 = True : GoTo ErrorExit
                End If
            End If

            If DevOut_Del AndAlso MASTERCARD_DELETE_1_OK Then
                ' The validity flag of the person is passed to the rights change; a failed check
                ' ends the record.
                StammGueltig = Check_Stamm_Gueltig(StammNr, Err10)
                If Err10 Then GoTo ErrorExit

                If Not Delete_Device_Rechte(StammNr, xdev.DeviceNr, MASTER_CARD, xdev.DeviceMndt, False, StammGueltig, True, False, DelFound) Then
                    Err10 = True : GoTo ErrorExit
                End If

                If Not Update_StammAenderung(StammNr, MASTER_CARD, False) Then
                    Err10 = True : GoTo ErrorExit
                End If

            End If

            If DevOut_Ins AndAlso MASTERCARD_INSERT_OK Then
                StammGueltig = Check_Stamm_Gueltig(StammNr, Err10)
                If Err10 Then GoTo ErrorExit

                ' Adds the right with value 32 and then marks the person as changed through
                ' Update_StammAenderung.
                If Not Insert_Device_Rechte(StammNr, xdev.DeviceNr, 32, MASTER_CARD, xdev.DeviceMndt, False, True, StammGueltig, False, InsRight, InsChanged) Then
                    Err10 = True : GoTo ErrorExit
                End If

                If Not Update_StammAenderung(StammNr, MASTER_CARD, False) Then
                    Err10 = True : GoTo ErrorExit
                End If

            End If

            If BlacklistedDeInit AndAlso tTypSNr <> "null" Then
                '---------------------------------------------------
                ' De-Init transponder data stored in blacklist
                '---------------------------------------------------
                CardTypNr = Mid(tTypSNr, 2, 2) & Mid(TNummer, 2, 8)
                ' CardTypNr drops the quotes: '0C' and '12345678' give 0C12345678, the blacklist
                ' key.
                If Not DeInit_StammBlacklisted(CardTypNr, 1, erDatum, bediener, False) Then
                    Err10 = True : GoTo ErrorExit
                End If
            End If

            ' Only transponders of type 0C on 3E/3F devices write back the validity date collected
            ' from an earlier event 157.
            If ValidToDevice AndAlso tmp10bytes = "0C" Then
                '-------------------------------------------------------------
                ' Gültig-bis-Daten der Person im Stamm aktualisieren
                '-------------------------------------------------------------
                HandleValidToData2(xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, StammNr, erDatum, Err10, False)
            End If
        End If

' All paths end here. An error rolls back only when this call owns the transaction (DoCommit).
' Otherwise a commit is made when DoCommit is set, and only a successful path sets
' InsertHistoryDone and returns True. With DoCommit False, as in Insert_EventBlock and Get_Events,
' the caller commits.
ErrorExit:
        If Err10 Then
            '-------------------------
            ' event not inserted
            '-------------------------
            If DoCommit Then Rollback()

        ElseIf DoCommit AndAlso Not Commit() Then
            Rollback()

        Else
            InsertHistoryDone = True
            Write_History = True

        End If

Write_Hist:

    End Function


#Region "  Event table lock  "

    ''' <summary>
    ''' Runs on the worker thread. It increments the counter in Ereignis_LockNr with DoCommit False,
    ''' leaving the change inside the open transaction, and reports &amp;H4D2 on success or -1 on
    ''' failure through LockThreadResult.
    ''' </summary>
    Private Sub LockThread()
        Dim Found As Boolean
        Dim CndStr As String

        CndStr = "update quadalin.Ereignis_LockNr set LockNr = LockNr + 1"

        If Not SQL_ExecUpdateStatement("quadalin.Ereignis_LockNr", "", "", CndStr, 0, Found, "", -1, False) Then
            LockThreadResult = -1
            Exit Sub
        End If

        LockThreadResult = &H4D2

    End Sub

    ''' <summary>
    ''' 0 while the worker runs; Lock_EventTables polls this value.
    ''' </summary>
    Private LockThreadResult As Integer

    ''' <summary>
    ''' Takes the event-table lock by running LockThread on a separate foreground thread and pumping
    ''' DoEvents until the result leaves 0, so the window keeps responding while the update waits.
    ''' Returns True only for &amp;H4D2. Insert_EventBlock calls it before its first record and
    ''' after every 16-record commit; Get_Events calls it once before writing.
    ''' </summary>
    Public Function Lock_EventTables() As Boolean

        LockThreadResult = 0
        EventLockThread = New Threading.Thread(AddressOf LockThread)
        EventLockThread.IsBackground = False
        EventLockThread.Start()
        While (LockThreadResult = 0)
            DoEvents(True)
        End While
        EventLockThread = Nothing

        '-- if reached earlier -> wdt, FBSQL-error, etc.
        If LockThreadResult = &H4D2 Then
            ' Any other result, such as -1 from a failed update, returns False.
            Lock_EventTables = True
        End If

    End Function

#End Region

    ''' <summary>
    ''' Reads new events from a networked device through DC.Send_DalbeVio and stores them through
    ''' Write_History under one lock and one final commit. reclen is the record length of the device
    ''' family (8, 10 or 14 characters), and some families return at once for command W or
    ''' DataRequest 1. Type 16 first answers with its read and write pointers and is then read
    ''' explicitly. evFound and evInserted start at 0; evNotInDate is only increased.
    ''' </summary>
    Public Function Get_Events(ByVal DataRequest As Integer, _
                               ByRef xdev As DeviceType, _
                               ByVal cmd As String, _
                               ByRef evFound As Integer, _
                               ByRef evInserted As Integer, _
                               ByRef evNotInDate As Integer _
                               ) As Boolean

        Dim EventAll As String = ""
        Dim RespBuf As String = ""

        Dim tDay, tMon, tYea As Integer

        Dim cnt, i, lrg As Integer
        Dim eRegDate As String
        Dim evPtr1, evPtr2, wrPtr1, wrPtr2 As Byte
        Dim rdPtr, wrPtr As Integer
        Dim ReadPtr As String
        Dim reclen As Integer

        Dim xlog As New EreigLogDataType
        Dim InsertHistoryDone, EventNotInDate, IsEmptyEvent As Boolean
        Dim Resp As String

        evFound = 0
        evInserted = 0

        Select Case xdev.DeviceTyp.Value
            Case "14"   'LetsTime or LetsTime Net
                reclen = 10
            Case "15", "16", "18"   'BDE MCS/O, SAZ GT 40K, Panic Handling
                If cmd = "W" Then Return True
                reclen = 10
            Case "20", "21", "22"
                If DataRequest = 1 Then Return True
                reclen = 14
            Case "32", "34", "36", "3C", "3E", "3F"
                If cmd = "W" Then Return True
                reclen = 10
            Case "40", "41", "42", "49", "4B", "4D", "4F"
                If DataRequest = 1 Then Return True
                reclen = 14
            Case Else
                reclen = 8
        End Select

        If Not DC.Send_DalbeVio(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, cmd, -1, DataRequest, False, EventAll) Then
            Exit Function
        End If

        ' DataRequest 1 only checks the pointers, so nothing is stored.
        Select Case DataRequest
            Case 1
                '---------------------------------------------
                ' nur Ptr-Check
                '---------------------------------------------
                Return True

            Case Else
                If EventAll = "" Then Return True

                cnt = Len(EventAll)
                ' The reply must be a whole number of records; otherwise nothing is stored.
                If cnt Mod reclen <> 0 Then
                    MsgBoxDbg("GET_EVENTS: MOD-ERROR", MsgBoxStyle.Critical, "")
                    Exit Function
                End If

                If xdev.DeviceTyp.Value = "16" Then
                    If Len(EventAll) <> reclen Then
                        MsgBoxDbg(using1S("GET_EVENTS: R/W-PTR-ERROR (#)", EventAll), MsgBoxStyle.Critical, "")
                        Exit Function
                    End If
                    '---------------------------------------------
                    ' Lese- und Schreibzeiger des Geräts
                    '---------------------------------------------
                    evPtr1 = valB("&H" & Mid(EventAll, 1, 2))
                    evPtr2 = valB("&H" & Mid(EventAll, 3, 2))
                    ' The 8 hex digits are the read pointer low and high, then the write pointer
                    ' low and high. Example: "F8010002" gives read 504 and write 512.
                    rdPtr = UNKNOWN_EVENT * evPtr2 + evPtr1
                    wrPtr1 = valB("&H" & Mid(EventAll, 5, 2))
                    wrPtr2 = valB("&H" & Mid(EventAll, 7, 2))
                    wrPtr = UNKNOWN_EVENT * wrPtr2 + wrPtr1
                    If rdPtr >= 28000 Or wrPtr >= 28000 Then
                        MsgBoxDbg(using2S("GET_EVENTS: R/W-PTR-ERROR - R=0x# / W=0x#", hex0(rdPtr, 4), hex0(wrPtr, 4)), MsgBoxStyle.Critical, "")
                        Exit Function
                    End If

                    If rdPtr = wrPtr Then
                        '------------------------
                        ' Vorerst keine Events im Event-Data-Array
                        '------------------------
                        cnt = 0
                    Else
                        ' The buffer wraps at 28000: read 27992 and write 16 give 28000 + 16 -
                        ' 27992 = 24 bytes, three 8-byte events. A distance not divisible by 8 is
                        ' rejected.
                        If rdPtr < wrPtr Then
                            lrg = wrPtr - rdPtr
                        Else
                            lrg = 28000 + wrPtr - rdPtr
                        End If
                        If (lrg Mod 8 <> 0) Then
                            MsgBoxDbg(using2S("GET_EVENTS: R/W-PTR-ERROR - R=0x# / W=0x#", hex0(rdPtr, 4), hex0(wrPtr, 4)), MsgBoxStyle.Critical, "")
                            Exit Function
                        End If

                        ' The pointer reply is handed back through Set_EpromHexBuf before command
                        ' W fetches the events.
                        DC.dalbevio.Set_EpromAddr(4, -1)
                        DC.dalbevio.Set_EpromHexBuf(EventAll)

                        cmd = "W"
                        If Not DC.Send_DalbeVio(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, cmd, -1, DataRequest, False, EventAll) Then Exit Function

                        cnt = Len(EventAll)
                        If cnt Mod reclen <> 0 Then
                            MsgBoxDbg("GET_EVENTS: MOD-ERROR", MsgBoxStyle.Critical, "")
                            Exit Function
                        End If
                        If cnt > 0 Then
                            '---------------------------------------------
                            ' Falls Events vorhanden, ReadPtr erhöhen
                            ' Wenn ReadPtr auf Obergrenze, dann 0000 eintragen
                            '---------------------------------------------
                            evPtr1 = CByte(Asc(Mid(EventAll, cnt - 1, 1)))
                            evPtr2 = CByte(Asc(Mid(EventAll, cnt, 1)))

                            ' The last two characters are read as the pointer. The high byte must
                            ' have bit 7 set; that bit is removed before the value is checked
                            ' against 28000.
                            If evPtr2 - 128 < 0 Then
                                MsgBoxDbg(using1S("GET_EVENTS: READ-PTR-ERROR - R=0x#", hex0(evPtr2, 2) & hex0(evPtr1, 2)), MsgBoxStyle.Critical, "")
                                Exit Function
                            End If
                            evPtr2 = CByte(evPtr2 - 128)

                            rdPtr = UNKNOWN_EVENT * evPtr2 + evPtr1
                            If rdPtr >= 28000 Then
                                MsgBoxDbg(using1S("GET_EVENTS: READ-PTR-ERROR - R=0x#", hex0(rdPtr, 4)), MsgBoxStyle.Critical, "")
                                Exit Function
                            End If
                            ' IncrLoHi advances the pointer by 8. A value reaching 28000 wraps to
                            ' 0, and command B writes it at address &H4C.
                            DC.dalbevio.IncrLoHi(evPtr1, evPtr2, 8)
                            rdPtr = UNKNOWN_EVENT * evPtr2 + evPtr1
                            If rdPtr >= 28000 Then
                                evPtr1 = 0
                                evPtr2 = 0
                                rdPtr = 0
                            End If

                            ReadPtr = hex0(evPtr1, 2) & hex0(evPtr2, 2)
                            cmd = "B"
                            DC.dalbevio.Set_EpromAddr(2, &H4C)
                            DC.dalbevio.Set_EpromHexBuf(ReadPtr)
                            If Not DC.Send_DalbeVio(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, cmd, -1, DataRequest, False, RespBuf) Then Exit Function

                        End If
                    End If
                End If

                ' Today's date from DateString (MM-dd-yyyy) is the reference for Write_History's
                ' year and range checks.
                eRegDate = DateString
                tDay = valI(Mid(eRegDate, 4, 2))
                tMon = valI(Mid(eRegDate, 1, 2))
                tYea = valI(Mid(eRegDate, 7, 4))

                If Not Lock_EventTables() Then Exit Function

                For i = 1 To cnt Step reclen

                    ' erJahr 0 lets older-layout records take their year from today. DoCommit
                    ' False leaves committing to the single Commit after the loop. A failed record
                    ' asks whether to continue; any answer but Yes stops the loop, and the records
                    ' written so far are still committed.
                    If Not Write_History(xdev, xlog, Mid(EventAll, i, reclen), 0, tDay, tMon, tYea, InsertHistoryDone, EventNotInDate, IsEmptyEvent, False, False) Then
                        Resp = LG(664) & vbCrLf
                        Resp = Resp & LG(665)
                        If MsgBoxDbg(Resp, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then Exit For
                    End If

                    If InsertHistoryDone Then
                        incrI(evInserted, 1)
                    End If

                    If EventNotInDate Then
                        incrI(evNotInDate, 1)
                    End If

                Next

                ' After a failed commit evFound is i \ reclen, the position reached; otherwise it
                ' is the full count cnt \ reclen.
                If Not Commit() Then
                    Rollback()
                    evFound = i \ reclen
                    Exit Function

                Else
                    evFound = cnt \ reclen
                    Return True
                End If

        End Select

    End Function

    ''' <summary>
    ''' Fills lv1 with the person history of one transponder key, oldest first. Column 0 is the
    ''' change date, and columns 1-4 are user, name, StammNr and card. Then follow the booking flag
    ''' when KOMGEH is set, the StammTyp column, and the client number when MANDANTEN_VERSION is
    ''' set, so subitem indexes shift with these flags. Returns False on a count or read error.
    ''' </summary>
    Public Function Get_StammHistory_lv1(ByVal tTypSNr As String, ByVal lv1 As ctrl_lv) As Boolean

        Dim RowsOK, FldOK As Boolean
        Dim RowCnt, ValCnt, idx As Integer
        Dim FldList, CndStr, OrderBy As String
        Dim ValuesChk, ValRowMax, ValFldMax As Integer
        Dim ValData(,) As String
        Dim lvx As ListViewItem = Nothing


        If lv1.ListItems.Count > 0 Then
            lv1.Clear(False)
        End If

        FldList = "LetzteAenderung_am,LetzteAenderung_von,Name,Vorname,StammNr,KartenNr,ZE_Buchung_Ok,StammTyp,MandantNr"
        CndStr = "where TransponderTypSNr=" & AddHk(tTypSNr)
        OrderBy = "order by LetzteAenderung_am"
        ValFldMax = 9
        ' RowsOK is the error flag of Get_Count here: True means the count failed.
        ValRowMax = Get_Count("quadalin.Stamm_History", CndStr, 1, RowsOK)
        If RowsOK Then Exit Function

        ReDim ValData(ValRowMax, ValFldMax)
        FldOK = ReadXRowsXFields("quadalin.Stamm_History", FldList, CndStr, OrderBy, ValFldMax, ValRowMax, ValData, 100, ValuesChk, RowsOK, 0, 0)

        If Not FldOK Then
            ValData = Nothing
            Exit Function
        End If

        For RowCnt = 1 To ValuesChk

            ' DateTimeDbToGr formats the change date shown in the first column.
            lvx = lv1.ListItems.Add(DateTimeDbToGr(ValData(RowCnt, 1)))
            idx = lvx.Index
            lv1.set_xSubItems(idx, 1, ValData(RowCnt, 2))
            lv1.set_xSubItems(idx, 2, NameVorname(ValData(RowCnt, 3), ValData(RowCnt, 4)))
            lv1.set_xSubItems(idx, 3, ValData(RowCnt, 5))
            lv1.set_xSubItems(idx, 4, ValData(RowCnt, 6))
            ValCnt = 4

            If KOMGEH Then
                ValCnt = ValCnt + 1
                lv1.set_xSubItems(idx, ValCnt, ValData(RowCnt, 7))
            End If

            ' The StammTyp value is replaced by xFeld(…, 4). An error there leaves the stored
            ' value in the column.
            On Error Resume Next 'StammTyp nicht gesetzt
            ValData(RowCnt, 8) = xFeld(valI(ValData(RowCnt, 8)), 4)
            On Error GoTo 0
            ValCnt = ValCnt + 1
            lv1.set_xSubItems(idx, ValCnt, ValData(RowCnt, 8))

            If MANDANTEN_VERSION Then
                ValCnt = ValCnt + 1
                lv1.set_xSubItems(idx, ValCnt, ValData(RowCnt, 9))
            End If

        Next

        ' Focuses the last item added, which is the newest change.
        If lvx IsNot Nothing Then
            xSetFocused(lvx, True) : lvx = Nothing
        End If

        ValData = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Device counterpart for one type-serial key. Columns are change date, user, description,
    ''' DeviceNr and reader number, then booking mode with KOMGEH and client number with
    ''' MANDANTEN_VERSION, oldest change first.
    ''' </summary>
    Public Function Get_DeviceHistory_lv1(ByVal dTypSNr As String, ByVal lv1 As ctrl_lv) As Boolean

        Dim RowsOK, FldOK As Boolean
        Dim RowCnt, ValCnt, idx As Integer
        Dim FldList, CndStr, OrderBy As String
        Dim ValuesChk, ValRowMax, ValFldMax As Integer
        Dim ValData(,) As String
        Dim lvx As ListViewItem = Nothing


        If lv1.ListItems.Count > 0 Then
            lv1.Clear(False)
        End If

        FldList = "LetzteAenderung_am,LetzteAenderung_von,Beschreibung,DeviceNr,LeserNr,ZE_Buchung,MandantNr"
        CndStr = "where DeviceTypSNr=" & AddHk(dTypSNr)
        OrderBy = "order by LetzteAenderung_am"
        ValFldMax = 7
        ' As in the person history, True in RowsOK means the count failed and the function returns
        ' False.
        ValRowMax = Get_Count("quadalin.Device_History", CndStr, 1, RowsOK)
        If RowsOK Then Exit Function

        ReDim ValData(ValRowMax, ValFldMax)
        FldOK = ReadXRowsXFields("quadalin.Device_History", FldList, CndStr, OrderBy, ValFldMax, ValRowMax, ValData, 100, ValuesChk, RowsOK, 0, 0)

        If Not FldOK Then
            ValData = Nothing
            Exit Function
        End If

        For RowCnt = 1 To ValuesChk

            lvx = lv1.ListItems.Add(DateTimeDbToGr(ValData(RowCnt, 1)))
            idx = lvx.Index
            lv1.set_xSubItems(idx, 1, ValData(RowCnt, 2))
            lv1.set_xSubItems(idx, 2, ValData(RowCnt, 3))
            lv1.set_xSubItems(idx, 3, ValData(RowCnt, 4))
            lv1.set_xSubItems(idx, 4, ValData(RowCnt, 5))
            ValCnt = 4

            If KOMGEH Then
                ValCnt = ValCnt + 1
                lv1.set_xSubItems(idx, ValCnt, ValData(RowCnt, 6))
            End If

            If MANDANTEN_VERSION Then
                ValCnt = ValCnt + 1
                lv1.set_xSubItems(idx, ValCnt, ValData(RowCnt, 7))
            End If

        Next

        If lvx IsNot Nothing Then
            xSetFocused(lvx, True) : lvx = Nothing
        End If

        ValData = Nothing

        Return True
    End Function

End Module
