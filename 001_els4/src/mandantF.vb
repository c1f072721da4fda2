Option Strict Off
Option Explicit On

''' <summary>
''' Dialog for one row of the mandant table whose mode comes from Tag: "update" edits the
''' description of mandant.MandantNr, and any other Tag inserts a new row. The result is reported to
''' the caller through DialogResult.
''' </summary>
Friend Class mandantF
    '   *****************************************************************************************************
    '   Function:         Form  "mandantF",    add / update    Mandant
    '                     keine MDI-Subform !! darum auch kein MdiChildIndex= und ChildOK
    '   *****************************************************************************************************

    '   Form-specific declares
    Const MAX_TABLE_FIELDS As Short = 4
    ''' <summary>
    ''' Highest txtEdit index: 0 is the number field and 1 the description. The validation loops
    ''' start at 1, so only the description is checked.
    ''' </summary>
    Const MAX_EDIT As Short = 1
    ''' <summary>
    ''' One-based copy of the loaded row. ar(2) is the baseline the edited description is compared
    ''' against on OK; the array is erased on closing.
    ''' </summary>
    Dim ar() As String
    Dim xtable As String
    ''' <summary>
    ''' Records why the form is closing: ulLoading, ulUser, ulOk, ulCancel or ulUnload.
    ''' </summary>
    Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    '   Form-specific declares - END

    '   Standard-Deklarationen ( nicht für modale Dialogfenster: Unload, Fehlerabfang,ggf. Sub Form_Unload )
    Sub Unload() 'Namensänderung : da Unload in Net als überladene Procedure declariert ist.
        ' Set before Close so anything reading UnloadMode during closing sees a programmatic
        ' unload rather than a user close.
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub
    Private FormMousePtr As Integer 'Spezial-Deklaration von SUB MouseNormal
    ''' <summary>
    ''' Maps old cursor codes to cursors: 0 is default, 11 wait and 13 app-starting. Any other value
    ''' raises runtime error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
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

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        ' Setting DialogResult closes the dialog without writing anything.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' Writes back each required field after CheckSql and rejects an empty one with a beep and
    ''' focus. It then builds and runs an update or insert. DialogResult becomes OK only after the
    ''' statement succeeds; on failure the dialog stays open with the normal cursor.
    ''' </summary>
    Private Sub cmdOkX_Click()
        Dim Dummy As String
        Dim i As Short
        Dim MandantNr As Integer
        Dim X_DbErrorOccur, updt_Mandanten As Boolean
        Dim where, what, valX, insStmt, updStmt, logDescr As String

        'check required strings - reset BackColor (to white or red)
        For i = 1 To MAX_EDIT
            ' The CheckSql result replaces the text, so both the empty check and the SQL statement
            ' use the processed value.
            Dummy = DATABASE.CheckSql(txtEdit(i).Text, True)
            txtEdit(i).Text = Dummy
        Next i
        'test of all required textfields in dialogform
        For i = 1 To MAX_EDIT
            Dummy = txtEdit(i).Text
            If Dummy = "" Then
                ELS4_FCT.BeepZ()
                txtEdit(i).Focus()
                Exit Sub
            End If
        Next i
        MousePointer = 11
        Select Case CStr(Me.Tag)
            Case "update"
                ' Only the description is editable. If it equals the loaded value, OK behaves like
                ' Cancel and no update is sent.
                updt_Mandanten = (txtEdit(1).Text <> ar(2))
                ' 1. Pruefung : Veraendert ?
                If Not updt_Mandanten Then
                    MousePointer = 0
                    ' Calls the Cancel handler directly, so the dialog closes with DialogResult
                    ' Cancel.
                    cmdEsc_Click(cmdEsc, New System.EventArgs())
                    Exit Sub
                End If
                ' 2.: Kopf - update
                ' Aenderungen sammeln
                Dummy = using1S("update # ", xtable)
                'set-Teil
                what = "" : logDescr = ""
                If updt_Mandanten Then
                    what = what & "Beschreibung='" & txtEdit(1).Text & "', "
                    ' Logs old and new text, e.g. "A" changed to "B" logs "A -> B".
                    logDescr = using2S("# -> #", ar(2), txtEdit(1).Text)
                End If
                ' Every update also stamps the database time via now(*) and the current bediener
                ' as the last changer.
                what = what & "letzteaenderung_am=now(*), "
                what = what & using1S("letzteaenderung_von='#'", bediener)
                updStmt = using1S("set #", what)
                'where-Teil
                where = " where MandantNr=" & mandant.MandantNr
                'zusammensetzen
                updStmt = Dummy & updStmt & where
                'protokollieren
                valX = using1I(LG(874), mandant.MandantNr)
                ' On failure the method returns with the form still open; on success control falls
                ' through to the OK result.
                If Not DATABASE.SQL_ExecUpdateStatement(valX, "", logDescr, updStmt, 0, X_DbErrorOccur, bediener, mandant.MandantNr, True) Then
                    MousePointer = 0
                    Exit Sub
                End If
            Case Else
                ' "Neuer Eintrag " => insert 
                MandantNr = valI(txtEdit(0).Text)
                Dummy = CStr(MandantNr)
                Dummy = Dummy & ", '" & txtEdit(1).Text & "', "
                Dummy = Dummy & "now(*), '" & bediener & "'"
                insStmt = using2S("insert into # values(#)", xtable, Dummy)
                logDescr = txtEdit(1).Text
                valX = using1I(LG(874), MandantNr)
                ' As with update, a failed insert keeps the dialog open for another try.
                If Not DATABASE.SQL_ExecInsertStatement(valX, "", logDescr, insStmt, 0, X_DbErrorOccur, bediener, MandantNr, True) Then
                    MousePointer = 0
                    Exit Sub
                End If
        End Select
        MousePointer = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
    ''' <summary>
    ''' Re-entry guard: while cmdOkX_Click runs, a second OK click is ignored.
    ''' </summary>
    Dim WaitOnReturn As Boolean
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        If WaitOnReturn Then Exit Sub
        WaitOnReturn = True
        cmdOkX_Click()
        WaitOnReturn = False
    End Sub

    Private Sub mandantF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F1 opens help only when no Shift, Ctrl or Alt modifier is held.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
        Dim eKeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
        Select Case eKeyCode
            Case System.Windows.Forms.Keys.F1
                My.Forms.els4F.ShowHelpContextID(4510) : Return
        End Select
    End Sub
    Private Sub mandantF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
        Select Case KeyAscii
            ' Enter is turned into Tab, moving to the next control, and Handled stops the key from
            ' being processed further.
            Case 13
                System.Windows.Forms.SendKeys.SendWait("{Tab}")
                eventArgs.Handled = True
        End Select
    End Sub
    Private Sub mandantF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        ' Shown runs once the form is visible, so the wait cursor and Refresh paint before the
        ' database read. Any read failure ends with DialogResult Abort.
        MousePointer = 11
        Me.Refresh()

        Dim X_DbError As Boolean
        Dim i, X_MaxMandantNr, AnzRows As Integer
        Dim Values(,) As String
        Dim iRows As Integer
        Dim editFilter As String
        ' einlesen und nach lesbar umcodieren
        If CStr(Me.Tag) = "update" Then ' update
            txtEdit(0).Text = CStr(mandant.MandantNr) ' DBspezifisch eine Zahl
            AnzRows = 1
            Dim AnzFields As Integer = MAX_TABLE_FIELDS
            ReDim Values(AnzRows, AnzFields)
            Dim Fields As String = "*"
            Dim where As String = "where MandantNr=" & mandant.MandantNr
            Dim Sort As String = ""
            ' A failed read aborts; a read that finds no row shows a message and also aborts.
            If Not ReadXRowsXFields(xtable, Fields, where, Sort, AnzFields, AnzRows, Values, 100, iRows, X_DbError, 0, 0) Then
                Values = Nothing : MousePointer = 0 : Me.DialogResult = System.Windows.Forms.DialogResult.Abort : Exit Sub
            End If
            If iRows = 0 Then
                Values = Nothing : MousePointer = 0 : MsgBoxDbg(xtable & "." & using1S(LG(876), txtEdit(0).Text), MsgBoxStyle.Exclamation, "") : Me.DialogResult = System.Windows.Forms.DialogResult.Abort : Exit Sub
            End If
            ReDim ar(4)
            ' Copies columns 1 to 4 of the first returned row into ar.
            For i = 1 To 4
                ar(i) = Values(1, i)
            Next

            Values = Nothing
            lblLastChanged.Text = DateTimeDbToGr(ar(3)) & vbCrLf & ar(4)
            lblAction.Text = using1I(LG(875), mandant.MandantNr)
        Else ' insert
            ' fuer den Neueintrag neue EigenNr <> 0 besorgen:
            editFilter = " where MandantNr >0"
            ' Counts rows with MandantNr above 0, and the proposal is that count plus one. For
            ' example, 3 rows propose 4. If the count has reached MAX_MANDANT, the dialog refuses
            ' and aborts.
            X_MaxMandantNr = Get_Count(xtable, editFilter, 0, X_DbError)
            If X_DbError Then
                MousePointer = 0
                Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                Exit Sub
            End If
            If X_MaxMandantNr >= MAX_MANDANT Then
                Dim fMsg As String = using1I(LG(878), X_MaxMandantNr) & vbCrLf
                fMsg = fMsg & LG(879)
                MsgBox1(fMsg, MsgBoxStyle.Information, "")
                MousePointer = 0
                Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                Exit Sub
            End If
            txtEdit(0).Text = CStr(X_MaxMandantNr + 1)
            ' Empty baseline for insert, so the description field starts blank.
            ReDim ar(4) : ar(1) = "" : ar(2) = "" : ar(3) = "" : ar(4) = ""
            lblAction.Text = LG(877)
            lblLastChanged.Text = StringS(".", 25) & vbCrLf & StringS(".", 25)
        End If
        ' Both branches meet here and fill the description from ar(2) before giving it focus.
        txtEdit(1).Text = ar(2)
        MousePointer = 0
        xSetFocus(txtEdit(1), False)
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub
    Private FormLoaded As Boolean
    Private Sub mandantF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Keeps initialisation from running twice; the flag is cleared only in Disposed.
        If Me.FormLoaded Then Exit Sub
        Me.FormLoaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        Me.CenterToParent()
        Me.Text = ELS4_INFO & LG(872)
        Frame1.Text = ""
        Frame2.Text = ""
        lblAction.Text = ""
        lblChanged.Text = LG(117) & " :" & vbCrLf & LG(118) & " :"
        lblLastChanged.Text = ""
        lblEdit(0).Text = LG(873)
        lblEdit(1).Text = LG(120) & " :"
        Dim i As Short
        For i = 0 To MAX_EDIT
            txtEdit(i).Text = ""
        Next i
        ' Light yellow background marks the number field.
        txtEdit(0).BackColor = System.Drawing.Color.FromArgb(255, 255, 192)
        ' Table used by Shown and by the OK statements.
        xtable = "quadalin.Mandanten"
        cmdOk.Text = LG(97)
        cmdEsc.Text = LG(10)
        cmdOk.Tag = "ok"
    End Sub

    ''' <summary>
    ''' Clears fields, labels and ar so that a reused instance starts empty. Load will not re-run
    ''' while FormLoaded is still set.
    ''' </summary>
    Private Sub mandantF_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        lblAction.Text = ""
        lblLastChanged.Text = ""
        Dim i As Short
        For i = 0 To MAX_EDIT
            txtEdit(i).Text = ""
        Next i
        Erase ar
    End Sub
    Private Sub mandantF_Disposed(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        ' Allows Load to initialise again after disposal.
        FormLoaded = False
    End Sub

End Class
