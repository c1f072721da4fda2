' Dialog form for entering one new holiday period (start date, end date, description) into the
' holiday table of the calendar whose number the caller passes in Me.Tag. Load fills captions
' once, and Shown reads the calendar number and blanks the fields. OK runs Insert_Ferien, which
' validates the input, rejects overlaps with existing periods of the same calendar, inserts the
' row and sends an online notification. On success the cleaned field values are left in each
' field's Tag, and Me.Tag is replaced by "ok" or "cancel" together with DialogResult. UnloadMode
' decides whether a close goes through the timer-driven Unload.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Friend Class ferienF
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Upper bound for ReDim of ar, so indices 0 to 8 exist; Shown fills slots 1 to 8.
	''' </summary>
	Const MAX_TABLE_FIELDS As Integer = 8
	''' <summary>
	''' Highest txtEdit index. Field 0 is only shown in debug mode and is skipped by trimming and
	''' validation.
	''' </summary>
	Const MAX_EDIT As Short = 3
	
	Private ar() As String
	Private xtable As String
	
	Private WithEvents UnloadTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' FormClosing starts the unload timer only while this is ulUser; every other path sets a
    ''' different mode first.
    ''' </summary>
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
	
	Dim FormMousePtr As Integer
	Dim FormHelpContextID As Integer
	
	Dim FTagKalenderNr As Integer
	
	''' <summary>
	''' The 40 ms delay lets the current close finish before Unload runs. Setting ulUnload keeps the
	''' next FormClosing from restarting the timer.
	''' </summary>
	Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = UnloadModeEnum.ulUnload
	End Sub
	
	''' <summary>
	''' The mode is set before Close so FormClosing does not schedule another Unload.
	''' </summary>
	Public Sub Unload()
		Dim i As Short
		
		lblAction.Text = ""
		lblLastChanged.Text = ""
		For i = 0 To MAX_EDIT
			txtEdit(i).Text = ""
		Next 
		Erase ar
        UnloadMode = UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	Public Property HelpContextID As Integer
        Get
            Return FormHelpContextID
        End Get
        Set(ByVal Value As Integer)
            FormHelpContextID = Value
        End Set
	End Property
	
	''' <summary>
	''' Only 0, 11 and 13 are accepted; any other value raises error 5. cmdOk also reads a nonzero
	''' value as a busy flag.
	''' </summary>
	Private Property MousePointer As Integer
        Get
            Return FormMousePtr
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
	''' Returns True only after the row is inserted. Each rejected check beeps or shows a message,
	''' moves focus to the offending field and returns False.
	''' </summary>
	Private Function Insert_Ferien() As Boolean
		Dim kurz_bez As String
        Dim xstart As String
        Dim xende As String
		Dim index As Integer
		Dim start_db As Integer
		Dim ende_db As Integer
		Dim i As Short
		Dim Cmd As String
		Dim record_cnt As Integer
		Dim tmp As String
		Dim was As String
		Dim ok As Boolean
		Dim neglese As Boolean
		Dim where As String
		Dim select_fields As String
		
		Insert_Ferien = False
		
		' --- Trimmen aller Eingabefelder (ausser Edit(0) )
        kurz_bez = ""
		For i = 1 To MAX_EDIT
			kurz_bez = Trim(txtEdit(i).Text)
			txtEdit(i).Text = kurz_bez
		Next i
		
		
		' --- Felder vollständig gefüllt ?
		For i = 1 To MAX_EDIT
			kurz_bez = txtEdit(i).Text
			If kurz_bez = "" Then
				BeepZ()
				xSetFocus(txtEdit(i), False)
				Exit Function
			End If
		Next i
		
		index = DateToInteger()
		
		' DateCheck leaves the normalized date in kurz_bez. That value is converted for comparison
		' and, if accepted, written back into the field.
		If DateCheck(txtEdit(1).Text, kurz_bez) = False Then
			BeepZ()
			xSetFocus(txtEdit(1), False)
			Exit Function
		End If
		start_db = Date10ToInteger(kurz_bez)
		
		' Dates below the reference value from DateToInteger are refused with a message naming the
		' date.
		If start_db < index Then
			MsgBox1(using1S(LG(443), kurz_bez), MsgBoxStyle.Exclamation, "")
			txtEdit(1).Focus()
			Exit Function
		End If
		
		txtEdit(1).Text = kurz_bez
		
		If DateCheck(txtEdit(2).Text, kurz_bez) = False Then
			BeepZ()
			txtEdit(2).Focus()
			Exit Function
		End If
		
		ende_db = Date10ToInteger(kurz_bez)
		
		If ende_db < index Then
			MsgBox1(using1S(LG(443), kurz_bez), MsgBoxStyle.Exclamation, "")
			txtEdit(2).Focus()
			Exit Function
		End If
		
		' An end equal to the start passes, so a single-day period is allowed.
		If ende_db < start_db Then
			BeepZ()
			txtEdit(2).Focus()
			Exit Function
		End If
		
		txtEdit(2).Text = kurz_bez
		
		
		record_cnt = 0
        xstart = Date10ToDb(txtEdit(1).Text)
        xende = Date10ToDb(txtEdit(2).Text)
		
        select_fields = "DatumVon" & vbTab & AddHk(",") & vbTab & "DatumBis"
        where = "where FTagKalenderNr=" & FTagKalenderNr
        ' An existing period of the same calendar clashes when its start or its end lies inside
        ' the new range, or the new range starts inside it, with both bounds included.
        where = where & using2S(" and ((DatumVon between '#' and '#')", xstart, xende)
        where = where & using2S(" or (DatumBis between '#' and '#')", xstart, xende)
        where = where & using1S(" or ('#' between DatumVon and DatumBis))", xstart)

		' If ok comes back True the insert is abandoned. A non-empty result is the first clashing
		' period.
		kurz_bez = Get_Field(xtable, select_fields, where, ok, False)
		
		If ok Then
			Exit Function
		End If
		
		If kurz_bez <> "" Then
			
			' 21 characters means two 10-character dates joined by one separator, so the dates are
			' read from positions 1 to 10 and from 12 onward. Otherwise the raw text is shown.
			If Len(kurz_bez) = 21 Then
                tmp = DateDbToGr(Mid(kurz_bez, 1, 10))
                was = DateDbToGr(Mid(kurz_bez, 12))
				kurz_bez = tmp & " - " & was
			End If
			
			MsgBox1(using1S(LG(1229), kurz_bez), MsgBoxStyle.Information, "")
			txtEdit(1).Focus()
			Exit Function
		End If
		
		' Under MSSQL the first column gets no value. Otherwise an explicit null is sent for it
		' ahead of the description.
		If USE_MSSQL Then
			kurz_bez = "'"
		Else
			kurz_bez = "null,'"
		End If
		' Values are appended in table column order: description, start, end, calendar number,
		' current time, operator, and record_cnt, which is still 0.
		kurz_bez = kurz_bez & CheckSql(txtEdit(3).Text, True) & "',"
        kurz_bez = kurz_bez & AddHk(xstart) & ","
        kurz_bez = kurz_bez & AddHk(xende) & ","
		kurz_bez = kurz_bez & FTagKalenderNr & ","
		kurz_bez = kurz_bez & "now(*),'" & CheckSql(bediener, True) & "',"
		kurz_bez = kurz_bez & CStr(record_cnt)
        Cmd = using2S("insert into # values(#)", xtable, kurz_bez)

		' Text of the range and description, passed as descriptive text with the insert.
		kurz_bez = txtEdit(1).Text & " - " & txtEdit(2).Text
        tmp = Format2(kurz_bez, txtEdit(3).Text)
		
		If SQL_ExecInsertStatement(TBL_FERIEN, "", tmp, Cmd, 0, neglese, bediener, record_cnt, True) = False Then
			Exit Function
		End If
		
		
		' Sent only after a successful insert.
		Send_OnlineCmd("FN", 0, 0, "null", True, 0, False)
		
		Insert_Ferien = True
	End Function
	
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		Me.Tag = "cancel"
        UnloadMode = UnloadModeEnum.ulCancel
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		Dim i As Short
		
		' Ignores further clicks while an insert is still in progress.
		If MousePointer <> 0 Then Exit Sub
		
		MousePointer = 11
		
		If Insert_Ferien() = False Then
			MousePointer = 0
			Exit Sub
		End If
		
		MousePointer = 0
		
		
		' The caller can read the accepted values from the field Tags after the form closes.
		For i = 0 To MAX_EDIT
			txtEdit(i).Tag = CheckSql(txtEdit(i).Text, True)
		Next i
		
		Me.Tag = "ok"
        UnloadMode = UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
	
    Private Sub ferienF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only plain F1 is handled; any modifier key skips it.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
		
		Select Case eventArgs.KeyCode
			Case System.Windows.Forms.Keys.F1
				els4F.ShowHelpContextID((HelpContextID))
		End Select
	End Sub
	
    Private Sub ferienF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
        Select Case KeyAscii
            ' Enter moves to the next control like Tab and is not passed on.
            Case 13
                SendKeys.SendWait("{Tab}")
                eventArgs.Handled = True
        End Select
	End Sub
	
    Private Sub ferienF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        MousePointer = 11

        Me.Refresh()
		
		' On entry Tag carries the calendar number; it is overwritten with "ok" or "cancel" on
		' exit.
		FTagKalenderNr = valI((Me.Tag))
		
		
		' The date slots are empty, so both date fields start blank. Slot 1 fills the debug-only
		' field 0.
		ReDim ar(MAX_TABLE_FIELDS)
		' ---- Vorab bekannte Inhalte
		ar(1) = "--"
		ar(2) = ""
		ar(3) = ""
		ar(4) = ""
		ar(5) = FTagKalenderNr
		ar(6) = ""
		ar(7) = ""
		ar(8) = ""
		
		lblAction.Text = LG(1225)
		lblLastChanged.Text = StringS(".", 25) & vbCrLf & StringS(".", 25)
		
		txtEdit(0).Text = ar(1)
		txtEdit(1).Text = DateDbToGr(ar(3))
		txtEdit(2).Text = DateDbToGr(ar(4))
		txtEdit(3).Text = ar(2)
		
        MousePointer = 0

        ' Focus errors are ignored so Shown can finish and reset the mode.
        On Error Resume Next

        If txtEdit(1).Enabled Then
            xSetFocus(txtEdit(1), False)
        Else
            xSetFocus(cmdEsc, False)
        End If

        ' From here on a close from the window frame counts as a user close.
        UnloadMode = UnloadModeEnum.ulUser
	End Sub
	
    Private Sub ferienF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        ' The shared flag makes Load run once per instance and is cleared again in Disposed.
        If ferienF_loaded = True Then Exit Sub

        ferienF_loaded = True
		
        UnloadMode = UnloadModeEnum.ulLoading

		
		CenterToParent()
		
		' Shifted 53 pixels right of the centered position.
		Me.Left = Me.Left + 53
		
		Me.Text = ELS4_INFO & LG(1223)
		Frame1.Text = ""
		Frame2.Text = ""
		lblAction.Text = ""
		
		lblChanged.Text = LG(117) & " :" & vbCrLf & LG(118) & " :"
		lblLastChanged.Text = ""
		
		lblEdit(0).Text = LG(1226) & " :"
		lblEdit(1).Text = LG(1227) & " :"
		lblEdit(2).Text = LG(1228) & " :"
		lblEdit(3).Text = LG(120) & " :"
		
		Dim i As Short
		For i = 0 To MAX_EDIT
			txtEdit(i).Text = ""
		Next 
		
		xtable = "quadalin.Ferientage"
		
		cmdOk.Text = LG(97)
		cmdEsc.Text = LG(10)
		
		cmdOk.Tag = "ok"
		
		lblEdit(0).Visible = DO_DEBUGMODE
		txtEdit(0).Visible = DO_DEBUGMODE
		
		HelpContextID = 4420
    End Sub
	
    Private Sub ferienF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The close continues in any case. For a user close the timer afterwards runs Unload to
        ' clear the fields.
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            StartUnloadTimer()
        End If
    End Sub
	
    Private Sub ferienF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        ferienF_loaded = False
    End Sub
	
	
	Private Sub UnloadTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UnloadTimer.Tick
        ' Disabled first so the tick runs only once per close.
        UnloadTimer.Enabled = False
		Unload()
	End Sub
End Class
