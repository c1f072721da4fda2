' Runs a dialog that shows one row of the quadalin.Feiertage table for viewing, or collects a
' date, description and next-year flag for a new row. Load sets captions and the table name. Shown
' reads Me.Tag: "update" loads the row with the given FeiertagsNr into ar and shows it read-only;
' any other value fills ar with defaults for an insert. OK runs UpdInsFeiertag, which validates
' the input, writes an UPDATE or INSERT, refreshes the list views on els4F, and sends an online
' command when a date is written. FormClosing clears the controls, and UnloadMode decides whether
' a delayed Unload follows.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports skctrl4.ctrl_txt
Friend Class feiertagF
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ar is sized 0..8. Slots 1..8 hold the row's columns in table order: 1 number, 2 description,
    ''' 3 date in database form, 4 calendar number, 5 next-year flag, 6 change time, 7 user, 8
    ''' backup flag. Slot 0 is unused.
    ''' </summary>
    Const MAX_TABLE_FIELDS As Integer = 8
    ''' <summary>
    ''' Only txtEdit(1) (date) and txtEdit(2) (description) are checked. txtEdit(0) holds the record
    ''' number and is not validated.
    ''' </summary>
    Const MAX_EDIT As Short = 2
    ''' <summary>
    ''' In update mode ar holds the values as read, and UpdInsFeiertag compares the edited controls
    ''' against them to find changes.
    ''' </summary>
    Dim ar() As String
    Dim xtable As String

    ''' <summary>
    ''' UnloadMode records why the form is closing. FormClosing starts the timer only while the mode
    ''' is still ulUser.
    ''' </summary>
    Dim WithEvents UnloadTimer As New System.Windows.Forms.Timer
    Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    ''' <summary>
    ''' The mode is set to ulUnload before the tick fires. Otherwise the Close inside Unload would
    ''' raise FormClosing again and restart the timer.
    ''' </summary>
    Private Sub StartUnloadTimer()
        With UnloadTimer
            .Interval = 40
            .Enabled = True
        End With
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
    End Sub
    Public Sub Unload()
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Close()
    End Sub
    ' Central HelpContextID
    Dim FormHelpContextID As Integer
    Public Property HelpContextID() As Integer
        Get
            HelpContextID = FormHelpContextID
        End Get
        Set(ByVal Value As Integer)
            FormHelpContextID = Value
        End Set
    End Property
    Dim FormMousePtr As Integer
    ''' <summary>
    ''' Only codes 0, 11 and 13 are accepted; any other value raises error 5. cmdOk_Click treats a
    ''' nonzero value as "busy".
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = Cursors.Default
                Case 11
                    Me.Cursor = Cursors.WaitCursor
                Case 13
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Setting ulCancel keeps FormClosing from starting the unload timer.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        ' This ignores repeated clicks while a save is still running.
        If MousePointer <> 0 Then Exit Sub
        MousePointer = 11
        Dim okFlg As Boolean = UpdInsFeiertag()
        MousePointer = 0
        ' On failure the dialog stays open; UpdInsFeiertag has already beeped or shown a message
        ' and set the focus.
        If Not okFlg Then Exit Sub
        Me.Tag = "ok"
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Returns False by default, so every early Exit Function means "stay open". True is set only
    ''' when nothing changed, when the insert is skipped, or after a successful write.
    ''' </summary>
    Private Function UpdInsFeiertag() As Boolean
        Dim Datum As String
        Dim ss As String = ""
        Dim i As Short
        ' The trimmed text is written back so the emptiness test and the later comparisons with ar
        ' all see the same trimmed values.
        For i = 1 To MAX_EDIT
            ss = Trim(txtEdit.Item(i).Text)
            txtEdit.Item(i).Text = ss
        Next i
        ' When this loop ends, ss holds the description. The DateCheck call below supplies ss as
        ' the checked date.
        For i = 1 To MAX_EDIT
            ss = txtEdit.Item(i).Text
            If ss = "" Then
                ELS4_FCT.BeepZ()
                ELS4_FCT.xSetFocus(txtEdit.Item(i), False)
                Exit Function
            End If
        Next i
        If Not DATE_CHK.DateCheck(txtEdit.Item(1).Text, ss) Then
            ELS4_FCT.BeepZ()
            ELS4_FCT.xSetFocus(txtEdit.Item(1), False)
            Exit Function
        End If
        ' A date whose integer value is below DATE_CHK.DateToInteger() is rejected, and the focus
        ' returns to the date field.
        Dim d10 As Integer = DATE_CHK.Date10ToInteger(ss)
        Dim d0 As Integer = DATE_CHK.DateToInteger()
        If d10 < d0 Then
            ELS4_FCT.MsgBox1(ELS4_FCT.using1S(ELS_4.LG(443), ss), MsgBoxStyle.Exclamation, "")
            ELS4_FCT.xSetFocus(txtEdit.Item(1), False)
            Exit Function
        End If
        txtEdit.Item(1).Text = ss
        Dim backupflag As Integer = 0
        Dim DateChanged, DescrChanged, NextYearChanged As Boolean
        Dim sqlcmd As String
        Dim tmo As Boolean
        Dim ftrkl As Integer
        ''''''''''''''''
        '        UPDATE table
        ''''''''''''''''
        If CStr(Me.Tag) = "update" Then
            ' The check state is compared as text ("0" or "1") against ar(5), which is stored the
            ' same way.
            DateChanged = txtEdit.Item(1).Text <> DATABASE.DateDbToGr(ar(3))
            DescrChanged = txtEdit.Item(2).Text <> ar(2)
            NextYearChanged = CStr(chkNextYear.CheckState) <> ar(5)
            ' If nothing changed, True is returned without touching the database, so OK simply
            ' closes the dialog.
            If Not (DateChanged Or DescrChanged Or NextYearChanged) Then
                UpdInsFeiertag = True
                Exit Function
            End If
            ss = ELS4_FCT.using1S("update # ", xtable)
            ' The SET list gets only the changed columns, each ending in a comma. The audit
            ' columns are always appended last, so no comma is left over. Example with only the
            ' description changed: "set Beschreibung='X',letzteaenderung_am=now(*),
            ' letzteaenderung_von='user' where FeiertagsNr=12".
            Dim wh1 As String = ""
            Dim wh2 As String
            Dim Comment As String
            ' The log text starts with the old date, and each changed column appends "old -> new"
            ' or the new value.
            Comment = DATABASE.DateDbToGr(ar(3)) & " : "
            If DescrChanged Then
                wh1 = wh1 & "Beschreibung='" & DATABASE.CheckSql(txtEdit.Item(2).Text, True) & "'" & ","
                Comment = ELS_4.AddByComma(Comment, ELS4_FCT.using2S("# -> #", ar(2), txtEdit.Item(2).Text))
            End If
            If DateChanged Then
                wh1 = wh1 & "Datum='" & DATE_CHK.Date10ToDb(txtEdit.Item(1).Text) & "'" & ","
                Comment = ELS_4.AddByComma(Comment, ELS4_FCT.using1S(ELS_4.LG(444), txtEdit.Item(1).Text))
            End If
            If NextYearChanged Then
                wh1 = wh1 & "FTagNextYearOk=" & CStr(chkNextYear.CheckState) & ","
                Comment = ELS_4.AddByComma(Comment, ELS4_FCT.using2S("#=#", chkNextYear.Text, CStr(chkNextYear.CheckState)))
            End If
            wh1 = wh1 & "letzteaenderung_am=now(*), "
            wh1 = wh1 & ELS4_FCT.using1S("letzteaenderung_von='#'", ELS_4.bediener)
            wh2 = ELS4_FCT.using2S("set # where FeiertagsNr=#", wh1, txtEdit.Item(0).Text)
            sqlcmd = ss & wh2
            Dim act_cmdcode As Integer
            ' The command code is nonzero only when the date changed.
            If DateChanged Then act_cmdcode = -196 Else act_cmdcode = 0
            If Not DATABASE.SQL_ExecUpdateStatement(ELS_4.TBL_FEIERTAG, "", Comment, sqlcmd, act_cmdcode, tmo, ELS_4.bediener, backupflag, True) Then Exit Function
            If DateChanged Then
                ' After a date change, a true tmo is reported with the same message as the
                ' duplicate check on insert, and the dialog stays open.
                If tmo Then
                    ELS4_FCT.MsgBox1(ELS4_FCT.using1S(ELS_4.LG(445), txtEdit.Item(1).Text), MsgBoxStyle.Information, "")
                    ELS4_FCT.xSetFocus(txtEdit.Item(1), False)
                    Exit Function
                End If
            End If

            Dim lv1item As System.Windows.Forms.ListViewItem
            Dim key_lv1, key_lv2 As String
            ' The selected lv1 row is edited in place only if its Name equals the tree node name
            ' plus "_" plus the record number (node N, record 12 gives "N_12"). lv2 is then
            ' reloaded for the calendar number taken from field 1 of the node name.
            lv1item = els4F.lv1.SelectedItem
            key_lv1 = els4F.tv1.SelectedNode.Name
            key_lv2 = key_lv1 & "_" & txtEdit.Item(0).Text
            If lv1item.Name = key_lv2 Then 'same selection
                lv1item.Text = txtEdit.Item(1).Text
                lv1item.SubItems(1).Text = txtEdit.Item(2).Text
            End If
            lv1item = Nothing
            ftrkl = ELS4_FCT.valI(TVLV_FCT.tvlv_SplitX(key_lv1, 1))
            FEIERTAG1.Get_Ftage_lv2(ftrkl, els4F.lv2, ELS_4.feiertag.FeiertagNr, False)
            els4F.lv2.DoClick(True)
        Else
            ''''''''''''''
            '        INSERT table
            ''''''''''''''
            '    test if feiertag(datum+ftagkalendernr) does not already exist
            ''''''''''''''
            Datum = DATE_CHK.Date10ToDb(txtEdit.Item(1).Text)
            Dim fld As String = "FeiertagsNr"
            ' A new row is refused if the same calendar number already has a row on this date.
            Dim wh As String = "where FTagKalenderNr=" & ELS_4.feiertag.FTagKalenderNr & " and Datum='" & Datum & "'"
            Dim FtagNr As String
            Dim fehler As Boolean
            FtagNr = ELS_4.Get_Field(xtable, fld, wh, fehler, False)
            If fehler Then
                Exit Function
            End If
            If FtagNr <> "" Then
                ELS4_FCT.MsgBox1(ELS4_FCT.using1S(ELS_4.LG(445), txtEdit.Item(1).Text), MsgBoxStyle.Information, "")
                txtEdit.Item(1).Focus()
                Exit Function
            End If
            ''''''
            '   int feiertag
            ''''''
            If ELS_4.feiertag.FeiertagNr = -2 Then
                UpdInsFeiertag = True
                Exit Function
            Else
                ' The values follow the column order of ar(1..8). The number column gets null, and
                ' the number is read back after the insert.
                ss = "null, '"
                ss = ss & DATABASE.CheckSql(txtEdit.Item(2).Text, True) & "','"
                ss = ss & Datum & "',"
                ss = ss & ELS_4.feiertag.FTagKalenderNr & ","
                ss = ss & chkNextYear.CheckState & ","
                ss = ss & "now(*),'" & ELS_4.bediener & "',"
                ss = ss & backupflag
            End If
            sqlcmd = ELS4_FCT.using2S("insert into # values(#)", xtable, ss)
            Dim stchanged As String = ELS4_FCT.Format2(txtEdit.Item(1).Text, txtEdit.Item(2).Text)
            If Not DATABASE.SQL_ExecInsertStatement(ELS_4.TBL_FEIERTAG, "", stchanged, sqlcmd, 0, tmo, ELS_4.bediener, backupflag, True) Then Exit Function
            '
            '    Get new record
            '
            fld = "FeiertagsNr"
            ' The same date and calendar-number pair used in the duplicate check finds the new
            ' row's number.
            wh = ELS4_FCT.using2S("where Datum='#' and FTagKalenderNr=#", Datum, ELS_4.feiertag.FTagKalenderNr)
            ELS_4.feiertag.FeiertagNr = ELS_4.Get_Result(xtable, fld, wh, fehler)
            If fehler Then Exit Function
            '
            '        Basisdaten  lesen
            '
            Dim FtagNrKey As String
            ' The key is "FTAG-" followed by the number formatted by str0 with width 3. It is
            ' resolved to the calendar key, from which both list views are rebuilt.
            FtagNrKey = "FTAG-" & ELS4_FCT.str0(ELS_4.feiertag.FeiertagNr, 3)
            Dim ltrkey, kalenderkey As String
            kalenderkey = TVLV_FCT.tvlvFtagKey(FtagNrKey, fehler)
            If fehler Then Exit Function
            ftrkl = CShort(TVLV_FCT.tvlv_SplitX(kalenderkey, 1))
            ltrkey = "tvlv-ftagkl_" & ftrkl
            FEIERTAG1.Get_FtageShort_lv1(els4F.lv1, ltrkey)
            FEIERTAG1.Get_Ftage_lv2(ftrkl, els4F.lv2, ELS_4.feiertag.FeiertagNr, True)
            ' An insert always counts as a date change, so the online command below is sent.
            DateChanged = True
        End If

        ' The "FE" command goes out only when a date was written, by an update or an insert. A
        ' change to only the description or the flag sends nothing.
        If DateChanged Then
            ONLINE.Send_OnlineCmd("FE", 0, 0, "null", True, 0, False)
        End If
        UpdInsFeiertag = True
    End Function

    ''' <summary>
    ''' F1 opens help only when no modifier key is held.
    ''' </summary>
    Private Sub feiertagF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
        Select Case eventArgs.KeyCode
            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(HelpContextID)
        End Select
    End Sub

    Private Sub feiertagF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
        Select Case KeyAscii
            ' Keys.Enter has value 13, the carriage-return character code, so Enter moves the
            ' focus like Tab.
            Case System.Windows.Forms.Keys.Enter
                System.Windows.Forms.SendKeys.SendWait("{Tab}")
                eventArgs.Handled = True
        End Select
    End Sub

    Private Sub feiertagF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        With Me
            Dim fehler As Boolean
            Dim readOk As Boolean
            MousePointer = 11
            .Refresh()
            ''''''''
            '   user text
            ''''''''
            Dim irow2 As Integer
            Dim fields, lines As Integer
            If CStr(Me.Tag) = "update" Then
                lines = 1
                fields = 8
                ' The copy loop below reads row 1 of iRows, and irow2 receives the number of rows
                ' found.
                Dim iRows(lines, fields) As String
                Dim fieldlist, wherec, orderc As String
                fieldlist = "*"
                txtEdit.Item(0).Text = ELS_4.feiertag.FeiertagNr
                wherec = ELS4_FCT.using1S("where FeiertagsNr=#", txtEdit.Item(0).Text)
                orderc = ""
                readOk = ELS_4.ReadXRowsXFields(xtable, fieldlist, wherec, orderc, fields, lines, iRows, 100, irow2, fehler, 0, 0)
                ' Both the read failure and the missing-row case set ulCancel before Abort, so the
                ' close does not start the unload timer.
                If Not readOk Then
                    iRows = Nothing
                    MousePointer = 0
                    UnloadMode = CONSTS.UnloadModeEnum.ulCancel
                    DialogResult = System.Windows.Forms.DialogResult.Abort
                    Exit Sub
                End If
                If irow2 = 0 Then
                    MousePointer = 0
                    ELS4_FCT.MsgBox1(xtable & "." & ELS4_FCT.using1S(ELS_4.LG(446), txtEdit.Item(0).Text), MsgBoxStyle.Exclamation, "")
                    UnloadMode = CONSTS.UnloadModeEnum.ulCancel
                    DialogResult = System.Windows.Forms.DialogResult.Abort
                    Exit Sub
                End If
                '
                '    put old values into array ar(0..MAX_TABLE_FIELDS)
                '
                ReDim ar(MAX_TABLE_FIELDS)
                Dim i As Integer
                For i = 1 To MAX_TABLE_FIELDS
                    ar(i) = iRows(1, i)
                Next i
                iRows = Nothing
                '
                '    put old values into dialog
                '
                lblLastChanged.Text = DATABASE.DateTimeDbToGr(ar(6)) & vbCrLf & ar(7)
                ' Update mode shows the row read-only: inputs and OK are disabled and marked with
                ' this back colour. FormClosing checks the same colour to enable them again.
                txtEdit.Item(1).Enabled = False
                txtEdit.Item(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
                txtEdit.Item(2).Enabled = False
                txtEdit.Item(2).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
                chkNextYear.Enabled = False
                cmdOk.Enabled = False
                cmdOk.Tag = "cancel"
                lblAction.Text = ELS4_FCT.using2S(ELS_4.LG(447), DATABASE.DateDbToGr(ar(3)), ar(2))
            Else
                '    create dump-data  array ar(0..MAX_TABLE_FIELDS)
                '
                ReDim ar(MAX_TABLE_FIELDS)
                ' Insert defaults: "--" appears as the number, and the flag "0" leaves the check
                ' box unchecked.
                ar(1) = "--"
                ar(2) = ""
                ar(3) = ""
                ar(4) = ELS_4.feiertag.FTagKalenderNr
                ar(5) = "0"
                ar(6) = ""
                ar(7) = ""
                ar(8) = ""
                lblAction.Text = ELS_4.LG(449)
                lblLastChanged.Text = ELS4_FCT.StringS(".", 25) & vbCrLf & ELS4_FCT.StringS(".", 25)
                txtEdit.Item(0).Text = ar(1)
            End If
            ' Both modes fill the controls from ar in the same way.
            txtEdit.Item(1).Text = DATABASE.DateDbToGr(ar(3))
            txtEdit.Item(2).Text = ar(2)
            chkNextYear.CheckState = ELS4_FCT.CCheckBoxState(ELS4_FCT.CBoolToAbsI(ar(5) = "1"))
            MousePointer = 0
            On Error GoTo 0


            ' Focus errors are ignored. The date field gets the focus when it is enabled,
            ' otherwise the Esc button does.
            On Error Resume Next
            If txtEdit.Item(1).Enabled Then
                ELS4_FCT.xSetFocus(txtEdit.Item(1), False)
            Else
                ELS4_FCT.xSetFocus(cmdEsc, False)
            End If
            On Error GoTo 0

            ' From here on, a close that is not OK or Esc counts as a user close, and FormClosing
            ' then starts the unload timer.
            UnloadMode = CONSTS.UnloadModeEnum.ulUser

        End With

    End Sub


    Private Sub feiertagF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim i As Short
        ' ELS_4.feiertagF_loaded is shared with the rest of the program and cleared in Disposed,
        ' so this setup runs at most once while the flag is set.
        If (ELS_4.feiertagF_loaded) Then Exit Sub
        ELS_4.feiertagF_loaded = True

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        CenterToParent()
        Me.Left = Me.Left + 54
        Me.Text = ELS_4.ELS4_INFO & ELS_4.LG(450)
        Frame1.Text = ""
        Frame2.Text = ""
        lblAction.Text = ""
        lblChanged.Text = ELS_4.LG(117) + " :" + vbCrLf + ELS_4.LG(118) + " :"
        lblLastChanged.Text = ""
        lblEdit.Item(0).Text = ELS_4.LG(451) + " :"
        lblEdit.Item(1).Text = ELS_4.LG(452) + " :"
        lblEdit.Item(2).Text = ELS_4.LG(120) + " :"
        For i = 0 To 2
            txtEdit.Item(i).Text = ""
        Next i
        ' Every SQL statement in this form uses this table name.
        xtable = "quadalin.Feiertage"
        chkNextYear.Text = ELS_4.LG(1205)
        cmdOk.Text = ELS_4.LG(97)
        cmdEsc.Text = ELS_4.LG(10)
        cmdOk.Tag = "ok"
        ' The record-number field is visible only in debug mode.
        lblEdit.Item(0).Visible = ELS_4.DO_DEBUGMODE
        txtEdit.Item(0).Visible = ELS_4.DO_DEBUGMODE
        HelpContextID = 4410

    End Sub

    Private Sub feiertagF_FormClosing(ByVal eventSender As Object, ByVal eventArgs As FormClosingEventArgs) Handles Me.FormClosing
        Dim i As Short
        lblAction.Text = ""
        lblLastChanged.Text = ""
        ' The back colour marks a form left in read-only update mode, and the controls and OK are
        ' enabled again for the next use.
        If System.Drawing.ColorTranslator.ToOle(txtEdit.Item(1).BackColor) = &HF0FFFF Then
            txtEdit.Item(1).Enabled = True
            txtEdit.Item(2).Enabled = True
            txtEdit.Item(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            txtEdit.Item(2).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            chkNextYear.Enabled = True
            cmdOk.Enabled = True
            cmdOk.Tag = "ok"
        End If
        ' Each text field keeps a SQL-escaped copy of its text in Tag, and the check state is kept
        ' in chkNextYear.Tag, before the controls are cleared.
        For i = 0 To 2
            txtEdit.Item(i).Tag = DATABASE.CheckSql(txtEdit.Item(i).Text, True)
            txtEdit.Item(i).Text = ""
        Next i
        chkNextYear.Tag = CStr(chkNextYear.CheckState)
        chkNextYear.CheckState = System.Windows.Forms.CheckState.Unchecked
        ar = Nothing
        ' Only a user close starts the timer; OK, Esc, abort and Unload have already changed
        ' UnloadMode.
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then StartUnloadTimer()
    End Sub

    Private Sub feiertagF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ELS_4.feiertagF_loaded = False
    End Sub

    ''' <summary>
    ''' The timer is disabled first, so each start leads to exactly one Unload.
    ''' </summary>
    Private Sub UnloadTimer_Tick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles UnloadTimer.Tick
        UnloadTimer.Enabled = False
        Unload()
    End Sub
End Class
