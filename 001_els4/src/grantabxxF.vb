' Shows a grid (fg1) of devices whose columns 4 and 5 hold "<+>" markers for two rights, and lets
' the user toggle them and save them for the StammNr and MandantNr passed in beforehand. The Shown
' handler fills the grid through Get_ProBothSidedRights_fg and copies each cell from column 4 on
' into its Tag. Clicks, Space, Plus and Minus go through fg1ClickX or Set_RowColSel. OK compares
' each row's values with those Tags, writes changed rows and commits or rolls back as one unit.
' Two timers defer cell repositioning and the description label. A nonzero MousePointer doubles as
' the busy flag that blocks input and closing.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Friend Class grantabxxF
    Inherits System.Windows.Forms.Form
    '---------------------------------------------------------------------------------------
    ' File Name   : grantabxxF.frm
    ' Part of Project   : ELS4
    '
    ' Description   : Geräterechte-Vergabe 
    '
    ' Dependencies  : Modul ELS_4.BAS
    '
    '---------------------------------------------------------------------------------------

    Private WithEvents Timer1 As New System.Windows.Forms.Timer
    Private WithEvents Timer2 As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Only ulUser closes are blocked while busy in FormClosing; Unload, Cancel and OK set other
    ''' modes so the close goes through.
    ''' </summary>
    Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Dim FormMousePtr As Integer
    Dim StammNr, MandantNr As Integer
    Dim rx, cx As Integer
    ''' <summary>
    ''' Set when CellEnter runs for a rights column, so the click that entered the cell only clears
    ''' the flags instead of toggling it.
    ''' </summary>
    Dim EnterCellDone As Boolean
    Dim RowColSelDone As Boolean
    Dim FormLoaded As Boolean 'FormLoaded-Property statt Load/Unload
    Dim fg1MouseDown As Boolean 'DoubleClick-Problem

    ''' <summary>
    ''' Clears the ids and sets ulUnload before closing, so FormClosing will not cancel even while
    ''' busy; does nothing if the form is not loaded.
    ''' </summary>
    Public Sub Unload()
        If Not FormLoaded Then Exit Sub

        StammNr = 0
        MandantNr = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload '[ulUnload|ulUser|ulCancel|ulOk|ulLoading]
        Me.Close()
    End Sub

    ' Form: MousePointer ist ein extra property, weil einige Controls (zb MSFlexGrid) ihren
    ' MousePointer automatisch wieder zurücksetzen, dies aber nur bei ihrem Form!!!
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            ' Only 0, 11 and 13 are accepted and anything else raises error 5; callers test the
            ' stored value as a Boolean, so any nonzero value means busy.
            Select Case FormMousePtr
                Case 0 ' Default
                    Me.Cursor = Cursors.Default
                Case 11 ' Hourglass
                    Me.Cursor = Cursors.WaitCursor
                Case 13 ' No Drop
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Must be called before the form is shown, because the Shown handler loads the grid with these
    ''' two values.
    ''' </summary>
    Sub Set_StammNr_MandantNr(ByVal StammNrX As Integer, ByVal MandantNrX As Integer)
        StammNr = StammNrX
        MandantNr = MandantNrX
    End Sub

    ''' <summary>
    ''' Takes row then column but indexes the grid as (column, row); errors are swallowed, so an
    ''' invalid cell reads as "" and a write to it is ignored.
    ''' </summary>
    Private Property fg1_TextMatrix(ByVal r As Integer, ByVal c As Integer) As String

        Get
            Dim Retval As String = ""

            On Error Resume Next
            Retval = fg1(c, r).Value
            On Error GoTo 0

            fg1_TextMatrix = Retval
        End Get

        Set(ByVal Value As String)

            On Error Resume Next
            fg1(c, r).Value = Value
            On Error GoTo 0

        End Set
    End Property

    Private Sub Set_KnaufDesc()
        Dim ict As String
        ' Column 4 or 5 picks the text formatted with column 0 of row rx; any other column leaves
        ' a ten-dot placeholder.
        If cx = 4 Then
            ict = LG(1452)
        ElseIf cx = 5 Then
            ict = LG(1453)
        Else
            lblZMInfo(2).Text = VB6.StrDup(10, ".")
            Exit Sub
        End If
        lblZMInfo(2).Text = Format2(ict, fg1_TextMatrix(rx, 0))
    End Sub

    Private Sub fg1ClickX(ByVal r As Integer, ByVal c As Integer)
        ' Header rows (index below 0) and the columns before 4 are ignored.
        If r < 0 Or c < 4 Then Exit Sub
        ' When the click only finishes a cell entry, both flags are reset and nothing toggles;
        ' RowColSelDone False then lets a following double click do the toggle.
        If EnterCellDone Then RowColSelDone = False : EnterCellDone = False : Exit Sub

        RowColSelDone = True
        ' A cell showing "<+>" is passed False and any other text True, which reverses the current
        ' state.
        If CStr(fg1(c, r).Value) = "<+>" Then
            Set_RowColSel(False)
        Else
            Set_RowColSel(True)
        End If

    End Sub

    Private Sub fg1_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles fg1.CellMouseClick
        Dim iRow As Integer = e.RowIndex
        Dim iCol As Integer = e.ColumnIndex
        fg1ClickX(iRow, iCol)
    End Sub

    Private Sub fg1_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles fg1.CellMouseDoubleClick
        ' A double click after a click that already toggled is ignored, so the pair does not
        ' toggle twice.
        If Not RowColSelDone Then
            Dim iRow As Integer = e.RowIndex
            Dim iCol As Integer = e.ColumnIndex
            fg1ClickX(iRow, iCol)
        End If
    End Sub

    Private Sub fg1_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles fg1.CellEnter
        ' Entering columns 0 to 3 starts Timer1, which later moves the current cell to column 4 of
        ' the same row.
        If e.ColumnIndex < 4 Then
            Call xTimer1(200, 1)
            Timer1.Interval = 10 : Timer1.Enabled = True
            Exit Sub
        End If
        ' Skipped while busy or while the grid is still hidden during loading.
        If MousePointer Then Exit Sub
        If Not fg1.Visible Then Exit Sub

        rx = fg1.CurrentCell.RowIndex : cx = fg1.CurrentCell.ColumnIndex
        Call xTimer2(200, 1)
        Timer2.Interval = 10 : Timer2.Enabled = True
        EnterCellDone = True

    End Sub

    Private Sub fg1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fg1.MouseDown
        fg1MouseDown = True
    End Sub

    Private Sub fg1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fg1.MouseMove
        fg1MouseDown = e.Button = System.Windows.Forms.MouseButtons.Left
    End Sub

    Private Sub fg1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fg1.MouseUp
        fg1MouseDown = False
    End Sub

    Private Sub fg1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles fg1.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Dim r, c As Integer
        r = fg1.CurrentCell.RowIndex : c = fg1.CurrentCell.ColumnIndex

        Select Case KeyAscii
            Case 32 ' Space
                ' EnterCellDone is cleared first so Space always toggles, even right after
                ' entering the cell.
                EnterCellDone = False
                fg1ClickX(r, c)
                e.Handled = True : Exit Sub
            Case 43 ' Plus
                Set_RowColSel(True)
                e.Handled = True : Exit Sub
            Case 45 ' Minus
                Set_RowColSel(False)
                e.Handled = True : Exit Sub
        End Select

    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        ' While busy, DialogResult is reset to None so the form stays open.
        If Me.MousePointer Then Me.DialogResult = Windows.Forms.DialogResult.None : Exit Sub
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel : Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim SaveChanges As Boolean
        Dim r, c As Integer, bit As Integer, access As Integer
        Dim DeviceNr, DeviceMandant As Integer, Changes As Integer
        Dim NotAllowed As Boolean

        If Me.MousePointer Then Exit Sub
        Me.MousePointer = 11

        For r = 0 To fg1.Rows.Count - 1
            For c = 4 To 5
                ' The Tag holds the text loaded in Shown: a non-empty Tag counts as initially set,
                ' so the row changed if the cell no longer shows "<+>"; an empty Tag changed if it
                ' now does.
                If CStr(fg1(c, r).Tag) <> "" Then
                    SaveChanges = Not (CStr(fg1(c, r).Value) = "<+>")
                Else
                    SaveChanges = (CStr(fg1(c, r).Value) = "<+>")
                End If
                If SaveChanges Then Exit For
            Next
            If SaveChanges Then
                'Gerätedaten ändern
                bit = 1 : access = 0
                For c = 4 To 5
                    If CStr(fg1(c, r).Value) = "<+>" Then access = access Or bit
                    bit = bit * 2
                Next
                If access = 3 Then access = 0
                DeviceNr = valI(CStr(fg1(1, r).Value))
                DeviceMandant = Get_Device_Mandant(DeviceNr, NotAllowed)
                ' Any failure jumps to abort, which rolls back the updates already made for
                ' earlier rows.
                If NotAllowed Then GoTo abort
                If Not Update_Device_Rechte_OEM(StammNr, DeviceNr, 0, 0, 0, 0, 0, 0, 0, access, 0, bediener, DeviceMandant, False, True, False) Then GoTo abort
                Changes += 1
            End If
        Next

        ' Commit is called only when at least one row was written.
        If Changes > 0 Then
            If Not Commit() Then GoTo abort
        End If

        Me.MousePointer = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Exit Sub
' DialogResult is not set on this path, and the busy state is cleared.
abort:
        Rollback()
        Me.MousePointer = 0

    End Sub

    Private Sub grantabxxF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.Shift Or e.Control Or e.Alt Then Exit Sub

        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F1 : els4F.ShowHelpContextID(0)
        End Select

    End Sub

    Private Sub grantabxxF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim c, changeable As Integer, r, r1, c1 As Integer

        Me.MousePointer = 11
        Me.Refresh()

        ' The form closes if loading the grid fails; changeable decides whether OK gets enabled.
        If Not Get_ProBothSidedRights_fg(StammNr, MandantNr, changeable) Then Me.Close() : Exit Sub
        frm1.Text = Me.Tag

        lblZMInfo(0).Text = xDeviceTypen(77)
        lblZMInfo(1).Text = LG(380)

        'Static data
        r1 = MaxI(0, fg1.Rows.Count - 1) : c1 = MaxI(4, fg1.Columns.Count - 1)

        For r = 0 To r1
            For c = 4 To c1
                fg1.Item(c, r).Tag = fg1_TextMatrix(r, c)
            Next
        Next

        cmdOk.Enabled = changeable > 0
        cmdEsc.Enabled = True

        Me.MousePointer = 0

        fg1.Visible = True
        Call xSetFocus(fg1, False)

        ' Simulates entering column 4 of row 0 so the description label is filled through Timer2.
        fg1_CellEnter(fg1, New System.Windows.Forms.DataGridViewCellEventArgs(4, 0))
        UnloadMode = CONSTS.UnloadModeEnum.ulUser

    End Sub

    Private Sub grantabxxF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'FormLoaded-Property statt Load/Unload
        If FormLoaded Then
            Exit Sub
        End If
        FormLoaded = True

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading '[ulUnload|ulUser|ulCancel|ulOk|ulLoading]
        CenterToParent()

        fg1.Visible = False
        Dim img As System.Drawing.Bitmap = els4F.imgSmallIcons.Images(63)
        Me.Icon = IconOfBitmap(img)

        Me.Text = Format2(LG(380), xDeviceTypen(77))
        frm1.Text = ""

        lblZMInfo(0).Text = VB6.StrDup(10, ".") : lblZMInfo(1).Text = VB6.StrDup(10, ".") : lblZMInfo(2).Text = VB6.StrDup(10, ".")
        cmdOk.Text = LG(97) : cmdEsc.Text = LG(10)
        cmdOk.Enabled = False : cmdEsc.Enabled = False

    End Sub

    Private Sub grantabxxF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            ' A user close while busy beeps and is cancelled.
            If MousePointer Then BeepZ() : e.Cancel = True : Exit Sub
        End If
    End Sub

    Private Sub grantabxxF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        'FormLoaded-Property statt Load/Unload
        FormLoaded = False
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Waits while the left button is held, so moving the cell does not break a double click.
        If fg1MouseDown Then Exit Sub 'DoubleClick-Problem
        ' The tick goes on only when xTimer1 returns True; otherwise the timer stays enabled and
        ' tries again.
        If Not xTimer1(0, 2) Then Exit Sub
        Timer1.Enabled = False
        ' Errors are suppressed, for example when there is no current cell.
        On Error Resume Next
        fg1.CurrentCell = fg1(4, fg1.CurrentCell.RowIndex)
        On Error GoTo 0
    End Sub

    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' Like Timer1, the tick goes on only when xTimer2 returns True; it then updates the
        ' description for the rx and cx saved in CellEnter.
        If Not xTimer2(0, 2) Then Exit Sub
        Timer2.Enabled = False
        Set_KnaufDesc()
    End Sub
End Class
