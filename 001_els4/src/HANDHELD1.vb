' Manages devices that hold other devices and the areas (type "FF") that group them. It moves
' device assignments between them, fills list views and combo boxes from database reads, reads
' device lists back from a handheld, checks transponder limits, and queues or removes rows in
' HandheldCmd and HandheldStamm. Most readers size a two-dimensional string array with Get_Count,
' then let ReadXRowsXFields fill rows 1..n with columns 1..k in the order of the field list, and
' erase the array afterwards. Shared state connects the functions: Get_ZuodevDevicesOrAreas fills
' the global xdevice array that Delete_HandheldCmd reads, and CheckMandant is set just before many
' reads. Most functions return False on a database error and leave commit or rollback to the
' caller unless a DoCommit flag is passed.
Imports skctrl4
Imports Microsoft.VisualBasic.Compatibility.VB6

Module HANDHELD1

    ''' <summary>
    ''' DeviceNr of every device of type '04' or '05', filled by Get_Handhelds_hDevice_04 from index
    ''' 1 upward, so index 0 is never filled.
    ''' </summary>
    Public hDevice_04() As Integer
    ''' <summary>
    ''' Comma-separated numbers placed inside an "in (...)" clause by Delete_HandheldCmd when a
    ''' mandant is selected. For "DN" they are matched against DeviceNr and for "SN" against
    ''' StammNr. An empty value adds no filter. Nothing in this module assigns it.
    ''' </summary>
    Public SelectedHhXxx As String
    ''' <summary>
    ''' Number of valid entries in hDevice_04. It is reset to 0 at the start of every
    ''' Get_Handhelds_hDevice_04 call and stays 0 when area assignment is used or no rows exist.
    ''' </summary>
    Public HandheldCount_04 As Integer

    ''' <summary>
    ''' Reassigns the devices dragged in cbData to the destination device DestDeviceNr, or only
    ''' removes their current assignment when DestTyp is "X0" or "X1". All deletes, inserts and
    ''' journal rows form one transaction, so the result is True only after a successful commit and
    ''' every other path returns False.
    ''' </summary>
    Public Function Device_Zuordnung_Aendern(ByVal cbData As DataObject, ByVal DestTyp As String, ByVal DestDeviceNr As String, Optional ByVal SetInactive As Boolean = False) As Boolean
        Device_Zuordnung_Aendern = False
        Dim DbError As Boolean, sTyp As String, sDesc As String, sName As String, sMsg As String, scol As System.Collections.Specialized.StringCollection, kix As Integer, jix As Integer, j As Integer
        Dim Handheld As String, vpara() As String, vCnt As Integer, bedingung As MsgBoxStyle, isArea As Boolean, destDesc As String = ""
        Dim xTyp As String, xNr As String, xList As String, destNr As Integer
        Dim xdelNr As Integer, xinsNr As Integer, xinsCnt As Integer
        ' Each drop-list entry must be a key whose last two underscore-separated parts are the
        ' device type and the DeviceNr. For example "x_21_17" gives type "21" and device 17. An
        ' empty or missing list beeps and returns False.
        If Not cbData.ContainsFileDropList() Then BeepZ() : Exit Function
        scol = cbData.GetFileDropList()
        If scol.Count = 0 Then BeepZ() : Exit Function
        ' Area destinations skip both confirmation dialogs and the destination lookups, so destNr
        ' stays 0 for them.
        isArea = (DestTyp = "X0" Or DestTyp = "X1")
        If Not isArea Then
            sTyp = DEVICE1.Get_DeviceTypDesc(DestTyp, DbError) : If DbError = True Then Exit Function
            sDesc = DEVICE1.Get_DeviceDesc(DestDeviceNr, DbError) : If DbError = True Then Exit Function
            destDesc = Format2(sTyp, sDesc)
            ' With exactly one dragged device, the question names that device and the destination
            ' instead of the source title.
            If scol.Count = 1 Then
                Handheld = cbData.GetFileDropList()(0)
                ' vCnt is the index of the last part. For "a_b_21_17", UBound is 3, so vpara(2) is
                ' "21" and vpara(3) is "17".
                vpara = Split(Handheld, "_", -1, vbTextCompare) : vCnt = UBound(vpara)
                sTyp = DEVICE1.Get_DeviceTypDesc(vpara(vCnt - 1), DbError) : If DbError = True Then Exit Function
                sDesc = DEVICE1.Get_DeviceDesc(vpara(vCnt), DbError) : If DbError = True Then Exit Function
                sName = Format2(sTyp, sDesc)
                sMsg = using2S(LG(1000), sName, destDesc)
                If PRO_TRSMODE_INTELLIGENT Then
                    If DestTyp = "FF" Then
                        Handheld = scol(0)
                        vpara = Split(Handheld, "_", -1, vbTextCompare) : vCnt = UBound(vpara)
                        xTyp = vpara(vCnt - 1)
                        ' The type, passed through AddHk, is searched for in this quoted list of
                        ' types. Only those types add an extra warning when the target is an area
                        ' in intelligent transponder mode.
                        If InStr("'21','22','36','3F','41','49','4B','4D','4F'", AddHk(xTyp), vbTextCompare) > 0 Then
                            sMsg = sMsg & vbCrLf & vbCrLf & Format2(LG(1521), LG(517) & " : " & AddHdLR(LG(1373)))
                            sMsg = sMsg & vbCrLf & using1S(LG(1522), els4F.lblTitle.Text)
                            ' bedingung is otherwise left at 0, so the dialog keeps its first
                            ' button as default. Setting it makes "No" the default for the warned
                            ' types.
                            bedingung = vbDefaultButton2
                        End If
                    End If
                End If
                ' Any answer other than Yes cancels before anything in the database is touched.
                If MsgBox1(sMsg, bedingung Or vbQuestion Or vbYesNo, "") <> vbYes Then Exit Function
                ' The jump skips the batch question, so a single device gets exactly one dialog.
                GoTo lbl_begin
            End If
            '------ batch ------
            sMsg = using2S(LG(1002), els4F.lblTitle.Text, destDesc)
            ' The batch loop collects the descriptions of the dragged devices that have warned
            ' types. jix counts them from its default of 0.
            If PRO_TRSMODE_INTELLIGENT Then
                If DestTyp = "FF" Then
                    xList = "" : xNr = ""
                    For kix = 1 To scol.Count
                        Handheld = scol(kix - 1)
                        vpara = Split(Handheld, "_", -1, vbTextCompare) : vCnt = UBound(vpara)
                        xTyp = vpara(vCnt - 1)
                        If InStr("'21','22','36','3F','41','49','4B','4D','4F'", AddHk(xTyp), vbTextCompare) > 0 Then
                            xNr = vpara(vCnt)
                            sName = DEVICE1.Get_DeviceDesc(xNr, DbError) : If DbError = True Then Exit Function
                            jix = jix + 1
                            If xList = "" Then
                                xList = sName
                            Else
                                xList = xList & ", " & sName
                            End If
                        End If
                    Next kix
                    ' The warning is added only when at least one warned device was found. Exactly
                    ' one device selects text LG(1522) and more than one selects LG(1523).
                    If jix > 0 Then
                        sMsg = sMsg & vbCrLf & vbCrLf & Format2(LG(1521), LG(517) & " : " & AddHdLR(LG(1373)))
                        If jix = 1 Then
                            sMsg = sMsg & vbCrLf & using1S(LG(1522), xList)
                        Else
                            sMsg = sMsg & vbCrLf & using1S(LG(1523), xList)
                        End If
                        bedingung = vbDefaultButton2
                    End If
                End If
            End If
            If MsgBox1(sMsg, bedingung Or vbQuestion Or vbYesNo, "") <> vbYes Then Exit Function
lbl_begin:
            ' The numeric destination and its 20-character name are only needed for the insert and
            ' the journal text in the non-area branch below.
            destNr = valI(DestDeviceNr)
            destDesc = DEVICE1.Get_LeserName20(destNr)
        End If
        ' Devices are set inactive before any assignment changes. If that step fails, nothing else
        ' is done and the function returns False.
        If SetInactive Then
            If ONLINE.Device_Status_Aendern(els4F.lv2, cbData, "0", "0", "0", isArea, False) = False Then Exit Function
        End If
        ' Every dragged device first loses its existing assignment and, for a device target, then
        ' gets a new one to destNr. A device therefore ends up with one assignment at most.
        For kix = 1 To scol.Count
            Handheld = scol(kix - 1)
            vpara = Split(Handheld, "_", -1, vbTextCompare) : vCnt = UBound(vpara)
            xTyp = vpara(vCnt - 1)
            j = valI(vpara(vCnt))
            sName = DEVICE1.Get_LeserName20(j)
            If isArea Then
                ' Area targets pass the current user and the mandant number to the delete. Device
                ' targets pass "" and -1 instead.
                If DEVICE1.Delete_Device_Zuordnung(j, bediener, mandant.MandantNr, False, xdelNr) = False Then DbError = True : Exit For
            Else
                If DEVICE1.Delete_Device_Zuordnung(j, "", -1, False, xdelNr) = False Then DbError = True : Exit For
                ' xinsNr, xinsCnt and xdelNr are handed to each call. Their values after the loop
                ' are what RechteAenderungenAnzeigen shows.
                If DEVICE1.Insert_Device_Zuordnung(destNr, j, "", -1, False, xinsNr, xinsCnt) = False Then DbError = True : Exit For
                Handheld = using2S("# -> #", sName, destDesc)
                ' Writes one journal entry per moved device, with text such as "Reader A ->
                ' Handheld B", built with the "# -> #" pattern.
                DATABASE.Write_Journal("U", TBL_GERAETEZUORDNUNG, "", Handheld, bediener, mandant.MandantNr, False)
            End If
        Next kix
        ' Any failed delete or insert sets DbError and leaves the loop. The rollback then discards
        ' the work of the whole drop, so it either succeeds completely or leaves nothing behind.
        If DbError Then
            DATABASE.Rollback()
        ElseIf DATABASE.Commit() = False Then
            DATABASE.Rollback()
        Else
            ' The change summary is shown only after a successful commit.
            GRUPPE1.RechteAenderungenAnzeigen(xinsNr, xdelNr, xinsCnt)
            Device_Zuordnung_Aendern = True
        End If
    End Function

    ''' <summary>
    ''' Sets or clears the DX_S2 marker of one device through a plain update statement. DoCommit is
    ''' forwarded to the executor.
    ''' </summary>
    Public Function SetHhDeletedFlag(ByVal DeviceNr As Integer, ByVal SetDeleted As Boolean, ByVal DoCommit As Boolean) As Boolean
        SetHhDeletedFlag = False
        Dim DbError As Boolean, xTable As String, value As String, update As String
        xTable = "quadalin.Devices"
        update = using1S("update # ", xTable)
        ' CInt(True) is -1 in Visual Basic, and Math.Abs turns it into 1. The column therefore
        ' receives 1 for True and 0 for False, the same value GetHhDeletedFlag tests for.
        value = "DX_S2=" & Math.Abs(CInt(SetDeleted))
        update = update & using2S("set # where devicenr=#", value, CStr(DeviceNr))
        If SQL_ExecUpdateStatement(TBL_LESER, "", "", update, 0, DbError, "", -1, DoCommit) = False Then Exit Function
        SetHhDeletedFlag = True
    End Function

    ''' <summary>
    ''' Reads DX_S2 of the device. Only the value 1 counts as True, so 0, null or any other value
    ''' gives False. Read failures are reported through DbError.
    ''' </summary>
    Public Function GetHhDeletedFlag(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Boolean
        Dim xName As String, where As String
        xName = "DX_S2" : where = "where DeviceNr=" & DeviceNr
        GetHhDeletedFlag = (Get_Result("quadalin.Devices", xName, where, DbError) = 1)
    End Function

#Region "handheld"

    ''' <summary>
    ''' Fills lv1 with devices not yet assigned to any handheld whose types may be assigned to a
    ''' device of DeviceTyp. Mandant rules and the TCP host address filter rows out further. Returns
    ''' False only on a read error, and True for a type with no allowed list.
    ''' </summary>
    Public Function Get_Free_Devices_lv1(ByVal DeviceNr As Integer, ByVal DeviceTyp As String, ByVal MandantNr As Integer, ByVal ZuoDevMndt As Integer, ByVal lv1 As ctrl_lv) As Boolean
        Get_Free_Devices_lv1 = False
        Dim DbError As Boolean, imgIdx As Integer, zusatz As Boolean, wondertyp As Boolean
        Dim i As Integer, j As Integer, nVB As Integer, nSP As Integer, hDevice(,) As String, xwhere As String, krzl As Boolean
        Dim tableN As String, item As ListViewItem
        Dim iFld As String, oder As String, xstr As String, xdtyp As String
        Dim dxVersion As Integer
        tableN = "quadalin.Devices"
        nVB = Get_Count(tableN, "", 1, DbError) : If DbError Then Exit Function
        ' The array is sized from the total row count of Devices, so any filtered result fits. The
        ' 7 columns follow iFld: 1 DeviceNr, 2 DeviceTyp, 3 DT_Beschreibung, 4 LeserNr, 5
        ' Beschreibung, 6 MandantNr, 7 TCP_HostAdresse.
        nSP = 7 : ReDim hDevice(nVB, nSP)
        tableN = "quadalin.VDevices"
        iFld = "DeviceNr,DeviceTyp,DT_Beschreibung,LeserNr,Beschreibung,MandantNr,TCP_HostAdresse"
        ' This subquery is used below to exclude every device that already appears in
        ' Device_Zuordnung with a HandheldNr above 0.
        xstr = "select DeviceNr from quadalin.Device_Zuordnung where HandheldNr >0"
        Select Case DeviceTyp
            Case "04", "05"
                xwhere = using1S("where DeviceTyp in (#) and status=0", "'11','12','13'")
            Case "06", "07"
                xwhere = using1S("where DeviceTyp in (#) and status=0", "'14'")
            Case "08", "09"
                ' For "08"/"09" the allowed list depends on the stored version number that
                ' Get_HandheldVersion2 writes. Version 22 or more adds '32','34', version 21 adds
                ' only '32', and anything lower allows just '15','16'.
                dxVersion = DEVICE2.GetDxVersion(DeviceNr, DbError) : If DbError Then Exit Function
                If dxVersion >= 22 Then
                    xwhere = using1S("where DeviceTyp in (#) and status=0", "'11','12','13','15','16','32','34'")
                ElseIf dxVersion = 21 Then
                    xwhere = using1S("where DeviceTyp in (#) and status=0", "'11','12','13','15','16','32'")
                Else
                    xwhere = using1S("where DeviceTyp in (#) and status=0", "'15','16'")
                End If
            Case "0A", "0B"
                zusatz = True : xwhere = using1S("where DeviceTyp in (#) and status=0", "'11','12','13','15','18','32','34'")
            ' Area targets accept the widest list of types and, unlike the other branches, do not
            ' require status=0.
            Case "FF"
                wondertyp = True : xwhere = using1S("where DeviceTyp in (#)", "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'")
            Case Else
                ' Any other DeviceTyp lists nothing, beeps and still reports success.
                BeepX() : Erase hDevice : Get_Free_Devices_lv1 = True : Exit Function
        End Select
        xwhere = xwhere & " and not DeviceNr in (" & xstr & ")"
        oder = "order by DeviceTyp,Beschreibung,LeserNr"
        ' With the mandant column shown and a mandant given, rows are limited to mandant 0 or that
        ' mandant. Otherwise the shared CheckMandant flag is set before the read.
        If ShowMandant Then
            If MandantNr > 0 Then xwhere = xwhere & using1I(" and MandantNr in (0,#)", MandantNr)
        Else
            CheckMandant = True
        End If
        If ReadXRowsXFields(tableN, iFld, xwhere, oder, nSP, nVB, hDevice, 100, i, krzl, 0, 0) = False Then Erase hDevice : Exit Function
        For j = 1 To i
            ' A non-empty TCP host address sets krzl. Such devices get no icon and are skipped,
            ' except when the target is an area.
            krzl = (hDevice(j, 7) <> "")
            If krzl And wondertyp = False Then
                imgIdx = 0
            Else
                ' Each type maps to its icon index. A type not listed gets 0, which keeps the row
                ' out of the list.
                Select Case hDevice(j, 2)
                    Case "11" : imgIdx = 3
                    Case "12" : imgIdx = 6
                    Case "13" : imgIdx = 10
                    Case "14" : imgIdx = 11
                    Case "15" : imgIdx = 17
                    Case "16" : imgIdx = 19
                    Case "18" : imgIdx = 24
                    Case "20", "21", "22" : imgIdx = 35
                    Case "32", "34", "36", "3C", "3E" : imgIdx = 30
                    Case "3F" : imgIdx = 34
                    Case "40", "41", "42", "49", "4B", "4D", "4F" : imgIdx = 33
                    Case Else : imgIdx = 0
                End Select
            End If
            If imgIdx > 0 Then
                ' In the mandant version, a mandant-0 device is hidden when a mandant is given and
                ' ZuoDevMndt is above 0. For modem or area targets with ZuoDevMndt 0, devices of
                ' any mandant other than 0 are hidden.
                If MANDANTEN_VERSION Then
                    If MandantNr > 0 Then
                        If hDevice(j, 6) = "0" Then
                            If ZuoDevMndt > 0 Then imgIdx = 0
                        End If
                    End If
                    If imgIdx > 0 Then
                        If (zusatz Or wondertyp) Then
                            If ZuoDevMndt = 0 Then
                                If hDevice(j, 6) <> "0" Then imgIdx = 0
                            End If
                        End If
                    End If
                End If
                If imgIdx > 0 Then
                    ' The key has the form "D-type-number", for example "D-15-42". Other code
                    ' takes Mid(key,3,2) as the type and Mid(key,6) as the number.
                    xdtyp = using2S("D-#-#", hDevice(j, 2), hDevice(j, 1))
                    ' The item text is Beschreibung, followed by type description, DeviceNr and
                    ' LeserNr as sub-items.
                    item = lv1.ListItems.Add(xdtyp, hDevice(j, 5), imgIdx)
                    item.SubItems.Add(hDevice(j, 3))
                    item.SubItems.Add(hDevice(j, 1))
                    item.SubItems.Add(hDevice(j, 4))
                End If
            End If
        Next j
        Erase hDevice : Get_Free_Devices_lv1 = True
    End Function

    ''' <summary>
    ''' Lists the devices assigned to ZuoDeviceNr in lst, with each DeviceNr stored as item data. A
    ''' ZuoDeviceNr of 0 leaves the list empty.
    ''' </summary>
    Public Sub Get_Zuo_Devices_lstM(ByVal MandantNr As Integer, ByVal ZuoDeviceNr As Integer, ByVal lst As ctrl_lst)
        If lst.Items.Count > 0 Then lst.Items.Clear()
        If ZuoDeviceNr = 0 Then Exit Sub
        Dim DbError As Boolean, DeviceNr As Integer, ix As Integer, i As Integer, nVB As Integer, nSP As Integer, nFL As Integer
        Dim hDevice(,) As String
        Dim iFld As String, xWhere As String, oder As String, krzl As Boolean
        Dim tableN As String
        tableN = "quadalin.Devices"
        nVB = Get_Count(tableN, "", 1, DbError) : If DbError Then Exit Sub
        ' Sized from the total device count. The three columns follow iFld: DeviceNr, LeserNr,
        ' Beschreibung.
        nSP = 3 : ReDim hDevice(nVB, nSP)
        tableN = "quadalin.VDevice_Zuordnung"
        iFld = "DeviceNr,LeserNr,Beschreibung"
        xWhere = using1I("where HandheldNr=#", ZuoDeviceNr)
        oder = "order by DeviceTyp,Beschreibung,LeserNr"
        If ShowMandant Then
            If MandantNr > 0 Then xWhere = xWhere & using1I(" and MandantNr in (0,#)", MandantNr)
        Else
            CheckMandant = True
        End If
        If ReadXRowsXFields(tableN, iFld, xWhere, oder, nSP, nVB, hDevice, 100, nFL, krzl, 0, 0) = False Then Erase hDevice : Exit Sub
        For i = 1 To nFL
            DeviceNr = valI(hDevice(i, 1))
            ' When a device has no LeserNr, its DeviceNr is shown after LG(169) instead, so every
            ' entry stays identifiable.
            If hDevice(i, 2) = "" Then
                ix = lst.Items.Add(Format2(hDevice(i, 3), LG(169) & ": " & hDevice(i, 1)))
            Else
                ix = lst.Items.Add(Format2(hDevice(i, 3), leser & ": " & hDevice(i, 2)))
            End If
            Support.SetItemData(lst, ix, DeviceNr)
        Next i
        Erase hDevice
    End Sub

    ''' <summary>
    ''' Builds columns in the shared template els4F.lvCol, copies them to lv1, and then lists the
    ''' devices assigned to DeviceNr. The sub-items added per row must follow the same column order:
    ''' desc, dtyp (outside V10), lesr, then mndt when shown.
    ''' </summary>
    Public Function Get_Handheld_DevicesShort_lv1(ByVal DeviceNr As Integer, ByVal NodeKey As String, ByVal lv1 As ctrl_lv) As Boolean
        Get_Handheld_DevicesShort_lv1 = False
        Dim DbError As Boolean, imgIdx As Integer, Max_Transponder As Integer, hDevice(,) As String, xWhere As String, krzl As Boolean
        Dim tableN As String, item As ListViewItem, key As String, nVB As Integer, i As Integer
        Dim iFld As String, oder As String, xstr As String, nViewTab As Integer, nFL As Integer
        With els4F.lvCol
            .Clear(True)
            .Width = lv1.Width
            .ColumnHeaders.Add(LG(255), CPixelsX(2100)) : .SetColumnTag("desc")
            If V10_VERSION = False Then
                tableN = "quadalin.Devices"
                ' Each database dialect names the string-length function differently: len for
                ' MSSQL, strlen for Firebird, length otherwise.
                If USE_MSSQL Then
                    iFld = "max(len(DX_C2))"
                ElseIf USE_FBSQL Then
                    iFld = "max(strlen(DX_C2))"
                Else
                    iFld = "max(length(DX_C2))"
                End If
                xWhere = "where DX_C2 is not null"
                xstr = Get_Field(tableN, iFld, xWhere, DbError, False) : If DbError Then Exit Function
                ' The longest DX_C2 length is capped at 20, so the type column is at most
                ' CPixelsX(2100 + 20*40) = CPixelsX(2900). A null result from an empty table goes
                ' through StringToInt with default 0.
                Max_Transponder = MinI(20, StringToInt(xstr, 0, 0, 0))
                .ColumnHeaders.Add(LG(256), CPixelsX(2100 + Max_Transponder * 40)) : .SetColumnTag("dtyp")
            End If
            .ColumnHeaders.Add(leser, CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center) : .SetColumnTag("lesr")
            If ShowMandant Then .ColumnHeaders.Add(LG(291), CPixelsX(705), HorizontalAlignment.Center) : .SetColumnTag("mndt")
            .FitColumnWidth1(1, 2100)
        End With
        CopyColumnHeaders(els4F.lvCol, lv1)
        '-------------------------
        tableN = "quadalin.Devices"
        nVB = Get_Count(tableN, "", 1, DbError) : If DbError Then Exit Function
        ' The 8 columns follow iFld: 1 Beschreibung, 2 DeviceNr, 3 LeserNr, 4 DeviceTyp, 5
        ' DT_Beschreibung, 6 MandantNr, 7 Max_Transponder, 8 DX_C2.
        nViewTab = 8 : ReDim hDevice(nVB, nViewTab)
        tableN = "quadalin.VDevice_Zuordnung"
        iFld = "Beschreibung,DeviceNr,LeserNr,DeviceTyp,DT_Beschreibung,MandantNr,Max_Transponder,DX_C2"
        xWhere = using1I("where HandheldNr=#", DeviceNr)
        oder = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr,DeviceNr"
        CheckMandant = True
        If ReadXRowsXFields(tableN, iFld, xWhere, oder, nViewTab, nVB, hDevice, 100, nFL, krzl, 0, 0) = False Then Erase hDevice : Exit Function
        '
        For i = 1 To nFL
            imgIdx = IconIdx_Device(hDevice(i, 4))
            ' The key is NodeKey_type_number, the same underscore form that
            ' Device_Zuordnung_Aendern splits when these items are dragged.
            key = NodeKey + "_" + hDevice(i, 4) + "_" + hDevice(i, 2)
            ' Rows with MandantNr "0" are drawn in QBColor(1).
            item = lv1.ListItems.Add(key, hDevice(i, 1), imgIdx) : If hDevice(i, 6) = "0" Then item.ForeColor = ColorTranslator.FromOle(QBColor(1))
            If V10_VERSION = False Then
                ' The type description is first passed through Check_XL together with type and
                ' Max_Transponder, then combined with the split DX_C2 text.
                hDevice(i, 5) = DEVICE1.Check_XL(hDevice(i, 4), hDevice(i, 5), hDevice(i, 7))
                item.SubItems.Add(Format2(hDevice(i, 5), DEVICE1.SplitField(hDevice(i, 8), hDevice(i, 4))))
            End If
            item.SubItems.Add(strSpaceS(hDevice(i, 3), LeserNrLen))
            If ShowMandant Then item.SubItems.Add(hDevice(i, 6))
        Next i
        Erase hDevice : item = Nothing
        ' In list view mode the first column becomes min(max(140, width\2) - 40, 240). A width of
        ' 600 gives 240, a width of 200 gives 100.
        If lv1.View = View.List Then lv1.Columns(0).Width = MinI(MaxI(140, lv1.Width \ 2) - 40, 240)
        Get_Handheld_DevicesShort_lv1 = True
    End Function

#Region "old version"

    ''' <summary>
    ''' Loads the numbers of all '04'/'05' devices into hDevice_04 and HandheldCount_04. With area
    ''' assignment it loads nothing, leaves the count at 0 and still returns True.
    ''' </summary>
    Public Function Get_Handhelds_hDevice_04() As Boolean
        Get_Handhelds_hDevice_04 = False : HandheldCount_04 = 0
        If USE_AREA_ZUO Then Get_Handhelds_hDevice_04 = True : Exit Function
        Dim DbError As Boolean, i As Integer, nVB As Integer, nSP As Integer, nFL As Integer
        Dim hDevice(,) As String, iFld As String, xWhere As String, oder As String, krzl As Boolean
        Dim tableN As String
        tableN = "quadalin.Devices"
        iFld = "DeviceNr,DeviceTyp"
        xWhere = using1S("where DeviceTyp in (#)", "'04','05'")
        oder = "order by DeviceNr"
        nVB = Get_Count(tableN, xWhere, 1, DbError) : If DbError Then Exit Function
        nSP = 2 : ReDim hDevice(nVB, nSP)
        If ReadXRowsXFields(tableN, iFld, xWhere, oder, nSP, nVB, hDevice, 100, nFL, krzl, 0, 0) = False Then Erase hDevice : Exit Function
        ' With no rows, hDevice_04 keeps its earlier content, but HandheldCount_04 is already 0,
        ' so callers bounded by the count see nothing.
        If nFL = 0 Then Erase hDevice : Get_Handhelds_hDevice_04 = True : Exit Function
        ' ReDim without Preserve discards the previous numbers before the new ones are written
        ' from index 1.
        ReDim hDevice_04(nFL)
        For i = 1 To nFL
            hDevice_04(i) = valI(hDevice(i, 1))
        Next i
        Erase hDevice : HandheldCount_04 = nFL : Get_Handhelds_hDevice_04 = True
    End Function

#End Region

    ''' <summary>
    ''' Lists all devices whose type is in DeviceTyp, which is inserted unchanged into "in (...)".
    ''' The caller must therefore pass a quoted list such as "'04','05'". The columns depend on
    ''' whether NodeKey is the area node.
    ''' </summary>
    Public Function Get_HandheldsShort_lv1(ByVal DeviceTyp As String, ByVal NodeKey As String, ByVal lv1 As ctrl_lv) As Boolean
        Get_HandheldsShort_lv1 = False
        Dim DbError As Boolean, imgIdx As Integer, Max_Transponder As Integer, hDevice(,) As String, xwhere As String, krzl As Boolean, areaNr As Integer
        Dim tableN As String, item As ListViewItem, key As String, nVB As Integer, i As Integer
        Dim iFld As String, oder As String, nViewTab As Integer, nFL As Integer, IsFTag As Boolean
        With els4F.lvCol
            .Clear(True)
            .Width = lv1.Width
            .ColumnHeaders.Add(LG(120), 140) : .SetColumnTag("desc")
            If V10_VERSION = False Then
                ' Under the area node, the second column shows DX_S4 and only in intelligent
                ' transponder mode. Other nodes show the type description.
                If NodeKey = "tvlv-area" Then
                    If PRO_TRSMODE_INTELLIGENT Then .ColumnHeaders.Add(LG(1441), 47, HorizontalAlignment.Center) : .SetColumnTag("b_id")
                Else
                    .ColumnHeaders.Add(LG(256), 140) : .SetColumnTag("dtyp")
                End If
            End If
            .ColumnHeaders.Add(LG(226), MaxI(80, LeserNrLen * 7), HorizontalAlignment.Center) : .SetColumnTag("lesr")
            If ShowMandant Then .ColumnHeaders.Add(LG(291), 47, HorizontalAlignment.Center) : .SetColumnTag("mndt")
            .FitColumnWidth0(0, 140)
        End With
        CopyColumnHeaders(els4F.lvCol, lv1)
        '-------------------------
        tableN = "quadalin.VDevices"
        xwhere = using1S("where DeviceTyp in (#)", DeviceTyp)
        nVB = Get_Count(tableN, xwhere, 1, DbError) : If DbError Then Exit Function
        nViewTab = 8 : ReDim hDevice(nVB, nViewTab)
        ' The 8 columns follow iFld: 1 Beschreibung, 2 DeviceNr, 3 DeviceTyp, 4 LeserNr, 5
        ' MandantNr, 6 DT_Beschreibung, 7 Max_Transponder, 8 DX_S4.
        iFld = "Beschreibung,DeviceNr,DeviceTyp,LeserNr,MandantNr,DT_Beschreibung,Max_Transponder,DX_S4"
        oder = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr,DeviceNr"
        CheckMandant = True
        If ReadXRowsXFields(tableN, iFld, xwhere, oder, nViewTab, nVB, hDevice, 100, nFL, IsFTag, 0, 0) = False Then Erase hDevice : Exit Function
        '
        For i = 1 To nFL
            ' Reset per row, so only area rows can show a value in the DX_S4 column.
            Max_Transponder = 0
            Select Case hDevice(i, 3)
                Case "04", "05", "06", "07"
                    imgIdx = 4
                Case "08", "09"
                    imgIdx = 40
                Case "0A", "0B"
                    imgIdx = 17
                Case "0E"
                    imgIdx = 43
                Case "31", "33", "35"
                    imgIdx = 57
                Case "FF"
                    ' The value used for areas comes from DX_S4 (column 8), not from the
                    ' Max_Transponder column.
                    Max_Transponder = valI(hDevice(i, 8))
                    If PRO_TRSMODE_INTELLIGENT = True And Max_Transponder > 0 Then
                        areaNr = valI(hDevice(i, 2))
                        ' An area with a positive value in intelligent mode gets icon 65 when
                        ' AreaHasValidGroupID holds and 26 otherwise. A lookup error returns False
                        ' with the list partly filled.
                        krzl = DEVICE2.AreaHasValidGroupID(areaNr, DbError) : If DbError Then Exit Function
                        If krzl Then
                            imgIdx = 65
                        Else
                            imgIdx = 26
                        End If
                    Else
                        imgIdx = 26
                    End If
                Case Else
                    imgIdx = 7
            End Select
            key = NodeKey + "_" + hDevice(i, 3) + "_" + hDevice(i, 2)
            item = lv1.ListItems.Add(key, hDevice(i, 1), imgIdx)
            If hDevice(i, 5) = "0" Then item.ForeColor = ColorTranslator.FromOle(QBColor(1))
            If V10_VERSION = False Then
                If NodeKey = "tvlv-area" Then
                    If PRO_TRSMODE_INTELLIGENT Then
                        If Max_Transponder = 0 Then
                            item.SubItems.Add("   ")
                        Else
                            item.SubItems.Add(strSpace(Max_Transponder, 3))
                        End If
                    End If
                Else
                    ' Check_XL adjusts the type description only for the types with icon 4 ("04"
                    ' to "07").
                    If imgIdx = 4 Then hDevice(i, 6) = DEVICE1.Check_XL(hDevice(i, 3), hDevice(i, 6), hDevice(i, 7))
                    item.SubItems.Add(hDevice(i, 6))
                End If
            End If
            item.SubItems.Add(strSpaceS(hDevice(i, 4), LeserNrLen))
            If ShowMandant Then item.SubItems.Add(hDevice(i, 5))
        Next i
        Erase hDevice : item = Nothing
        If lv1.View = View.List Then lv1.Columns(0).Width = MinI(MaxI(140, lv1.Width \ 2) - 40, 240)
        Get_HandheldsShort_lv1 = True
    End Function

    ''' <summary>
    ''' Fills the main list lv2 either with areas or with handheld-like devices, chosen by the
    ''' shared IsAreaList flag. It also sets the list tag, window title, help context and status
    ''' text, and reselects the row of xDeviceNr. Handle_Refresh_lv2 is called with phase 1 before
    ''' filling, phase 2 after each new item and phase 3 at the end.
    ''' </summary>
    Public Function Get_HandheldsOrAreas_lv2(ByVal xDeviceNr As Integer, ByVal lv2 As ctrl_lv, ByVal IsRefresh As Boolean) As Boolean
        Get_HandheldsOrAreas_lv2 = False
        Dim DbError As Boolean, imgIdx As Integer, Max_Transponder As Integer, hDevice(,) As String, xwhere As String, c2 As String, dx_s2 As String, dx_s4 As String
        Dim xTable As String, item As ListViewItem, key As String, xDescr As String, nVB As Integer, i As Integer, j As Integer, ChekFTag As Boolean, xstr As String
        Dim oder As String, nFL As Integer, DeviceNr As Integer
        Dim TmpItem As ListViewItem : TmpItem = Nothing
        Dim IsTmpItemFound As Boolean
        xDescr = ""
        Handle_Refresh_lv2(1, lv2, Nothing, IsRefresh)
        els4F.lv2_ClearTitle(True)
        If IsAreaList Then
            lv2.Tag = "Key_Areas"
            els4F.lblTitle.Text = using1S(LG(545), LG(1042)) : Last_Edit = UCase(LG(1042)) : els4F.HelpContextID = 4236
        Else
            lv2.Tag = "Key_Handhelds"
            els4F.lblTitle.Text = using1S(LG(545), LG(1056)) : Last_Edit = UCase(LG(1056)) : els4F.HelpContextID = 4231
        End If
        Last_EditTitle = els4F.lblTitle.Text : els4F.sb2.Items(0).Text = Last_Edit
        ' Refreshes the shared LeserNrLen, which sets the reader column width here and the padding
        ' by strSpaceS in the other list functions.
        LeserNrLen = DEVICE1.Get_LeserLen(DbError) : If DbError Then Exit Function
        With els4F.lvCol
            .Clear(True)
            .Width = lv2.Width
            If IsAreaList Then
                .ColumnHeaders.Add(LG(1042), CPixelsX(2100)) : .SetColumnTag("desc")
                If PRO_TRSMODE_INTELLIGENT Then .ColumnHeaders.Add(LG(1441), CPixelsX(705), HorizontalAlignment.Center) : .SetColumnTag("b_id")
                .ColumnHeaders.Add(LG(226), CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center) : .SetColumnTag("lesr")
                If ShowMandant Then .ColumnHeaders.Add(LG(291), CPixelsX(705), HorizontalAlignment.Center) : .SetColumnTag("mndt")
            Else
                .ColumnHeaders.Add(LG(255), CPixelsX(2100)) : .SetColumnTag("desc")
                If V10_VERSION = False Then .ColumnHeaders.Add(LG(256), CPixelsX(2100)) : .SetColumnTag("dtyp")
                .ColumnHeaders.Add(LG(169), CPixelsX(750), HorizontalAlignment.Center) : .SetColumnTag("d_id")
                If UserIsDBA Then .ColumnHeaders.Add(LG(290), CPixelsX(1215)) : .SetColumnTag("dsnr")
                .ColumnHeaders.Add(LG(226), CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center) : .SetColumnTag("lesr")
                If ShowMandant Then .ColumnHeaders.Add(LG(291), CPixelsX(705), HorizontalAlignment.Center) : .SetColumnTag("mndt")
                .ColumnHeaders.Add(LG(292), CPixelsX(1305)) : .SetColumnTag("stat")
            End If
            ' The change date and changed-by columns always come last. Each row adds its sub-items
            ' in the same order below.
            .ColumnHeaders.Add(LG(150), CPixelsX(1545)) : .SetColumnTag("g_am")
            .ColumnHeaders.Add(LG(151), CPixelsX(1695)) : .SetColumnTag("gvon")
            .FitColumnWidth1(1, 2100)
        End With
        CopyColumnHeaders(els4F.lvCol, lv2)
        '-------------------------
        xTable = "quadalin.Devices" : c2 = "count(*)"
        If IsAreaList Then
            xwhere = using1S("where DeviceTyp in ('#')", "FF")
        Else
            xstr = AddByComma("'04','05','06','07','08','09'", AddHk("0E"))
            xstr = AddByComma(xstr, AddHk("31"))
            xstr = AddByComma(xstr, AddHk("33"))
            xstr = AddByComma(xstr, AddHk("35"))
            xwhere = using1S("where DeviceTyp in (#)", xstr)
        End If
        oder = ""
        '
        nVB = 1 : nFL = 1
        ReDim hDevice(nFL, nVB)
        CheckMandant = True
        If ReadXRowsXFields(xTable, c2, xwhere, oder, nVB, nFL, hDevice, 100, i, ChekFTag, 0, 0) = False Then Erase hDevice : Exit Function
        nFL = valI(hDevice(1, 1))
        ' With no matching device, the list keeps only its headers and the function still returns
        ' True.
        If nFL = 0 Then Erase hDevice : Get_HandheldsOrAreas_lv2 = True : Exit Function
        '
        xTable = "quadalin.VDevices"
        ' The 12 columns follow this list: 1 DeviceNr, 2 DeviceTyp, 3 DT_Beschreibung, 4
        ' DeviceSerienNr, 5 LeserNr, 6 Beschreibung, 7 Status, 8 changed-at, 9 changed-by, 10
        ' MandantNr, 11 Max_Transponder, 12 DX_S4.
        c2 = "DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr,Beschreibung,Status,LetzteAenderung_am,LetzteAenderung_von,MandantNr,Max_Transponder,DX_S4"
        oder = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr,DeviceNr"
        nVB = 12 : ReDim hDevice(nFL, nVB)
        CheckMandant = True
        If ReadXRowsXFields(xTable, c2, xwhere, oder, nVB, nFL, hDevice, 100, i, ChekFTag, 0, 0) = False Then Erase hDevice : Exit Function
        '
        For j = 1 To i
            DeviceNr = valI(hDevice(j, 1))
            ' Type and serial number are normalized by str0S to 2 and 8 characters when their
            ' length differs. The key "D-type-number" and the DBA text "type.serial" are built
            ' from the normalized values.
            If Len(hDevice(j, 2)) <> 2 Then
                dx_s2 = str0S(hDevice(j, 2), 2)
            Else
                dx_s2 = hDevice(j, 2)
            End If
            If Len(hDevice(j, 4)) <> 8 Then
                dx_s4 = str0S(hDevice(j, 4), 8)
            Else
                dx_s4 = hDevice(j, 4)
            End If
            key = using2S("D-#-#", dx_s2, CStr(DeviceNr))
            xDescr = using2S("#.#", dx_s2, dx_s4)
            '
            Select Case dx_s2
                Case "04", "05", "06", "07" : imgIdx = 4
                Case "08", "09" : imgIdx = 40
                Case "0A", "0B" : imgIdx = 17
                Case "0E" : imgIdx = 43
                Case "31", "33", "35" : imgIdx = 57
                Case "FF"
                    ' For areas, the value in the group column comes from DX_S4 (column 12). Icons
                    ' 65 and 26 are chosen as in Get_HandheldsShort_lv1.
                    Max_Transponder = valI(hDevice(j, 12))
                    If PRO_TRSMODE_INTELLIGENT = True And Max_Transponder > 0 Then
                        ChekFTag = DEVICE2.AreaHasValidGroupID(DeviceNr, DbError) : If DbError Then Exit Function
                        If ChekFTag Then imgIdx = 65 Else imgIdx = 26
                    Else
                        imgIdx = 26
                    End If
                Case Else : imgIdx = 7
            End Select
            If IsAreaList = False Then
                ' Status "1" shows LG(249). Every other value, including empty, shows LG(248).
                Select Case hDevice(j, 7)
                    Case "1" : xstr = LG(249)
                    Case Else : xstr = LG(248)
                End Select
            End If
            item = lv2.ListItems.Add(key, hDevice(j, 6), imgIdx)
            Handle_Refresh_lv2(2, lv2, item, IsRefresh)
            If hDevice(j, 10) = "0" Then item.ForeColor = ColorTranslator.FromOle(QBColor(1))
            If IsAreaList Then
                If PRO_TRSMODE_INTELLIGENT Then
                    If Max_Transponder = 0 Then
                        item.SubItems.Add("   ")
                    Else
                        item.SubItems.Add(strSpace(Max_Transponder, 3))
                    End If
                End If
                item.SubItems.Add(strSpaceS(hDevice(j, 5), LeserNrLen))
            Else
                If V10_VERSION = False Then
                    If imgIdx = 4 Then hDevice(j, 3) = DEVICE1.Check_XL(hDevice(j, 2), hDevice(j, 3), hDevice(j, 11))
                    item.SubItems.Add(hDevice(j, 3))
                End If
                item.SubItems.Add(hDevice(j, 1))
                If UserIsDBA Then item.SubItems.Add(xDescr)
                item.SubItems.Add(strSpaceS(hDevice(j, 5), LeserNrLen))
            End If
            If ShowMandant Then item.SubItems.Add(hDevice(j, 10))
            ' For handhelds the sub-item order is dtyp (outside V10), DeviceNr, type.serial (DBA
            ' only), LeserNr, mandant (if shown), status, date, user. It must match the headers
            ' built above.
            If IsAreaList = False Then item.SubItems.Add(xstr)
            item.SubItems.Add(DateTimeDbToSort(hDevice(j, 8)))
            item.SubItems.Add(hDevice(j, 9))
            '
            If IsTmpItemFound = False Then
                If xDeviceNr = DeviceNr Then
                    TmpItem = item : IsTmpItemFound = True
                End If
            End If
        Next j
        If IsTmpItemFound Then TmpItem.EnsureVisible() : TmpItem.Selected = True
        ' Phase 3 of the refresh handling receives the last item added, or Nothing when the loop
        ' added none.
        Erase hDevice : Handle_Refresh_lv2(3, lv2, item, IsRefresh)
        '
        Get_HandheldsOrAreas_lv2 = True
    End Function

#End Region

#Region "deviceF-cb"

    ''' <summary>
    ''' Fills cb with devices of the types in TypeSelect (a quoted list) that a device of mandant
    ''' DeviceMndt may be assigned to. LG(385) is always added first with item data 0. The entry for
    ''' ZuoDeviceNr is selected, or index 0 when it is not listed.
    ''' </summary>
    Public Sub Get_ZuoDevs_cb(ByVal MandantNr As Integer, ByVal DeviceMndt As Integer, ByVal ZuoDeviceNr As Integer, ByVal TypeSelect As String, ByVal cb As ComboBox)
        Dim DbError As Boolean, DeviceNr As Integer, IsMandant As Boolean, ix As Integer, i As Integer, nVB As Integer, nSP As Integer, nFL As Integer, calledLate As Boolean
        Dim IsHead As Boolean, hDevice(,) As String, iFld As String, xWhere As String, oder As String
        Dim tableN As String
        If cb.Items.Count > 0 Then cb.Items.Clear()
        tableN = "quadalin.Devices"
        xWhere = using1S("where DeviceTyp in (#)", TypeSelect)
        xWhere = xWhere & " and DeviceNr >0"
        ' The count is taken before the mandant filters are added, so it is an upper bound for the
        ' array size.
        nVB = Get_Count(tableN, xWhere, 1, DbError) : If DbError Then Exit Sub
        nSP = 5 : ReDim hDevice(nVB, nSP)
        iFld = "DeviceNr,DeviceTyp,LeserNr,Beschreibung,MandantNr"
        oder = "order by Beschreibung,LeserNr"
        ' A device with a mandant lets MandantSelectX1 extend the where clause. A mandant-0 device
        ' in the mandant version sees only mandant-0 candidates.
        If DeviceMndt > 0 Then MandantSelectX1(MandantNr, tableN, xWhere)
        If DeviceMndt = 0 Then
            If MANDANTEN_VERSION Then xWhere = xWhere & " and MandantNr=0"
        End If
        If ReadXRowsXFields(tableN, iFld, xWhere, oder, nSP, nVB, hDevice, 100, nFL, calledLate, 0, 0) = False Then Erase hDevice : Exit Sub
        ix = cb.Items.Add(LG(385))
        Support.SetItemData(cb, ix, 0)
        For i = 1 To nFL
            IsMandant = True
            ' In the dealer version, a candidate with a mandant other than "0" is allowed when
            ' DeviceMndt is above 0, or else when its mandant equals MandantNr.
            If HAENDLER_VERSION Then
                If hDevice(i, 5) <> "0" Then IsMandant = (DeviceMndt > 0)
                If IsMandant = False Then IsMandant = (hDevice(i, 5) = CStr(MandantNr))
            End If
            ' Modem and area candidates must have exactly the device's mandant. For example,
            ' DeviceMndt 3 accepts a candidate with "3" and rejects one with "0".
            If IsMandant And MANDANTEN_VERSION Then
                Select Case hDevice(i, 2)
                    Case "0A", "0B", "FF"
                        If hDevice(i, 5) = "0" Then
                            IsMandant = (DeviceMndt = 0)
                        Else
                            IsMandant = CStr(DeviceMndt) = hDevice(i, 5)
                        End If
                End Select
            End If
            If IsMandant Then
                ' Areas without LeserNr show only their description. Other devices without LeserNr
                ' add their DeviceNr, and devices with LeserNr add that number.
                If hDevice(i, 3) = "" Then
                    If hDevice(i, 2) = "FF" Then
                        ix = cb.Items.Add(hDevice(i, 4))
                    Else
                        ix = cb.Items.Add(Format2(hDevice(i, 4), LG(169) & ": " & hDevice(i, 1)))
                    End If
                Else
                    ix = cb.Items.Add(Format2(hDevice(i, 4), hDevice(i, 3)))
                End If
                DeviceNr = valI(hDevice(i, 1))
                Support.SetItemData(cb, ix, DeviceNr)
                If DeviceNr = ZuoDeviceNr Then cb.SelectedIndex = ix : IsHead = True
            End If
        Next i
        If IsHead = False Then cb.SelectedIndex = 0
        Erase hDevice
    End Sub

#End Region

#Region "handheld-zugeordnete devices"

    ''' <summary>
    ''' Returns ZuoDeviceDesc of DeviceNr from VDevice_Zuordnung2. Read errors are reported through
    ''' DbError.
    ''' </summary>
    Public Function Get_ZuoDevice_Desc(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As String
        Dim xName As String, where As String
        xName = "ZuoDeviceDesc" : where = "where DeviceNr=" & DeviceNr
        Get_ZuoDevice_Desc = Get_Field("quadalin.VDevice_Zuordnung2", xName, where, DbError, False)
    End Function

    ''' <summary>
    ''' Looks up the type description and description of the device that DeviceNr is assigned to,
    ''' through a subquery on Device_Zuordnung. It returns True with both outputs empty when there
    ''' is no assignment, and False only on a read error.
    ''' </summary>
    Public Function Get_ZuoDevice_TypAndDesc(ByVal DeviceNr As Integer, ByRef xTyp As String, ByRef xDesc As String) As Boolean
        Get_ZuoDevice_TypAndDesc = False : xTyp = "" : xDesc = ""
        '
        Dim hDevice(,) As String, IsFTag As Boolean
        Dim xStr As String, iFld As String, oder As String
        Dim n As Integer
        Dim tableN As String
        Dim nFields As Integer : nFields = 2
        Dim yValue As Integer : yValue = 1
        ReDim hDevice(yValue, nFields)
        tableN = "quadalin.VDevices"
        iFld = "DT_Beschreibung,Beschreibung"
        xStr = "where DeviceNr in (select HandheldNr from quadalin.Device_Zuordnung" _
            & " where DeviceNr=" & DeviceNr & ")"
        oder = ""
        If ReadXRowsXFields(tableN, iFld, xStr, oder, nFields, yValue, hDevice, 100, n, IsFTag, 0, 0) = False Then Erase hDevice : Exit Function
        '
        If n > 0 Then
            xTyp = hDevice(1, 1) : xDesc = hDevice(1, 2)
        End If
        Erase hDevice : Get_ZuoDevice_TypAndDesc = True
    End Function

    ''' <summary>
    ''' Counts the rows assigned to HandheldNr in the view. CheckMandant is set first so the read
    ''' applies the mandant rule.
    ''' </summary>
    Public Function Get_DeviceZuoCnt(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim where As String : where = "where HandheldNr=" & DeviceNr
        CheckMandant = True
        Get_DeviceZuoCnt = Get_Count("quadalin.VDevice_Zuordnung", where, 0, DbError)
    End Function

    Public Function Get_Device_ZuoDevTyp2(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As String
        ' datentyp des zugeordneten device
        Dim xName As String, where As String
        xName = "ZuoDeviceTyp" : where = DEVICE2.WhereDeviceNr(DeviceNr)
        Get_Device_ZuoDevTyp2 = Get_Field("quadalin.VDevice_Zuordnung2", xName, where, DbError, False)
    End Function

    ''' <summary>
    ''' Resolves the assignment of DeviceNr in two reads: HandheldNr from Device_Zuordnung, then
    ''' type and mandant of that device from Devices. When there is no assignment, the defaults
    ''' remain: number 0, empty type, mandant -1 and all flags False. DbError is set only when a
    ''' read fails.
    ''' </summary>
    Public Sub Get_Device_Zuordnung(ByVal DeviceNr As Integer, ByRef ZuoDev As ZuoDeviceType, ByRef DbError As Boolean)
        ZuoDev.DeviceNr = 0 : ZuoDev.DeviceTyp.Value = "" : ZuoDev.MandantNr = -1 : ZuoDev.IsProgramer = False : ZuoDev.IsModem = False : ZuoDev.IsArea = False : DbError = False
        Dim hDevice(,) As String
        Dim xWhere As String
        Dim xName As String
        Dim oder As String
        Dim IsFTag As Boolean
        Dim i As Integer
        Dim tableN As String
        Dim nFields As Integer : nFields = 1
        Dim yValue As Integer : yValue = 1
        ReDim hDevice(yValue, nFields)
        tableN = "quadalin.Device_Zuordnung"
        xName = "HandheldNr"
        xWhere = "where DeviceNr=" & DeviceNr
        oder = ""
        If ReadXRowsXFields(tableN, xName, xWhere, oder, nFields, yValue, hDevice, 100, i, IsFTag, 0, 0) = False Then Erase hDevice : DbError = True : Exit Sub
        ' No row, or a HandheldNr of "0", means unassigned and is not an error.
        If i = 0 Then Erase hDevice : Exit Sub
        If hDevice(1, 1) = "0" Then Erase hDevice : Exit Sub
        ZuoDev.DeviceNr = valI(hDevice(1, 1))
        nFields = 2
        yValue = 1
        ReDim hDevice(yValue, nFields)
        tableN = "quadalin.Devices"
        xName = "DeviceTyp,MandantNr"
        xWhere = "where DeviceNr=" & ZuoDev.DeviceNr
        If ReadXRowsXFields(tableN, xName, xWhere, oder, nFields, yValue, hDevice, 100, i, IsFTag, 0, 0) = False Then Erase hDevice : DbError = True : Exit Sub
        ' If the assigned number is missing from Devices, ZuoDev.DeviceNr stays set while the type
        ' is empty and no flag is set.
        If i = 0 Then Erase hDevice : Exit Sub
        ZuoDev.DeviceTyp.Value = hDevice(1, 1)
        ZuoDev.MandantNr = valI(hDevice(1, 2))
        ' Exactly one flag is set for a found device: modem for "0A"/"0B", area for "FF",
        ' programmer for every other type.
        Select Case ZuoDev.DeviceTyp.Value
            Case "0A", "0B" : ZuoDev.IsModem = True
            Case "FF" : ZuoDev.IsArea = True
            Case Else : ZuoDev.IsProgramer = True
        End Select
        Erase hDevice
    End Sub

    ''' <summary>
    ''' Fills the global xdevice(1..n) from handheld hdev. With GetAreas it takes the areas
    ''' containing devices of types the handheld supports. Otherwise it takes the devices assigned
    ''' to hdev. A non-zero DeviceNr restricts the read to that one row. TaggedDevices receives the
    ''' row count.
    ''' </summary>
    Public Function Get_ZuodevDevicesOrAreas(ByVal GetAreas As Boolean, ByRef hdev As DeviceType, ByVal DeviceNr As Integer, ByRef TaggedDevices As Integer, ByRef DbError As Boolean) As Boolean
        ' devices der handheld oder der bereiche oder das einzelne
        Get_ZuodevDevicesOrAreas = False : TaggedDevices = 0
        Dim nx As Integer : nx = hdev.DeviceNr
        Dim i, nVB, nFL As Integer, IsFTag As Boolean
        Dim hDevice(,) As String
        Dim ra, ip, po, xwhere, xTable, xstr As String
        ip = hdev.IP_Adresse : po = hdev.IP_Port
        Dim iFld As String, oder As String
        iFld = "DeviceNr,DeviceTyp,DeviceSerienNr,LeserNr,Beschreibung,SP_EreigLogs,SP_Ereignis,ZE_Buchung,MandantNr,LineNr,Max_Transponder,DX_S2,FTagKalenderNr"
        If GetAreas Then
            xTable = "quadalin.Devices dx"
            xwhere = using1S("where DeviceTyp in ('#')", "FF")
            ' The supported types of "08"/"09" depend on ProgFlag, checked from the highest
            ' threshold down. For example, ProgFlag 35 takes the 32 branch, which includes '36'
            ' but not '20'. An unknown handheld type gives "''", so no area qualifies.
            Select Case hdev.DeviceTyp.Value
                Case "04", "05"
                    ra = "'11','12','13'"
                Case "06", "07"
                    ra = "'14'"
                Case "08", "09"
                    If hdev.ProgFlag >= 41 Then
                        ra = "'15','20','21','22','32','34','36','40','41','42','49','4B','4D','4F'"
                    ElseIf hdev.ProgFlag >= 40 Then
                        ra = "'15','32','34','36','40','41','42','49','4B','4D','4F'"
                    ElseIf hdev.ProgFlag >= 32 Then
                        ra = "'11','12','13','15','16','32','34','36','40','41','42','49','4B','4D','4F'"
                    ElseIf hdev.ProgFlag >= 30 Then
                        ra = "'11','12','13','15','16','32','34','40','41','42','49','4B','4D','4F'"
                    ElseIf hdev.ProgFlag >= 22 Then
                        ra = "'11','12','13','15','16','32','34'"
                    ElseIf hdev.ProgFlag = 21 Then
                        ra = "'11','12','13','15','16','32'"
                    Else
                        ra = "'15','16'"
                    End If
                Case Else : ra = "''"
            End Select
            ' An area qualifies when its DeviceNr appears as HandheldNr of an assignment whose
            ' device type is in that list.
            xstr = using2S("select HandheldNr from # where DeviceTyp in (#)", "quadalin.VDevice_Zuordnung", ra)
            xwhere = xwhere + using1S(" and dx.DeviceNr in (#)", xstr)
        Else
            xTable = "quadalin.VDevice_Zuordnung"
            xwhere = using1I("where HandheldNr=#", nx)
        End If
        ' Without a DeviceNr, the rows are counted to size the array and sorted. With one, exactly
        ' one row is expected and no order is needed.
        If DeviceNr = 0 Then
            oder = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr"
            nVB = Get_Count(xTable, xwhere, 1, DbError) : If DbError Then Exit Function
        Else
            oder = ""
            xwhere = xwhere + " and DeviceNr=" & DeviceNr : nVB = 1
        End If
        nFL = 13 : ReDim hDevice(nVB, nFL)
        CheckMandant = True
        ' For areas under a selected mandant, an explicit MandantNr filter replaces the
        ' CheckMandant handling.
        If GetAreas Then
            If mandant.MandantSel Then
                xwhere = xwhere & " and MandantNr=" & mandant.MandantNr
                CheckMandant = False
            End If
        End If
        ' nx held hdev.DeviceNr only until the where clause was built. From here on it holds the
        ' row count returned by the read.
        If ReadXRowsXFields(xTable, iFld, xwhere, oder, nFL, nVB, hDevice, 100, nx, IsFTag, 0, 0) = False Then Erase hDevice : Exit Function
        '
        If nx > 0 Then
            ' ReDim discards the previous xdevice content. When no row is found, xdevice keeps its
            ' old entries, but TaggedDevices is 0.
            ReDim xdevice(nx)
            For i = 1 To nx
                xdevice(i).Initialize()
                ' The column numbers follow iFld: 13 FTagKalenderNr, 12 DX_S2 into ProgFlag, 11
                ' Max_Transponder, 10 LineNr, 9 MandantNr, 8 ZE_Buchung, 7 SP_Ereignis, 6
                ' SP_EreigLogs, 5 Beschreibung.
                xdevice(i).FTagKalenderNr = valI(hDevice(i, 13))
                xdevice(i).ProgFlag = valI(hDevice(i, 12))
                xdevice(i).LineNr = valI(hDevice(i, 10))
                xdevice(i).DeviceNr = valI(hDevice(i, 1))
                xdevice(i).DeviceTyp.Value = str0S(hDevice(i, 2), 2)
                xdevice(i).DeviceSNr.Value = str0S(hDevice(i, 3), 8)
                xdevice(i).LeserNr = hDevice(i, 4)
                ' Every entry takes the handheld's address and port instead of its own.
                xdevice(i).IP_Adresse = ip
                xdevice(i).IP_Port = po
                xdevice(i).DeviceDesc = hDevice(i, 5)
                DEVICE1.String1ToArray(hDevice(i, 6), xdevice(i).SP_EreigLogs, 15)
                DEVICE1.String1ToArray(hDevice(i, 7), xdevice(i).SP_Ereignis, 255)
                xdevice(i).ZE_Buchung = valI(hDevice(i, 8))
                xdevice(i).MaxEventDateDb = 0
                xdevice(i).DeviceMndt = valI(hDevice(i, 9))
                Select Case xdevice(i).DeviceTyp.Value
                    ' Only these types get an SPS configuration number. A lookup error returns
                    ' False with xdevice partly filled.
                    Case "12", "15", "32", "34", "36", "3C", "3E", "3F"
                        xdevice(i).SPS_ConfigNr = SPS1.Get_SPS_ConfigNr(xdevice(i).DeviceTyp.Value, xdevice(i).DeviceNr, DbError)
                        If DbError Then Erase hDevice : Exit Function
                End Select
                ' Under handheld types "04" to "09", each entry takes the handheld's transponder
                ' limit and line check 0. Otherwise it keeps its own limit, and its line check is
                ' 0 or -1 depending on the handheld type.
                Select Case hdev.DeviceTyp.Value
                    Case "04", "05", "06", "07", "08", "09"
                        xdevice(i).Max_Transponder = hdev.Max_Transponder
                        LINE1.Check_LineNr(xdevice(i), 0)
                    Case Else
                        xdevice(i).Max_Transponder = valI(hDevice(i, 11))
                        Select Case hdev.DeviceTyp.Value
                            Case "0A", "0B", "0E", "31", "33", "35", "3D", "FF"
                                LINE1.Check_LineNr(xdevice(i), 0)
                            Case Else
                                LINE1.Check_LineNr(xdevice(i), -1)
                        End Select
                End Select
                ' "ok" marks a filled entry. Delete_HandheldCmd only collects the DeviceNr of
                ' entries marked this way.
                xdevice(i).DeviceTypDesc = "ok"
            Next i
        End If
        Erase hDevice : TaggedDevices = nx
        Get_ZuodevDevicesOrAreas = True
    End Function

    ''' <summary>
    ''' Asks handheld hdev with cmd page by page and turns each answer into devices. Unknown devices
    ''' may be created as dummies after asking the user. Returns the DeviceNr values found or
    ''' created as a comma-separated list. XxError is True after a transfer or lookup failure.
    ''' </summary>
    Public Function Read_Handheld_EventDevices(ByRef hdev As DeviceType, ByVal cmd As String, ByRef XxError As Boolean) As String
        Dim DeviceTyp, DeviceSerienNr As String, i, j, n As Integer, itxt As String, Desc As String, xDevice As Integer, xDevices As String
        Dim EreigLogs, Ereignis As Integer, Master As Boolean, tmpTxt, sMsg, xTyp As String, Info As Boolean, ret As MsgBoxResult
        Dim IsHandheld As Boolean, RetAnfang As String : RetAnfang = ""
        Read_Handheld_EventDevices = "" : xDevices = "" : Desc = "" : itxt = "" : Info = False : XxError = False : i = -1
        Do
            i = i + 1
            ' The page index i starts at 0 and grows by one per call. An empty answer ends the
            ' loop.
            If DC.Send_DalbeVio(hdev.IP_Adresse, hdev.IP_Port, hdev.DeviceTyp.Value, hdev.DeviceSNr.Value, hdev.DeviceDesc, cmd, i, 0, True, itxt) = False Then XxError = True : Exit Function
            j = Len(itxt) : If j = 0 Then Exit Do
            ' Each record is 5 characters long: one type byte followed by four serial bytes. A
            ' length that is not a multiple of 5 aborts with XxError.
            If (j Mod 5) <> 0 Then MsgBoxDbg("GET_DEVICES: MOD5-ERROR", vbExclamation, "") : XxError = True : Exit Function
            For j = 1 To j Step 5
                ' Each character code is formatted by hex0 with width 2. The type byte gives the
                ' 2-character type, and the four serial bytes are joined into an 8-character
                ' serial text.
                DeviceTyp = hex0(Asc(Mid(itxt, j, 1)), 2)
                xTyp = "'" + DeviceTyp + "'"
                tmpTxt = ""
                For n = 1 To 4
                    tmpTxt = tmpTxt & hex0(Asc(Mid(itxt, j + n, 1)), 2)
                Next n
                DeviceSerienNr = AddHk(tmpTxt)
                ' Answers to "O8" accept the listed types. Any other command accepts only type
                ' "14". Rejected types only produce a message.
                If cmd = "O8" Then
                    Select Case DeviceTyp
                        Case "11", "12", "13", "15", "16" : IsHandheld = True
                        Case "20", "21", "22" : IsHandheld = True
                        Case "32", "34", "36" : IsHandheld = True
                        Case "40", "41", "42", "49", "4B", "4D", "4F" : IsHandheld = True
                        Case Else : IsHandheld = False
                    End Select
                Else
                    IsHandheld = (DeviceTyp = "14")
                End If
                If IsHandheld Then
                    ' When the device is unknown, the user is asked once per device until an
                    ' answer sets Master or Info. Result 8 sets Master, so this and all later
                    ' unknown devices are created without asking. Cancel sets Info, so no further
                    ' ones are asked for or created. Yes creates only this one.
                    If DEVICE1.Get_DeviceInfo("", xTyp, DeviceSerienNr, xDevice, RetAnfang, Desc, EreigLogs, Ereignis) = False Then
                        If Not (Master Or Info) Then
                            ' A failing type lookup leaves the loop, returning the list gathered
                            ' so far with XxError set.
                            Desc = DEVICE1.Get_DeviceTypDesc(DeviceTyp, XxError) : If XxError Then Exit Do
                            sMsg = using2S(LG(166), hdev.DeviceDesc, Desc & " " & DeviceTyp & "." & tmpTxt) & " "
                            sMsg = sMsg & LG(1034) & vbCrLf & vbCrLf
                            sMsg = sMsg & LG(1035)
                            ret = MsgBox4(sMsg)
                            Master = (ret = CType(8, MsgBoxResult))
                            If Master = False Then Info = (ret = MsgBoxResult.Cancel)
                        End If
                        If Master Or ret = MsgBoxResult.Yes Then
                            If DEVICE1.Insert_Device_Dummy(xTyp, DeviceSerienNr, "", 0, bediener, mandant.MandantNr, 0, xDevice, True) = False Then XxError = True : Exit Function
                        End If
                    End If
                    If xDevice > 0 Then xDevices = AddByComma(xDevices, CStr(xDevice))
                Else
                    MsgBoxDbg(using1S(LG(170), Format2(xTyp, DeviceSerienNr)), vbExclamation, "")
                End If
            Next j
            ' With "O8", only "08"/"09" handhelds are asked for further pages. Other commands keep
            ' paging until an empty answer.
            If cmd = "O8" Then If Not (hdev.DeviceTyp.Value = "08" Or hdev.DeviceTyp.Value = "09") Then Exit Do
        Loop
        Read_Handheld_EventDevices = xDevices
    End Function

    ''' <summary>
    ''' Returns the transponder limit of DeviceNr. In the default version, when the device is
    ''' assigned to a programmer, it returns the smaller of both limits and sets HandheldNr to the
    ''' programmer. For example, a device limit of 500 under a handheld limit of 300 gives 300.
    ''' </summary>
    Public Function Get_MaxTransponder_Device(ByVal DeviceNr As Integer, ByRef HandheldNr As Integer, ByRef DbError As Boolean) As Integer
        Get_MaxTransponder_Device = 0
        HandheldNr = 0 : DbError = False
        Dim hDevice(,) As String : Dim ri As ZuoDeviceType : ri.Initialize()
        Dim nVB As Integer, IsFTag As Boolean, yValue, nFields As Integer, tableN, xName, xValue, xWhere As String
        If DEFAULT_ELS_VERSION Then
            Get_Device_Zuordnung(DeviceNr, ri, DbError) : If DbError Then Exit Function
        End If
        ' The array is hDevice(2,1), and the read receives yValue=1 as the field count and
        ' nFields=2 as the row count. This matches up to two rows of the single field
        ' Max_Transponder.
        yValue = 1 : nFields = 2 : ReDim hDevice(nFields, yValue)
        tableN = "quadalin.Devices"
        xName = "Max_Transponder" : xValue = ""
        If ri.DeviceNr > 0 And ri.IsProgramer Then
            HandheldNr = ri.DeviceNr
            xWhere = using2I("where DeviceNr in (#,#)", HandheldNr, DeviceNr)
        Else
            xWhere = "where DeviceNr=" & DeviceNr
        End If
        If ReadXRowsXFields(tableN, xName, xWhere, xValue, yValue, nFields, hDevice, 100, nVB, IsFTag, 0, 0) = False Then Erase hDevice : DbError = True : Exit Function
        If nVB = 0 Then Erase hDevice : Exit Function
        If nVB = 1 Then
            Get_MaxTransponder_Device = valI(hDevice(1, 1))
        Else
            ' With two rows, the smaller value wins regardless of which row belongs to the
            ' handheld.
            Get_MaxTransponder_Device = MinI(valI(hDevice(1, 1)), valI(hDevice(2, 1)))
        End If
        Erase hDevice
    End Function

    ''' <summary>
    ''' Fixed transponder limits per device type, with 0 for unknown types. Type "18" is capped at
    ''' 32000 by the card number maximum. The multi-mode types give 32000 in indexed mode, 300 in
    ''' intelligent mode and 3000 otherwise.
    ''' </summary>
    Public Function Get_MaxTransponder_Typ(ByVal DeviceTyp As String) As Integer
        Get_MaxTransponder_Typ = 0
        Select Case DeviceTyp
            Case "04", "05" : Get_MaxTransponder_Typ = 500
            Case "06", "07" : Get_MaxTransponder_Typ = 10
            Case "08", "09" : Get_MaxTransponder_Typ = 3000
            Case "0E", "31", "33", "35", "3D" : Get_MaxTransponder_Typ = 0
            Case "11" : Get_MaxTransponder_Typ = 500
            Case "12" : Get_MaxTransponder_Typ = 1000
            Case "13" : Get_MaxTransponder_Typ = 500
            Case "14" : Get_MaxTransponder_Typ = 10
            Case "15" : Get_MaxTransponder_Typ = 1000
            Case "16" : Get_MaxTransponder_Typ = 32000
            Case "18" : Get_MaxTransponder_Typ = MinI(32000, DC.dalbevio.Max_Ptg_CardNr)
            Case "20" : Get_MaxTransponder_Typ = 1000
            Case "21", "22" : If PRO_TRSMODE_INDIZIERT Then Get_MaxTransponder_Typ = 32000 Else If PRO_TRSMODE_INTELLIGENT Then Get_MaxTransponder_Typ = 300 Else Get_MaxTransponder_Typ = 3000
            Case "32", "34" : Get_MaxTransponder_Typ = 1000
            Case "36" : If PRO_TRSMODE_INDIZIERT Then Get_MaxTransponder_Typ = 32000 Else If PRO_TRSMODE_INTELLIGENT Then Get_MaxTransponder_Typ = 300 Else Get_MaxTransponder_Typ = 3000
            Case "3C" : Get_MaxTransponder_Typ = 32000
            Case "3E" : Get_MaxTransponder_Typ = 3000
            Case "3F" : Get_MaxTransponder_Typ = 3000
            Case "40" : Get_MaxTransponder_Typ = 1000
            Case "42" : Get_MaxTransponder_Typ = 3000
            Case "41", "49", "4B", "4D", "4F" : If PRO_TRSMODE_INDIZIERT Then Get_MaxTransponder_Typ = 32000 Else If PRO_TRSMODE_INTELLIGENT Then Get_MaxTransponder_Typ = 300 Else Get_MaxTransponder_Typ = 3000
            Case Else : Get_MaxTransponder_Typ = 0
        End Select
    End Function

    ''' <summary>
    ''' Decides whether person StammNr may get a transponder on DeviceNr. It returns True when the
    ''' check is disabled, when the indexed or intelligent rule accepts early, or when neither the
    ''' handheld limit nor the device limit is reached. When refusing, it shows a message only while
    ''' IgnoreErrMsg is False, then sets IgnoreErrMsg so later calls stay silent.
    ''' </summary>
    Public Function Check_MaxTransponder(ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByRef IgnoreErrMsg As Boolean) As Boolean
        Check_MaxTransponder = False : If CheckTransponder = False Then Check_MaxTransponder = True : Exit Function
        Dim DbError As Boolean, tableN, xName, xWhere, BackInfo As String
        Dim hDevice_MaxTransponder As Integer
        Dim hDevice_Ptg_Cnt As Integer
        Dim hhdev_Ptg_Limit As Integer
        Dim hhdev_Ptg_Cnt As Integer
        Dim hhdev_Stamm_Cnt As Integer
        Dim hhdev_StammPtg_Limit As Integer
        Dim sValue As String
        Dim DeviceTyp As String
        Dim iStammIdx As Integer
        Dim IsSnrModeOnly As Boolean
        ' For the multi-mode types, StammIndexNr decides early acceptance: indexed mode accepts an
        ' index of 0 or more, and intelligent mode accepts -1.
        If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then
            DeviceTyp = DEVICE1.Get_DeviceTyp(CStr(DeviceNr), DbError) : If DbError Then GoTo lbl_abort
            Select Case DeviceTyp
                Case "21", "22", "36", "3F", "41", "49", "4B", "4D", "4F"
                    iStammIdx = STAMM1.Get_StammIndexNr(StammNr, DbError) : If DbError Then GoTo lbl_abort
                    If PRO_TRSMODE_INDIZIERT Then
                        If iStammIdx >= 0 Then
                            Check_MaxTransponder = True : Exit Function
                        End If
                    ElseIf PRO_TRSMODE_INTELLIGENT Then
                        If iStammIdx = -1 Then
                            Check_MaxTransponder = True : Exit Function
                        End If
                    End If
            End Select
        Else
            DeviceTyp = ""
        End If
        ' ----------
        hDevice_MaxTransponder = Get_MaxTransponder_Device(DeviceNr, hhdev_StammPtg_Limit, DbError) : If DbError Then GoTo lbl_abort
        '
        ' anzahl bereits zugeordnete personen/transp
        tableN = "quadalin.Device_Rechte" : xName = "count(*)" : xWhere = DEVICE2.WhereDeviceNr(DeviceNr)
        ' Counts the rights rows of the device. For the multi-mode types, only rows with ST_S2
        ' null are counted, and the limit is fixed at 3000 for "3F" and 300 for the others.
        hhdev_Ptg_Cnt = Get_Result(tableN, xName, xWhere, DbError) : If DbError Then GoTo lbl_abort
        If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then
            Select Case DeviceTyp
                Case "21", "22", "36", "3F", "41", "49", "4B", "4D", "4F"
                    xWhere = xWhere & " and (ST_S2 is null)"
                    hhdev_Ptg_Cnt = Get_Result("quadalin.VDevice_Rechte", xName, xWhere, DbError) : If DbError Then GoTo lbl_abort
                    If DeviceTyp = "3F" Then
                        hDevice_MaxTransponder = 3000
                    Else
                        hDevice_MaxTransponder = 300
                    End If
            End Select
        End If
        '
        If XXX_V10_DEVICES Then
            ' Under V10 devices, type "14" counts as serial-only and skips the handheld-wide
            ' person limit.
            DeviceTyp = DEVICE1.Get_DeviceTyp(CStr(DeviceNr), DbError) : If DbError Then GoTo lbl_abort
            IsSnrModeOnly = DeviceTyp = "14"
        Else
            IsSnrModeOnly = False
        End If
        '
        If IsSnrModeOnly = False And hhdev_StammPtg_Limit > 0 Then
            ' transp.limit des handheld ermitteln
            xWhere = "where DeviceNr=" & hhdev_StammPtg_Limit : xName = "Max_Transponder"
            ' hhdev_StammPtg_Limit holds the programmer's DeviceNr returned above. Its
            ' Max_Transponder is the handheld limit, compared with the distinct persons across all
            ' devices assigned to it.
            hhdev_Ptg_Limit = Get_Result("quadalin.Devices", xName, xWhere, DbError) : If DbError Then GoTo lbl_abort
            ' anzahl personen/transp. auf handheld
            xName = "count(distinct StammNr)"
            BackInfo = "select DeviceNr from quadalin.Device_Zuordnung where HandheldNr=" & hhdev_StammPtg_Limit
            xWhere = "where DeviceNr in (" & BackInfo & ")"
            hhdev_Stamm_Cnt = Get_Result(tableN, xName, xWhere, DbError) : If DbError Then GoTo lbl_abort
            ' anzahl personen/transp. außerhalb des handheldlimit
            If hhdev_Stamm_Cnt >= hhdev_Ptg_Limit Then
                xName = "count(StammNr)"
                xWhere = xWhere & " and StammNr=" & StammNr
                hDevice_Ptg_Cnt = Get_Result(tableN, xName, xWhere, DbError) : If DbError Then GoTo lbl_abort
                If hDevice_Ptg_Cnt = 0 Then
                    If IgnoreErrMsg = False Then
                        BackInfo = DEVICE1.Get_LeserName20(DeviceNr)
                        Dim ZuoDevice As String
                        sValue = STAMM1.Get_KartenName20(StammNr) + vbCrLf + vbCrLf
                        ZuoDevice = DEVICE1.Get_LeserName20(hhdev_StammPtg_Limit)
                        sValue = sValue + using2S(LG(391), BackInfo, ZuoDevice) + " "
                        sValue = sValue + using1I(LG(392), hhdev_Ptg_Limit) + " "
                        sValue = sValue + using1I(LG(393), hhdev_Stamm_Cnt) + " "
                        sValue = sValue + LG(388)
                        ' --- weitere info
                        If hhdev_Stamm_Cnt > hhdev_Ptg_Limit Then
                            sValue = sValue & vbCrLf + vbCrLf + LG(389) + " "
                            sValue = sValue + LG(390)
                        End If
                        '
                        MsgBoxDbg(sValue, vbExclamation, "")
                    End If
                    ' Jumps to the end with the result still False.
                    IgnoreErrMsg = True : GoTo lbl_abort
                End If
            End If
        End If
        ' anzahl karten
        If hhdev_Ptg_Cnt >= hDevice_MaxTransponder Then
            ' max. anzahl erreicht
            If IgnoreErrMsg = False Then
                BackInfo = DEVICE1.Get_LeserName20(DeviceNr)
                If StammNr > 0 Then
                    sValue = STAMM1.Get_KartenName20(StammNr) + vbCrLf + vbCrLf
                Else
                    sValue = ""
                End If
                sValue = sValue + using2S(LG(386), BackInfo, CStr(hDevice_MaxTransponder)) + vbCrLf
                sValue = sValue + using1I(LG(387), hhdev_Ptg_Cnt) + " "
                sValue = sValue + LG(388)
                ' iStammIdx stays 0 when the mode rule was skipped. Only -2 adds the mode-specific
                ' hint.
                If iStammIdx = -2 Then
                    If PRO_TRSMODE_INDIZIERT Then
                        sValue = sValue + vbCrLf + vbCrLf + "(" + LG(1424) + ")"
                    ElseIf PRO_TRSMODE_INTELLIGENT Then
                        sValue = sValue + vbCrLf + vbCrLf + "(" + LG(1423) + ")"
                    End If
                End If
                ' --- weitere info
                If hhdev_Ptg_Cnt > hDevice_MaxTransponder Then
                    sValue = sValue + vbCrLf + vbCrLf + LG(389) + " "
                    sValue = sValue + LG(390)
                End If
                '
                MsgBoxDbg(sValue, vbExclamation, "")
            End If
            IgnoreErrMsg = True
        Else
            Check_MaxTransponder = True
        End If
lbl_abort:
    End Function

    ''' <summary>
    ''' Sends an online "DI" command with cmdpara for each device that holds rights for StammNr and
    ''' is assigned to a handheld. Returns False when none is found or a read fails. The result of
    ''' each send is not checked.
    ''' </summary>
    Public Function Create_Hh_DeviceInfo(ByVal StammNr As Integer, ByVal cmdpara As String, ByVal DoCommit As Boolean) As Boolean
        Dim DbError As Boolean, hDevice(,) As String, xName As String, where As String, oder As String, DeviceNr As Integer
        Dim i, n, nFields, nVB As Integer, IsFTag As Boolean
        Dim xTable As String
        xTable = "quadalin.VDevice_Zuordnung" : xName = "DeviceNr"
        where = "select DeviceNr from quadalin.Device_Rechte where StammNr=" & StammNr
        where = "where DeviceNr in (" + where + ") and HandheldNr >0"
        oder = ""
        nVB = Get_Count(xTable, where, 1, DbError) : If DbError Then Exit Function
        nFields = 1 : ReDim hDevice(nVB, nFields)
        CheckMandant = True
        If ReadXRowsXFields(xTable, xName, where, oder, nFields, nVB, hDevice, 100, n, IsFTag, 0, 0) = False Then Erase hDevice : Exit Function
        If n = 0 Then Erase hDevice : Exit Function
        For i = 1 To n
            DeviceNr = valI(hDevice(i, 1))
            ONLINE.Send_OnlineCmd("DI", DeviceNr, 0, cmdpara, DoCommit, 0, False)
        Next i
        Erase hDevice : Create_Hh_DeviceInfo = True
    End Function

    ''' <summary>
    ''' Counts the queued rows of HandheldNr in HandheldCmd. Read errors come back through
    ''' Get_ResultError.
    ''' </summary>
    Public Function Get_HandheldCmdCount(ByVal HandheldNr As Integer, ByRef Get_ResultError As Boolean) As Integer
        Dim xTable As String, xName As String, where As String
        xTable = "quadalin.HandheldCmd" : xName = "count(*)"
        where = "where HandheldNr=" & HandheldNr
        Get_HandheldCmdCount = Get_Result(xTable, xName, where, Get_ResultError)
    End Function

    ''' <summary>
    ''' Deletes queued HandheldCmd rows of kommando for HandheldNr, narrowing the rows per command.
    ''' Returns False without deleting when IsHandheld is False or xblock is 0. DbError is set when
    ''' the delete statement fails.
    ''' </summary>
    Public Function Delete_HandheldCmd(ByVal IsHandheld As Boolean, ByVal HandheldNr As Integer, ByVal kommando As String, ByVal TaggedDevices As Integer, ByVal xblock As Integer, ByRef DbError As Boolean) As Boolean
        Delete_HandheldCmd = False : Dim xTable, xName As String, where, PartWhere, where2 As String
        Dim AllOkFlag As Boolean, RetAffRows As Boolean, i As Integer, DeviceStrNr As String = ""
        DbError = False
        If IsHandheld = False Or xblock = 0 Then Exit Function
        where = "where Kommando=" + AddHk(kommando)
        PartWhere = " and HandheldNr=" + CStr(HandheldNr)
        Select Case kommando
            ' For "DN"/"SN" under a selected mandant, a non-empty SelectedHhXxx restricts the rows
            ' by DeviceNr or by StammNr respectively.
            Case "DN", "SN"
                where2 = where + PartWhere
                If mandant.MandantSel Then
                    If SelectedHhXxx <> "" Then
                        If kommando = "DN" Then
                            where2 = where2 & " and DeviceNr in (" & SelectedHhXxx & ")"
                        Else
                            where2 = where2 & " and StammNr in (" & SelectedHhXxx & ")"
                        End If
                    End If
                End If
            Case "FE", "ZE"
                where2 = where + PartWhere
            Case "ZU"
                ' TaggedDevices -1 clears the handheld's DX_S2 marker and deletes "DI", "DS" and
                ' "ZU" rows, plus "DD" in the new program, for the whole handheld.
                If TaggedDevices = -1 Then
                    If SetHhDeletedFlag(HandheldNr, False, False) Then AllOkFlag = True
                    If NEW_STANDARD_PROG Then
                        where = "where Kommando in ('DD','DI','DS','ZU')" ' delete eventlogs bei device-löschen
                    Else
                        where = "where Kommando in ('DI','DS','ZU')"
                    End If
                    where2 = where + PartWhere
                Else
                    ' Otherwise the new program sets the DX_S2 marker and keeps only "ZU" in the
                    ' filter, and the old program deletes "DI" and "ZU". Rows are limited to the
                    ' xdevice entries marked "ok" by Get_ZuodevDevicesOrAreas.
                    If NEW_STANDARD_PROG Then
                        If SetHhDeletedFlag(HandheldNr, True, False) Then AllOkFlag = True
                    Else
                        where = "where Kommando in ('DI','ZU')"
                    End If
                    For i = 1 To TaggedDevices
                        If xdevice(i).DeviceTypDesc = "ok" Then
                            If DeviceStrNr = "" Then
                                DeviceStrNr = CStr(xdevice(i).DeviceNr)
                            Else
                                DeviceStrNr = DeviceStrNr & "," & CStr(xdevice(i).DeviceNr)
                            End If
                        End If
                    Next i
                    where2 = where + PartWhere + " and DeviceNr in (" + DeviceStrNr + ")"
                End If
            ' An unknown command is reported but its rows are still deleted by command name and
            ' handheld.
            Case Else
                MsgBoxDbg("Unknown command """ & kommando & """ in function Delete_HandhelCmd", vbExclamation, "ELS4 <Internal error>")
                where2 = where + PartWhere
        End Select
        xTable = "quadalin.HandheldCmd"
        xName = using2S("DELETE FROM # #", xTable, where2)
        If SQL_ExecDeleteStatement(TBL_HANDHELD_CMD, "", "", xName, 100100, RetAffRows, "", -1, False) = False Then DbError = True : Exit Function
        ' The result is True when RetAffRows comes back False or the DX_S2 update succeeded.
        Delete_HandheldCmd = (RetAffRows = False Or AllOkFlag)
    End Function

    ''' <summary>
    ''' Deletes the HandheldStamm rows of HandheldNr. A StammNr of 0 or less removes all of them,
    ''' and a positive one only that person. The result is True when RetAffRows comes back False.
    ''' </summary>
    Public Function Delete_HandheldStamm(ByVal HandheldNr As Integer, ByVal StammNr As Integer, ByVal DoCommit As Boolean, ByRef DbError As Boolean) As Boolean
        Delete_HandheldStamm = False : DbError = False
        Dim xTable, xName, where As String, RetAffRows As Boolean
        xTable = "quadalin.HandheldStamm"
        where = "where HandheldNr=" & HandheldNr
        If StammNr > 0 Then where = where & " and StammNr=" & StammNr
        xName = using2S("DELETE FROM # #", xTable, where)
        If SQL_ExecDeleteStatement(TBL_HANDHELD_STAMM, "", "", xName, 100100, RetAffRows, "", -1, DoCommit) = False Then DbError = True : Exit Function
        Delete_HandheldStamm = (RetAffRows = False)
    End Function

    ''' <summary>
    ''' Copies every distinct person with rights on a device assigned to HandheldNr into
    ''' HandheldStamm. "0A"/"0B" copy nothing and return False.
    ''' </summary>
    Public Function Insert_HandheldStamm_All(ByVal HandheldNr As Integer, ByVal DeviceTyp2 As String, ByVal DoCommit As Boolean, ByRef DbError As Boolean) As Boolean
        ' insert device_rechte nach handheldstamm
        Insert_HandheldStamm_All = False : DbError = False
        Dim i, j, nVB, nFL As Integer, RetAffRows, BoolErfolgt, IsFTag As Boolean, tableN, xName, iFld, oder, xStr As String
        Dim hDevice(,) As String
        Select Case DeviceTyp2
            Case "0A", "0B"
                ' handhelds, keine personeneinträge
            Case Else
                tableN = "quadalin.Device_Rechte"
                iFld = "distinct StammNr"
                oder = "select DeviceNr from quadalin.Device_Zuordnung where HandheldNr=" & HandheldNr
                xName = "where DeviceNr in (" & oder & ")"
                oder = ""
                ' The person count sizes the array as an upper bound for the distinct StammNr
                ' read.
                nVB = Get_Count("quadalin.Stamms", "", MAX_PERSON, DbError) : If DbError Then Exit Function
                nFL = 1 : ReDim hDevice(nVB, nFL)
                If ReadXRowsXFields(tableN, iFld, xName, oder, nFL, nVB, hDevice, 100, j, IsFTag, 0, 0) = False Then Erase hDevice : Exit Function
                If j = 0 Then Erase hDevice : Exit Function
                tableN = "quadalin.HandheldStamm"
                ' Each row becomes "insert into HandheldStamm values(HandheldNr, StammNr)". For
                ' example, handheld 7 and person 42 give "values(7, 42)".
                xStr = using2S("insert into # values(#, ", tableN, CStr(HandheldNr))
                For i = 1 To j
                    xName = xStr + hDevice(i, 1) + ")"
                    ' Inserts run without commit. A single commit follows when DoCommit is set. A
                    ' failing insert returns with DbError set and no rollback here.
                    If SQL_ExecInsertStatement(TBL_HANDHELD_STAMM, "", "", xName, 0, RetAffRows, "", -1, False) = True Then
                        If BoolErfolgt = False Then BoolErfolgt = Not RetAffRows
                    Else
                        Erase hDevice : DbError = True : Exit Function
                    End If
                Next i
                If DoCommit Then
                    If DATABASE.Commit() = False Then DATABASE.Rollback() : Exit Function
                End If
                ' True when at least one insert reported RetAffRows as False.
                Insert_HandheldStamm_All = BoolErfolgt
        End Select
    End Function

    ''' <summary>
    ''' Queues command kommando for a handheld in HandheldCmd and keeps HandheldStamm in step for
    ''' "SN" and "ZU". Only "04"/"05" handhelds without area assignment are handled. For every other
    ''' type, DevicesOK starts True, so the call returns True without writing anything.
    ''' </summary>
    Public Function Write_HandheldCmd(ByVal kommando As String, ByVal HandheldNr As Integer _
            , ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByVal parameter As String, ByVal DoCommit As Boolean) As Boolean
        Write_HandheldCmd = False : Dim RetAffRows As Boolean, xTable, xName, where, zWhere, xWhere, iFld, oder As String
        Dim i, j As Integer
        Dim DbError As Boolean, DevicesOK As Boolean, DeviceInfo As Boolean, hDevice(,) As String, k, nFL, xDeviceNr As Integer, IsFTag As Boolean
        ' A failing type lookup returns False.
        Dim DeviceTyp As String = DEVICE1.Get_DeviceTyp(CStr(HandheldNr), DbError) : If DbError Then Exit Function
        Select Case DeviceTyp
            Case "04", "05"
                If USE_AREA_ZUO Then DevicesOK = True
            Case Else
                DevicesOK = True
        End Select
        If DevicesOK = False Then
            Select Case kommando
                ' "GU" is rewritten as "ZU" with parameter "0" for "G+" and "1" otherwise.
                Case "GU"
                    If parameter = "G+" Then xName = "0" Else xName = "1"
                    If Write_HandheldCmd("ZU", HandheldNr, DeviceNr, StammNr, xName, DoCommit) = False Then Exit Function
                    DevicesOK = True : GoTo lbl_end
                Case "SN", "ZU"
                    ' i counts the person's rights on the handheld's devices, and DeviceInfo tells
                    ' whether HandheldStamm already lists the person.
                    xTable = "quadalin.Device_Rechte" : xName = "count(StammNr)"
                    oder = "select DeviceNr from quadalin.Device_Zuordnung where HandheldNr=" & HandheldNr
                    zWhere = "where DeviceNr in (" & oder & ")"
                    where = zWhere & " and StammNr=" & StammNr
                    i = Get_Result(xTable, xName, where, DbError) : If DbError Then Exit Function
                    DevicesOK = i > 0
                    xTable = "quadalin.HandheldStamm" : xName = "StammNr"
                    zWhere = "where HandheldNr=" & HandheldNr & " and StammNr=" & StammNr
                    DeviceInfo = Get_Field(xTable, xName, zWhere, DbError, False) = CStr(StammNr) : If DbError Then Exit Function
                    ' When the person is in neither place and no device is given, nothing is
                    ' queued and the result is True.
                    If DeviceInfo = False And DevicesOK = False Then If DeviceNr = 0 Then DevicesOK = True : GoTo lbl_end
                    ' A person with rights but missing from HandheldStamm is added. For "ZU" this
                    ' also queues an "SN+" command with a null parameter, which is stored as "SN".
                    If DeviceInfo = False And DevicesOK Then
                        xName = CStr(HandheldNr) & ", "
                        xName = xName & CStr(StammNr)
                        xWhere = using2S("insert into # values(#)", xTable, xName)
                        If SQL_ExecInsertStatement(TBL_HANDHELD_STAMM, "", "", xWhere, 0, RetAffRows, "", -1, DoCommit) = False Then
                            Exit Function
                        Else
                            If kommando = "ZU" Then If Write_HandheldCmd("SN+", HandheldNr, DeviceNr, StammNr, "null", DoCommit) = False Then Exit Function
                        End If
                    ElseIf DeviceInfo And DevicesOK = False Then
                        xWhere = using2S("DELETE FROM # #", xTable, zWhere)
                        If SQL_ExecDeleteStatement(TBL_HANDHELD_STAMM, "", "", xWhere, 0, RetAffRows, "", -1, DoCommit) = False Then
                            Exit Function
                        End If
                    End If
                    ' A "ZU" with no device and parameter "1" queues one "ZU+" per device of the
                    ' person, with parameter "0", instead of a single general row. The function
                    ' then returns True directly.
                    If kommando = "ZU" Then
                        If DeviceNr = 0 Then
                            If parameter = "1" Then
                                If i > 0 Then
                                    xTable = "quadalin.Device_Rechte" : xName = "DeviceNr"
                                    iFld = "order by DeviceNr"
                                    nFL = 1 : ReDim hDevice(i, nFL)
                                    If ReadXRowsXFields(xTable, xName, where, iFld, nFL, i, hDevice, 100, k, IsFTag, 0, 0) = False Then Erase hDevice : Exit Function
                                    For j = 1 To k
                                        xDeviceNr = valI(hDevice(j, 1))
                                        If Write_HandheldCmd("ZU+", HandheldNr, xDeviceNr, StammNr, "0", DoCommit) = False Then
                                            Erase hDevice
                                            Exit Function
                                        End If
                                    Next j
                                    Erase hDevice : Write_HandheldCmd = True : Exit Function
                                End If
                            End If
                        End If
                    End If
                ' The "+" forms skip the synchronisation above and are stored under the plain
                ' command name, so the recursive calls do not repeat it.
                Case "SN+"
                    kommando = "SN"
                Case "ZU+"
                    kommando = "ZU"
            End Select
            ' MSSQL starts the row with current_timestamp. Other databases start with null
            ' followed by now(*). Command, handheld, device and person follow.
            If USE_MSSQL Then
                xName = "current_timestamp," + AddHk(kommando) + ","
            Else
                xName = "null,now(*)," + AddHk(kommando) + ","
            End If
            xName = xName & HandheldNr & ","
            xName = xName & DeviceNr & ","
            xName = xName & StammNr & ","
            ' The parameter "null" is stored as SQL null. Any other text is quoted with inner
            ' quotes doubled, so O'Neil becomes 'O''Neil'.
            If parameter = "null" Then xName = xName & "null" Else xName = xName & "'" & Replace(parameter, "'", "''") & "'"
            xTable = "quadalin.HandheldCmd"
            xWhere = using2S("insert into # values(#)", xTable, xName)
            If SQL_ExecInsertStatement(TBL_HANDHELD_CMD, "", "", xWhere, 0, RetAffRows, "", -1, DoCommit) = False Then Exit Function
            DevicesOK = True
        End If
lbl_end:
        Write_HandheldCmd = DevicesOK
    End Function

    ''' <summary>
    ''' Runs the handheld list action chosen by IdxMode after checking access. Mode 0 inserts a new
    ''' device, 1 edits the selection, 5 deletes, 10 programs the device and 11 reads its events.
    ''' Modes 3 and 6 do nothing.
    ''' </summary>
    Public Sub Handle_Handhelds(ByVal tv1 As ctrl_tv, ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, ByVal IdxMode As Integer)
        Dim DeviceTyp As String
        Dim key As String, DbError As Boolean, DeviceNr As String, nodeKey As String
        Select Case IdxMode
            Case 0
                If USER1.Check_Access(2, 2) = False Then Exit Sub
                DeviceTyp = ""
                ' Builds the quoted type list from the enabled device families. Each family's
                ' second type is added only for users passing the UserIs check. An empty list
                ' shows LG(401) instead of opening the insert.
                If XXX_PG1_DEVICES Then
                    DeviceTyp = AddByComma1(DeviceTyp, AddHk("04"))
                    If UserIsQuadalin Then DeviceTyp = AddByComma1(DeviceTyp, AddHk("05"))
                End If
                If XXX_V10_DEVICES Then
                    DeviceTyp = AddByComma1(DeviceTyp, AddHk("06"))
                    If UserIsQuadalin Then DeviceTyp = AddByComma1(DeviceTyp, AddHk("07"))
                End If
                If XXX_PDA_DEVICES Then
                    DeviceTyp = AddByComma1(DeviceTyp, AddHk("08"))
                    If UserIsQuadalin Then DeviceTyp = AddByComma1(DeviceTyp, AddHk("09"))
                End If
                If XXX_BUT_LESER Then DeviceTyp = AddByComma1(DeviceTyp, AddHk("0E"))
                If XXX_ACM_LESER Then DeviceTyp = AddByComma1(DeviceTyp, AddHk("31"))
                If DeviceTyp = "" Then MsgBox1(LG(401), MsgBoxStyle.Exclamation, "") : Exit Sub
                DEVICE1.Insert_Device("", DeviceTyp)
            Case 1
                If USER1.Check_Access(2, 1) = False Then Exit Sub
                Select Case SelectedKey
                    Case "" : BeepZ()
                    Case "multiselect"
                        ' A multi-selection opens the option dialog only when online, and
                        ' otherwise shows LG(297).
                        If ELSDB_ONLINE1 Then
                            optiondeviceF.ShowDialog() : DoEvents(False) : optiondeviceF.Unload()
                        Else
                            MsgBox1(LG(297), MsgBoxStyle.Information, "")
                        End If
                    Case Else
                        deviceF.Tag = "update"
                        ' SelectedKey has the form "D-tt-n". For example, "D-08-123" gives
                        ' DeviceNr 123 and type "08".
                        device.DeviceNr = valI(Mid(SelectedKey, 6))
                        device.DeviceTyp.Value = Mid(SelectedKey, 3, 2)
                        device.LineNr = LINE1.Get_LineNr(device.DeviceNr, DbError) : If DbError Then Exit Sub
                        deviceF.ShowDialog() : DoEvents(False)
                End Select
            Case 3
            Case 5
                If USER1.Check_Access(2, 8) = False Then Exit Sub
                DEVICE1.Delete_Devices_lv2(tv1, lv1, lv2)
            Case 6
            Case 10
                ' Requires a selected item in lv1. Its name is split into node key (part 1) and
                ' DeviceNr (part 2). An inactive device stops the action.
                nodeKey = TVLV_FCT.tvlv_SplitX(lv1.SelectedItem.Name, 1)
                DeviceNr = TVLV_FCT.tvlv_SplitX(lv1.SelectedItem.Name, 2)
                key = "<" & lv1.SelectedItem.Text & ">"
                If DEVICE1.Display_DeviceInactive(DeviceNr, nodeKey) Then Exit Sub
                DEVICE1.Execute_Progdev(DeviceNr, nodeKey, key)
            Case 11
                nodeKey = TVLV_FCT.tvlv_SplitX(lv1.SelectedItem.Name, 1)
                DeviceNr = TVLV_FCT.tvlv_SplitX(lv1.SelectedItem.Name, 2)
                If DEVICE1.Display_DeviceInactive(DeviceNr, nodeKey) Then Exit Sub
                DEVICE1.Read_Events(DeviceNr)
        End Select
    End Sub

#Region "selecthandheldnrF"

    ''' <summary>
    ''' Lets the user choose an active (Status=1) programmer for a device of DeviceTyp and returns
    ''' its DeviceNr. It returns 0 on cancel, when none exists (after message LG(311)), or on a read
    ''' error.
    ''' </summary>
    Public Function Select_HandheldNr(ByVal DeviceTyp As String, ByRef DbError As Boolean) As Integer
        Select_HandheldNr = 0 : DbError = False
        Dim tableN, iFld, xWhere, oder, ndtyp As String, key As String, i, nVB, nSP, nFL As Integer, IsFTag As Boolean
        Dim ImgInd As Integer, Max_Transponder As Integer, Head As Boolean, hDevice(,) As String, xLoad As DialogResult, item As ListViewItem
        ndtyp = "'04','05'"
        ' Types "06"/"07" are offered only for devices of type "14".
        If DeviceTyp = "14" Then ndtyp = AddByComma(ndtyp, "'06','07'")
        ndtyp = AddByComma(ndtyp, AddHk("'08','09'"))
        ndtyp = AddByComma(ndtyp, AddHk("31"))
        ndtyp = AddByComma(ndtyp, AddHk("33"))
        ndtyp = AddByComma(ndtyp, AddHk("35"))
        tableN = "quadalin.Devices"
        xWhere = using1S("where DeviceTyp in (#)", ndtyp)
        xWhere = xWhere & " and Status=1"
        nVB = Get_Count(tableN, xWhere, 0, DbError) : If DbError Then Exit Function
        If nVB = 0 Then
            MsgBox1(LG(311), MsgBoxStyle.Exclamation, "") : Exit Function
        End If
        nSP = 6 : ReDim hDevice(nVB, nSP)
        iFld = "DeviceTyp,DeviceNr,Beschreibung,LeserNr,MandantNr,DX_S3"
        oder = "order by DeviceTyp,Beschreibung,LeserNr"
        CheckMandant = True
        If ReadXRowsXFields(tableN, iFld, xWhere, oder, nSP, nVB, hDevice, 100, nFL, IsFTag, 0, 0) = False Then Erase hDevice : Exit Function
        With selectF
            .Text = LG(1060) & " ..." : .lblSelect.Text = ""
            .lvSelect.Clear(True)
            .lvSelect.ColumnHeaders.Add(LG(561))
            .lvSelect.ColumnHeaders.Add(LG(226), CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)
            .lvSelect.MultiSelect = False
            .lvSelect.FitColumnWidth1(1, 1200)
            For i = 1 To nFL
                key = using2S("D-#-#", hDevice(i, 1), hDevice(i, 2))
                Select Case hDevice(i, 1)
                    Case "04", "05", "06", "07" : ImgInd = 4
                    Case "08", "09"
                        ' "08"/"09" entries are shown with icon 18 only when DX_S3 is 0 or at
                        ' least 21. For example, 15 hides the entry and 25 shows it.
                        Max_Transponder = valI(hDevice(i, 6))
                        If Max_Transponder < 21 Then
                            If Max_Transponder = 0 Then ImgInd = 18 Else ImgInd = 0
                        Else
                            ImgInd = 18
                        End If
                    Case "31", "33", "35" : ImgInd = 30
                    Case Else : ImgInd = 0
                End Select
                If ImgInd > 0 Then
                    item = .lvSelect.ListItems.Add(key, hDevice(i, 3), ImgInd) : item.Selected = False
                    ' Preselects the first "04" or "08" for types "11" to "13", and the first "06"
                    ' for type "14".
                    Select Case DeviceTyp
                        Case "11", "12", "13"
                            If hDevice(i, 1) = "04" Or hDevice(i, 1) = "08" Then
                                If Head = False Then item.Selected = True : Head = True
                            End If
                        Case "14"
                            If hDevice(i, 1) = "06" Then If Head = False Then item.Selected = True : Head = True
                    End Select
                    item.SubItems.Add(strSpaceS(hDevice(i, 4), LeserNrLen))
                End If
            Next i
        End With
        Erase hDevice
        ' A single listed entry of type "04" is returned directly, without showing the dialog.
        If selectF.lvSelect.ListItems.Count = 1 AndAlso Mid(selectF.lvSelect.ListItems(0).Name, 3, 2) = "04" Then
            Select_HandheldNr = valI(Mid(selectF.lvSelect.ListItems(0).Name, 6))
        Else
            selectF.HelpContextID = 0 : xLoad = selectF.ShowDialog() : DoEvents(False)
            If xLoad = System.Windows.Forms.DialogResult.OK Then
                ' The dialog leaves the chosen key in its Tag, and Mid(key,6) gives the DeviceNr.
                ndtyp = CStr(selectF.Tag)
                Select_HandheldNr = valI(Mid(ndtyp, 6))
            End If
        End If
    End Function

#End Region

    ''' <summary>
    ''' Resolves DeviceNr through Get_TaggedDevices into xdevice(1) and queries its version. It
    ''' returns False unless exactly one single device was resolved and the query succeeded. v2 is
    ''' written only on success.
    ''' </summary>
    Public Function Get_HandheldVersion2(ByVal DeviceNr As Integer, ByRef v2 As Integer) As Boolean
        Dim IsSingle As Boolean, TaggedDevices As Integer = 0, xDeviceMain, DeviceInfo, XxError As Boolean
        Dim hdev As DeviceType : hdev.Initialize()
        Get_HandheldVersion2 = False
        Get_TaggedDevices(CStr(DeviceNr), TaggedDevices, IsSingle, xDeviceMain, DeviceInfo, False) : If DeviceInfo Then Exit Function
        If TaggedDevices = 0 Then Exit Function
        If IsSingle = False Then Exit Function
        hdev = xdevice(1)
        v2 = Get_HandheldVersion2(hdev, XxError) : If XxError Then Exit Function
        Get_HandheldVersion2 = True
    End Function

    ''' <summary>
    ''' Sends "Q" and joins the 2nd and 4th character of the reply, so a reply starting "x2y1" gives
    ''' 21. The number is stored with UpdateDxVersion, where GetDxVersion reads it for the "08"/"09"
    ''' type choice, and is passed to Set_HandheldVersion.
    ''' </summary>
    Public Function Get_HandheldVersion2(ByRef hdev As DeviceType, ByRef XxError As Boolean) As Integer
        Dim v2 As Integer, ret As String : ret = ""
        If DC.Send_DalbeVio(hdev.IP_Adresse, hdev.IP_Port, hdev.DeviceTyp.Value, hdev.DeviceSNr.Value, hdev.DeviceDesc, "Q", -1, 0, True, ret) = False Then XxError = True : Exit Function
        v2 = valI(Mid(ret, 2, 1) + Mid(ret, 4, 1))
        If DEVICE2.UpdateDxVersion(hdev.DeviceNr, v2) = False Then XxError = True : Exit Function
        DC.dalbevio.Set_HandheldVersion(v2) : Get_HandheldVersion2 = v2
    End Function

    ''' <summary>
    ''' Asks handheld hdev with "B8" page by page and returns the DeviceNr of each reported device
    ''' found in Devices as a comma list. Unknown devices are left out without being created. Only
    ''' an empty answer ends the loop.
    ''' </summary>
    Public Function Read_HandheldDevices(ByRef hdev As DeviceType, ByRef XxError As Boolean) As String
        Dim i, j, n As Integer, DeviceTyp, DeviceNr, DeviceSerienNr As String, xTyp, xWhere As String, ka1 As String, xDevices As String
        Read_HandheldDevices = "" : ka1 = "" : xDevices = "" : XxError = False : i = -1
        Do
            i = i + 1
            If DC.Send_DalbeVio(hdev.IP_Adresse, hdev.IP_Port, hdev.DeviceTyp.Value, hdev.DeviceSNr.Value, hdev.DeviceDesc, "B8", i, 0, True, ka1) = False Then XxError = True : Exit Function
            j = Len(ka1) : If j = 0 Then Exit Do
            ' Records are 5 characters long, as in Read_Handheld_EventDevices. Any other length
            ' aborts with XxError.
            If (j Mod 5) <> 0 Then MsgBoxDbg("GET_DEVICES: MOD5-ERROR", vbExclamation, "") : XxError = True : Exit Function
            For j = 1 To j Step 5
                DeviceTyp = hex0(Asc(Mid(ka1, j, 1)), 2) : xTyp = AddHk(DeviceTyp)
                Dim tmpTxt As String : tmpTxt = ""
                For n = 1 To 4 : tmpTxt = tmpTxt & hex0(Asc(Mid(ka1, j + n, 1)), 2) : Next n
                DeviceSerienNr = AddHk(tmpTxt)
                Select Case DeviceTyp
                    Case "11", "12", "13", "15", "16", "20", "21", "22", "32", "34", "36", "40", "41", "42", "49", "4B", "4D", "4F"
                        xWhere = using2S("where DeviceTyp=# and DeviceSerienNr=#", xTyp, DeviceSerienNr)
                        ' Finds a device by type and serial number. An empty result means it is
                        ' not registered and it is skipped.
                        DeviceNr = Get_Field("quadalin.Devices", "DeviceNr", xWhere, XxError, False) : If XxError Then Exit Function
                        If DeviceNr <> "" Then
                            If xDevices = "" Then
                                xDevices = DeviceNr
                            Else
                                xDevices = xDevices & "," & DeviceNr
                            End If
                        End If
                    ' Types outside the accepted list only produce message LG(170).
                    Case Else : MsgBoxDbg(using1S(LG(170), Format2(xTyp, DeviceSerienNr)), vbExclamation, "")
                End Select
            Next j
        Loop
        Read_HandheldDevices = xDevices
    End Function

#End Region

#Region "Check-Device bestandteil von handheldkopfdaten"

    ''' <summary>
    ''' Returns False when any device assigned to xDeviceNr has type "16" or "18", or when the read
    ''' fails, and True otherwise. An empty list matches nothing and gives True.
    ''' </summary>
    Public Function Check_DeviceZuo_ButPtg(ByVal xDeviceNr As String) As Boolean
        Dim i As Integer, ret As String, XxError As Boolean, xTable As String, xName As String, xWhere As String
        Dim ZuoDevTyp() As String
        Check_DeviceZuo_ButPtg = False
        xTable = "quadalin.VDevice_Zuordnung"
        xWhere = "where HandheldNr=" & xDeviceNr
        ' MSSQL and Firebird get the distinct types through Get_FieldList. Other databases join
        ' them with the list() aggregate. Both results are split on commas.
        If DATABASE.USE_MSSQL Or DATABASE.USE_FBSQL Then
            xName = "distinct DeviceTyp"
            ret = DATABASE.Get_FieldList(xTable, xName, xWhere, XxError, False)
        Else
            xName = "list(distinct DeviceTyp)"
            ret = Get_Field(xTable, xName, xWhere, XxError, False)
        End If
        If XxError Then Exit Function
        ZuoDevTyp = Split(ret, ",", -1, vbTextCompare)
        If UBound(ZuoDevTyp) >= 0 Then
            For i = LBound(ZuoDevTyp) To UBound(ZuoDevTyp)
                If ZuoDevTyp(i) = "16" Or ZuoDevTyp(i) = "18" Then Exit Function
            Next i
        End If
        Check_DeviceZuo_ButPtg = True
    End Function

#End Region

End Module
