' Edits the description, short name and ZE_Buchung choice of a type 43 device, which are kept in
' one quadalin.Device_OtherData row with LeserIdx=1. Load labels and configures the controls,
' fills the combo when it is enabled, then Get_AdditionalReader reads the row and stores each
' loaded value in its control's Tag as a baseline. On OK, UpdateOrInsertReader compares each Text
' with its Tag and updates only the changed columns. When the update call reports isDone it also
' inserts a full row, then writes history and a device change entry. A non-zero MousePointer acts
' as a busy flag: while it is set, OK, Esc and user closes are refused.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class conf_le2F
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Tells FormClosing who started the close; only ulUser closes are blocked while busy.
	''' </summary>
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	
	
	Public Sub Unload()
		
		If Not FormLoaded Then Exit Sub

		' Marks the close as coming from code, so FormClosing lets it through even while busy.
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	Private FormHelpContextID As Integer
	Public Property HelpContextID() As Integer
		Get
			HelpContextID = FormHelpContextID
		End Get
		Set(ByVal Value As Integer)
			FormHelpContextID = Value
		End Set
	End Property

	Private FormMousePtr As Integer
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal Value As Integer)
			FormMousePtr = Value
			' Only 0, 11 and 13 are accepted; any other value raises error 5.
			Select Case FormMousePtr
				Case 0 'vbDefault
					Me.Cursor = System.Windows.Forms.Cursors.Default
				Case 11 'WaitCursor
					Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case 13 'AppStarting
					Me.Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property
	
	
	''' <summary>
	''' Copied from device.DeviceNr in Load; every read and write is filtered by it.
	''' </summary>
	Private DeviceNr As Integer
	''' <summary>
	''' True only when Device_KomGeh under Settings in the ini file is "1"; a missing entry returns
	''' "@" and counts as False.
	''' </summary>
	Private DeviceKomGeh As Boolean
	
	
	
	''' <summary>
	''' Clears the fields first, then loads the row; each control's Tag keeps the loaded value as
	''' the baseline for change detection. Returns False only when the read itself fails, leaving
	''' the cleared fields.
	''' </summary>
	Private Function Get_AdditionalReader() As Boolean

		'----------------- Bemerkung laden --------------
		txtDesc.Tag = ""
		txtKBez.Tag = ""

		txtDesc.Text = CStr(txtDesc.Tag)

		txtTyp.Text = "43"
		txtSNr.Text = device.DeviceSNr.Value

		txtKBez.Text = CStr(txtKBez.Tag)
		cbKomGeh.SelectedIndex = -1
		cbKomGeh.Tag = CStr(cbKomGeh.SelectedIndex)

		'----- Bemerkung für Leser holen -------------------------------------
		Dim Table, Fields, Where_Renamed, OrderFields As String
		Dim xstr0(,) As String
		Dim i, irowsCount, iFieldsCount As Integer
		Dim irowsFound As Integer
		Dim NothingFound As Boolean

		Table = "quadalin.Device_OtherData"
		Fields = "Beschreibung,KBez20,ZE_Buchung"

		Where_Renamed = DEVICE2.WhereDeviceNr(DeviceNr) & " and DeviceTyp=" & AddHk("43")
		Where_Renamed = Where_Renamed & " and LeserIdx=1" '- NUR ein Leser für Taster

		OrderFields = ""
		iFieldsCount = 1 '-- Anz. Spalten in Felder-String
		irowsCount = 3 '<- jeweils plus 1 !

		ReDim xstr0(iFieldsCount, irowsCount)

		' The first row's three columns arrive at xstr0(1,1) to xstr0(1,3), in the order of
		' Fields.
		If Not ReadXRowsXFields(Table, Fields, Where_Renamed, OrderFields, irowsCount, iFieldsCount, xstr0, 100, irowsFound, NothingFound, 0, 0) Then
			Erase xstr0
			Exit Function
		End If
		' Zero or several matching rows keep the cleared values, so a later save compares against
		' empty baselines.
		If irowsFound = 1 Then

			txtDesc.Tag = xstr0(1, 1)
			txtDesc.Text = CStr(txtDesc.Tag)
			txtKBez.Tag = xstr0(1, 2)
			txtKBez.Text = CStr(txtKBez.Tag)

			With cbKomGeh
				' The stored ZE_Buchung is matched against each item's ItemData as text; with no
				' match SelectedIndex stays -1 and Tag becomes "-1".
				For i = 0 To .Items.Count - 1
					If CStr(VB6.GetItemData(cbKomGeh, i)) = xstr0(1, 3) Then
						.SelectedIndex = i
						Exit For
					End If
				Next i
				cbKomGeh.Tag = CStr(cbKomGeh.SelectedIndex)
			End With
		End If

		Erase xstr0

		Get_AdditionalReader = True
	End Function
	
	
	''' <summary>
	''' Returns True when nothing needed saving or when every write succeeded. UpdInsDone becomes
	''' True only after the writes, history and change entry all succeed.
	''' </summary>
	Private Function UpdateOrInsertReader(ByRef UpdInsDone As Boolean) As Boolean
		Dim DescrChg, KBezChg, ZeBuchungChg, DoUpdate As Boolean
		Dim WhereStr2, SQL As String
		Dim WSets, WSets2 As String
		Dim isDone As Boolean
		Dim WStr As String

		WhereStr2 = "" 'init

		'-------------------- OK Button ---------------------------------
		Dim WFields As String
		Dim WStr1, WStr2 As String
		Dim WCaption As String

		' The checked texts are written back into the boxes, so both the Tag comparison and the
		' SQL use them.
		txtDesc.Text = CheckSql(txtDesc.Text, True)
		txtKBez.Text = CheckSql(txtKBez.Text, True)

		'-------------- checks vorher -------------------------
		If txtDesc.Text = "" Then
			' An empty description is refused: the controls come back on, focus moves to the box
			' and False is returned, so the dialog stays open.
			CtrlsEnabled = True
			BeepZ()
			xSetFocus(txtDesc, False)
			GoTo ExitFunction
		End If

		DescrChg = txtDesc.Text <> CStr(txtDesc.Tag)
		KBezChg = txtKBez.Text <> CStr(txtKBez.Tag)
		' The combo is compared by index, e.g. Tag "-1" with selection 2 counts as changed.
		ZeBuchungChg = CStr(cbKomGeh.SelectedIndex) <> CStr(cbKomGeh.Tag)


		If Not DoUpdate Then
			DoUpdate = DescrChg Or KBezChg Or ZeBuchungChg
		End If

		If Not DoUpdate Then
			' With no change the result is True and UpdInsDone stays False, which makes cmdOk
			' close the dialog.
			UpdateOrInsertReader = True
			GoTo ExitFunction
		End If

		WStr = "quadalin.Device_OtherData"


		'.... Update
		WSets2 = ""

		If DescrChg Then
			WSets = "Beschreibung=" & EncloseOrNull(txtDesc.Text)
			WSets2 = AddByComma1(WSets2, WSets)
		End If

		If KBezChg Then
			WSets = "KBez20=" & EncloseOrNull(txtKBez.Text)
			WSets2 = AddByComma1(WSets2, WSets)
		End If


		If ZeBuchungChg Then
			With cbKomGeh
				' A selection cleared to -1 adds no SET term; if that was the only change, WSets2
				' stays empty and NoChange is reached.
				If .SelectedIndex >= 0 Then
					WSets = "ZE_Buchung=" & CStr(VB6.GetItemData(cbKomGeh, .SelectedIndex))
					WSets2 = AddByComma1(WSets2, WSets)
				End If
			End With
		End If

		If WSets2 = "" Then GoTo NoChange
		''----- gemeinsame Felder -------------------------------------
		WStr1 = AddHk(Mid(bediener, 1, 20))
		' For example, editing only the short name gives
		' "KBez20=…,LetzteAenderung_am=now(*),LetzteAenderung_von=" followed by the first 20
		' characters of bediener passed through AddHk.
		WSets = "LetzteAenderung_am=now(*),LetzteAenderung_von=" & WStr1
		WSets2 = AddByComma1(WSets2, WSets)


		SQL = using2S("update # set # ", WStr, WSets2)
		' Uses the same device, type and LeserIdx filter as the read, so it targets the row
		' Get_AdditionalReader loaded.
		SQL = SQL & DEVICE2.WhereDeviceNr(DeviceNr) & " and DeviceTyp=" & AddHk("43") & " and LeserIdx=1" '- NUR ein Leser für Taster

		WCaption = lesername20(DeviceNr, device.LeserNr, device.DeviceDesc, device.DeviceTyp.Value) & " : "
		WCaption = AddByComma(WCaption, Trim(frm1.Text))

		If Not SQL_ExecUpdateStatement(TBL_LESER, device.DeviceTyp.Value, WCaption, SQL, 100100, isDone, bediener, device.DeviceMndt, True) Then GoTo ExitFunction
		' When the update call sets isDone, a row is inserted with every column, not only the
		' changed ones.
		If isDone Then
			WFields = "DeviceNr,DeviceTyp,DeviceSerienNr,LeserIdx,Beschreibung,KBez20,ZE_Buchung,LetzteAenderung_am,LetzteAenderung_von,MandantNr"

			If cbKomGeh.SelectedIndex >= 0 Then
				WSets = CStr(VB6.GetItemData(cbKomGeh, cbKomGeh.SelectedIndex))
			Else
				' With nothing selected, ZE_Buchung is inserted as 0.
				WSets = "0"
			End If

			WSets2 = CStr(DeviceNr) & ","
			WSets2 = WSets2 & AddHk("43") & ","
			WSets2 = WSets2 & AddHk(str0(1, 8)) & ","
			WSets2 = WSets2 & "1,"
			WSets2 = WSets2 & EncloseOrNull(txtDesc.Text) & ","
			WSets2 = WSets2 & EncloseOrNull(txtKBez.Text) & ","
			WSets2 = WSets2 & WSets & ","
			WSets2 = WSets2 & "now(*)," & WStr1 & ","
			WSets2 = WSets2 & device.DeviceMndt

			WSets = Format2(WStr, WFields)
			SQL = using2S("insert into # values (#)", WSets, WSets2)

			If Not SQL_ExecInsertStatement(TBL_LESER, device.DeviceTyp.Value, WCaption, SQL, 0, isDone, bediener, device.DeviceMndt, True) Then _
				GoTo ExitFunction
		End If

		'------------------------------------------
		'----- Felder aktualisieren ---------------
		txtDesc.Tag = txtDesc.Text
		' The baselines are refreshed, so a second OK without edits finds no change.
		txtKBez.Tag = txtKBez.Text
		cbKomGeh.Tag = CStr(cbKomGeh.SelectedIndex)
		'------------------------------------------

		WStr2 = "43" & str0(1, 8)

		Dim iZeBuchung As Integer

		' History receives the combo index rather than its ItemData, clamped so that -1 becomes 0.
		iZeBuchung = MaxI(cbKomGeh.SelectedIndex, 0)

		If Not Write_DeviceHistory(WStr2, txtKBez.Text, txtDesc.Text, DeviceNr, _
		iZeBuchung, bediener, device.DeviceMndt, True) Then _
			GoTo ExitFunction

		' Any failing step jumps to ExitFunction with the result still False and UpdInsDone still
		' False.
		If Not Update_DeviceAenderung(device.DeviceTyp.Value, CStr(DeviceNr), "", bediener, -1, True) Then _
			GoTo ExitFunction

		UpdInsDone = True
NoChange: 
		UpdateOrInsertReader = True
ExitFunction: 
	End Function
	
	''' <summary>
	''' Disabling the frame and both buttons during a save blocks a second OK or Esc.
	''' </summary>
	Private WriteOnly Property CtrlsEnabled() As Boolean
		Set(ByVal Value As Boolean)
			frm1.Enabled = Value
			cmdOk.Enabled = Value
			cmdEsc.Enabled = Value
		End Set
	End Property
	
	Private Sub cmdEsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
		'Wenn noch Mauspointer auf Busy ist, dann ist Abruf noch nicht abgeschlossen
		If MousePointer <> 0 Then
			' DialogResult None keeps the dialog open while a save is still running.
			Me.DialogResult = Windows.Forms.DialogResult.None
			Exit Sub
		End If

		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		Me.DialogResult = Windows.Forms.DialogResult.Cancel

	End Sub

	Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
		Dim WOK, DoUpdate As Boolean

		If MousePointer <> 0 Then Exit Sub

		MousePointer = 11
		CtrlsEnabled = False

		WOK = UpdateOrInsertReader(DoUpdate)
		If WOK And DoUpdate Then

			pause(1000)
			' After a saved change the dialog stays open and reloads the row after a one-second
			' pause, so the fields and Tags show the stored state.
			Get_AdditionalReader()

		End If
		CtrlsEnabled = True
		' This must come before the cmdEsc_Click call below, which refuses to close while
		' MousePointer is non-zero.
		MousePointer = 0   '-- putting back to default mouse pointer

		' A failed save leaves the dialog open with the controls re-enabled; only the no-change
		' path closes it.
		If WOK Then
			If Not DoUpdate Then
				'keine Änderung und kein Fehler: Maske verlassen
				cmdEsc_Click(cmdEsc, New System.EventArgs())
			End If
		End If

	End Sub

	Private Sub conf_le2F_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		' F1 without modifiers opens help for HelpContextID, which Load sets to 0.
		If e.Shift Or e.Control Or e.Alt Then Exit Sub
		Select Case e.KeyCode
			Case System.Windows.Forms.Keys.F1
				els4F.ShowHelpContextID(Me.HelpContextID)
		End Select
	End Sub
	
	Private Sub conf_le2F_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
		xSetFocus(txtDesc, False)
		' Load ran with ulLoading; from here on, closes count as user closes until Unload or Esc
		' change the mode.
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub
	
	
	Private FormLoaded As Boolean
	Private Sub conf_le2F_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Guards against a second load; Disposed clears the flag.
		If FormLoaded Then Exit Sub
		FormLoaded = True
		UnloadMode = CONSTS.UnloadModeEnum.ulLoading

		Me.CenterToParent()

		Dim WhDeviceTyp As Integer

		' The device type value is parsed as hex to pick the type name shown in the caption.
		WhDeviceTyp = valHexStrI(device.DeviceTyp.Value)
		Me.Text = Format2(LG(1368), DEVICE1.xDeviceTypen(WhDeviceTyp))

		Me.Icon = deviceF.Icon
		DeviceKomGeh = SearchIniString(ELS4_Inifile, _
		"Settings", "Device_KomGeh", "@") = "1"
		DeviceNr = device.DeviceNr

		frm1.Text = " " & Format2(LG(494), LG(1368)) & " " '- Bediener

		'------------- nur Text -------------
		frm1.BackColor = System.Drawing.SystemColors.Control
		lblInfo.Text = ".........."
		pic1.Image = els4F.imgLargeIcons.Images(63)

		lblDesc.Text = LG(120) & " :" '- Typbez. : Bemerkung
		lblSNr.Text = LG(205) & " :" '- Seriennummer
		lblKBez.Text = LG(226) & " :" '- Kurzbezeichung
		lblKomGeh.Text = LG(227) & " :"

		' The short name takes up to 3 digits when EXTERN_KOMGEH is set, otherwise up to 20 ASCII
		' characters.
		If EXTERN_KOMGEH Then
			txtKBez.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.kcInteger
			txtKBez.MaxLength = 3
		Else
			txtKBez.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.kcAscii
			txtKBez.MaxLength = 20
		End If

		Me.lblSNr.Enabled = False
		Me.txtTyp.Enabled = False
		Me.txtSNr.Enabled = False

		Dim WKomGeh As Boolean
		' The combo is shown when either the global KOMGEH or the ini setting is on, and it is
		' filled only then.
		WKomGeh = KOMGEH Or DeviceKomGeh
		lblKomGeh.Visible = WKomGeh
		cbKomGeh.Visible = WKomGeh
		If WKomGeh Then
			DEVICE1.Get_KomGeh_cb(cbKomGeh, DeviceKomGeh)
		End If

		cmdOk.Text = LG(97)
		cmdEsc.Text = LG(10)

		' Runs after the combo is filled, so the stored ZE_Buchung can be matched to an item.
		Call Get_AdditionalReader()
		Me.HelpContextID = 0

	End Sub
	
	Private Sub conf_le2F_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
			' User closes such as the title bar are cancelled while a save is running.
			If MousePointer <> 0 Then
				e.Cancel = True
				Exit Sub
			End If
		End If

	End Sub

	Private Sub conf_le2F_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
		' Lets Unload treat the form as not loaded after disposal.
		FormLoaded = False
	End Sub

End Class
