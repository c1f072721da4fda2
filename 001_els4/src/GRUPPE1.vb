' Maintains groups that bundle persons (Stamms) and devices, and keeps each person's per-device
' rights in the database in step with them. Group-to-device links are kept in Device_GpZuordnung
' and person links in Gruppen_Zuordnung. Whenever either changes, the functions walk the persons
' of a group through the VStamms_*_GpZuordnung views and call STAMM1.Insert_Device_Rechte or
' Delete_Device_Rechte for each person and device. BEREICHGRUPPEN chooses throughout between area
' views, keyed by an area device, and plain views; most writing functions take DoCommit and, when
' it is False, leave commit and rollback to the caller's transaction. The rest fills the main
' form's lists and dialogs with groups and their devices, and builds a report on a person's HitagS
' transponder programming.
Imports skctrl4

Module GRUPPE1

#Region "HitagS TrsProgCheck"

    ''' <summary>
    ''' Within this module it is raised to True only around the Insert_Device_Rechte call in
    ''' CheckAndInsertGroupRights and set back to False as soon as that call returns; no other code
    ''' here writes it.
    ''' </summary>
    Public DisableButlerHitagErrMsg As Boolean

    ''' <summary>
    ''' Builds a readable report, returned in ProgCheckInfo, on whether a person's HitagS
    ''' transponder carries the rights it should. Returns True whenever a report was produced,
    ''' including the early endings (no record, unsuitable transponder type, wrong authentication
    ''' mode, flag set). Returns False when intelligent transponder mode is off or a database or
    ''' device read fails. ProgIncomplete stays -1 unless the full check runs, in which case it
    ''' receives the count from DEVICE2.PRO_GetDeviceRechte.
    ''' </summary>
    Public Function HitagSTrsProgCheck(ByVal StammNr As Integer, ByVal CheckGroupIDs As Boolean, ByRef ProgCheckInfo As String, ByRef ProgIncomplete As Integer) As Boolean
        Dim DbError, ProgError As Boolean
        Dim zruser As String

        ' Without intelligent transponder mode nothing is checked, and ProgCheckInfo and
        ' ProgIncomplete keep the caller's values, since they are only reset on the following
        ' line.
        HitagSTrsProgCheck = False : If Not PRO_TRSMODE_INTELLIGENT Then Exit Function

        ProgCheckInfo = "" : ProgIncomplete = -1
        Dim isb As New System.Text.StringBuilder

        '*** Stammdaten einlesen
        zruser = LG(522) + ": " + CStr(StammNr)
        isb.AppendLine(zruser)

        Dim sWhere As String
        Dim xTrsTyp As String = "", xTrsSNr As String = "", xKartenNr As String = ""
        Dim TrsAuthFlag As Integer, TrsAuthMode As Integer
        Dim xx, TTyp As String

        sWhere = STAMM1.WhereStammNr(StammNr)
        Dim FieldNames, orderStr As String, MaxRecs As Integer
        Dim RecordCnt, FieldCnt As Integer
        FieldNames = "TransponderTyp,TransponderSNr,KartenNr,Name,Vorname,gesperrt,ST_S1"
        orderStr = ""
        ' One row of seven columns is read. The array is addressed from index 1, so row 0 and
        ' column 0 stay unused, and columns 1 to 7 follow the order of FieldNames.
        MaxRecs = 1 : FieldCnt = 7
        Dim FieldContents(MaxRecs, FieldCnt) As String
        If Not ReadXRowsXFields("quadalin.Stamms", FieldNames, sWhere, orderStr, _
                FieldCnt, MaxRecs, FieldContents, 100, RecordCnt, DbError, 0, 0) Then GoTo ExitFunction

        ' A missing person record is not treated as an error: the report says so and the function
        ' returns True with ProgIncomplete still at -1.
        If RecordCnt = 0 Then
            xx = "[" + LG(359) + ": " + CStr(StammNr) + "]"
            zruser = using1S(LG(518), xx) : isb.AppendLine(zruser)
            ProgCheckInfo = isb.ToString()
            HitagSTrsProgCheck = True : GoTo ExitFunction
        End If

        '                                            1           2      3        4      5       6        7
        xTrsTyp = FieldContents(1, 1) : xTrsSNr = FieldContents(1, 2) : xKartenNr = FieldContents(1, 3)
        xx = NameVorname(FieldContents(1, 4), FieldContents(1, 5))

        ' Column 6 (gesperrt) becomes TrsAuthFlag and column 7 (ST_S1) becomes TrsAuthMode; valI
        ' turns the text into Integers for the two checks further down.
        TrsAuthFlag = valI(FieldContents(1, 6))
        TrsAuthMode = valI(FieldContents(1, 7))

        ' The card name is written into the report here and used again inside the LG(1388) message
        ' when the flag check fails.
        Dim KartenName As String = STAMM1.KartenName(StammNr, xKartenNr, xx)
        isb.AppendLine(KartenName)

        ' Only transponder type 0C goes on to the rights check. The other known codes pick an
        ' entry of xTransponderDesc for the message (for example 02 uses index 3 and 2A uses index
        ' 7) and end the check with True. Any other code is reported together with its type and
        ' serial number.
        If xTrsTyp <> "0C" Then
            If xTrsTyp = "00" Then
                TTyp = xTransponderDesc(1)
            ElseIf xTrsTyp = "01" Then
                TTyp = xTransponderDesc(2)
            ElseIf xTrsTyp = "02" Then
                TTyp = xTransponderDesc(3)
            ElseIf xTrsTyp = "03" Then
                TTyp = xTransponderDesc(4)
            ElseIf xTrsTyp = "2A" Then
                TTyp = xTransponderDesc(7)
            ElseIf xTrsTyp = "2B" Then
                TTyp = xTransponderDesc(8)
            Else
                zruser = using2S("<Unknown transponder: '#.#'>", xTrsTyp, xTrsSNr)
                isb.AppendLine(zruser)
                ProgCheckInfo = isb.ToString()
                HitagSTrsProgCheck = True : GoTo ExitFunction
            End If
            zruser = Format2(LG(1262), using1S(LG(188), AddHk(TTyp)))
            isb.AppendLine(zruser)
            ProgCheckInfo = isb.ToString()
            HitagSTrsProgCheck = True : GoTo ExitFunction
        End If

        ' The person must have TrsAuthMode 1 and TrsAuthFlag 0. Either mismatch ends the check
        ' with a message and a True result, so the caller still receives a report.
        If TrsAuthMode <> 1 Then
            TTyp = "Transponder not in authentication mode"
            zruser = Format2(LG(1262), TTyp)
            isb.AppendLine(zruser)
            ProgCheckInfo = isb.ToString()
            HitagSTrsProgCheck = True : GoTo ExitFunction
        End If

        If TrsAuthFlag <> 0 Then
            TTyp = using1S(LG(1388), KartenName)
            zruser = Format2(LG(1262), TTyp)
            isb.AppendLine(zruser)
            ProgCheckInfo = isb.ToString()
            HitagSTrsProgCheck = True : GoTo ExitFunction
        End If

        ' When requested, the group IDs of the installation are checked first; a failure there
        ' ends the function with False before any rights are read.
        If CheckGroupIDs Then
            DEVICE2.PRO_CheckGroupIDs(ProgError) : If ProgError Then GoTo ExitFunction
        End If

        ' The group and single ID limits size the arrays handed to PRO_GetDeviceRechte. That call
        ' fills them together with Zuo_HhRoom, MinTrsCnt and MaxTrsCnt, and appends its own lines
        ' to isb.
        Dim MaxGrp, MaxSingle As Integer
        MaxGrp = DEVICE2.Get_MaxGroupIDs()
        MaxSingle = DEVICE2.Get_MaxSingleIDs()

        ' VB array bounds are upper bounds, so Zuo_TrsGr has MaxGrp + 1 rows of three columns and
        ' Zuo_TrsSingle has MaxSingle + 1 rows of two.
        Dim Zuo_TrsGr(MaxGrp, 2), Zuo_TrsSingle(MaxSingle, 1) As Integer
        Dim Zuo_HhRoom(0, 0) As Integer
        Dim ZuoCount1, MinTrsCnt, MaxTrsCnt As Integer

        '*** Brauchbare Rechte für den Transponder suchen => GruppenIDs im BKK-DB von Transponder prüfen & besetzen
        ZuoCount1 = DEVICE2.PRO_GetDeviceRechte(StammNr, MaxGrp, MaxSingle, Zuo_TrsGr, Zuo_TrsSingle, Zuo_HhRoom, _
                            MinTrsCnt, MaxTrsCnt, ProgError, isb)
        If ProgError Then GoTo ExitFunction
        ' A negative count means PRO_GetDeviceRechte has already written its outcome into isb. The
        ' report is returned as it stands, with True and with ProgIncomplete left at -1.
        If ZuoCount1 < 0 Then ProgCheckInfo = isb.ToString() : HitagSTrsProgCheck = True : GoTo ExitFunction

        '*** Programmierung unvollständig
        Dim zw As String

        Dim ZrMaxHandheldNr, zr_Deltas As Integer

        ' The number of devices is the first upper bound of Zuo_HhRoom as PRO_GetDeviceRechte
        ' leaves it; if the array kept its (0, 0) shape, this would be 0. A count of exactly 1
        ' picks the singular text LG(1536), and any other count uses LG(1537) with the number.
        ZrMaxHandheldNr = UBound(Zuo_HhRoom, 1)
        If ZrMaxHandheldNr = 1 Then
            zruser = LG(1536)
        Else
            zruser = using1I(LG(1537), ZrMaxHandheldNr)
        End If
        isb.AppendLine(zruser)

        ' The bracket shows the two transponder counts; for example, 4 and 9 give " [4/9]", which
        ' is appended to the line with the device difference.
        zw = using2I(" [#/#]", MinTrsCnt, MaxTrsCnt)
        ' Example: rights on 5 devices of which 2 do not fit on the tag give 3.
        zr_Deltas = ZrMaxHandheldNr - ZuoCount1
        zruser = using1I(LG(1538), zr_Deltas) + zw
        isb.AppendLine(zruser)
        ' The detail block has one line for each row of Zuo_HhRoom from 1 to ZuoCount1. Column 0
        ' holds the device number, which is looked up with DEVICE1.Get_DeviceDesc, and column 1
        ' holds the number formatted with LG(142).
        If ZuoCount1 > 0 Then
            zruser = StringS("-", 40)
            isb.AppendLine(zruser)
            zruser = using1I(LG(1539), ZuoCount1)
            isb.AppendLine(zruser)

            Dim zr_Index, i, zr_Strom As Integer
            Dim s, y As String

            For zr_Index = 1 To ZuoCount1
                zr_Strom = Zuo_HhRoom(zr_Index, 0)
                s = LG(169) + ": " + CStr(zr_Strom) + " - "
                y = DEVICE1.Get_DeviceDesc(CStr(zr_Strom), ProgError)
                ' A failed description lookup aborts the whole report with False, and the lines
                ' collected so far are not returned.
                If ProgError Then GoTo ExitFunction
                i = Zuo_HhRoom(zr_Index, 1)
                zruser = s + AddHk(y) + " - " + using1I(LG(142), i)
                isb.AppendLine(zruser)
            Next ' zr_Index
        End If

        ' Only this path sets ProgIncomplete, to ZuoCount1. This lets a caller tell a completed
        ' check from the early exits that leave it at -1.
        ProgCheckInfo = isb.ToString()
        ProgIncomplete = ZuoCount1
        HitagSTrsProgCheck = True : Exit Function

' Every failure jumps here with the result still False. None of the failing paths has assigned
' ProgCheckInfo, so it stays empty.
ExitFunction:
        '*** DbError
    End Function

#End Region

    ''' <summary>
    ''' Shows one information box summing up how many rights were inserted, deleted and updated.
    ''' Only counts above zero add a line, and the lines are joined by AddByVbCrLf, so with all
    ''' three at zero no box appears. Space(16) pads the text on the right.
    ''' </summary>
    Public Sub RechteAenderungenAnzeigen(ByVal zrInsertCnt As Integer, ByVal zrDeleteCnt As Integer, ByVal zrUpdateCnt As Integer)
        Dim zruser As String = ""

        If zrInsertCnt > 0 Then
            zruser = using1I(LG(920), zrInsertCnt)
        End If
        If zrDeleteCnt > 0 Then
            zruser = AddByVbCrLf(zruser, using1I(LG(921), zrDeleteCnt))
        End If
        If zrUpdateCnt > 0 Then
            zruser = AddByVbCrLf(zruser, using1I(LG(922), zrUpdateCnt))
        End If

        If zruser <> "" Then
            MsgBox1(zruser + Space(16), MsgBoxStyle.Information, AppTitle + " - " + LG(911))
        End If
    End Sub

#Region "Insert/Update/Delete - Group - Device - Rechte"

    ''' <summary>
    ''' Copies group-based rights onto a device newly assigned to an area device of type 0A, 0B or
    ''' FF. Each person that VStamms_BE_GpZuordnung lists for the pair AreaDeviceNr = ZuoDeviceNr
    ''' and DeviceNr = DeviceNr gets a right on DeviceNr with that row's time zone. Without
    ''' BEREICHGRUPPEN it does nothing and returns True. The counters are ByRef and only ever
    ''' incremented, so the caller must start them at zero.
    ''' </summary>
    Public Function CheckAndInsertGroupRights(ByVal ZuoDeviceTyp As String, ByVal ZuoDeviceNr As Integer, ByVal DeviceNr As Integer, _
                ByRef zrInsertCnt As Integer, ByRef zrUpdateCnt As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim DbError, ReadError, zrInsert, zrUpdate, zrInserted, zrUpdated, ZuoRechte, zr_NewStamm As Boolean
        Dim zrMndt As Integer
        Dim zr_Stamm As Integer, xDeviceTrim As Integer, zr_StammPos As Integer
        Dim zrRecordCnt As Integer, zr_StammOld As Integer
        Dim GroupZuo(,) As String

        CheckAndInsertGroupRights = False
        If Not BEREICHGRUPPEN Then CheckAndInsertGroupRights = True : Exit Function

        Dim zruser, zrFieldname, zrFieldContent, zrDateiname, zrWhere, zrOrderstr As String
        Dim zrFieldCnt, zrMaxRecs As Integer

        '*** Empfangendes Device einlesen
        zrDateiname = "quadalin.Devices"
        zrFieldname = "MandantNr"
        zrWhere = "where DeviceNr=" + CStr(DeviceNr)
        ' The receiving device's MandantNr is stored with every right written below. A failed read
        ' returns False before anything is written, so no rollback is needed at this point.
        zrFieldContent = Get_Field(zrDateiname, zrFieldname, zrWhere, DbError, False) : If DbError Then Exit Function
        zrMndt = StringToInt(zrFieldContent, 0, 0, 0)

        ' For other device types the block is skipped and the function goes straight to the commit
        ' handling with nothing changed.
        If ZuoDeviceTyp = "0A" OrElse ZuoDeviceTyp = "0B" OrElse ZuoDeviceTyp = "FF" Then

            zrDateiname = "quadalin.VStamms_BE_GpZuordnung"
            zrFieldname = "count(StammNr)"
            zrWhere = using2I("where AreaDeviceNr=# and DeviceNr=#", ZuoDeviceNr, DeviceNr)
            ' This row count only sizes the array. It counts rows rather than distinct pairs, so
            ' it is an upper bound for the distinct read below, and MaxI keeps at least one row.
            zruser = Get_Field(zrDateiname, zrFieldname, zrWhere, DbError, False) : If DbError Then Exit Function

            If zruser <> "0" Then
                zrFieldname = "distinct StammNr,ZeitzonenNr"
                ' Ordering by StammNr puts all time zones of one person on consecutive rows. The
                ' debug check below relies on this, because it compares each StammNr only with the
                ' one on the previous row.
                zrOrderstr = "order by StammNr,ZeitzonenNr"
                zrMaxRecs = MaxI(valI(zruser), 1)
                zrFieldCnt = 2
                ' GroupZuo has no bounds until the count is known, so it is sized here; it is
                ' released again at the shared exit.
                ReDim GroupZuo(zrMaxRecs, zrFieldCnt)
                If Not ReadXRowsXFields(zrDateiname, zrFieldname, zrWhere, zrOrderstr, _
                      zrFieldCnt, zrMaxRecs, GroupZuo, 100, zrRecordCnt, ReadError, 0, 0) Then DbError = True : GoTo ExitFunction

                ZuoRechte = True
                For zr_StammPos = 1 To zrRecordCnt
                    zr_Stamm = valI(GroupZuo(zr_StammPos, 1))
                    If DO_DEBUGMODE Then
                        If zr_Stamm = zr_StammOld Then
                            MsgBox1("StammNr: " + CStr(zr_Stamm) + " - ZE: " + GroupZuo(zr_StammPos, 2) + " ist doppelt.!", MsgBoxStyle.Information, "DEBUG")
                        End If
                        zr_StammOld = zr_Stamm
                    End If

                    ' The result of STAMM1.Check_Stamm_Gueltig is handed on to
                    ' Insert_Device_Rechte. A database error stops the loop and leads to a
                    ' rollback when DoCommit is set.
                    zr_NewStamm = STAMM1.Check_Stamm_Gueltig(zr_Stamm, DbError)
                    If DbError Then Exit For

                    ' The second column is the time zone as text; StringToInt turns it into the
                    ' number stored with the right.
                    xDeviceTrim = StringToInt(GroupZuo(zr_StammPos, 2), 32, 0, 0)
                    ' zrUpdate is reset to False before every row, so each insert starts from the
                    ' same setting.
                    zrUpdate = False : DisableButlerHitagErrMsg = True
                    zrInsert = STAMM1.Insert_Device_Rechte(zr_Stamm, DeviceNr, xDeviceTrim, bediener, zrMndt, _
                        ZuoRechte, zrUpdate, zr_NewStamm, False, zrInserted, zrUpdated) : DisableButlerHitagErrMsg = False
                    ' Any failed insert marks the whole run as failed. Rows already written stay
                    ' in the open transaction: the rollback below undoes them when DoCommit is
                    ' set, and otherwise the caller must roll back.
                    If Not zrInsert Then DbError = True : Exit For
                    If zrInserted Then incrI(zrInsertCnt, 1)
                    If zrUpdated Then incrI(zrUpdateCnt, 1)
                Next ' zr_StammPos
            End If

        End If

' Shared exit. With DoCommit False the function neither commits nor rolls back and only reports
' the outcome, leaving the transaction to the caller. With DoCommit True, a failed commit is
' rolled back and reported as False.
ExitFunction:
        GroupZuo = Nothing
        If DbError Then
            If DoCommit Then DATABASE.Rollback()
        ElseIf DoCommit Then
            If Not DATABASE.Commit() Then
                DATABASE.Rollback()
            Else
                CheckAndInsertGroupRights = True
            End If
        Else
            CheckAndInsertGroupRights = True
        End If
    End Function

    ''' <summary>
    ''' Removes group-based rights from DeviceNr after it has left its area device. The area device
    ''' is found through Device_Zuordnung.HandheldNr. Only when that device has type 0A, 0B or FF
    ''' are the persons listed in VStamms_BE_GpZuordnung for the pair removed through
    ''' STAMM1.Delete_Device_Rechte. Returns True without changes when BEREICHGRUPPEN is off or no
    ''' HandheldNr is stored.
    ''' </summary>
    Public Function CheckAndDeleteGroupRights(ByVal DeviceNr As Integer, ByRef zrDeleteCnt As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim DbError, ReadError, zrDelete, zrDeleted As Boolean, zrDeleteNewStamm, zrDeleteUpdateFlag As Boolean
        Dim zr_Stamm As Integer, zr_StammPos As Integer, zrDeviceMndt As Integer
        Dim zrRecordCnt As Integer, zrDeviceField As String
        Dim GroupZuo(,) As String

        CheckAndDeleteGroupRights = False
        If Not BEREICHGRUPPEN Then CheckAndDeleteGroupRights = True : Exit Function

        Dim zruser, zrFieldname, zrFieldContent, zrDateiname, zrWhere As String
        Dim zrFieldCnt, zrMaxRecs As Integer

        '*** Sendendes Device einlesen
        zrDateiname = "quadalin.Devices"
        zrFieldname = "MandantNr"
        zrWhere = "where DeviceNr=" + CStr(DeviceNr)
        zrFieldContent = Get_Field(zrDateiname, zrFieldname, zrWhere, DbError, False) : If DbError Then Exit Function
        zrDeviceMndt = StringToInt(zrFieldContent, 0, 0, 0)

        '*** Handheld zum Sender-Device suchen
        zrDateiname = "quadalin.Device_Zuordnung"
        zrFieldname = "HandheldNr"
        zrWhere = "where DeviceNr=" + CStr(DeviceNr)
        ' The HandheldNr text goes unchanged into the following where clauses. An empty result
        ' means DeviceNr belongs to no handheld, so there is nothing to remove.
        zrDeviceField = Get_Field(zrDateiname, zrFieldname, zrWhere, DbError, False) : If DbError Then Exit Function

        If zrDeviceField = "" Then
            CheckAndDeleteGroupRights = True : Exit Function
        End If

        '*** Device(DeviceTyp) einlesen
        zrDateiname = "quadalin.Devices"
        zrFieldname = "DeviceTyp" : zrWhere = "where DeviceNr=" + zrDeviceField
        zrFieldContent = Get_Field(zrDateiname, zrFieldname, zrWhere, DbError, False) : If DbError Then Exit Function

        If zrFieldContent = "0A" OrElse zrFieldContent = "0B" OrElse zrFieldContent = "FF" Then

            zrDateiname = "quadalin.VStamms_BE_GpZuordnung"
            ' Counting distinct persons gives the exact row count for the distinct StammNr read
            ' below; MaxI still reserves one row.
            zrFieldname = "count(distinct StammNr)"
            zrWhere = using2S("where AreaDeviceNr=# and DeviceNr=#", zrDeviceField, CStr(DeviceNr))
            zruser = Get_Field(zrDateiname, zrFieldname, zrWhere, DbError, False) : If DbError Then Exit Function

            If zruser <> "0" Then
                zrFieldname = "distinct StammNr"
                zrMaxRecs = MaxI(valI(zruser), 1)
                zrFieldCnt = 1
                ReDim GroupZuo(zrMaxRecs, zrFieldCnt)
                If Not ReadXRowsXFields(zrDateiname, zrFieldname, zrWhere, "", _
                      zrFieldCnt, zrMaxRecs, GroupZuo, 0, zrRecordCnt, ReadError, 0, 0) Then DbError = True : GoTo ExitFunction

                ' Both flags are set once and passed unchanged for every person. Only zrDeleted,
                ' returned by each call, decides whether zrDeleteCnt grows.
                zrDeleteUpdateFlag = True : zrDelete = False

                For zr_StammPos = 1 To zrRecordCnt
                    zr_Stamm = valI(GroupZuo(zr_StammPos, 1))
                    zrDeleteNewStamm = STAMM1.Check_Stamm_Gueltig(zr_Stamm, DbError)
                    If DbError Then Exit For

                    If Not STAMM1.Delete_Device_Rechte(zr_Stamm, DeviceNr, bediener, zrDeviceMndt, zrDeleteUpdateFlag, zrDeleteNewStamm, zrDelete, False, zrDeleted) Then
                        DbError = True : Exit For
                    End If
                    If zrDeleted Then incrI(zrDeleteCnt, 1)
                Next ' zr_StammPos
            End If
        End If

ExitFunction:
        GroupZuo = Nothing
        If DbError Then
            If DoCommit Then DATABASE.Rollback()
        ElseIf DoCommit Then
            If Not DATABASE.Commit() Then
                DATABASE.Rollback()
            Else
                CheckAndDeleteGroupRights = True
            End If
        Else
            CheckAndDeleteGroupRights = True
        End If
    End Function

#End Region

    ''' <summary>
    ''' Handles a drop of one or more device entries onto a group. Each entry of the file-drop list
    ''' is split at underscores, and its last two parts are the device type and the device number;
    ''' for example "abc_16_42" gives type 16 and device 42. After the user confirms a time zone in
    ''' gruppezuoF, each device is inserted into Device_GpZuordnung and its rights are written.
    ''' Everything is committed together, and True is returned only after that commit.
    ''' </summary>
    Public Function Gruppe_Zuordnung_Aendern(ByVal cbData As DataObject, ByVal GruppenNr As Integer) As Boolean
        Dim zrMndt, zeIDev, zrCount As Integer
        Dim zeDeviceTyp, zruser As String
        Dim zrField, zrQuery, zrShowField As String
        Dim zeviraus As DialogResult
        Dim DbError, zrInsert As Boolean

        ' Data without a file-drop list, or with an empty one, is refused with a beep and False.
        If Not cbData.ContainsFileDropList() Then BeepZ() : Exit Function

        Dim fileList As System.Collections.Specialized.StringCollection = cbData.GetFileDropList()
        Dim dataCount As Integer = fileList.Count

        If dataCount = 0 Then BeepZ() : Exit Function

        Dim zr_send() As String

        zruser = Format2(LG(899), Get_GroupDesc(CStr(GruppenNr), DbError)) : If DbError Then GoTo ExitFunction

        Dim zrSender, zeLeserDevice, zeLeserDesc, zrSenderTyp As String
        Dim GruppenCnt, MaxGruppe As Integer
        Dim zrSWindowsCount, zeDevRecNr As Integer

        ' With one entry, the dialog names that device and shows the icon for its type. With
        ' several, the type is set to two spaces, which matches no icon case, and the text refers
        ' to the main form's title instead.
        If dataCount = 1 Then
            zrSender = cbData.GetFileDropList()(0)
            zr_send = Split(zrSender, "_", -1, CompareMethod.Text)
            zrSWindowsCount = UBound(zr_send)
            ' Fewer than two parts after the split (UBound below 1) leaves no type and number to
            ' take, so the drop is refused.
            If zrSWindowsCount < 1 Then BeepZ() : Exit Function
            zeDeviceTyp = zr_send(zrSWindowsCount - 1)
            zeLeserDevice = DEVICE1.Get_DeviceTypDesc(zeDeviceTyp, DbError) : If DbError Then GoTo ExitFunction
            zeLeserDesc = DEVICE1.Get_DeviceDesc(zr_send(zrSWindowsCount), DbError) : If DbError Then GoTo ExitFunction

            zrField = Format2(zeLeserDevice, zeLeserDesc)
            zruser = using2S(LG(1000), zrField, zruser)
        Else
            zeDeviceTyp = "  "
            zruser = using2S(LG(1002), els4F.lblTitle.Text, zruser)
        End If
        gruppezuoF.lblInfo(0).Text = zruser
        gruppezuoF.lblInfo(1).Text = LG(1089) + "..."

        zruser = LG(1090)
        gruppezuoF.lblInfo(2).Text = zruser

        Dim ImgIdx As Integer
        ' Maps a device type to an image of els4F.imgLargeIcons. Types not listed keep index 0 and
        ' leave the dialog's picture unchanged.
        Select Case zeDeviceTyp
            Case "11" : ImgIdx = 3
            Case "12" : ImgIdx = 6
            Case "13" : ImgIdx = 20
            Case "14" : ImgIdx = 24
            Case "15" : ImgIdx = 38
            Case "16" : ImgIdx = 43
            Case "18" : ImgIdx = 48
            Case "20", "21", "22" : ImgIdx = 69
            Case "32", "34", "36", "3C", "3E" : ImgIdx = 57
            Case "3F" : ImgIdx = 67
            Case "40", "41", "42", "49", "4B", "4D", "4F" : ImgIdx = 63
            Case Else : ImgIdx = 0
        End Select
        If ImgIdx > 0 Then gruppezuoF.pic(0).Image = els4F.imgLargeIcons.Images(ImgIdx)

        zeviraus = gruppezuoF.ShowDialog() : DoEvents(False)
        ' Cancelling unloads the dialog and returns False before anything is written.
        If zeviraus <> DialogResult.OK Then gruppezuoF.Unload() : Exit Function

        ' The time zone chosen in the dialog (32 when none is chosen) goes into the third column of
        ' Device_GpZuordnung and is passed to Insert_Gruppen_Rechte as ZeitzonenNr. This keeps the
        ' assignment and the person rights in step.
        Dim you As Integer = 32
        If gruppezuoF.lvZeitzonen.SelectedItem IsNot Nothing Then you = valI(CStr(gruppezuoF.lvZeitzonen.SelectedItem.Tag))
        gruppezuoF.Unload()
        ' Get_GruppenName20 returns the group name for the log text and stores the group's
        ' MandantNr in MaxGruppe. That value is written as the last column of each new row and
        ' passed to the insert call.
        zruser = Get_GruppenName20(GruppenNr, MaxGruppe, DbError) : If DbError Then GoTo ExitFunction

        ' The entries are parsed again here. An entry that cannot be parsed now sets DbError, so
        ' the rollback below also undoes the rows inserted for earlier entries.
        For zeDevRecNr = 1 To dataCount
            zrSender = fileList(zeDevRecNr - 1)
            zr_send = Split(zrSender, "_", -1, CompareMethod.Text)
            zrSWindowsCount = UBound(zr_send)
            If zrSWindowsCount < 1 Then BeepZ() : DbError = True : Exit For
            zrSenderTyp = zr_send(zrSWindowsCount - 1)
            zeIDev = valI(zr_send(zrSWindowsCount))
            zeLeserDesc = DEVICE1.Get_LeserName20(zeIDev)

            ' The row values, in column order, are GruppenNr, DeviceNr, time zone, now(*), the
            ' user name with single quotes doubled for the SQL literal, and the group's MandantNr.
            zrField = CStr(GruppenNr) + ", " + CStr(zeIDev) + ", " + CStr(you) + ", "
            zrField = zrField + "now(*), '" + Replace(bediener, "'", "''") + "'"
            zrField = zrField + ", " + CStr(MaxGruppe)
            zrQuery = using2S("insert into # values (#)", "quadalin.Device_GpZuordnung", zrField)

            zrShowField = DEVICE1.Get_LeserName20(zeIDev) + " - " + zruser

            If Not DATABASE.SQL_ExecInsertStatement(TBL_GRUPPENZUORDNUNG, "", zrShowField, zrQuery, _
                                      -193, zrInsert, bediener, MaxGruppe, False) Then DbError = True : Exit For

            ' Group rights are written only when the insert call leaves zrInsert False. They are
            ' written with DoCommit False, so they join the same transaction as the assignment
            ' rows.
            If Not zrInsert Then
                zrMndt = MANDANT1.Get_Device_Mandant(zeIDev, DbError) : If DbError Then Exit For
                ' zrCount is reset because Insert_Gruppen_Rechte only adds to its counter; each
                ' device's result is then added to GruppenCnt for the final message.
                zrCount = 0
                If Not Insert_Gruppen_Rechte(GruppenNr, zeIDev, you, zrMndt, False, zrCount) Then DbError = True : Exit For
                incrI(GruppenCnt, zrCount)
            End If
        Next ' zeDevRecNr

        ' Nothing is committed unless every entry succeeded; one failure rolls back all devices of
        ' the drop.
        If DbError Then DATABASE.Rollback() : GoTo ExitFunction

        If Not DATABASE.Commit() Then
            DATABASE.Rollback() : GoTo ExitFunction
        End If

        ' Counts of 0 and 1 have fixed texts, and from 2 on the count is formatted into LG(1082).
        ' Execute_Groupdev uses the same three texts.
        Select Case GruppenCnt
            Case 0 : zruser = LG(1083)
            Case 1 : zruser = LG(1081)
            Case Else : zruser = using1I(LG(1082), GruppenCnt)
        End Select

        MsgBox1(zruser, MsgBoxStyle.Information, "")
        Gruppe_Zuordnung_Aendern = True

ExitFunction:
    End Function

    ''' <summary>
    ''' Opens grantgroupF to grant group rights, optionally for one group number given as text. The
    ''' form exchanges data through Tag properties: its own Tag carries the number of groups and
    ''' lstGroups.Tag the selection. On OK, cmdOk.Tag and cmdEsc.Tag are read back as two counts for
    ''' the summary message. DisconnectQuadalin is called at the end even when the connection could
    ''' not be opened.
    ''' </summary>
    Public Sub Execute_Groupdev(ByVal GroupSelect As String)
        If ShowMandant Then
            If Not MANDANT1.Mandant0_AllOk Then
                ' With client display on, the call is refused unless MANDANT1.Mandant0_AllOk
                ' holds.
                MsgBoxDbg("Invalid call to Execute_Groupdev(): (ShowMandant=True)", MsgBoxStyle.Exclamation, "") : Exit Sub
            End If
        End If

        Dim DbError As Boolean
        Dim zeviraus As DialogResult
        Dim MaxGruppe, NrIDevice As Integer
        Dim zruser, zrWhere As String

        zrWhere = ""
        If GroupSelect <> "" Then
            ' The selection passes through valI and CStr, so only its numeric value reaches the
            ' where clause.
            zrWhere = "where GruppenNr=" + CStr(valI(GroupSelect))
        End If
        MaxGruppe = Get_Count("quadalin.Gruppen", zrWhere, 0, DbError) : If DbError Then Exit Sub

        ' If no group matches, there is nothing to grant: the user is told and the dialog is not
        ' opened.
        If MaxGruppe = 0 Then
            MsgBox1(LG(928), MsgBoxStyle.Information, "") : Exit Sub
        End If

        If DATABASE.ConnectAsQuadalin() Then
            grantgroupF.Tag = CStr(MaxGruppe)
            grantgroupF.lstGroups.Tag = GroupSelect
            grantgroupF.cmdOk.Tag = "Key_Stamms"
            ' cmdEsc.Tag starts at "0", so unless the dialog changes it, the extra paragraph about
            ' the second count is left out of the message.
            grantgroupF.cmdEsc.Tag = "0"
            zeviraus = grantgroupF.ShowDialog() : DoEvents(False)
            If zeviraus = DialogResult.OK Then
                NrIDevice = valI(CStr(grantgroupF.cmdOk.Tag))
                Select Case NrIDevice
                    Case 0 : zruser = LG(1083)
                    Case 1 : zruser = LG(1081)
                    Case Else : zruser = using1I(LG(1082), NrIDevice)
                End Select
                ' A positive second count adds a paragraph: LG(319) for exactly one, LG(320) with
                ' the number otherwise, and LG(321) after either.
                NrIDevice = valI(CStr(grantgroupF.cmdEsc.Tag))
                If NrIDevice > 0 Then
                    zruser += vbCrLf + vbCrLf
                    If NrIDevice = 1 Then
                        zruser += LG(319)
                    Else
                        zruser += using1I(LG(320), NrIDevice)
                    End If
                    zruser = zruser + vbCrLf + LG(321)
                End If
                MsgBox1(zruser, MsgBoxStyle.Information, "")
            End If
            grantgroupF.Unload()
        End If
        DATABASE.DisconnectQuadalin()
    End Sub

    ''' <summary>
    ''' Reserves the next group number as one more than the highest number in Gruppen and in the
    ''' counter table GruppenNrX. It writes that number back to GruppenNrX, so the next call moves
    ''' past it even before the group row exists; for example, maxima 12 and 15 give 16. Returns 0
    ''' on any error. With DoCommit False, the update stays in the caller's transaction.
    ''' </summary>
    Public Function Get_NextFreeGruppenNr(ByVal DoCommit As Boolean) As Integer
        Dim DbError, zrUpdate As Boolean
        Dim zrMaxKartenA, zrMaxKartenX, zrOldKartenNr As Integer

        '*** Db.-Anfrage
        zrMaxKartenA = Get_Result("quadalin.Gruppen", "max(GruppenNr)", "", DbError) : If DbError Then Exit Function

        zrMaxKartenX = Get_Result("quadalin.GruppenNrX", "max(GruppenNr)", "", DbError) : If DbError Then GoTo ExitFunction

        zrOldKartenNr = MaxI(zrMaxKartenA, zrMaxKartenX) + 1
        If Not DATABASE.SQL_ExecUpdateStatement("GruppenNrX", "", "", "update quadalin.GruppenNrX set GruppenNr=" + CStr(zrOldKartenNr), _
                0, zrUpdate, "", -1, DoCommit) Then GoTo ExitFunction
        Get_NextFreeGruppenNr = zrOldKartenNr

ExitFunction:
    End Function

#Region "Get_X - Group"

    ''' <summary>
    ''' GruppenNr arrives as text and is placed unchanged into the where clause, so the caller must
    ''' pass a number.
    ''' </summary>
    Public Function Get_GroupDesc(ByVal GruppenNr As String, ByRef DbError As Boolean) As String
        Dim zrFieldName, zrWhere As String

        zrFieldName = "Beschreibung" : zrWhere = "where GruppenNr=" + GruppenNr
        Get_GroupDesc = Get_Field("quadalin.Gruppen", zrFieldName, zrWhere, DbError, False)
    End Function

    ''' <summary>
    ''' Builds a group's display name: the description followed by a bracket. The bracket holds the
    ''' short name under the label from gruppe, or the group number under LG(903) when there is no
    ''' short name. With an empty description, only the bracket is returned.
    ''' </summary>
    Public Function GruppeName(ByVal GruppenNr As Integer, ByVal GruppeBez As String, ByVal GroupDesc As String) As String
        Dim zr20Name As String

        If GruppeBez = "" Then
            zr20Name = "[" + LG(903) + ": " + CStr(GruppenNr) + "]"
        Else
            zr20Name = "[" + gruppe + ": " + GruppeBez + "]"
        End If

        If GroupDesc = "" Then
            GruppeName = zr20Name
        Else
            GruppeName = GroupDesc + " " + zr20Name
        End If
    End Function

    Public Function GruppenName20(ByVal GruppenNr As Integer, ByVal GruppeBez As String, ByVal GroupDesc As String) As String
        Dim zrGD2 As String

        ' The width given to fmStrL is the smaller of the text length and 20: a 25-character
        ' description gets 20, and a 7-character one gets 7.
        zrGD2 = fmStrL(GroupDesc, MinI(Len(GroupDesc), 20))
        GruppenName20 = GruppeName(GruppenNr, GruppeBez, zrGD2)
    End Function

    ''' <summary>
    ''' Reads description, short name and MandantNr of one group and returns its display name with
    ''' the description limited to 20 characters. MandantNr is written only when the group exists.
    ''' For a missing group, LG(904) with the number is returned and DbError stays False. A failed
    ''' read sets DbError and returns an empty string.
    ''' </summary>
    Public Function Get_GruppenName20(ByVal GruppenNr As Integer, ByRef MandantNr As Integer, ByRef DbError As Boolean) As String
        Dim zrGruppeBezeichnung, zrGroupDesc, zr20Name As String

        DbError = False

        Dim DbFields As String
        Dim FieldCnt, MaxRecs, RecordCnt As Integer
        Dim ReadError As Boolean
        FieldCnt = 3 : MaxRecs = 1
        Dim FieldContents(MaxRecs, FieldCnt) As String

        DbFields = "Beschreibung,GP_C4,MandantNr"
        If Not ReadXRowsXFields("quadalin.Gruppen", DbFields, "where GruppenNr=" + CStr(GruppenNr), "", _
            FieldCnt, MaxRecs, FieldContents, 100, RecordCnt, ReadError, 0, 0) Then DbError = True : Return ""

        If RecordCnt = 0 Then
            FieldContents = Nothing
            zr20Name = LG(904) + ": " + CStr(GruppenNr)
        Else
            zrGroupDesc = FieldContents(1, 1) : zrGruppeBezeichnung = FieldContents(1, 2)
            MandantNr = valI(FieldContents(1, 3))
            FieldContents = Nothing
            zr20Name = GruppenName20(GruppenNr, zrGruppeBezeichnung, zrGroupDesc)
        End If

        Get_GruppenName20 = zr20Name
    End Function

    ''' <summary>
    ''' Counts how many person rights deleting the group would take away. It takes the rows of the
    ''' group's assignments and subtracts the rows for the same persons and devices that another
    ''' group also covers; for example, 10 rows of which other groups repeat 4 give 6. Delete_Gruppe
    ''' uses the result in its confirmation text. Returns 0 on error.
    ''' </summary>
    Private Function Get_Gruppe_RechteCount(ByVal GruppenNr As Integer, ByRef DbError As Boolean) As Integer
        Dim zrDateiname, zrDeviceDatei As String

        ' BEREICHGRUPPEN chooses between the area views and the plain views. The same choice
        ' recurs throughout the module, and the person view and device view chosen must match.
        If BEREICHGRUPPEN Then
            zrDateiname = "quadalin.VStamms_BE_GpZuordnung"
            zrDeviceDatei = "quadalin.VDevice_BE_GpZuordnung"
        Else
            zrDateiname = "quadalin.VStamms_GpZuordnung"
            zrDeviceDatei = "quadalin.VDevice_GpZuordnung"
        End If

        Dim zrFieldname, zrWhere, zruser, zt1 As String
        Dim AllStammGr, OtherStammGr As Integer

        zrFieldname = "count(StammNr)" : zrWhere = "where GruppenNr=" + CStr(GruppenNr)
        AllStammGr = Get_Result(zrDateiname, zrFieldname, zrWhere, DbError) : If DbError Then Exit Function

        zruser = using2S("select DeviceNr from # #", zrDeviceDatei, zrWhere)
        zt1 = using2S("select StammNr from # #", zrDateiname, zrWhere)

        ' The second count keeps only rows of other groups whose device and person both also occur
        ' in this group's assignments.
        zrWhere = "where GruppenNr <> " + CStr(GruppenNr)
        zrWhere += " and DeviceNr in (" + zruser + ") and StammNr in (" + zt1 + ")"

        OtherStammGr = Get_Result(zrDateiname, zrFieldname, zrWhere, DbError) : If DbError Then Exit Function

        Get_Gruppe_RechteCount = AllStammGr - OtherStammGr
    End Function

#End Region

#Region "Insert/Update/Delete - Group - Rechte"

    ''' <summary>
    ''' Writes rights with ZeitzonenNr on xxDeviceNr, or on the devices under that area device when
    ''' BEREICHGRUPPEN is on. Only persons of the group who do not reach that device through another
    ''' group get a right. Persons covered by a second group are skipped, so their existing right
    ''' stays as it is. The counters are only added to.
    ''' </summary>
    Public Function Update_Gruppen_Rechte(ByVal GruppenNr As Integer, ByVal xxDeviceNr As Integer, ByVal ZeitzonenNr As Integer, _
                ByVal DeviceMndt As Integer, ByVal DoCommit As Boolean, ByRef zrInsertCnt As Integer, ByRef zrUpdateCnt As Integer) As Boolean
        Dim zrNewStamm, zrInsert, DbError, ReadError, zrUpdate As Boolean
        Dim zrRecordCnt, zr_StammNr, zr_StammPos, zr_Device As Integer

        ' The total person count sizes the result array. Unlike Insert_Gruppen_Rechte, the read is
        ' done once at this size.
        Dim zr_MaxRecs As Integer = Get_Count("quadalin.Stamms", "", 1, DbError) : If DbError Then Exit Function
        Dim StammCnt(,) As String
        Dim zrFieldCnt As Integer

        Dim zrField, zrSelect, zrWhere, zrDateiname As String
        If BEREICHGRUPPEN Then
            zrDateiname = "quadalin.VStamms_BE_GpZuordnung"
            zrWhere = using2I("where AreaDeviceNr=# and GruppenNr <> #", xxDeviceNr, GruppenNr)
            zrSelect = using2S("select StammNr from # #", zrDateiname, zrWhere)
            zrWhere = using2I("where AreaDeviceNr=# and GruppenNr=#", xxDeviceNr, GruppenNr)
        Else
            zrDateiname = "quadalin.VStamms_GpZuordnung"
            zrWhere = using2I("where DeviceNr=# and GruppenNr <> #", xxDeviceNr, GruppenNr)
            zrSelect = using2S("select StammNr from # #", zrDateiname, zrWhere)
            zrWhere = using2I("where DeviceNr=# and GruppenNr=#", xxDeviceNr, GruppenNr)
        End If

        zrField = "distinct StammNr,DeviceNr"
        ' The resulting filter takes the group's persons on device 8, for example, and removes
        ' those listed for device 8 under any other group.
        zrWhere = using2S("# and not StammNr in (#)", zrWhere, zrSelect)

        zrFieldCnt = 2
        ReDim StammCnt(zr_MaxRecs, zrFieldCnt)
        If Not ReadXRowsXFields(zrDateiname, zrField, zrWhere, "", _
            zrFieldCnt, zr_MaxRecs, StammCnt, 100, zrRecordCnt, ReadError, 0, 0) Then DbError = True : GoTo ExitFunction
        ' Both flags stay True for every row; NewStamm goes into the position where
        ' CheckAndInsertGroupRights passes zrUpdate.
        Dim ZuoRechte As Boolean = True, NewStamm As Boolean = True

        For zr_StammPos = 1 To zrRecordCnt
            zr_StammNr = valI(StammCnt(zr_StammPos, 1))

            zr_Device = valI(StammCnt(zr_StammPos, 2))
            zrNewStamm = STAMM1.Check_Stamm_Gueltig(zr_StammNr, DbError) : If DbError Then Exit For

            If Not STAMM1.Insert_Device_Rechte(zr_StammNr, zr_Device, ZeitzonenNr, bediener, DeviceMndt, ZuoRechte, _
                  NewStamm, zrNewStamm, False, zrInsert, zrUpdate) Then DbError = True : Exit For
            If zrInsert Then incrI(zrInsertCnt, 1)
            If zrUpdate Then incrI(zrUpdateCnt, 1)

        Next ' zr_StammPos

' Same commit handling as in CheckAndInsertGroupRights: with DoCommit False, the caller commits or
' rolls back.
ExitFunction:
        StammCnt = Nothing
        If DbError Then
            If DoCommit Then DATABASE.Rollback()
        ElseIf DoCommit Then
            If Not DATABASE.Commit() Then
                DATABASE.Rollback()
            Else
                Update_Gruppen_Rechte = True
            End If
        Else
            Update_Gruppen_Rechte = True
        End If
    End Function
#End Region

#Region "Insert/Update/Delete - Group - Stamm - Zuordnung"

    ''' <summary>
    ''' Links a person to a group in Gruppen_Zuordnung. The row takes the group's MandantNr from
    ''' Get_GruppenName20, and the log line combines the card name and the group name. A failed name
    ''' lookup returns False before anything is written.
    ''' </summary>
    Public Function Insert_Gruppen_Zuordnung(ByVal StammNr As Integer, ByVal GruppenNr As Integer, _
                              ByVal uid As String, ByVal DoCommit As Boolean) As Boolean
        Dim DbError, zrInsert As Boolean

        Dim zrMaxMandant As Integer
        Dim zrWhere As String = STAMM1.Get_KartenName20(StammNr) + " - " + Get_GruppenName20(GruppenNr, zrMaxMandant, DbError) : If DbError Then Exit Function

        Dim zrSaveField, zrQuery As String

        zrSaveField = CStr(StammNr) + ", " + CStr(GruppenNr) + ", "
        ' Single quotes in the user name are doubled so the value stays one SQL string literal.
        zrSaveField = zrSaveField + "now(*), '" + Replace(uid, "'", "''") + "'"
        zrSaveField = zrSaveField + ", " + CStr(zrMaxMandant)

        zrQuery = using2S("insert into # values (#)", "quadalin.Gruppen_Zuordnung", zrSaveField)
        If Not DATABASE.SQL_ExecInsertStatement(TBL_GRUPPENZUORDNUNG, "", zrWhere, zrQuery, _
                  -193, zrInsert, uid, zrMaxMandant, DoCommit) Then Exit Function

        Insert_Gruppen_Zuordnung = True
    End Function

#End Region

#Region "Delete - Group"

    ''' <summary>
    ''' Returns True when the person has no group assignment on the device, that is, when the list
    ''' of group numbers comes back empty. MS SQL and Firebird collect the numbers through
    ''' Get_FieldList; other databases use the list() aggregate in one query. On error, DbError is
    ''' set and the result is False.
    ''' </summary>
    Public Function GroupDeviceDeleteOk(ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByRef DbError As Boolean) As Boolean
        Dim zrDateiname As String
        If BEREICHGRUPPEN Then
            zrDateiname = "quadalin.VStamms_BE_GpZuordnung"
        Else
            zrDateiname = "quadalin.VStamms_GpZuordnung"
        End If

        Dim zr_Group, zrWhere As String
        zrWhere = "where StammNr=" + CStr(StammNr) + " and DeviceNr=" + CStr(DeviceNr)
        If USE_MSSQL Or USE_FBSQL Then
            zr_Group = Get_FieldList(zrDateiname, "distinct GruppenNr", zrWhere, DbError, False)
        Else
            zr_Group = Get_Field(zrDateiname, "list(distinct GruppenNr)", zrWhere, DbError, False)
        End If

        If DbError Then Exit Function
        GroupDeviceDeleteOk = zr_Group = ""
    End Function

    Public Function Delete_Device_GpZuordnung(ByVal DeviceNr As Integer, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim zrDelete As Boolean

        Dim zrDateiname As String = "quadalin.Device_GpZuordnung"
        Dim zrWhere As String = "where DeviceNr=" + CStr(DeviceNr)
        ' MandantNr 0 removes the device's links for all clients; any other value limits the
        ' delete to that client's rows.
        If MandantNr <> 0 Then
            zrWhere += " and MandantNr=" + CStr(MandantNr)
        End If
        Dim zrSaveField As String = using2S("DELETE FROM # #", zrDateiname, zrWhere)
        Dim zrShowfield As String = DEVICE1.Get_LeserName20(DeviceNr)

        If Not DATABASE.SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", zrShowfield, zrSaveField, 100, zrDelete, uid, MandantNr, DoCommit) Then Exit Function
        Delete_Device_GpZuordnung = True
    End Function

#End Region

#Region "Delete - Groupzuordnung"

    ''' <summary>
    ''' Removes one person-group link. The group's MandantNr from Get_GruppenName20 is passed to the
    ''' delete call, with the card name and group name as log text.
    ''' </summary>
    Public Function Delete_Gruppen_Zuordnung(ByVal StammNr As Integer, ByVal GruppenNr As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim DbError, zrDelete As Boolean

        Dim zrMaxMandant As Integer
        Dim zrShowField As String = STAMM1.Get_KartenName20(StammNr) + " - " + Get_GruppenName20(GruppenNr, zrMaxMandant, DbError) : If DbError Then Exit Function

        Dim zrSaveField, zrWhere As String
        zrWhere = "where StammNr=" + CStr(StammNr) + " and GruppenNr=" + CStr(GruppenNr)
        zrSaveField = using2S("delete from # #", "quadalin.Gruppen_Zuordnung", zrWhere)

        If Not DATABASE.SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", zrShowField, zrSaveField, _
                  100, zrDelete, bediener, zrMaxMandant, DoCommit) Then Exit Function
        Delete_Gruppen_Zuordnung = True
    End Function

#End Region

#Region "Insert/Update/Delete - Group - Rechte"

#Region "Insert - Group - Rechte"

    ''' <summary>
    ''' Writes rights with ZeitzonenNr for every person of the group on every device linked to it.
    ''' With BEREICHGRUPPEN, only the devices under area device xxDeviceNr count; otherwise all
    ''' devices of the group count and xxDeviceNr is not used. Only inserted rows raise zrInsertCnt.
    ''' Gruppe_Zuordnung_Aendern calls this once per dropped device with DoCommit False.
    ''' </summary>
    Public Function Insert_Gruppen_Rechte(ByVal GruppenNr As Integer, ByVal xxDeviceNr As Integer, ByVal ZeitzonenNr As Integer, _
                             ByVal DeviceMndt As Integer, ByVal DoCommit As Boolean, ByRef zrInsertCnt As Integer) As Boolean
        Dim zrNewStamm, zrUpdate, zr1, DbError, zrMore, zrInserted, zrUpdated As Boolean
        Dim StammNr, zr_Device As Integer, zrRecordCnt, StammPos As Integer

        Dim zr_MaxRecs As Integer = Get_Count("quadalin.Stamms", "", 1, DbError) : If DbError Then Exit Function

        Dim StammCnt(,) As String, zr_Field, zr_Where, zr_Datei As String
        Dim zr_FieldCnt As Integer
        '*****************************************************************
        '*** Device-Zuordnung nur ausführen, wenn Stamm-Zuordnung schon existiert
        '*****************************************************************
        If BEREICHGRUPPEN Then
            zr_Datei = "quadalin.VStamms_BE_GpZuordnung"
            zr_Where = using2I("where AreaDeviceNr=# and GruppenNr=#", xxDeviceNr, GruppenNr)
        Else
            zr_Datei = "quadalin.VStamms_GpZuordnung"
            zr_Where = "where GruppenNr=" + CStr(GruppenNr)
        End If

        zr_Field = "distinct StammNr,DeviceNr"
        zr_FieldCnt = 2

' When ReadXRowsXFields sets zrMore, the array grows by 100 rows and the read starts again. For
' example, with 50 persons and 120 matching person/device pairs, the reads use 50 and then 150
' rows, and the second succeeds.
Make_Stamms:
        ReDim StammCnt(zr_MaxRecs, zr_FieldCnt)
        If Not ReadXRowsXFields(zr_Datei, zr_Field, zr_Where, "", zr_FieldCnt, zr_MaxRecs, StammCnt, 100, zrRecordCnt, zrMore, 0, 0) Then DbError = True : GoTo ExitFunction
        If zrMore Then incrI(zr_MaxRecs, 100) : GoTo Make_Stamms

        For StammPos = 1 To zrRecordCnt
            StammNr = valI(StammCnt(StammPos, 1))
            zr_Device = valI(StammCnt(StammPos, 2))

            ' When HANDHELD1.Check_MaxTransponder returns False, the loop stops without setting
            ' DbError. Rights already written stay, and the function ends through the success
            ' path.
            If Not HANDHELD1.Check_MaxTransponder(zr_Device, StammNr, zr1) Then Exit For

            zrNewStamm = STAMM1.Check_Stamm_Gueltig(StammNr, DbError) : If DbError Then Exit For

            zrUpdate = False
            ' The row's own DeviceNr is used, not xxDeviceNr. The True argument and the zrUpdate
            ' reset before each row match the settings CheckAndInsertGroupRights uses.
            If Not STAMM1.Insert_Device_Rechte(StammNr, zr_Device, _
                ZeitzonenNr, bediener, DeviceMndt, _
                True, zrUpdate, zrNewStamm, False, _
                zrInserted, zrUpdated) Then DbError = True : Exit For

            If zrInserted Then
                incrI(zrInsertCnt, 1)
            End If
        Next ' StammPos

ExitFunction:
        StammCnt = Nothing
        If DbError Then
            If DoCommit Then DATABASE.Rollback()
        ElseIf DoCommit Then
            If Not DATABASE.Commit() Then
                DATABASE.Rollback()
            Else
                Insert_Gruppen_Rechte = True
            End If
        Else
            Insert_Gruppen_Rechte = True
        End If
    End Function

#End Region

#Region "Delete - Group - Rechte"

    ''' <summary>
    ''' Counterpart of Update_Gruppen_Rechte for removal. It deletes the rights of every person of
    ''' the group on the device, or on the devices under the area device, unless another group gives
    ''' that person the same device. The supplied MandantNr is passed to each delete, and only
    ''' actual deletions are added to zrDeleteCnt.
    ''' </summary>
    Public Function Delete_Gruppen_Rechte(ByVal GruppenNr As Integer, ByVal xxDeviceNr As Integer, ByVal MandantNr As Integer, _
             ByVal DoCommit As Boolean, ByRef zrDeleteCnt As Integer) As Boolean
        Dim DbError, zrMore, zrDeleteNewStamm, zrDelete, zrDeleteUpdateFlag, zrDeleted As Boolean
        Dim StammNr, zr_Device, StammPos As Integer

        Dim zrMaxRecs As Integer = Get_Count("quadalin.Stamms", "", 1, DbError) : If DbError Then Exit Function

        Dim StammCnt(,) As String, zr_Field, zr_Where, zr_Datei As String, zrFieldCnt, zrRecordCnt As Integer

        If BEREICHGRUPPEN Then
            zr_Datei = "quadalin.VStamms_BE_GpZuordnung"
            zr_Where = using2I("where AreaDeviceNr=# and GruppenNr <> #", xxDeviceNr, GruppenNr)
            zr_Field = using2S("select StammNr from # #", zr_Datei, zr_Where)
            zr_Where = using2I("where AreaDeviceNr=# and GruppenNr=#", xxDeviceNr, GruppenNr)
        Else
            zr_Datei = "quadalin.VStamms_GpZuordnung"
            zr_Where = using2I("where DeviceNr=# and GruppenNr <> #", xxDeviceNr, GruppenNr)
            zr_Field = using2S("select StammNr from # #", zr_Datei, zr_Where)
            zr_Where = using2I("where DeviceNr=# and GruppenNr=#", xxDeviceNr, GruppenNr)
        End If

        ' The subselect text in zr_Field must be used in the where clause here, before zr_Field is
        ' reused for the column list.
        zr_Where = using2S("# and not StammNr in (#)", zr_Where, zr_Field)
        zr_Field = "distinct StammNr,DeviceNr"
        zrFieldCnt = 2

Make_Stamms:
        ReDim StammCnt(zrMaxRecs, zrFieldCnt)
        If Not ReadXRowsXFields(zr_Datei, zr_Field, zr_Where, "", zrFieldCnt, zrMaxRecs, StammCnt, 100, zrRecordCnt, zrMore, 0, 0) Then DbError = True : GoTo ExitFunction
        ' Same growth loop as in Insert_Gruppen_Rechte: 100 more rows and a fresh read while
        ' zrMore is set.
        If zrMore Then incrI(zrMaxRecs, 100) : GoTo Make_Stamms
        zrDeleteUpdateFlag = True : zrDelete = False

        For StammPos = 1 To zrRecordCnt
            StammNr = valI(StammCnt(StammPos, 1))
            zr_Device = valI(StammCnt(StammPos, 2))
            zrDeleteNewStamm = STAMM1.Check_Stamm_Gueltig(StammNr, DbError) : If DbError Then Exit For

            If Not STAMM1.Delete_Device_Rechte(StammNr, zr_Device, _
                        bediener, MandantNr, zrDeleteUpdateFlag, _
                        zrDeleteNewStamm, zrDelete, False, zrDeleted) Then DbError = True : Exit For
            If zrDeleted Then
                incrI(zrDeleteCnt, 1)
            End If
        Next ' StammPos

ExitFunction:
        StammCnt = Nothing
        If DbError Then
            If DoCommit Then DATABASE.Rollback()
        ElseIf DoCommit Then
            If Not DATABASE.Commit() Then
                DATABASE.Rollback()
            Else
                Delete_Gruppen_Rechte = True
            End If
        Else
            Delete_Gruppen_Rechte = True
        End If
    End Function

#End Region

#End Region

#Region "Handling - Group"

#Region "Gruppen-List... lesen / anzeigen"

    ''' <summary>
    ''' Fills lv1 with a short list of all groups: description, short name and, with client display,
    ''' MandantNr. Column headers are built on the shared template els4F.lvCol and then copied to
    ''' lv1. The groups are counted first so the array can be sized exactly. With no groups, the
    ''' list stays empty and True is returned.
    ''' </summary>
    Public Function Get_GruppenShort_lv1(ByVal lv1 As ctrl_lv) As Boolean
        Dim zr_Feldname, zr_Where, zr_OrderStr, zr_Datei As String
        Dim DbError, ReadError, zr_dbOK As Boolean
        Dim zr_Cnt, pos, zr_Fields, zr_Max As Integer
        Dim zr_ItemObject As ListViewItem
        Dim zr_Tag As String

        Get_GruppenShort_lv1 = False
        ' The longest short name widens the second column: each character adds 105, and the width
        ' never falls below 1200; for example, 15 characters give 1575.
        zr_Cnt = Get_GruppeBezLen(DbError) : If DbError = True Then Exit Function

        With els4F.lvCol
            .Clear(True)
            .Width = lv1.Width
            .ColumnHeaders.Add(LG(907), CPixelsX(2100))
            .SetColumnTag("desc")
            .ColumnHeaders.Add(gruppe, CPixelsX(MaxI(1200, zr_Cnt * 105)))
            .SetColumnTag("grup")
            If ShowMandant Then
                .ColumnHeaders.Add(LG(291), CPixelsX(705), HorizontalAlignment.Center)
                .SetColumnTag("mndt")
            End If
            .FitColumnWidth1(1, 2100)
        End With
        TVLV_FCT.CopyColumnHeaders(els4F.lvCol, lv1)

        '******************************************************************
        '*** Ermitteln der MaxRecs aller eingestellten Gruppen **************
        '******************************************************************

        zr_Datei = "quadalin.Gruppen"
        zr_Feldname = "count(*)"
        zr_Where = "" : zr_OrderStr = ""

        zr_Fields = 1 : zr_Max = 1

        Dim zr_Found(,) As String

        ReDim zr_Found(zr_Max, zr_Fields)

        CheckMandant = True
        zr_dbOK = ReadXRowsXFields(zr_Datei, zr_Feldname, zr_Where, zr_OrderStr, _
            zr_Fields, zr_Max, zr_Found, 100, zr_Cnt, ReadError, 0, 0)
        If Not zr_dbOK Then GoTo OnError

        ' The count comes back as text in row 1, column 1 and becomes the row capacity of the
        ' second read.
        zr_Max = valI(zr_Found(1, 1))
        If zr_Max = 0 Then
            zr_Found = Nothing : Get_GruppenShort_lv1 = True : Exit Function
        End If
        '******************************************************************
        '*** Ende der Ermittlung der MaxRecs aller eingestellten Gruppen **
        '******************************************************************

        zr_Feldname = "Beschreibung,GruppenNr,GP_C4,MandantNr"
        zr_Where = "" : zr_OrderStr = "order by MandantNr,Beschreibung,GP_C4,GruppenNr"

        zr_Fields = 4

        ReDim zr_Found(zr_Max, zr_Fields)

        CheckMandant = True
        zr_dbOK = ReadXRowsXFields(zr_Datei, zr_Feldname, zr_Where, zr_OrderStr, _
            zr_Fields, zr_Max, zr_Found, 100, zr_Cnt, ReadError, 0, 0)
        If Not zr_dbOK Then GoTo OnError

        For pos = 1 To zr_Cnt

            ' The item key is "tvlv-gruppe_" followed by the group number; icon index 18 is the
            ' one used for groups throughout this module.
            zr_Tag = "tvlv-gruppe_" + zr_Found(pos, 2)
            zr_ItemObject = lv1.ListItems.Add(zr_Tag, zr_Found(pos, 1), 18)
            zr_ItemObject.SubItems.Add(zr_Found(pos, 3))
            If ShowMandant Then
                zr_ItemObject.SubItems.Add(zr_Found(pos, 4))
            End If

        Next ' pos

        zr_Found = Nothing
        zr_ItemObject = Nothing
        ' In list view, the first column is sized from the control width. A width of 600 gives
        ' min(max(140, 300) - 40, 240) = 240, and a width of 200 gives min(140 - 40, 240) = 100.
        If lv1.View = View.List Then
            lv1.Columns(0).Width = MinI(MaxI(140, lv1.Width \ 2) - 40, 240)
        End If
        Get_GruppenShort_lv1 = True
        Exit Function

OnError:
        zr_Found = Nothing
    End Function

    ''' <summary>
    ''' Returns the greatest length of a short name GP_C4, leaving out rows where it is null. The
    ''' length function depends on the database: len for MS SQL, strlen for Firebird and length
    ''' otherwise.
    ''' </summary>
    Public Function Get_GruppeBezLen(ByRef DbError As Boolean) As Integer
        If USE_MSSQL Then
            Get_GruppeBezLen = Get_Result("quadalin.Gruppen", "max(len(GP_C4))", "where GP_C4 is not null", DbError)
        ElseIf USE_FBSQL Then
            Get_GruppeBezLen = Get_Result("quadalin.Gruppen", "max(strlen(GP_C4))", "where GP_C4 is not null", DbError)
        Else
            Get_GruppeBezLen = Get_Result("quadalin.Gruppen", "max(length(GP_C4))", "where GP_C4 is not null", DbError)
        End If
    End Function

    ''' <summary>
    ''' Adds one group to both lists, or updates their existing rows after an edit, and then selects
    ''' only that group in both. Returns False when the group is not found exactly once or when a
    ''' count query fails.
    ''' </summary>
    Public Function InsertOrRefresh_Gruppe_lv12(ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, ByVal GruppenNr As Integer) As Boolean
        Dim DbError, ReadError, zr_dbOK As Boolean
        Dim xlv1NodeObject As ListViewItem = Nothing
        Dim xlv2ItemObject As ListViewItem = Nothing
        Dim zrTmp, dateiname, dummyStr, fields, whereStr, orderstr As String
        Dim count1, e, k, RecordCnt As Integer

        dateiname = "quadalin.VGruppen"
        fields = "GruppenNr,Beschreibung,GP_C4,LetzteAenderung_am,LetzteAenderung_von,MandantNr,Mandant_Beschreibung"
        whereStr = "where GruppenNr=" + CStr(GruppenNr)
        orderstr = ""

        k = 1 : e = 7

        Dim zr_Found(k, e) As String

        zr_dbOK = ReadXRowsXFields(dateiname, fields, whereStr, orderstr, _
            e, k, zr_Found, 100, RecordCnt, ReadError, 0, 0)
        If Not zr_dbOK Or RecordCnt <> 1 Then
            zr_Found = Nothing : Exit Function
        End If

        ' The lv2 key is "G-" plus str0S of the number at width 4, and lv1 uses the key
        ' tvlvGruppeKey derives from it. Delete_Gruppe later reads the number back with Mid(key,
        ' 3).
        zrTmp = "G-" + str0S(zr_Found(1, 1), 4)
        dummyStr = TVLV_FCT.tvlvGruppeKey(zrTmp)

        ' Existing items get their description refreshed through lv12_SetColumnText, which takes
        ' both lists and both items. New items are created with icon 18 and filled by the calls
        ' further down.
        If lv1.ItemExists(dummyStr) Then
            xlv1NodeObject = lv1.ListItems.Item(dummyStr)
            TVLV_FCT.lv12_SetColumnText("desc", zr_Found(1, 2), lv1, lv2, xlv1NodeObject, xlv2ItemObject)
        Else
            xlv1NodeObject = lv1.ListItems.Add(dummyStr, zr_Found(1, 2), 18)
        End If

        If lv2.ItemExists(zrTmp) Then
            xlv2ItemObject = lv2.ListItems.Item(zrTmp)
            TVLV_FCT.lv12_SetColumnText("desc", zr_Found(1, 2), lv1, lv2, xlv1NodeObject, xlv2ItemObject)
        Else
            xlv2ItemObject = lv2.ListItems.Add(zrTmp, zr_Found(1, 2), 18)
        End If

        TVLV_FCT.lv12_SetColumnText("g_id", zr_Found(1, 1), lv1, lv2, xlv1NodeObject, xlv2ItemObject)
        TVLV_FCT.lv12_SetColumnText("grup", zr_Found(1, 3), lv1, lv2, xlv1NodeObject, xlv2ItemObject)

        Dim DeviceDatei As String
        '*** Max Device pro Gruppe ***
        If BEREICHGRUPPEN Then
            DeviceDatei = "quadalin.VDevice_BE_GpZuordnung"
        Else
            DeviceDatei = "quadalin.Device_GpZuordnung"
        End If

        ' Without area groups, the device count reads Device_GpZuordnung directly; with them, it
        ' reads the area view. Get_Gruppen_lv2 makes the same choice, so both lists show matching
        ' numbers.
        count1 = Get_Result(DeviceDatei, "count(DeviceNr)", "where GruppenNr=" + zr_Found(1, 1), DbError)
        If DbError Then zr_Found = Nothing : Exit Function
        TVLV_FCT.lv12_SetColumnText("grte", CStr(count1), lv1, lv2, xlv1NodeObject, xlv2ItemObject)

        '*** Max Stamm pro Gruppe ***
        count1 = Get_Result("quadalin.VGruppen_Zuordnung", "count(StammNr)", "where GruppenNr=" + zr_Found(1, 1), DbError)
        If DbError Then zr_Found = Nothing : Exit Function
        TVLV_FCT.lv12_SetColumnText("prsn", CStr(count1), lv1, lv2, xlv1NodeObject, xlv2ItemObject)

        If ShowMandant Then
            TVLV_FCT.lv12_SetColumnText("mndt", Format2(zr_Found(1, 6), zr_Found(1, 7)), lv1, lv2, xlv1NodeObject, xlv2ItemObject)
        End If

        ' The change date passes through DATABASE.DateTimeDbToSort before display, just as in
        ' Get_Gruppen_lv2.
        TVLV_FCT.lv12_SetColumnText("g_am", DATABASE.DateTimeDbToSort(zr_Found(1, 4)), lv1, lv2, xlv1NodeObject, xlv2ItemObject)
        TVLV_FCT.lv12_SetColumnText("gvon", zr_Found(1, 5), lv1, lv2, xlv1NodeObject, xlv2ItemObject)

        lv1.UnSelectAll()
        xSetFocused(xlv1NodeObject, True)

        lv2.UnSelectAll()
        xSetFocused(xlv2ItemObject, True)

        els4F.lv2_RefreshTitle()
        zr_Found = Nothing

        InsertOrRefresh_Gruppe_lv12 = True
    End Function

    ''' <summary>
    ''' Fills lv2 with the full group table: number, short name, device and person counts, client,
    ''' change date and user. Each row costs two extra count queries. Handle_Refresh_lv2 is called
    ''' in three stages: before filling, after each item is added, and at the end when no item
    ''' matched xGruppenNr. A matching group is scrolled into view and selected.
    ''' </summary>
    Public Function Get_Gruppen_lv2(ByVal xGruppenNr As Integer, ByVal lv2 As ctrl_lv, _
                        ByVal IsRefresh As Boolean) As Boolean
        Dim zr_dbOK, LeserFound, ReadError As Boolean
        Dim zr_ItemObject As ListViewItem = Nothing
        Dim zr_SelItem As ListViewItem = Nothing
        Dim zr_Gruppe, zr_Feldname, zr_Where, dateiname, orderstr As String
        Dim rpos, count1, Max_Gruppen, GruppeBezLen, FieldCnt, MaxRecs, TagIdx As Integer
        Dim DbError As Boolean
        Dim nrfield_beg(10) As Integer

        Dim zr_Saved(,) As String

        Handle_Refresh_lv2(1, lv2, zr_ItemObject, IsRefresh)
        els4F.lv2_ClearTitle(True)

        lv2.Tag = "Key_Gruppen"
        els4F.lblTitle.Text = LG(906)
        Last_EditTitle = els4F.lblTitle.Text
        Last_Edit = LG(902)
        els4F.sb2.Items(0).Text = Last_Edit
        els4F.HelpContextID = 4270

        GruppeBezLen = Get_GruppeBezLen(DbError)
        If DbError Then GoTo OnError

        '* Titelzeile füllen
        With els4F.lvCol
            .Clear(True)
            .Width = lv2.Width
            .ColumnHeaders.Add(LG(907), CPixelsX(2100))
            .SetColumnTag("desc")
            .ColumnHeaders.Add(LG(903), CPixelsX(800), HorizontalAlignment.Center)
            .SetColumnTag("g_id")
            .ColumnHeaders.Add(gruppe, CPixelsX(MaxI(1200, GruppeBezLen * 105)), HorizontalAlignment.Left)
            .SetColumnTag("grup")
            .ColumnHeaders.Add(LG(67), CPixelsX(885), HorizontalAlignment.Center)
            .SetColumnTag("grte")
            .ColumnHeaders.Add(LG(64), CPixelsX(990), HorizontalAlignment.Center)
            .SetColumnTag("prsn")
            If ShowMandant Then
                .ColumnHeaders.Add(LG(211), CPixelsX(1890))
                .SetColumnTag("mndt")
            End If
            .ColumnHeaders.Add(LG(150), CPixelsX(1545))
            .SetColumnTag("g_am")
            .ColumnHeaders.Add(LG(151), CPixelsX(1685))
            .SetColumnTag("gvon")
            .FitColumnWidth1(1, 2100)
        End With
        TVLV_FCT.CopyColumnHeaders(els4F.lvCol, lv2)

        '*** Max Gruppe ***
        '******************
        zr_Feldname = "count(*)"
        zr_Where = "" : orderstr = "" : dateiname = "quadalin.VGruppen"
        FieldCnt = 1 : MaxRecs = 1
        ReDim zr_Saved(MaxRecs, FieldCnt)

        CheckMandant = True
        zr_dbOK = ReadXRowsXFields(dateiname, zr_Feldname, zr_Where, orderstr, _
            FieldCnt, MaxRecs, zr_Saved, 100, Max_Gruppen, ReadError, 0, 0)
        If Not zr_dbOK Then GoTo OnError

        MaxRecs = valI(zr_Saved(1, 1))
        ' With no groups, the function returns True with an empty list by jumping to the shared
        ' exit, which only releases the array.
        If MaxRecs = 0 Then
            zr_Saved = Nothing : Get_Gruppen_lv2 = True : GoTo OnError
        End If

        '*** Query **********************
        zr_Feldname = "GruppenNr,Beschreibung,GP_C4,LetzteAenderung_am,LetzteAenderung_von,MandantNr,Mandant_Beschreibung"
        zr_Where = "" : orderstr = "order by MandantNr,Beschreibung,GP_C4,GruppenNr"
        FieldCnt = 7 : ReDim zr_Saved(MaxRecs, FieldCnt)

        CheckMandant = True
        zr_dbOK = ReadXRowsXFields(dateiname, zr_Feldname, zr_Where, orderstr, _
            FieldCnt, MaxRecs, zr_Saved, 100, Max_Gruppen, ReadError, 0, 0)
        If Not zr_dbOK Then GoTo OnError

        For rpos = 1 To Max_Gruppen
            zr_Gruppe = "G-" + str0S(zr_Saved(rpos, 1), 4)
            zr_ItemObject = lv2.ListItems.Add(zr_Gruppe, zr_Saved(rpos, 2), 18)
            Handle_Refresh_lv2(2, lv2, zr_ItemObject, IsRefresh)

            ' Column positions are looked up once on the first row and cached in nrfield_beg. An
            ' entry stays 0 when its column is missing, so that sub-item is skipped on every row
            ' and the remaining sub-items stay in header order.
            If rpos = 1 AndAlso lv2.GetColumnTagIndex("g_id", TagIdx) Then nrfield_beg(1) = TagIdx
            If nrfield_beg(1) > 0 Then zr_ItemObject.SubItems.Add(zr_Saved(rpos, 1))

            If rpos = 1 AndAlso lv2.GetColumnTagIndex("grup", TagIdx) Then nrfield_beg(2) = TagIdx
            If nrfield_beg(2) > 0 Then zr_ItemObject.SubItems.Add(zr_Saved(rpos, 3))

            Dim DeviceDatei As String
            '*** Max Device pro Gruppe ***
            If BEREICHGRUPPEN Then
                DeviceDatei = "quadalin.VDevice_BE_GpZuordnung"
            Else
                DeviceDatei = "quadalin.Device_GpZuordnung"
            End If

            count1 = Get_Result(DeviceDatei, "count(DeviceNr)", "where GruppenNr=" + zr_Saved(rpos, 1), DbError)
            If DbError Then GoTo OnError
            If rpos = 1 AndAlso lv2.GetColumnTagIndex("grte", TagIdx) Then nrfield_beg(3) = TagIdx
            If nrfield_beg(3) > 0 Then zr_ItemObject.SubItems.Add(CStr(count1))

            '*** Max Stamm pro Gruppe ***
            count1 = Get_Result("quadalin.VGruppen_Zuordnung", "count(StammNr)", "where GruppenNr=" + zr_Saved(rpos, 1), DbError)
            If DbError Then GoTo OnError
            If rpos = 1 AndAlso lv2.GetColumnTagIndex("prsn", TagIdx) Then nrfield_beg(4) = TagIdx
            If nrfield_beg(4) > 0 Then zr_ItemObject.SubItems.Add(CStr(count1))

            If ShowMandant Then
                If rpos = 1 AndAlso lv2.GetColumnTagIndex("mndt", TagIdx) Then nrfield_beg(5) = TagIdx
                If nrfield_beg(5) > 0 Then zr_ItemObject.SubItems.Add(Format2(zr_Saved(rpos, 6), zr_Saved(rpos, 7)))
            End If

            If rpos = 1 AndAlso lv2.GetColumnTagIndex("g_am", TagIdx) Then nrfield_beg(6) = TagIdx
            If nrfield_beg(6) > 0 Then zr_ItemObject.SubItems.Add(DATABASE.DateTimeDbToSort(zr_Saved(rpos, 4)))

            If rpos = 1 AndAlso lv2.GetColumnTagIndex("gvon", TagIdx) Then nrfield_beg(7) = TagIdx
            If nrfield_beg(7) > 0 Then zr_ItemObject.SubItems.Add(zr_Saved(rpos, 5))

            ' Only the first match is kept. Passing -1 matches no group, as happens after a failed
            ' commit in Delete_Gruppen_lv.
            If Not LeserFound AndAlso CStr(xGruppenNr) = zr_Saved(rpos, 1) Then
                zr_SelItem = zr_ItemObject
                LeserFound = True
            End If
        Next ' rpos

        If LeserFound Then
            zr_SelItem.EnsureVisible()
            zr_SelItem.Selected = True
            els4F.lv2_RefreshTitle()
        Else
            Handle_Refresh_lv2(3, lv2, zr_ItemObject, IsRefresh)
        End If
        zr_Saved = Nothing
        Get_Gruppen_lv2 = True

OnError:
        zr_Saved = Nothing
    End Function

    ''' <summary>
    ''' Fills a list box with groups, or with a single group number given as text. maxrec is the row
    ''' capacity and must cover every group returned. Descriptions are cut to at most 40 characters.
    ''' A group without a short name shows its number under LG(903); otherwise the short name
    ''' follows in parentheses. Each entry carries the group number as its item data.
    ''' </summary>
    Public Function Get_Gruppen_lst(ByVal lst As ListBox, ByVal GroupSelect As String, ByVal maxrec As Integer) As Boolean
        Dim zr_item, zr_Gruppe, zr_Feldname, orderstr, zr_Where, dateiname As String
        Dim pos, zr_pool, count1 As Integer
        Dim DbError, zr_breturn As Boolean

        dateiname = "quadalin.Gruppen"
        zr_Feldname = "GruppenNr,Beschreibung,GP_C4"

        zr_Where = ""
        If GroupSelect <> "" Then
            zr_Where = "where GruppenNr=" + CStr(valI(GroupSelect))
        End If

        orderstr = "order by Beschreibung,GruppenNr"
        zr_pool = 3

        Dim zr_Gruppen(maxrec, zr_pool) As String
        Dim Anzahl As Integer

        CheckMandant = True
        zr_breturn = ReadXRowsXFields(dateiname, zr_Feldname, zr_Where, orderstr, _
                     zr_pool, maxrec, zr_Gruppen, 100, Anzahl, DbError, 0, 0)

        If Not zr_breturn Then GoTo OnError

        With lst

            For pos = 1 To Anzahl
                zr_item = fmStrL(zr_Gruppen(pos, 2), MinI(Len(zr_Gruppen(pos, 2)), 40))
                If zr_Gruppen(pos, 3) = "" Then
                    zr_Gruppe = Format2(zr_item, LG(903) + ": " + zr_Gruppen(pos, 1))
                Else
                    zr_Gruppe = zr_item + " (" + gruppe + ": " + zr_Gruppen(pos, 3) + ")"
                End If
                ' When a single group was requested, it is checked (the dialog's OK takes the checked groups).
                count1 = .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(zr_Gruppe, valI(zr_Gruppen(pos, 1))))
                ' The cast requires lst to be a CheckedListBox at run time; a plain ListBox raises
                ' an InvalidCastException here.
                CType(lst, CheckedListBox).SetItemChecked(count1, GroupSelect <> "")
            Next

        End With
        zr_Gruppen = Nothing
        Get_Gruppen_lst = True
        Exit Function

OnError:
        zr_Gruppen = Nothing
    End Function

    ''' <summary>
    ''' Shows the devices of one group in both lists. lv1 keys join NodeKey, device type and device
    ''' number with underscores, and lv2 keys have the form "D-type-number". With area groups, lv2
    ''' adds the zone column; without them, it also shows the device number. The result array has
    ''' one row per device in the whole device table.
    ''' </summary>
    Public Function Get_Group_Devices_lv12(ByVal GruppenNr As Integer, ByVal NodeKey As String, _
            ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, ByVal IsRefresh As Boolean) As Boolean
        Dim DbError, ReadError, ok As Boolean
        Dim xlv1ItemObject, xlv2ItemObject As ListViewItem
        Dim xDevice, xKey, zr_Fields, zr_Where, zr_OrderStr As String
        Dim pos, rpos, IconIdx, Anzahl, zrFieldCnt, zrDeviceFields, xDeviceNr As Integer

        ' LeserNrLen is a module-level value. It is reused below to pad reader numbers with
        ' strSpaceS and to set the width of their column.
        LeserNrLen = Get_LeserLen(DbError) : If DbError Then Exit Function

        With els4F.lvCol
            .Clear(True)
            .Width = lv1.Width
            If BEREICHGRUPPEN Then
                .ColumnHeaders.Add(LG(1049), CPixelsX(2400))
                .ColumnHeaders.Add(LG(226), CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)
            Else
                .ColumnHeaders.Add(LG(255), CPixelsX(2400))
                .ColumnHeaders.Add(leser, CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)
            End If
            If ShowMandant Then
                .ColumnHeaders.Add(LG(291), CPixelsX(705), HorizontalAlignment.Center)
            End If
            .FitColumnWidth1(1, 2400)
        End With
        TVLV_FCT.CopyColumnHeaders(els4F.lvCol, lv1)

        els4F.lv2_ClearTitle(True)
        lv2.Tag = "Key_Group_Devices" : els4F.lblTitle.Text = LG(288)
        Last_EditTitle = els4F.lblTitle.Text : Last_Edit = LG(289)
        els4F.sb2.Items(0).Text = Last_Edit : els4F.HelpContextID = 4270

        With els4F.lvCol
            .Clear(True)
            .Width = lv2.Width
            If BEREICHGRUPPEN Then
                .ColumnHeaders.Add(LG(1049), CPixelsX(2400))
                .ColumnHeaders.Add(LG(226), CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)
            Else
                .ColumnHeaders.Add(LG(255), CPixelsX(2400))
                .ColumnHeaders.Add(LG(169), CPixelsX(1000), HorizontalAlignment.Center)
                .ColumnHeaders.Add(leser, CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)
            End If
            .ColumnHeaders.Add(LG(149), CPixelsX(2400))
            If ShowMandant Then
                .ColumnHeaders.Add(LG(291), CPixelsX(705), HorizontalAlignment.Center)
            End If
            .FitColumnWidth1(1, 2400)
        End With
        TVLV_FCT.CopyColumnHeaders(els4F.lvCol, lv2)

        '*************************************************************************
        '*** Get_Group_Devices
        '*************************************************************************

        xDevice = "quadalin.Devices"
        zrFieldCnt = Get_Count(xDevice, "", 1, DbError) : If DbError Then GoTo ExitFunction

        zrDeviceFields = 7
        Dim devgroup_cnt(zrFieldCnt, zrDeviceFields) As String
        xDevice = "quadalin.VDevice_GpZuordnung"
        zr_Fields = "DeviceTyp,DeviceNr,LeserNr,Device_Beschreibung,ZeitzonenNr,Zeitzone_Beschreibung,Device_MandantNr"

        zr_Where = "where GruppenNr=" + CStr(GruppenNr)

        zr_OrderStr = "order by DeviceTyp,Device_Beschreibung,LeserNr"

        CheckMandant = True
        If Not ReadXRowsXFields(xDevice, zr_Fields, zr_Where, zr_OrderStr, _
                zrDeviceFields, zrFieldCnt, devgroup_cnt, 100, Anzahl, ReadError, 0, 0) Then
            devgroup_cnt = Nothing
            GoTo ExitFunction
        End If

        For pos = 1 To Anzahl
            IconIdx = IconIdx_Device(devgroup_cnt(pos, 1))
            ' In intelligent transponder mode, a device shown with icon 26 switches to icon 65
            ' when its DX_S4 field is positive and DEVICE2.AreaHasValidGroupID confirms a valid
            ' group ID. A database error on either lookup aborts the list with False.
            If PRO_TRSMODE_INTELLIGENT Then
                If IconIdx = 26 Then
                    xDeviceNr = valI(devgroup_cnt(pos, 2))
                    rpos = Get_Result("quadalin.Devices", "DX_S4", DEVICE2.WhereDeviceNr(xDeviceNr), DbError)
                    If DbError Then GoTo ExitFunction
                    If rpos > 0 Then
                        ok = DEVICE2.AreaHasValidGroupID(xDeviceNr, DbError)
                        If DbError Then GoTo ExitFunction
                        If ok Then
                            IconIdx = 65
                        End If
                    End If
                End If
            End If

            xKey = NodeKey + "_" + devgroup_cnt(pos, 1) + "_" + devgroup_cnt(pos, 2)
            xlv1ItemObject = lv1.ListItems.Add(xKey, devgroup_cnt(pos, 4), IconIdx)
            xlv1ItemObject.SubItems.Add(strSpaceS(devgroup_cnt(pos, 3), LeserNrLen))

            If ShowMandant Then xlv1ItemObject.SubItems.Add(devgroup_cnt(pos, 7))

            xKey = using2S("D-#-#", devgroup_cnt(pos, 1), devgroup_cnt(pos, 2))
            xlv2ItemObject = lv2.ListItems.Add(xKey, devgroup_cnt(pos, 4), IconIdx)
            If pos = 0 Then xlv2ItemObject.Selected = False

            If BEREICHGRUPPEN Then
                xlv2ItemObject.SubItems.Add(strSpaceS(devgroup_cnt(pos, 3), LeserNrLen))
                xlv2ItemObject.SubItems.Add(Format2(devgroup_cnt(pos, 5), devgroup_cnt(pos, 6)))
            Else
                xlv2ItemObject.SubItems.Add(devgroup_cnt(pos, 2))
                xlv2ItemObject.SubItems.Add(strSpaceS(devgroup_cnt(pos, 3), LeserNrLen))
                xlv2ItemObject.SubItems.Add(Format2(devgroup_cnt(pos, 5), devgroup_cnt(pos, 6)))
            End If
            If ShowMandant Then
                xlv2ItemObject.SubItems.Add(devgroup_cnt(pos, 7))
            End If
        Next

        devgroup_cnt = Nothing
        xlv2ItemObject = Nothing
        xlv1ItemObject = Nothing

        ' Same width rule as in Get_GruppenShort_lv1.
        If lv1.View = View.List Then
            lv1.Columns(0).Width = MinI(MaxI(140, lv1.Width \ 2) - 40, 240)
        End If
        Get_Group_Devices_lv12 = True

ExitFunction:
    End Function

#End Region

#Region "Delete - group - from BKK"

    ''' <summary>
    ''' Deletes one group and everything that depends on it: the person rights on each linked
    ''' device, the device links, the person links and finally the group row. xKey is the lv2 key,
    ''' so Mid(xKey, 3) skips "G-"; for example, "G-0007" gives 7. All deletes run with DoCommit
    ''' False and are committed only when DoCommit is True. Returns False on any failure or when the
    ''' user declines, leaving the rollback to the caller.
    ''' </summary>
    Private Function Delete_Gruppe(ByVal xKey As String, ByVal abfragen As Boolean, ByVal DoCommit As Boolean, ByRef zrDeleteCnt As Integer) As Boolean
        Dim DbError, ReadError, zrDelete As Boolean
        Dim zrDeleteStammCnt, zrMaxRecs, zrFieldCnt, RecordCnt, GruppenNr, MandantNr As Integer

        GruppenNr = valI(Mid(xKey, 3))

        '******************************************************************
        '*** Ermitteln des Device-Namens => GruppeBezeichnung *************
        '******************************************************************
        zrMaxRecs = 1 : zrFieldCnt = 4

        Dim zrDateiname, zrWhere, zrFields, zrOrderstr, zrSaveField, zrGruppenName, zrGruppeText As String
        Dim zrSpeicher(zrMaxRecs, zrFieldCnt) As String
        zrDateiname = "quadalin.Gruppen"
        zrFields = "GruppenNr,Beschreibung,GP_C4,MandantNr"
        zrWhere = "where GruppenNr=" + CStr(GruppenNr)
        zrOrderstr = ""
        If Not ReadXRowsXFields(zrDateiname, zrFields, zrWhere, zrOrderstr, _
                zrFieldCnt, zrMaxRecs, zrSpeicher, 100, RecordCnt, ReadError, 0, 0) Then zrSpeicher = Nothing : GoTo ExitFunction

        ' A missing group shows a debug message with the where clause and returns False.
        If RecordCnt = 0 Then
            MsgBoxDbg(using1S(LG(136), zrWhere), MsgBoxStyle.Exclamation, "")
            zrSpeicher = Nothing
            GoTo ExitFunction
        Else
            ' Column 3 (GP_C4) goes in as the short name and column 2 as the description, the
            ' order GruppenName20 expects.
            zrGruppenName = GruppenName20(GruppenNr, zrSpeicher(1, 3), zrSpeicher(1, 2))
            MandantNr = valI(zrSpeicher(1, 4))
        End If

        zrSpeicher = Nothing

        Dim zrQuestion As String
        If abfragen Then
            zrQuestion = using1S(LG(923), zrGruppenName)
            ' When confirmation is on, the question also states how many person rights
            ' Get_Gruppe_RechteCount expects to be lost. No is the default button, and any answer
            ' but Yes returns False.
            zrDeleteStammCnt = Get_Gruppe_RechteCount(GruppenNr, DbError) : If DbError Then GoTo ExitFunction
            If zrDeleteStammCnt > 0 Then zrQuestion = zrQuestion + vbCrLf + using1I(LG(1084), zrDeleteStammCnt)
            If MsgBox1(zrQuestion, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                GoTo ExitFunction
            End If
        End If

        '******************************************************************
        '*** Ermitteln der Device-Anzahl insgesamt ***********************
        '******************************************************************
        zrMaxRecs = Get_Count("quadalin.Devices", "", 1, DbError) : If DbError Then GoTo ExitFunction
        zrFieldCnt = 1
        Dim zrDevice(zrMaxRecs, zrFieldCnt) As String
        Dim zrDeviceNr, pos2 As Integer

        zrDateiname = "quadalin.Device_GpZuordnung"
        zrFields = "DeviceNr"
        ' zrWhere still holds the "where GruppenNr=" clause from the group read. It is reused for
        ' this read and for all three deletes below.
        If Not ReadXRowsXFields(zrDateiname, zrFields, zrWhere, _
               zrOrderstr, zrFieldCnt, zrMaxRecs, zrDevice, 100, RecordCnt, ReadError, 0, 0) Then zrDevice = Nothing : GoTo ExitFunction

        For pos2 = 1 To RecordCnt
            zrDeviceNr = valI(zrDevice(pos2, 1))
            ' Delete_Gruppen_Rechte finds the persons by GruppenNr in the VStamms_*_GpZuordnung
            ' views, so this step runs while the group's link rows are still present.
            If Not Delete_Gruppen_Rechte(GruppenNr, zrDeviceNr, MandantNr, False, zrDeleteCnt) Then zrDevice = Nothing : GoTo ExitFunction
        Next ' pos2
        zrDevice = Nothing

        '*** zu löschende GruppeNr aus der Device_GpZuordnung löschen ***
        zrSaveField = using2S("DELETE FROM # #", zrDateiname, zrWhere)
        zrGruppeText = using1S(LG(913), zrGruppenName)

        If Not DATABASE.SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", zrGruppeText + " - " + LG(931), _
                zrSaveField, 100, zrDelete, bediener, MandantNr, False) Then GoTo ExitFunction

        '*** Stamm-Verknüpfungen zur zu löschende Gruppe aus der Gruppen_Zuordnung löschen ***
        zrDateiname = "quadalin.Gruppen_Zuordnung"
        zrSaveField = using2S("DELETE FROM # #", zrDateiname, zrWhere)

        If Not DATABASE.SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", zrGruppeText + " - " + LG(932), _
                zrSaveField, 100, zrDelete, bediener, MandantNr, False) Then GoTo ExitFunction

        '*** zu löschende Gruppe aus der Gruppen-Table löschen ***
        zrDateiname = "quadalin.Gruppen"
        zrSaveField = using2S("DELETE FROM # #", zrDateiname, zrWhere)

        If Not DATABASE.SQL_ExecDeleteStatement(TBL_GRUPPE, "", zrGruppeText, _
                   zrSaveField, 100, zrDelete, bediener, MandantNr, False) Then GoTo ExitFunction

        ' With DoCommit False, the deletes stay open and True is returned. With DoCommit True, a
        ' failed commit returns False and leaves the rollback to the caller.
        If DoCommit AndAlso Not DATABASE.Commit() Then GoTo ExitFunction
        Delete_Gruppe = True

ExitFunction:
    End Function

    ''' <summary>
    ''' Deletes the groups selected in lv2 and updates the lists and the tree. SelectedKey decides
    ''' the mode: empty beeps, "multiselect" counts the selected lv2 items, and any other value is
    ''' the key of one group. A single group is confirmed inside Delete_Gruppe; several groups are
    ''' confirmed once here and then deleted without further questions.
    ''' </summary>
    Private Sub Delete_Gruppen_lv(ByVal tv1 As ctrl_tv, ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv)
        Dim zruser, keystr As String, Anzahl, pos, rpos As Integer
        Dim zrDeleted As Boolean
        Dim zrDeleteCnt As Integer
        Dim NodeObject As TreeNode
        Dim Title As String

        keystr = ""

        If SelectedKey = "" Then BeepZ() : Exit Sub

        If SelectedKey = "multiselect" Then
            With lv2
                For pos = 0 To .ListItems.Count - 1
                    If .ListItems(pos).Selected Then Anzahl += 1
                Next
            End With
        Else
            keystr = SelectedKey
            Anzahl = 1
        End If

        Title = els4F.lblTitle.Text

        If Anzahl = 0 Then
            BeepZ() : Exit Sub
        ElseIf Anzahl = 1 Then
            'Group löschen
            Dim zrgruppenTag As String
            ' After a successful delete, the group is removed from lv1 and the tree through
            ' Remove_lv1tv1 when lv1 shows it. Otherwise its node is removed from its parent in
            ' tv1 while the mouse pointer is set to 13.
            zrgruppenTag = TVLV_FCT.tvlvGruppeKey(keystr)
            If Delete_Gruppe(keystr, True, True, zrDeleteCnt) Then
                If lv1.ItemExists(zrgruppenTag) Then
                    els4F.Remove_lv1tv1(zrgruppenTag)
                Else
                    NodeObject = tv1.FindNode(zrgruppenTag)
                    If NodeObject IsNot Nothing Then
                        If Not NodeObject.Parent Is Nothing Then
                            rpos = els4F.MousePointer
                            els4F.MousePointer = 13
                            NodeObject.Parent.Nodes.RemoveAt(NodeObject.Index)
                            els4F.MousePointer = rpos
                        End If
                        NodeObject = Nothing
                    End If
                End If
                If lv2.ItemExists(keystr) Then
                    lv2.ListItems.RemoveAt(lv2.SelectedItem.Index)
                End If
                zrDeleted = True
            Else
                ' Delete_Gruppe ran with DoCommit True, so a False result leaves either
                ' uncommitted work or a failed commit; the rollback discards it.
                DATABASE.Rollback()
            End If
        Else
            zruser = using1S(LG(924), Title) + vbCrLf : zruser += LG(925)
            If MsgBox1(zruser, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Ok Then
                Exit Sub
            End If

            Dim lv2Item As ListViewItem
            Dim zrTvlvKey As String

            With lv2
                ' The index steps back after each removal, so the item that moved into the freed
                ' position is examined next.
                pos = -1
                While True
                    pos = pos + 1
                    If pos >= .ListItems.Count Then Exit While

                    lv2Item = .ListItems(pos)
                    If lv2Item.Selected = True Then
                        keystr = lv2Item.Name

                        zrTvlvKey = TVLV_FCT.tvlvGruppeKey(keystr)
                        ' The counter is saved before each group and restored on failure, so the
                        ' final message counts only rights of groups that were actually deleted.
                        rpos = zrDeleteCnt
                        If Delete_Gruppe(lv2Item.Name, False, True, zrDeleteCnt) Then
                            els4F.Remove_lv1tv1(zrTvlvKey)
                            .ListItems.RemoveAt(lv2Item.Index)
                            pos = pos - 1
                            zrDeleted = True
                        Else
                            DATABASE.Rollback()
                            zrDeleteCnt = rpos
                        End If

                    End If
                End While
                ' Every group in a multi-selection is committed on its own, and a failed group is
                ' rolled back alone. If the commit here fails, the items have already left lv2, so
                ' the list is reloaded from the database.
                If zrDeleted Then
                    If Not DATABASE.Commit() Then
                        DATABASE.Rollback()
                        Get_Gruppen_lv2(-1, lv2, False)
                    End If
                End If
            End With
        End If

        ' After any deletion, the tree is refreshed and the selection key cleared; the number of
        ' removed person rights is reported when it is positive.
        If zrDeleted Then
            els4F.Refresh_tv1(False, False, True)
            SelectedKey = ""
            If zrDeleteCnt > 0 Then
                MsgBox1(using2S(LG(1085), Title, CStr(zrDeleteCnt)), MsgBoxStyle.Information, "")
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Dispatches group commands by IdxMode: 0 new, 1 edit, 5 delete, 12 show the group's persons;
    ''' 3 and 6 do nothing. Each command checks USER1.Check_Access with its own code before acting.
    ''' </summary>
    Public Sub Handle_Gruppen(ByVal tv1 As ctrl_tv, ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, _
             ByVal IdxMode As Integer)
        Dim DbError As Boolean
        Dim zrKey, zruser, zrWhere As String
        Dim zrAnz, you, zrStammVal As Integer

        zrKey = ""
        ' While lv2 shows a group's devices and the selection is not a group key, the group comes
        ' from the tree node name. Commands 0, 1 and 5 all become the edit command for that group,
        ' and you records the original request: -1 for 0, otherwise the IdxMode value. Command 12
        ' keeps its meaning, and all other commands go on with an empty key.
        If CStr(lv2.Tag) = "Key_Group_Devices" And Mid(SelectedKey, 1, 2) <> "G-" Then
            Select Case IdxMode
                Case 0, 1, 5, 12
                    zrStammVal = valI(TVLV_FCT.tvlv_SplitX(tv1.SelectedNode.Name, 1))
                    If zrStammVal = 0 Then BeepZ() : Exit Sub
                    zrKey = "G-" + CStr(zrStammVal)
                    If IdxMode = 12 Then GoTo lbl_GetGroup_StammValue
                    If IdxMode = 0 Then you = -1 Else you = IdxMode
                    IdxMode = 1
                Case 6
                    Exit Sub
                Case Else
                    GoTo lbl_GetGroup_StammValue
            End Select
        Else
            zrKey = SelectedKey
        End If

        '*** lbl_GetGroup_StammValue ***
lbl_GetGroup_StammValue:
        Select Case IdxMode
            Case 0 'Neu eingeben

                ' Creating a group needs a selected client; MandantNr 0 blocks it with a message.
                If mandant.MandantNr = 0 Then
                    MsgBox1(LG(910), MsgBoxStyle.Exclamation, "") : Exit Sub
                End If

                If Not USER1.Check_Access(2, 2) Then Exit Sub

                gruppeF.Tag = "insert" : gruppeF.txtEdit(0).Text = ""

                gruppeF.ShowDialog() : DoEvents(False)

            Case 1 'ändern

                If Not USER1.Check_Access(2, 1) Then Exit Sub

                Select Case zrKey
                    Case ""
                        BeepZ() : Exit Sub
                    Case "multiselect"
                        ' Editing several groups needs the extra access code 4, and then only
                        ' shows the text LG(153); no dialog opens.
                        If Not USER1.Check_Access(2, 4) Then Exit Sub
                        MsgBox1(LG(153), MsgBoxStyle.Information, "")
                    Case Else
                        '*** Die alte Gruppe einlesen ***
                        zrAnz = valI(Mid(zrKey, 3))

                        gruppeF.Tag = "update"

                        gruppeF.UsedGruppenNr = zrAnz
                        ' you stays 0 when the command did not come through the device view, and
                        ' then UsedGruppenTag is not set. -1 or the lv2 selection count is passed
                        ' otherwise.
                        If you = -1 Then
                            gruppeF.UsedGruppenTag = CStr(-1)
                        ElseIf you = 1 Then
                            gruppeF.UsedGruppenTag = CStr(lv2.SelectCount)
                        ElseIf you = 5 Then
                            gruppeF.UsedGruppenTag = CStr(lv2.SelectCount)
                        End If

                        gruppeF.ShowDialog() : DoEvents(False)
                End Select

            Case 3
            Case 5 'delete

                If Not USER1.Check_Access(2, 8) Then Exit Sub

                Delete_Gruppen_lv(tv1, lv1, lv2)

            Case 6 'drucken
            Case 12 'Devices

                '*** Die alte Gruppe einlesen ***
                zrAnz = valI(Mid(zrKey, 3))
                ' The person count decides the outcome. With no persons, a message names the group
                ' from the list or tree selection. Otherwise the persons are loaded into both
                ' lists through a subselect on VGruppen_Zuordnung, and the first is selected and
                ' activated.
                zrStammVal = valI(CStr(Get_Result("quadalin.VGruppen_Zuordnung", "count(StammNr)", "where GruppenNr=" + CStr(zrAnz), DbError)))

                If DbError Then Exit Sub

                If zrStammVal = 0 Then
                    If tv1.SelectedNode.Name = "tvlv-gruppe" Then
                        zruser = using1S(LG(913), lv1.SelectedItem.Text)
                    Else
                        zruser = using1S(LG(913), tv1.SelectedNode.Text)
                    End If
                    zruser = zruser + vbCrLf + LG(64) + ": 0" + vbCrLf
                    zruser += LG(643)

                    MsgBox1(zruser, MsgBoxStyle.Information, "")
                Else
                    zrWhere = using2S("select StammNr from # where GruppenNr=#", "quadalin.VGruppen_Zuordnung", CStr(zrAnz))
                    STAMM1.Get_Selected_Stamms_lv12(lv1, lv2, zrStammVal, zrWhere)
                    If lv2.Count > 0 Then
                        lv2.Items(0).Selected = True
                        lv2.DoClick(True)  'LISTBOX ACTIVATE
                        els4F.lv12_Unselect(True)
                    End If
                End If
        End Select
    End Sub

#End Region

#Region "Check - Group - Rechte"

    ''' <summary>
    ''' Returns the device types usable with a transponder type as a comma list of AddHk items,
    ''' ready for a SQL "in (...)" clause. XXX_PRO_DEISTER extends the list for types 02 and 03.
    ''' </summary>
    Private Function Get_TransponderOkDevices(ByVal TrspndrTyp As String) As String
        ' Each list is a fixed set of two-character device type codes in the same format as
        ' DeviceTyp. Types 00/01 and 0C share most of their codes from 20 upward, while 0A allows
        ' only type 16.
        Dim zr_Devices As String

        Select Case TrspndrTyp
            Case "00", "01"
                zr_Devices = AddHk("11")
                zr_Devices += "," + AddHk("12")
                zr_Devices += "," + AddHk("13")
                zr_Devices += "," + AddHk("14")
                zr_Devices += "," + AddHk("15")
                zr_Devices += "," + AddHk("20")
                zr_Devices += "," + AddHk("21")
                zr_Devices += "," + AddHk("22")
                zr_Devices += "," + AddHk("32")
                zr_Devices += "," + AddHk("34")
                zr_Devices += "," + AddHk("36")
                zr_Devices += "," + AddHk("3E")
                zr_Devices += "," + AddHk("3F")
                zr_Devices += "," + AddHk("40")
                zr_Devices += "," + AddHk("41")
                zr_Devices += "," + AddHk("42")
                zr_Devices += "," + AddHk("49")
                zr_Devices += "," + AddHk("4B")
                zr_Devices += "," + AddHk("4D")
                zr_Devices += "," + AddHk("4F")

            Case "02", "03"
                zr_Devices = AddHk("11")
                zr_Devices += "," + AddHk("12")
                zr_Devices += "," + AddHk("13")
                zr_Devices += "," + AddHk("18")
                zr_Devices += "," + AddHk("34")
                zr_Devices += "," + AddHk("3C")
                If XXX_PRO_DEISTER Then
                    zr_Devices += "," + AddHk("40")
                    zr_Devices += "," + AddHk("41")
                    zr_Devices += "," + AddHk("42")
                    zr_Devices += "," + AddHk("49")
                    zr_Devices += "," + AddHk("4B")
                    zr_Devices += "," + AddHk("4D")
                    zr_Devices += "," + AddHk("4F")
                End If

            Case "0A"
                zr_Devices = AddHk("16")

            Case "0C"
                zr_Devices = AddHk("20")
                zr_Devices += "," + AddHk("21")
                zr_Devices += "," + AddHk("22")
                zr_Devices += "," + AddHk("32")
                zr_Devices += "," + AddHk("34")
                zr_Devices += "," + AddHk("36")
                zr_Devices += "," + AddHk("3E")
                zr_Devices += "," + AddHk("3F")
                zr_Devices += "," + AddHk("40")
                zr_Devices += "," + AddHk("41")
                zr_Devices += "," + AddHk("42")
                zr_Devices += "," + AddHk("49")
                zr_Devices += "," + AddHk("4B")
                zr_Devices += "," + AddHk("4D")
                zr_Devices += "," + AddHk("4F")

            Case "2A", "2B"
                zr_Devices = AddHk("20")
                zr_Devices += "," + AddHk("21")
                zr_Devices += "," + AddHk("22")
                zr_Devices += "," + AddHk("34")
                zr_Devices += "," + AddHk("36")
                zr_Devices += "," + AddHk("3E")
                zr_Devices += "," + AddHk("3F")
                zr_Devices += "," + AddHk("40")
                zr_Devices += "," + AddHk("41")
                zr_Devices += "," + AddHk("42")
                zr_Devices += "," + AddHk("49")
                zr_Devices += "," + AddHk("4B")
                zr_Devices += "," + AddHk("4D")
                zr_Devices += "," + AddHk("4F")

            Case Else
                If DO_DEBUGMODE Then
                    zr_Devices = using1S("Invalid TransponderType in Get_TransponderOkDevices('#').!", TrspndrTyp)
                    MsgBox1(zr_Devices, MsgBoxStyle.Exclamation, "DEBUG")
                End If

                ' Unknown transponder types get a list whose single item is "--", so the caller's
                ' "in (...)" clause stays well formed.
                Return AddHk("--")
        End Select

        Return zr_Devices
    End Function

    ''' <summary>
    ''' Tells whether a person holds rights on the devices of a group that suit the transponder
    ''' type. GroupIsOk is True only when the group has suitable devices and the person's rights on
    ''' the group's devices, counted over all of them, equal the number of suitable ones; for
    ''' example, 3 suitable devices with 3 rights give True, and 2 rights give False. With
    ''' IgnoreExistCheck, any suitable device is enough. The return value only reports database
    ''' success.
    ''' </summary>
    Public Function Check_Gruppen_Rechte(ByVal TrspndrTyp As String, ByVal StammNr As Integer, _
            ByVal GruppenNr As Integer, ByRef GroupIsOk As Boolean, Optional ByVal IgnoreExistCheck As Boolean = False) As Boolean
        Dim DbError As Boolean, GroupxDeviceCnt, zrRightsCnt As Integer

        GroupIsOk = False ' default

        Dim TrsOkWhere As String = Get_TransponderOkDevices(TrspndrTyp)
        Dim zrWhere, zrField, zr_Datei, zrGroupDevice As String

        If BEREICHGRUPPEN Then
            zr_Datei = "quadalin.VDevice_BE_GpZuordnung"
        Else
            zr_Datei = "quadalin.VDevice_GpZuordnung"
        End If
        zrField = "count(DeviceNr)"
        zrWhere = using2S("where GruppenNr=# and DeviceTyp in (#)", CStr(GruppenNr), TrsOkWhere)
        GroupxDeviceCnt = Get_Result(zr_Datei, zrField, zrWhere, DbError) : If DbError Then Exit Function

        ' With no suitable device, zrRightsCnt stays 0, so GroupIsOk ends False while the function
        ' still returns True.
        If GroupxDeviceCnt <> 0 Then
            If IgnoreExistCheck Then
                GroupIsOk = True
                Return True
            End If
            zr_Datei = "quadalin.Device_Rechte"
            zrField = "count(DeviceNr)"
            zrWhere = using1I("where GruppenNr=#", GruppenNr)
            If BEREICHGRUPPEN Then
                zrGroupDevice = using2S("select DeviceNr from # #", "quadalin.VDevice_BE_GpZuordnung", zrWhere)
            Else
                zrGroupDevice = using2S("select DeviceNr from # #", "quadalin.VDevice_GpZuordnung", zrWhere)
            End If
            zrWhere = "where StammNr=" + CStr(StammNr) + " and DeviceNr in (" + zrGroupDevice + ")"
            zrRightsCnt = Get_Result(zr_Datei, zrField, zrWhere, DbError)
            If DbError Then GoTo ExitFunction
        End If
        GroupIsOk = zrRightsCnt > 0 AndAlso GroupxDeviceCnt = zrRightsCnt

        Check_Gruppen_Rechte = True

ExitFunction:
    End Function

#End Region

#Region "Insert/Delete - Device - Rechte"

#Region "Insert - Group - Rechte"

    ''' <summary>
    ''' Updates only the rights list of the open person form, not the database. For each device of
    ''' the group, the row whose column 1 equals the device number and whose column 3 reads "---"
    ''' gets the group's time zone and a new icon. Rows that already show a value are left
    ''' untouched. The array is sized by the total device count.
    ''' </summary>
    Public Function Insert_Gruppen_Rechte_f(ByVal GruppenNr As Integer) As Boolean
        Dim zErr, zrTrsp As Boolean
        Dim FieldCnt, FieldCount As Integer
        Dim xDeviceNr As String
        Dim kuddel As ListViewItem
        Dim pos, pos2, RecordCnt As Integer
        Dim DevRights(,) As String
        Dim DeviceDatei, Fields, WhereStr As String

        If BEREICHGRUPPEN Then
            DeviceDatei = "quadalin.VDevice_BE_GpZuordnung"
        Else
            DeviceDatei = "quadalin.VDevice_GpZuordnung"
        End If
        Fields = "DeviceNr,ZeitzonenNr"
        WhereStr = "where GruppenNr=" + CStr(GruppenNr)

        FieldCnt = Get_Count("quadalin.Devices", "", 1, zErr) : If zErr Then Exit Function
        FieldCount = 2
        ReDim DevRights(FieldCnt, FieldCount)

        If Not ReadXRowsXFields(DeviceDatei, Fields, WhereStr, "", _
            FieldCount, FieldCnt, DevRights, 100, RecordCnt, zrTrsp, 0, 0) Then DevRights = Nothing : GoTo ExitFunction

        With stammF.lvRechte
            For pos = 1 To RecordCnt
                xDeviceNr = DevRights(pos, 1)
                For pos2 = 0 To .ListItems.Count - 1
                    kuddel = .ListItems.Item(pos2)
                    Dim zr_OutValue As String = kuddel.SubItems(1).Text
                    If zr_OutValue = xDeviceNr Then
                        Dim zr_outbyte As String = kuddel.SubItems(3).Text
                        If zr_outbyte <> "---" Then
                            Exit For
                        End If

                        ' Each listed index is the image a row shows while its column 3 reads
                        ' "---" and is swapped for its partner. Delete_Gruppen_Rechte_f does the
                        ' reverse mapping, and images not in the table fall back to 7.
                        Select Case kuddel.ImageIndex
                            Case 14 : kuddel.ImageIndex = 3
                            Case 15 : kuddel.ImageIndex = 6
                            Case 21 : kuddel.ImageIndex = 20
                            Case 25 : kuddel.ImageIndex = 24
                            Case 39 : kuddel.ImageIndex = 38
                            Case 44 : kuddel.ImageIndex = 43
                            Case 49 : kuddel.ImageIndex = 48
                            Case 58 : kuddel.ImageIndex = 57
                            Case 68 : kuddel.ImageIndex = 67
                            Case 64 : kuddel.ImageIndex = 63
                            Case 70 : kuddel.ImageIndex = 69
                            Case Else : kuddel.ImageIndex = 7
                        End Select
                        kuddel.SubItems(3).Text = DevRights(pos, 2)
                        Exit For
                    End If
                Next ' pos2
            Next ' pos
        End With

        DevRights = Nothing
        Insert_Gruppen_Rechte_f = True

ExitFunction:
    End Function

#End Region

#Region "Delete - Group - Rechte"

    ''' <summary>
    ''' Reverses Insert_Gruppen_Rechte_f in the person form when the person leaves a group. A device
    ''' row is reset to "---" only when none of the person's remaining groups, taken from the group
    ''' list in stammF, still gives the person that device. No database rows are changed here.
    ''' </summary>
    Public Function Delete_Gruppen_Rechte_f(ByVal StammNr As Integer, ByVal GruppenNr As Integer) As Boolean
        Dim ok, zrTrsp, drin As Boolean
        Dim pos, pos2, anzahl, RecordCnt, FieldCnt, FieldCount As Integer
        Dim kuddel As ListViewItem
        Dim AktuelleGruppen As String
        Dim zrWhere, zrDeviceNr, DeviceSaveDatei, DeviceDatei, WhereStr As String
        Dim GroupDatei As String
        Dim DevRights(,) As String

        AktuelleGruppen = ""

        If BEREICHGRUPPEN Then
            DeviceSaveDatei = "quadalin.VDevice_BE_GpZuordnung"
        Else
            DeviceSaveDatei = "quadalin.VDevice_GpZuordnung"
        End If
        GroupDatei = "DeviceNr"
        WhereStr = "where GruppenNr=" + CStr(GruppenNr)

        ' The fourth argument is Get_Count's error flag, so the variable named ok is True on
        ' failure and ends the function with False.
        FieldCnt = Get_Count("quadalin.Devices", "", 1, ok) : If ok Then Exit Function
        FieldCount = 1
        ReDim DevRights(FieldCnt, FieldCount)

        If Not ReadXRowsXFields(DeviceSaveDatei, GroupDatei, WhereStr, "", _
            FieldCount, FieldCnt, DevRights, 100, RecordCnt, zrTrsp, 0, 0) Then DevRights = Nothing : GoTo ExitFunction

        Dim zr_outvalue As String

        '*** Ermitteln der verbleibenden GruppenNr´s ***
        With stammF._lvGroup_1
            For pos = 0 To .ListItems.Count - 1
                kuddel = .ListItems.Item(pos)
                zr_outvalue = kuddel.SubItems(1).Text
                If CStr(GruppenNr) <> zr_outvalue Then
                    If AktuelleGruppen = "" Then
                        AktuelleGruppen = zr_outvalue
                    Else
                        AktuelleGruppen = AktuelleGruppen + "," + zr_outvalue
                    End If
                End If
            Next ' pos
        End With

        If BEREICHGRUPPEN Then
            DeviceDatei = "quadalin.VStamms_BE_GpZuordnung"
        Else
            DeviceDatei = "quadalin.VStamms_GpZuordnung"
        End If

        ' The "#" is filled with each device number by using1S. For example, person 5, device 12
        ' and remaining groups 3,4 give "where StammNr=5 and DeviceNr=12 and GruppenNr in (3,4)".
        ' A count of 0 means no other group covers device 12, so its row is cleared.
        zrWhere = " where StammNr=" + CStr(StammNr) + " and DeviceNr=# and GruppenNr in (" + AktuelleGruppen + ")"
        With stammF.lvRechte
            For pos2 = 1 To RecordCnt
                If AktuelleGruppen <> "" Then
                    WhereStr = using1S(zrWhere, DevRights(pos2, 1))
                    anzahl = Get_Count(DeviceDatei, WhereStr, 0, ok) : If ok Then Exit Function
                    drin = anzahl = 0
                Else
                    ' With no remaining groups, every device of the group is cleared without a
                    ' query.
                    drin = True
                End If

                If drin Then   '*** EINZULÖSCHENDER STAMM
                    zrDeviceNr = DevRights(pos2, 1)
                    For pos = 0 To .ListItems.Count - 1
                        kuddel = .ListItems.Item(pos)
                        Dim strom As String = kuddel.SubItems(1).Text
                        If strom = zrDeviceNr Then
                            Dim zr_Nichts As String = kuddel.SubItems(3).Text  'DatenByte
                            If zr_Nichts = "---" Then Exit For
                            Select Case kuddel.ImageIndex
                                Case 3 : kuddel.ImageIndex = 14
                                Case 6 : kuddel.ImageIndex = 15
                                Case 20 : kuddel.ImageIndex = 21
                                Case 24 : kuddel.ImageIndex = 25
                                Case 38 : kuddel.ImageIndex = 39
                                Case 43 : kuddel.ImageIndex = 44
                                Case 48 : kuddel.ImageIndex = 49
                                Case 57 : kuddel.ImageIndex = 58
                                Case 67 : kuddel.ImageIndex = 68
                                Case 63 : kuddel.ImageIndex = 64
                                Case 69 : kuddel.ImageIndex = 70
                                Case Else : kuddel.ImageIndex = 8
                            End Select
                            kuddel.SubItems.Item(3).Text = "---"  'DatenByte
                            Exit For
                        End If
                    Next
                End If
            Next ' pos2
        End With

        DevRights = Nothing
        Delete_Gruppen_Rechte_f = True

ExitFunction:
    End Function

#End Region

#Region "delete - group - rechte - check zeitzone0 notwendig"

    ''' <summary>
    ''' Warns that removing a person's right on a device conflicts with the groups that still give
    ''' it. Returns True once the group lookup succeeded, whether or not a message was shown. The
    ''' Static flag di survives between calls: a call with IgnoreErrMsg False resets it, shows a
    ''' plain message and sets IgnoreErrMsg to True for the caller's following calls. Those calls
    ''' ask Yes/No, and answering No sets di and silences further messages until the next reset.
    ''' </summary>
    Public Function Check_Zeitzone0_Ok(ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByRef IgnoreErrMsg As Boolean) As Boolean
        Static di As Boolean
        Dim zr_Gruppen, zruser, zr_Leser As String
        Dim nextpos, commaPos As Integer
        Dim DbError As Boolean, zr_Pool As Integer

        If Not IgnoreErrMsg Then di = False

        '*** Stamm-Rechte einlesen
        Dim zrNotOkGruppen As String = ""
        Dim zr_Datei, zrWhere, zrField As String
        If BEREICHGRUPPEN Then
            zr_Datei = "quadalin.VStamms_BE_GpZuordnung"
        Else
            zr_Datei = "quadalin.VStamms_GpZuordnung"
        End If
        zrWhere = "where StammNr=" + CStr(StammNr) + " and DeviceNr=" + CStr(DeviceNr)
        If USE_MSSQL Or USE_FBSQL Then
            zrField = Get_FieldList(zr_Datei, "distinct GruppenNr", zrWhere, DbError, False)
        Else
            zrField = Get_Field(zr_Datei, "list(distinct GruppenNr)", zrWhere, DbError, False)
        End If

        If DbError Then Exit Function
        Check_Zeitzone0_Ok = True

        If di Or zrField = "" Then Exit Function
        ' A trailing comma lets one loop extract every number: "3,7" becomes "3,7," and yields 3,
        ' then 7. The loop ends when InStr finds no further comma and returns 0, or when two
        ' commas are adjacent.
        zrField = zrField + ","

        nextpos = 1
        While True
            commaPos = InStr(nextpos, zrField, ",", CompareMethod.Text)
            If commaPos - nextpos < 1 Then Exit While

            zr_Gruppen = Mid(zrField, nextpos, commaPos - nextpos)
            ' Each number becomes a group name with its description limited to 20 characters,
            ' added to a comma list; the MandantNr output is not used.
            zrNotOkGruppen = AddByComma(zrNotOkGruppen, Get_GruppenName20(valI(zr_Gruppen), zr_Pool, DbError))
            If DbError Then Exit Function

            nextpos = commaPos + 1
        End While
        zr_Leser = DEVICE1.Get_LeserName20(DeviceNr)
        zruser = STAMM1.Get_KartenName20(StammNr) + vbCrLf + vbCrLf
        zruser = zruser + using2S(LG(1086), zr_Leser, zrNotOkGruppen) + " "
        zruser = zruser + LG(896) + vbCrLf + vbCrLf
        zruser = zruser + LG(897) + " "
        zruser = zruser + LG(1087)
        If IgnoreErrMsg Then
            zruser = zruser + vbCrLf + vbCrLf + LG(898)
            di = MsgBox1(zruser, MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "") = MsgBoxResult.No
        Else
            MsgBox1(zruser, MsgBoxStyle.Information, "")
            IgnoreErrMsg = True
        End If
    End Function

    ''' <summary>
    ''' Reads GruppenNr for the given person and device from the view chosen by BEREICHGRUPPEN.
    ''' Get_Result returns a single Integer, even when the pair belongs to several groups.
    ''' </summary>
    Public Function Check_Zeitzone0_GruppenNr(ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByRef DbError As Boolean) As Integer
        Dim zr_Datei, zrField, zrWhere As String

        If BEREICHGRUPPEN Then
            zr_Datei = "quadalin.VStamms_BE_GpZuordnung"
        Else
            zr_Datei = "quadalin.VStamms_GpZuordnung"
        End If
        zrField = "GruppenNr"
        zrWhere = "where StammNr=" + CStr(StammNr) + " and DeviceNr=" + CStr(DeviceNr)
        Check_Zeitzone0_GruppenNr = Get_Result(zr_Datei, zrField, zrWhere, DbError)
    End Function

#End Region

#End Region

End Module
