' Fills a list view with devices read from the quadalin tables, and looks up device and reader
' details from history and current tables. Get_Devices_lv2 builds title and column headers from
' global flags, counts devices, runs a filtered query, and maps each device type code to an icon
' index and class flags. It then fills sub-items by column tag and, for some devices with status
' "1", fetches online status. Get_DeviceReaderInfo and Get_DeviceInfo first search Device_History
' for the newest row at or before a given minute, then fall back to other tables. Get_DeviceDesc
' and Get_DeviceTyp each read one quadalin.Devices field by device number.
Imports skctrl4

Partial Module DEVICE1

    ''' <summary>
    ''' Returns False when the reader-length, count or online-status reads report a database error.
    ''' It also returns False through Exit Function when the main query fails. It returns True with
    ''' only headers built when the device count is zero, and True after a full fill. xDeviceNr
    ''' marks the row to select; for modem device lists it is replaced from the tree node name.
    ''' </summary>
    Public Function Get_Devices_lv2(ByVal xDeviceNr As Integer,
                                    ByVal lv2 As ctrl_lv,
                                    ByVal IsRefresh As Boolean) As Boolean

        Dim DeviceNr As Integer
        Dim xProfibusAdr As String
        Dim xEinheit As String
        Dim i As Integer
        Dim k1 As Integer
        Dim ClassTyp As Boolean
        Dim ClassS0 As Boolean
        Dim ClassLes1 As Boolean
        Dim ClassLES2 As Boolean
        Dim B2s As Boolean
        Dim DbError As Boolean

        ' Column index per tag, filled while handling the first row and reused for every later
        ' row. Slots 1 to 10 are used; a slot left at 0 means that column was not built, so its
        ' sub-item is skipped.
        Dim PXL(10) As Integer
        Dim lvItem As ListViewItem = Nothing
        Dim p41 As Integer
        Dim p41F As Boolean
        Dim Xd_rsnr As String
        Dim Xh1tlg As String
        Dim ko As String
        Dim xNrOf_Z As Integer
        Dim xDeviceTyp As String
        Dim xDeviceSerienNr As String
        Dim Xv7maxZE_off As String
        Dim xDeviceSNr As String

        Dim lvItemSelected As ListViewItem = Nothing
        Dim OnlineZugriff As Boolean
        Dim im As Boolean
        '-----------------------------------------------------
        im = XXX_ELS_DEVICES
        ' im turns on the door and sabotage columns and the online refresh. It is set by
        ' XXX_ELS_DEVICES alone, or by area assignment without V10 devices while an area, modem or
        ' online device list is shown.
        If (im = False) Then im = (USE_AREA_ZUO And XXX_V10_DEVICES = False) AndAlso (TVLV_FCT.IsAreaDeviceList Or TVLV_FCT.IsModemDeviceList Or TVLV_FCT.IsOnlineDeviceList)
        '-----------------------------------------------------
        If (im) Then im = Not DEMO_VERSION
        If TVLV_FCT.IsModemDeviceList Then
            ' For the modem device list, the third part of the selected node name becomes the
            ' handheld number. It is then used both in the HandheldNr filter and to pick the row
            ' to select.
            xDeviceNr = valI(TVLV_FCT.tvlv_SplitX(els4F.tv1.SelectedNode.Name, 3)) '-- Handheld-Nr
        End If
        ' Handle_Refresh_lv2 is called in three phases: 1 before filling, 2 after each item is
        ' added, 3 after the loop.
        Handle_Refresh_lv2(1, lv2, lvItem, IsRefresh)
        '--------------------------------------------------------------------------------------------
        '-- TV- und Title-Texte
        '--------------------------------------------------------------------------------------------
        els4F.lv2_ClearTitle(True)
        ' The tag tells area device lists apart from all other device lists shown in lv2.
        lv2.Tag = If(TVLV_FCT.IsAreaDeviceList, "Key_Area_Devices", "Key_Devices")
        Last_Edit = LG(289) ' "Es wurden alle Geräte angezeigt."
        els4F.HelpContextID = 4210
        '-----------------------------------------------------
        Dim lxAreaName As String

        lxAreaName = els4F.tv1.SelectedNode.Text
        If TVLV_FCT.IsAreaDeviceList Then
            Xd_rsnr = LG(1040) & ": " & lxAreaName      '' "Bereich"
            els4F.lblTitle.Text = using1S(LG(1031), Xd_rsnr) ' "Alle Geräte, die für den Bereich '#' freigegeben sind" 
            els4F.HelpContextID = 4236

        ElseIf (TVLV_FCT.IsModemTv) Then
            If (TVLV_FCT.IsModemDeviceList) Then
                Xd_rsnr = LG(1072) & ": " & lxAreaName      'Handheld
                els4F.lblTitle.Text = using1S(LG(1031), Xd_rsnr) ' "Alle Geräte, die für den Bereich '#' freigegeben sind" 
            Else
                els4F.lblTitle.Text = using1S(LG(545), lxAreaName) '  "Alle Geräte, für die freigegeben, die Daten via Modem übertragen"
                Last_Edit = UCase(LG(811)) ' CShow
            End If
            els4F.HelpContextID = 4241
        Else
            If USE_AREA_ZUO Then
                ' The first part of the node name picks the title. "X0" and "X1" share the same
                ' text template but get different help IDs; any other value shows the plain
                ' all-devices title.
                Xd_rsnr = TVLV_FCT.tvlv_SplitX(els4F.tv1.SelectedNode.Name, 1) '-- TV-Button
                Select Case Xd_rsnr
                    Case "X0"
                        els4F.lblTitle.Text = using1S(LG(545), lxAreaName) '  "Alle Geräte, für die freigegeben, die Daten off-line auswerten"
                        els4F.HelpContextID = 4251
                    Case "X1"
                        els4F.lblTitle.Text = using1S(LG(545), lxAreaName) '  "Alle Geräte, für die freigegeben, die Daten live auswerten"
                        els4F.HelpContextID = 4246
                    Case Else
                        els4F.lblTitle.Text = LG(288) ' "Alle Geräte"
                End Select
            Else
                els4F.lblTitle.Text = LG(288) ' "Alle Geräte"
            End If
        End If
        ' The title is kept in Last_EditTitle and the status bar gets Last_Edit, which the
        ' branches above may have changed.
        Last_EditTitle = els4F.lblTitle.Text
        els4F.sb2.Items(0).Text = Last_Edit
        '---------------------------------------------------------
        LeserNrLen = Get_LeserLen(DbError)
        If DbError Then Return False
        '--------------------------------------------------------------------------------------------
        '-- Spalten
        '--------------------------------------------------------------------------------------------
        With els4F.lvCol
            ' Headers are added with tags in the same order the loop appends sub-items. Sub-items
            ' are placed by position, so adding or moving a column here needs the matching change
            ' in the loop.
            .Clear(True)
            .Width = lv2.Width
            .ColumnHeaders.Add(LG(255), 140)
            .SetColumnTag("desc")
            If (V10_VERSION = False) Then 'B1
                .ColumnHeaders.Add(LG(256), 120)
                .SetColumnTag("dtyp")
            End If
            If (TVLV_FCT.IsModemList = False) Then
                .ColumnHeaders.Add(LG(169), 50, HorizontalAlignment.Center)
                .SetColumnTag("d_id")
            End If
            If UserIsDBA Then
                If (TVLV_FCT.IsModemList = False) Then
                    .ColumnHeaders.Add(LG(290), 81)
                    .SetColumnTag("dsnr")
                End If
            End If
            If TVLV_FCT.IsModemList Then
                ' The width is the larger of 80 and 7 per reader-number character; for example
                ' LeserNrLen 14 gives 98, and LeserNrLen 10 stays at 80.
                .ColumnHeaders.Add(LG(226), MaxI(80, LeserNrLen * 7), HorizontalAlignment.Center)
            Else
                .ColumnHeaders.Add(leser, MaxI(80, LeserNrLen * 7), HorizontalAlignment.Center)
            End If
            .SetColumnTag("lesr")

            If (ShowMandant) Then
                .ColumnHeaders.Add(LG(291), 47, HorizontalAlignment.Center)
                .SetColumnTag("mndt")
            End If
            .ColumnHeaders.Add(LG(292), 87)
            .SetColumnTag("stat")


            If im Then
                .ColumnHeaders.Add(LG(293), 75, HorizontalAlignment.Center)
                .SetColumnTag("door")
                .ColumnHeaders.Add(LG(294), 75, HorizontalAlignment.Center)
                .SetColumnTag("sabo")
            End If
            .ColumnHeaders.Add(LG(150), 103)
            .SetColumnTag("g_am")
            .ColumnHeaders.Add(LG(151), 113)
            .SetColumnTag("gvon")
            .FitColumnWidth1(1, 2100)
        End With
        ' The headers built on lvCol are copied to lv2. The loop later looks up column indexes on
        ' lv2 by the tags set here.
        TVLV_FCT.CopyColumnHeaders(els4F.lvCol, lv2)

        '--------------------------------------------------------------------------------------------
        '-- Daten lesen
        '--------------------------------------------------------------------------------------------
        Dim strTable As String
        Dim strOrder As String
        Dim strWhere As String
        Dim StrSelect As String
        Dim NrOfFields As Integer
        Dim NrOfRows As Integer
        Dim RowsRead As Integer
        Dim ValuesOK As Boolean
        Dim DbRows As String(,)

        StrSelect = "count(*)"
        strTable = "quadalin.Devices"
        strWhere = ""
        strOrder = ""

        NrOfFields = 1
        NrOfRows = 1
        ' The arrays are read from index 1 in both dimensions, so row 0 and field 0 stay unused.
        ReDim DbRows(NrOfRows, NrOfFields)

        ' CheckMandant is set to True again before each ReadXRowsXFields call in this function.
        CheckMandant = True
        ValuesOK = ReadXRowsXFields(strTable, StrSelect, strWhere, strOrder, NrOfFields, NrOfRows, DbRows, 100, RowsRead, DbError, 0, 0)
        If ValuesOK = False Then Return False
        ' The unfiltered count of quadalin.Devices sizes the result array for the filtered query
        ' that follows. A count of 0 returns True with only the columns built.
        NrOfRows = valI(DbRows(1, 1))
        If (NrOfRows = 0) Then
            Return True
        End If

        ' Field order fixes the DbRows indexes used below: 1 DeviceNr, 2 DeviceTyp, 3
        ' DT_Beschreibung, 4 DeviceSerienNr, 5 LeserNr, 6 host address, 7 host port, 8
        ' Beschreibung, 9 Status, 10 change date, 11 changed by, 12 MandantNr, 13 DX_C2, 14
        ' Max_Transponder, 15 LineNr.
        StrSelect = "DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr,TCP_HostAdresse,TCP_HostPort,Beschreibung,Status,LetzteAenderung_am,LetzteAenderung_von,MandantNr,DX_C2,Max_Transponder,LineNr"
        ' Area and modem device lists read the assignment view, limited to devices assigned to the
        ' handheld given by xDeviceNr.
        If (TVLV_FCT.IsAreaDeviceList Or TVLV_FCT.IsModemDeviceList) Then
            strTable = "quadalin.VDevice_Zuordnung"
            strWhere = "where HandheldNr=" & xDeviceNr


        Else
            strTable = "quadalin.VDevices"
            If (USE_AREA_ZUO) Then
                If (TVLV_FCT.IsModemList) Then
                    ' The modem list shows only types 0A and 0B, the same codes treated as modems
                    ' in the type Select below.
                    strWhere = using1S("where DeviceTyp in (#)", "'0A','0B'")
                Else
                    strWhere = using1S("where DeviceTyp in (#)", "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'")
                    Dim SqlStr As String
                    ' This subquery lists every device assigned to a handheld. Several branches
                    ' below exclude those devices from the list.
                    SqlStr = using1S("select DeviceNr from # where HandheldNr >0", "quadalin.VDevice_Zuordnung")
                    ' Node "X1" shows devices with status 1. With ELSLINE_ONLINE2 it also drops
                    ' devices assigned to a handheld.
                    If (TVLV_FCT.tvlv_SplitX(els4F.tv1.SelectedNode.Name, 1) = "X1") Then
                        If (ELSLINE_ONLINE2) Then
                            strWhere = strWhere & using1S(" and Status=1 and Not DeviceNr in (#)", SqlStr)
                        Else
                            strWhere = strWhere & " and Status=1"
                        End If
                    ElseIf (els4F.tv1.SelectedNode.Name = "tvlv-geraet") Then '-- 24.08.2010
                        ' The plain device node keeps any status and drops only devices assigned
                        ' to a handheld.
                        strWhere = strWhere & using1S(" and Not DeviceNr in (#)", SqlStr)
                    Else
                        ' All other nodes show status 0. With ELSLINE_ONLINE2, devices are
                        ' excluded only when AUSSENSTELLEN is set, and then only those assigned
                        ' under types 0A or 0B. Without ELSLINE_ONLINE2, every assigned device is
                        ' excluded.
                        If (ELSLINE_ONLINE2) Then
                            strWhere = strWhere & " and Status=0"
                            If (AUSSENSTELLEN) Then       '' 07.10.2010
                                SqlStr = using2S("select DeviceNr from # where ZuoDeviceTyp in (#)", "quadalin.VDevice_Zuordnung2", "'0A','0B'") 'Andock, Modem
                                strWhere = strWhere & using1S(" and not DeviceNr in (#)", SqlStr)
                            End If
                        Else
                            strWhere = strWhere & using1S(" and Status=0 and Not DeviceNr in (#)", SqlStr)
                        End If
                    End If
                End If
            Else
                strTable = "quadalin.VDevices"
                ' Without area assignment, all devices except type FF are listed.
                strWhere = using1S("where DeviceTyp <> '#'", "FF")

            End If


        End If
        ' Sorting by MandantNr first keeps the devices of each client together in the list.
        strOrder = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr,DeviceNr"

        NrOfFields = 15
        ReDim DbRows(NrOfRows, NrOfFields)

        CheckMandant = True
        ValuesOK = ReadXRowsXFields(strTable,
                                    StrSelect,
                                    strWhere,
                                    strOrder,
                                    NrOfFields,
                                    NrOfRows,
                                    DbRows,
                                    100,
                                    RowsRead,
                                    DbError,
                                    0,
                                    0)
        ' Exit Function leaves the Boolean result at its default, so a failed read returns False.
        If ValuesOK = False Then Exit Function
        For i = 1 To RowsRead
            DeviceNr = valI(DbRows(i, 1))
            xProfibusAdr = DbRows(i, 6) ' TCP_HostAdresse
            xEinheit = DbRows(i, 7)    ' TCP_HostPort
            ' Types not already two characters long go through str0S with length 2, and serial
            ' numbers through str0S with length 8. The key and the type Select below then see the
            ' padded values.
            If (Len(DbRows(i, 2)) <> 2) Then
                xDeviceTyp = str0S(DbRows(i, 2), 2)
            Else
                xDeviceTyp = DbRows(i, 2)
            End If
            If (Len(DbRows(i, 4)) <> 8) Then
                xDeviceSerienNr = str0S(DbRows(i, 4), 8)
            Else
                xDeviceSerienNr = DbRows(i, 4)
            End If

            ' Item key, for example type "12" and DeviceNr 7 give "D-12-7". The DeviceNr keeps
            ' each key distinct for devices of the same type.
            Xv7maxZE_off = using2S("D-#-#", xDeviceTyp, CStr(DeviceNr))

            ' Combined type and serial for the DBA column, for example "12" and "00001234" give
            ' "12.00001234".
            xDeviceSNr = using2S("#.#", xDeviceTyp, xDeviceSerienNr)
            ClassTyp = False
            ClassLes1 = False
            ClassS0 = False
            B2s = False
            p41F = False
            ClassLES2 = False

            ' Sets the image index (the third argument of ListItems.Add at 346) and class flags.
            ' ClassTyp, ClassLes1, and p41F without ClassS0 (types 20, 21, 40, 41, 42, 49, 4D) get
            ' no online refresh at 404. Types 22, 4B and 4F (p41F with ClassS0) relabel the
            ' sabotage column. Unknown types get 7 and no flags.
            Select Case xDeviceTyp

                Case "04", "05", "06", "07"
                    '-- "Z10/C15"
                    xNrOf_Z = 4 : ClassTyp = True
                Case "08", "09"
                    '-- "C800/C810"
                    xNrOf_Z = 40 : ClassTyp = True
                Case "0A", "0B"
                    '-- "kleiner Mod. kodememorier."
                    xNrOf_Z = 17 : ClassTyp = True : ClassS0 = True
                Case "0E"
                    '-- "Zusaetzliche Leseschnittstelle" - READER
                    xNrOf_Z = 43 : ClassLes1 = True
                Case "11"
                    '-- "ELS-3 Leser LS3"
                    xNrOf_Z = 3 : ClassS0 = True
                Case "12"
                    '-- "ELS-3 Leser LS10"
                    xNrOf_Z = 6 : ClassS0 = True
                Case "13"
                    '-- "ELS HBA "
                    xNrOf_Z = 20 : ClassS0 = True
                Case "14"
                    '-- "ELS HBA COMPACT"
                    xNrOf_Z = 24 : ClassS0 = True
                Case "15"
                    '-- "ELS1"
                    xNrOf_Z = 38 : ClassS0 = True
                Case "16"
                    '-- "ELS HBA 2 LU"
                    xNrOf_Z = 43 : ClassS0 = True
                Case "18"
                    '-- "C600" 
                    xNrOf_Z = 48 : ClassS0 = True : B2s = True
                Case "20", "21"
                    '-- "C10/C20"
                    xNrOf_Z = 69 : p41F = True : ClassLES2 = True
                Case "22"
                    '-- "Industrieleser Typ 1"
                    xNrOf_Z = 69 : p41F = True : ClassS0 = True
                Case "31", "33", "35"
                    '-- "HBA KPA"
                    xNrOf_Z = 57 : ClassLes1 = True
                Case "32", "34", "36", "3C" '34 Los; 36 HBA COMPACT
                    '-- HBA COMPACT LO Z576 + KPA  'Industrieleser Typ 3 
                    xNrOf_Z = 57 : ClassS0 = True
                Case "3E"
                    '-- HBA COMPACT HI Z576 

                    xNrOf_Z = 57 : ClassS0 = True
                Case "3F"
                    xNrOf_Z = 67 : ClassS0 = True

                Case "40", "41", "42", "49", "4D"
                    '-- "Barcodeleser, Fingerabdruckleser, Drucker, TeleClock" F-Net
                    xNrOf_Z = 63 : p41F = True : ClassLES2 = True
                Case "4B", "4F" 'Aramis
                    '-- "Barcodeleser, Fingerabdruckleser, Drucker, TeleClock" F-Net
                    xNrOf_Z = 63 : p41F = True : ClassS0 = True
                Case Else

                    xNrOf_Z = 7
            End Select
            ko = DbRows(i, 9)

            ' Status text: "1" gives LG(249). Otherwise ClassS0 or ClassLES2 devices on a multi-
            ' or single-line setup with LineNr "0" show dots; every other case shows LG(248).
            Select Case ko
                Case "1" ' devStatus
                    Xh1tlg = LG(249)
                Case Else
                    If ((ClassS0 Or ClassLES2) And (LINE1.MultiLine Or LINE1.SingleLine)) Then
                        '-- 13.05.2013 - Ist ok.!
                        If DbRows(i, 15) = "0" Then
                            Xh1tlg = ".........."
                        Else
                            Xh1tlg = LG(248)
                        End If
                    Else
                        Xh1tlg = LG(248)
                    End If
            End Select

            ' The item text is the device description (Beschreibung); Handle_Refresh_lv2 phase 2
            ' receives each new item.
            lvItem = lv2.ListItems.Add(Xv7maxZE_off, DbRows(i, 8), xNrOf_Z)
            Handle_Refresh_lv2(2, lv2, lvItem, IsRefresh)
            ' Devices with MandantNr "0" are drawn in QBColor(1).
            If (DbRows(i, 12) = "0") Then
                lvItem.ForeColor = ColorTranslator.FromOle(QBColor(1))
            End If
            ' The type description is replaced by Check_XL, using the padded type and
            ' Max_Transponder, before it is formatted into the type column.
            DbRows(i, 3) = Check_XL(xDeviceTyp, DbRows(i, 3), DbRows(i, 14)) '-- 14.11.2012

            ' The tag lookup runs only while the first row is handled; every later row reuses the
            ' cached index. If the lookup fails on row 1, that column stays empty for all rows.
            If (i = 1) Then If lv2.GetColumnTagIndex("dtyp", k1) Then PXL(1) = k1
            ' The type column combines the checked description with the part of DX_C2 that
            ' SplitField picks for this type.
            If PXL(1) > 0 Then lvItem.SubItems.Add(Format2(DbRows(i, 3), SplitField(DbRows(i, 13), xDeviceTyp)))

            If (TVLV_FCT.IsModemList = False) Then
                If (i = 1) Then If lv2.GetColumnTagIndex("d_id", k1) Then PXL(2) = k1
                If PXL(2) > 0 Then lvItem.SubItems.Add(DbRows(i, 1))

                If UserIsDBA Then
                    If (i = 1) Then If lv2.GetColumnTagIndex("dsnr", k1) Then PXL(3) = k1
                    If PXL(3) > 0 Then lvItem.SubItems.Add(xDeviceSNr)
                End If
            End If

            If (i = 1) Then If lv2.GetColumnTagIndex("lesr", k1) Then PXL(4) = k1
            ' Reader numbers are padded with strSpaceS to LeserNrLen, so the reader column lines
            ' up with the width chosen at 117.
            If PXL(4) > 0 Then lvItem.SubItems.Add(strSpaceS(DbRows(i, 5), LeserNrLen))

            If (ShowMandant) Then
                If (i = 1) Then If lv2.GetColumnTagIndex("mndt", k1) Then PXL(5) = k1
                If PXL(5) > 0 Then lvItem.SubItems.Add(DbRows(i, 12))
            End If
            If (i = 1) Then If lv2.GetColumnTagIndex("stat", k1) Then PXL(6) = k1
            If PXL(6) > 0 Then lvItem.SubItems.Add(Xh1tlg)
            '------------------------------------------------------------------------------------------
            If (im) Then
                If (i = 1) Then If lv2.GetColumnTagIndex("door", k1) Then PXL(7) = k1
                If PXL(7) > 0 Then
                    ' The door and sabotage cells start as dots. p41 keeps the door column index
                    ' so Set_DevStat can fill that cell at 445.
                    lvItem.SubItems.Add("..........")
                    p41 = PXL(7)
                End If
                If (i = 1) Then If lv2.GetColumnTagIndex("sabo", k1) Then PXL(8) = k1
                If PXL(8) > 0 Then
                    lvItem.SubItems.Add("..........")
                    ' For types 22, 4B and 4F the sabotage header gets the LG(1468) prefix and
                    ' width 95. Comparing the header text first means this happens once, not once
                    ' per row.
                    If (p41F And ClassS0) Then
                        If (lv2.ColumnHeaders.Item(PXL(8)).Text = LG(294)) Then
                            lv2.ColumnHeaders.Item(PXL(8)).Text = LG(1468) & " / " & LG(294)
                            lv2.ColumnHeaders.Item(PXL(8)).Width = 95
                        End If
                    End If
                End If

            End If


            If (i = 1) Then If lv2.GetColumnTagIndex("g_am", k1) Then PXL(9) = k1
            ' The change date goes through DateTimeDbToSort before it is shown.
            If PXL(9) > 0 Then lvItem.SubItems.Add(DateTimeDbToSort(DbRows(i, 10)))

            If (i = 1) Then If lv2.GetColumnTagIndex("gvon", k1) Then PXL(10) = k1
            If PXL(10) > 0 Then lvItem.SubItems.Add(DbRows(i, 11))

            If im Then
                If DbRows(i, 9) = "1" Then
                    ' Online status is fetched only for status "1" devices that are not ClassTyp,
                    ' not ClassLes1, and not p41F without ClassS0. Every other device keeps its
                    ' dots.
                    If Not (ClassTyp Or ClassLes1 Or (p41F And Not ClassS0)) Then
                        '--------------------------------------------------------------------------------------------
                        '-- Aktualisieren 
                        '--------------------------------------------------------------------------------------------
                        If (ELSLINE_ONLINE2) Then
                            ' With ELSLINE_ONLINE2 the status comes from Get_OnlineStat. A
                            ' database error here stops the whole fill with False, partway through
                            ' the rows.
                            Xh1tlg = Get_OnlineStat(DeviceNr, DbError)
                            If DbError Then Return False
                        Else
                            OnlineZugriff = True
                            ' With an empty host address OnlineZugriff stays True, so Send_DalbeVio
                            ' is still called. The DX_S0 check runs only when an address is set.
                            ' For DX_S0 "2" or "4", access is allowed only if DX_C3 is exactly 46
                            ' characters long.
                            If (xProfibusAdr <> "") Then
                                '-- monatliche Datenübertragung möglich ?
                                Dim OnlineAdr_DR As String
                                Dim Xv4dtyp As String
                                Dim xWhere As String
                                xWhere = "where DeviceNr=" & DeviceNr
                                ' DX_S0 and, when needed, DX_C3 are read with one extra query each
                                ' per refreshed device.
                                OnlineAdr_DR = Get_Field("quadalin.Devices", "DX_S0", xWhere, DbError, False)
                                If DbError Then Return False
                                If (OnlineAdr_DR = "2") Or (OnlineAdr_DR = "4") Then
                                    Xv4dtyp = Get_Field("quadalin.Devices", "DX_C3", xWhere, DbError, False)
                                    If DbError Then Return False
                                    ' For example, a DX_C3 value 45 characters long blocks access,
                                    ' so the status becomes LG(351) instead of a device call.
                                    OnlineZugriff = Len(Xv4dtyp) = 46
                                End If
                            End If

                            ' Send_DalbeVio gets host address, port, padded type and serial, the
                            ' item text, "R", -1, 0, ClassTyp and Xh1tlg. Xh1tlg is then handed to
                            ' Set_DevStat.
                            If OnlineZugriff Then
                                '-----------------------------------------------------------------
                                '-- Die Online-Zugriff-Prozedur
                                '-----------------------------------------------------------------
                                DC.Send_DalbeVio(xProfibusAdr, xEinheit, xDeviceTyp, xDeviceSerienNr, lvItem.Text, "R", -1, 0, ClassTyp, Xh1tlg)
                            Else
                                Xh1tlg = LG(351)
                            End If
                        End If
                        '--------------------------------------------------------------------------------------------
                        '-- Tür-Status
                        '--------------------------------------------------------------------------------------------
                        If (p41 > 0) Then
                            ' The status column was filled at 374 before this block. Only the door
                            ' cell at column p41 gets the refreshed text here.
                            Call Set_DevStat(xDeviceTyp, Xh1tlg, lvItem, p41)
                        End If
                    End If
                End If
            End If
            '--------------------------------------------------------------------------------------------
            '-- 
            '--------------------------------------------------------------------------------------------
            If (lvItemSelected Is Nothing) Then If (xDeviceNr = DeviceNr) Then lvItemSelected = lvItem
        Next
        '--------------------------------------------------------------------------------------------
        '-- 
        '--------------------------------------------------------------------------------------------
        If Not IsRefresh Then
            ' Only the first row whose DeviceNr matches xDeviceNr is selected and scrolled into
            ' view. On a refresh the selection is left unchanged.
            If (Not lvItemSelected Is Nothing) Then
                lvItemSelected.EnsureVisible()
                lvItemSelected.Selected = True
            End If
        End If
        '--------------------------------------------------------------------------------------------
        '-- 
        '--------------------------------------------------------------------------------------------
        Handle_Refresh_lv2(3, lv2, lvItem, IsRefresh)
        Return True

    End Function
    ''' <summary>
    ''' Looks up reader details for one reader index of a device at a given time. The reader type is
    ''' first mapped to its related history type; any other type is logged and returns True with the
    ''' ByRef outputs unchanged. Device_History is tried first, then Device_OtherData, then a
    ''' generated name built from the caller's xName. A failed read returns False through Exit
    ''' Function.
    ''' </summary>
    Public Function Get_DeviceReaderInfo(ByVal DeviceTyp As String,
                                         ByVal erDatum As String,
                                         ByVal DeviceNr As Integer,
                                         ByVal LeserIdx As Integer,
                                         ByRef KBez20 As String,
                                         ByRef xName As String,
                                         ByRef ZEBuc As Integer) As Boolean

        '-- Rückgabe von erLeserNr , erKBez20, erName und Zeitbuchung aus dem Device_History

        Dim DbError As Boolean

        Dim xDtyp As String

        Dim ValueA As String
        Dim ValuesOK As Boolean

        Dim NrOfFields As Integer
        Dim NrOfRows As Integer
        Dim RowsRead As Integer

        Dim DbRows As String(,)

        Dim strTable As String
        Dim strOrder As String
        Dim strWhere As String
        Dim StrSelect As String

        ' For example DeviceTyp "3F" maps to "3D", and "4D" maps to "43".
        Select Case DeviceTyp
            Case "32" : xDtyp = "31"
            Case "34" : xDtyp = "33"
            Case "36" : xDtyp = "35"
            Case "3C" : xDtyp = "3B"
            Case "3E", "3F" : xDtyp = "3D"
            Case "4D", "4F" : xDtyp = "43"
            Case Else
                DebugInfo(using1S("Falscher Typ: '#' in Get_DeviceReaderInfo", DeviceTyp))
                Return True
        End Select

        strTable = "quadalin.Device_History"
        StrSelect = "Beschreibung,LeserNr,ZE_Buchung"

        ' The history key is the mapped type followed by str0(LeserIdx, 8).
        ValueA = xDtyp & str0(LeserIdx, 8)
        ' ":59" is appended to the first 16 characters of erDatum, so the <= comparison also
        ' includes rows changed later within that minute.
        erDatum = Convert_DateTime(Mid(erDatum, 1, 16) & ":59")

        strWhere = using2S("where DeviceTypSNr='#' and LetzteAenderung_am <= #", ValueA, erDatum)
        strWhere = strWhere & " and DeviceNr=" & DeviceNr
        ' Newest-first order with one row requested returns the latest history entry at or before
        ' the given time.
        strOrder = "order by LetzteAenderung_am desc"

        NrOfFields = 3
        NrOfRows = 1

        ReDim DbRows(NrOfRows, NrOfFields)
        ValuesOK = ReadXRowsXFields(strTable, StrSelect, strWhere, strOrder, NrOfFields, NrOfRows, DbRows, 100, RowsRead, DbError, 0, 1)
        '----------------------------------------------------------------------------------------
        If (ValuesOK = False) Then
            Exit Function
        End If
        '----------------------------------------------------------------------------------------
        If (RowsRead > 0) Then
            ' In Device_History the Beschreibung column fills xName and the LeserNr column fills
            ' KBez20.
            xName = DbRows(1, 1)
            KBez20 = DbRows(1, 2)
            ZEBuc = valI(DbRows(1, 3))
            '----------------------------------------------------------------------------------------
            Return True
        End If

        '--------------------------------------------------------------------------------------------
        '-- Beschreibung aus der Device_OtherData
        '--------------------------------------------------------------------------------------------
        strTable = "quadalin.Device_OtherData"
        StrSelect = "Beschreibung,KBez20,ZE_Buchung"
        strWhere = WhereDeviceNr(DeviceNr) &
                   " and DeviceTyp=" & AddHk(xDtyp) &
                   " and LeserIdx=" & LeserIdx
        strOrder = ""
        NrOfFields = 3
        NrOfRows = 1

        ReDim DbRows(NrOfRows, NrOfFields)
        ValuesOK = ReadXRowsXFields(strTable, StrSelect, strWhere, strOrder, NrOfFields, NrOfRows, DbRows, 100, RowsRead, DbError, 0, 0)
        '----------------------------------------------------------------------------------------
        If (ValuesOK = False) Then
            Exit Function
        End If

        If (RowsRead = 0) Then
            ' With no row found anywhere, the name is the caller's xName cut to 20 characters,
            ' then " - ", LG(13) and the reader index. For example index 2 ends in "2"; type 43
            ' with index 1 ends in "B". KBez20 and ZEBuc are cleared.
            xName = StringMaxChars(xName, 20) & " - " & LG(13) & " " '-- Auf einen max 20 Zeichen Text aufpassen
            If LeserIdx = 1 And xDtyp = "43" Then ' 4D-4F B1 
                xName += "B"
            Else
                xName += CStr(LeserIdx)
            End If
            KBez20 = ""
            ZEBuc = 0
        Else
            xName = DbRows(1, 1)
            KBez20 = DbRows(1, 2)
            ZEBuc = valI(DbRows(1, 3))
        End If
        '----------------------------------------------------------------------------------------
        Return True

    End Function
    ''' <summary>
    ''' Resolves a device from its type and serial, optionally as of erDatum. Outputs are reset
    ''' first, and dTyp "null" returns False with name LG(719). With a date, the newest history row
    ''' at or before that minute is used; if none exists, a second pass reads quadalin.Devices.
    ''' Returns True when a device row is used; it returns False on read failure, or when the
    ''' history row names a device no longer in quadalin.Devices.
    ''' </summary>
    Public Function Get_DeviceInfo(ByVal erDatum As String, _
                                   ByVal dTyp As String, _
                                   ByVal dSNr As String, _
                                   ByRef DeviceNr As Integer, _
                                   ByRef LeserNr As String, _
                                   ByRef xName As String, _
                                   ByRef ZEBuc As Integer, _
                                   ByRef DeviceMndt As Integer) As Boolean

        Get_DeviceInfo = False

        DeviceNr = 0
        LeserNr = ""
        ZEBuc = 0
        DeviceMndt = 0

        If (dTyp = "null") Then
            xName = LG(719)
            Exit Function
        End If
        ' The fallback name takes dTyp from its second character for 2 characters and dSNr from
        ' its second character for 8, then adds LG(296). The name is kept when only the
        ' current-table pass finds the device.
        xName = Mid(dTyp, 2, 2) & "." & Mid(dSNr, 2, 8) & " " ' xName = "13.18765432 "
        xName = xName & LG(296)

        Dim BufTxt As String
        Dim ValueB As String
        Dim DbError1 As Boolean
        Dim DbError2 As Boolean
        Dim DevVerzog As Boolean

        Dim StrSuche As Boolean
        Dim strTable As String
        Dim StrSelect As String
        Dim strWhere As String
        Dim strOrder As String
        Dim NrOfFields As Integer
        Dim NrOfRows As Integer
        Dim RowsRead As Integer
        Dim ValuesOK As Boolean

        Dim DbRows As String(,)

        ' An empty erDatum skips the history search and reads quadalin.Devices directly.
        If (erDatum <> "") Then StrSuche = True

        StrSelect = "DeviceNr,LeserNr,Beschreibung,ZE_Buchung,MandantNr"

        NrOfFields = 5
        NrOfRows = 1
        ReDim DbRows(NrOfRows, NrOfFields)

        ' The loop runs at most twice: a history pass, then a current-table pass. Without a date
        ' it runs once.
        Do While (1 = 1)


            If (StrSuche) Then
                strTable = "quadalin.Device_History"
                ' The history key uses the same character ranges of dTyp and dSNr as the fallback
                ' name, joined without the dot.
                ValueB = Mid(dTyp, 2, 2) & Mid(dSNr, 2, 8) ' xName = "13.18765432 "
                BufTxt = Convert_DateTime(Mid(erDatum, 1, 16) & ":59")
                strWhere = using2S("where DeviceTypSNr='#' and LetzteAenderung_am <= #", ValueB, BufTxt)
                strOrder = "order by LetzteAenderung_am desc"
            Else
                strTable = "quadalin.Devices"
                strWhere = using2S("where DeviceTyp=# and DeviceSerienNr=#", dTyp, dSNr)
                strOrder = ""
            End If

            ValuesOK = ReadXRowsXFields(strTable, StrSelect, strWhere, strOrder, NrOfFields, NrOfRows, DbRows, 100, RowsRead, DbError1, 0, 1)
            '----------------------------------------------------------------------------------------
            If (ValuesOK = False) Then
                Exit Function
            End If
            '----------------------------------------------------------------------------------------

            If (RowsRead > 0) Then
                DeviceNr = valI(DbRows(1, 1))
                If (StrSuche) Then
                    ' Checks that the device from history still exists. If it does not, DeviceNr
                    ' is reset to 0 and the function returns False, with LeserNr and xName taken
                    ' from history.
                    BufTxt = Get_Field("quadalin.Devices", "DeviceNr", "where DeviceNr=" & DeviceNr, DbError2, False)
                    If DbError2 Then
                        DeviceNr = 0
                        Exit Function
                    End If
                    If (BufTxt = "") Then
                        DeviceNr = 0
                        LeserNr = DbRows(1, 2)
                        xName = DbRows(1, 3)
                        Exit Function
                    End If
                End If
                ' DevVerzog means no history row was found and the current table was used.
                ' DeviceNr and the client are set, but the reader and booking values are cleared
                ' and the fallback name stays.
                If DevVerzog Then
                    LeserNr = ""
                    ZEBuc = 0
                Else
                    xName = DbRows(1, 3)
                    LeserNr = DbRows(1, 2)
                    ZEBuc = StringToInt(DbRows(1, 4), 0, 0, 0)
                End If

                ' StringToInt parses the client number with 0 as the fallback value, the same way
                ' ZE_Buchung is parsed above.
                DeviceMndt = StringToInt(DbRows(1, 5), 0, 0, 0)
                Get_DeviceInfo = True
                Exit Do

            End If

            If (StrSuche <> True) Then Exit Do
            ' The second pass switches to quadalin.Devices and marks the result as coming from
            ' current data.
            DevVerzog = True '-------------- 09.09.5
            StrSuche = False

        Loop

    End Function

    ''' <summary>
    ''' Returns the description of the device whose number is valI of xDeviceNr. Get_Field reports
    ''' failures through DbError.
    ''' </summary>
    Public Function Get_DeviceDesc(ByVal xDeviceNr As String, _
                                   ByRef DbError As Boolean) As String

        Dim strSelect As String
        Dim strWhere As String

        strSelect = "Beschreibung"
        strWhere = "where DeviceNr=" & valI(xDeviceNr)

        Get_DeviceDesc = Get_Field("quadalin.Devices", strSelect, strWhere, DbError, False)

    End Function

    ''' <summary>
    ''' Returns the stored type code of the device whose number is valI of xDeviceNr, read from
    ''' quadalin.Devices. Get_Field reports failures through DbError.
    ''' </summary>
    Public Function Get_DeviceTyp(ByVal xDeviceNr As String, _
                                  ByRef DbError As Boolean) As String

        Dim strSelect As String
        Dim strWhere As String

        strSelect = "DeviceTyp"
        strWhere = "where DeviceNr=" & valI(xDeviceNr)

        Get_DeviceTyp = Get_Field("quadalin.Devices", strSelect, strWhere, DbError, False)

    End Function

End Module
