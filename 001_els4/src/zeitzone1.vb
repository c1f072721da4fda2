' Manages the time zones stored in table quadalin.Zeitzonen. It lists them in combo boxes, list
' views and a presence table, inserts and edits them through dialogs, deletes them, and loads
' their schedules into the buffers of DC.dalbevio. UI keys carry the zone number after a
' two-character "Z-" prefix, so keys are parsed with Mid(key, 3). Zone 32 is special: it can be
' neither deleted nor edited here, and Prepare_Zeitzonen reads only zones below it and uses 32 as
' its end marker. Multi-delete relies on Delete_Zeitzone leaving the transaction open when
' DoCommit is False, so that one commit covers all rows.
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports ELS4_FCT
Imports ELS_4
Imports ONLINE
Imports skctrl4
Imports skguictrl4
Imports TVLV_FCT

Module ZEITZONE1

    ''' <summary>
    ''' Extra where clause used only by Get_Zeitzonen_cb and Get_Zeitzonen_lv12 to filter the zones
    ''' they show; the other reads in this module ignore it.
    ''' </summary>
    Public ZE32_xwhere As String
    ''' <summary>
    ''' Presence flags indexed directly by zone number, rebuilt from the table by Get_Zeitzonen_XX;
    ''' only indices 1 to 32 are ever set there.
    ''' </summary>
    Public ZzoneDa(32) As Boolean

    ''' <summary>
    ''' Deletes one zone given its list key. Returns True only when the row was found, the user
    ''' agreed (if abfragen) and the delete went through; every early exit leaves the default False.
    ''' With DoCommit False the caller owns the transaction and must commit or roll back.
    ''' </summary>
    Public Function Delete_Zeitzone(ByVal xKey As String, _
                                    ByVal abfragen As Boolean, _
                                    ByVal DoCommit As Boolean) As Boolean
        Dim sret As String
        Dim xKey_zzone As Integer

        ' The number is taken from the text after the two-character prefix, so "Z-07" yields the
        ' text "07" for valI.
        xKey_zzone = valI(Mid(xKey, 3))

        ' Zone 32 cannot be deleted; Edit_Zeitzone and Handle_Zeitzonen guard editing the same
        ' way.
        If xKey_zzone = 32 Then
            sret = LG(135)
            MsgBox1(sret, vbInformation, "")
            Exit Function
        End If

        Dim rows_cnt As Integer
        Dim cols_cnt As Integer
        cols_cnt = 3
        rows_cnt = 1
        Dim ra(,) As String
        ReDim ra(rows_cnt, cols_cnt)
        Dim tbl As String
        Dim Felder As String
        Dim Where1 As String
        Dim Sort As String
        tbl = "quadalin.Zeitzonen"
        Felder = "ZeitzonenNr,Beschreibung,MandantNr"
        Where1 = using1I("where ZeitzonenNr=#", xKey_zzone)
        Sort = ""
        Dim ret As Boolean
        Dim recs_ret As Integer
        Dim recs_da As Boolean
        ' Reads the single row for this zone to get its display text and MandantNr, both needed
        ' for the question and for SQL_ExecDeleteStatement.
        ret = ReadXRowsXFields(tbl, Felder, Where1, Sort, cols_cnt, rows_cnt, ra, 100, recs_ret, recs_da, 0, 0)
        If Not ret Then
            ra = Nothing
            Exit Function
        End If
        ' No matching row only produces a debug message with the where clause, and the function
        ' returns False.
        If recs_ret = 0 Then
            MsgBoxDbg(using1S(LG(136), Where1), vbExclamation, "")
            ra = Nothing
            Exit Function
        End If
        Dim zzone_txt As String
        zzone_txt = Format2(ra(1, 1), ra(1, 2))
        Dim Mandant_Nr As Integer
        Mandant_Nr = valI(ra(1, 3))
        ra = Nothing

        If abfragen Then
            sret = using1S(LG(137), zzone_txt)
            ' The default button is No, so pressing Enter cancels the delete.
            If MsgBox1(sret, vbQuestion + vbYesNo + vbDefaultButton2, "") <> vbYes Then Exit Function
        End If

        tbl = "quadalin.Zeitzonen"
        Dim Sqlstring As String
        ' The delete reuses the where clause of the read, so it removes exactly the row named in
        ' the question.
        Sqlstring = using2S("DELETE FROM # #", tbl, Where1)

        Dim ret_zero As Boolean
        If Not DATABASE.SQL_ExecDeleteStatement(ELS_4.TBL_ZEITZONE, "", zzone_txt, Sqlstring, -198, ret_zero, bediener, Mandant_Nr, DoCommit) Then Exit Function
        ' ret_zero means the delete was refused (-198) as the zone is still in use. The rollback
        ' happens only when this call owns the transaction.
        If ret_zero Then
            If DoCommit Then DATABASE.Rollback()
            sret = using1S(LG(138), zzone_txt)
            MsgBox1(sret, vbInformation, "")
            Exit Function
        End If
        ' Only a successful delete unloads stammF and gruppeF (when loaded); refused or cancelled
        ' deletes leave them open.
        If stammF_loaded Then
            stammF.Unload()
        End If
        If gruppeF_loaded Then
            gruppeF.Unload()
        End If
        Delete_Zeitzone = True
    End Function
    
    ''' <summary>
    ''' Deletes the selected zones of lv2 and removes them from both lists. With one selection
    ''' Delete_Zeitzone asks and commits by itself. With several, one question covers all of them,
    ''' each delete runs without commit, and a single Commit follows. If that commit fails,
    ''' everything is rolled back and the lists are reloaded so they match the table again.
    ''' </summary>
    Private Sub Delete_Zeitzonen_lv12(ByVal lv1 As ctrl_lv, _
                                      ByVal lv2 As ctrl_lv)
        Dim Ret As Boolean
        Dim i As Integer
        Dim CNT_Selected As Integer
        With lv2
            ' ListItems is zero-based, hence the i - 1 index.
            For i = 1 To .ListItems.Count
                If .ListItems(i - 1).Selected Then
                    CNT_Selected = CNT_Selected + 1
                End If
            Next i
        End With
        Dim answer As Integer
        Dim sret As String
        Dim xKey As String
        Dim strzone As String
        Select Case CNT_Selected
        Case Is = 0
            BeepZ()
        Case Is = 1
            xKey = lv2.SelectedItem.Name
            strzone = tvlvZzoneKey(xKey)
            If Delete_Zeitzone(xKey, True, True) Then
                els4F.Remove_lv1tv1(strzone)
                lv2.ListItems.RemoveAt(lv2.SelectedItem.Index)
                Ret = True
                Send_OnlineCmd("ZE", 0, 0, xKey, True, 0, False)
            End If
        Case Else
            sret = using1S(LG(139), els4F.lblTitle.Text)
            answer = MsgBox1(sret, vbQuestion + vbYesNo + vbDefaultButton2, "")
            If answer <> vbYes Then Exit Sub

            With lv2
                i = 0
                ' A manual Do loop is used because items are removed while iterating and the count
                ' changes.
                Do
                    i = i + 1
                    If i > .ListItems.Count Then Exit Do
                    If .ListItems(i - 1).Selected Then
                        xKey = .ListItems(i - 1).Name
                        strzone = tvlvZzoneKey(xKey)
                        If Delete_Zeitzone(xKey, False, False) Then
                            els4F.Remove_lv1tv1(strzone)
                            .ListItems.RemoveAt(.ListItems(i - 1).Index)
                            ' After RemoveAt, the next item moves into the current position.
                            ' Stepping i back makes the next pass look at it instead of skipping
                            ' it: with selected items at positions 1 and 2, the second becomes
                            ' position 1 and is still visited.
                            i = i - 1
                            Ret = True
                            Send_OnlineCmd("ZE", 0, 0, xKey, False, 0, False)
                        End If
                    End If
                Loop
            End With
            If Ret Then
                ' Ret is set only when at least one delete succeeded. On a failed commit, both
                ' lists are reloaded with -1 as the zone to reselect.
                If Not DATABASE.Commit() Then
                    DATABASE.Rollback()
                    '
                    '   Daten neu einlesen
                    Get_Zeitzonen_lv12(lv1, lv2, -1, False)
                End If
            Else
                ' No delete succeeded, so the rollback discards whatever the failed attempts left
                ' in the open transaction.
                DATABASE.Rollback()
            End If
        End Select
        ' After any successful delete, the title and status texts are reset and SelectedKey is
        ' cleared, so no removed key stays selected.
        If Ret Then
            els4F.lblTitle.Text = LG(140)
            Last_Edit = LG(141)
            Last_EditTitle = els4F.lblTitle.Text
            SelectedKey = ""
        End If
    End Sub
    
    ''' <summary>
    ''' Inserts a zone row with default schedules and a description built from LG(142) and the zone
    ''' number. The values are positional, so they must follow the column order of
    ''' quadalin.Zeitzonen: number, description, ZeitenString, ZeitenString2, timestamp, user, 0.
    ''' </summary>
    Public Function Insert_Zeitzone_Dummy(ByVal zzone As Integer, _
                                          ByVal uid As String, _
                                          ByVal DoCommit As Boolean) As Boolean

        Dim sret As String
        Dim ret_zero As Boolean
        Dim tbl As String
        Dim Sqlstring As String
        Dim Werte As String
        Dim zzeiten_string As String
        Dim zzeiten_string2 As String
        Dim i As Integer
        Dim Key As String
        sret = using1I(LG(142), zzone)

        zzeiten_string = ""
        ' Each day takes 24 characters: three intervals, each made of two four-digit times. The
        ' first interval is "0000" to "2359" and the other two are zeros, so 7 days give 168
        ' characters, the layout Prepare_Zeitzonen and Get_Zeitzonen_lv12 parse.
        For i = 1 To 7
            zzeiten_string = zzeiten_string & "00002359" & StringS("0", 16)
        Next i
        zzeiten_string2 = ""
        ' The second string holds 4 rows of the same 24-character layout, 96 characters, which is
        ' the exact length Prepare_Zeitzonen requires before it parses ZeitenString2.
        For i = 1 To 4
            zzeiten_string2 = zzeiten_string2 & "00002359" & StringS("0", 16)
        Next i

        Werte = zzone & ","
        Werte = Werte & AddHk(sret) & ","
        Werte = Werte & AddHk(zzeiten_string) & ","
        Werte = Werte & AddHk(zzeiten_string2) & ","
        ' now(*) is left unquoted so the database evaluates it as the change timestamp.
        Werte = Werte & "now(*),"
        Werte = Werte & AddHk(uid) & ","
        Werte = Werte & 0
        tbl = "quadalin.Zeitzonen"
        Sqlstring = using2S("insert into # values(#)", tbl, Werte)
        ' Key is built with Format2 from number and description, the same form Delete_Zeitzone
        ' uses for its zone text.
        Key = Format2(zzone, sret)
        If DATABASE.SQL_ExecInsertStatement(ELS_4.TBL_ZEITZONE, "", Key, Sqlstring, 0, ret_zero, uid, 0, DoCommit) Then
            Insert_Zeitzone_Dummy = True
        End If
    End Function
    
    ''' <summary>
    ''' Offers the free zone numbers 1 to 32 in selectF and, if one is chosen, opens zeitzoneF in
    ''' insert mode for it. Returns True only when both dialogs end with OK.
    ''' </summary>
    Public Function Insert_Zeitzone() As Boolean
        els4F.lv12_Unselect(False)
        Dim j As Integer
        Dim MandantNr As Integer
        Dim DataFound As Boolean
        Dim ids_cnt As Integer
        ids_cnt = 32
        Dim rows_cnt As Integer
        rows_cnt = 1
        Dim ra(,) As String
        ReDim ra(ids_cnt, rows_cnt)
        Dim tbl As String
        Dim Felder As String
        Dim Where1 As String
        Dim Sort As String
        Dim ret As Boolean
        Dim recs_ret As Integer
        Dim recs_da As Boolean
        tbl = "quadalin.Zeitzonen"
        Felder = "ZeitzonenNr"
        Where1 = ""
        Sort = "order by ZeitzonenNr asc"
        ' Here rows_cnt (1) is passed in the field-count position and ids_cnt (32) in the
        ' row-count position, matching the array shape ra(32, 1).
        ret = ReadXRowsXFields(tbl, Felder, Where1, Sort, rows_cnt, ids_cnt, ra, 100, recs_ret, recs_da, 0, 0)
        If Not ret Then
            ra = Nothing
            Exit Function
        End If
        Dim sret As String
        Dim key As String

        ' With 32 rows the table is full and no selection dialog is shown; the message passes 31
        ' to LG(144).
        If recs_ret = 32 Then
            sret = LG(143) & vbNewLine
            sret = sret & using1I(LG(144), 31)
            MsgBox1(sret, vbInformation, "")
            ra = Nothing
            Exit Function
        End If
        With selectF
            '
            '   Zzone in lv2 einfuegen
            .Text = LG(145)
            .lblSelect.Text = LG(146)
            .lvSelect.Clear(True)
            .lvSelect.ColumnHeaders.Add(LG(147), _
                                        .lvSelect.Width - 23, _
                                        HorizontalAlignment.Left)
            .lvSelect.MultiSelect = False
        End With
        ' For each number 1 to 32, a linear search of the result decides whether it is taken; the
        ' loop variable MandantNr is only a row index here. Free numbers get the key "Z-" plus
        ' str0(j, 2), so Mid(key, 3) yields the number again.
        For j = 1 To 32
            DataFound = False
            For MandantNr = 1 To recs_ret
                ' The comparison is on text, so the stored number must read exactly like CStr(j).
                If ra(MandantNr, 1) = CStr(j) Then
                    DataFound = True
                    Exit For
                End If
            Next MandantNr
            If Not DataFound Then
                key = using1S("Z-#", str0(j, 2))
                selectF.lvSelect.ListItems.Add(key, LG(119) & ": " & j, 14)
            End If
        Next j
        ra = Nothing

        selectF.HelpContextID = 4110
        Dim answer As DialogResult
        answer = selectF.ShowDialog()
        DoEvents(False)
        If answer = DialogResult.OK Then
            zeitzoneF.Tag = "insert"
            ' selectF.Tag is read as the chosen key, and Mid(.., 3) strips the prefix to get the
            ' zone number for zeitzoneF.
            zeitzoneF.ZZoneNr = valI(Mid(selectF.Tag, 3))
            answer = zeitzoneF.ShowDialog()
            DoEvents(False)
            Insert_Zeitzone = (answer = DialogResult.OK)
        End If
    End Function
    
    ''' <summary>
    ''' Runs "update quadalin.Zeitzonen set &lt;xxset&gt; where ZeitzonenNr=&lt;zzone&gt;", with
    ''' xxset inserted as given by the caller. When journal or uid is empty, -1 is passed as the
    ''' mandant argument, otherwise 0. Returns True only if the update call succeeds.
    ''' </summary>
    Public Function Update_ZZoneFeldX(ByVal zzone As Integer, _
                                      ByVal xxset As String, _
                                      ByVal journal As String, _
                                      ByVal uid As String, _
                                      ByVal DoCommit As Boolean) As Boolean
        Dim tbl As String
        Dim Where1 As String
        Dim sqlstring As String
        tbl = "quadalin.Zeitzonen"
        Where1 = "where ZeitzonenNr=" & zzone
        sqlstring = using2S("update # set # ", tbl, xxset)
        sqlstring = sqlstring & Where1
        Dim uid_mandant As Integer
        If journal = "" OrElse uid = "" Then
            uid_mandant = -1
        Else
            uid_mandant = 0
        End If
        Dim ret_zero As Boolean
        If Not DATABASE.SQL_ExecUpdateStatement(ELS_4.TBL_ZEITZONE, "", journal, sqlstring, 0, ret_zero, uid, uid_mandant, DoCommit) Then Exit Function
        '
        '   Ok
        Update_ZZoneFeldX = True
    End Function

    ''' <summary>
    ''' Fills cb with the zones filtered by ZE32_xwhere (up to 32 rows) and stores each zone number
    ''' as item data, so callers can read it back independently of the text. DEV_WIDTH selects the
    ''' layout. Positive: a "##" number pattern, then the parenthesised description padded to
    ''' DEV_WIDTH. Zero: the raw number and the description in parentheses. Negative: a pattern of
    ''' |DEV_WIDTH| "#" characters, then " - " and the description; for example, -3 uses "###".
    ''' </summary>
    Public Function Get_Zeitzonen_cb(ByVal DEV_WIDTH As Integer, _
                                     ByVal cb As ComboBox) As Boolean
        If cb.Items.Count > 0 Then cb.Items.Clear()
        Dim cols_cnt As Integer
        Dim rows_cnt As Integer
        Dim ItemItem As Integer

        cols_cnt = 2
        rows_cnt = 32
        Dim ra(,) As String
        ReDim ra(rows_cnt, cols_cnt)

        Dim Tbl As String
        Dim Felder As String
        Dim Where As String
        Dim Sort As String
        Dim ret As Boolean
        Dim recs_ret As Integer
        Dim recs_da As Boolean

        Tbl = "quadalin.Zeitzonen"
        Felder = "ZeitzonenNr,Beschreibung"
        Where = ZE32_xwhere
        Sort = "order by ZeitzonenNr asc"
        ret = ReadXRowsXFields(Tbl, Felder, Where, Sort, cols_cnt, rows_cnt, ra, 100, recs_ret, recs_da, 0, 0)
        If Not ret Then
            ra = Nothing
            Exit Function
        End If

        Dim i As Integer
        Dim Zzone As Integer
        Dim sret As String
        For i = 1 To recs_ret
            Zzone = valI(ra(i, 1))
            If DEV_WIDTH > 0 Then
                sret = fmStrL("(" & ra(i, 2) & ")", DEV_WIDTH)
                ItemItem = cb.Items.Add(using1I("## ", valI(ra(i, 1))) & sret)
            ElseIf DEV_WIDTH = 0 Then
                sret = "(" & ra(i, 2) & ")"
                ItemItem = cb.Items.Add(ra(i, 1) & " " & sret)
            Else
                ItemItem = cb.Items.Add(using1I(StringS("#", Math.Abs(DEV_WIDTH)), valI(ra(i, 1))) & " - " & ra(i, 2))
            End If
            SetItemData(cb, ItemItem, Zzone)
        Next i
        ra = Nothing

        Get_Zeitzonen_cb = True
    End Function
    
    ''' <summary>
    ''' Rebuilds ZzoneDa from all rows of the table, without filter. Numbers outside 1 to 32 are not
    ''' stored and only raise a debug message. If the read fails, the function returns False and the
    ''' flags stay cleared.
    ''' </summary>
    Public Function Get_Zeitzonen_XX() As Boolean

        Dim i As Integer
        Dim Zzone As Integer
        Dim rows_cnt As Integer
        Dim cols_cnt As Integer

        ' Clearing first means zones removed since the last call end up False.
        Array.Clear(ZzoneDa, 0, ZzoneDa.Length)

        cols_cnt = 1
        rows_cnt = 32
        Dim ra(,) As String
        ReDim ra(rows_cnt, cols_cnt)

        Dim Tbl As String
        Dim Felder As String
        Dim Where As String
        Dim Sort As String
        Dim ret As Boolean
        Dim recs_ret As Integer
        Dim recs_da As Boolean

        Tbl = "quadalin.Zeitzonen"
        Felder = "ZeitzonenNr"
        Where = ""
        Sort = "order by ZeitzonenNr asc"
        ret = ReadXRowsXFields(Tbl, Felder, Where, Sort, cols_cnt, rows_cnt, ra, 100, recs_ret, recs_da, 0, 0)
        If Not ret Then
            ra = Nothing
            Exit Function
        End If

        For i = 1 To recs_ret
            Zzone = valI(ra(i, 1))
            Select Case Zzone
            Case 1 To 32
                ZzoneDa(Zzone) = True
            Case Else
                MsgBoxDbg(using1I(LG(148), Zzone), vbExclamation, "")
            End Select
        Next i
        ra = Nothing
        Get_Zeitzonen_XX = True
    End Function
    
    ''' <summary>
    ''' Counts distinct MandantNr values above 0 among devices that have rights for this zone. The
    ''' subquery collects DeviceNr from quadalin.Device_Rechte for the zone, and the count runs on
    ''' quadalin.Devices. The function returns True only when Get_CountDistinctResult leaves ret
    ''' False.
    ''' </summary>
    Public Function Get_ZeitzoneMndtCount(ByVal zzone As Integer, _
                                          ByRef ZzMndtCnt As Integer) As Boolean
        ZzMndtCnt = 0

        Dim tbl As String
        Dim Felder As String
        Dim Where As String
        ' Felder holds a subquery here, not a field list; it is embedded in the where clause
        ' below.
        Felder = using2S("select DISTINCT DeviceNr from # where ZeitzonenNr=#", "quadalin.Device_Rechte", zzone)
        tbl = "quadalin.Devices"
        Where = "where (MandantNr >0) and DeviceNr in (" & Felder & ")"

        Dim ret As Boolean
        ZzMndtCnt = Get_CountDistinctResult(tbl, "MandantNr", Where, ret)
        If ret Then Exit Function
        Get_ZeitzoneMndtCount = True
    End Function

    ''' <summary>
    ''' Rebuilds the zone views. lv1 gets one column with number and description; lv2 gets a row per
    ''' zone with the three intervals of each weekday plus the last change date and user. Both
    ''' column sets are first built on the shared els4F.lvCol and then copied, so lvCol ends up
    ''' holding lv2's layout. If xZeitzonenNr matches a loaded zone, that row is focused and
    ''' clicked. The result is True unless a read fails.
    ''' </summary>
    Public Function Get_Zeitzonen_lv12(ByVal lv1 As skctrl4.ctrl_lv, _
                                       ByVal lv2 As skctrl4.ctrl_lv, _
                                       ByVal xZeitzonenNr As Integer, _
                                       ByVal IsRefresh As Boolean) As Boolean

        Dim i, j, k As Integer

        Dim lvSelect As ListViewItem = Nothing

        ' Zeiten(day, interval, start or end) holds "HH:MM" strings for the zone currently being
        ' added.
        Dim Zeiten(7, 3, 2) As String

        els4F.lv2_ClearTitle(True)
        lv2.Tag = "Key_Zeitzonen"

        els4F.lblTitle.Text = LG(140)
        Last_EditTitle = els4F.lblTitle.Text
        Last_Edit = LG(141)
        els4F.sb2.Items(0).Text = Last_Edit

        els4F.HelpContextID = 4110
        '
        '   lvCol handling
        Dim i_xwh As Integer
        Dim Col As ctrl_lv
        Col = els4F.lvCol
        With Col
            .Clear(True)
            .Width = lv1.Width
            With .ColumnHeaders
                .Add(LG(149), CPixelsX(2100))    'Name/Zone
            End With
            .FitColumnWidth1(1, 2100)
        End With
        CopyColumnHeaders(els4F.lvCol, lv1)

        Col = els4F.lvCol
        With Col
            .Clear(True)
            .Width = lv2.Width
            With .ColumnHeaders
                .Add(LG(149), CPixelsX(2100))    'Name/Zone
                .Add(LG(126), CPixelsX(1165))    'Montag
                .Add(LG(127), CPixelsX(1165))    'Dienstag
                .Add(LG(128), CPixelsX(1165))    'Mittwoch
                .Add(LG(129), CPixelsX(1165))    'Donnerstag
                .Add(LG(130), CPixelsX(1165))    'Freitag
                .Add(LG(131), CPixelsX(1165))    'Samstag 
                .Add(LG(132) & "/" & LG(133), CPixelsX(1165))    'Sonn-/Feiertag
                .Add(LG(150), CPixelsX(1545))    'letzte Aenderung am
                .Add(LG(151), CPixelsX(1685))    'letzte Aenderung von
            End With
            .FitColumnWidth1(1, 2100)
        End With
        CopyColumnHeaders(els4F.lvCol, lv2)

        Dim Tbl As String
        Dim Felder As String
        Dim Where As String
        Dim Sort As String
        Dim in_cnt, recs_ret, felder_cnt, i_im As Integer
        Dim recs_da As Boolean
        Dim ret As Boolean
        Dim rets As String
        Dim keyz As String
        Dim txt As String

        Tbl = "quadalin.Zeitzonen"
        Felder = "count(*)"
        Where = ""
        Sort = ""
        felder_cnt = 1
        in_cnt = 1
        Dim ra1(,) As String
        ReDim ra1(in_cnt, felder_cnt)
        ' A count(*) query over all rows sizes the array for the real read, so the size also
        ' covers the result filtered by ZE32_xwhere.
        ret = ReadXRowsXFields(Tbl, Felder, Where, Sort, felder_cnt, in_cnt, ra1, 100, recs_ret, recs_da, 0, 0)
        If Not ret Then
            ra1 = Nothing
            Exit Function
        End If
        in_cnt = valI(ra1(1, 1))
        ' An empty table returns True without adding any items.
        If in_cnt = 0 Then
            ra1 = Nothing
            Get_Zeitzonen_lv12 = True
            Exit Function
        End If

        Tbl = "quadalin.Zeitzonen"
        Felder = "ZeitzonenNr,Beschreibung,ZeitenString,LetzteAenderung_am,LetzteAenderung_von"
        Where = ZE32_xwhere
        Sort = "order by ZeitzonenNr"
        felder_cnt = 5
        Dim ra(,) As String
        ReDim ra(in_cnt, felder_cnt)
        ret = ReadXRowsXFields(Tbl, Felder, Where, Sort, felder_cnt, in_cnt, ra, 100, recs_ret, recs_da, 0, 0)
        If Not ret Then
            ra = Nothing
            Exit Function
        End If

        Dim lvi_akt As ListViewItem
        Dim lvi_zzone As ListViewItem

        For i = 1 To recs_ret
            ' lv1 and lv2 use different keys for the same zone: "tvlv-zzone_" plus the number in
            ' lv1, and "Z-" plus str0S(number, 3) in lv2. Mid(key, 3) on the lv2 key still yields
            ' the number.
            keyz = "tvlv-zzone_" & ra(i, 1)
            txt = Format2(strSpaceS(ra(i, 1), 3), ra(i, 2))
            lvi_akt = lv1.ListItems.Add(keyz, txt, 2)

            rets = "Z-" & str0S(ra(i, 1), 3)

            txt = Format2(strSpaceS(ra(i, 1), 3), ra(i, 2))

            i_im = 1
            ' ZeitenString is read as 7 days × 3 intervals × 2 times of 4 characters, the first
            ' 168 characters; "00002359" becomes "00:00" and "23:59".
            For i_xwh = 1 To 7
                For j = 1 To 3
                    For k = 1 To 2
                        Zeiten(i_xwh, j, k) = Mid(ra(i, 3), i_im, 2) & _
                                              ":" & _
                                              Mid(ra(i, 3), i_im + 2, 2)
                        i_im = i_im + 4
                    Next k
                Next j
            Next i_xwh

            lvi_zzone = lv2.ListItems.Add(rets, txt, 2)
            With lvi_zzone
                '
                '   Mo-So
                For i_xwh = 1 To 7
                    .SubItems.Add(Zeiten(i_xwh, 1, 1) & "-" & Zeiten(i_xwh, 1, 2) & ", " & _
                                  Zeiten(i_xwh, 2, 1) & "-" & Zeiten(i_xwh, 2, 2) & ", " & _
                                  Zeiten(i_xwh, 3, 1) & "-" & Zeiten(i_xwh, 3, 2))
                Next i_xwh

                .SubItems.Add(DATABASE.DateTimeDbToSort(ra(i, 4)))
                .SubItems.Add(ra(i, 5))
                ' The function result doubles as a found flag here and is True only after a match;
                ' the comparison is on text, as read from the table.
                If CStr(xZeitzonenNr) = ra(i, 1) Then
                    lvSelect = lvi_zzone
                    Get_Zeitzonen_lv12 = True
                End If
            End With
        Next i
        With lv2
            '
            '   select, set focus
            If Get_Zeitzonen_lv12 Then
                xSetFocused(lvSelect, True)
                lv2.DoClick(True)
                lvSelect = Nothing
            End If
        End With

        ra = Nothing
        lvi_zzone = Nothing
        lvi_akt = Nothing

        With lv1
            If .View = View.List Then
                ' In list view, the first column is half the control width but at least 140, minus
                ' 40: width 400 gives 160, width 200 gives 100.
                .Columns(0).Width = MaxI(140, .Width \ 2) - 40
            End If
        End With
        Get_Zeitzonen_lv12 = True
    End Function

    ''' <summary>
    ''' Opens zeitzoneF in update mode for the given zone; zone 32 only gets an information message.
    ''' </summary>
    Public Sub Edit_Zeitzone(ByVal zzone As Integer)
        If zzone = 32 Then
            MsgBox1(LG(154), vbInformation, "")
            Exit Sub
        End If
        zeitzoneF.Tag = "update"
        zeitzoneF.ZZoneNr = zzone
        zeitzoneF.ShowDialog()
        DoEvents(False)
    End Sub
    
    ''' <summary>
    ''' Dispatches the zone list actions by IdxMode: 0 inserts, 1 edits the zone in SelectedKey, 3
    ''' does nothing, 5 deletes the selection, and 6 reloads and reselects. Each action first checks
    ''' its own Check_Access right and returns when it is denied.
    ''' </summary>
    Public Sub Handle_Zeitzonen(ByVal lv1 As skctrl4.ctrl_lv, _
                                ByVal lv2 As skctrl4.ctrl_lv, _
                                ByVal IdxMode As Integer)
        Dim xKey_zzone As Integer

        Select Case IdxMode
        Case 0
            If Not Check_Access(1, 2) Then Exit Sub
            Insert_Zeitzone()
        Case 1
            If Not Check_Access(1, 1) Then Exit Sub

            Select Case SelectedKey
            Case ""
                BeepZ()
            ' A multi-selection cannot be edited; after its own access check it only shows a
            ' message.
            Case "multiselect"
                If Not Check_Access(1, 4) Then Exit Sub
                MsgBox1(LG(153), vbInformation, "")
            Case Else
                xKey_zzone = valI(Mid(SelectedKey, 3))
                If xKey_zzone = 32 Then
                    MsgBox1(LG(154), vbInformation, "")
                    Exit Sub
                End If
                zeitzoneF.Tag = "update"
                zeitzoneF.ZZoneNr = xKey_zzone
                zeitzoneF.ShowDialog()
                DoEvents(False)
            End Select
        Case 3      'select
        Case 5      'delete
            If Not Check_Access(1, 8) Then Exit Sub
            Delete_Zeitzonen_lv12(lv1, lv2)
        Case 6      'inc refresh
            ' The refresh reselects the zone whose number follows the prefix in SelectedKey.
            Get_Zeitzonen_lv12(lv1, lv2, valI(Mid(SelectedKey, 3)), True)
        End Select
    End Sub

    ''' <summary>
    ''' Loads the schedules of zones below 32 into DC.dalbevio. For each zone, Set_ZZoneBuf7 gets
    ''' the 7-day table from ZeitenString and Set_ZZoneBuf4 the 4-row table from ZeitenString2. With
    ''' IsHandheld, slots run up to 31, slot number equals zone number, and missing zones are filled
    ''' with 255. Otherwise slots are packed 0, 1, 2… in read order. found returns 32 for handhelds
    ''' and the number of rows read otherwise.
    ''' </summary>
    Public Function Prepare_Zeitzonen(ByVal IsHandheld As Boolean, _
                                      ByRef found As Integer) As Boolean

        found = 0
        Dim rows_cnt As Integer
        Dim i, j, i_im As Integer
        '
        '   Tabelle pruefen/laden
        Dim Tbl As String
        Dim Felder As String
        Dim Where As String
        Dim Sort As String
        Dim rows, recs_ret, felder_cnt As Integer
        Dim ret, recs_da As Boolean
        Dim zzone As Integer
        '
        '   zeitzonen vorbereiten
        rows_cnt = 32
        felder_cnt = 3
        Dim ra(,) As String
        ReDim ra(rows_cnt, felder_cnt)

        Tbl = "quadalin.Zeitzonen"
        Felder = "ZeitzonenNr,ZeitenString,ZeitenString2"
        Where = "where ZeitzonenNr < 32"
        Sort = "order by ZeitzonenNr asc"
        Dim zzone_cnt As Integer
        Dim xxzone As Integer
        ' ZZ_da(day, interval, value) and Z_da(row, interval, value) hold four bytes per interval;
        ' the gap fill writes 255 to every one of them.
        Dim ZZ_da(7, 3, 4) As Byte
        Dim Z_da(4, 3, 4) As Byte

        ret = ReadXRowsXFields(Tbl, Felder, Where, Sort, felder_cnt, rows_cnt, ra, 100, recs_ret, recs_da, 0, 0)
        If Not ret Then
            ra = Nothing
            Exit Function
        End If
        ' zzone_cnt starts at -1 so the first increment gives slot 0.
        zzone_cnt = -1
        If recs_ret > 0 Then
            If IsHandheld Then
                ' ZZoneCount is the last slot index: 31 for the full handheld table, recs_ret - 1
                ' for the packed table.
                DC.dalbevio.ZZoneCount = 31
            Else
                DC.dalbevio.ZZoneCount = recs_ret - 1
            End If
            ' The loop runs one pass more than there are rows. The extra pass uses 32 as the zone
            ' number, so handhelds fill the gap after the last zone up to slot 31; then the loop
            ' exits.
            For rows = 1 To recs_ret + 1
                zzone_cnt = zzone_cnt + 1
                If rows = recs_ret + 1 Then
                    xxzone = 32
                Else
                    xxzone = valI(ra(rows, 1))
                End If
                If IsHandheld Then
                    ' Example with zones 1 and 3: pass 1 fills slot 0 and writes zone 1 to slot 1;
                    ' pass 2 fills slot 2 and writes zone 3 to slot 3; the extra pass fills slots
                    ' 4 to 31 and exits.
                    If zzone_cnt < xxzone Then
                        For zzone = zzone_cnt To xxzone - 1
                            For i = 1 To 7
                                For j = 1 To 3
                                    ZZ_da(i, j, 1) = 255
                                    ZZ_da(i, j, 2) = 255
                                    ZZ_da(i, j, 3) = 255
                                    ZZ_da(i, j, 4) = 255
                                Next j
                            Next i
                            DC.dalbevio.Set_ZZoneBuf7(zzone, zzone, ZZ_da)
                            '
                            '   Zeitzonen Daten
                            '
                            For i = 1 To 4
                                For j = 1 To 3
                                    Z_da(i, j, 1) = 255
                                    Z_da(i, j, 2) = 255
                                    Z_da(i, j, 3) = 255
                                    Z_da(i, j, 4) = 255
                                Next j
                            Next i
                            DC.dalbevio.Set_ZZoneBuf4(zzone, Z_da)
                        Next zzone
                        zzone_cnt = xxzone
                    End If
                Else
                    ' Non-handheld slots follow row order, so gaps in the zone numbers are closed
                    ' up; xxzone is still passed to Set_ZZoneBuf7 alongside the slot.
                    zzone_cnt = rows - 1
                End If
                If xxzone = 32 Then
                    '
                    '   exit loop
                    Exit For
                End If
                '
                '   Daten immer mit 5 zeiten abspeichern
                '   auch wenn die Zeitzonen nur 4 Zeiten hat
                '   dies wird noetig sein, da handheld nur 5 Zeiten kennt
                '
                i_im = 1
                ' ZeitenString is consumed as 84 two-character groups (7 × 3 × 4), i.e. 168
                ' characters; "00002359" passes "00", "00", "23" and "59" to valB.
                For i = 1 To 7
                    For j = 1 To 3
                        ZZ_da(i, j, 1) = valB(Mid(ra(rows, 2), i_im, 2))
                        i_im = i_im + 2
                        ZZ_da(i, j, 2) = valB(Mid(ra(rows, 2), i_im, 2))
                        i_im = i_im + 2
                        ZZ_da(i, j, 3) = valB(Mid(ra(rows, 2), i_im, 2))
                        i_im = i_im + 2
                        ZZ_da(i, j, 4) = valB(Mid(ra(rows, 2), i_im, 2))
                        i_im = i_im + 2
                    Next j
                Next i
                DC.dalbevio.Set_ZZoneBuf7(xxzone, zzone_cnt, ZZ_da)
                '
                '   Zeitzonen Daten
                '
                i_im = 1
                For i = 1 To 4
                    For j = 1 To 3
                        ' Only a string of exactly 96 characters (4 × 3 × 4 groups) is parsed. Any
                        ' other length, including an empty field, copies the intervals of day 7
                        ' into all four rows.
                        If Len(ra(rows, 3)) = 96 Then
                            Z_da(i, j, 1) = valB(Mid(ra(rows, 3), i_im, 2))
                            i_im = i_im + 2
                            Z_da(i, j, 2) = valB(Mid(ra(rows, 3), i_im, 2))
                            i_im = i_im + 2
                            Z_da(i, j, 3) = valB(Mid(ra(rows, 3), i_im, 2))
                            i_im = i_im + 2
                            Z_da(i, j, 4) = valB(Mid(ra(rows, 3), i_im, 2))
                            i_im = i_im + 2
                        Else
                            Z_da(i, j, 1) = ZZ_da(7, j, 1)
                            Z_da(i, j, 2) = ZZ_da(7, j, 2)
                            Z_da(i, j, 3) = ZZ_da(7, j, 3)
                            Z_da(i, j, 4) = ZZ_da(7, j, 4)
                        End If
                    Next j
                Next i
                DC.dalbevio.Set_ZZoneBuf4(zzone_cnt, Z_da)
            Next rows
        End If
        ' A handheld with no rows gets all 32 slots filled with 255 here, since the loop above did
        ' not run.
        If IsHandheld Then
            '
            '   alle 32 zeitzonen initialisieren
            If recs_ret = 0 Then
                DC.dalbevio.ZZoneCount = 31
                For i = 1 To 7
                    For j = 1 To 3
                        ZZ_da(i, j, 1) = 255
                        ZZ_da(i, j, 2) = 255
                        ZZ_da(i, j, 3) = 255
                        ZZ_da(i, j, 4) = 255
                    Next j
                Next i
                '
                '   Zeitzonen Daten
                '
                For i = 1 To 4
                    For j = 1 To 3
                        Z_da(i, j, 1) = 255
                        Z_da(i, j, 2) = 255
                        Z_da(i, j, 3) = 255
                        Z_da(i, j, 4) = 255
                    Next j
                Next i
                For zzone = 0 To 31
                    DC.dalbevio.Set_ZZoneBuf7(zzone, zzone, ZZ_da)
                    DC.dalbevio.Set_ZZoneBuf4(zzone, Z_da)
                Next zzone
            End If
            found = 32
        Else
            found = recs_ret
        End If
        ra = Nothing
        Z_da = Nothing
        ZZ_da = Nothing

        Prepare_Zeitzonen = True

    End Function

End Module
