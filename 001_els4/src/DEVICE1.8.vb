' Manages device records in quadalin.Devices and how they appear in the two device list views. It
' looks up device numbers by type and serial number, finds a reader number not yet in use, and
' inserts placeholder device rows. It fills and refreshes list items from quadalin.VDevices, and
' opens the event and history windows. Insert_Device_lv12 builds the lv2 key as
' "D-<type>-<number>" with a two-character type. Refresh_Device_lv12 depends on that layout,
' reading the device number back from the sixth character of the item name. When ELSLINE_ONLINE2
' is set, each inserted item is refreshed at once so it shows live status.
Imports skctrl4

Partial Module DEVICE1
    '***************************************************************************************
    Public Function Get_GeraetDeviceNr(dTyp As String, dSNr As String, ByRef DbError As Boolean) As Integer
        '***************************************************************************************
        Dim fields, where As String
        fields = "DeviceNr"
        ' using2S fills each # in order, so the type goes to DeviceTyp and the serial number to
        ' DeviceSerienNr.
        where = using2S("where DeviceTyp=# and DeviceSerienNr=#", AddHk(dTyp), AddHk(dSNr))
        ' Database failures come back through the ByRef DbError flag, so callers must test it
        ' before trusting the returned number.
        Get_GeraetDeviceNr = Get_Result("quadalin.Devices", fields, where, DbError)
    End Function
    '***************************************************************************************
    Public Function CheckIfEqualReaderNr(LeserNr As String, ByRef DbError As Boolean) As String
        '***************************************************************************************
        Dim LeserNr20 As String
        Dim valLeserNr As Integer
        Dim fields, where, lNr As String
        ' Returns the reader number if no device row uses it yet, otherwise "". A database error
        ' also returns "", so callers must test DbError to tell the two cases apart.
        DbError = False
        ' Reader numbers are capped at 20 characters; the suffix loop below keeps to the same
        ' limit.
        If Len(LeserNr) > 20 Then
            LeserNr20 = Left(LeserNr, 20)
        Else
            LeserNr20 = LeserNr
        End If
        ' In EXTERN_KOMGEH mode only a nonzero number of at most three digits is accepted, and it
        ' is normalised through valI, so "007" is checked as "7".
        If EXTERN_KOMGEH Then
            If Len(LeserNr20) > 3 Then
                CheckIfEqualReaderNr = "" : Exit Function
            Else
                If Not IsNumeric(LeserNr20) Then
                    CheckIfEqualReaderNr = "" : Exit Function
                Else
                    valLeserNr = valI(LeserNr20)
                    If valLeserNr = 0 Then
                        CheckIfEqualReaderNr = "" : Exit Function
                    Else
                        LeserNr20 = CStr(valLeserNr)
                    End If
                End If
            End If
        End If

        fields = "LeserNr"
tryAgain:
        ' The where clause is rebuilt on every pass because LeserNr20 may have grown by an "x"
        ' since the last pass.
        where = "where LeserNr=" & AddHk(LeserNr20)
        lNr = Get_Field("quadalin.Devices", fields, where, DbError, False)
        If DbError Then CheckIfEqualReaderNr = "" : Exit Function
        ' The comparison is an exact string match against the value stored in the row found.
        If lNr = LeserNr20 Then
            If EXTERN_KOMGEH Then
                CheckIfEqualReaderNr = "" : Exit Function
            Else
                ' Outside EXTERN_KOMGEH a taken number gets "x" appended until it is free. For
                ' example, if "1234" and "1234x" are both used, "1234xx" is returned.
                LeserNr20 = LeserNr20 & "x"
                ' A number already 20 characters long that is taken would reach 21 characters
                ' here, so it yields "" instead of looping on.
                If Len(LeserNr20) > 20 Then CheckIfEqualReaderNr = "" : Exit Function
                GoTo tryAgain
            End If
        Else
            CheckIfEqualReaderNr = LeserNr20
        End If
    End Function
    '***************************************************************************************
    Public Function Insert_Device_Dummy(ByVal dTyp As String, _
                                        ByVal dSNr As String, _
                                        ByVal devName As String, _
                                        ByVal status As Integer, _
                                        ByVal uid As String, _
                                        ByVal DeviceMndt As Integer, _
                                        ByVal LineNr As Integer, _
                                        ByRef DeviceNr As Integer, _
                                        ByVal DoCommit As Boolean) As Boolean
        '***************************************************************************************
        '30.05.2005
        '21.05.2008
        Dim dSN, leserNr, Max_T, Beschreibung, fields, values, ptgLeserNr, _
            BeInt16, DevAttrKalNr, s, lName As String
        Dim Default_FtagKalNr As Integer
        Dim DbError, hdError As Boolean
        ' Every early Exit Function below therefore reports failure; only the end of the function
        ' sets True.
        Insert_Device_Dummy = False
        DeviceNr = Get_NextFreeDeviceNr(False) 'Soll das Device als Leser fungieren, wird vom Client die 'Leser-Nr.' gleich der 'Device-Nr.' sein.
        ' Zero means no free device number was found, so nothing is inserted.
        If DeviceNr = 0 Then Exit Function
        '- Leser-Nr. und Beschreibung bestimmen:
        dSN = Mid(AddHk(dTyp), 2, 2)
        leserNr = Mid(AddHk(dSNr), 2, 8)
        If devName = "" Then
            ' Without a name the description is type and serial joined by a dot, for example
            ' "18.00001234".
            Beschreibung = dSN & "." & leserNr
        Else
            Beschreibung = CheckSql(devName, True)
        End If
        '- Device einfügen:
        Max_T = CStr(Get_MaxTransponder_Typ(dSN))
        Default_FtagKalNr = Get_Default_FTagKalenderNr(dSN)
        DevAttrKalNr = "0"
        s = "null"
        ' Type "16" gets a fixed calendar attribute 81 and a value string built from SekPkt; every
        ' other type stores "0" and null there.
        If dSN = "16" Then
            DevAttrKalNr = "81"
            s = AddHk("6 " & SekPkt & ";1 " & SekPkt)
        End If
        BeInt16 = "null"
        ' Only type "18" stores the fixed BeInt16 value and a reader number derived from the
        ' serial and checked for uniqueness.
        If dSN = "18" Then
            BeInt16 = "'043C01010000'"
            ptgLeserNr = Build_PtgLeserNr(leserNr)
            ptgLeserNr = CheckIfEqualReaderNr(ptgLeserNr, DbError)
            ' A lookup failure aborts before any row is written, and the function returns False.
            If DbError Then Exit Function
        Else
            ptgLeserNr = ""
        End If
        fields = CStr(DeviceNr) & ","
        fields = fields & AddHk(dSN) & ","
        fields = fields & AddHk(leserNr) & ","
        fields = fields & EncloseOrNull(ptgLeserNr) & ","
        fields = fields & "null" & ","
        fields = fields & "0" & ","
        fields = fields & AddHk(Beschreibung) & ","
        fields = fields & LineNr & ","
        fields = fields & Max_T & ","
        fields = fields & Default_FtagKalNr & ","
        fields = fields & "0" & ","
        fields = fields & DevAttrKalNr & ","
        fields = fields & "null" & ","
        fields = fields & "null" & ","
        fields = fields & "null" & ","
        fields = fields & "-256" & ","
        fields = fields & "0" & ","
        fields = fields & "0" & ","
        fields = fields & "null" & ","
        fields = fields & "null" & ","
        fields = fields & "null" & ","
        fields = fields & "null" & ","
        fields = fields & "null" & ","
        fields = fields & BeInt16 & ","
        fields = fields & s & ","
        fields = fields & "null" & ","
        fields = fields & "null" & ","
        fields = fields & status & ","
        fields = fields & "0" & ","
        ' These are runs of "1" characters, 16 and 256 long.
        fields = fields & AddHk(StringS("1", 16)) & ","
        fields = fields & AddHk(StringS("1", 256)) & ","
        ' The database's now(*) supplies the change timestamp, followed by the user id.
        fields = fields & "now(*)," & AddHk(uid) & ","
        fields = fields & DeviceMndt
        ' The insert names no columns, so the values are matched by position. Their order must
        ' follow the column order of quadalin.Devices, and adding or dropping one value shifts
        ' every later column.
        values = using2S("insert into # values(#)", "quadalin.Devices", fields)
        lName = LeserName(DeviceNr, "", Beschreibung, dSN)
        ' If the insert fails outright the function returns False, and no history entry is
        ' written.
        If Not SQL_ExecInsertStatement(TBL_LESER, dSN, lName, _
           values, -196, hdError, uid, DeviceMndt, DoCommit) Then Exit Function
        ' When hdError is reported, the existing row for this type and serial is looked up
        ' instead. DeviceNr is replaced with that row's number and the history write is skipped.
        If hdError Then
            DeviceNr = Get_GeraetDeviceNr(dSN, leserNr, DbError)
            If DbError Then Exit Function
            GoTo Hist
        End If
        ' History is written only for a row this call actually inserted.
        Call Write_DeviceHistory_X(DeviceNr, uid, DoCommit)
Hist:
        Insert_Device_Dummy = True
    End Function
    '***************************************************************************************
    Public Function Insert_Device_lv12(ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, ByVal DeviceNr As Integer, _
                                   ByVal SetSelected As Boolean) As Boolean
        '***************************************************************************************
        '10.10.08

        Dim DbError, SqlIsBusy As Boolean
        Dim RowsX, RowCount, Fields_X As Integer
        Dim ActType As Integer
        Dim ReadArr(,) As String
        Dim Desc, dSN, dStat, cdSNr, fields, where, order, akt_id As String
        Dim ItemKey As String
        Dim ItmLv1, ItmLv2 As ListViewItem
        ItmLv1 = Nothing
        ItmLv2 = Nothing
        fields = "DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr,TCP_HostAdresse,TCP_HostPort,Beschreibung,Status,LetzteAenderung_am,LetzteAenderung_von,MandantNr,DX_C2,DX_S4"
        where = "where DeviceNr=" & CStr(DeviceNr)
        order = ""
        ' Fields_X must equal the number of names in fields. ReadArr is used 1-based, so
        ' ReadArr(1, n) is the nth listed column, for example 9 = Status and 12 = MandantNr.
        RowsX = 1 : Fields_X = 14
        ReDim ReadArr(RowsX, Fields_X)
        ' Anything other than exactly one row counts as failure, including a device number that
        ' does not exist.
        If Not ReadXRowsXFields("quadalin.VDevices", fields, where, order, Fields_X, RowsX, ReadArr, 100, RowCount, SqlIsBusy, 0, 0) Or RowCount <> 1 Then
            Erase ReadArr : Exit Function
        End If
        ' Any active sort key on either list is cleared before items are added or changed.
        If lv1.SortKey >= 0 Then lv1.SortKey = -1
        If lv2.SortKey >= 0 Then lv2.SortKey = -1
        ' Type and serial number are brought to fixed widths of 2 and 8 characters, so keys and
        ' descriptions line up. The lv2 key layout that Refresh_Device_lv12 parses depends on that
        ' two-character type.
        If Len(ReadArr(1, 2)) <> 2 Then
            dSN = str0S(ReadArr(1, 2), 2)
        Else
            dSN = ReadArr(1, 2)
        End If
        If Len(ReadArr(1, 4)) <> 8 Then
            cdSNr = str0S(ReadArr(1, 4), 8)
        Else
            cdSNr = ReadArr(1, 4)
        End If
        '- Key:
        akt_id = using2S("D-#-#", dSN, CStr(DeviceNr))
        ' The lv1 key depends on which node lv1 is showing (lv1.lKey), so it can differ from the
        ' lv2 key.
        ItemKey = tvlvDeviceKey(akt_id, lv1.lKey, DbError)
        If DbError Then Erase ReadArr : Exit Function
        Desc = using2S("#.#", dSN, cdSNr)
        ActType = IconIdx_Device(dSN)

        '- Status:
        Select Case ReadArr(1, 9)
            Case "1"
                dStat = LG(249)
            Case Else
                dStat = LG(248)
        End Select
        '------------------------------------------- lv1 Beginn
        If lv1.lKey <> "tvlv-geraet" Then
            ' An existing item only has its description updated; a new one is added with the
            ' device icon and left unselected unless SetSelected is set.
            If lv1.ItemExists(ItemKey) Then
                ItmLv1 = lv1.ListItems(ItemKey)
                lv12_SetColumnText("desc", ReadArr(1, 8), lv1, lv2, ItmLv1, ItmLv2)
            Else
                ItmLv1 = lv1.ListItems.Add(ItemKey, ReadArr(1, 8), ActType)
                If Not SetSelected Then ItmLv1.Selected = False
            End If
        End If
        '------------------------------------------- lv1 Ende
        '------------------------------------------- lv2 Beginn
        If lv2.ItemExists(akt_id) Then
            ItmLv2 = lv2.ListItems(akt_id)
            lv12_SetColumnText("desc", ReadArr(1, 8), lv1, lv2, ItmLv1, ItmLv2)
        Else
            ItmLv2 = lv2.ListItems.Add(akt_id, ReadArr(1, 8), ActType)
            If Not SetSelected Then ItmLv2.Selected = False
        End If
        '------------------------------------------- lv2 Ende
        If ReadArr(1, 12) = "0" Then lv12_SetItemForeColor(QBColor(1), ItmLv1, ItmLv2)
        lv12_SetColumnText("dtyp", Format2(ReadArr(1, 3), SplitField(ReadArr(1, 13), dSN)), lv1, lv2, ItmLv1, ItmLv2)
        lv12_SetColumnText("d_id", ReadArr(1, 1), lv1, lv2, ItmLv1, ItmLv2)
        If UserIsDBA Then lv12_SetColumnText("dsnr", Desc, lv1, lv2, ItmLv1, ItmLv2)
        If PRO_TRSMODE_INTELLIGENT Then
            ' The area code column exists only for "FF" devices in intelligent mode. Code 0 shows
            ' three blanks; any other code is set in a width of 3.
            If dSN = "FF" Then
                Dim BereichsCode As Integer
                BereichsCode = valI(ReadArr(1, 14))
                Dim bid As String
                If BereichsCode = 0 Then
                    bid = "   "
                Else
                    bid = strSpace(BereichsCode, 3)
                End If
                lv12_SetColumnText("b_id", bid, lv1, lv2, ItmLv1, ItmLv2)
            End If
        End If
        lv12_SetColumnText("lesr", strSpaceS(ReadArr(1, 5), LeserNrLen), lv1, lv2, ItmLv1, ItmLv2)
        If ShowMandant Then lv12_SetColumnText("mndt", ReadArr(1, 12), lv1, lv2, ItmLv1, ItmLv2)
        lv12_SetColumnText("stat", dStat, lv1, lv2, ItmLv1, ItmLv2)
        ' Door and sabotage columns start with a dotted placeholder until live status is known.
        lv12_SetColumnText("door", "..........", lv1, lv2, ItmLv1, ItmLv2)
        lv12_SetColumnText("sabo", "..........", lv1, lv2, ItmLv1, ItmLv2)
        lv12_SetColumnText("g_am", DateTimeDbToSort(ReadArr(1, 10)), lv1, lv2, ItmLv1, ItmLv2)
        lv12_SetColumnText("gvon", ReadArr(1, 11), lv1, lv2, ItmLv1, ItmLv2)
        ' Each list clears its selection, scrolls to the item and focuses it only when SetSelected
        ' is set.
        If Not ItmLv1 Is Nothing Then
            lv1.UnSelectAll()
            ItmLv1.EnsureVisible()
            If SetSelected Then xSetFocused(ItmLv1, True)
        End If
        If Not ItmLv2 Is Nothing Then
            lv2.UnSelectAll()
            ItmLv2.EnsureVisible()
            If SetSelected Then xSetFocused(ItmLv2, True)
        End If
        els4F.lv2_RefreshTitle()

        ' With the online line active, the item is refreshed right away so that its live status
        ' replaces the placeholders.
        If ELSLINE_ONLINE2 Then Call Refresh_Device_lv12(ItmLv1, ItmLv2, False)
        Erase ReadArr
        Insert_Device_lv12 = True
    End Function
    '***************************************************************************************
    Public Sub Refresh_Device_All_lv2(ByVal lv2 As ctrl_lv)
        '***************************************************************************************
        '29.10.2007
        Dim i As Integer
        Dim xItem As ListViewItem
        ' Passes Nothing for lv1, so only the lv2 row is updated. The loop stops at the first
        ' device that cannot be refreshed.
        For i = 0 To lv2.SelectCount - 1
            xItem = DirectCast(lv2, ListView).SelectedItems(i)
            If Not Refresh_Device_lv12(Nothing, xItem, False) Then Exit For
        Next
    End Sub
    '***************************************************************************************
    Public Function Refresh_Device_lv12(ByVal ItmLv1 As ListViewItem, ByVal ItmLv2 As ListViewItem, _
                                        ByVal RefreshTitle As Boolean) As Boolean
        '***************************************************************************************
        '17.10.2007 Änderungen bei SingleLine, MultiLine für Get Stat:
        '==> ON-Theorie für MultiLine, SingleLine ==> Basis LineNr (NR_Komvar)
        '29.10.2007 Selektierung:
        '------------------------------------------------------------------- Beginn
        '* Spalte: g_am (Device.LetztÄnderDat) u. gvon (Device.LetztÄnderVon)
        '  dürfen nur fortgeschrieben werden, wenn AblgDat = 0.
        '- nicht gelöschte Geräte:
        '* Abstimmung Get Stat mit Device.Status (AblgDat = 0):
        '  einmalig dann durchführen, wenn der Status noch bei ON ist.
        '- gelöschte Geräte:
        '* GetStat = 248 "Unbekannt" und Device.Status auf OFF.
        '------------------------------------------------------------------- Ende
        '02.06.2010 ==> es wird auch der KonvCh 23 geprüft, um
        '           festzustellen, ob die Linien-Nr Distributoren-Nr (7000) ist.
        Dim KonvCh_23 As String
        Dim KonvCh_23_Valid As Boolean
        Dim valDeviceNr, GeraetebereichsNr, DoorCol As Integer
        Dim STS_CH_20, dSN, ComIp, ComPort, dStat, Desc, Desc_lv2, Log_GetStat, fields, where, order As String
        Dim Check_Stat, Check_Get_Stat, No_Get_Stat, Stat_OnLine, Abstimmung, Abstimmung_Box As Boolean
        Dim DbError, SqlIsBusy As Boolean
        Dim RowsX, RowCount, Fields_X As Integer
        Dim ReadArr(,) As String
        Refresh_Device_lv12 = False
        ' Without an lv2 item there is nothing to update, and this counts as success.
        If ItmLv2 Is Nothing Then
            Refresh_Device_lv12 = True
            Exit Function
        End If
        Check_Stat = False
        Check_Get_Stat = False
        No_Get_Stat = False
        Stat_OnLine = False
        Abstimmung = False
        Abstimmung_Box = False
        '- Lv2-Eintrag -------------------------------------------------------------- Beginn
        valDeviceNr = valI(Mid(ItmLv2.Name, 6))
        fields = "DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr,TCP_HostAdresse,TCP_HostPort,Beschreibung,Status,LetzteAenderung_am,LetzteAenderung_von,MandantNr,DX_C2,Max_Transponder,LineNr,DX_S4"
        where = "where DeviceNr=" & CStr(valDeviceNr)
        order = ""
        ' Same column order as in Insert_Device_lv12, with Max_Transponder at 14, LineNr at 15 and
        ' DX_S4 at 16.
        RowsX = 1 : Fields_X = 16
        ReDim ReadArr(RowsX, Fields_X)
        If Not ReadXRowsXFields("quadalin.VDevices", fields, where, order, Fields_X, RowsX, ReadArr, 100, RowCount, SqlIsBusy, 0, 0) Then Exit Function
        If RowCount <> 1 Then Exit Function
        ' From here the device number comes from the row read, not from the key.
        valDeviceNr = valI(ReadArr(1, 1))
        ComIp = ReadArr(1, 6)
        ComPort = ReadArr(1, 7)
        If Len(ReadArr(1, 2)) <> 2 Then
            dSN = str0S(ReadArr(1, 2), 2)
        Else
            dSN = ReadArr(1, 2)
        End If
        If Len(ReadArr(1, 4)) <> 8 Then
            Desc_lv2 = str0S(ReadArr(1, 4), 8)
        Else
            Desc_lv2 = ReadArr(1, 4)
        End If
        '- Log_GetStat ermitteln:
        Log_GetStat = using2S("D-#-#", dSN, CStr(valDeviceNr))
        Desc = using2S("#.#", dSN, Desc_lv2)
        '------------------------------------------------------------------------ Ende
        '- GetStat-Kommando bei Geräte abstimmen: ------------------------------- Beginn
        Select Case dSN
            Case "04", "05", "06", "07", "08", "09"
                Check_Stat = True
                '---------------------------------------------- C.3
            Case "0E", "31", "33", "35", "FF"
                No_Get_Stat = True
                '---------------------------------------------- C.4
            Case "0A", "0B"
                No_Get_Stat = True
                Stat_OnLine = True
                '---------------------------------------------- SDI und MDT
            Case "11", "12", "13", "14", "15", "16"
                Stat_OnLine = True
                '---------------------------------------------- Rest C.1
            Case "18"
                Abstimmung_Box = True
                Stat_OnLine = True
                '---------------------------------------------- ID-Box
            Case "20", "21"
                Abstimmung = True
                Check_Get_Stat = True
                '---------------------------------------------- EMT
            Case "22"
                Abstimmung = True
                Stat_OnLine = True
                '---------------------------------------------- rsi
            Case "32", "34", "36", "3C", "3E", "3F"
                Stat_OnLine = True
                '---------------------------------------------- C.1-Plus
            Case "40", "41", "42", "49", "4D"
                Abstimmung = True
                Check_Get_Stat = True
                '---------------------------------------------- Radio-Terminals
            Case "4B", "4F"
                Abstimmung = True
                Stat_OnLine = True
                '---------------------------------------------- TS 3.14, Kaba
        End Select
        '- GetStat-Kommando bei Geräte abstimmen: ------------------------------- Ende
        '-----------------------------------------------------------------------------------------------
        '- Status bestimmen:
        Select Case ReadArr(1, 9)
            Case "1"
                dStat = LG(249)
            Case Else
                ' A device that is not at status "1" but can report online status shows dots when
                ' it has LineNr "0" on a single- or multi-line setup. Otherwise it shows LG(248).
                If (Stat_OnLine Or Check_Get_Stat) And (MultiLine Or SingleLine) Then
                    If ReadArr(1, 15) = "0" Then
                        dStat = ".........."
                    Else
                        dStat = LG(248)
                    End If
                Else
                    dStat = LG(248)
                End If
        End Select
        '-----------------------------------------------------------------------------------------------
        '- lv2-Eintrag ausgeben:
        Call lv12_SetColumnText("desc", ReadArr(1, 8), els4F.lv1, els4F.lv2, ItmLv1, ItmLv2)
        If RefreshTitle Then els4F.lblTitle.Text = ItmLv2.Text
        ' Unlike Insert_Device_lv12, this resets the colour to QBColor(0), black, when the
        ' MandantNr is no longer "0".
        If ReadArr(1, 12) = "0" Then
            Call lv12_SetItemForeColor(QBColor(1), ItmLv1, ItmLv2)
        Else
            Call lv12_SetItemForeColor(QBColor(0), ItmLv1, ItmLv2)
        End If
        '- Kontrollziffer überprüfen/evtl. neu errechnen ---------------------------- Beginn
        ReadArr(1, 3) = Check_XL(dSN, ReadArr(1, 3), ReadArr(1, 14))
        '- Kontrollziffer überprüfen/evtl. neu errechnen ------------------------------ Ende
        Call lv12_SetColumnText("dtyp", Format2(ReadArr(1, 3), SplitField(ReadArr(1, 13), dSN)), els4F.lv1, els4F.lv2, ItmLv1, ItmLv2)
        '- Gerätebereichscode nur bei FUTRO-Anlagen: -------------------------------- Beginn
        Call lv12_SetColumnText("d_id", ReadArr(1, 1), els4F.lv1, els4F.lv2, ItmLv1, ItmLv2)
        If UserIsDBA Then Call lv12_SetColumnText("dsnr", Desc, els4F.lv1, els4F.lv2, ItmLv1, ItmLv2)
        If PRO_TRSMODE_INTELLIGENT Then
            If dSN = "FF" Then
                GeraetebereichsNr = valI(ReadArr(1, 16))
                ' A database error here aborts the refresh and returns False.
                KonvCh_23_Valid = AreaHasValidGroupID(valDeviceNr, DbError)
                If DbError Then Exit Function
                Dim bid As String
                If GeraetebereichsNr = 0 Then
                    bid = "   "
                Else
                    bid = strSpace(GeraetebereichsNr, 3)
                End If
                Call lv12_SetColumnText("b_id", bid, els4F.lv1, els4F.lv2, ItmLv1, ItmLv2)
            End If
        End If
        '- Gerätebereichscode nur bei FUTRO-Anlagen: ---------------------------------- Ende
        Call lv12_SetColumnText("lesr", strSpaceS(ReadArr(1, 5), LeserNrLen), els4F.lv1, els4F.lv2, ItmLv1, ItmLv2)
        If ShowMandant Then Call lv12_SetColumnText("mndt", ReadArr(1, 12), els4F.lv1, els4F.lv2, ItmLv1, ItmLv2)
        Call lv12_SetColumnText("stat", dStat, els4F.lv1, els4F.lv2, ItmLv1, ItmLv2)
        ' The returned door column index is kept; 0 or less means the list has no door column, and
        ' then no live status is fetched.
        DoorCol = lv12_SetColumnText("door", "..........", els4F.lv1, els4F.lv2, ItmLv1, ItmLv2)
        Call lv12_SetColumnText("sabo", "..........", els4F.lv1, els4F.lv2, ItmLv1, ItmLv2)
        Call lv12_SetColumnText("g_am", DateTimeDbToSort(ReadArr(1, 10)), els4F.lv1, els4F.lv2, ItmLv1, ItmLv2)
        Call lv12_SetColumnText("gvon", ReadArr(1, 11), els4F.lv1, els4F.lv2, ItmLv1, ItmLv2)
        If DoorCol > 0 Then
            ' Live status is requested only for devices at status "1" that are not in the check or
            ' no-request groups. Devices needing an exchange are excluded unless they are also
            ' online-capable. For example, "20" is excluded, while "22" and "18" are queried.
            If ReadArr(1, 9) = "1" AndAlso Not (Check_Stat Or No_Get_Stat Or (Abstimmung And Not Stat_OnLine)) Then
                If ELSLINE_ONLINE2 Then
                    ' With the online line, status comes from Get_OnlineStat instead of a direct
                    ' device request.
                    dStat = Get_OnlineStat(valDeviceNr, DbError)
                    If DbError Then Exit Function
                Else
                    KonvCh_23_Valid = True
                    ' For TCP devices whose DX_S0 is "2" or "4", the request is sent only if DX_C3
                    ' is exactly 46 characters long. Otherwise the status becomes LG(351).
                    If ComIp <> "" Then
                        STS_CH_20 = Get_Field("quadalin.Devices", "DX_S0", where, DbError, False)
                        If DbError Then Exit Function
                        If STS_CH_20 = "2" Or STS_CH_20 = "4" Then
                            KonvCh_23 = Get_Field("quadalin.Devices", "DX_C3", where, DbError, False)
                            If DbError Then Exit Function
                            KonvCh_23_Valid = Len(KonvCh_23) = 46
                        End If
                    End If
                    If KonvCh_23_Valid Then
                        ' The "R" request goes to the device's host and port, with dStat as the
                        ' last argument. Set_DevStat then shows that status in the door column.
                        Call DC.Send_DalbeVio(ComIp, ComPort, dSN, Desc_lv2, ItmLv2.Text, "R", -1, 0, False, dStat)
                    Else
                        dStat = LG(351)
                    End If
                End If
                Call Set_DevStat(dSN, dStat, ItmLv2, DoorCol)
            End If
        End If
        Refresh_Device_lv12 = True
        Erase ReadArr
    End Function
    '***************************************************************************************
    Public Sub Read_Events(Optional ByVal DeviceNrX As String = "")
        '***************************************************************************************
        '05.03.2008
        '30.10.09
        Dim DeviceList As String
        Dim i As Integer
        ' -1 marks "no event selected". History opens only if the event step changes it.
        xLfdNr = -1
        ' The search window and the last history slot are closed before the event dialog runs.
        If searchF_loaded Then searchF.Unload()
        If historyFX_loaded(ANZ_HISTORY_WINDOWS - 1) Then historyFX(ANZ_HISTORY_WINDOWS - 1).Unload()
        If DeviceNrX = "" Then
            Call Execute_Event()
        Else
            Call Execute_EventX(DeviceNrX)
        End If
        ' Errors are suppressed while the list is built, so an xdevice array that was never
        ' dimensioned leaves DeviceList empty instead of failing.
        On Error Resume Next
        DeviceList = ""
        ' xdevice is read from index 1. Device numbers are joined with commas, for example
        ' "3,7,12".
        For i = 1 To UBound(xdevice)
            If DeviceList = "" Then
                DeviceList = xdevice(i).DeviceNr
            Else
                DeviceList = DeviceList & "," & xdevice(i).DeviceNr
            End If
        Next i
        On Error GoTo 0
        If xLfdNr <> -1 Then
            ' History opens only when the user has write rights to both history and its events.
            If ZUGRIFFSRECHT(Historie) = schreibrecht Then
                If ZUGRIFFSRECHT(His_Ereignisse) = schreibrecht Then
                    ' Window slot 1 (Tag "1") is always closed and replaced by a new window with
                    ' the current device list.
                    If historyFX_loaded(1) Then historyFX(1).Unload()
                    ' Window slot 1 gets the device list before Show so the window can use it as
                    ' it opens.
                    historyFX(1) = New historyF
                    historyFX(1).Tag = "1"
                    historyFX(1).HelpContextID = 6210  ' Hilfethema
                    historyFX(1).DeviceList = DeviceList
                    historyFX(1).Show()
                End If
            End If
        End If
    End Sub
    '***************************************************************************************
    Private Sub Execute_EventX(ByVal DeviceNrX As String)
        '***************************************************************************************
        '05.03.2008
        eventF.Tag = DeviceNrX
        ' The device number reaches the event dialog through its Tag. The dialog is shown modally
        ' only if the database connection succeeds.
        If ConnectAsQuadalin() Then
            eventF.ShowDialog()
            ' After the dialog closes there is a short pause before it is unloaded.
            pause(100)
            eventF.Unload()
        End If
        ' The disconnect runs even when connecting failed.
        Call DisconnectQuadalin()
    End Sub
End Module
