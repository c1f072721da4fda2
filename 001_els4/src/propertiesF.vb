' A settings dialog for the Stamm type definitions, the card, reader and group entry names, and
' the list limits for entries and months. Load fills the controls from shared globals and the
' xFeld table. Clicking a type copies its row into txtFeld(0..3), and KeyUp enables cmdStammtyp
' while those texts differ from that row. cmdStammtyp writes the type to quadalin.Stamm_Typen,
' reloads the types and commits. OK first runs that save if it is pending, then writes each
' changed setting through Write_VarConfig and stops at the first failure, so the dialog stays
' open.
Option Strict Off
Option Explicit On

Friend Class propertiesF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Starts as ulUser; Unload sets ulUnload before closing so a programmatic close can be told
	''' apart from a user close.
	''' </summary>
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	Public Sub Unload()
		
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	
	Private sTyp As Integer
	
	Private FormMousePtr As Integer
	''' <summary>
	''' Maps pointer codes to cursors: 0 default, 11 wait, 13 app-starting. Any other code is still
	''' stored in FormMousePtr before error 5 is raised.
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
	
	
	Private Function cmdOkX_Click() As Boolean
		Dim v As String
		
		' An enabled button means the type fields differ from the stored row. The handler sets Tag
		' to "ok" only when Update_Stammtyp succeeds, so a refused or failed save leaves "cancel"
		' and OK stops here.
		If cmdStammtyp.Enabled Then 'zuverlaessiger
			cmdStammtyp.Tag = "cancel"
			cmdStammtyp_Click(cmdStammtyp, New System.EventArgs())
			If CStr(cmdStammtyp.Tag) = "cancel" Then Exit Function
		End If
		
		'Entries/Hosts:
		With txtFeld(4)
			' The checked, trimmed text is compared with the stored value. Blank input beeps and
			' refocuses, and the value is written as a quoted SQL literal.
			v = DATABASE.CheckSql(Trim(.Text), True)
			If v <> karte Then
				If v = "" Then
					BeepZ()
					.Focus()
					Exit Function
				End If
				karte = .Text
				If Write_VarConfig("C1", "'" & v & "'", True) = False Then Exit Function
			End If
		End With
		'Entries/Leser:
		With txtFeld(5)
			v = DATABASE.CheckSql(Trim(.Text), True)
			If v <> leser Then
				If v = "" Then
					BeepZ()
					.Focus()
					Exit Function
				End If
				leser = .Text
				If Write_VarConfig("C2", "'" & v & "'", True) = False Then Exit Function
			End If
		End With
		
		'Entries/Gruppe:
		With txtFeld(6)
			v = DATABASE.CheckSql(Trim(.Text), True)
			If v <> gruppe Then
				If v = "" Then
					BeepZ()
					.Focus()
					Exit Function
				End If
				gruppe = .Text
				If Write_VarConfig("C3", "'" & v & "'", True) = False Then Exit Function
			End If
		End With
		
		
		'MaxList Entries:
		With cbEntries
			' ItemData of the selected row holds the number itself, and only a changed value is
			' written.
			If .Itemdata(.ListIndex) <> MaxListEntries Then
				MaxListEntries = .Itemdata(.ListIndex)
				If Write_VarConfig("S1", CStr(MaxListEntries), True) = False Then Exit Function
			End If
		End With
		'MaxList Months:
		With cbMonths
			If .Itemdata(.ListIndex) <> MaxListMonths Then
				MaxListMonths = .Itemdata(.ListIndex)
				If Write_VarConfig("S2", CStr(MaxListMonths), True) = False Then Exit Function
				' Called only when the month range actually changed.
				CheckIfEventInDateRange(0, True)
			End If
		End With
		
		' Reached only when every changed setting was written.
		cmdOkX_Click = True
	End Function
	
	
	Private Function Update_Stammtyp() As Boolean
		Dim ok1, ok2, ok3 As Boolean
		Dim tablename As String
		Dim s_cmd As String
		Dim s_set, s_where As String
		
		tablename = "quadalin.Stamm_Typen"
		
		s_set = "Beschreibung=" & AddHk(CheckSql(txtFeld(0).Text, True))
		s_set = s_set & ",Feld1=" & AddHk(CheckSql(txtFeld(1).Text, True))
		s_set = s_set & ",Feld2=" & AddHk(CheckSql(txtFeld(2).Text, True))
		s_set = s_set & ",Feld3=" & AddHk(CheckSql(txtFeld(3).Text, True))
		' now(*) is passed to the database as part of the statement text.
		s_set = s_set & ",LetzteAenderung_am=now(*)"
		s_set = s_set & ",LetzteAenderung_von=" & AddHk(bediener)
		
		' The key is sTyp formatted by str0 with width 2.
		s_where = " where StammTyp=" & AddHk(str0(sTyp, 2))
		
		s_cmd = "update " & tablename & " set " & s_set & s_where
		
		' Each step runs only when the one before succeeded. Empty branches leave ok3 False, and
		' only a failed Commit triggers Rollback here.
		If SQL_ExecUpdateStatement(tablename, "", "", s_cmd, 0, ok1, "", -1, False) = False Then
		ElseIf Get_Stamm_Typen(ok2) = False Then
		ElseIf Commit() = False Then
			Rollback()
		Else
			ok3 = True
		End If
		
		Update_Stammtyp = ok3
	End Function
	
	Private Sub Fill_StammtypList()
		Dim i, n As Integer
		
		With lstStammtyp
			.Clear()
			' Five types, 0 to 4. A type without a description shows the indented placeholder
			' LG(78).
			For i = 0 To 4
				If xFeld(i, 0) = "" Then
					n = .AddItem("  " & LG(78))
				Else
					If xxx_TRANSPONDER Then
						n = .AddItem(xFeld(i, 0))
					Else
						n = .AddItem(xFeld(i, 4))
					End If
				End If
				' AddItem returns the new position, so ItemData equals the position, and the click
				' handler reads it back as sTyp.
				.ItemData(i) = n
			Next 
			.ListIndex = sTyp
		End With
	End Sub
	
	Private Sub Fill_EntriesList()
		Dim i, v, n As Integer
		
		With cbEntries
			.Clear()
			' Doubling from 250 gives 250, 500, 1000, 2000 and 4000. If MaxListEntries is none of
			' these, index 1 (500) is selected.
			v = 250
			Do 
				i = v
				n = .AddItem(CStr(i), -1)
				.ItemData(n) = i
				If i = MaxListEntries Then .ListIndex = n
				v = v * 2
			Loop While v <= 4000
			If .ListIndex = -1 Then .ListIndex = 1
		End With
	End Sub
	
	Private Sub Fill_MonthsList()
		Dim i, n As Integer
		
		With cbMonths
			.Clear()
			' With months 1 to 24, an unmatched MaxListMonths falls back to index 1, which is 2
			' months.
			For i = 1 To 24
				n = .AddItem(CStr(i), -1)
				.ItemData(n) = i
				If i = MaxListMonths Then .ListIndex = n
			Next 
			If .ListIndex = -1 Then .ListIndex = 1
		End With
	End Sub
	
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		' Setting DialogResult closes the modal dialog.
		Me.DialogResult = Windows.Forms.DialogResult.Cancel
	End Sub
	
	Private Sub cmdMore_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMore.Click
		My.Forms.properties1F.ShowDialog()
		' properties1F is shown modally, then pending messages are processed before it is
		' unloaded.
		DoEvents(False)
		My.Forms.properties1F.Unload()
	End Sub
	
	Private bp As Boolean
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' bp blocks re-entry while cmdOkX_Click runs, for example while its message boxes are
		' open. DialogResult is set only on success.
		If bp = True Then Exit Sub
		bp = True
		
		Dim ok As Boolean
		ok = cmdOkX_Click()
		bp = False
		
		If ok Then
			UnloadMode = CONSTS.UnloadModeEnum.ulOk
			Me.DialogResult = Windows.Forms.DialogResult.OK
		End If
	End Sub
	
	Private Sub cmdStammtyp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdStammtyp.Click
		Dim ok As Boolean
		Dim Err_Renamed As Boolean
		Dim i As Short
		Dim cnt As Integer
		Dim tablename As String
		Dim varname, s As String
		
		' A blank description requests deletion. This is allowed only for an existing type other
		' than 0, after confirmation, and only when no Stamms row uses that type.
		If Trim(txtFeld(0).Text) = "" Then
			If xFeld(sTyp, 0) <> "" And sTyp > 0 Then
				varname = lstStammtyp.List(lstStammtyp.ListIndex)
				s = using1S(LG(79), varname)
				If MsgBox1(s, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then Exit Sub
				
				tablename = "quadalin.Stamms where StammTyp='" & str0(sTyp, 2) & "'"
				cnt = Get_Count(tablename, "", 0, Err_Renamed)
				If Err_Renamed Then Exit Sub
				If cnt > 0 Then
					s = using1S(LG(80), varname) & vbCrLf
					s = s & LG(81)
					MsgBox1(s, MsgBoxStyle.Information, "")
					Exit Sub
				End If
				' ok True skips the required-field check, so the update writes the blank fields.
				ok = True
			Else
				MsgBox1(LG(82), MsgBoxStyle.Exclamation, "")
				txtFeld(0).Focus()
				Exit Sub
			End If
		End If
		If ok = False Then
			' Otherwise fields 1 to 3 are required, and the message includes the missing field's
			' number.
			For i = 1 To 3
				If Trim(txtFeld(i).Text) = "" Then
					MsgBox1(using1I(LG(83), i), MsgBoxStyle.Exclamation, "")
					txtFeld(i).Focus()
					Exit Sub
				End If
			Next 
		End If
		
		MousePointer = 11
		
		If Update_Stammtyp() Then
			' searchstammF is unloaded if loaded, and the list is refilled from the reloaded
			' xFeld.
			If searchstammF_loaded Then My.Forms.searchstammF.Unload()
			Fill_StammtypList()
			cmdStammtyp.Tag = "ok"
		End If
		
		' The cursor is reset whether or not the update succeeded.
		MousePointer = 0
	End Sub
	
	Private Sub propertiesF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		
		' Help context 1210 opens only for F1 without Shift, Ctrl or Alt.
		If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
		
		Select Case eventArgs.KeyCode
			Case System.Windows.Forms.Keys.F1
				My.Forms.els4F.ShowHelpContextID(1210)
		End Select
	End Sub
	
	Private Sub propertiesF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
		
		Select Case KeyAscii
			' Keys.Return is 13, the carriage-return code, so Enter moves focus as Tab does.
			Case System.Windows.Forms.Keys.Return
				SendKeys.SendWait("{Tab}")
				eventArgs.Handled = True
		End Select
	End Sub
	
	Private MndtInfoDone As Boolean
	Private Sub propertiesF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
		Dim s As String
		
		' Shown once per form instance, and only in MANDANTEN_VERSION. UnloadMode then returns
		' from ulLoading to ulUser.
		If MANDANTEN_VERSION = False Then Exit Sub
		If MndtInfoDone Then Exit Sub
		
		s = LG(840) & vbCrLf & vbCrLf
		s = s & LG(1107)
		
		MsgBox1(s, MsgBoxStyle.Information, ELS4_INFO & LG(84))
		
		MndtInfoDone = True
		
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub
	
	Private FormLoaded As Boolean
	
	Private Sub propertiesF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim v As String
		
		' FormLoaded makes setup run once until Disposed clears it.
		If FormLoaded Then
			Exit Sub
		End If
		FormLoaded = True
		
		UnloadMode = CONSTS.UnloadModeEnum.ulLoading
		
		Me.CenterToParent()
		
		v = ELS4_INFO & LG(84)
		' Without V10_VERSION the title gets " (1)" and cmdMore is shown.
		If V10_VERSION = False Then
			v = v & " (1)"
		End If
		Me.Text = v
		
		frmStammtyp.Text = LG(1008)
		If xxx_TRANSPONDER Then
			lblFeld(0).Text = LG(86) & " :"
		Else
			lblFeld(0).Text = ""
		End If
		lblFeld(1).Text = LG(87) & " :"
		lblFeld(2).Text = LG(88) & " :"
		lblFeld(3).Text = LG(89) & " :"
		lblKarte.Text = LG(90)
		txtFeld(4).Text = karte
		frmDevice.Text = LG(67)
		lblLeser.Text = LG(91)
		txtFeld(5).Text = leser
		frmGruppe.Visible = xxx_GRUPPEN
		
		' The group label names LG(1042), plus LG(811) with AUSSENSTELLEN, when USE_AREA_ZUO is
		' set; otherwise it names LG(67).
		If USE_AREA_ZUO Then
			If AUSSENSTELLEN Then
				v = AddByComma(LG(1042), LG(811))
			Else
				v = LG(1042)
			End If
		Else
			v = LG(67)
		End If
		frmGruppe.Text = LG(901)
		lblGruppe.Text = using1S(LG(909), v)
		txtFeld(6).Text = gruppe
		frmGruppe.Enabled = True
		lblGruppe.Enabled = True
		txtFeld(6).Enabled = True
		
		'StammTyp:
		lstStammtyp.Visible = xxx_TRANSPONDER
		' The dialog starts on type 0.
		sTyp = 0
		Fill_StammtypList()
		cmdStammtyp.Text = LG(92)
		'MaxList:
		frmMaxList.Text = LG(93) & " - " & LG(94)
		lblMaxListEntries.Text = LG(95)
		Fill_EntriesList()
		lblMaxListMonths.Text = LG(96)
		Fill_MonthsList()
		cmdMore.Visible = (V10_VERSION = False)
		
		cmdOK.Text = LG(97)
		cmdEsc.Text = LG(10)
		cmdMore.Text = LG(98)
	End Sub
	
	Private Sub propertiesF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
		
		FormLoaded = False
	End Sub
	
	Private Sub lstStammtyp_ClickX() Handles lstStammtyp.ClickX
		Dim i As Short
		
		With lstStammtyp
			' Field 0 takes column 0 in transponder mode, otherwise column 4, matching what the
			' list displays.
			sTyp = .Itemdata(.ListIndex)
			For i = 0 To 3
				If i = 0 Then
					If xxx_TRANSPONDER Then
						txtFeld(0).Text = xFeld(sTyp, 0)
					Else
						txtFeld(0).Text = xFeld(sTyp, 4)
					End If
				Else
					txtFeld(i).Text = xFeld(sTyp, i)
				End If
			Next 
		End With
		
		' The texts now match the stored row, so there is nothing to save.
		cmdStammtyp.Enabled = False
	End Sub
	
	Private Sub txtFeld_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFeld.Enter
		Dim index As Short = txtFeld.GetIndex(eventSender)
		
		' Only fields 1 to 3 are affected. An empty field is prefilled with type 0's value for
		' that column.
		If index = 0 Or index > 3 Then Exit Sub
		
		If txtFeld(index).Text = "" Then txtFeld(index).Text = xFeld(0, index)
	End Sub
	
	Private Sub txtFeld_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtFeld.KeyUp
		Dim i As Short
		Dim index As Short = txtFeld.GetIndex(eventSender)
		
		' Runs on a key in any txtFeld, including 4 to 6. Trimmed texts 0 to 3 are compared with
		' the same columns of the current type's row.
		For i = 0 To 3
			If Trim(txtFeld(i).Text) <> xFeld(sTyp, i) Then
				cmdStammtyp.Enabled = True
				Exit Sub
			End If
		Next 
		cmdStammtyp.Enabled = False
	End Sub
End Class
