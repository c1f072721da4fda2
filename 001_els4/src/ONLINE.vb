' Keeps device online state in the quadalin tables in step with the user interface. It switches
' device status, clears per-device OnlineStat and queued OnlineCmd rows, and fills a list view
' with online or offline devices. Send_OnlineCmd is the hub: depending on the command it writes
' program flags and handheld commands, then inserts one OnlineCmd row per target line and
' registers a global atom LINE_n_CHECKCMD for each line written. Device_Status_Aendern calls
' SetDeviceStatus with DoCommit False for every dropped device, so all status updates share one
' transaction that it commits or rolls back once before queuing follow-up commands. The
' OnlineStat, OnlineCmd and blacklist delete helpers return True without touching the database
' when ELSLINE_ONLINE2 is off.
Imports System.Runtime.InteropServices

Module ONLINE

    ''' <summary>
    ''' Removes every IO_Device_Zuordnung row that uses the device on either side. It returns True
    ''' only when SQL_ExecDeleteStatement succeeds, and the default False otherwise. DoCommit is
    ''' handed through, so a caller can keep the delete inside a larger transaction.
    ''' </summary>
    Public Function Delete_IO_Device_Zuordnung(DeviceNr As Integer, ByRef DoCommit As Boolean) As Boolean
        Dim DbError As Boolean, DbValue As Boolean
        Dim TableName As String, stmt As String

        TableName = "quadalin.IO_Device_Zuordnung"
        stmt = "delete from " & TableName
        ' The same DeviceNr fills both placeholders, so a row matches whether the device is the
        ' input or the output side.
        stmt &= using2I(" where I_DeviceNr=# or O_DeviceNr=#", DeviceNr, DeviceNr)
        If Not SQL_ExecDeleteStatement(TableName, "", "", stmt, 100, DbError, , , DoCommit) Then Exit Function
        Delete_IO_Device_Zuordnung = True
    End Function

    ''' <summary>
    ''' Does not delete the OnlineStat row. It sets its Status to null, which Get_OnlineStat then
    ''' reports as the AddHdLR(LG(1367)) text instead of a response value.
    ''' </summary>
    Public Function Delete_OnlineStat_Device(DeviceNr As Integer, ByRef DoCommit As Boolean) As Boolean
        Dim DbError As Boolean, DbValue As Boolean

        If Not ELSLINE_ONLINE2 Then
            Delete_OnlineStat_Device = True
            Exit Function
        End If

        Dim Where As String, stmt As String
        ' Where also carries the set clause, so the finished statement reads "update
        ' quadalin.OnlineStat set Status=null where DeviceNr=n".
        Where = using1I("Status=null where DeviceNr=#", DeviceNr)
        stmt = using2S("update # set #", "quadalin.OnlineStat", Where)
        ' The update is logged under the TBL_LESER table id, not under the OnlineStat table name
        ' in the statement.
        If Not SQL_ExecUpdateStatement(TBL_LESER, , , stmt, 100, DbError, , , DoCommit) Then Exit Function

        Delete_OnlineStat_Device = True
    End Function

    ''' <summary>
    ''' Purges queued and failed online commands for a device, but only when Get_LineNr returns 0. A
    ''' device that still has a line keeps its commands, and the function returns True without
    ''' deleting. A lookup error returns False.
    ''' </summary>
    Public Function Delete_OnlineCmd_Device(DeviceNr As Integer, DoCommit As Boolean) As Boolean
        Dim DbError As Boolean, Updated As Boolean

        If Not ELSLINE_ONLINE2 Then
            Delete_OnlineCmd_Device = True
            Exit Function
        End If

        Dim LineNr As Integer
        LineNr = Get_LineNr(DeviceNr, DbError)
        If DbError Then Exit Function
        ' Any positive line number counts as still attached, so nothing is deleted.
        If LineNr > 0 Then
            Delete_OnlineCmd_Device = True
            Exit Function
        End If

        Dim TableName As String, Where As String, stmt As String
        TableName = "quadalin.OnlineCmd_Failed"
        ' One Where serves both tables so they are filtered the same way. OnlineCmd_Failed is
        ' cleared first, and if that delete fails OnlineCmd is left untouched and the result is
        ' False.
        Where = "where DeviceNr=" & DeviceNr
        stmt = using2S("delete from # #", TableName, Where)
        If Not SQL_ExecDeleteStatement(TableName, , , stmt, 100, Updated, , , DoCommit) Then Exit Function
        TableName = "quadalin.OnlineCmd"
        stmt = using2S("delete from # #", TableName, Where)
        If Not SQL_ExecDeleteStatement(TableName, , , stmt, 100, Updated, , , DoCommit) Then Exit Function

        Delete_OnlineCmd_Device = True
    End Function

    ''' <summary>
    ''' Classifies a two-character device type code. Types 0A and 0B count only when
    ''' IncludeModemDevices is True, and that parameter defaults to False. The listed codes return
    ''' True, and any other code returns the default False. Send_OnlineCmd uses this for SZ to
    ''' decide whether a device is served through the online path.
    ''' </summary>
    Public Function Device_IsOnline2Device(DeviceTyp2 As String, Optional IncludeModemDevices As Boolean = Nothing) As Boolean
        Select Case DeviceTyp2
            Case "0A", "0B"                                             'TR320_Controller,  TR320_Stationsmodul
                Device_IsOnline2Device = IncludeModemDevices
            Case "11",                                                  'RCV2_Ausgabe
                 "12",                                                  'RCV4_Ausgabe
                 "13",                                                  'RCV2_Eingabe_4LB_2L
                 "15",                                                  'RLV2_Lager
                 "16",                                                  'RLV4_Lager
                 "18",                                                  'RCV2_2LB_2L
                 "22",                                                  'FI32_FingerprintLeser
                 "32",                                                  'ExternerAusgabeleser_RFID weiss-grüner Drucknopf
                 "34",                                                  'ExternerEingabeleser_RFID
                 "36",                                                  'FI32WT_FingerprintLeser mit Transponder
                 "3C",                                                  'eBS_Reader
                 "3E",                                                  'RLV4_2S_Lager Lese- und Schließgeräte
                 "3F",                                                  'LoraGateway
                 "4B",                                                  'Wifi-Gateway
                 "4F"                                                   'Net-Gateway
                Device_IsOnline2Device = True
        End Select
    End Function

    ''' <summary>
    ''' A narrower test than Device_IsOnline2Device: only codes 22, 4B and 4F return True, and any
    ''' other code returns False.
    ''' </summary>
    Public Function Device_IsOnline2IpDevice(DeviceTyp2 As String) As Boolean
        Select Case DeviceTyp2
            Case "22",                                                  ' FI32_FingerprintLeser
                "4B",                                                   ' Wifi-Gateway
                "4F"                                                    ' Net-Gateway
                Device_IsOnline2IpDevice = True
        End Select
    End Function

    ''' <summary>
    ''' When ONLINE2 and intelligent transmission mode are both on, queues an "SI" command for every
    ''' Devices row of type 3F with Status 1. DbError is set only by the count query. A failed read
    ''' or send just stops the loop.
    ''' </summary>
    Public Sub Send_ITTSync(ByRef DbError As Boolean)
        If ELSLINE_ONLINE2 Then
            If Not PRO_TRSMODE_INTELLIGENT Then Exit Sub

            Dim xCount As Integer, lCount As Integer, LoraNr As Integer, xRecCount As Integer
            Dim TableName As String, FieldNames As String, stmt As String
            Dim FieldValues(,) As String, cVals As Integer, DbValue As Boolean

            TableName = "quadalin.Devices"
            stmt = "where DeviceTyp = '3F' and Status=1"                'nur online-Loras
            ' The count is taken first only to size the result array for ReadXRowsXFields.
            xCount = Get_Count(TableName, stmt, 0, DbError)
            If DbError Then Exit Sub

            If xCount = 0 Then Exit Sub

            FieldNames = "DeviceNr"
            cVals = 1
            ' ReDim to (xCount, 1) allows indexes 0..xCount and 0..1, so rows 1..xCount and field
            ' column 1 fit.
            ReDim FieldValues(xCount, cVals)
            If Not ReadXRowsXFields(TableName, FieldNames, stmt, "", cVals, xCount, FieldValues, 0, xRecCount, DbValue) Then Exit Sub

            ' The loop runs to xRecCount, the number of rows actually read, not to the earlier
            ' count.
            For lCount = 1 To xRecCount
                LoraNr = valI(FieldValues(lCount, 1))
                ' The literal "null" parameter makes Send_OnlineCmd write an SQL null. DoCommit
                ' True commits each SI command on its own, and the first failure leaves the
                ' remaining devices without a command.
                If Not Send_OnlineCmd("SI", LoraNr, 0, "null", True) Then Exit Sub
            Next
            Erase FieldValues
        End If
    End Sub

    ''' <summary>
    ''' Removes pending BL commands from both OnlineCmd_Failed and OnlineCmd whose Parameter starts
    ''' with the given transponder prefix. Send_OnlineCmd calls it before queuing a new BL, so older
    ''' ones for the same transponder are dropped.
    ''' </summary>
    Private Function Delete_BLOnlineCmd_Transponder(tTypSNr10 As String, DoCommit As Boolean) As Boolean
        Dim DbError As Boolean, Updated As Boolean

        If Not ELSLINE_ONLINE2 Then
            Delete_BLOnlineCmd_Transponder = True
            Exit Function
        End If

        Dim cParameter As String, TableName As String, Where As String, stmt As String

        ' Under USE_FBSQL the column name is wrapped by AddChr34. Otherwise the bare name
        ' Parameter is used.
        If USE_FBSQL Then cParameter = AddChr34("Parameter") Else cParameter = "Parameter"
        TableName = "quadalin.OnlineCmd_Failed"
        ' This is a prefix match: a prefix "ABC" becomes Parameter like 'ABC%', so any parameter
        ' that starts with that text matches.
        Where = using2S("where Kommando='BL' and # like '#%'", cParameter, tTypSNr10)
        stmt = using2S("delete from # #", TableName, Where)
        If Not SQL_ExecDeleteStatement(TableName, , , stmt, 100, Updated, , , DoCommit) Then Exit Function
        TableName = "quadalin.OnlineCmd"
        stmt = using2S("delete from # #", TableName, Where)
        If Not SQL_ExecDeleteStatement(TableName, , , stmt, 100, Updated, , , DoCommit) Then Exit Function

        Delete_BLOnlineCmd_Transponder = True
    End Function

    ''' <summary>
    ''' Sets status stat ("1" or another value) on each device named in the file drop list of cbData
    ''' and asks the user to confirm first. If the user confirms, it updates every device with
    ''' SetDeviceStatus inside one transaction and queues R1, RD or SZ online commands. Each
    ''' drop-list entry must end in "_type_number", the format built for list keys in
    ''' Get_OnOrOfflineDevicesShort_lv1. It returns False on cancel, on an empty or missing drop
    ''' list, or on any database error.
    ''' </summary>
    Public Function Device_Status_Aendern(ByVal lv2 As skctrl4.ctrl_lv, ByVal cbData As DataObject, _
                                          ByVal stat As String, ByVal SourceTyp As String, _
                                          ByVal SourceDeviceNr As String, ByVal DoUpdDevAen As Boolean, _
                                          Optional ByVal ZuordnungAendern As Boolean = Nothing) As Boolean
        Dim DbError As Boolean, BitMaskError As Boolean, StatusChanged As Boolean, LineNrError As Boolean
        Dim ProgFlag As MsgBoxStyle
        Dim BD As Boolean, xBD1 As Boolean, xBD2 As Boolean, ChangeZuo As Boolean, v10_ChangeOnline As Boolean
        Dim SourceDevTyp As String
        Dim ok As Boolean
        Dim i As Integer, j As Integer, aw As Integer, xCount As Integer, xLineNrBefore As Integer
        Dim upd As Boolean, IsSingleDevice As Boolean
        Dim s As String, xDeviceTyp As String, SourceDeviceName As String, DeviceDesc As String, xDeviceNr As String = "", xSlctCmd As String
        Dim FldArray() As String, fldcount As Integer
        Dim Infotext As String = "", Infotext2 As String, Infotext3 As String, InfotextAw As String
        Dim xDeviceNrStat() As String, xDeviceNams() As String
        Dim DevDwnNr() As Integer, DevDwnLineNr() As Integer
        Dim xDeviceTypNr As Integer, s1 As String, s2 As String, s0 As String
        Dim ItmLv2 As ListViewItem, stat0 As String

        ' SourceTyp "0" together with SourceDeviceNr "0" marks a bulk call. In that case no
        ' confirmation box is shown and control goes straight to MsgBoxOK.
        IsSingleDevice = Not (SourceTyp = "0" And SourceDeviceNr = "0")
        If IsSingleDevice Then
            ' An empty SourceDeviceNr skips the source lookups and leaves Infotext empty, but the
            ' confirmation box is still shown.
            ok = SourceDeviceNr <> ""
            If ok Then
                SourceDevTyp = DEVICE1.Get_DeviceTypDesc(SourceTyp, DbError)
                If DbError Then Exit Function
                SourceDeviceName = DEVICE1.Get_DeviceDesc(SourceDeviceNr, DbError)
                If DbError Then Exit Function
                Infotext = using1S(LG(1003), Format2(SourceDevTyp, SourceDeviceName)) & vbNewLine
                ' The extra warning and the No-default button apply only in intelligent mode when
                ' the source type is "FF".
                v10_ChangeOnline = (PRO_TRSMODE_INTELLIGENT AndAlso SourceTyp = "FF")
            End If
        End If
        ' Without a file drop list, or with an empty one, the function beeps and returns False.
        If Not cbData.ContainsFileDropList Then BeepZ() : Exit Function

        Dim xtrCombList As Specialized.StringCollection, xstr As String
        Dim farr() As String, fl_ub As Integer

        xtrCombList = cbData.GetFileDropList()
        xCount = xtrCombList.Count
        If xCount = 0 Then BeepZ() : Exit Function

        If IsSingleDevice Then
            If xCount = 1 Then
                xstr = cbData.GetFileDropList()(0)
                ' Parsing from the end lets NodeKey contain underscores. For example, "node_3F_12"
                ' splits into three parts, fl_ub is 2, the type is "3F" and the number is "12".
                farr = Split(xstr, "_", , CompareMethod.Text)
                fl_ub = UBound(farr)
                xDeviceTyp = farr(fl_ub - 1)
                xDeviceNr = farr(fl_ub)
                SourceDevTyp = DEVICE1.Get_DeviceTypDesc(xDeviceTyp, DbError)
                If DbError Then Exit Function
                SourceDeviceName = DEVICE1.Get_DeviceDesc(xDeviceNr, DbError)
                If DbError Then Exit Function
                InfotextAw = Format2(SourceDevTyp, SourceDeviceName)
                If stat = "1" Then
                    Infotext &= using1S(LG(995), InfotextAw)
                Else
                    Infotext &= using1S(LG(996), InfotextAw)
                End If
                If v10_ChangeOnline Then
                    ' The type is searched as a quoted token inside the literal list. A match
                    ' therefore needs AddHk to produce the same quoted form, such as '3F'.
                    If InStr("'21','22','36','3F','41','49','4B','4D','4F'", AddHk(xDeviceTyp), CompareMethod.Text) > 0 Then
                        Infotext &= vbNewLine & vbNewLine & Format2(LG(1521), LG(517) & " : " & AddHdLR(LG(1373)))
                        Infotext &= vbNewLine & using1S(LG(1522), els4F.lblTitle.Text)
                        ' DefaultButton2 makes No the preselected answer when a listed device type
                        ' is affected.
                        ProgFlag = MsgBoxStyle.DefaultButton2
                    End If
                End If
                ' Yes skips the multi-device prompt below by jumping to MsgBoxOK. Any other answer
                ' returns False before anything is changed.
                If MsgBox1(Infotext, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or ProgFlag) = MsgBoxResult.Yes Then GoTo MsgBoxOK
                Exit Function
            End If
            ' From here on, more than one entry was dropped, so the message names the window title
            ' instead of a single device.
            If stat = "1" Then
                Infotext &= using1S(LG(263), els4F.lblTitle.Text)
            Else
                Infotext &= using1S(LG(264), els4F.lblTitle.Text)
            End If
            If v10_ChangeOnline Then
                Infotext2 = ""
                Infotext3 = ""
                ' Collects the names of the affected devices of the listed types, separated by ",
                ' ". j counts them, starting from its default 0, and chooses between the
                ' single-device text LG(1522) and the plural text LG(1523).
                For i = 1 To xCount
                    xstr = xtrCombList(i - 1)
                    farr = Split(xstr, "_", , CompareMethod.Text)
                    fl_ub = UBound(farr)
                    xDeviceTyp = farr(fl_ub - 1)
                    If InStr("'21','22','36','3F','41','49','4B','4D','4F'", AddHk(xDeviceTyp), CompareMethod.Text) > 0 Then
                        Infotext3 = farr(fl_ub)
                        InfotextAw = DEVICE1.Get_DeviceDesc(Infotext3, DbError)
                        If DbError Then Exit Function
                        j = j + 1
                        If Infotext2 = "" Then
                            Infotext2 = InfotextAw
                        Else
                            Infotext2 &= ", " & InfotextAw
                        End If
                    End If
                Next
                If j > 0 Then
                    Infotext &= vbNewLine & vbNewLine & Format2(LG(1521), LG(517) & " : " & AddHdLR(LG(1373)))
                    If j = 1 Then
                        Infotext &= vbNewLine & using1S(LG(1522), Infotext2)
                    Else
                        Infotext &= vbNewLine & using1S(LG(1523), Infotext2)
                    End If
                    ProgFlag = MsgBoxStyle.DefaultButton2
                End If
            End If
            If MsgBox1(Infotext, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or ProgFlag) <> MsgBoxResult.Yes Then Exit Function
        End If
MsgBoxOK:
        ' ZuordnungAendern defaults to False. When True, the assignment change with "X1" or "X0"
        ' runs before any status update, and its failure aborts the whole operation.
        If ZuordnungAendern Then
            Dim kst As String
            If stat = "1" Then kst = "X1" Else kst = "X0"
            If Not HANDHELD1.Device_Zuordnung_Aendern(cbData, kst, "") Then Exit Function
        End If

        ' Both arrays are used 1-based. For stat "1", DevDwnNr holds each device's target line and
        ' DevDwnLineNr stays 0. For any other stat, DevDwnNr is -1 and DevDwnLineNr holds the
        ' device's line before the change.
        ReDim DevDwnNr(xCount), DevDwnLineNr(xCount)
        If stat = "1" Then
            For i = 1 To xCount
                ' With more than one line, a device keeps its current line, and only when it has
                ' none (0) is Select_LineNr asked. With a single line, LineArray(1) is used
                ' directly.
                If LINE1.xLineCount > 1 Then
                    xstr = xtrCombList(i - 1)
                    farr = Split(xstr, "_", , CompareMethod.Text)
                    fl_ub = UBound(farr)
                    xDeviceNr = farr(fl_ub)
                    DevDwnNr(i) = Get_LineNr(valI(xDeviceNr), DbError)
                    If DbError Then Exit Function
                    If DevDwnNr(i) = 0 Then
                        DevDwnNr(i) = LINE1.Select_LineNr(valI(xDeviceNr), "", "", DbError, LineNrError)
                        If (DbError Or LineNrError) Then Exit Function
                    End If
                Else
                    DevDwnNr(i) = LINE1.LineArray(1)
                End If
            Next
        Else
            ' The current line is captured before SetDeviceStatus can clear it. Send_OnlineCmd
            ' falls back to this LineNrBefore when Get_LineNr later returns 0, so the commands
            ' still reach the old line.
            For i = 1 To xCount
                xstr = xtrCombList(i - 1)
                farr = Split(xstr, "_", , CompareMethod.Text)
                fl_ub = UBound(farr)
                xDeviceNr = farr(fl_ub)
                DevDwnLineNr(i) = Get_LineNr(valI(xDeviceNr), DbError)
                If DbError Then Exit Function
                DevDwnNr(i) = -1
            Next
        End If

        For i = 1 To xCount
            xstr = xtrCombList(i - 1)
            farr = Split(xstr, "_", , CompareMethod.Text)
            fl_ub = UBound(farr)
            xDeviceTyp = farr(fl_ub - 1)
            xDeviceNr = farr(fl_ub)
            ' List items are keyed "D-type-number". A dropped device without a matching item is
            ' skipped, and its status is not changed.
            xSlctCmd = using2S("D-#-#", xDeviceTyp, xDeviceNr)
            If Not lv2.ItemExists(xSlctCmd) Then Continue For
            ItmLv2 = lv2.ListItems.Item(xSlctCmd)
            ' DoCommit False keeps every update in one open transaction. The first failure sets
            ' DbError and stops the loop, so later devices are not touched.
            If Not SetDeviceStatus(ItmLv2, valI(xDeviceNr), valI(stat), DevDwnNr(i), bediener, mandant.MandantNr, DoUpdDevAen, False, StatusChanged) Then DbError = True : Exit For
            ' A device counts as changed when its status really changed, or always when switching
            ' on. The per-device R1 is queued only for multi-device drops, inside the same
            ' transaction.
            If StatusChanged Or stat = "1" Then
                If xCount > 1 Then Call Send_OnlineCmd("R1", valI(xDeviceNr), 0, stat, False, DevDwnLineNr(i))
                ChangeZuo = True
            End If
        Next

        ' Rollback discards the status updates and the R1 rows queued in the loop, and the
        ' function returns False.
        If DbError Then
            Call Rollback()
        Else
            ' When nothing changed, no commit is issued, yet the function still returns True.
            If ChangeZuo Then
                If Not Commit() Then Call Rollback() : Exit Function
                ' After the main commit, a single device gets RD, plus SZ when switched on, each
                ' committed on its own. Several devices get one R1 with DeviceNr 0, which
                ' Send_OnlineCmd sends to every line.
                If xCount = 1 Then
                    ' xDeviceNr still holds the number parsed in the last loop pass, which for a
                    ' single entry is that device.
                    Call Send_OnlineCmd("RD", valI(xDeviceNr), 0, "null", True, DevDwnLineNr(1))
                    If stat = "1" Then
                        Call Send_OnlineCmd("SZ", valI(xDeviceNr), 0, "null", True, DevDwnLineNr(1))
                    End If
                Else
                    Call Send_OnlineCmd("R1", 0, 0, "null", True)
                End If
            End If
            Erase DevDwnLineNr
            Erase DevDwnNr
            ItmLv2 = Nothing
            Device_Status_Aendern = True
        End If
    End Function


    ''' <summary>
    ''' Compares the stored status with stat. If they are equal, it optionally records a change
    ''' entry and returns without updating, leaving StatusChanged False. Otherwise it updates
    ''' Status, LineNr and the last-change fields in quadalin.Devices. When switching to 0 it purges
    ''' queued commands, then clears OnlineStat and refreshes the list item. DoCommit is handed to
    ''' every write, so callers choose whether each call commits.
    ''' </summary>
    Public Function SetDeviceStatus(ByVal ItmLv2 As ListViewItem, _
                                    ByVal DeviceNr As Integer, _
                                    ByVal stat As Integer, _
                                    ByVal LineNr As Integer, _
                                    ByVal uid As String, _
                                    ByVal MandantNr As Integer, _
                                    ByVal DoUpdDevAen As Boolean, _
                                    ByVal DoCommit As Boolean, _
                                    ByRef StatusChanged As Boolean) As Boolean
        Dim DbError As Boolean, LineNrError As Boolean, ChangeOK As Boolean, DwnFail As Boolean
        Dim s As String, stmt As String, Infotext As String
        Dim DeviceTyp As String, DevStat As Integer
        ' Reset first, so every early exit reports no change to the caller.
        StatusChanged = Nothing
        DevStat = Get_Device_Status(DeviceNr, DbError)
        If DbError Then Exit Function
        ' An unchanged status only writes a change entry through Update_DeviceAenderung when
        ' DoUpdDevAen is set. Its result becomes the return value.
        If DevStat = stat Then
            If DoUpdDevAen Then
                DeviceTyp = DEVICE1.Get_DeviceTyp(DeviceNr, DbError)
                If DbError Then Exit Function
                Dim Devicebez As String
                Devicebez = DEVICE1.Get_LeserName20(DeviceNr)
                ChangeOK = DEVICE1.Update_DeviceAenderung(DeviceTyp, DeviceNr, Devicebez, uid, MandantNr, DoCommit)

            Else
                ChangeOK = True
            End If
            SetDeviceStatus = ChangeOK
            Exit Function
        End If
        stmt = "quadalin.Devices"
        s = "update " & stmt & " "
        s &= "set Status=" & stat & ","
        DeviceTyp = DEVICE1.Get_DeviceTyp(DeviceNr, DbError)
        If DbError Then Exit Function
        ' Types 04 to 09 and the programming devices always get LineNr 0. Other types store LineNr
        ' when switched on. When switched off, they get 0 only if neither MultiLine nor SingleLine
        ' is set, and otherwise keep their stored line. DwnFail only marks a mismatch between the
        ' passed LineNr and this rule.
        Select Case DeviceTyp
            Case "04", "05", "06", "07", "08", "09"
                If LineNr > 0 Then DwnFail = True
                s &= "LineNr=0,"
            Case "0E", "31", "33", "35", "3D", "FF"                                 ' Programmiergeräte
                If LineNr > 0 Then DwnFail = True
                s &= "LineNr=0,"
            Case Else
                ' For example, stat 1 with LineNr 2 appends "LineNr=2,", while stat 1 with LineNr
                ' 0 still writes 0 and sets DwnFail.
                If stat = 1 Then
                    If LineNr < 1 Then DwnFail = True
                    s &= "LineNr=" & LineNr & ","
                Else
                    If Not (LINE1.MultiLine Or LINE1.SingleLine) Then
                        If LineNr > 0 Then DwnFail = True
                        s &= "LineNr=0,"
                    End If
                End If
        End Select
        ' The mismatch is shown only in debug mode, and the update goes ahead either way.
        If DwnFail AndAlso DO_DEBUGMODE Then
            MsgBox1(using1I("LineNr=(#)-Error in function SetDeviceStatus()", LineNr), MsgBoxStyle.Exclamation)
        End If
        s &= "LetzteAenderung_am=now(*), "
        s &= "LetzteAenderung_von=" & AddHk(bediener)
        s &= "where DeviceNr=" & DeviceNr
        ' This log text is the reader name followed by LG(187) formatted with the new status. It
        ' is handed to SQL_ExecUpdateStatement together with uid and MandantNr.
        Infotext = DEVICE1.Get_LeserName20(DeviceNr) & " : "
        Infotext = AddByComma(Infotext, using1I(LG(187), stat))                      ' Status geändert
        If Not SQL_ExecUpdateStatement(TBL_LESER, DeviceTyp, Infotext, s, , DbError, uid, MandantNr, DoCommit) Then Exit Function
        ' Runs after the status update. If the purge fails, the function returns False with
        ' StatusChanged still False although the update was already executed, so a caller using
        ' DoCommit False should roll back.
        If stat = 0 Then                                                ' Device platz für Transponderabbuchung freimachen
            If Not Delete_OnlineCmd_Device(DeviceNr, DoCommit) Then Exit Function
        End If
        ' The result is ignored, and OnlineStat is cleared for both switching on and switching
        ' off.
        Delete_OnlineStat_Device(DeviceNr, DoCommit)
        ' The list view row is refreshed only when the caller passed an item, as
        ' Device_Status_Aendern does.
        If ItmLv2 IsNot Nothing Then Refresh_Device_lv12(Nothing, ItmLv2, False)
        StatusChanged = True
        SetDeviceStatus = True
    End Function

    ''' <summary>
    ''' Maps the OnlineStat Status field to display text. Empty, including the null written by
    ''' Delete_OnlineStat_Device, gives AddHdLR(LG(1367)). "FFFF" gives LG(351). Any other value is
    ''' returned unchanged.
    ''' </summary>
    Public Function Get_OnlineStat(DeviceNr As Integer, ByRef Get_FieldError As Boolean) As String
        Dim s As String, TableName As String, FieldName As String, Where As String
        TableName = "quadalin.OnlineStat"
        FieldName = "Status"
        Where = "where DeviceNr=" & DeviceNr
        s = Get_Field(TableName, FieldName, Where, Get_FieldError)
        If s = "" Then
            Get_OnlineStat = AddHdLR(LG(1367))
        ElseIf s = "FFFF" Then                                  ' waiting for response from Online-DataCenter
            Get_OnlineStat = LG(351)
        Else                                                ' response from Online-DataCenter exists
            Get_OnlineStat = s
        End If
    End Function

    ''' <summary>
    ''' Returns the stored Version, or LG(351) when the field is empty, the same text that
    ''' Get_OnlineStat uses for a pending status.
    ''' </summary>
    Public Function Get_OnlineVersion(DeviceNr As Integer, ByRef Get_FieldError As Boolean) As String
        Dim s As String, TableName As String, FieldName As String, Where As String
        TableName = "quadalin.OnlineStat"
        FieldName = "Version"
        Where = "where DeviceNr=" & DeviceNr
        s = Get_Field(TableName, FieldName, Where, Get_FieldError)
        If s = "" Then                                      ' no response from Online-DataCenter
            Get_OnlineVersion = LG(351)
        Else                                                ' response from Online-DataCenter
            Get_OnlineVersion = s
        End If
    End Function

    ''' <summary>
    ''' add LINE*_CHECKCMD to Atoms
    ''' </summary>
    ''' <remarks>This atoms indicate, that the line has new commands for sending</remarks>
    Private Sub AddLineCmdAtom(LineNr As Integer)
        Dim Atom As Short, WrkAtomStr As String
        ' vbNullChar terminates the string passed to the Win32 atom functions.
        WrkAtomStr = using1I("LINE_#_CHECKCMD", LineNr) & vbNullChar
        Atom = GlobalFindAtom(WrkAtomStr)
        ' GlobalFindAtom returns 0 when the name is absent. Adding only then keeps repeated calls
        ' from raising the atom's reference count.
        If Atom = 0 Then
            Atom = GlobalAddAtom(WrkAtomStr)
        End If
    End Sub

    ''' <summary>
    ''' Queues one command for devices, handhelds and online lines. Per command, it sets ItemCount
    ''' (the value stored in each OnlineCmd row) and three flags. aRechte writes program flags with
    ''' Write_ProgFlag, nRechte writes handheld commands, and DevDwn skips the online path. Unless
    ''' skipped, it inserts one OnlineCmd row per target line and flags that line with an atom. With
    ''' DoCommit False, the caller owns commit and rollback.
    ''' </summary>
    Public Function Send_OnlineCmd(kommando As String, DeviceNr As Integer, StammNr As Integer, parameter As String, _
    DoCommit As Boolean, Optional LineNrBefore As Integer = 0, Optional BlacklistDone As Boolean = False) As Boolean
        Dim DbError As Boolean, DevDwn As Boolean, LineNrError As Boolean, HandheldUsed As Boolean, HandheldNr As Integer
        Dim InsertError As Boolean
        Dim DevCount As Integer, xDeviceNr As Integer, ItemCount As Integer, Alle As Boolean
        Dim RechteStr As String, DeviceTyp As String, LineNr As Integer, FirstItem As Integer, LastItem As Integer
        Dim WrkStmt As String, TableName As String, s As String, WrkTransponder As String, Infotext As String
        Dim aRechte As Boolean, nRechte As Boolean
        Dim ZuoDev As ZuoDeviceType
        ZuoDev.Initialize()
        ' Commands that do not override it store ItemCount 3.
        ItemCount = 3

        If DeviceNr > 0 Then
            ' Only a positive DeviceNr is looked up. A programmer assignment routes the command to
            ' its handheld only, and a modem assignment also keeps it off the online path.
            Call Get_Device_Zuordnung(DeviceNr, ZuoDev, DbError)
            If DbError Then GoTo CmdEnd
            If ZuoDev.IsProgramer Then
                HandheldNr = ZuoDev.DeviceNr
                HandheldUsed = True
                DevDwn = True
            ElseIf ZuoDev.IsModem Then
                DevDwn = True
            End If
        End If

        Select Case kommando
            ' Cases with an empty body keep the defaults: no flag or handheld writes and ItemCount
            ' 3. They are queued online unless the assignment set DevDwn.
            Case "BL" ' blacklist ' Deletes an online cmd
            Case "CS" ' Change Stamm
            Case "CT" ' ChangeZuoDeviceTyp
            Case "DD" ' Delete Device
                ' Devices with a programmer assignment get handheld commands. DeviceNr is then
                ' forced to 0, so the handheld commands are written with DeviceNr 0.
                nRechte = HandheldUsed
                DeviceNr = 0                                    ' do not send ZZ to online clients
                DevDwn = True
            Case "DI" ' Delete all Ios of Device
                nRechte = True
                DevDwn = True
            Case "DN" ' DeviceNr
                nRechte = HandheldUsed
                DevDwn = True
            Case "DS" ' Delete all Standleitungen of Device
                nRechte = True
            Case "ED" ' EncDesEnable
                ItemCount = 1
            Case "FE" ' FullEnable ' Delete Common Error
                nRechte = True
            Case "FN" ' FirmwareNr
            Case "GU" ' Get Ueberspielflag Zuotab
                aRechte = True
                ' GU always writes program flags, but handheld commands only when the parameter is
                ' not "GU" itself.
                nRechte = Not (parameter = "GU")
            Case "PR" ' Read Program from Handheld
                ItemCount = 1
            Case "R1" ' Refresh Devicedata
                ItemCount = 2
            Case "R2" ' Refresh Devicedata
                ItemCount = 2
            Case "R3" ' Refresh Devicedata
                ItemCount = 2
            Case "RD" ' read one cmd from Device
                ' If Get_Handhelds_hDevice_04 fails, the command aborts with DbError set. RD
                ' stores ItemCount 1 when no positive device is named and 2 otherwise.
                If Not Get_Handhelds_hDevice_04() Then DbError = True : GoTo CmdEnd
                ItemCount = 2
                If DeviceNr <= 0 Then ItemCount = 1
            Case "RL" ' Refresh Linedata
                ItemCount = 1
            Case "SI" ' Send to Device ITS System ID
                ItemCount = 1
            Case "SF" ' Send to Device User Function
                ItemCount = 1
            Case "SN" ' SendNr 42xx
                nRechte = True
                DevDwn = True
            Case "SZ" ' send to Device ZuoTab
                ' SZ for DeviceNr 0 goes to the handhelds. For a specific device, types that
                ' Device_IsOnline2Device rejects (modem types excluded) stay off the online path.
                nRechte = DeviceNr = 0
                If Not nRechte Then
                    DeviceTyp = DEVICE1.Get_DeviceTyp(DeviceNr, DbError)
                    If DbError Then GoTo CmdEnd
                    If Not Device_IsOnline2Device(DeviceTyp) Then DevDwn = True
                End If
                ItemCount = 2
            Case "TU" ' Transponder Update
                ItemCount = 1
            Case "UM" ' Check UpdateFlag
                ItemCount = 1
            Case "XX" ' Refresh Devicedata immediately
                ItemCount = 2
            Case "YY" ' DeviceVersionNr
                ' For YY the parameter carries the handheld number, so only that handheld receives
                ' the command.
                HandheldNr = valI(parameter)
                nRechte = True
                DevDwn = True
            Case "ZE" ' Eigenkontrollen zu allen Benutzern am Gerät löschen
                nRechte = True
            Case "ZZ" ' send to Device Zutrittsberechtigungen
                ItemCount = 2
            Case "ZU" ' send to Device Zuordnung
                ' ZU with DeviceNr 0 writes both program flags and handheld commands. For a
                ' specific device, handheld commands are written only when a programmer assignment
                ' was found.
                aRechte = DeviceNr = 0
                nRechte = HandheldUsed Or aRechte
            Case Else
                ' An unknown command shows a debug message and jumps to CmdEnd with DbError False.
                ' The function therefore returns True, after a commit if DoCommit is set.
                MsgBoxDbg("Unknown command """ & kommando & """ in function Send_OnlineCmd", MsgBoxStyle.Exclamation, "ELS4 <Internal error>")
                GoTo CmdEnd
        End Select

        ' GU with G+ or G- flags only devices of types 11, 12 and 13 with rights for the StammNr.
        ' Other GU parameters flag the remaining devices. Every other command flags all devices
        ' with rights, except in intelligent mode without BlacklistDone, where the listed online
        ' types are filtered.
        If aRechte Then
            If kommando = "GU" Then
                TableName = "quadalin.VDevice_Rechte"
                Select Case parameter
                    Case "G+", "G-"
                        'WrkStmt ist identisch mit LESER.GET_NOT_ALLOWED_TO_LOCKSYSTEM
                        WrkStmt = using2S("select DeviceNr from # where StammNr=#", TableName, StammNr)
                        WrkStmt &= using1S(" and DeviceTyp in (#)", "'11','12','13'")
                        If Not Write_ProgFlag(0, WrkStmt, False) Then
                            DbError = True
                            GoTo CmdEnd
                        End If
                        GoTo NextStmt
                    Case Else
                        ' In intelligent mode a device of a listed type is flagged only when ST_S2
                        ' is null, while devices of other types are always flagged.
                        If PRO_TRSMODE_INTELLIGENT Then
                            WrkStmt = using2S("select DeviceNr from # where StammNr=#", TableName, StammNr)
                            WrkStmt &= using1S(" and (ST_S2 is null or not DeviceTyp in (#))", "'11','12','13','21','22','36','3F','41','49','4B','4D','4F'")
                        Else
                            WrkStmt = using2S("select DeviceNr from # where StammNr=#", TableName, StammNr)
                            WrkStmt &= using1S(" and not DeviceTyp in (#)", "'11','12','13'")
                        End If
                        If Not Write_ProgFlag(0, WrkStmt, False) Then
                            DbError = True
                            GoTo CmdEnd
                        End If
                End Select
            Else
                If PRO_TRSMODE_INTELLIGENT And Not BlacklistDone Then
                    WrkStmt = using2S("select DeviceNr from # where StammNr=#", "quadalin.VDevice_Rechte", StammNr)
                    WrkStmt &= using1S(" and (ST_S2 is null or not DeviceTyp in (#))", "'21','22','36','3F','41','49','4B','4D','4F'")
                Else
                    WrkStmt = using2S("select DeviceNr from # where StammNr=#", "quadalin.Device_Rechte", StammNr)
                End If
                If Not Write_ProgFlag(0, WrkStmt, False) Then
                    DbError = True
                    GoTo CmdEnd
                End If
            End If
        End If
NextStmt:
        If nRechte Then
            ' With no specific handheld, every handheld in hDevice_04(1..HandheldCount_04) gets
            ' the command. The first write failure aborts the whole call.
            If HandheldNr = 0 Then
                For DevCount = 1 To HandheldCount_04
                    If Not Write_HandheldCmd(kommando, hDevice_04(DevCount), DeviceNr, StammNr, parameter, False) Then
                        DbError = True
                        GoTo CmdEnd
                    End If
                Next
            Else
                If Not Write_HandheldCmd(kommando, HandheldNr, DeviceNr, StammNr, parameter, False) Then
                    DbError = True
                    GoTo CmdEnd
                End If
            End If
        End If
        ' The online-client part runs only when ONLINE2 is on and no rule above routed the command
        ' to handhelds or modems.
        If Not ELSLINE_ONLINE2 Or DevDwn Then GoTo CmdEnd

        '======================================================================
        '  Online-Client
        '======================================================================
        If kommando = "BL" Then                                     ' Deletes an online cmd
            ' The first 10 characters of the parameter serve as the transponder prefix whose older
            ' BL commands are removed before the new one is queued.
            WrkTransponder = Mid(parameter, 1, 10)
            If Not Delete_BLOnlineCmd_Transponder(WrkTransponder, False) Then DbError = True : GoTo CmdEnd
        End If

        If kommando = "R2" Then                                     ' AreaDefaultVorgabe geändert
            ' R2 aimed directly at a line (negative DeviceNr) is queued as RD.
            If DeviceNr < 0 Then kommando = "RD"
        End If

        ' DeviceNr 0 means broadcast (LineNr -1). A negative DeviceNr addresses a line directly:
        ' for example, -3 gives LineNr 3, and the row stores DeviceNr 0. A positive DeviceNr uses
        ' the device's line, then LineNrBefore.
        If DeviceNr = 0 Then
            LineNr = -1
        ElseIf DeviceNr < 0 Then                                    ' negtive DeviceNr bedeutet direkter Versand
            LineNr = Math.Abs(DeviceNr)                                 'ist für sameLine LineNr wichtig
            DeviceNr = 0
        Else
            LineNr = Get_LineNr(DeviceNr, DbError)
            If DbError Then GoTo CmdEnd
            If LineNr = 0 Then
                ' A device without a line and without LineNrBefore gets no online row, yet the
                ' call still ends successfully.
                If Not LineNrBefore > 0 Then GoTo CmdEnd
                LineNr = LineNrBefore
            End If
        End If

        ' A broadcast walks LineArray(1..xLineCount). A single target writes its line into slot 0
        ' of LINE1.LineArray and walks only that slot.
        If LineNr = -1 Then
            FirstItem = 1
            LastItem = LINE1.xLineCount                             ' send to all Clients
        Else
            FirstItem = 0                                           ' send only to Device Client
            LastItem = 0
            LINE1.LineArray(0) = LineNr
        End If
        For DevCount = FirstItem To LastItem
            ' Under MSSQL the leading id value is omitted. Otherwise "null" fills the
            ' auto-increment column.
            If USE_MSSQL Then
                WrkStmt = ""                                        ' field is prepared for MSSql-Server
            Else
                WrkStmt = "null,"                                   ' Default for Autoinc
            End If
            WrkStmt &= ItemCount & "," & LINE1.LineArray(DevCount) & ",now(*),'" & kommando & "',"
            WrkStmt &= DeviceNr & ","
            WrkStmt &= StammNr & ","
            If parameter = "null" Then
                WrkStmt &= "null"
            Else
                WrkStmt &= AddHk(parameter)
            End If
            TableName = "quadalin.OnlineCmd"
            s = using2S("insert into # values(#)", TableName, WrkStmt)
            ' Inserts never commit on their own. The first failure stops the loop, and a line's
            ' atom is set only after its row was inserted.
            If Not SQL_ExecInsertStatement(TBL_ONLINE_CMD, , , s, , InsertError, , , False) Then DbError = True : Exit For
            Call AddLineCmdAtom(LINE1.LineArray(DevCount))
        Next
CmdEnd:
        ' Rollback and commit happen only with DoCommit. With DoCommit False an error is only
        ' reported by the False result, and the caller must roll back.
        If DbError Then
            If DoCommit Then Rollback()
        ElseIf DoCommit AndAlso Not Commit() Then
            Call Rollback()
        Else
            Send_OnlineCmd = True
        End If
    End Function

    ''' <summary>
    ''' Fills lv1 with offline (status 0) or online (status 1) devices of the listed reader types
    ''' from quadalin.VDevices. It first builds the column headers in the shared els4F.lvCol and
    ''' copies them to lv1. Which devices are excluded, and whether an area column is added, depend
    ''' on GetOffline and on the version flags. Each row key is NodeKey_type_number, the format
    ''' Device_Status_Aendern parses back.
    ''' </summary>
    Public Function Get_OnOrOfflineDevicesShort_lv1(NodeKey As String, _
                                                    GetOffline As Boolean, _
                                                    lv1 As skctrl4.ctrl_lv) As Boolean
        Dim DbError As Boolean, DbValue As Boolean, DeviceLine_Filled As Boolean, AreaLine_Filled As Boolean
        Dim DevNr As Integer, IconVal As Integer, RecCount As Integer
        Dim lv0 As skctrl4.ctrl_lv
        Dim FieldNames As String, FieldValues(,) As String, FieldCount As Integer
        Dim i As Integer, j As Integer, xJ As Integer, xI As Integer, xRecCount As Integer
        Dim DeviceTyp As String, MNr As String, w As Integer, DT2 As String, dtwerte As String
        Dim DeviceKey As String, TableName As String, Where As String, Order As String, stmt As String
        Dim ItemLv1 As ListViewItem

        ' lvCol is a scratch list view cleared on every call. Each SetColumnTag follows its Add
        ' and tags that new column.
        lv0 = els4F.lvCol
        lv0.Clear(True)

        lv0.Width = lv1.Width
        lv0.ColumnHeaders.Add(LG(120), CPixelsX(2100))          ' Geräte Beschreibung
        lv0.SetColumnTag("desc")

        If Not V10_VERSION Then
            lv0.ColumnHeaders.Add(LG(256), CPixelsX(1800))      ' Gerätetyp
            lv0.SetColumnTag("dtyp")
        End If

        ' The width is at least 1200 and grows by 105 per LeserNr digit. For example, LeserNrLen
        ' 14 gives 1470.
        lv0.ColumnHeaders.Add(leser, CPixelsX(MaxI(1200, LeserNrLen * 105)), HorizontalAlignment.Center)'Leser
        lv0.SetColumnTag("lesr")

        If ShowMandant Then
            lv0.ColumnHeaders.Add(LG(291), CPixelsX(705), HorizontalAlignment.Center)   ' MandantNr
            lv0.SetColumnTag("mndt")
        End If

        TableName = "quadalin.VDevices"
        ' This subquery selects devices assigned to a handheld (HandheldNr > 0) and is used in the
        ' NOT IN filters.
        stmt = using1S("select DeviceNr from # where HandheldNr >0", "quadalin.Device_Zuordnung")
        ' Offline: DEFAULT_ELS_VERSION and the plain case hide handheld devices. ONLINE2 with
        ' AUSSENSTELLEN hides devices assigned to 0A or 0B, ONLINE2 without it hides none, and
        ' both ONLINE2 cases add the area column. Online: ONLINE2 hides handheld devices.
        ' Otherwise nothing is hidden and the area column is added unless DEFAULT_ELS_VERSION.
        If GetOffline Then
            If DEFAULT_ELS_VERSION Then
                Where = using2S("where status=0 and DeviceTyp in (#) and not DeviceNr in (#)", _
                                  "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'", stmt)
            ElseIf ELSLINE_ONLINE2 Then
                If AUSSENSTELLEN Then
                    stmt = using2S("select DeviceNr from # where ZuoDeviceTyp in (#)", "quadalin.VDevice_Zuordnung2", "'0A','0B'")
                    Where = using2S("where status=0 and DeviceTyp in (#) and not DeviceNr in (#)", _
                                      "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'", stmt)
                Else
                    Where = using1S("where status=0 and DeviceTyp in (#)", _
                                                  "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'")
                End If
                AreaLine_Filled = True
                lv0.ColumnHeaders.Add(LG(1040), CPixelsX(1800)) ' Bereich
                lv0.SetColumnTag("area")
            Else
                Where = using2S("where status=0 and DeviceTyp in (#) and not DeviceNr in (#)", _
                                  "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'", stmt)
            End If
        Else
            If ELSLINE_ONLINE2 Then
                Where = using2S("where status=1 and DeviceTyp in (#) and not DeviceNr in (#)", _
                                              "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'", stmt)
            Else
                Where = using1S("where status=1 and DeviceTyp in (#)", _
                                              "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'")
                If Not DEFAULT_ELS_VERSION Then
                    AreaLine_Filled = True
                    lv0.ColumnHeaders.Add(LG(1040), CPixelsX(2100)) ' Bereich
                    lv0.SetColumnTag("area")
                End If
            End If
        End If

        ' CInt(True) is -1 in VB, so Abs yields 1. The description column becomes 1800 with the
        ' area column and 2100 without it.
        lv0.FitColumnWidth1(1, 2100 - Math.Abs(CInt(AreaLine_Filled)) * 300)

        lv0 = Nothing

        Call CopyColumnHeaders(els4F.lvCol, lv1)                ' copy lv0.columnHeaders to lv1.Columnheaders

        ' The count only sizes FieldValues, while xRecCount below holds the rows actually read.
        RecCount = Get_Count(TableName, Where, 1, DbError)
        If DbError Then Exit Function

        FieldCount = 8
        ReDim FieldValues(RecCount, FieldCount)
        FieldNames = "Beschreibung,DeviceNr,LeserNr,DeviceTyp,MandantNr,DT_Beschreibung,DX_C2,Max_Transponder"
        Order = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr,DeviceNr"
        CheckMandant = True
        ' If the read fails, the array is released and the function returns False, leaving lv1
        ' with only its new headers.
        If Not ReadXRowsXFields(TableName, FieldNames, Where, Order, FieldCount, RecCount, FieldValues, 100, xRecCount, DbValue) Then FieldValues = Nothing : Exit Function

        For xI = 1 To xRecCount
            DevNr = valI(FieldValues(xI, 2))
            IconVal = IconIdx_Device(FieldValues(xI, 4))
            ' For example, NodeKey "n", type "15" and number "7" give "n_15_7". The last two parts
            ' are what Device_Status_Aendern reads as type and number.
            DeviceKey = NodeKey & "_" & FieldValues(xI, 4) & "_" & FieldValues(xI, 2)
            ItemLv1 = lv1.ListItems.Add(DeviceKey, FieldValues(xI, 1), IconVal)
            If xI = 1 Then ItemLv1.Selected = False
            ' Rows whose MandantNr is "0" are drawn in QBColor(1), the blue of the QuickBasic
            ' palette.
            If FieldValues(xI, 5) = "0" Then ItemLv1.ForeColor = System.Drawing.ColorTranslator.FromOle(QBColor(1))
            If Not V10_VERSION Then
                ' Column 6 is replaced by the Check_XL result before it is combined with the
                ' SplitField value of DX_C2.
                FieldValues(xI, 6) = DEVICE1.Check_XL(FieldValues(xI, 4), FieldValues(xI, 6), FieldValues(xI, 8))
                ItemLv1.SubItems.Add(Format2(FieldValues(xI, 6), DEVICE1.SplitField(FieldValues(xI, 7), FieldValues(xI, 4))))
            End If
            ItemLv1.SubItems.Add(strSpaceS(FieldValues(xI, 3), LeserNrLen))
            If ShowMandant Then
                ItemLv1.SubItems.Add(FieldValues(xI, 5))
            End If
            If AreaLine_Filled Then
                ' The area text is read per row. A database error jumps to EndFct, so the function
                ' returns False with the rows added so far left in lv1.
                DT2 = Get_ZuoDevice_Desc(DevNr, DbError)
                If DbError Then GoTo EndFct
                ItemLv1.SubItems.Add(DT2)
            End If
        Next xI
        If lv1.View = View.List Then
            ' In list view, the width is half the control width (at least 140) minus 40, capped at
            ' 240. A width of 600 gives 240, and a width of 200 gives 100.
            lv1.Columns(0).Width = MinI(MaxI(140, (lv1.Width \ 2)) - 40, 240)
        End If

        Get_OnOrOfflineDevicesShort_lv1 = True
' Reached on success and on the area-lookup error, so the array and item references are released
' on both paths.
EndFct:
        FieldValues = Nothing
        ItemLv1 = Nothing
    End Function

End Module
