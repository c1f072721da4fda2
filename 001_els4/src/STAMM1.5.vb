Option Strict Off
Option Explicit On

Imports skctrl4.modConst


Partial Module STAMM1

    ''' <summary>
    ''' Fills the shared selectF list with one header row per Stamm type 0 to 4 that is enabled and
    ''' for which the user holds right bit 2, and under them every record whose TransponderTyp is
    ''' TTYP_UNDEFINIERT, limited to those types, then shows selectF modally.
    ''' </summary>
    Public Sub Get_TTyp_Undefiniert(ByVal tTyp As String, ByVal tSNr As String, ByVal KartenBez As String)

        Dim T_N_BEZ As String = using2S("<#.#>", tTyp, tSNr)
        Dim ImgIndex As Integer

        ' The title text and ImgIndex are chosen from tTyp; every record row added later uses that
        ' one ImgIndex, while the type header rows use image 2.
        With selectF

            If tTyp = TTYP_BUTLER Then
                .Text = using1S(LG(1249), Format2(T_N_BEZ, KartenBez))
                ImgIndex = 20
            Else
                .Text = using1S(LG(551), Format2(T_N_BEZ, KartenBez))
                Select Case tTyp
                    Case "00"
                        ImgIndex = 25
                    Case "01"
                        ImgIndex = 26
                    Case "02"
                        ImgIndex = 22
                    Case "03"
                        ImgIndex = 23
                    Case TTYP_HITAG_S
                        ImgIndex = 27
                    Case TTYP_EM_1
                        ImgIndex = 31
                    Case TTYP_EM_2
                        ImgIndex = 32
                    ' Any transponder type not listed above falls back to image 5.
                    Case Else
                        ImgIndex = 5

                End Select

            End If

            .lblSelect.Text = ""
            .lvSelect.Clear(True)
            ' The single column is sized 23 pixels narrower than the list view.
            .lvSelect.ColumnHeaders.Add("", .lvSelect.Width - 23, HorizontalAlignment.Left)
            .lvSelect.MultiSelect = False

        End With

        ' Header keys have the form S-mandant-type-000000, so each header sorts ahead of the
        ' record keys of the same type, which share its prefix.
        Dim key As String = "S-000-00-000000"
        Dim TestField As String = ""
        Dim n_testField As Integer = 0

        Dim xText As String

        ' TestField collects the quoted two-digit type numbers for the SQL IN clause; for example,
        ' if types 0 and 2 pass the checks, it becomes '00','02' and n_testField becomes 2.
        For stamm_typnr As Short = 0 To 4
            With els4F
                If My.Forms.els4F(.mStamm_Typen(stamm_typnr)) Then
                    If .mStamm_Typen(stamm_typnr).Enabled = True Then
                        ' Rights are indexed from N_TTYP_BUTLER plus the type number; bit 2 is the
                        ' same bit Handle_Stamms checks before inserting a record of that type.
                        If (ZUGRIFFSRECHT(N_TTYP_BUTLER + stamm_typnr) And 2) > 0 Then
                            xText = Space(16) & using1S(LG(552), xFeld(stamm_typnr, 4))
                            key = using2S("S-#-#-000000", str0(mandant.MandantNr, 3), str0(stamm_typnr, 2))
                            selectF.lvSelect.ListItems.Add(key, xText, 2)

                            TestField = AddByComma(TestField, "'" & str0(stamm_typnr, 2) & "'")
                            n_testField += 1
                        End If
                    End If
                End If
            End With
        Next stamm_typnr

        Dim sql_stmt, sql_append, sql_Table, sql_fields As String
        Dim n_max, idx, x_, n_read As Integer
        Dim EOF_Reached As Boolean

        sql_Table = "quadalin.VStamms"
        sql_stmt = using1S("where TransponderTyp='#'", TTYP_UNDEFINIERT)

        ' n_max is used both as the row count and as the first array bound, so rows are read into
        ' indexes 1 to n_read.
        n_max = Get_Count(sql_Table, sql_stmt, 0, EOF_Reached)

        ' If the count query ends this way, the routine returns before the dialog opens.
        If EOF_Reached Then Exit Sub
        ' If no undefined records exist or no type passed the checks, the dialog still opens, with
        ' only the header rows or empty.
        If n_max > 0 And n_testField > 0 Then

            selectF.lblSelect.Text = LG(553)

            ' The array width is N_TTYP_BUTLER, and the loop below reads MandantNr from that same
            ' column, so it relies on that index matching MandantNr, the tenth entry in
            ' sql_fields.
            x_ = N_TTYP_BUTLER

            Dim arrStamms(n_max, x_) As String

            sql_fields = "StammNr,StammTyp,ST_Beschreibung,KartenNr,Name,Vorname,Feld1,Feld2,Feld3,MandantNr"
            ' The IN list keeps out records of types the user cannot see, and this holds because
            ' TestField is not empty here.
            sql_stmt = sql_stmt & " and StammTyp in (" & TestField & ")"
            sql_append = "order by StammNr"
            CheckMandant = True
            If Not ReadXRowsXFields(sql_Table, sql_fields, sql_stmt, sql_append, _
                                    x_, n_max, arrStamms, 100, n_read, EOF_Reached, 0, 0) Then
                Exit Sub
            End If

            For idx = 1 To n_read

                ' Record keys use the mandant padded to three digits, the type from StammTyp and
                ' the raw StammNr; for example, mandant 1, type 02 and record 4711 give
                ' S-001-02-4711.
                key = using2S("S-#-#-", str0S(arrStamms(idx, N_TTYP_BUTLER), 3), arrStamms(idx, 2))
                key = key & arrStamms(idx, 1)

                xText = NameVorname(arrStamms(idx, 5), arrStamms(idx, 6)) & ", " & arrStamms(idx, 1)
                ' The type description is added only when more than one type is listed, because
                ' with a single type it would repeat on every row.
                If n_testField > 1 Then
                    xText = xText & ", " & RemoveShortCut(arrStamms(idx, 3))
                End If
                If arrStamms(idx, 4) = "" Then
                    xText = xText & ", " & arrStamms(idx, 4)
                Else
                    xText = xText & ", " & karte & ": " & arrStamms(idx, 4)
                End If
                ' Feld1 to Feld3 are always appended, even when they are empty.
                For x_ = 7 To 9
                    xText = xText & ", " & arrStamms(idx, x_)
                Next x_

                selectF.lvSelect.ListItems.Add(key, xText, ImgIndex)

            Next idx

        End If

        selectF.HelpContextID = Help_Context.STAMM_BEARBEITEN_TTYP_UNDEFINIERT
        selectF.ShowDialog()

        DoEvents(False)

    End Sub


    ''' <summary>
    ''' Returns one semicolon-separated CSV line with each value wrapped by AddChr34; StammNr 0
    ''' gives the header line, and any other value gives that record's data line.
    ''' </summary>
    Private Function Get_Stamm_CSVInfo(ByVal StammTypNrX As Integer, _
                                       ByVal StammNr As Integer, _
                                       ByRef DbError As Boolean) As String

        Dim x_, idx, n_flds, n_max, n_read As Integer
        Dim EOF_Reached As Boolean
        Dim sql_stmt, sql_Table, sql_select, erg As String

        ' A value of -1 means no specific type, and type 0 is then used for the custom field
        ' captions.
        If StammTypNrX = -1 Then
            StammTypNrX = 0
        End If

        ' The header has seven columns, matching the seven data values written below: Name,
        ' Vorname, KartenNr, Feld1 to Feld3 and TransponderSNr.
        If StammNr = 0 Then
            erg = AddChr34(LG(3)) & ";"
            erg = erg & AddChr34(LG(509)) & ";"
            erg = erg & AddChr34(karte) & ";"
            erg = erg & AddChr34(xFeld(StammTypNrX, 1)) & ";"
            erg = erg & AddChr34(xFeld(StammTypNrX, 2)) & ";"
            erg = erg & AddChr34(xFeld(StammTypNrX, 3)) & ";"
            erg = erg & AddChr34(LG(550))
            Return erg
        End If

        n_flds = 8
        n_max = 1

        sql_Table = "quadalin.Stamms"
        sql_select = "Name,Vorname,KartenNr,Feld1,Feld2,Feld3,TransponderSNr,TransponderTyp"
        sql_stmt = WhereStammNr(StammNr)

        Dim arrStamm(n_max, n_flds) As String

        ' Every cell is set to an empty string first, so a record that is not found yields empty
        ' fields.
        For idx = 0 To n_max
            For x_ = 0 To n_flds
                arrStamm(idx, x_) = ""
            Next x_
        Next idx

        ' A failed read sets DbError and returns an empty string; PrintCSV stops writing when this
        ' happens.
        If Not ReadXRowsXFields(sql_Table, sql_select, sql_stmt, "", _
                                n_flds, n_max, arrStamm, 0, n_read, EOF_Reached, 0, 0) Then
            DbError = True
            Return ""
        End If

        ' The serial number is blanked for transponders of undefined type; TransponderTyp itself
        ' only drives this test and is not written out.
        If arrStamm(1, 8) = TTYP_UNDEFINIERT Then arrStamm(1, 7) = ""

        erg = AddChr34(arrStamm(1, 1))

        ' The loop ends at n_flds - 1, so it writes columns 2 to 7 after Name and leaves out
        ' column 8.
        For x_ = 2 To n_flds - 1
            erg = erg & ";" & AddChr34(arrStamm(1, x_))
        Next x_

        Return erg
    End Function

    ''' <summary>
    ''' Asks for a target file, writes the CSV header and then one line per selected row of
    ''' els4F.lv1, and confirms with a message box.
    ''' </summary>
    Private Sub PrintCSV(ByVal StammTypNrX As Integer)

        Const axFILTER As String = " (*.csv)"

        Dim msg, nFileName, fName As String
        Dim dlgResult As DialogResult

        msg = LG(1508) & axFILTER

        With els4F
            .cDlg1Save.Title = msg & " ..."
            .cDlg1Save.Filter = using2S("#" & axFILTER & "|*.csv|# (*.*)|*.*", LG(1509), LG(345))
            .cDlg1Save.FilterIndex = 1

            .cDlg1Save.DefaultExt = "csv"
            .cDlg1Save.CheckPathExists = True
            .cDlg1Save.CheckFileExists = False
            .cDlg1Save.OverwritePrompt = True
            .cDlg1Save.RestoreDirectory = False
            .cDlg1Save.FileName = ""

            ' The last used CSV directory is kept in the application settings, with AppDir0 as the
            ' fallback.
            fName = GetSetting(AppTitle, "Settings", "CSV_Directory", AppDir0)
            .cDlg1Save.InitialDirectory = fName

            dlgResult = .cDlg1Save.ShowDialog()
            DoEvents(False)
            If dlgResult <> Windows.Forms.DialogResult.OK Then Exit Sub

            nFileName = .cDlg1Save.FileName

        End With

        ' The directory of the chosen file is stored as the next start directory, but only when a
        ' path can be taken from the name.
        fName = Extract_Pathname(nFileName)
        If fName <> "" Then
            SaveSetting(AppTitle, "Settings", "CSV_Directory", fName)
        End If

        ' A path whose second character is a colon, such as C:\..., starts with a drive letter, so
        ' the drive is switched before the directory.
        If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0)
        ChDir(AppDir0)

        ' From here on, any runtime error, including one while opening or writing the file, goes
        ' to ERR_PATH, which shows the error and then closes the file through EXIT1.
        On Error GoTo ERR_PATH

        Dim fh As Integer = FreeFile()
        Dim EOF_Reached As Boolean
        Dim DetailsOfStamm As String

        FileOpen(fh, nFileName, OpenMode.Output, OpenAccess.Write, OpenShare.Default, -1)

        ' The header is built with StammNr 0; the ByRef flag receives the DbError result of
        ' Get_Stamm_CSVInfo.
        DetailsOfStamm = Get_Stamm_CSVInfo(StammTypNrX, 0, EOF_Reached)

        If EOF_Reached Then
            GoTo EXIT1
        End If

        PrintLine(fh, DetailsOfStamm)

        With els4F.lv1
            Dim ItmX As ListViewItem
            Dim StammNr, idx As Integer

            For idx = 0 To .SelectCount - 1

                ItmX = .SelectedItems(idx)
                ' The record number is taken from the second part of the item name, split by
                ' tvlv_SplitX.
                StammNr = valI(tvlv_SplitX(ItmX.Name, 2))

                DetailsOfStamm = Get_Stamm_CSVInfo(StammTypNrX, StammNr, EOF_Reached)
                ' A read error stops the export at once; lines already written stay in the file,
                ' and no confirmation is shown.
                If EOF_Reached Then GoTo EXIT1
                If DetailsOfStamm <> "" Then
                    PrintLine(fh, DetailsOfStamm)
                End If
            Next idx

        End With

' Normal completion reaches this point by falling through after the loop.
EXIT2:  FileClose(fh)
        fh = 0

        ' The message box caption lists the selected items of lv2, taken from column 2 and joined
        ' with commas.
        msg = LG(1508) & ": " & els4F.lv2.SelectedItemsString(2, ",")
        DetailsOfStamm = using1S(LG(1510), nFileName)
        MsgBox(DetailsOfStamm, MsgBoxStyle.Information, msg)
        Exit Sub

EXIT1:
        If fh > 0 Then
            ' Errors are ignored while closing, so a handle that failed to open cannot raise again
            ' inside the error path.
            On Error Resume Next
            FileClose(fh)
            On Error GoTo 0
        End If
        Exit Sub

ERR_PATH:
        Call Display_ErrMsg(Err(), "STAMM1", "PrintCSV", nFileName, False)
        Resume EXIT1

    End Sub

    ''' <summary>
    ''' Dispatches a list action chosen by IdxMode; a StammTypNrX of -1 means no single Stamm type
    ''' is selected.
    ''' </summary>
    Public Function Handle_Stamms( _
            ByVal lv1 As skctrl4.ctrl_lv, _
            ByVal lv2 As skctrl4.ctrl_lv, _
            ByVal IdxMode As Integer, _
            ByVal StammTypNrX As Integer, _
            ByVal IsDropAction As Boolean _
            ) As Boolean

        Dim tStamm, i, StammNr As Integer
        Dim cx As Short
        Dim DbError, CANCEL_ACTION As Boolean
        Dim Stamm_Typ_Btn, BezeichnungStamm As String
        Dim ItmX As ListViewItem

        BezeichnungStamm = ""
        ' Only case 4 changes this value; on any GoTo VERLASSEN the return value is never
        ' assigned, so the function returns False, and the search list is not cleared.
        CANCEL_ACTION = True

        Select Case IdxMode

            Case 0

                If StammTypNrX = -1 Then
                    ' With no type given, the user picks one; if the type is still -1 afterwards,
                    ' the action is cancelled.
                    Call Select_StammTyp(StammTypNrX, BezeichnungStamm)
                    If StammTypNrX = -1 Then GoTo VERLASSEN
                End If

                ' Inserting needs right bit 2 for the type, editing needs bit 1 and deleting needs
                ' bit 8; with type -1, editing and deleting skip the check.
                If Not Check_Access(N_TTYP_BUTLER + StammTypNrX, 2) Then GoTo VERLASSEN
                Call Insert_Stamm(StammTypNrX)

            Case 1

                If StammTypNrX <> -1 Then
                    If Not Check_Access(N_TTYP_BUTLER + StammTypNrX, 1) Then GoTo VERLASSEN
                End If

                Stamm_Typ_Btn = SelectedKey
                Select Case Stamm_Typ_Btn
                    Case ""
                        BeepZ()
                    Case "multiselect"
                        ' The type number is passed to optionstammF through its Tag as a string.
                        optionstammF.Tag = CStr(StammTypNrX)
                        optionstammF.ShowDialog()

                        DoEvents(False)
                        optionstammF.Unload()

                    Case Else
                        StammNr = valI(Mid(SelectedKey, 6))

                        ' With no type selected, the record's StammTyp is read from the database;
                        ' otherwise the type is formatted as two digits.
                        If StammTypNrX = -1 Then
                            BezeichnungStamm = Get_Field("quadalin.Stamms", "StammTyp", "where StammNr=" & StammNr, DbError, False)
                            If DbError Then GoTo VERLASSEN
                        Else
                            BezeichnungStamm = str0(StammTypNrX, 2)
                        End If

                        Call Edit_Stamm(StammNr, BezeichnungStamm, False)
                End Select

            ' Records the selected record numbers together with their source type (lstItemIndex)
            ' for a later paste; paste is disabled until case 6 enables it again.
            Case 2

                Stamm_Typ_Btn = SelectedKey

                If Stamm_Typ_Btn = "" Then
                    BeepZ()
                    GoTo VERLASSEN
                End If

                ' In single mode only one entry is reserved, and the guard below stops after the
                ' first item even if several are selected.
                If Stamm_Typ_Btn = "multiselect" Then
                    lstItemCount = lv2.SelectCount
                Else
                    lstItemCount = 1
                End If
                lstItemIndex = StammTypNrX

                With els4F
                    .mEditX_Enabled(.mEdit_EditMode_Paste) = False
                    .tbToolBar.Items(N_TTYP_HITAG_S).Enabled = False
                End With

                ' lstItemStammNr is filled from index 1, so index 0 stays unused.
                ReDim lstItemStammNr(lstItemCount)

                tStamm = 0
                For i = 0 To lv2.SelectCount - 1

                    ItmX = lv2.SelectedItems(i)

                    incrI(tStamm, 1)
                    If tStamm > lstItemCount Then
                        Exit For
                    End If
                    lstItemStammNr(tStamm) = valI(Mid(ItmX.Name, 6))
                Next i

            Case 3

            Case 4

                ' After the type change, the stored selection is dropped, so it cannot be pasted a
                ' second time.
                CANCEL_ACTION = Change_StammTyp(lv1, lv2, StammTypNrX, IsDropAction)

                ReDim lstItemStammNr(0)
                lstItemCount = 0
                With els4F
                    .mEditX_Enabled(.mEdit_EditMode_Paste) = False
                    .tbToolBar.Items(N_TTYP_HITAG_S).Enabled = False
                End With

            Case 5
                If StammTypNrX <> -1 Then
                    If Not Check_Access(N_TTYP_BUTLER + StammTypNrX, 8) Then GoTo VERLASSEN
                End If

                Delete_Stamms_lv(lv1, lv2)

            Case 6

                ' Loading the lists needs a concrete type; -1 only produces a beep.
                If StammTypNrX = -1 Then
                    BeepZ()
                    GoTo VERLASSEN
                End If

                Call Get_Stamms_lv12(lv1, lv2, StammTypNrX, True)

                Call els4F.EnableCutAndPaste(StammTypNrX)
                With els4F
                    If .mEditX_Visible(.mEdit_EditMode_Paste) Then

                        ' Paste stays disabled when nothing is stored or when the type shown is
                        ' the type the records came from.
                        If lstItemCount <= 0 Or StammTypNrX = lstItemIndex Then
                            .mEditX_Enabled(.mEdit_EditMode_Paste) = False
                            .tbToolBar.Items(N_TTYP_HITAG_S).Enabled = False
                        End If
                        ' Exactly one type menu entry is checked: the one matching StammTypNrX.
                        ' With -1, none is checked.
                        For cx = 0 To 4
                            .mStamm_Typen(cx).Checked = StammTypNrX = cx
                        Next cx
                    End If
                End With

            Case 8

                printform01F.ShowDialog()
                DoEvents(False)
                printform01F.Unload()

            Case 14

                Call PrintCSV(StammTypNrX)

        End Select

        If searchstammF_loaded Then searchstammF.ClearFoundList()
        Handle_Stamms = CANCEL_ACTION

VERLASSEN:

    End Function

    ''' <summary>
    ''' Inserts a stay row into quadalin.Aufenthalt for a record and, when the insert call reports
    ''' RowsAffected, updates that record's rows as well; returns True only if every statement call
    ''' succeeded.
    ''' </summary>
    Public Function Insert_Aufenthalt(ByVal StammNr As Integer, _
                                      ByVal erDatum As String, _
                                      ByVal DeviceNr As Integer, _
                                      ByVal DeviceTyp As String, _
                                      ByVal DeviceSNr As String, _
                                      ByVal LeserNr As String, _
                                      ByVal DeviceDesc As String, _
                                      ByVal rzone As Integer, _
                                      ByVal rzdesc As String, _
                                      ByVal xName As String, _
                                      ByVal tTyp As String, _
                                      ByVal tSNr As String, _
                                      ByVal KartenNr As String, _
                                      ByVal DoCommit As Boolean) As Boolean

        Dim RowsAffected As Boolean
        Dim nName, sql_stmt, sql_fields, sql_table As String

        ' A name longer than 62 characters loses its first character, is cut to 60 characters and
        ' is then wrapped by AddHk; for example, 70 characters become 69, then 60, plus AddHk's
        ' wrapping.
        If Len(xName) > 62 Then
            nName = AddHk(StringMaxChars(Mid(xName, 2), 60))
        Else
            nName = xName
        End If

        ' Single quotes are doubled so these text values cannot end their SQL literals early;
        ' nName, tTyp and tSNr are inserted exactly as given, with no quotes added here.
        DeviceTyp = Replace(DeviceTyp, "'", "''")
        DeviceSNr = Replace(DeviceSNr, "'", "''")
        DeviceDesc = Replace(DeviceDesc, "'", "''")
        rzdesc = Replace(rzdesc, "'", "''")

        ' The values are positional, so their order has to match the column order of the table.
        sql_fields = StammNr & ","
        sql_fields = sql_fields & Convert_DateTime(erDatum) & ","
        sql_fields = sql_fields & DeviceNr & ",'"
        sql_fields = sql_fields & DeviceTyp & "','"
        sql_fields = sql_fields & DeviceSNr & "',"
        sql_fields = sql_fields & EncloseOrNull(LeserNr) & ",'"
        sql_fields = sql_fields & DeviceDesc & "',"
        sql_fields = sql_fields & rzone & ",'"
        sql_fields = sql_fields & rzdesc & "',"
        sql_fields = sql_fields & nName & ","
        sql_fields = sql_fields & tTyp & ","
        sql_fields = sql_fields & tSNr & ","
        sql_fields = sql_fields & EncloseOrNull(KartenNr)
        sql_table = "quadalin.Aufenthalt"
        sql_stmt = using2S("insert into # values(#)", sql_table, sql_fields)

        If Not SQL_ExecInsertStatement(TBL_AUFENTHALT, "", "", sql_stmt, -Stamm_Index.Aufenthalt_S, RowsAffected, "", -1, DoCommit) Then Exit Function
        If RowsAffected Then
            sql_fields = "Datum=" & Convert_DateTime(erDatum) & ","
            sql_fields = sql_fields & "DeviceNr=" & DeviceNr & ","
            sql_fields = sql_fields & "DeviceTyp='" & DeviceTyp & "',"
            sql_fields = sql_fields & "DeviceSerienNr='" & DeviceSNr & "',"
            sql_fields = sql_fields & "LeserNr=" & EncloseOrNull(LeserNr) & ","
            sql_fields = sql_fields & "DV_Beschreibung='" & DeviceDesc & "',"
            ' Room zone values are written only for zones 1 and 2; any other value leaves the
            ' stored zone unchanged.
            Select Case rzone
                Case 1, 2
                    sql_fields = sql_fields & "RaumzonenNr=" & rzone & ","
                    sql_fields = sql_fields & "RZ_Beschreibung='" & rzdesc & "',"
            End Select
            sql_fields = sql_fields & "Name_Vorname=" & nName & ","
            sql_fields = sql_fields & "TransponderTyp=" & tTyp & ","
            sql_fields = sql_fields & "TransponderSNr=" & tSNr & ","
            sql_fields = sql_fields & "KartenNr=" & EncloseOrNull(KartenNr)
            sql_stmt = using2S("update # set # ", sql_table, sql_fields)
            sql_stmt = sql_stmt & "where StammNr=" & StammNr
            ' Rows are rewritten only when their Datum is not later than erDatum or lies in the
            ' future, so a newer stored stay is not overwritten by an older one.
            sql_stmt = sql_stmt & " and (Datum <= " & Convert_DateTime(erDatum)
            sql_stmt = sql_stmt & " or Datum > now(*))"
            If Not SQL_ExecUpdateStatement(TBL_AUFENTHALT, "", "", sql_stmt, Stamm_Index.Aufenthalt, RowsAffected, "", -1, DoCommit) Then Exit Function
        End If
        Insert_Aufenthalt = True

    End Function

End Module
