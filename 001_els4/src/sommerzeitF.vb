''' <summary>
''' A dialog form that edits one date period: a start date stored with the time 02:00 and an end
''' date stored with 03:00. When Tag is "update" it changes the existing table row; otherwise it
''' inserts a new row. Load sets captions and the table name, Shown reads the row into ar (or blanks
''' ar) and fills both text boxes, and OK validates the dates and writes the SQL through DATABASE.
''' OK then refreshes the main form's list views and sends an online command. The caller must set
''' Tag before showing the form, and each path ends by setting DialogResult.
''' </summary>
Friend Class sommerzeitF
	Inherits System.Windows.Forms.Form
	'
	Private Const MAX_TABLE_FIELDS As Short = 5
	'
	Private Const MAX_EDIT As Short = 2 'JJJJ, VON, BIS
	'
	'
	'
	Private ar() As String
	''' <summary>
	''' Holds the table name, which is set in Load and used both by the read in Shown and by the
	''' update or insert in OK.
	''' </summary>
	Private xtable As String
	'
	Public Sub Unload()
		' Marks the close as program-driven before Close raises FormClosing.
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Close() '<=  nicht Me.Close()! (-> rekursion)
	End Sub
	' 
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	Private FormMousePtr As Integer
	''' <summary>
	''' Maps the numeric codes used in this form to cursors: 0 is the default, 11 is wait and 13 is
	''' app-starting; any other value raises an error.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal NewPtr As Integer)
			FormMousePtr = NewPtr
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
	' 
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		' Setting DialogResult ends the modal dialog; OK also calls this handler when nothing
		' changed.
		Me.Tag = "cancel" 'reset changes 
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	'
	Private bv As Boolean
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		' bv stays set for the whole of cmdOkX_Click, so a second click during a message box or
		' database call is ignored.
		If bv Then Exit Sub 'prevent reentrance
		bv = True
		cmdOkX_Click()
		bv = False
	End Sub
	'
	Private Sub cmdOkX_Click()
		'
		Dim s As String
		'
		s = ""
		'
		Dim command2 As String
		Dim changld As Boolean
		Dim changlausd As Boolean
		Dim ix As Short
		'
		'---------------------------------------
		' check for empty fields ->
		For ix = 1 To MAX_EDIT
			' The trimmed text is written back, so the empty check and the stored dates see the
			' same value.
			s = Trim(txtEdit(ix).Text)
			txtEdit(ix).Text = s
		Next ix
		'
		For ix = 1 To MAX_EDIT
			s = txtEdit(ix).Text
			' Stops at the first empty box, beeps and focuses it, so a blank start date is
			' reported before a blank end date.
			If s = "" Then
				BeepZ()
				txtEdit(ix).Focus()
				Exit Sub
			End If
		Next ix
		'
		Dim wert1 As Integer
		Dim wert2 As Integer
		'1)
		If Not DATE_CHK.DateCheck((txtEdit(1).Text), s) Then
			BeepZ()
			txtEdit(1).Focus()
			Exit Sub
		Else
			wert1 = DATE_CHK.Date10ToInteger(s)
			'
			If wert1 < DATE_CHK.DateToInteger() Then
				MsgBox1(using1S(LG(443), s), MsgBoxStyle.Exclamation, "")
				txtEdit(1).Focus()
				Exit Sub
			End If
			'
			txtEdit(1).Text = s
		End If
		'2)
		If Not DATE_CHK.DateCheck((txtEdit(2).Text), s) Then
			BeepZ()
			txtEdit(2).Focus()
			Exit Sub
		Else
			wert2 = DATE_CHK.Date10ToInteger(s)
			'
			If DATE_CHK.Date10ToInteger(s) < DATE_CHK.DateToInteger() Then
				MsgBox1(using1S(LG(443), s), MsgBoxStyle.Exclamation, "")
				txtEdit(2).Focus()
				Exit Sub
			End If
			'
			If wert2 <= wert1 Then
				BeepZ()
				txtEdit(2).Focus()
				Exit Sub
			End If
			'
			txtEdit(2).Text = s
		End If
		'---------------------------------------
		'
		Dim curUserId As Integer : curUserId = 0
		Dim DATUM1 As String
		Dim DATUM2 As String 'mmddyyyy HH:MM:SS
		'
		Dim sqlFields, sqlWhere, sqlStatement, sLB As String
		'
		MousePointer = 11
		Select Case CStr(Me.Tag)
			Case "update"
				' Each box is compared with the stored value formatted by DateTimeDbToGr, with the
				' fixed time appended, so only changed columns enter the SET clause: if only the
				' end changed, command2 holds AusDatum plus the two change-tracking columns.
				changld = Not (txtEdit(1).Text & " 02:00" = DATABASE.DateTimeDbToGr(ar(1)))
				changlausd = Not (txtEdit(2).Text & " 03:00" = DATABASE.DateTimeDbToGr(ar(2)))
				If Not (changld Or changlausd) Then
					MousePointer = 0
					' No write when nothing changed; the form closes as if cancelled.
					cmdEsc_Click(cmdEsc, New System.EventArgs()) 'unchanged: simulate ESC
					Exit Sub
				End If
				'
				sqlStatement = using1S("update # ", xtable) '-> table_name
				'
				command2 = ""
				sLB = ""
				If (changld) Then
					DATUM1 = DATE_CHK.Date10ToDb(txtEdit(1).Text) & " 02:00:00"
					command2 = command2 & "EinDatum=" & DATABASE.Convert_DateTime(DATUM1) & ","
					'
					sLB = using1S(LG(453), txtEdit(1).Text)
				End If
				If (changlausd) Then
					DATUM2 = DATE_CHK.Date10ToDb(txtEdit(2).Text) & " 03:00:00"
					command2 = command2 & "AusDatum=" & DATABASE.Convert_DateTime(DATUM2) & ","
					'
					sLB = AddByComma(sLB, using1S(LG(454), txtEdit(2).Text))
				End If
				command2 = command2 & "letzteaenderung_am=now(*),"
				' Doubling apostrophes keeps a user name that contains a quote inside the SQL
				' string literal.
				command2 = command2 & using1S("letzteaenderung_von='#'", Replace(bediener, "'", "''"))
				'
				sqlFields = using1S("set #", command2)
				sqlWhere = sqlStatement & sqlFields
				'
				If Not DATABASE.SQL_ExecUpdateStatement(ELS_4.TBL_SOMMERZEIT, "", sLB, sqlWhere, 0, False, bediener, curUserId, True) Then
					MousePointer = 0
					Exit Sub
				End If
				'laufende listview aktualisieren
				If (changld Or changlausd) Then ' datum
					Dim l1 As System.Windows.Forms.ListViewItem
					' The period's item in the upper list by its key: unselected there (Ctrl+click) while it is
					' chosen in the lower list, SelectedItem is Nothing and the update ended the program.
					l1 = els4F.lv1.ListItems.Item("tvlv-szeit_1") 'lv1
					If l1 IsNot Nothing Then
						l1.Text = txtEdit(1).Text
						l1.SubItems.Item(1).Text = txtEdit(2).Text
					End If
					l1 = Nothing
				End If
				' Reloads the lower list from the database after the update.
				FEIERTAG1.Get_SZeit_lv2(els4F.lv2, False)
			Case Else
				'
				s = DATE_CHK.Date10ToDb(txtEdit(1).Text) & " 02:00:00"
				DATUM1 = DATABASE.Convert_DateTime(s)
				s = DATE_CHK.Date10ToDb(txtEdit(2).Text) & " 03:00:00"
				DATUM2 = DATABASE.Convert_DateTime(s)
				'
				sqlFields = DATUM1 & "," & DATUM2 & ","
				' The values list has no column names, so its order (start, end, change time,
				' user, user id) must match the table's column order; these are the five fields
				' Shown reads.
				sqlFields = sqlFields & "now(*),'" & Replace(bediener, "'", "''") & "',"
				sqlFields = sqlFields & curUserId
				sqlStatement = using2S("insert into # values(#)", xtable, sqlFields)
				'
				sLB = txtEdit(1).Text & " - " & txtEdit(2).Text
				If Not DATABASE.SQL_ExecInsertStatement(ELS_4.TBL_SOMMERZEIT, "", sLB, sqlStatement, 0, False, bediener, curUserId, True) Then
					MousePointer = 0
					Exit Sub
				End If
				' listview aktualisieren
				FEIERTAG1.Get_SZeit_lv2(els4F.lv2, False)
				' A new row also refreshes the tree, which an update does not do.
				els4F.Refresh_tv1(True, False, False)
		End Select
		'
		els4F.lv1.SelectAll()
		els4F.lv1.DoClick(True)
		'
		ONLINE.Send_OnlineCmd("SZ", 0, 0, "null", True, 0, False)
		'
		MousePointer = 0
		UnloadMode = CONSTS.UnloadModeEnum.ulOk
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
	' 
	Private Sub sommerzeitF_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		' F1 opens help only when no modifier key is held.
		If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
		'Short cut keys on function, control, and arrow keys
		Select Case eventArgs.KeyCode
			Case System.Windows.Forms.Keys.F1 '<f1>
				els4F.ShowHelpContextID(4510)
		End Select
	End Sub
	' 
	Private Sub sommerzeitF_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
		' Enter moves focus to the next control like Tab; setting Handled stops Enter from being
		' processed further.
		If KeyAscii = 13 Then 'Enter
			System.Windows.Forms.SendKeys.SendWait("{Tab}") 'Keys.Tab
			eventArgs.Handled = True
		End If
	End Sub
	'
	Private Sub sommerzeitF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
		MousePointer = 11
		'
		Me.Refresh()
		'
		Dim sqlReadFields As String
		Dim sWhere As String
		Dim sWhat As String
		Dim mdata(,) As String
		Dim OK As Boolean
		'
		Dim iFields As Integer
		Dim iRows As Integer
		'
		Dim gotit As Boolean
		Dim readCount As Integer
		'
		Select Case CStr(Me.Tag)
			Case "update"
				iRows = 1
				iFields = MAX_TABLE_FIELDS
				'
				ReDim mdata(iRows, iFields)
				'
				sqlReadFields = "*"
				sWhere = ""
				sWhat = ""
				' The empty where clause reads the table without a filter; only the first returned
				' row is used.
				OK = ELS_4.ReadXRowsXFields(xtable, sqlReadFields, sWhere, sWhat, iFields, iRows, mdata, 100, readCount, gotit, 0, 0)
				If Not OK Then
					mdata = Nothing
					MousePointer = 0
					Me.DialogResult = System.Windows.Forms.DialogResult.Abort
					Exit Sub
				End If
				' An empty table aborts the dialog after a message, because there is no row to
				' update.
				If readCount = 0 Then
					MousePointer = 0
					MsgBox1(xtable & "." & LG(455), MsgBoxStyle.Exclamation, "") '<tablename> nicht gefunden
					Me.DialogResult = System.Windows.Forms.DialogResult.Abort
					Exit Sub
				End If
				'
				' first entry only! read...1,iFields, iRows is ignored :)
				ReDim ar(MAX_TABLE_FIELDS)
				Dim i1 As Integer
				For i1 = 1 To MAX_TABLE_FIELDS
					' Fills ar(1) to ar(5) from row 1; ar(1) and ar(2) are the stored dates, and
					' ar(3) and ar(4) feed the last-changed label.
					ar(i1) = mdata(1, i1)
				Next i1
				mdata = Nothing
				lblLastChanged.Text = DATABASE.DateTimeDbToGr(ar(3)) & vbNewLine & ar(4)
				' With access right 1 the boxes and OK are disabled and coloured light yellow;
				' FormClosing uses that colour to undo the lock.
				If USER1.ZUGRIFFSRECHT(5) = 1 Then 'feiertag: nur löschrecht
					txtEdit(1).Enabled = False
					txtEdit(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF) 'light yellow
					txtEdit(2).Enabled = False
					txtEdit(2).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF) 'light yellow
					cmdOk.Enabled = False
					cmdOk.Tag = "cancel" 'disable changes
					lblAction.Text = LG(456)
				Else
					lblAction.Text = LG(457)
				End If
				'
			Case Else '=="new" oder nix
				' For a new entry ar is blank, and OK's insert path never reads it.
				ReDim ar(5)
				ar(1) = ""
				ar(2) = ""
				ar(3) = ""
				ar(4) = ""
				ar(5) = ""
				lblAction.Text = LG(458)
				lblLastChanged.Text = StringS(".", 25) & vbNewLine & StringS(".", 25)
				'
		End Select
		' Left 10 keeps only the date part of the formatted value and drops the time.
		txtEdit(1).Text = Microsoft.VisualBasic.Left(DATABASE.DateTimeDbToGr(ar(1)), 10)
		txtEdit(2).Text = Microsoft.VisualBasic.Left(DATABASE.DateTimeDbToGr(ar(2)), 10)
		MousePointer = 0
		ELS4_FCT.xSetFocus(txtEdit(1), False)
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub
	'
	Private FormLoaded As Boolean
	Private Sub sommerzeitF_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' FormLoaded is cleared only in Disposed, so this setup runs once per form instance even
		' if Load is raised again.
		If FormLoaded Then Exit Sub 'beim ersten aufruf reicht
		FormLoaded = True
		'
		UnloadMode = CONSTS.UnloadModeEnum.ulLoading
		Me.CenterToParent()
		'
		Me.Text = ELS_4.ELS4_INFO & LG(459)
		Frame1.Text = ""
		Frame2.Text = ""
		lblAction.Text = ""
		lblChanged.Text = LG(117) & " :" & vbNewLine & LG(118) & " :"
		lblLastChanged.Text = "" 'kein datum, da insert
		lblEdit(0).Text = ""
		lblEdit(1).Text = LG(460) & " :"
		lblEdit(2).Text = LG(461) & " :"
		lblEdit(3).Text = LG(462)
		lblEdit(4).Text = LG(463)
		Dim i As Short
		For i = 0 To MAX_EDIT
			txtEdit(i).Text = ""
		Next i
		' Must be set before Shown, which reads from this table.
		xtable = "quadalin.Sommerzeit"
		'
		cmdOk.Text = ELS_4.LG(97)
		cmdEsc.Text = ELS_4.LG(10)
		cmdOk.Tag = "ok" 'enable changes
	End Sub
	' 
	Private Sub sommerzeitF_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		' cleanup all stuff
		'
		'sommerzeit
		lblAction.Text = ""
		lblLastChanged.Text = ""
		' The light yellow colour is the marker of the read-only state set in Shown; resetting it
		' here lets the next showing start editable.
		If System.Drawing.ColorTranslator.ToOle(txtEdit(1).BackColor) = &HC0FFFF Then
			txtEdit(1).Enabled = True
			txtEdit(2).Enabled = True
			txtEdit(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
			txtEdit(2).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
			cmdOk.Enabled = True
			cmdOk.Tag = "ok"
		End If
		Dim i As Short
		For i = 0 To MAX_EDIT
			txtEdit(i).Text = ""
		Next i
		' ar is cleared so that a later showing gets it again from Shown.
		ar = Nothing
	End Sub
	Private Sub sommerzeitF_Disposed(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
		FormLoaded = False
	End Sub
End Class
