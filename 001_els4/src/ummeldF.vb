''' <summary>
''' Dialog that shows devices of a chosen set of types for one line, lets the user edit which other
''' devices are assigned to each of them in quadalin.IO_Device_Zuordnung, and stores two status bits
''' of the line in quadalin.Lines.LX_I1. SetAcmLine must run before the form loads, because Load and
''' the device queries read IsAcmLine, LineNr and TYP_UM_RDR that it sets. On Shown, Get_UmLeser
''' fills lvLeser and Get_UmStatus sets the two chkUM boxes; clicking an lvLeser row fills
''' lvLeserZuo through Get_UmFoLeser. Insert and delete from the lvLeserZuo context menu are
''' deferred through Timer1 into mZuo_InsertX and mZuo_DeleteX, which write the assignment table and
''' update both lists. Saved changes set ConfigChanged, which makes Unload write a journal entry
''' before it clears the lists and closes.
''' </summary>
Friend Class ummeldF
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Find dialog for lvLeser; f2 serves lvLeserZuo. Both are handed to TVLV_FCT.Find_lv by the
    ''' xStartFind handlers and released in Unload.
    ''' </summary>
    Dim f1 As findlvF
    Dim f2 As findlvF
    ''' <summary>
    ''' Quoted, comma-separated DeviceTyp list, such as "'32','34'", pasted directly into the
    ''' "DeviceTyp in (...)" clauses of every device query.
    ''' </summary>
    Private TYP_UM_RDR As String
    Private SortOrder As String
    ''' <summary>
    ''' Set to ulLoading in Load, ulUser at the end of Shown, ulCancel by cmdEsc and ulUnload by
    ''' Unload just before Close.
    ''' </summary>
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    ''' <summary>
    ''' umStat caches LX_I1 of the line; its bit 1 belongs to chkUM(1) and bit 2 to chkUM(0).
    ''' TimerAction selects the deferred context-menu action, 1 for insert and 2 for delete.
    ''' </summary>
    Private umStat, LineNr, TimerAction As Integer
    ''' <summary>
    ''' Image indexes chosen in SetAcmLine: ICON_UM_RDR marks devices with assignments,
    ''' ICON_UM_RDR_ZE0 those without, SEL_ICON_UM_RDR is used in the selectF list.
    ''' </summary>
    Private ICON_UM_RDR, ICON_UM_RDR_ZE0, SEL_ICON_UM_RDR As Integer
    Private FormMousePtr As Integer
    ''' <summary>
    ''' PassControlActive is true when the line is running and chkUM(1) is checked; while true,
    ''' lvLeserZuo is disabled so assignments cannot be edited.
    ''' </summary>
    Private LineRunning, PassControlActive, ConfigChanged, IsAcmLine As Boolean
    ''' <summary>
    ''' Guards Load against a second run and lets Unload skip cleanup for a form that never loaded;
    ''' Disposed clears it again.
    ''' </summary>
    Private FormLoaded As Boolean

    Sub Unload()
        Dim msg As String, TableName As String

        ' The journal entry and list cleanup happen only when Load has run; in every case the mode
        ' is set to ulUnload and the form is closed.
        If FormLoaded Then
            ' ConfigChanged is reset before the journal write, so the entry is written once per
            ' set of changes.
            If ConfigChanged Then
                ConfigChanged = False
                TableName = "U" : msg = ELS4_FCT.Format2(LG(494), LG(1285))
                DATABASE.Write_Journal(TableName, ELS4_FCT.using1I(LG(1116), LineNr), "", msg, bediener, mandant.MandantNr, True)
            End If

            lvLeserZuo.Clear(True)
            lvLeser.Clear(True)
            ELS4_FCT.UnloadNewFindLvF(f1)
            ELS4_FCT.UnloadNewFindLvF(f2)
        End If

        UnloadMode = UnloadModeEnum.ulUnload : Me.Close()
    End Sub

    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value

            ' Only 0, 11 and 13 are accepted and mapped to the default, wait and app-starting
            ' cursors. FormMousePtr is stored before the check, so an unsupported value stays
            ' recorded even though error 5 is raised.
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
    ''' Returns True when some device on this line with a type in TypUmRdr occurs in the assignment
    ''' table, first checked as I_DeviceNr, then as O_DeviceNr. When a count reports DbError, or
    ''' neither count is positive, the function ends without a Return and yields False.
    ''' </summary>
    Private Function IO_DeviceExists(ByVal TypUmRdr As String, ByRef DbError As Boolean) As Boolean
        Dim pSelect, wp As String, n As Integer

        pSelect = ELS4_FCT.using1S("select distinct I_DeviceNr as DeviceNr from #", "quadalin.IO_Device_Zuordnung")
        wp = ELS4_FCT.using2S("where DeviceTyp in (#) and LineNr=#", TypUmRdr, CStr(LineNr))
        wp = wp & ELS4_FCT.using1S(" and DeviceNr in (#)", pSelect)
        n = Get_Count("quadalin.Devices", wp, 0, DbError)
        If DbError Then Exit Function
        If n > 0 Then Return True

        pSelect = ELS4_FCT.using1S("select distinct O_DeviceNr as DeviceNr from #", "quadalin.IO_Device_Zuordnung")
        wp = ELS4_FCT.using2S("where DeviceTyp in (#) and LineNr=#", TypUmRdr, CStr(LineNr))
        wp = wp & ELS4_FCT.using1S(" and DeviceNr in (#)", pSelect)
        n = Get_Count("quadalin.Devices", wp, 0, DbError)
        If DbError Then Exit Function
        If n > 0 Then Return True
    End Function

    Public Sub SetAcmLine(ByVal xbool As Boolean, ByVal xLine As Integer)
        Dim DbError As Boolean

        IsAcmLine = xbool
        LineNr = xLine
        ' Worked case: in indexed mode with no assigned '32' or '34' device on the line, the list
        ' falls back to "'36'". If XXX_PTG_DEVICES is also set and that list has no assigned
        ' device either, it becomes "'3C'". Load tests for exactly "'3C'" to choose the label
        ' text.
        If IsAcmLine Then
            If PRO_TRSMODE_INDIZIERT Then
                TYP_UM_RDR = "'32','34'"
                ' DbError is not checked here, and a failed count reads as "no device", which
                ' picks the fallback list.
                If Not IO_DeviceExists(TYP_UM_RDR, DbError) Then
                    TYP_UM_RDR = "'36'"
                End If
            ElseIf PRO_TRSMODE_INTELLIGENT Then
                TYP_UM_RDR = "'32','34'"
            Else
                TYP_UM_RDR = "'32','34','36'"
            End If
            If XXX_PTG_DEVICES Then
                If Not IO_DeviceExists(TYP_UM_RDR, DbError) Then
                    TYP_UM_RDR = "'3C'"
                End If
            End If
            ICON_UM_RDR = 57 : ICON_UM_RDR_ZE0 = 58
            SEL_ICON_UM_RDR = 30
            ' Sorting by Beschreibung first; the non-ACM branch sorts by LeserNr only.
            SortOrder = "order by Beschreibung,LeserNr,DeviceNr"
        Else
            TYP_UM_RDR = "'18'" : ICON_UM_RDR = 48 : ICON_UM_RDR_ZE0 = 49
            SEL_ICON_UM_RDR = 24
            SortOrder = "order by LeserNr"
        End If
    End Sub

    Private Sub Get_UmStatus()
        Dim DbError As Boolean
        ' A read error leaves both checkboxes untouched.
        umStat = Get_Result("quadalin.Lines", "LX_I1", "where LineNr=" & CStr(LineNr), DbError)
        If DbError Then Exit Sub
        ' Example: LX_I1 = 2 gives chkUM(1) unchecked and chkUM(0) checked.
        If (umStat And 1) = 1 Then chkUM(1).CheckState = System.Windows.Forms.CheckState.Checked Else chkUM(1).CheckState = System.Windows.Forms.CheckState.Unchecked
        If (umStat And 2) = 2 Then chkUM(0).CheckState = System.Windows.Forms.CheckState.Checked Else chkUM(0).CheckState = System.Windows.Forms.CheckState.Unchecked
    End Sub

    Private Sub Set_UmStatus()
        Dim DbError As Boolean, umTest As Integer
        Dim xSql, xSet, xWh, TableName As String

        ' Other bits of umStat are copied unchanged. Each of the two bits is first forced on by Or
        ' and then flipped off by Xor when its box is unchecked. Example: umStat = 6 with chkUM(1)
        ' unchecked and chkUM(0) checked gives 7 Xor 1 = 6, then 6 Or 2 = 6, so 6 is written.
        umTest = umStat

        umTest = umTest Or 1
        If chkUM(1).CheckState = System.Windows.Forms.CheckState.Unchecked Then umTest = umTest Xor 1

        umTest = umTest Or 2
        If chkUM(0).CheckState = System.Windows.Forms.CheckState.Unchecked Then umTest = umTest Xor 2

        TableName = "quadalin.Lines"
        xSet = " set LX_I1=" & CStr(umTest)
        xWh = " where LineNr=" & CStr(LineNr)
        xSql = "update " & TableName & xSet & xWh
        ' umStat is updated only after a successful update statement; otherwise it keeps the old
        ' value, and cmdOk_Click sees the boxes still differing from it.
        If Not SQL_ExecUpdateStatement(TableName, "", "", xSql, 0, DbError, "", -1, True) Then Exit Sub

        umStat = umTest
    End Sub

    Private Sub Get_UmLeser()
        Dim i, n, LastLeser, LastRowI As Integer, Where_, DevNrList As String, Elmt As System.Windows.Forms.ListViewItem
        Dim OrderBy, fieldName, tmpStr, SelectFrom1 As String, Rows(,) As String
        Dim RecFound, DbError, ReadError, i1Deleted, i2Deleted As Boolean

        On Error GoTo err1
        ' In an ACM line in indexed or intelligent mode, assignment rows are purged first: rows
        ' whose input device (this block) or output device (the next block) is on this line but
        ' has a type outside TYP_UM_RDR.
        If IsAcmLine AndAlso (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT) Then
            fieldName = "DeviceNr"
            SelectFrom1 = ELS4_FCT.using1S("select distinct I_DeviceNr as DeviceNr from #", "quadalin.IO_Device_Zuordnung")
            Where_ = ELS4_FCT.using2S("where not DeviceTyp in (#) and LineNr=#", TYP_UM_RDR, CStr(LineNr))
            Where_ = Where_ & ELS4_FCT.using1S(" and DeviceNr in (#)", SelectFrom1)
            n = Get_Count("quadalin.Devices", Where_, 0, DbError)
            If DbError Then Exit Sub
            If n > 0 Then
                OrderBy = "order by DeviceNr"
                ' Rows is read 1-based: row k, column 1 holds the DeviceNr of the k-th match.
                i = 1 : ReDim Rows(n, i)
                RecFound = ReadXRowsXFields("quadalin.Devices", fieldName, Where_, OrderBy, i, n, Rows, 100, LastRowI, ReadError, 0, 0)
                If Not RecFound Then Exit Sub
                If LastRowI > 0 Then
                    ' Joins the device numbers into a plain list for the IN clause, e.g. rows 5, 7
                    ' and 9 give "5,7,9".
                    DevNrList = Rows(1, 1)
                    For LastLeser = 2 To LastRowI
                        DevNrList = DevNrList & "," & Rows(LastLeser, 1)
                    Next LastLeser
                    Where_ = ELS4_FCT.using1S("where I_DeviceNr in (#)", DevNrList)
                    tmpStr = "delete from quadalin.IO_Device_Zuordnung " & Where_
                    ' A failed delete ends the whole method, and lvLeser is not refilled.
                    If Not SQL_ExecDeleteStatement("quadalin.IO_Device_Zuordnung", "", "", tmpStr, 0, i1Deleted, "", -1, True) Then Exit Sub
                End If
            End If
            SelectFrom1 = ELS4_FCT.using1S("select distinct O_DeviceNr as DeviceNr from #", "quadalin.IO_Device_Zuordnung")
            Where_ = ELS4_FCT.using2S("where not DeviceTyp in (#) and LineNr=#", TYP_UM_RDR, CStr(LineNr))
            Where_ = Where_ & ELS4_FCT.using1S(" and DeviceNr in (#)", SelectFrom1)
            n = Get_Count("quadalin.Devices", Where_, 0, DbError)
            If DbError Then Exit Sub
            If n > 0 Then
                OrderBy = "order by DeviceNr"
                i = 1 : ReDim Rows(n, i)
                RecFound = ReadXRowsXFields("quadalin.Devices", fieldName, Where_, OrderBy, i, n, Rows, 100, LastRowI, ReadError, 0, 0)
                If Not RecFound Then Exit Sub
                If LastRowI > 0 Then
                    DevNrList = Rows(1, 1)
                    For LastLeser = 2 To LastRowI
                        DevNrList = DevNrList & "," & Rows(LastLeser, 1)
                    Next LastLeser
                    Where_ = ELS4_FCT.using1S("where O_DeviceNr in (#)", DevNrList)
                    tmpStr = "delete from quadalin.IO_Device_Zuordnung " & Where_
                    If Not SQL_ExecDeleteStatement("quadalin.IO_Device_Zuordnung", "", "", tmpStr, 0, i2Deleted, "", -1, True) Then Exit Sub
                End If
            End If
        End If
        ' Column order in Rows follows fieldName: 1 is Beschreibung, 2 is DeviceNr, 3 is LeserNr.
        fieldName = "Beschreibung,DeviceNr,LeserNr"
        SelectFrom1 = ELS4_FCT.using1S("select distinct I_DeviceNr as DeviceNr from #", "quadalin.IO_Device_Zuordnung")
        Where_ = ELS4_FCT.using2S("where DeviceTyp in (#) and LineNr=#", TYP_UM_RDR, CStr(LineNr))
        Where_ = Where_ & ELS4_FCT.using1S(" and DeviceNr in (#)", SelectFrom1)
        OrderBy = SortOrder
        ' First pass: devices of the wanted types that already appear as input in the assignment
        ' table, shown with ICON_UM_RDR.
        n = Get_Count("quadalin.Devices", Where_, 1, DbError) : i = 3 : ReDim Rows(n, i)
        RecFound = ReadXRowsXFields("quadalin.Devices", fieldName, Where_, OrderBy, i, n, Rows, 100, LastRowI, ReadError, 0, 0)
        If Not RecFound Then Exit Sub

        ' The list is cleared only after the first read succeeded, so a failed read keeps the
        ' previous contents.
        lvLeser.Clear(False)
        For LastLeser = 1 To LastRowI
            Elmt = lvLeser.ListItems.Add(Rows(LastLeser, 1), ICON_UM_RDR)
            If LastLeser = 1 Then Elmt.Selected = False
            Elmt.SubItems.Add(Rows(LastLeser, 2))
            ' LeserNr is shown padded by strSpaceS to DEVICE1.LeserNrLen.
            Elmt.SubItems.Add(strSpaceS(Rows(LastLeser, 3), DEVICE1.LeserNrLen))
        Next LastLeser
        ' Second pass: the same devices without any assignment as input, appended after the first
        ' group with ICON_UM_RDR_ZE0.
        Where_ = ELS4_FCT.using2S("where DeviceTyp in (#) and LineNr=#", TYP_UM_RDR, CStr(LineNr))
        Where_ = Where_ & ELS4_FCT.using1S(" and Not DeviceNr in (#)", SelectFrom1)
        n = Get_Count("quadalin.Devices", Where_, 1, DbError) : i = 3 : ReDim Rows(n, i)
        RecFound = ReadXRowsXFields("quadalin.Devices", fieldName, Where_, OrderBy, i, n, Rows, 100, LastRowI, ReadError, 0, 0)
        If Not RecFound Then Exit Sub
        For LastLeser = 1 To LastRowI
            Elmt = lvLeser.ListItems.Add(Rows(LastLeser, 1), ICON_UM_RDR_ZE0)
            If LastLeser = 1 Then Elmt.Selected = False
            Elmt.SubItems.Add(Rows(LastLeser, 2))
            Elmt.SubItems.Add(strSpaceS(Rows(LastLeser, 3), DEVICE1.LeserNrLen))
        Next LastLeser

        ' Selects the first entry and passes it to lvLeser.DoClick.
        If lvLeser.ListItems.Count > 0 Then
            lvLeser.ListItems.Item(0).Selected = True
            lvLeser.DoClick(True)
        End If

L1:     Elmt = Nothing : Rows = Nothing : Exit Sub
        ' * * * * * * FEHLERBEHANDLUNG * * * * * * * * * * * * * * * 
err1:   ELS4_FCT.Display_ErrMsg(Err, Name, "Get_UmLeser", "", False) : Resume L1
    End Sub

    Private Sub Get_UmFoLeser(ByVal DeviceNr As Integer)
        Dim i, n As Integer, Where_ As String, Elmt As System.Windows.Forms.ListViewItem, LastLeser, LastRowI As Integer
        Dim OrderBy, fieldName, SelectFrom2 As String, Rows(,) As String, RecFound, DbError, ReadError As Boolean

        On Error GoTo err1
        fieldName = "Beschreibung,DeviceNr,LeserNr"
        ' Subquery of the output devices assigned to the given input DeviceNr.
        SelectFrom2 = ELS4_FCT.using2S("select O_DeviceNr as DeviceNr from # where I_DeviceNr=#", "quadalin.IO_Device_Zuordnung", CStr(DeviceNr))
        ' For USE_FBSQL, only the first " as DeviceNr" alias is removed, compared
        ' case-insensitively.
        If USE_FBSQL Then
            SelectFrom2 = Replace(SelectFrom2, " as DeviceNr", "", 1, 1, CompareMethod.Text)
        End If
        Where_ = ELS4_FCT.using2S("where DeviceTyp in (#) and LineNr=#", TYP_UM_RDR, CStr(LineNr))
        Where_ = Where_ & ELS4_FCT.using1S(" and DeviceNr in (#)", SelectFrom2)
        OrderBy = SortOrder
        n = Get_Count("quadalin.Devices", Where_, 1, DbError) : i = 3 : ReDim Rows(n, i)
        RecFound = ReadXRowsXFields("quadalin.Devices", fieldName, Where_, OrderBy, i, n, Rows, 100, LastRowI, ReadError, 0, 0)
        ' On a failed read the method returns before lvLeserZuo is cleared.
        If Not RecFound Then Exit Sub

        ' Clearing and the ELS4_FCT.pause(100) call happen only when the list already has items.
        If lvLeserZuo.ListItems.Count > 0 Then
            lvLeserZuo.Clear(False)
            ELS4_FCT.pause(100)
        End If
        For LastLeser = 1 To LastRowI
            Elmt = lvLeserZuo.ListItems.Add(Rows(LastLeser, 1), ICON_UM_RDR)
            If LastLeser = 1 Then Elmt.Selected = False
            Elmt.SubItems.Add(Rows(LastLeser, 2))
            Elmt.SubItems.Add(strSpaceS(Rows(LastLeser, 3), DEVICE1.LeserNrLen))
        Next LastLeser

L1:     Elmt = Nothing : Rows = Nothing : Exit Sub
        ' * * * * * * FEHLERBEHANDLUNG * * * * * * * * * * * * * * * 
err1:   ELS4_FCT.Display_ErrMsg(Err, Name, "Get_UmFoLeser", "", False) : Resume L1
    End Sub

    ''' <summary>
    ''' Fills selectF.lvSelect with devices that may still be assigned to DeviceNr: same types and
    ''' line, not yet its outputs. Returns True only when the read succeeded, and mZuo_InsertX does
    ''' not show the dialog otherwise.
    ''' </summary>
    Private Function Get_UmFreeFoLeser(ByVal DeviceNr As Integer) As Boolean
        Dim i, n As Integer, Where_ As String, Elmt As System.Windows.Forms.ListViewItem, LastLeser, LastRowI As Integer
        Dim OrderBy, fieldName, SelectFrom2 As String, Rows(,) As String, RecFound, DbError, ReadError As Boolean

        On Error GoTo err1
        fieldName = "Beschreibung,DeviceNr,LeserNr"

        SelectFrom2 = ELS4_FCT.using2S("select O_DeviceNr as DeviceNr from # where I_DeviceNr=#", "quadalin.IO_Device_Zuordnung", CStr(DeviceNr))
        If USE_FBSQL Then
            SelectFrom2 = Replace(SelectFrom2, " as DeviceNr", "", 1, 1, CompareMethod.Text)
        End If

        Where_ = ELS4_FCT.using2S("where DeviceTyp in (#) and LineNr=#", TYP_UM_RDR, CStr(LineNr))
        Where_ = Where_ & ELS4_FCT.using1S(" and not DeviceNr in (#)", SelectFrom2)
        OrderBy = SortOrder
        n = Get_Count("quadalin.Devices", Where_, 1, DbError) : i = 3 : ReDim Rows(n, i)
        RecFound = ReadXRowsXFields("quadalin.Devices", fieldName, Where_, OrderBy, i, n, Rows, 100, LastRowI, ReadError, 0, 0)
        If Not RecFound Then Exit Function

        For LastLeser = 1 To LastRowI
            ' Removes the device itself from the candidates by comparing the DeviceNr column text
            ' with CStr(DeviceNr).
            If Rows(LastLeser, 2) <> CStr(DeviceNr) Then
                Elmt = selectF.lvSelect.ListItems.Add(Rows(LastLeser, 1), SEL_ICON_UM_RDR)
                If LastLeser = 1 Then Elmt.Selected = False
                Elmt.SubItems.Add(Rows(LastLeser, 2))
                Elmt.SubItems.Add(strSpaceS(Rows(LastLeser, 3), DEVICE1.LeserNrLen))
            End If
        Next LastLeser

        Get_UmFreeFoLeser = True
L1:     Elmt = Nothing : Rows = Nothing : Exit Function
        ' * * * * * * FEHLERBEHANDLUNG * * * * * * * * * * * * * * * 
err1:   ELS4_FCT.Display_ErrMsg(Err, Name, "Get_UmFreeFoLeser", "", False) : Resume L1 : Resume Next
    End Function

    Private Sub chkUM_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkUM.CheckStateChanged
        Dim Enable As Boolean

        ' cmdOk is enabled only while at least one box differs from its bit in umStat. Example:
        ' umStat = 1 with chkUM(1) checked matches bit 1, so chkUM(0) decides: checked differs
        ' from a cleared bit 2 and enables cmdOk.
        cmdOk.Enabled = False
        If chkUM(1).CheckState = System.Windows.Forms.CheckState.Checked Then Enable = ((umStat And 1) = 0) Else Enable = ((umStat And 1) = 1)
        If Enable Then
            cmdOk.Enabled = True : Exit Sub
        End If
        If chkUM(0).CheckState = System.Windows.Forms.CheckState.Checked Then Enable = ((umStat And 2) = 0) Else Enable = ((umStat And 2) = 2)
        If Enable Then cmdOk.Enabled = True
    End Sub

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Set_UmStatus()
        ' Run again after saving. When the save succeeded the checkboxes match umStat and cmdOk is
        ' disabled; when it failed they still differ and cmdOk stays enabled.
        chkUM_CheckStateChanged(chkUM.Item(0), New System.EventArgs())
        ' A still-enabled cmdOk means the save failed, so the pass-control state, the online
        ' command and ConfigChanged are left unchanged.
        If cmdOk.Enabled Then Exit Sub

        PassControlActive = LineRunning And (chkUM(1).CheckState = System.Windows.Forms.CheckState.Checked)
        lvLeserZuo.Enabled = Not PassControlActive
        If lvLeserZuo.Enabled Then
            ' Enabled state restores the tooltip text that Load stored in lvLeserZuo.Tag; disabled
            ' state clears it.
            lvLeserZuo.BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            Me.ToolTip1.SetToolTip(lvLeserZuo, CStr(lvLeserZuo.Tag))
        Else
            lvLeserZuo.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            Me.ToolTip1.SetToolTip(lvLeserZuo, "")
        End If

        Send_OnlineCmd("UM", 0 - LineNr, 0, "", True, 0, False)
        ConfigChanged = True
    End Sub

    Private Sub ummeldF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F1 opens help only without Shift, Control or Alt.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
        Dim KeyCode As Short = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1 : els4F.ShowHelpContextID(0)
        End Select
    End Sub

    Private Sub ummeldF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        ' The wait cursor is shown and DoEvents lets the form paint the status label before the
        ' database reads below.
        MousePointer = 11
        lblAction.Text = ELS4_FCT.using1I(LG(1286), LineNr) & "..."
        System.Windows.Forms.Application.DoEvents()

        Get_UmLeser()
        Get_UmStatus()
        ' LineRunning comes from the Tag of chkUM(1) being "1". Get_UmStatus must run first
        ' because PassControlActive uses the box it sets.
        LineRunning = (CStr(chkUM.Item(1).Tag) = "1")
        PassControlActive = LineRunning And (chkUM(1).CheckState = System.Windows.Forms.CheckState.Checked)
        ' lvLeserZuo is also locked when no device was listed, since assignments need a selected
        ' lvLeser entry.
        If PassControlActive Or lvLeser.ListItems.Count = 0 Then
            lvLeserZuo.Enabled = False
            lvLeserZuo.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            Me.ToolTip1.SetToolTip(lvLeserZuo, "")
        End If

        MousePointer = 0
        UnloadMode = UnloadModeEnum.ulUser
    End Sub

    Private Sub ummeldF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Runs once per instance; Disposed clears FormLoaded.
        If FormLoaded Then Exit Sub
        FormLoaded = True

        UnloadMode = UnloadModeEnum.ulLoading
        Me.CenterToParent()
        Me.Text = ELS4_INFO & LG(1285)

        lblAction.Text = ""

        ' Reads IsAcmLine and TYP_UM_RDR, so SetAcmLine must already have been called.
        If IsAcmLine Then
            If TYP_UM_RDR = "'3C'" Then
                lblLeser.Text = xDeviceTypen(60)
            Else
                lblLeser.Text = xDeviceTypen(50)
            End If
        Else
            lblLeser.Text = xDeviceTypen(24)
        End If
        lblLeserZuo.Text = LG(1287)

        frm1.Text = ""
        frm2.Text = ""
        frm3.Text = ""

        lvLeser.SmallIcons = els4F.imgSmallIcons
        With lvLeser.ColumnHeaders
            .Add(LG(255), ELS4_FCT.CPixelsX(1885))
            .Add(LG(169), ELS4_FCT.CPixelsX(765), System.Windows.Forms.HorizontalAlignment.Center)
            .Add(leser, ELS4_FCT.CPixelsX(810), System.Windows.Forms.HorizontalAlignment.Center)
        End With
        lvLeser.FitColumnWidth1(1, 1885)
        lvLeser.MultiSelect = False

        lvLeserZuo.SmallIcons = els4F.imgSmallIcons
        With lvLeserZuo.ColumnHeaders
            .Add(LG(255), ELS4_FCT.CPixelsX(1885))
            .Add(LG(169), ELS4_FCT.CPixelsX(765), System.Windows.Forms.HorizontalAlignment.Center)
            .Add(leser, ELS4_FCT.CPixelsX(810), System.Windows.Forms.HorizontalAlignment.Center)
        End With
        lvLeserZuo.FitColumnWidth1(1, 1885)
        lvLeserZuo.MultiSelect = True
        Me.ToolTip1.SetToolTip(lvLeserZuo, LG(250))
        ' Keeps the tooltip text in Tag so cmdOk_Click can restore it after clearing it.
        lvLeserZuo.Tag = Me.ToolTip1.GetToolTip(lvLeserZuo)
        tsmZuo_Insert.Text = LG(22)
        tsmZuo_Delete.Text = "&" & LG(1273)
        lvLeserZuo.ContextMenuStrip = cmsZuo

        chkUM(0).Text = LG(1288)
        chkUM(1).Text = LG(1289)
        cmdOk.Text = LG(92)
        cmdEsc.Text = LG(379)
    End Sub

    Private Sub ummeldF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub

    Private Sub lvLeser_ClickX() Handles lvLeser.ClickX
        ' Does nothing without a selection; otherwise lists the outputs of the selected DeviceNr
        ' (column 2) and restores the previous cursor value afterwards.
        Dim MousePtr As Integer, SelElmt As System.Windows.Forms.ListViewItem = lvLeser.SelectedItem
        If SelElmt Is Nothing Then Exit Sub

        MousePtr = MousePointer
        MousePointer = 11
        System.Windows.Forms.Application.DoEvents()

        Get_UmFoLeser(valI(SelElmt.SubItems(1).Text))
        MousePointer = MousePtr
        SelElmt = Nothing
    End Sub

    Private Sub lvLeser_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvLeser.xStartFind
        TVLV_FCT.Find_lv(Me, f1, lvLeser, FindNext)
        findlvF_loaded = True
    End Sub

    Private Sub lvLeserZuo_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvLeserZuo.xStartFind
        TVLV_FCT.Find_lv(Me, f2, lvLeserZuo, FindNext)
        findlvF_loaded = True
    End Sub

    Private Sub tsmZuo_Insert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmZuo_Insert.Click
        TimerAction = 1
        ' Insert and delete are not run inside the menu click; Timer1 starts them on a later tick
        ' after this handler has returned.
        Timer1.Interval = 10 : Timer1.Enabled = True
    End Sub

    Private Sub tsmZuo_Delete_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles tsmZuo_Delete.Paint
        ' Delete is offered only while lvLeserZuo has a selection.
        tsmZuo_Delete.Enabled = (lvLeserZuo.SelectCount > 0)
    End Sub

    Private Sub tsmZuo_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmZuo_Delete.Click
        TimerAction = 2
        Timer1.Interval = 10 : Timer1.Enabled = True
    End Sub

    Private Sub mZuo_InsertX()
        Dim mbbResult As MsgBoxResult, LvCount, LastLeser As Integer, mboxOk, IsInserted As Boolean, TableName, FieldValues, LeserNr As String
        Dim dlgResult As System.Windows.Forms.DialogResult, sLeser As Integer, LvElmt As System.Windows.Forms.ListViewItem = Nothing, DbError As Boolean
        ' A non-default cursor means another action is running, so the call is ignored; this
        ' method sets 11 itself and resets it to 0 at L1.
        If MousePointer <> 0 Then Exit Sub
        If lvLeser.SelectedItem Is Nothing Then Exit Sub

        MousePointer = 11
        On Error GoTo L3

        selectF.Text = LG(253) : selectF.lblSelect.Text = LG(254)
        With selectF.lvSelect
            .Clear(True)
            .ColumnHeaders.Add(LG(255), ELS4_FCT.CPixelsX(1885))
            .ColumnHeaders.Add(LG(169), ELS4_FCT.CPixelsX(765), System.Windows.Forms.HorizontalAlignment.Center)
            .ColumnHeaders.Add(leser, ELS4_FCT.CPixelsX(MaxI(1200, DEVICE1.LeserNrLen * 105)), System.Windows.Forms.HorizontalAlignment.Center)
            .MultiSelect = True
        End With

        sLeser = valI(lvLeser.SelectedItem.SubItems(1).Text)
        ' No dialog is shown when the candidate list could not be read.
        If Not Get_UmFreeFoLeser(sLeser) Then GoTo L1

        selectF.HelpContextID = 4210
        dlgResult = selectF.ShowDialog() : ELS4_FCT.DoEvents(False)
        If dlgResult <> System.Windows.Forms.DialogResult.OK Then GoTo L1

        With selectF.lvSelect
            LvCount = .SelectCount : mboxOk = True
            If LvCount > 1 Then
                ' OkCancel Or AbortRetryIgnore is 1 Or 2 = 3, the YesNoCancel style. Yes inserts
                ' all without asking, No asks per item, and anything else cancels.
                mbbResult = MsgBox1(LG(257), MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, "")
                Select Case mbbResult
                    Case MsgBoxResult.Yes : mboxOk = False
                    Case MsgBoxResult.No ' * * * * * NICHTS * * * * *
                    Case Else : GoTo L1
                End Select
            End If
            ' Only rows inserted by this call end up selected in lvLeserZuo.
            lvLeserZuo.UnSelectAll()
            For LastLeser = 0 To .ListItems.Count - 1
                If .ListItems.Item(LastLeser).Selected Then
                    If mboxOk Then
                        IsInserted = MsgBox1(using1S(LG(258), Trim(.ListItems.Item(LastLeser).Text)), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes
                    Else
                        IsInserted = True
                    End If
                    If IsInserted Then
                        ' LeserNr takes the DeviceNr column of the chosen device, and sLeser is
                        ' the input device, written as the first value of the new row.
                        TableName = "quadalin.IO_Device_Zuordnung" : LeserNr = CStr(valI(.ListItems.Item(LastLeser).SubItems(1).Text))
                        FieldValues = "insert into " & TableName & " values("
                        FieldValues = FieldValues & CStr(sLeser) & ",0," & LeserNr & ",0,0,"
                        FieldValues = FieldValues & "0,null,null)"
                        ' A failed insert stops the loop; rows already inserted stay in the table
                        ' and in lvLeserZuo.
                        If Not SQL_ExecInsertStatement(TableName, "", "", FieldValues, 0, DbError, "", -1, True) Then GoTo L1
                        LvElmt = lvLeserZuo.ListItems.Add(.ListItems.Item(LastLeser).Text, ICON_UM_RDR)
                        LvElmt.SubItems.Add(.ListItems.Item(LastLeser).SubItems(1).Text)
                        LvElmt.SubItems.Add(.ListItems.Item(LastLeser).SubItems(2).Text)
                        LvElmt.Selected = True : ConfigChanged = True
                    End If
                End If
            Next LastLeser
            If LvElmt IsNot Nothing Then LvElmt.EnsureVisible()
            ' Once anything was inserted, the input device shows the icon for devices with
            ' assignments.
            If LvElmt IsNot Nothing Then lvLeser.SelectedItem.ImageIndex = ICON_UM_RDR
        End With

L1:     LvElmt = Nothing : MousePointer = 0
        Exit Sub
        ' * * * * * * FEHLERBEHANDLUNG * * * * * * * * *
L3:     Display_ErrMsg(Err, Name, "mZuo_InsertX", "", False) : Resume L1
    End Sub

    Private Sub mZuo_DeleteX()
        Dim SelElmt As System.Windows.Forms.ListViewItem, LvCount As Integer, DevNrLe As Integer, LastLeser As Integer, DeleteReq As String, TableName, dlgText, VerbNrTr As String, DbError As Boolean
        If MousePointer <> 0 Then Exit Sub
        If lvLeser.SelectedItem Is Nothing Then Exit Sub

        MousePointer = 11
        On Error GoTo L2

        With lvLeserZuo
            LvCount = .SelectCount
            Select Case LvCount
                ' With nothing selected there is only a beep.
                Case 0 : BeepZ() : GoTo L1
                Case 1 : dlgText = using1S(LG(251), .SelectedItem.Text)
                Case Else : dlgText = LG(252)
            End Select
            If MsgBox1(dlgText, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then GoTo L1
            DevNrLe = valI(lvLeser.SelectedItem.SubItems(1).Text)
            Do
                ' Each pass restarts the search at index 0; because the handled item is removed
                ' from the list, the loop ends once no selected item remains.
                LastLeser = 0
                SelElmt = .Get_NextSelected(LastLeser)
                If SelElmt Is Nothing Then Exit Do
                TableName = "quadalin.IO_Device_Zuordnung"
                VerbNrTr = CStr(valI(SelElmt.SubItems(1).Text))
                ' Deletes only the pair of the selected input device and this output device.
                DeleteReq = "delete from " & TableName & " where I_DeviceNr=" & CStr(DevNrLe)
                DeleteReq = DeleteReq & " and O_DeviceNr=" & VerbNrTr
                If Not SQL_ExecDeleteStatement(TableName, "", "", DeleteReq, 0, DbError, "", -1, True) Then GoTo L1
                .ListItems.RemoveAt(SelElmt.Index)
                ConfigChanged = True
            Loop
            ' The input device falls back to ICON_UM_RDR_ZE0 when its last assignment was removed.
            If .ListItems.Count = 0 Then lvLeser.SelectedItem.ImageIndex = ICON_UM_RDR_ZE0 Else lvLeser.SelectedItem.ImageIndex = ICON_UM_RDR
        End With

L1:     MousePointer = 0
        Exit Sub
        ' * * * * * * FEHLERBEHANDLUNG * * * * * * * * *
L2:     Display_ErrMsg(Err, Name, "mZuo_DeleteX", "", False) : Resume L1 : Resume Next
    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        ' Disabled first so each menu click causes one run; TimerAction is reset afterwards, and
        ' other values do nothing.
        Timer1.Enabled = False
        Select Case TimerAction
            Case 1 : mZuo_InsertX()
            Case 2 : mZuo_DeleteX()
        End Select
        TimerAction = 0
    End Sub
End Class
