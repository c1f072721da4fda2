' Event search dialog: the user picks an event database, an event or event group, a date and time
' range, event-info entries and devices, and the choice goes back through Tag, DialogResult and
' the Get_ accessors. Load fills the event combo from xEventDesc, filtered by which device
' families exist. Shown, on its first run only, loads the date range and both lists from the
' current connection, and LoadEvtDb repeats that load after cbDB or cmdDB switch to another
' database. UnloadMode is shared state: ulLoading mutes the combo handlers until Shown sets
' ulUser, ulOk and ulCancel mark closes by the buttons, and a user close in ulUser is deferred to
' Unload through a 40 ms timer. MousePointer doubles as a busy flag that blocks re-entry into the
' database-switch handlers.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class searchF
	''' <summary>
	''' Suffix added to DB_SERV to form the registry value name under which Unload stores EvtDbPath
	''' and Shown reads it back when the C5 config entry is empty.
	''' </summary>
	Private Const searchF_EvtDbPath As String = "_searchF_EvtDbPath"
	
	'-----------------------------------------------------------------------
	
    Private WithEvents UnloadTimer As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Finder forms for Find_lv: f1 serves lvEreignisInfo and f2 serves lvEreigInfoDevice, and
    ''' Unload releases both through UnloadNewFindLvF.
    ''' </summary>
    Private f1, f2 As findlvF


    ''' <summary>
    ''' Range checked by ZeitraumCheck on OK, in the form built by Date10ToDb, with seconds :00 at
    ''' the start and :59 at the end; Get_DateSelect hands it out.
    ''' </summary>
    Private xDateTimeVon As String
    Private xDateTimeBis As String
    '-----------------------------------------------------------------------
    Dim EvtDbPath As String
    ''' <summary>
    ''' Database file in use, set in Shown; cmdDB_Click refuses to pick the same file again.
    ''' </summary>
    Dim ActDbFile As String

    ''' <summary>
    ''' Full range covered by quadalin.Ereignisse, from the first day at 00:00:00 to the last day at
    ''' 23:59:59; 11 date characters plus 8 time characters fill the 19 places exactly.
    ''' </summary>
    Dim DateTimeVon As New VB6.FixedLengthString(19)
    Dim DateTimeBis As New VB6.FixedLengthString(19)

    ''' <summary>
    ''' Lowest LfdNr in quadalin.Ereignisse; a value of 1 makes DeviceNrInEreignisse accept every
    ''' device without a query.
    ''' </summary>
    Dim MinLfdNr As Integer


    ''' <summary>
    ''' Bit flags set on OK: 1 when the start differs from the full-range start and 2 when the end
    ''' differs, so 3 means both were narrowed and 0 means the full range.
    ''' </summary>
    Dim SelectDatum As Integer
    ''' <summary>
    ''' Selection counts taken on OK; 0 when the matching all-entries box was checked or nothing was
    ''' selected.
    ''' </summary>
    Dim ErInfoSelCnt As Integer
    Dim ErDeviceSelCnt As Integer

    ''' <summary>
    ''' Index of the last group entry in cbEreignisNr; entries up to it carry negative group codes
    ''' in ItemData, entries above it are single events carrying their event number.
    ''' </summary>
    Dim EventGroupIdx As Integer
    '---------------------------------------
    Dim FormMousePtr As Integer
    '-------------------------------------------------
    Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    ''' <summary>
    ''' True when the event database is expected as an .fdb file; only EvtDbSearch reads it, to
    ''' choose the file filter.
    ''' </summary>
    Dim USE_FBSQLEVT As Boolean
    ''' <summary>
    ''' Set by the first Shown so that later Shown events skip the database load; Unload clears it
    ''' again.
    ''' </summary>
    Dim InitDone As Boolean

    ''' <summary>
    ''' Defers Unload by 40 ms so that it runs after the current FormClosing handler returns;
    ''' setting ulUnload first keeps the close that Unload triggers from starting the timer again.
    ''' </summary>
    Private Sub StartUnloadTimer()
        '-----------------------------
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload

    End Sub

    ''' <summary>
    ''' Tears the form down: stores EvtDbPath, empties both lists, releases the finder forms and
    ''' closes in ulUnload mode so that FormClosing does not restart the timer.
    ''' </summary>
    Public Sub Unload()
        '-------------------
        If Not EvtDbPath Is Nothing Then
            ' EvtDbPath is still Nothing when Shown left before reading the path, and then nothing
            ' is saved.
            SaveSetting(ELS_4.AppTitle, "Settings", ELS_4.DB_SERV & searchF_EvtDbPath, EvtDbPath)
        End If

        lvEreignisInfo.Clear(True)
        lvEreigInfoDevice.Clear(True)

        UnloadNewFindLvF(f1)
        UnloadNewFindLvF(f2)

        InitDone = False

        UnloadMode = CONSTS.UnloadModeEnum.ulUnload

        Me.Close()

    End Sub

    ''' <summary>
    ''' Maps the pointer codes 0, 11 and 13 to the default, wait and app-starting cursors, and any
    ''' other value raises run-time error 5. The stored value also acts as a busy flag: handlers
    ''' exit while it is above 0.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get

        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Compares the installation number stored in the connected event database with ANLAGEN_NR. The
    ''' check passes when they match or the stored value is empty. A mismatch shows message LG(1345)
    ''' and fails, except in debug mode, where the message is only shown and the check passes. A
    ''' failed read also returns False.
    ''' </summary>
    Private Function CheckAnlagenNr() As Boolean
        '------------------------------------------
        Dim CloseDbx1 As Boolean
        Dim RowCnt As Integer

        Dim xAnlagenNr As String


        Dim tablename, fieldname As String
        Dim wherecond, sortcond As String

        Dim DbError As Boolean

        Dim MaxRows, MaxFields As Integer

        Dim x1(,) As String

        Dim Msgx As String


        CheckAnlagenNr = False

        tablename = "quadalin.EVT_Config"
        fieldname = "AnlagenNr"

        wherecond = ""
        sortcond = ""

        MaxRows = 1
        MaxFields = 1

        ' Results are read from index 1, so the array is sized one above MaxRows and MaxFields.
        ReDim x1(MaxRows, MaxFields)

        ' Set just before the read; when DATABASE.IgnoreOpenCursorDone is set after it, the number
        ' is taken from ELS_Config Kunden_SerienNr instead.
        IgnoreRetOpenCursor = -141
        If Not ReadXRowsXFields(tablename, fieldname, wherecond, sortcond, MaxFields, MaxRows, x1, 100, RowCnt, DbError, 0, 0) Then

            Exit Function
        End If

        If DATABASE.IgnoreOpenCursorDone Then
            tablename = "quadalin.ELS_Config"
            fieldname = "Kunden_SerienNr"
            If Not ReadXRowsXFields(tablename, fieldname, wherecond, sortcond, MaxFields, MaxRows, x1, 0, RowCnt, DbError, 0, 0) Then

                GoTo quit_check
            End If

            Dim KuSeNr As String
            Dim x As Integer
            ' The serial is only reshaped when its first dash lies past position 7; the characters
            ' before the four that precede the dash go through valHexStrI. Example: a dash at
            ' position 10 gives x - 5 = 5, so the first five characters are converted.
            x = InStr(1, x1(1, 1), "-", CompareMethod.Text)
            If x > 7 Then
                KuSeNr = Mid(x1(1, 1), 1, x - 5)
                x1(1, 1) = valHexStrI(KuSeNr)
            End If
        End If


        xAnlagenNr = x1(1, 1)


        ' An empty value passes like a match.
        Select Case xAnlagenNr
            Case ""
                'nothing to do
            Case CStr(ANLAGEN_NR)
                'nothing to do

            Case Else
                Msgx = using2S(ELS_4.LG(1345), xAnlagenNr, CStr(ANLAGEN_NR))

                ' In debug mode the code falls through to True after the message, so a mismatched
                ' database still loads.
                If ELS_4.DO_DEBUGMODE Then
                    ELS4_FCT.MsgBox1(Msgx, VB.MsgBoxStyle.Exclamation + VB.MsgBoxStyle.OKOnly, "DEBUG")
                Else
                    ELS4_FCT.MsgBoxDbg(Msgx, VB.MsgBoxStyle.Exclamation + VB.MsgBoxStyle.OKOnly, "")
                    Exit Function
                End If

        End Select

        CheckAnlagenNr = True

quit_check:

        x1 = Nothing

    End Function

    ''' <summary>
    ''' Switches the dialog to another event database and reloads it. DB_START keeps the current
    ''' connection; any other name reconnects through EvtConnectAsQuadalin and must pass
    ''' CheckAnlagenNr. The date range and both lists are then reloaded in that order. The first
    ''' failure jumps to the end, where OK stays disabled and focus goes to Esc.
    ''' </summary>
    Private Sub LoadEvtDb(ByVal xevtdb As String)
        '===========================================
        Dim DbError As Boolean
        Dim LoadOk As Boolean


        ' Checking optSort(2) runs optSort_CheckedChanged, which locks the range and selection
        ' controls during the load; checking optSort(0) at the end unlocks them again.
        optSort(2).Checked = True

        txtDatumVon.Text = ""
        txtZeitVon.Text = ""
        txtDatumBis.Text = ""
        txtZeitBis.Text = ""

        lvEreignisInfo.Clear(False)
        lvEreigInfoDevice.Clear(False)

        '-----
        chkErInfoDevAll.CheckState = System.Windows.Forms.CheckState.Checked
        '-----

        cmdOk.Enabled = False
        ' Both buttons stay disabled during the switch, so the dialog cannot be closed on a
        ' half-loaded database.
        cmdEsc.Enabled = False

        ' Any open event connection is dropped before a new one is made, including when switching
        ' back to DB_START.
        pause(100)
        If EvtConnected Then
            EvtDisconnectQuadalin()
        End If

        If xevtdb = DB_START Then
        Else
            If Not EvtConnectAsQuadalin(xevtdb) Then

                EvtDisconnectQuadalin()
                GoTo quit_evtdb1
            End If


            ' The main form is hidden once another event database is connected.
            If My.Forms.els4F.Visible Then
                My.Forms.els4F.Visible = False
            End If

            If Not CheckAnlagenNr() Then

                EvtDisconnectQuadalin()
                GoTo quit_evtdb1
            End If
        End If


        ' Set_MinMaxDatum must run before the device list: it sets MinLfdNr, which the device list
        ' reads through DeviceNrInEreignisse.
        Set_MinMaxDatum(DbError)
        If DbError Then
            GoTo quit_evtdb1
        End If

        Get_EreignisInfo_lv1(lvEreignisInfo, DbError)
        If DbError Then
            GoTo quit_evtdb1
        End If


        Get_EreigInfoDevice_lv1(lvEreigInfoDevice, DbError)
        If DbError Then
            GoTo quit_evtdb1
        End If

        LoadOk = True

quit_evtdb1:
        optSort(0).Checked = True
        '-----------------------

        cmdOk.Enabled = LoadOk
        ' Esc is re-enabled on every path, so the dialog can always be left.
        cmdEsc.Enabled = True

        If LoadOk Then
            xSetFocus(cmdOk, False)
        Else
            xSetFocus(cmdEsc, False)
        End If
    End Sub

    ''' <summary>
    ''' Shows the open-file dialog for an event database and returns the full file name, or an empty
    ''' string on cancel. The filter offers evt4 and els4 files when ELSLINE_ONLINE2 is set and only
    ''' els4 files otherwise. It offers .fdb patterns alone when USE_FBSQLEVT is set, or adds them
    ''' beside .db patterns when USE_FBSQL or XUSE_FBSQL is set. On OK the chosen folder becomes
    ''' EvtDbPath.
    ''' </summary>
    Private Function EvtDbSearch() As String
        Dim r1 As DialogResult
        Dim FileName As String
        Dim Filter As String


        If USE_FBSQLEVT Then
            If ELS_4.ELSLINE_ONLINE2 Then
                cDlg1Open.Title = ELS_4.LG(1342) & " ..."
                Filter = "# (*evt4.fdb;*els4.fdb)|*evt4.fdb;*els4.fdb|# (*.*)|*.*"
            Else
                cDlg1Open.Title = ELS_4.LG(1341) & " ..."
                Filter = "# (*els4.fdb)|*els4.fdb|# (*.*)|*.*"
            End If

            ' using2S fills the two # marks with the LG(1343) and LG(345) texts, which the other
            ' branch appends directly.
            cDlg1Open.Filter = using2S(Filter, ELS_4.LG(1343), ELS_4.LG(345))
        Else
            Filter = ELS_4.LG(1343)

            If ELS_4.ELSLINE_ONLINE2 Then
                cDlg1Open.Title = ELS_4.LG(1342) & " ..."
                Filter = Filter & " (*evt4.db;*els4.db)|*evt4.db;*els4.db|"
                If USE_FBSQL Or XUSE_FBSQL Then
                    Filter = Filter & ELS_4.LG(1343)
                    Filter = Filter & " (*evt4.fdb;*els4.fdb)|*evt4.fdb;*els4.fdb|"
                End If
            Else
                cDlg1Open.Title = ELS_4.LG(1341) & " ..."
                Filter = Filter & " (*els4.db)|*els4.db|"
                If USE_FBSQL Or XUSE_FBSQL Then
                    Filter = Filter & ELS_4.LG(1343)
                    Filter = Filter & " (*els4.fdb)|*els4.fdb|"
                End If
            End If
            Filter = Filter & ELS_4.LG(345)

            Filter = Filter & " (*.*)|*.*"

            cDlg1Open.Filter = Filter
        End If


        ' Filter indexes start at 1, so 0 is moved to the first filter, and a later call keeps the
        ' index the user last chose.
        If cDlg1Open.FilterIndex = 0 Then
            cDlg1Open.FilterIndex = 1
        End If

        cDlg1Open.ShowReadOnly = False
        cDlg1Open.CheckFileExists = True
        cDlg1Open.CheckPathExists = True
        cDlg1Open.RestoreDirectory = True
        cDlg1Open.FileName = ""

        ' The dialog opens in the folder of the last stored EvtDbPath.
        cDlg1Open.InitialDirectory = ELS_4.Extract_Pathname(EvtDbPath)

        r1 = cDlg1Open.ShowDialog()
        DoEvents(False)

        If r1 <> System.Windows.Forms.DialogResult.OK Then
            EvtDbSearch = ""
            Exit Function
        End If


        ' EvtDbPath keeps only the folder, which Unload saves for the next session and Shown joins
        ' with "evt4.db".
        EvtDbPath = ELS_4.Add_BS(ELS_4.Extract_Pathname(cDlg1Open.FileName))
        FileName = cDlg1Open.FileName

        EvtDbSearch = FileName
    End Function

    ''' <summary>
    ''' Returns the values set by cmdOk_Click: the SelectDatum flags and the checked range.
    ''' </summary>
    Sub Get_DateSelect(ByRef SelectFlag As Integer, ByRef xVon As String, ByRef xBis As String)
        '=========================================================================================
        SelectFlag = SelectDatum

        xVon = xDateTimeVon
        xBis = xDateTimeBis
    End Sub

    Function Get_ErInfoSelectCount() As Integer
        '=======================================
        Get_ErInfoSelectCount = ErInfoSelCnt
    End Function

    Function Get_ErDeviceSelectCount() As Integer
        '=======================================
        Get_ErDeviceSelectCount = ErDeviceSelCnt
    End Function

    ''' <summary>
    ''' With DoEnable True (sort option 0), the event, range and event-info controls are unlocked as
    ''' they stand. With False, they are reset to all events, to the full range from DateTimeVon and
    ''' DateTimeBis with times 00:00 and 23:59, and to all event-info entries with no selection, and
    ''' then locked. chkErInfoDevAll is only disabled and keeps its state.
    ''' </summary>
    Private Sub Set_LfdNr_Controls(Optional ByVal DoEnable As Boolean = False)
        '=====================================================================
        If DoEnable Then
            cbEreignisNr.Enabled = True
            txtDatumVon.Enabled = True
            txtZeitVon.Enabled = True
            txtDatumBis.Enabled = True
            txtZeitBis.Enabled = True
            chkErInfoAll.Enabled = True
            lvEreignisInfo.Enabled = True
            chkErInfoDevAll.Enabled = True
        Else

            cbEreignisNr.SelectedIndex = 0
            cbEreignisNr.Enabled = False

            txtDatumVon.Text = Mid(DATABASE.DateTimeDbToGr(DateTimeVon.Value), 1, 10)
            txtDatumVon.Enabled = False

            txtZeitVon.Text = "00:00"
            txtZeitVon.Enabled = False


            txtDatumBis.Text = Mid(DATABASE.DateTimeDbToGr(DateTimeBis.Value), 1, 10)
            txtDatumBis.Enabled = False

            txtZeitBis.Text = "23:59"
            txtZeitBis.Enabled = False

            chkErInfoAll.CheckState = System.Windows.Forms.CheckState.Checked
            chkErInfoAll.Enabled = False

            lvEreignisInfo.UnSelectAll()
            lvEreignisInfo.Enabled = False

            '-----
            chkErInfoDevAll.Enabled = False
            '-----

        End If

    End Sub

    ''' <summary>
    ''' Reads the first and last EreignisDatum of quadalin.Ereignisse, widens them to whole days in
    ''' DateTimeVon and DateTimeBis, shows them in the range boxes and reads the lowest LfdNr.
    ''' DbError is only ever set here, never cleared, so callers pass it in as False.
    ''' </summary>
    Private Sub Set_MinMaxDatum(ByRef DbError As Boolean)
        '--------------------------------------------------
        Dim maxgrdatum As String
        Dim mingrdatum As String

        Dim tablename As String

        Dim fieldname As String

        mingrdatum = ""
        maxgrdatum = ""
        tablename = "quadalin.Ereignisse"
        fieldname = "EreignisDatum"

        If Not Get_MinMaxDatum(tablename, fieldname, mingrdatum, maxgrdatum) Then
            DbError = True
            Exit Sub
        End If

        'prepare xDateTime for comparing
        '-------------------------------

        DateTimeVon.Value = Mid(mingrdatum, 1, 11) & "00:00:00"
        ' Any time part of the stored values is dropped; only the first 11 characters are kept.
        DateTimeBis.Value = Mid(maxgrdatum, 1, 11) & "23:59:59"


        txtDatumVon.Text = Microsoft.VisualBasic.Left(DATABASE.DateTimeDbToGr(DateTimeVon.Value), 10)
        txtZeitVon.Text = "00:00"

        txtDatumBis.Text = Microsoft.VisualBasic.Left(DATABASE.DateTimeDbToGr(DateTimeBis.Value), 10)
        txtZeitBis.Text = "23:59"

        ' MinLfdNr drives the shortcut in DeviceNrInEreignisse.
        MinLfdNr = Get_Result(tablename, "min(LfdNr)", "", DbError)

    End Sub
    ''' <summary>
    ''' Fills the event-info list from quadalin.Ereignis_Infos, newest first and capped at
    ''' MaxListEntries rows. Each row shows the info text with icon 2, the StammNr padded to 6
    ''' (blank for 0), the KartenNr padded to STAMM1.KartenNrLen, the sortable date and, with
    ''' ShowMandant, the MandantNr. The Tag holds EreignisInfoNr. Field indexes into x1 follow the
    ''' order of the field list, starting at 1.
    ''' </summary>
    Private Sub Get_EreignisInfo_lv1(ByVal lv1 As skctrl4.ctrl_lv, ByRef DbError As Boolean)
        '====================================================================================

        Dim liX As System.Windows.Forms.ListViewItem

        Dim i As Integer

        Dim MaxRows, MaxFields As Integer

        Dim tablename, fieldname As String
        Dim wherecond As String

        Dim sortcond As String


        Dim RowCnt As Integer

        Dim LastRow As Boolean


        Dim x1(,) As String

        lv1.Clear(False)


        tablename = "quadalin.Ereignis_Infos"
        fieldname = "EreignisInfoNr,EreignisDatum,StammNr,KartenNr,EreignisInfo,MandantNr"

        wherecond = "where EreignisDatum is not null"
        sortcond = "order by EreignisDatum desc"

        '27.06.07
        If USER1.ZUGRIFFSRECHT(26) = 0 Then       'Bediener mit Personalzuordnung
            ' Operators whose ZUGRIFFSRECHT(26) is 0 only see entries with StammNr 0.
            wherecond = wherecond & " and StammNr=0"
        End If

        MaxRows = MaxListEntries
        MaxFields = 6

        ReDim x1(MaxRows, MaxFields)

        ' CheckMandant is set right before the read, as for the device list.
        CheckMandant = True
        If Not ReadXRowsXFields(tablename, fieldname, wherecond, sortcond, MaxFields, MaxRows, x1, 100, RowCnt, LastRow, 0, 0) Then

            x1 = Nothing
            DbError = True

            Exit Sub
        End If

        ' An empty result is no error: DbError stays False and the list stays empty.
        If RowCnt = 0 Then

            x1 = Nothing
            Exit Sub
        End If

        For i = 1 To RowCnt
            liX = lv1.ListItems.Add(x1(i, 5), 2)

            If x1(i, 3) = "0" Then
                liX.SubItems.Add("")
            Else
                liX.SubItems.Add(strSpaceS(x1(i, 3), 6))
            End If

            '20070824 start
            'changes for sqlserver - japan unicode

            liX.SubItems.Add(strSpaceS(x1(i, 4), STAMM1.KartenNrLen))

            liX.SubItems.Add(DATABASE.DateTimeDbToSort(x1(i, 2)))
            If ELS_4.ShowMandant Then
                liX.SubItems.Add(x1(i, 6))
            End If

            liX.Tag = x1(i, 1)

        Next i


        x1 = Nothing

        ' Reached only with at least one row, since an empty result returns earlier.
        xSetFocused(lv1.ListItems(0), False)
    End Sub
    ''' <summary>
    ''' Tells whether quadalin.Ereignisse holds at least one row for the device. The single DeviceNr
    ''' returned is compared as text with the requested number, so no row gives False. A failed read
    ''' sets DbError and returns False, and the caller then stops its loop.
    ''' </summary>
    Private Function DeviceNrInEreignisse(ByVal xDeviceNr As String, ByRef DbError As Boolean) As Boolean
        '=================================================================================================
        Dim RowCnt As Integer

        Dim tablename, fieldname As String
        Dim wherecond, sortcond As String

        Dim LastRow As Boolean

        Dim MaxRows, MaxFields As Integer

        Dim x1(,) As String

        DeviceNrInEreignisse = False


        '21.11.06
        '-----------------------------------------
        If MinLfdNr = 1 Then
            '22.02.12
            'there is no record in Ereignisse (NTLO/SCO)
            DeviceNrInEreignisse = True
            Exit Function
        End If


        tablename = "quadalin.Ereignisse"
        fieldname = "DeviceNr"

        wherecond = "where DeviceNr=" & xDeviceNr

        sortcond = ""


        MaxRows = 1
        MaxFields = 1

        ReDim x1(MaxRows, MaxFields)

        If Not ReadXRowsXFields(tablename, fieldname, wherecond, sortcond, MaxFields, MaxRows, x1, 100, RowCnt, LastRow, 0, 1) Then


            x1 = Nothing

            DbError = True
            Exit Function
        End If

        DeviceNrInEreignisse = x1(1, 1) = xDeviceNr

        x1 = Nothing
    End Function

    ''' <summary>
    ''' Fills the device list from the distinct rows of quadalin.VEreignis_Info_Devices, sorted by
    ''' type, description, reader and number. It keeps only devices that occur in
    ''' quadalin.Ereignisse. The buffer is sized by the row count of quadalin.Devices. Each kept row
    ''' shows the description with the icon for its DeviceTyp, the DeviceNr, the LeserNr padded to
    ''' DEVICE1.LeserNrLen and, with ShowMandant, the MandantNr. The Tag holds the DeviceNr.
    ''' </summary>
    Private Sub Get_EreigInfoDevice_lv1(ByVal lv1 As skctrl4.ctrl_lv, ByRef DbError As Boolean)
        '=======================================================================================
        Dim i As Integer

        Dim MaxRows, MaxFields As Integer

        Dim tablename, fieldname, sortcond As String
        Dim wherecond As String

        Dim liX As System.Windows.Forms.ListViewItem

        Dim IconIdx As Integer
        Dim RowCnt As Integer

        Dim xDeviceNr As String

        Dim LastRow As Boolean

        Dim x1(,) As String

        lv1.Clear(False)


        tablename = "quadalin.VEreignis_Info_Devices"
        fieldname = "distinct Devicenr,DeviceTyp,Beschreibung,LeserNr,MandantNr"
        wherecond = ""

        sortcond = "order by DeviceTyp,Beschreibung,LeserNr,DeviceNr"

        ' If the count fails, the list stays empty and DbError goes back to the caller.
        MaxRows = Get_Count("quadalin.Devices", "", 1, DbError)

        If DbError Then
            Exit Sub
        End If

        MaxFields = 5

        ReDim x1(MaxRows, MaxFields)

        CheckMandant = True

        If Not ReadXRowsXFields(tablename, fieldname, wherecond, sortcond, MaxFields, MaxRows, x1, 100, RowCnt, LastRow, 0, 0) Then

            x1 = Nothing
            DbError = True

            Exit Sub
        End If

        If RowCnt = 0 Then

            x1 = Nothing
            Exit Sub
        End If

        For i = 1 To RowCnt
            xDeviceNr = x1(i, 1)
            ' One query per device row: devices without events are left out, and a query error
            ' ends the loop, keeping the rows added so far.
            If DeviceNrInEreignisse(xDeviceNr, DbError) Then
                IconIdx = IconIdx_Device(x1(i, 2))
                liX = lv1.ListItems.Add(x1(i, 3), IconIdx)
                liX.SubItems.Add(xDeviceNr)
                liX.SubItems.Add(strSpaceS(x1(i, 4), DEVICE1.LeserNrLen))

                If ELS_4.ShowMandant Then
                    liX.SubItems.Add(x1(i, 5))
                End If

                liX.Tag = x1(i, 1)
            Else
                If DbError Then
                    Exit For
                End If
            End If
        Next i


        x1 = Nothing

        ' Rows can be filtered out here, so the list can be empty even when RowCnt is not, and the
        ' focus call needs its own check.
        If lv1.Count > 0 Then
            xSetFocused(lv1.ListItems(0), False)
        End If
    End Sub

    ''' <summary>
    ''' Checks the four range boxes in the order start date, start time, end date, end time, and
    ''' builds xVon with seconds :00 and xBis with seconds :59. With DoAction, each box gets the
    ''' normalized text from DateCheck or TimeCheck, and an invalid box beeps and takes focus.
    ''' Returns False at the first invalid box or when the end lies before the start; xVon may
    ''' already be set by then.
    ''' </summary>
    Private Function ZeitraumCheck(ByRef xVon As String, ByRef xBis As String, ByVal DoAction As Boolean) As Boolean

        Dim xcompvon, xcompbis As Int64

        ' von1 and bis1 hold the date and the time in turn for both ends; the start values are
        ' used up before they are reused for the end.
        Dim von1, bis1 As String

        von1 = ""
        bis1 = ""

        ZeitraumCheck = False

        If Not DateCheck(txtDatumVon.Text, von1) Then

            If DoAction Then
                BeepZ()
                txtDatumVon.Focus()

            End If

            Exit Function
        End If

        If DoAction Then
            txtDatumVon.Text = von1
        End If


        If Not TimeCheck(txtZeitVon.Text, bis1) Then
            If DoAction Then
                BeepZ()
                txtZeitVon.Focus()

            End If

            Exit Function
        End If

        If DoAction Then
            txtZeitVon.Text = bis1
        End If


        xVon = Date10ToDb(von1) & " " & bis1 & ":00"

        ' The date number and the 4-place time part are joined as text and read back by valL into
        ' one Int64 comparison key, with the date digits ahead of the time digits.
        xcompvon = valL(Date10ToInteger(von1) & str0(Time5ToInteger(bis1), 4))


        If Not DateCheck(txtDatumBis.Text, von1) Then
            If DoAction Then
                BeepZ()
                txtDatumBis.Focus()

            End If
            Exit Function
        End If

        If DoAction Then
            txtDatumBis.Text = von1
        End If

        If Not TimeCheck(txtZeitBis.Text, bis1) Then

            If DoAction Then
                BeepZ()
                txtZeitBis.Focus()

            End If

            Exit Function
        End If

        If DoAction Then
            txtZeitBis.Text = bis1
        End If

        xBis = Date10ToDb(von1) & " " & bis1 & ":59"

        xcompbis = valL(Date10ToInteger(von1) & str0(Time5ToInteger(bis1), 4))

        ' Equal keys pass; only an end before the start fails.
        If xcompbis < xcompvon Or xcompvon > xcompbis Then

            If DoAction Then
                BeepZ()
                txtDatumBis.Focus()

            End If

            Exit Function
        End If

        ZeitraumCheck = True

    End Function

    ''' <summary>
    ''' Switches to the database picked in cbDB. It is ignored while the form is still loading and
    ''' while another operation holds the busy cursor. The combo stays disabled during LoadEvtDb.
    ''' </summary>
    Private Sub cbDB_ClickX() Handles cbDB.ClickX

        Dim s1 As String

        If UnloadMode = CONSTS.UnloadModeEnum.ulLoading Then
            Exit Sub
        End If

        If MousePointer > 0 Then
            Exit Sub
        End If

        MousePointer = 11

        s1 = cbDB.SelectedItem

        ' Focus moves to cmdDB before the combo is disabled.
        xSetFocus(cmdDB, False)

        cbDB.Enabled = False

        LoadEvtDb(s1)

        cbDB.Enabled = True

        MousePointer = 0

    End Sub


    ''' <summary>
    ''' Group entries leave the all-entries box free, while choosing a single event forces all
    ''' event-info entries and locks the box. Nothing changes while the event-info list is empty.
    ''' </summary>
    Private Sub cbEreignisNr_ClickX() Handles cbEreignisNr.ClickX
        If UnloadMode = CONSTS.UnloadModeEnum.ulLoading Then
            Exit Sub
        End If

        If lvEreignisInfo.Count > 0 Then
            If cbEreignisNr.ListIndex > EventGroupIdx Then     '> Zutrittsgruppen
                chkErInfoAll.CheckState = System.Windows.Forms.CheckState.Checked
                chkErInfoAll.Enabled = False
            Else
                chkErInfoAll.Enabled = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Checking all devices selects sort option 0 and disables options 1 and 2. Unchecking enables
    ''' them again only when exactly one device is selected. The Enabled tests on optSort(2) skip
    ''' changes that are already in place.
    ''' </summary>
    Private Sub chkErInfoDevAll_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkErInfoDevAll.CheckStateChanged

        If chkErInfoDevAll.CheckState = System.Windows.Forms.CheckState.Checked Then
            If optSort(2).Enabled Then
                optSort(0).Checked = True
                optSort(1).Enabled = False
                optSort(2).Enabled = False
            End If
        Else
            If lvEreigInfoDevice.SelectCount = 1 Then
                If Not optSort(2).Enabled Then
                    optSort(1).Enabled = True
                    optSort(2).Enabled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets the user browse for an event database file. Picking the current file only shows an info
    ''' message, and a locked file stops the switch. Otherwise the file is listed in cbDB as
    ''' "evt4db:" plus its lower-cased path, reusing an existing entry, and is loaded through
    ''' LoadEvtDb.
    ''' </summary>
    Private Sub cmdDB_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDB.Click
        Dim xTitel As String
        Dim xEvtDbPath As String

        Dim i, IndexNew As Integer

        '---------------

        If MousePointer > 0 Then
            Exit Sub
        End If

        MousePointer = 11

        xEvtDbPath = EvtDbSearch()

        If xEvtDbPath = "" Then

            GoTo quit_search
        End If

        If StrEqual(xEvtDbPath, ActDbFile) Then
            xTitel = using1S(ELS_4.LG(1344), xEvtDbPath)
            ELS4_FCT.MsgBox1(xTitel, VB.MsgBoxStyle.Information + VB.MsgBoxStyle.OKOnly, "")
            GoTo quit_search
        End If

        ' The event connection is closed before FileIsLocked checks the new file.
        If EvtConnected Then
            EvtDisconnectQuadalin()
        End If

        If FileIsLocked(xEvtDbPath, True) Then

            GoTo quit_search
        End If


        ' Every entry this handler adds gets the same prefix and lower-casing, so picking a file
        ' again finds its earlier entry.
        xTitel = "evt4db:" & LCase(xEvtDbPath)

        IndexNew = -1
        For i = 0 To cbDB.ListCount - 1
            If StrEqual(cbDB.List(i), xTitel) Then
                IndexNew = i
                Exit For
            End If
        Next i

        If IndexNew >= 0 Then
            cbDB.SelectedIndex = IndexNew
        Else
            cbDB.SelectedIndex = cbDB.Items.Add(xTitel)
        End If

        LoadEvtDb(xTitel)

quit_search:

        MousePointer = 0

    End Sub

    ''' <summary>
    ''' Tag "cancel" marks the result, and ulCancel keeps FormClosing from starting the unload
    ''' timer.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Collects the selection and closes with OK. An unchecked all-entries box turns into a
    ''' selection count; with nothing selected, the box is set again from that count, and the list
    ''' scrolls to its first selected item only while the box stays unchecked. The range must pass
    ''' ZeitraumCheck, or the dialog stays open. Tag becomes "SEL" plus the ItemData of the event
    ''' entry, for example "SEL-1" for the first group entry or "SEL17" for event 17.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim xEvtNr As String
        Dim i As Integer


        ' The values are reset on every OK, so a second try after a range error starts clean.
        SelectDatum = 0

        ErInfoSelCnt = 0
        ErDeviceSelCnt = 0

        If chkErInfoAll.CheckState = CheckState.Unchecked Then
            ErInfoSelCnt = lvEreignisInfo.SelectCount
            chkErInfoAll.CheckState = CCheckBoxState(CBoolToAbsI(ErInfoSelCnt = 0))
        End If

        If chkErInfoAll.CheckState = CheckState.Unchecked Then
            For i = 0 To lvEreignisInfo.Count - 1
                If lvEreignisInfo.ListItems(i).Selected Then
                    lvEreignisInfo.ListItems(i).EnsureVisible()
                    Exit For
                End If
            Next
        End If

        '---------------------------------------------------------------------
        If chkErInfoDevAll.CheckState = CheckState.Unchecked Then
            ErDeviceSelCnt = lvEreigInfoDevice.SelectCount
            chkErInfoDevAll.CheckState = CCheckBoxState(CBoolToAbsI(ErDeviceSelCnt = 0))
        End If

        If chkErInfoDevAll.CheckState = CheckState.Unchecked Then
            With lvEreigInfoDevice
                For i = 0 To lvEreigInfoDevice.Count - 1
                    If lvEreigInfoDevice.ListItems(i).Selected Then
                        lvEreigInfoDevice.ListItems(i).EnsureVisible()
                        Exit For
                    End If
                Next
            End With
        End If

        '-----------------------------------------------------------------------


        If Not ZeitraumCheck(xDateTimeVon, xDateTimeBis, True) Then

            BeepZ()
            Exit Sub
        End If

        ' Example: with the start unchanged and the end narrowed, SelectDatum ends as 0 + 2 = 2;
        ' with both narrowed it is 1 + 2 = 3.
        If xDateTimeVon <> DateTimeVon.Value Then
            SelectDatum = 1
        End If

        If xDateTimeBis <> DateTimeBis.Value Then
            SelectDatum = SelectDatum + 2
        End If

        xEvtNr = cbEreignisNr.ItemData(cbEreignisNr.ListIndex)

        Me.Tag = "SEL" & xEvtNr
        ' ulOk keeps FormClosing from starting the unload timer when DialogResult closes the
        ' dialog.
        UnloadMode = CONSTS.UnloadModeEnum.ulOk

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' F1 without modifiers opens the help topic for this dialog through els4F.
    ''' </summary>
    Private Sub searchF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.Shift Or e.Control Or e.Alt Then
            Exit Sub
        End If

        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F1
                My.Forms.els4F.ShowHelpContextID(6310)
        End Select
    End Sub

    ''' <summary>
    ''' Loads the dialog data on the first Shown only: the date range, the event-info list and the
    ''' device list from the current connection, then EvtDbPath and the name of the current database
    ''' file. Any failure skips to the end with OK disabled. Every path ends in ulUser, which lets
    ''' the combo handlers run and sends a user close through the unload timer.
    ''' </summary>
    Private Sub searchF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        Dim DbError As Boolean

        If InitDone Then
            UnloadMode = CONSTS.UnloadModeEnum.ulUser
            Exit Sub
        End If
        InitDone = True

        Me.Refresh()

        MousePointer = 11
        ScreenMousePointer = 11

        cmdOk.Enabled = False
        cmdEsc.Enabled = False

        pause(100)


        Set_MinMaxDatum(DbError)
        If DbError Then
            GoTo quit_fromtop
        End If

        Get_EreignisInfo_lv1(lvEreignisInfo, DbError)
        If DbError Then
            GoTo quit_fromtop
        End If


        Get_EreigInfoDevice_lv1(lvEreigInfoDevice, DbError)
        If DbError Then
            GoTo quit_fromtop
        End If

        Dim s1 As String
        Dim p1, p2 As Integer


        ' The C5 config value takes precedence, and the registry value written by Unload is the
        ' fallback.
        EvtDbPath = Read_VarConfig("C5", DbError)

        If EvtDbPath = "" Then
            EvtDbPath = GetSetting(ELS_4.AppTitle, "Settings", DB_SERV & searchF_EvtDbPath, "")
        End If


        ' With USE_FBSQL, the .fdb filter is chosen unless EvtDbPath is set and holds an evt4.db
        ' file.
        If USE_FBSQL Then
            USE_FBSQLEVT = (EvtDbPath = "")



            If Not USE_FBSQLEVT Then
                s1 = EvtDbPath & "evt4.db"
                If Not ELS_4.FileExists(s1, False) Then
                    USE_FBSQLEVT = True
                End If

            End If
        Else
            USE_FBSQLEVT = False
        End If

        '-------------------------------------------------------------------------------
        'display actual db-file
        If ELS_4.SQLCLIENT Or USE_MSSQL Then
            ActDbFile = "..."
        ElseIf USE_FBSQL Then
            ActDbFile = Get_ODBC_SqlInfo(16)
            ' Drops a prefix that ends in the first colon when a drive path follows it. Example:
            ' "srv:C:\db\a.fdb" gives p1 = 4 and p2 = 6, so Mid from 5 leaves "C:\db\a.fdb".
            ' "C:\db\a.fdb" gives p1 = p2 = 2 and stays as it is. Without ":\", p2 is 0 and
            ' nothing changes.
            p1 = InStr(1, ActDbFile, ":", CompareMethod.Text)
            p2 = InStr(1, ActDbFile, ":\", CompareMethod.Text)
            If p1 < p2 Then
                s1 = ActDbFile
                ActDbFile = Mid(s1, p1 + 1)
            End If
        Else
            ActDbFile = ELS_4.Get_Field("", "db_property('File')", "", DbError, False)
        End If

        ' OK is enabled only when all three loads succeeded.
        cmdOk.Enabled = True

quit_fromtop:
        cmdEsc.Enabled = True


        xSetFocus(cmdOk, False)

        ScreenMousePointer = 0
        MousePointer = 0

        UnloadMode = CONSTS.UnloadModeEnum.ulUser


    End Sub

    ''' <summary>
    ''' While searchF_loaded is False, builds the dialog once under ulLoading: captions, event
    ''' entries, columns, sort options and the database combo. When searchF_loaded is already set,
    ''' it only scrolls the selected items of both lists back to the middle and focuses them. The
    ''' event combo gets the group entries first, tracked by EventGroupIdx, then the single events
    ''' from xEventDesc that fit the installed device families.
    ''' </summary>
    Private Sub searchF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        '+++++++
        Dim i As Integer

        Dim OptDeviceExists, OptHeatingExists, OptCardReaderExists As Boolean
        Dim OFCRExists As Boolean
        Dim OPCardReaderExists As Boolean
        Dim OpeningModeExists As Boolean
        Dim DbError As Boolean

        Dim xItemIndex As Integer
        Dim xDeviceExists As Boolean

        Dim PROCARDDEV, PROHOTELDEV As String
        Dim PROTRSMODECONTROL_PINPAD_DBL As Boolean
        Dim PROEVTSUPMASK As Boolean


        If searchF_loaded Then

            With lvEreignisInfo
                If .SelectCount > 0 Then
                    xItemIndex = .SelectedItems(0).Index
                    CenterListItemIndex(lvEreignisInfo, xItemIndex)
                    xSetFocused(.Items(xItemIndex), True)
                End If
            End With

            With lvEreigInfoDevice
                If .SelectCount > 0 Then
                    xItemIndex = .SelectedItems(0).Index
                    CenterListItemIndex(lvEreigInfoDevice, xItemIndex)
                    xSetFocused(.Items(xItemIndex), True)
                End If
            End With

            Exit Sub

        Else
            searchF_loaded = True

            UnloadMode = CONSTS.UnloadModeEnum.ulLoading

            CenterToParent()

            Me.Text = ELS_4.LG(630)

            frmSearch.Text = ELS_4.LG(631)

            lblEreignisNr.Text = ELS_4.LG(632) & " :"

            chkErInfoAll.Text = ELS_4.LG(634)

            '--
            chkErInfoDevAll.Text = ELS_4.LG(717)
            chkErInfoDevAll.Enabled = True

            ' Starts at -1 and rises once per group entry added, so it ends at the index of the
            ' last group entry. With both conditional groups and the infocard group left out, it
            ' ends at 3.
            EventGroupIdx = -1 'Index <= gruppe zutrittsereignisse

            With cbEreignisNr
                xItemIndex = .AddItem(ELS_4.LG(635), -1)
                .ItemData(xItemIndex) = -1 '635 = alle ereignisse

                incrI(EventGroupIdx, 1)


                '------------------------------------
                xItemIndex = .AddItem(ELS_4.LG(233), -1)
                .ItemData(xItemIndex) = -2 '233 = zutrittsgruppen

                incrI(EventGroupIdx, 1)


                'Bediener mit Personalzuordnung
                If USER1.ZUGRIFFSRECHT(26) = 15 Then
                    xItemIndex = .AddItem(ELS_4.LG(234), -1)
                    .ItemData(xItemIndex) = -3 '234 = sonderereignisse

                    incrI(EventGroupIdx, 1)
                End If

                xItemIndex = .AddItem(ELS_4.LG(235), -1)
                .ItemData(xItemIndex) = -4 '235 = wächterereignisse

                incrI(EventGroupIdx, 1)


                If Not ELS_4.V10_VERSION Then


                    xItemIndex = .AddItem(ELS_4.LG(236), -1)
                    .ItemData(xItemIndex) = -5 '236 = ereignisse infocard

                    incrI(EventGroupIdx, 1)

                End If

                xItemIndex = .AddItem(ELS_4.LG(237), -1)
                .ItemData(xItemIndex) = -6 '237 = kassenereignisse

                incrI(EventGroupIdx, 1)

                If USER1.ZUGRIFFSRECHT(26) = 15 And ELS_4.KOMGEH Then
                    xItemIndex = .AddItem(ELS_4.LG(636), -1)
                    .ItemData(xItemIndex) = -7 '636 = terminalereignisse

                    incrI(EventGroupIdx, 1)
                End If
            End With


            '-------------------------------------------------------

            OptDeviceExists = DeviceTypExists("'34'", DbError)
            ' Each later device-type query runs only while DbError is clear, so after a failure
            ' the remaining flags stay False.
            If Not DbError Then

                OPCardReaderExists = DeviceTypExists(AddHk("36"), DbError)
            End If

            If Not DbError Then

                OptHeatingExists = DeviceTypExists(AddHk("3C"), DbError)
            End If

            ' OFCRExists is set even after a query failure, from XXX_ACM_DEVICES and whatever
            ' value OptHeatingExists holds.
            OFCRExists = XXX_ACM_DEVICES Or OptHeatingExists

            If Not DbError Then
                OpeningModeExists = DeviceTypExists("'3E','3F'", DbError)

            End If

            If Not DbError Then

                ' The two PRO queries run only with XXX_PRO_DEVICES set.
                If XXX_PRO_DEVICES Then
                    PROCARDDEV = AddHk("22") & "," & AddHk("4B") & "," & AddHk("4F")

                    PROEVTSUPMASK = DeviceTypExists(PROCARDDEV, DbError)


                    If Not DbError Then
                        PROHOTELDEV = AddHk("4D") & "," & AddHk("4F")
                        PROTRSMODECONTROL_PINPAD_DBL = DeviceTypExists(PROHOTELDEV, DbError)

                    End If

                End If
            End If

            If Not DbError Then
                OptCardReaderExists = DeviceTypExists(AddHk("22") & "," & AddHk("4B"), DbError)
            End If


            '-------------------------------------------------------


            For i = 0 To 299
                ' Event numbers 0 to 299 are the candidates; a number is skipped when its
                ' description is empty or reads "(n)" for its own number.
                If xEventDesc(i) <> "" And xEventDesc(i) <> "(" & CStr(i) & ")" Then

                    xDeviceExists = False

                    ' A number is offered only when its case condition holds; numbers without a
                    ' case fall to Case Else and are never offered.
                    Select Case i
                        Case 0 'zugang gesperrt
                            xDeviceExists = XXX_ELS_DEVICES

                        Case 1, 2 'zugang nicht gestattet
                            xDeviceExists = XXX_V10_DEVICES _
                                Or XXX_OEM_DEVICES _
                                Or XXX_BUT_DEVICES _
                                Or OFCRExists _
                                Or XXX_PRO_DEVICES


                        Case 3 'profil
                            xDeviceExists = XXX_V10_DEVICES _
                                Or XXX_OEM_DEVICES _
                                Or OFCRExists _
                                Or XXX_PRO_DEVICES

                        Case 4 ' = 130

                        Case 5 'zuk gesperrt
                            xDeviceExists = XXX_BUT_DEVICES

                        Case 6 '2.taster

                            xDeviceExists = XXX_BUT_DEVICES

                        Case 10, 11, 12 '20070723 oem modus
                            xDeviceExists = XXX_OEM_DEVICES _
                                         Or XXX_BUT_DEVICES _
                                         Or OFCRExists _
                                         Or XXX_PRO_DEVICES

                        Case 13 '20091519 bedientaster
                            xDeviceExists = XXX_BUT_DEVICES

                        Case 14
                            xDeviceExists = XXX_OEM_DEVICES

                        Case 15 '20070723 oem card
                            xDeviceExists = XXX_OEM_DEVICES Or OFCRExists

                        Case 16, 17 'zuk u öffnen tr
                            xDeviceExists = XXX_ELS_DEVICES _
                                         Or XXX_V10_DEVICES _
                                         Or XXX_OEM_DEVICES _
                                         Or XXX_BUT_DEVICES _
                                         Or OFCRExists _
                                         Or XXX_PRO_DEVICES

                        Case 18 '20.07.2017 Nur Eintrittskontrolle
                            xDeviceExists = XXX_PRO_DEVICES

                        Case 19 '20.07.2017 Nur Austrittskontrolle, nicht Eintrittskontrolle mit Antipassback
                            xDeviceExists = XXX_PRO_DEVICES

                        Case 20 'Hotelsperre / Hotelrückgabe 20.07.2017, nur in Kombination mit Antipassback
                            xDeviceExists = XXX_PRO_DEVICES

                        Case 21 'Hoteldurchgang 20.07.2017
                            xDeviceExists = XXX_PRO_DEVICES

                        Case 22 '20.07.2017 Eintritts- / Austrittskontrolle
                            xDeviceExists = XXX_PRO_DEVICES


                        Case 23
                            xDeviceExists = OptHeatingExists Or OpeningModeExists Or XXX_PRO_DEVICES

                        Case 24, 25 '20130528 automatisches Öffnen / Rezeptionsöffnung
                            xDeviceExists = XXX_PRO_DEVICES


                        Case 26 'automatisch verschließen
                            xDeviceExists = OptHeatingExists Or OpeningModeExists

                        Case 27 'hand verschliessen
                            xDeviceExists = OpeningModeExists

                        Case 28 'manuell schalten
                            xDeviceExists = XXX_PRO_DEVICES

                        Case 29 'manuell schalten beendet
                            xDeviceExists = XXX_PRO_DEVICES

                        Case 30 'wfa + Direktaufzugseinbindung
                            xDeviceExists = OptCardReaderExists Or OptHeatingExists

                        Case 32 '05.04.2012
                            xDeviceExists = False

                        Case 33 '08.05.2012
                            xDeviceExists = False

                        Case 34 '20100301
                            xDeviceExists = XXX_ELS_DEVICES _
                                         Or XXX_OEM_DEVICES _
                                         Or XXX_BUT_DEVICES _
                                         Or XXX_ACM_DEVICES _
                                         Or XXX_PRO_DEVICES

                        Case 35 '20100301
                            xDeviceExists = XXX_ELS_DEVICES

                        Case 48 ' = 130    20.07.2017
                            xDeviceExists = True
                        Case 49 'kommunikationsfehler
                            xDeviceExists = XXX_ELS_DEVICES Or XXX_V10_DEVICES _
                                         Or XXX_OEM_DEVICES _
                                         Or OFCRExists _
                                         Or XXX_PRO_DEVICES

                        Case 50 'zutrittsschalter kom störung ende 20070606
                            xDeviceExists = XXX_BUT_DEVICES

                        Case 51 'zutrittsschalter kom störung  20070606
                            xDeviceExists = XXX_BUT_DEVICES

                        Case 52 'eingang offen
                            xDeviceExists = OFCRExists Or XXX_PRO_DEVICES

                        Case 64 '20070708 OEM Antrieb defekt
                            xDeviceExists = XXX_ELS_DEVICES _
                                            Or XXX_V10_DEVICES _
                                            Or XXX_OEM_DEVICES _
                                            Or XXX_BUT_DEVICES _
                                            Or OFCRExists _
                                            Or XXX_PRO_DEVICES

                        Case 65 'meldung elsbut

                            xDeviceExists = XXX_BUT_DEVICES
                        Case 66
                            xDeviceExists = XXX_BUT_DEVICES
                        Case 67
                            xDeviceExists = XXX_BUT_DEVICES
                        Case 68 '20090513 nicht erreicht ende
                            xDeviceExists = XXX_BUT_DEVICES Or XXX_PRO_DEVICES
                        Case 69 '20090513 debug nicht erreicht
                            xDeviceExists = XXX_BUT_DEVICES And DO_DEBUGMODE
                        Case 70 '20090514 Ereignis für nicht erreicht 15
                            xDeviceExists = XXX_BUT_DEVICES
                        Case 71 '20090514 Ereignis für nicht erreicht 10
                            xDeviceExists = XXX_BUT_DEVICES And DO_DEBUGMODE
                        Case 72 '20090514 Ereignis für nicht erreicht 5
                            ' And binds tighter than Or here, so events 72 and 73 are offered for
                            ' XXX_PRO_DEVICES alone, or for XXX_BUT_DEVICES in debug mode.
                            xDeviceExists = XXX_BUT_DEVICES And DO_DEBUGMODE Or XXX_PRO_DEVICES
                        Case 73 '20090514 Ereignis für nicht erreicht 0
                            xDeviceExists = XXX_BUT_DEVICES And DO_DEBUGMODE Or XXX_PRO_DEVICES

                        Case 80 '20120218 dateiablage
                            xDeviceExists = XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_PTG_DEVICES Or OFCRExists Or PROEVTSUPMASK
                        Case 81 'elsbut Licht Status
                            xDeviceExists = XXX_ELS_DEVICES Or XXX_BUT_DEVICES
                        Case 82 'Licht Status 17
                            xDeviceExists = XXX_OEM_DEVICES Or XXX_PTG_DEVICES Or OFCRExists Or PROEVTSUPMASK
                        Case 83 'Licht Status 18
                            xDeviceExists = XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_PTG_DEVICES Or OFCRExists Or PROEVTSUPMASK

                            '''erlaubt ereignisse erneut zu verwenden
                        Case 96 To 103 'NTLO
                            xDeviceExists = XXX_ELS_DEVICES

                        Case 104, 105 'nach deaktivierung aktivierung ende 25.05.2010
                            xDeviceExists = XXX_OEM_DEVICES Or OFCRExists
                            '---------------------------


                        Case 128 '20070522 eigenes Mandant (99)
                            ' Events 128 to 131 also need ZUGRIFFSRECHT(26) to equal 15; otherwise
                            ' they stay off.
                            If USER1.ZUGRIFFSRECHT(26) = 15 Then
                                xDeviceExists = True
                            End If

                        Case 129, 130, 131

                            If USER1.ZUGRIFFSRECHT(26) = 15 Then
                                xDeviceExists = XXX_ELS_DEVICES
                            End If

                        Case 132, 133 '20090120 '20070823
                            xDeviceExists = XXX_V10_DEVICES
                            '----------------------------------------

                        Case 144 '20110701
                            xDeviceExists = XXX_ELS_DEVICES
                        Case 145 '20110810
                            xDeviceExists = XXX_ELS_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES

                        Case 146, 147
                            xDeviceExists = XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_PTG_DEVICES Or OFCRExists Or XXX_PRO_DEVICES

                        Case 148
                            xDeviceExists = XXX_BUT_DEVICES

                        Case 149
                            xDeviceExists = XXX_OEM_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES

                        Case 150

                            xDeviceExists = (PassControlOk And (OFCRExists Or XXX_PTG_DEVICES))
                        Case 151 '20171215
                            xDeviceExists = XXX_PRO_DEVICES And PRO_TRSMODE_INTELLIGENT

                        Case 160, 161
                            xDeviceExists = False

                        Case 162
                            xDeviceExists = XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or OFCRExists Or XXX_PRO_DEVICES

                        Case 163
                            xDeviceExists = XXX_OEM_DEVICES Or XXX_PTG_DEVICES Or OFCRExists Or PROEVTSUPMASK

                        Case 164
                            xDeviceExists = XXX_OEM_DEVICES Or XXX_ACM_DEVICES

                        Case 165
                            xDeviceExists = XXX_PRO_DEVICES

                        Case 166
                            xDeviceExists = XXX_PRO_DEVICES And PRO_TRSMODE_INTELLIGENT 'intelligent

                        Case 167
                            xDeviceExists = PROTRSMODECONTROL_PINPAD_DBL 'pinpad

                        Case 168
                            xDeviceExists = XXX_PRO_DEVICES

                        Case 174, 175
                            xDeviceExists = OptHeatingExists

                        Case 176, 177
                            xDeviceExists = XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES

                        Case 178
                            xDeviceExists = XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES

                        Case 179
                            xDeviceExists = XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES

                        Case 180
                            xDeviceExists = XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES

                        Case 181, 182
                            xDeviceExists = XXX_ELS_DEVICES

                        Case 183, 184
                            xDeviceExists = XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES

                        Case 192, 193
                            xDeviceExists = XXX_ELS_DEVICES Or XXX_PTG_DEVICES

                        Case 194, 195
                            xDeviceExists = XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or OFCRExists

                        Case 196
                            xDeviceExists = XXX_ELS_DEVICES

                        Case 198
                            xDeviceExists = XXX_V10_DEVICES

                        Case 201, 202
                            xDeviceExists = XXX_ELS_DEVICES Or XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES

                        Case 203
                            xDeviceExists = XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES

                        Case 204 To 206
                            xDeviceExists = PROEVTSUPMASK

                        Case 207
                            xDeviceExists = OptHeatingExists


                        Case 210, 211
                            xDeviceExists = PROEVTSUPMASK


                        Case 218, 219
                            xDeviceExists = OptDeviceExists Or OPCardReaderExists


                        Case 220

                            xDeviceExists = OFCRExists Or PROTRSMODECONTROL_PINPAD_DBL

                        Case 221

                            xDeviceExists = OFCRExists


                        Case 227 To 231 'BDE-production

                            xDeviceExists = True


                        Case 233 'bde
                            xDeviceExists = XXX_PTG_DEVICES

                        Case 234 'bdemanuell / bdenachtrag
                            xDeviceExists = XXX_PTG_DEVICES Or OptDeviceExists


                        Case 237 'heizung
                            xDeviceExists = XXX_PTG_DEVICES


                        Case 240 'vzae
                            xDeviceExists = XXX_PTG_DEVICES
                        Case 241 ' vzag
                            xDeviceExists = XXX_PTG_DEVICES
                        Case 242 ' vzac
                            xDeviceExists = XXX_PTG_DEVICES
                        Case 243 ' vzaa
                            xDeviceExists = XXX_PTG_DEVICES


                        Case 248 'entsperre
                            xDeviceExists = XXX_PTG_DEVICES

                        Case 249 ' entsperre aufzu
                            xDeviceExists = XXX_PTG_DEVICES Or OptDeviceExists


                        Case 250 ' entsperre aufzu codeerhalt

                            xDeviceExists = (XXX_PTG_DEVICES Or OptDeviceExists) And PassControlOk


                        Case 256 'trs-done /if later needed
                            xDeviceExists = True

                        Case 257, 258
                            xDeviceExists = ELSLINE_ONLINE2

                        Case 280, 281 'Eintrittsbereich 05.03.2019
                            xDeviceExists = XXX_ELS_DEVICES Or XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES

                        Case Else
                            xDeviceExists = False
                    End Select


                    If xDeviceExists Then
                        ' The entry text is the str0 form of the number at width 3, followed by
                        ' the description. ItemData holds the plain event number, which
                        ' cmdOk_Click puts into Tag.
                        xItemIndex = cbEreignisNr.AddItem(str0(i, 3) & " - " & xEventDesc(i), -1)
                        cbEreignisNr.ItemData(xItemIndex) = i
                    End If
                End If

            Next


            ' The first entry, for all events, is the default.
            cbEreignisNr.SelectedIndex = 0

            lblVonBis.Text = ELS_4.LG(637) & " :"

            txtDatumVon.Text = ""
            txtZeitVon.Text = ""
            txtDatumBis.Text = ""
            txtZeitBis.Text = ""


            With lvEreignisInfo
                .SmallIcons = imgEreigInfo16

                .ColumnHeaders.Add((ELS_4.LG(633)), CPixelsX(3405))
                .ColumnHeaders.Add((ELS_4.LG(359)), CPixelsX(945), HorizontalAlignment.Center)
                '20070824 changes for sqlserver-japan unicode
                .ColumnHeaders.Add((karte), CPixelsX(STAMM1.KartenNrLen * TwXpix1), HorizontalAlignment.Center)

                .ColumnHeaders.Add((ELS_4.LG(638)), CPixelsX(1785))
                If ELS_4.ShowMandant Then

                    ' With ShowMandant the first column shrinks from 3405 to 2720, which frees the
                    ' 685 given to the MandantNr column; the device list below does the same.
                    .ColumnHeaders.Item(0).Width = CPixelsX(2720)


                    .ColumnHeaders.Add((ELS_4.LG(291)), CPixelsX(685), HorizontalAlignment.Center)
                    '18.04.2002
                End If

                .FitColumnWidth1(1, 2720)

            End With


            With lvEreigInfoDevice
                .SmallIcons = els4F.imgSmallIcons

                .ColumnHeaders.Add((ELS_4.LG(255)), CPixelsX(3405))

                .ColumnHeaders.Add((ELS_4.LG(169)), CPixelsX(945), HorizontalAlignment.Center)
                .ColumnHeaders.Add((ELS_4.leser), CPixelsX(1200), HorizontalAlignment.Center)

                If ELS_4.ShowMandant Then
                    '18.04.2002

                    .ColumnHeaders.Item(0).Width = CPixelsX(2720)


                    .ColumnHeaders.Add((ELS_4.LG(291)), CPixelsX(685), HorizontalAlignment.Center)
                End If

                .FitColumnWidth1(1, 2720)

                .Enabled = True

            End With

            frmSort.Visible = True
            frmSort.Text = ELS_4.LG(974)


            optSort(0).Text = ELS_4.LG(639)

            ' With any device family beyond the ELS flags, optSort(1) is hidden and optSort(2)
            ' moves up to 360 below optSort(0).
            If XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_PTG_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES Then


                optSort(1).Visible = False

                optSort(2).Text = ELS_4.LG(641) 'anwesenheitsliste

                optSort(2).Top = CPixelsY(CTwipsY(optSort(0).Top) + 360)

            Else

                optSort(1).Text = ELS_4.LG(641) & " - " & ELS_4.LG(1149)
                optSort(2).Text = ELS_4.LG(641) & " - " & ELS_4.LG(1150)
            End If


            ' Options 1 and 2 start disabled and are enabled only when exactly one device is
            ' selected.
            optSort(1).Enabled = False '{list fieldsizes adjusted}   '''01/23/03 umbau
            optSort(2).Enabled = False

            '-----------------------------------------------

            cmdOk.Text = ELS_4.LG(97)
            cmdEsc.Text = ELS_4.LG(10)
            ' cmdEsc_Click closes the dialog after setting ulCancel: a DialogResult of the button itself
            ' (set by CancelButton) makes Mono raise FormClosing before the Click, in ulUser mode.
            cmdEsc.DialogResult = Windows.Forms.DialogResult.None

            'search db
            '--------------

            frmDB.Text = ""
            lblDB.Text = ELS_4.LG(1340) & " :"

            ' DB_START is always the first entry and starts selected; LoadEvtDb treats it as the
            ' database already connected.
            cbDB.Items.Add(DB_START)
            cbDB.SelectedIndex = 0


            '============================================
            cmdDB.Text = "..."
            If USE_MSSQL Then

                If ELS_4.ELSLINE_ONLINE2 Then
                    Dim s2 As String
                    ' Replace with a count of 1 and text compare changes only the first ":els4" in
                    ' DB_START to ":evt4". With MSSQL, databases are chosen from the combo only,
                    ' so cmdDB is hidden.
                    s2 = Replace(DB_START, ":els4", ":evt4", , 1, CompareMethod.Text)
                    cbDB.Items.Add(s2)

                End If
                cmdDB.Visible = False

            Else
                If ELS_4.ELSLINE_ONLINE2 Then
                    ToolTip1.SetToolTip(cmdDB, " " & ELS_4.LG(1342) & " ... ")
                Else
                    ToolTip1.SetToolTip(cmdDB, " " & ELS_4.LG(1341) & " ... ")
                End If

            End If
            '============================================

            cbDB.Enabled = Not (ELS_4.mandant.MandantSel)
            ' While ELS_4.mandant.MandantSel is set, the database cannot be switched.
            cmdDB.Enabled = Not (ELS_4.mandant.MandantSel)
        End If


    End Sub
	
	''' <summary>
	''' A close started in ulUser mode is turned into the timer-driven Unload. Closes after OK or
	''' Esc, or from Unload itself, carry another mode and pass through.
	''' </summary>
	Private Sub searchF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '================================================================================================================================================
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            StartUnloadTimer()
        End If
	End Sub
	
	''' <summary>
	''' Clearing searchF_loaded makes the next instance's Load do the full setup.
	''' </summary>
	Private Sub searchF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        '=========================================================================================================================
		searchF_loaded = False
    End Sub


    ''' <summary>
    ''' A click on the device list unchecks all devices, which runs
    ''' chkErInfoDevAll_CheckStateChanged. Sort options 1 and 2 are then enabled only for exactly
    ''' one selected device; otherwise the choice falls back to option 0.
    ''' </summary>
    Private Sub lvEreigInfoDevice_ClickX() Handles lvEreigInfoDevice.ClickX
        With lvEreigInfoDevice
            If chkErInfoDevAll.CheckState = CheckState.Checked Then
                chkErInfoDevAll.CheckState = CheckState.Unchecked
            End If
            If .SelectCount = 1 Then
                If Not optSort(2).Enabled Then '20130826
                    optSort(1).Enabled = True
                    optSort(2).Enabled = True
                End If
            Else
                If optSort(2).Enabled Then '20130826
                    optSort(0).Checked = True '28.04.03
                    optSort(1).Enabled = False
                    optSort(2).Enabled = False
                End If
            End If
        End With


    End Sub

    ''' <summary>
    ''' A double-click acts as the OK button, on either list.
    ''' </summary>
    Private Sub lvEreigInfoDevice_DblClick() Handles lvEreigInfoDevice.DblClick
        cmdOk_Click(cmdOk, New System.EventArgs())
    End Sub
    '-

    Private Sub lvEreigInfoDevice_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvEreigInfoDevice.xStartFind
        ' f2 is the finder for this list; findlvF_loaded is set to True for the list that raised
        ' the event.
        Find_lv(Me, f2, lvEreigInfoDevice, FindNext)
        findlvF_loaded = True
    End Sub

    Private Sub lvEreignisInfo_DblClick() Handles lvEreignisInfo.DblClick
        cmdOk_Click(cmdOk, New System.EventArgs())
    End Sub


    Private Sub lvEreignisInfo_ClickX() Handles lvEreignisInfo.ClickX


        If cbEreignisNr.Items.Count > 0 Then
            ' An index above the last group entry is a single event, and clicking an event-info
            ' entry sets the choice back to all events.
            If cbEreignisNr.ListIndex > EventGroupIdx Then
                cbEreignisNr.ListIndex = 0
            End If
        End If

        ' Clicking an event-info entry switches from all entries to the selection.
        If chkErInfoAll.CheckState = CheckState.Checked Then
            chkErInfoAll.CheckState = CheckState.Unchecked
        End If


    End Sub
    '-

    Private Sub lvEreignisInfo_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvEreignisInfo.xStartFind
        Find_lv(Me, f1, lvEreignisInfo, FindNext)
        findlvF_loaded = True
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both for the option losing the check and for the one gaining it, and
    ''' only the gaining one acts. Option 0 unlocks the range and selection controls, while options
    ''' 1 and 2 reset and lock them.
    ''' </summary>
    Private Sub optSort_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSort.CheckedChanged

        Dim Index As Integer = optSort.GetIndex(CType(sender, System.Windows.Forms.RadioButton))


        If CType(sender, System.Windows.Forms.RadioButton).Checked Then

            If Index = 0 Then
                Set_LfdNr_Controls(True)
            Else
                Set_LfdNr_Controls(False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' MouseDown sets the Tag to "cancel" before focus arrives, and GotFocus and LostFocus turn it
    ''' back to "ok", so "cancel" lasts only between a mouse press and the focus change it causes;
    ''' the three other boxes work the same way.
    ''' </summary>
    Private Sub txtDatumBis_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumBis.GotFocus
        If CStr(txtDatumBis.Tag) = "cancel" Then

            txtDatumBis.Tag = "ok"

        End If

    End Sub

    Private Sub txtDatumBis_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumBis.LostFocus
        txtDatumBis.Tag = "ok"
    End Sub

    Private Sub txtDatumBis_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtDatumBis.MouseDown
        txtDatumBis.Tag = "cancel" '20040613

    End Sub

    Private Sub txtDatumVon_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumVon.GotFocus
        If CStr(txtDatumVon.Tag) = "cancel" Then

            txtDatumVon.Tag = "ok"

        End If
    End Sub

    Private Sub txtDatumVon_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumVon.LostFocus
        txtDatumVon.Tag = "ok"
    End Sub

    Private Sub txtDatumVon_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtDatumVon.MouseDown
        txtDatumVon.Tag = "cancel" '20040613

    End Sub

    Private Sub txtZeitBis_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZeitBis.GotFocus
        If CStr(txtZeitBis.Tag) = "cancel" Then

            txtZeitBis.Tag = "ok"

        End If
    End Sub

    Private Sub txtZeitBis_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZeitBis.LostFocus
        txtZeitBis.Tag = "ok"
    End Sub

    Private Sub txtZeitBis_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtZeitBis.MouseDown
        txtZeitBis.Tag = "cancel" '20040613

    End Sub

    Private Sub txtZeitVon_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZeitVon.GotFocus
        If CStr(txtZeitVon.Tag) = "cancel" Then

            txtZeitVon.Tag = "ok"

        End If
    End Sub

    Private Sub txtZeitVon_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZeitVon.LostFocus
        txtZeitVon.Tag = "ok"
    End Sub

    Private Sub txtZeitVon_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtZeitVon.MouseDown
        txtZeitVon.Tag = "cancel" '20040613

    End Sub

    ''' <summary>
    ''' Disabling the timer first makes it fire once per StartUnloadTimer.
    ''' </summary>
    Private Sub UnloadTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UnloadTimer.Tick
        '-------------------------------------------------------------------------------------------------------------------------
        UnloadTimer.Enabled = False
        Unload()
    End Sub
End Class
