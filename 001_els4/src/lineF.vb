Option Strict Off
Option Explicit On

''' <summary>
''' Properties of an online line (quadalin.Lines): number, description, the line PC and the
''' folder of the line server there. Tag "insert" adds line UsedLineNr (0 = next free number),
''' "update" edits it. PC and folder can be picked with enumnetF and showdirF, the readers of the
''' line are assigned in ummeldF; OK saves the line and brings the line-server files to the folder
''' (LINE1.CheckLineServerFiles).
''' </summary>
Friend Class lineF

    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private LineNr As Integer
    Private ar(4) As String

    Public Property UsedLineNr() As Integer
        Get
            UsedLineNr = LineNr
        End Get
        Set(ByVal value As Integer)
            LineNr = value
        End Set
    End Property

    Public Sub Unload()
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    Private Sub lineF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        Me.Text = ELS4_INFO & LG(1115)
        lblLineNr.Text = LG(1117) & " :"
        lblDesc.Text = LG(1118) & " :"
        lblPC.Text = LG(1119) & " :"
        lblPath.Text = LG(1122) & " :"
        cmdReader.Text = LG(1123)
        cmdOk.Text = LG(97)
        cmdEsc.Text = LG(10)
    End Sub

    Private Sub lineF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim rec(,) As String
        Dim n As Integer
        Dim more, DbError As Boolean

        ar(1) = "" : ar(2) = "" : ar(3) = "" : ar(4) = ""
        If CStr(Me.Tag) = "update" Then
            ReDim rec(1, 4)
            If Not ReadXRowsXFields("quadalin.Lines", "LineNr,Beschreibung,PC_Name,LX_C1", "where LineNr=" & LineNr, "", 4, 1, rec, 100, n, more, 0, 0) Then Me.Unload() : Exit Sub
            If n = 1 Then
                ar(1) = rec(1, 1) : ar(2) = rec(1, 2) : ar(3) = rec(1, 3) : ar(4) = rec(1, 4)
            End If
        Else
            If LineNr = 0 Then LineNr = valI(Get_Field("quadalin.Lines", "max(LineNr)", "", DbError)) + 1
            If DbError Then Me.Unload() : Exit Sub
            ar(1) = CStr(LineNr)
            ar(3) = DATABASE.Get_ComputerName()
            ar(4) = AppDir0
        End If
        txtLineNr.Text = CStr(LineNr)
        txtDesc.Text = ar(2)
        txtPC.Text = ar(3)
        txtPath.Text = ar(4)
        cmdReader.Enabled = (CStr(Me.Tag) = "update")
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
        xSetFocus(txtDesc, False)
    End Sub

    Private Sub cmdPC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPC.Click
        Dim parts() As String
        enumnetF.Tag = "\\" & Trim(txtPC.Text)
        SelectResult = ""
        If enumnetF.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' "\\PC\share..." -> PC
            parts = Split(Replace(SelectResult, "\\", ""), "\")
            If UBound(parts) >= 0 Then txtPC.Text = parts(0)
        End If
        enumnetF.Unload()
    End Sub

    Private Sub cmdPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPath.Click
        showdirF.Tag = Trim(txtPath.Text)
        showdirF.UsedLabelText = lblPath.Text
        SelectResult = ""
        ' showdirF closes itself on OK and sets SelectResult only then
        showdirF.ShowDialog()
        If SelectResult <> "" Then txtPath.Text = SelectResult
        showdirF.Unload()
    End Sub

    Private Sub cmdReader_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReader.Click
        Dim DbError As Boolean
        ' a line that takes no PTG reader (18) holds ACM readers, as the line server reads the line
        Dim IsAcmLine As Boolean = Not LINE1.Check_LineDeviceTypOk(LineNr, "18", DbError)
        If DbError Then Exit Sub
        ummeldF.SetAcmLine(IsAcmLine, LineNr)
        ummeldF.ShowDialog()
        DoEvents(False)
        ummeldF.Unload()
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim sql, info As String
        Dim done As Boolean

        txtDesc.Text = Trim(txtDesc.Text)
        txtPC.Text = Trim(txtPC.Text)
        txtPath.Text = Trim(txtPath.Text)
        If txtPC.Text = "" Then BeepZ() : txtPC.Focus() : Exit Sub
        If txtPath.Text = "" Then BeepZ() : txtPath.Focus() : Exit Sub

        Me.Cursor = Cursors.WaitCursor
        info = Format2(CStr(LineNr), txtDesc.Text)
        If CStr(Me.Tag) = "update" Then
            If txtDesc.Text = ar(2) And txtPC.Text = ar(3) And txtPath.Text = ar(4) Then
                Me.Cursor = Cursors.Default
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If
            sql = "update quadalin.Lines set Beschreibung=" & EncloseOrNull(CheckSql(txtDesc.Text, True))
            sql = sql & ",PC_Name=" & AddHk(CheckSql(txtPC.Text, True))
            sql = sql & ",LX_C1=" & AddHk(CheckSql(txtPath.Text, True))
            sql = sql & ",LetzteAenderung_am=now(*),LetzteAenderung_von=" & AddHk(bediener)
            sql = sql & " where LineNr=" & LineNr
            done = SQL_ExecUpdateStatement(TBL_LINE, "", info, sql, 0, False, bediener, mandant.MandantNr, True)
        Else
            sql = "insert into quadalin.Lines (LineNr,PC_Name,Beschreibung,LX_C1,LetzteAenderung_am,LetzteAenderung_von,MandantNr) values("
            sql = sql & LineNr & "," & AddHk(CheckSql(txtPC.Text, True)) & "," & EncloseOrNull(CheckSql(txtDesc.Text, True))
            sql = sql & "," & AddHk(CheckSql(txtPath.Text, True)) & ",now(*)," & AddHk(bediener) & ",0)"
            done = SQL_ExecInsertStatement(TBL_LINE, "", info, sql, 0, False, bediener, mandant.MandantNr, True)
        End If
        If done And txtPath.Text <> ar(4) Then LINE1.CheckLineServerFiles(AppDir, txtPath.Text, LineNr)
        Me.Cursor = Cursors.Default
        If Not done Then Exit Sub
        If CStr(Me.Tag) = "insert" Then LINE1.Read_Lines()      ' the new line joins the lines that Start, Stop and the commands go to

        If CStr(els4F.lv2.Tag) = "Key_Lines" Then LINE1.Get_Lines_lv12(els4F.lv1, els4F.lv2, LineNr, True)
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

End Class
