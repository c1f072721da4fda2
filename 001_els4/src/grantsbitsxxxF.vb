' A dialog for editing device bit grants in the grid fg1. Each row carries a device number in
' column 1 and label text in column 0; columns from 4 onward are bit cells marked "<+>", and a
' row's Tag holds the last column that may be set. Shown runs Get_AddModuleRights_fg, copies every
' bit cell's text into that cell's Tag as a baseline, then enters the first bit cell. Cell entry,
' clicks and the Space, + and - keys drive Set_RowColSel, while two timers defer moving the
' current cell and looking up the output description. OK turns each changed row into a bitmask,
' writes it and commits, rolling back on any failure; a non-zero MousePointer acts as a busy flag
' throughout.
Partial Friend Class grantsbitsxxxF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tells FormClosing why the form is closing; only ulUser closes are vetoed while busy. Load
    ''' sets ulLoading, and Shown switches to ulUser only at its very end.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    ''' <summary>
    ''' Backing value for MousePointer; any non-zero value means an operation is running, and OK,
    ''' Esc, CellEnter and user closing all bail out.
    ''' </summary>
    Private FormMousePtr As Integer

    ''' <summary>
    ''' Set through Set_StammNr_MandantNr; Shown passes both to Get_AddModuleRights_fg, and cmdOk
    ''' passes StammNr to Update_Device_Rechte_OEM.
    ''' </summary>
    Private StammNr As Integer
    Private MandantNr As Integer

    ''' <summary>
    ''' Row and column of the current cell, captured in CellEnter and read later by Set_OutputDesc
    ''' when Timer2 fires.
    ''' </summary>
    Private rx, cx As Integer

    ''' <summary>
    ''' Set when CellEnter reaches a valid bit cell, so fg1ClickX swallows the click that caused the
    ''' entry; the cell must be clicked again to toggle.
    ''' </summary>
    Private EnterCellDone As Boolean

    ''' <summary>
    ''' Set when fg1ClickX actually acts, so the double-click event that follows that click does not
    ''' act a second time.
    ''' </summary>
    Private RowColSelDone As Boolean

    ''' <summary>
    ''' Stops Load from running twice and makes Unload a no-op on a form that was never loaded;
    ''' Disposed clears it.
    ''' </summary>
    Private FormLoaded As Boolean
    ''' <summary>
    ''' True while the left button is held over the grid; Timer1_Tick does nothing until it clears,
    ''' so cell redirects wait for the end of a drag.
    ''' </summary>
    Private fg1MouseDown As Boolean

    '   ===============================================================================================
    Public Sub Unload()
        '   -----------------------------------------------------------------
        If Not FormLoaded Then Exit Sub
        ' Setting ulUnload makes FormClosing skip its busy check, so a close started from code is
        ' never vetoed.
        StammNr = 0
        MandantNr = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    '   ===============================================================================================
    Private Property MousePointer() As Integer
        Get
            '   --------------------------------------------
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            '   --------------------------------------------
            FormMousePtr = Value
            ' FormMousePtr is stored before this check, so an unsupported value raises run-time
            ' error 5 but still stays stored; only 0, 11 and 13 change the cursor.
            Select Case FormMousePtr
                Case 0 'vbdefault
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 'vbHourglass
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 'vbNo (App busy)
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    '   ===============================================================================================
    Public Sub Set_StammNr_MandantNr(ByVal StammNrX As Integer, ByVal MandantNrX As Integer)
        '   ---------------------------------------------------------------------------------
        StammNr = StammNrX
        MandantNr = MandantNrX
    End Sub

    '   ===============================================================================================
    Private Property fg1_TextMatrix(ByVal r As Integer, ByVal c As Integer) As String
        Get
            '   -------------------------------------------------------------------------
            fg1_TextMatrix = ""
            On Error Resume Next
            ' The property takes row then column, while DataGridView.Item takes column then row.
            ' An invalid index leaves the getter's "" result.
            fg1_TextMatrix = fg1.Item(c, r).Value
            On Error GoTo 0
        End Get
        Set(ByVal Value As String)
            '   -------------------------------------------------------------------------
            On Error Resume Next
            ' An invalid index is silently ignored.
            fg1.Item(c, r).Value = Value
            On Error GoTo 0
        End Set
    End Property

    '   ===============================================================================================
    Private Property fg1_RowData(ByVal r As Integer) As Integer
        Get
            '   -------------------------------------------------------
            fg1_RowData = -1
            On Error Resume Next
            ' The row Tag holds the highest column index that may be set in that row. An invalid
            ' row or a Tag that CInt cannot convert leaves -1.
            fg1_RowData = CInt(fg1.Rows.Item(r).Tag)
            On Error GoTo 0
        End Get
        Set(ByVal Value As Integer)
            '   -------------------------------------------------------
            On Error Resume Next
            fg1.Rows.Item(r).Tag = Value
            On Error GoTo 0
        End Set
    End Property

    '   ===============================================================================================
    Private Sub Set_OutputDesc()
        '   --------------------------
        Dim Beschreibung As String
        Dim OK As Boolean
        Dim cx1 As Integer
        On Error GoTo ERR_Set_OutputDesc
        ' Bit columns start at 4, so the output number is the column minus 3: column 4 gives
        ' output 1, and column 6 gives output 3.
        cx1 = cx - 3
        Dim DeviceNr As Integer = valI(Me.fg1_TextMatrix(rx, 1))
        ' A device number of 0 shows placeholder dots and skips the lookup.
        If DeviceNr = 0 Then
            Me.lblZMInfo.Item(2).Text = ".........."
            Exit Sub
        End If
        Dim cField As String = "Beschreibung"
        ' Both numbers are concatenated directly into the where clause for Get_Field.
        Dim cWhere As String = "where DeviceNr=" & CStr(DeviceNr) & " and " & _
                               "Ausgang=" & CStr(cx1)
        Beschreibung = ELS_4.Get_Field("quadalin.IO_Device_OutputDesc", cField, cWhere, OK, False)
        ' The label combines the row's column 0 text with the looked-up description.
        Me.lblZMInfo.Item(2).Text = Format2(Me.fg1_TextMatrix(rx, 0), Beschreibung)
ERR_ExitSub:
        Exit Sub
ERR_Set_OutputDesc:
        ' On error, Beschreibung is reused to pass "row,output" as context. Resuming at the exit
        ' label clears the error before leaving.
        Beschreibung = CStr(rx) & "," & CStr(cx1)
        Display_ErrMsg(Err, Me.Name, "Set_OutputDesc", Beschreibung, False)
        Resume ERR_ExitSub
    End Sub

    '   ===============================================================================================
    Private Sub fg1ClickX(ByVal r As Integer, ByVal c As Integer)
        '   --------------------------------------------------------
        '   r kann <0 oder c kann <0 sein !!!!
        If r < 0 Or c < 4 Then Exit Sub
        ' Clicking an unentered bit cell fires CellEnter first, which sets EnterCellDone; this
        ' click is swallowed and both flags are reset, so the next click on the same cell toggles
        ' it.
        If EnterCellDone = True Then
            RowColSelDone = False
            EnterCellDone = False
            Exit Sub
        End If
        RowColSelDone = True
        ' A marked cell always gets Set_RowColSel(False). An unmarked cell gets True only when its
        ' column is within the row's limit from fg1_RowData.
        If CStr(Me.fg1.Item(c, r).Value) = "<+>" Then
            Set_RowColSel(False)
        Else
            If c <= Me.fg1_RowData(r) Then
                Set_RowColSel(True)
            End If
        End If
    End Sub

    '   ===============================================================================================
    Private Sub fg1_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles fg1.CellMouseClick
        Dim r As Integer
        Dim c As Integer
        '   ----------------------------------------------------------
        r = e.RowIndex
        c = e.ColumnIndex
        fg1ClickX(r, c)
    End Sub

    '   ===============================================================================================
    Private Sub fg1_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles fg1.CellMouseDoubleClick
        Dim r As Integer
        Dim c As Integer
        '   ----------------------------------------------------------------------
        If RowColSelDone = True Then Exit Sub
        r = e.RowIndex
        c = e.ColumnIndex
        fg1ClickX(r, c)
    End Sub

    '   ===============================================================================================
    Private Sub fg1_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles fg1.CellEnter
        '   ------------------------------------------------------------------------------------------------
        If e.ColumnIndex < 4 Then
            xTimer1(200, 1)
            Me.Timer1.Interval = 10
            Me.Timer1.Enabled = True
            Exit Sub
        End If
        ' Past the row's limit, interval 20 tells Timer1_Tick to move to the limit column, but
        ' never below 4. For example, with a limit of 7, entering column 9 lands on column 7.
        If e.ColumnIndex > Me.fg1_RowData(e.RowIndex) Then
            xTimer1(200, 1)
            Me.Timer1.Interval = 20
            Me.Timer1.Enabled = True
            Exit Sub
        End If
        ' While busy, no description lookup is scheduled and EnterCellDone stays unchanged.
        If Me.MousePointer <> 0 Then
            Exit Sub
        End If
        If fg1.Visible = False Then Exit Sub
        ' The cell is captured for Set_OutputDesc, which Timer2 runs once xTimer2(0, 2) returns
        ' True. EnterCellDone is set only on this path, so only valid bit cells swallow the next
        ' click.
        rx = Me.fg1.CurrentCell.RowIndex
        cx = Me.fg1.CurrentCell.ColumnIndex
        xTimer2(200, 1)
        Me.Timer2.Interval = 10
        Me.Timer2.Enabled = True
        EnterCellDone = True
    End Sub

    '   ===============================================================================================
    Private Sub fg1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fg1.MouseDown
        '   --------------------------------------------------------------------------------------------------
        fg1MouseDown = True
    End Sub

    '   ===============================================================================================
    Private Sub fg1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fg1.MouseMove
        '   --------------------------------------------------------------------------------------------------
        fg1MouseDown = (e.Button = Windows.Forms.MouseButtons.Left)
    End Sub

    '   ===============================================================================================
    Private Sub fg1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fg1.MouseUp
        '   ------------------------------------------------------------------------------------------------
        fg1MouseDown = False
    End Sub

    '   ===============================================================================================
    Private Sub fg1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles fg1.KeyPress
        '   ----------------------------------------------------------------------------------------------------
        Dim Key As Integer
        Dim r As Integer
        Dim c As Integer
        Key = Asc(e.KeyChar)
        r = Me.fg1.CurrentCell.RowIndex
        c = Me.fg1.CurrentCell.ColumnIndex
        ' Space clears EnterCellDone first, so even a just-entered cell toggles immediately
        ' through fg1ClickX.
        If Key = System.Windows.Forms.Keys.Space Then
            EnterCellDone = False
            fg1ClickX(r, c)
            e.Handled = True
            Exit Sub
        End If
        ' The + and - keys call Set_RowColSel directly, bypassing the column-limit and
        ' information-column checks that fg1ClickX applies.
        If Key = 43 Then ' +
            Set_RowColSel(True)
            e.Handled = True
            Exit Sub
        End If
        If Key = 45 Then ' -
            Set_RowColSel(False)
            e.Handled = True
            Exit Sub
        End If
    End Sub

    '   ===============================================================================================
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
        Handles cmdEsc.Click
        '   ------------------------------------------------
        If Me.MousePointer <> 0 Then
            ' While busy, DialogResult is forced to None so the click does not close the dialog.
            Me.DialogResult = System.Windows.Forms.DialogResult.None
            Exit Sub
        End If
        ' When idle, the dialog closes with Cancel and nothing is written.
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    '   ===============================================================================================
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
        Handles cmdOk.Click
        '   ------------------------------------------------
        '   Access-Rechte ändern
        '   --------------------
        Dim bModified As Boolean
        Dim FoundX As Boolean
        Dim iDeviceNr As Integer
        Dim Mandant2 As Integer
        Dim Val1 As Integer
        Dim Anz_Modified As Integer
        Dim k As Integer
        Dim m As Integer
        Dim c As Integer
        '   --------------------------------------------------------------------------------------
        If Me.MousePointer <> 0 Then Exit Sub
        Me.MousePointer = 11
        For k = 0 To Me.fg1.Rows.Count - 1
            For m = 4 To Me.fg1.Columns.Count - 1
                ' A non-empty Tag snapshot from Shown counts as originally set. A cell is modified
                ' when its current mark differs from that, and the first differing cell ends the
                ' scan of the row.
                If CStr(Me.fg1.Item(m, k).Tag) <> "" Then
                    bModified = (CStr(Me.fg1.Item(m, k).Value) <> "<+>")
                Else
                    bModified = (CStr(Me.fg1.Item(m, k).Value) = "<+>")
                End If
                If bModified = True Then Exit For
            Next m
            If bModified = True Then
                ' Builds the mask for the whole row, not just the changed bits: column 4 is bit
                ' value 1, and each later column doubles. For example, "<+>" in columns 4 and 6
                ' only gives c = 1 + 4 = 5.
                Val1 = 1
                c = 0
                For m = 4 To Me.fg1.Columns.Count - 1
                    If CStr(Me.fg1.Item(m, k).Value) = "<+>" Then
                        c = c Or Val1
                    End If
                    Val1 = Val1 * 2
                Next m
                ' Column 1 text gives the device number used for both the lookup and the update.
                iDeviceNr = valI(CStr(Me.fg1.Item(1, k).Value))
                Mandant2 = Get_Device_Mandant(iDeviceNr, FoundX)
                ' A True FoundX from Get_Device_Mandant aborts the whole save, rolling back any
                ' rows already written.
                If FoundX = True Then GoTo CANCEL_Update
                ' The mask goes in the only non-zero rights argument, together with StammNr,
                ' bediener and the device's Mandant. A False result rolls everything back.
                If Update_Device_Rechte_OEM(StammNr, iDeviceNr, 0, 0, 0, 0, 0, 0, 0, c, 0, bediener, Mandant2, False, True, False) = False Then GoTo CANCEL_Update
                Anz_Modified = Anz_Modified + 1
            End If
        Next k
        ' Commit runs only when at least one row was written; with no changes, OK simply closes.
        If Anz_Modified > 0 Then
            If Commit() = False Then
                GoTo CANCEL_Update
            End If
        End If
        MousePointer = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Exit Sub
' On any failure, Rollback undoes every row written in this save and the cursor resets. The dialog
' stays open with UnloadMode unchanged.
CANCEL_Update:
        Rollback()
        MousePointer = 0
    End Sub

    '   ===============================================================================================
    Private Sub grantsbitsxxxF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) _
            Handles Me.KeyDown
        '   -------------------------------------------------------------------------------------
        If eventArgs.Shift Or _
           eventArgs.Control Or eventArgs.Alt Then Exit Sub
        '
        Select Case eventArgs.KeyCode
            ' F1 opens help only when no Shift, Ctrl or Alt modifier is held.
            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(0)

        End Select

    End Sub

    '   ===============================================================================================
    Private Sub grantsbitsxxxF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        '   -------------------------------------------------------------
        Dim c1, c2 As Integer
        Dim r1, cc As Integer
        '   -------------------------------------------------------------------------
        MousePointer = 11
        Me.Refresh()
        If Get_AddModuleRights_fg(StammNr, MandantNr) = False Then
            Me.Close()
            Exit Sub
        End If
        Me.frm1.Text = CStr(Me.Tag)
        Me.lblZMInfo.Item(0).Text = xDeviceTypen(21)
        Me.lblZMInfo.Item(1).Text = Format2(LG(1172), LG(1276))
        ' MaxI clamps the loop bounds. Each bit cell's text is copied into its Tag as the baseline
        ' that cmdOk_Click compares against.
        c1 = MaxI(0, Me.fg1.Rows.Count - 1)
        c2 = MaxI(4, Me.fg1.Columns.Count - 1)
        For r1 = 0 To c1
            For cc = 4 To c2
                Me.fg1.Item(cc, r1).Tag = CStr(Me.fg1_TextMatrix(r1, cc))
            Next
        Next
        ' OK is enabled only when the first row's limit is non-zero.
        Me.cmdOk.Enabled = (Me.fg1_RowData(0) <> 0)
        Me.cmdEsc.Enabled = True
        MousePointer = 0
        ' The grid stays hidden from Load until it is filled and snapshotted.
        Me.fg1.Visible = True
        xSetFocus(Me.fg1, False)
        ' Simulates entering row 0, column 4 (the arguments are column, then row). This schedules
        ' the description lookup for the current cell and also sets EnterCellDone.
        fg1_CellEnter(fg1, New System.Windows.Forms.DataGridViewCellEventArgs(4, 0))
        ' From here on, closes started by the user are vetoed while busy.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser

    End Sub

    '   ===============================================================================================
    Private Sub grantsbitsxxxF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
        Handles MyBase.Load
        '   -------------------------------------------------------------------------------------
        If FormLoaded = True Then Exit Sub
        ' Load runs once per instance; Disposed resets the flag.
        FormLoaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        Me.CenterToParent()
        Me.fg1.Visible = False
        Me.Icon = IconOfBitmap(CType(els4F.imgSmallIcons.Images(38), System.Drawing.Bitmap))
        Me.Text = Format2(LG(380), LG(1172) & " - " & LG(1276))
        Me.frm1.Text = ""

        Me.lblZMInfo.Item(0).Text = ".........."
        Me.lblZMInfo.Item(1).Text = ".........."
        Me.lblZMInfo.Item(2).Text = ".........."

        Me.cmdOk.Text = LG(97)
        Me.cmdEsc.Text = LG(10)

        ' Both buttons stay disabled until Shown finishes, so nothing can be saved or cancelled
        ' during loading.
        Me.cmdOk.Enabled = False
        Me.cmdEsc.Enabled = False

    End Sub

    '   ===============================================================================================
    Private Sub grantsbitsxxxF_FormClosing(ByVal eventSender As System.Object, _
                                           ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        '   -------------------------------------------------------------------------------------------------
        If Me.UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            If Me.MousePointer <> 0 Then
                BeepZ()
                eventArgs.Cancel = True
                Exit Sub
            End If
        End If
    End Sub

    '   ===============================================================================================
    Private Sub grantsbitsxxxF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
            Handles Me.Disposed
        '   -------------------------------------------------------------------------------------
        FormLoaded = False
    End Sub

    '   ===============================================================================================
    Private WithEvents Timer1 As New System.Windows.Forms.Timer
    Private WithEvents Timer2 As New System.Windows.Forms.Timer

    '   ===============================================================================================
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        '   ---------------------------------------------------------------------------------------
        If fg1MouseDown = True Then
        ElseIf xTimer1(0, 2) Then
            ' Reached only when the button is up and xTimer1(0, 2) returns True; otherwise the
            ' timer keeps ticking. This local cx shadows the field, so rx and cx stay untouched.
            Dim cx As Integer
            Timer1.Enabled = False
            ' The interval serves as a flag: 20 means snap to the row's limit column (at least 4),
            ' and any other value means column 4.
            If Timer1.Interval = 20 Then
                cx = Me.fg1_RowData(Me.fg1.CurrentCell.RowIndex)
                If cx < 4 Then cx = 4
            Else
                cx = 4
            End If
            ' If the target cell cannot become current, the error is ignored and the current cell
            ' stays where it is.
            On Error Resume Next
            Me.fg1.CurrentCell = Me.fg1.Item(cx, Me.fg1.CurrentCell.RowIndex)
            On Error GoTo 0
        End If
    End Sub

    '   ===============================================================================================
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        '   -------------------------------------------------------------------------------
        If xTimer2(0, 2) Then
            ' The timer is disabled before the lookup so that each CellEnter produces one
            ' Set_OutputDesc call.
            Timer2.Enabled = False
            Set_OutputDesc()
        End If
    End Sub

End Class
