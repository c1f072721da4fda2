' A dialog for creating or editing one access group: its description, the GP_C4 value and which
' devices belong to it, each with a time-zone number. Load builds the column layout and the
' time-zone list once. Shown reads the group row into `ar` and calls Get_Group_Devices to fill the
' assigned list (index 1) and the available list (index 0). The move buttons shift items between
' the two lists and keep each item's Tag, so cmdOkX_Click can compare every item with its loaded
' state and write only the differences in one transaction. Closing by the user defers Unload to a
' timer tick.
Option Strict Off
Option Explicit On

Friend Class gruppeF
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Number of columns selected from quadalin.Gruppen in Shown; `ar` is filled from index 1 up to
	''' this value.
	''' </summary>
	Private Const MAX_TABLE_FIELDS As Integer = 6
	''' <summary>
	''' Highest index of the editable text fields; index 0 only shows the group number.
	''' </summary>
	Private Const MAX_EDIT As Short = 2
	Private WithEvents UnloadTimer As New System.Windows.Forms.Timer
	Private itmDx As System.Windows.Forms.ListViewItem
	Private itmZz As System.Windows.Forms.ListViewItem
	Private itmGd As System.Windows.Forms.ListViewItem
	''' <summary>
	''' Two find helpers, one per device list, handed to Find_lv by the xStartFind handlers and
	''' released in Unload.
	''' </summary>
	Private f1(1) As findlvF
	Private f2 As findlvF
	''' <summary>
	''' Loaded group row as strings, indexed in select order: 1 number, 2 description, 3 GP_C4, 4
	''' change time, 5 changed by, 6 mandant. cmdOkX_Click compares the text fields against it to
	''' detect edits.
	''' </summary>
	Private ar() As String
	''' <summary>
	''' Records why the form is closing; FormClosing starts the deferred unload only while this is
	''' still ulUser.
	''' </summary>
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

	Public Sub Unload()
		' Cleanup runs only when Load has run; the mode is set before Close so the FormClosing
		' raised by Close does not start another unload timer.
		If gruppeF_loaded Then
			lvZeitzonen.Clear(False)

			UnloadNewFindLvF(f1(0))
			UnloadNewFindLvF(f1(1))
			UnloadNewFindLvF(f2)

			If stammF_loaded Then
				stammF.Unload()
			End If
		End If
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub

	Private FormMousePtr As Integer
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

	Private GruppenNr As Integer
	''' <summary>
	''' Set by the caller before showing the form in update mode; Shown overwrites it with 0 for a
	''' new group, and the insert path assigns the new number.
	''' </summary>
	Public WriteOnly Property UsedGruppenNr() As Integer
		Set(ByVal Value As Integer)
			GruppenNr = Value
		End Set
	End Property
	''' <summary>
	''' Passed through txtEdit(0).Tag to Get_Group_Devices: -1 asks for focus on the available list;
	''' a positive count n asks to preselect the n devices selected in the main list.
	''' </summary>
	Public WriteOnly Property UsedGruppenTag() As String
		Set(ByVal Value As String)
			txtEdit(0).Tag = Value
		End Set
	End Property

	''' <summary>
	''' Validates the input, writes the group and its device mapping, then commits and refreshes the
	''' main window. Every failure after the first write rolls back and sets
	''' GroupGetAfterRollbackError, so ControlExit reloads both lists from the database. The lists
	''' then match the restored data instead of the unsaved edits.
	''' </summary>
	Private Sub cmdOkX_Click()

		Dim sEdit As String
		Dim i As Short
		Dim Zi As Integer
		Dim bError As Boolean
		Dim recFound As Boolean
		Dim GpDevicesChanged As Boolean
		Dim GpGrDataChanged As Boolean
		Dim GroupGetAfterRollbackError As Boolean
		Dim RechteNeu As Integer
		Dim RechteGeloescht As Integer
		Dim RechteGeaendert As Integer
		Dim sSQL As String
		Dim END_SQL As String
		Dim LG_TEXT As String
		Dim TextZ As String

		' Both editable fields go through CheckSql and are written back, so the later comparisons
		' with `ar` and the SQL built below use the checked text.
		For i = 1 To MAX_EDIT
			sEdit = CheckSql(txtEdit(i).Text, True)
			txtEdit(i).Text = sEdit
		Next

		For i = 1 To MAX_EDIT
			sEdit = txtEdit(i).Text
			' Only the description (index 1) is required; an empty GP_C4 is allowed.
			If i = 1 AndAlso sEdit = "" Then
				BeepZ()
				xSetFocus(txtEdit(i), False)
				Exit Sub
			End If
		Next

		sEdit = txtEdit(2).Text
		Dim Gp4Changed As Boolean = sEdit <> ar(3)
		Dim MemoryOld As String
		' Uniqueness check for a changed, non-empty GP_C4: if any group row already holds that
		' value, Get_Field returns it and the save is refused. The group's own old value never
		' matches here, because the value has changed.
		If Gp4Changed AndAlso sEdit <> "" Then
			MemoryOld = Get_Field("quadalin.Gruppen", "GP_C4", "where GP_C4=" & AddHk(sEdit), bError, False)
			If bError Then GoTo ControlExit
			If MemoryOld = sEdit Then
				sEdit = gruppe & ": " & sEdit
				MsgBox1(using1S(LG(178), sEdit), MsgBoxStyle.Information, "")
				xSetFocus(txtEdit(2), False)
				GoTo ControlExit
			End If
		End If

		Dim GpChanged As Boolean
		If CStr(Me.Tag) = "update" Then	'------------------------------------------
			GpChanged = (txtEdit(1).Text <> ar(2))
			Dim i12 As Short
			' Detects device edits from item Tags. Items read from the database get Tag "1" plus
			' their zone number, and available items get "0". A move keeps the Tag, so a first
			' character that differs from the list index means the item changed lists. Exit For
			' leaves only the current list; the flag stays set.
			For i12 = 0 To 1
				With lvGpDevices(i12)
					For Zi = 1 To .Items.Count
						itmDx = .Items(Zi - 1)
						If Mid(CStr(itmDx.Tag), 1, 1) <> CStr(i12) Then
							GpDevicesChanged = True
							Exit For
						End If
						' For an item that was assigned and still is, the zone after the first Tag
						' character is compared with the zone column: Tag "17" with a column
						' showing "9" counts as a change.
						If i12 = 1 Then
							If Mid(CStr(itmDx.Tag), 1, 1) = "1" Then
								Dim ZzoneNr As Integer = valI(Mid(CStr(itmDx.Tag), 2))
								Dim NewZzoneNr As Integer = valI(itmDx.SubItems(LastCol1).Text)
								If ZzoneNr <> NewZzoneNr Then
									GpDevicesChanged = True
									Exit For
								End If
							End If
						End If
					Next
				End With
			Next

			' Nothing edited: the form closes like Cancel without touching the database.
			If Not (GpChanged Or Gp4Changed Or GpDevicesChanged) Then
				cmdEsc_Click(cmdEsc, New System.EventArgs())
				GoTo ControlExit
			End If

			If GpChanged Or Gp4Changed Then
				sSQL = using1S("update # set ", "quadalin.Gruppen")
				END_SQL = ""
				' The log text starts with the old name and gets one "old -> new" part for each
				' changed field.
				LG_TEXT = GruppenName20(GruppenNr, ar(3), ar(2)) & " : "
				If GpChanged Then
					END_SQL = END_SQL & "Beschreibung=" & AddHk(txtEdit(1).Text) & ","
					TextZ = using2S(" # -> #", ar(2), txtEdit(1).Text)
					LG_TEXT = AddByComma(LG_TEXT, LG(120) & TextZ)
				End If
				If Gp4Changed Then
					END_SQL = END_SQL & "GP_C4=" & AddHk(txtEdit(2).Text) & ","
					TextZ = using2S(" # -> #", ar(3), txtEdit(2).Text)
					LG_TEXT = AddByComma(LG_TEXT, gruppe & TextZ)
				End If
				END_SQL = END_SQL & "Letzteaenderung_am=now(*),"
				END_SQL = END_SQL & using1S("Letzteaenderung_von='#'", bediener)
				Dim SQLd2 As String = END_SQL

				END_SQL = SQLd2 & " where GruppenNr=" & GruppenNr
				sSQL = sSQL & END_SQL

				If Not SQL_ExecUpdateStatement(TBL_GRUPPE, "", LG_TEXT, sSQL, 0, recFound, bediener, GruppenMndt, False) Then
					Rollback()
					GroupGetAfterRollbackError = True
					GoTo ControlExit
				Else
					GpGrDataChanged = True
				End If
			End If

		Else	'------------------------------------------------------------------------------------------
			' New group: the number comes from Get_NextFreeGruppenNr and is kept in GruppenNr, so
			' the mapping rows below use it.
			GruppenNr = Get_NextFreeGruppenNr(False)
			' The insert is positional: number, description, 15 nulls, GP_C4, time, user, mandant.
			' It must match the column order of quadalin.Gruppen.
			END_SQL = GruppenNr & ", " & AddHk(txtEdit(1).Text) & ", "
			Dim iNull As Integer
			For iNull = 1 To 15
				END_SQL = END_SQL & "null, "
			Next
			END_SQL = END_SQL & EncloseOrNull(txtEdit(2).Text) & ", "
			END_SQL = END_SQL & "now(*), '" & bediener & "', " & GruppenMndt
			sSQL = using2S("insert into # values (#)", "quadalin.Gruppen", END_SQL)
			LG_TEXT = GruppenName20(GruppenNr, txtEdit(2).Text, txtEdit(1).Text)
			If Not SQL_ExecInsertStatement(TBL_GRUPPE, "", LG_TEXT, sSQL, 0, recFound, bediener, GruppenMndt, False) Then
				Rollback()
				GroupGetAfterRollbackError = True
				GoTo ControlExit
			Else
				GpGrDataChanged = True
			End If
			' For a new group, every item in the assigned list has to be written, so any item
			' there counts as a change.
			GpDevicesChanged = lvGpDevices(1).Items.Count > 0
		End If

		If GpDevicesChanged Then
			' Items now in the available list whose Tag starts with "1" were assigned when loaded:
			' their rights go first, then their mapping row.
			With lvGpDevices(0)
				For Zi = 1 To .Items.Count
					itmDx = .Items(Zi - 1)
					If Mid(CStr(itmDx.Tag), 1, 1) = "1" Then
						' Mid from position 6 skips the five-character "DXNR-" prefix, so
						' "DXNR-42" gives 42.
						Dim DXNR As Integer = valI(Mid(itmDx.Name, 6))
						If Not Delete_Gruppen_Rechte(GruppenNr, DXNR, GruppenMndt, False, RechteGeloescht) Then
							Rollback()
							GroupGetAfterRollbackError = True
							GoTo ControlExit
						End If
						sSQL = using1S("delete from # ", "quadalin.Device_GpZuordnung")
						END_SQL = using2I("where GruppenNr=# and DeviceNr=#", GruppenNr, DXNR)
						sSQL = sSQL & END_SQL
						LG_TEXT = Get_LeserName20(DXNR) & " - " & GruppenName20(GruppenNr, txtEdit(2).Text, txtEdit(1).Text)
						If Not SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", LG_TEXT, sSQL, 100, recFound, bediener, GruppenMndt, False) Then
							Rollback()
							GroupGetAfterRollbackError = True
							GoTo ControlExit
						Else
							GpGrDataChanged = True
						End If
					End If
				Next
			End With
			With lvGpDevices(1)
				For Zi = 1 To .Items.Count
					itmDx = .Items(Zi - 1)
					Dim DXNR As Integer = valI(Mid(itmDx.Name, 6))
					Dim ZzoneNr As Integer = valI(itmDx.SubItems(LastCol1).Text)
					' Tag "0" means the device was not assigned when loaded: insert a mapping row,
					' then add rights using the device's own mandant.
					If CStr(itmDx.Tag) = "0" Then
						' insert new Gruppenzuordnung:
						END_SQL = GruppenNr & ", " & DXNR & ", " & ZzoneNr & ", "
						END_SQL = END_SQL & "now(*), '" & bediener & "'"
						END_SQL = END_SQL & ", " & GruppenMndt
						sSQL = using2S("insert into # values (#)", "quadalin.Device_GpZuordnung", END_SQL)
						LG_TEXT = Get_LeserName20(DXNR) & " - " & GruppenName20(GruppenNr, txtEdit(2).Text, txtEdit(1).Text)
						If Not SQL_ExecInsertStatement(TBL_GRUPPENZUORDNUNG, "", LG_TEXT, sSQL, -193, recFound, bediener, GruppenMndt, False) Then
							Rollback()
							GroupGetAfterRollbackError = True
							GoTo ControlExit
						Else
							GpGrDataChanged = True
						End If
						Dim DxNrMndt As Integer = Get_Device_Mandant(DXNR, bError)
						If bError Then
							Rollback()
							GroupGetAfterRollbackError = True
							GoTo ControlExit
						End If
						If Not Insert_Gruppen_Rechte(GruppenNr, DXNR, CShort(ZzoneNr), DxNrMndt, False, RechteNeu) Then
							Rollback()
							GroupGetAfterRollbackError = True
							GoTo ControlExit
						End If
					Else
						' Previously assigned device: the mapping and rights are rewritten only
						' when the zone in the Tag differs from the zone column. Example: Tag "17"
						' and column "9" give an update logged as "7 -> 9".
						Dim ZzoneAlt As Integer = valI(Mid(CStr(itmDx.Tag), 2))
						If ZzoneAlt <> ZzoneNr Then
							sSQL = using2S("update # set ZeitzonenNr=# ", "quadalin.Device_GpZuordnung", CStr(ZzoneNr))
							END_SQL = using2I("where GruppenNr=# and DeviceNr=#", GruppenNr, DXNR)
							sSQL = sSQL & END_SQL
							TextZ = LG(119) & ": "
							TextZ = TextZ & using2I("# -> #", ZzoneAlt, ZzoneNr)

							LG_TEXT = Get_LeserName20(DXNR) & " - " & TextZ & " - " & GruppenName20(GruppenNr, txtEdit(2).Text, txtEdit(1).Text)
							If Not SQL_ExecUpdateStatement(TBL_GRUPPENZUORDNUNG, "", LG_TEXT, sSQL, 100, recFound, bediener, GruppenMndt, False) Then
								Rollback()
								GroupGetAfterRollbackError = True
								GoTo ControlExit
							End If
							Dim DxNrMndt As Integer = Get_Device_Mandant(DXNR, bError)
							If bError Then
								Rollback()
								GroupGetAfterRollbackError = True
								GoTo ControlExit
							End If
							If Not Update_Gruppen_Rechte(GruppenNr, DXNR, CShort(ZzoneNr), DxNrMndt, False, RechteNeu, RechteGeaendert) Then
								Rollback()
								GroupGetAfterRollbackError = True
								GoTo ControlExit
							End If
						End If
					End If
				Next
			End With
		End If

		' A failed commit is rolled back, but GroupGetAfterRollbackError stays unset, so the lists
		' are not reloaded and the form stays open.
		If Not Commit() Then
			Rollback()
			GoTo ControlExit
		End If

		' When the main window shows group devices and devices were flagged, the refresh below
		' runs even if no write set GpGrDataChanged.
		If Not GpGrDataChanged Then
			If CStr(els4F.lv2.Tag) = "Key_Group_Devices" Then
				If GpDevicesChanged Then GpGrDataChanged = True
			End If
		End If
		If GpGrDataChanged Then
			If CStr(els4F.lv2.Tag) = "Key_Group_Devices" Then
				If GpDevicesChanged Then
					' Main window shows this group's devices: they are reloaded only when the
					' device set changed. Otherwise the group row in the main lists is inserted or
					' refreshed.
					Get_Group_Devices_lv12(GruppenNr, els4F.tv1.SelectedNode.Name, els4F.lv1, els4F.lv2, True)
					els4F.EditModeEnableByAccess(2)
				End If
			Else
				InsertOrRefresh_Gruppe_lv12(els4F.lv1, els4F.lv2, GruppenNr)
			End If
			If CStr(Me.Tag) = "update" Then
				If GpChanged Then
					' Only a changed description needs the tree node renamed; the key is built
					' from "G-" plus the group number.
					Dim GpStr As String = "G-" & GruppenNr
					Dim GpKey As String = tvlvGruppeKey(GpStr)
					With els4F.tv1
						If .NodeExists(GpKey) Then
							Dim GpNode As System.Windows.Forms.TreeNode
							GpNode = .FindNode(GpKey)
							If Not (GpNode Is Nothing) Then
								GpNode.Text = txtEdit(1).Text
								GpNode = Nothing
							End If
						End If
					End With
				End If
			Else
				' A new group has no node yet, so the selected node is collapsed and the tree is
				' rebuilt.
				Call NodeUnExpand(els4F.tv1.SelectedNode)
				Call els4F.Refresh_tv1(True, False, True)
			End If
		End If
		' Shows the counts of new, deleted and changed rights gathered from the rights helpers
		' above.
		Call RechteAenderungenAnzeigen(RechteNeu, RechteGeloescht, RechteGeaendert)
		MousePointer = 0
		Me.Tag = "ok"
		UnloadMode = CONSTS.UnloadModeEnum.ulOk
		' Setting DialogResult closes the form when it is shown modally; UnloadMode ulOk keeps
		' FormClosing from starting the unload timer.
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
		Exit Sub

ControlExit:
		' Reload after a rollback, so the lists show the database state again.
		If GroupGetAfterRollbackError Then Call Get_Group_Devices()
		MousePointer = 0
		Exit Sub
	End Sub

	''' <summary>
	''' Fills both device lists for GruppenNr and returns True only when both reads succeed. It also
	''' consumes the preselection request in txtEdit(0).Tag and sets the FocusToDeviceList flags
	''' that Shown uses to pick the focused control.
	''' </summary>
	Private Function Get_Group_Devices() As Boolean

		Dim iDevice As Integer
		Dim bError As Boolean
		Dim cSelectedValue As Integer
		Dim iAnz As Integer
		Dim itmC As Integer

		FocusToDeviceList1 = False
		FocusToDeviceList0 = False

		' The Tag is read once and cleared, so a later reload, such as the one after a rollback,
		' does not apply the preselection again.
		cSelectedValue = valI(CStr(txtEdit(0).Tag))
		If cSelectedValue = -1 Then
			FocusToDeviceList0 = True
			cSelectedValue = 0
		End If
		txtEdit(0).Tag = ""

		Dim ItemSelected(0) As String
		Dim okSelectedValue As Boolean
		' The preselection is used only when the main list has exactly the requested number of
		' selected items. Their third key part goes into ItemSelected(1..n); index 0 is unused.
		If cSelectedValue > 0 Then

			With els4F.lv1
				If .SelectCount = cSelectedValue Then
					ReDim ItemSelected(cSelectedValue)
					okSelectedValue = True
					itmC = 0
					Dim itmSel As System.Windows.Forms.ListViewItem
					Do
						itmSel = .Get_NextSelected(itmC)
						If itmSel Is Nothing Then Exit Do
						incrI(iAnz, 1)
						If iAnz > cSelectedValue Then Exit Do
						ItemSelected(iAnz) = tvlv_SplitX(itmSel.Name, 3)
					Loop
				End If
			End With
		End If

		_lvGpDevices_0.Clear(False)
		_lvGpDevices_1.Clear(False)

		Dim tbl As String
		Dim rowsVDeviceFound As Integer
		tbl = "quadalin.Devices"
		' The total device count sizes the read buffer, so neither query below can return more
		' rows than this bound.
		rowsVDeviceFound = Get_Count(tbl, "", 1, bError)
		If bError Then
			If okSelectedValue Then ItemSelected = Nothing
			Exit Function
		End If

		'D.h. Device_GpZuordnung und entsprechende Devices aus Gruppe lesen:
		Dim maxTableFields As Integer = 5
		Dim ReadArray(rowsVDeviceFound, maxTableFields) As String
		Dim sSelect As String
		Dim sWhere As String
		Dim sOrder As String
		Dim MaxRowsRead As Integer
		Dim moreToRead As Boolean

		tbl = "quadalin.VDevice_GpZuordnung"
		sSelect = "DeviceTyp,DeviceNr,LeserNr,ZeitzonenNr,Device_Beschreibung"
		sWhere = "where GruppenNr=" & CStr(GruppenNr)
		sOrder = "order by DeviceTyp,Device_Beschreibung,LeserNr"
		CheckMandant = True
		' Assigned devices: ReadArray columns 1 to 5 follow sSelect, so column 2 is the device
		' number and column 4 the zone.
		If Not ReadXRowsXFields(tbl, sSelect, sWhere, sOrder, maxTableFields, rowsVDeviceFound, ReadArray, 100, MaxRowsRead, moreToRead, 0, 0) Then
			ReadArray = Nothing
			If okSelectedValue Then ItemSelected = Nothing
			Exit Function
		Else

			Dim stm As String
			Dim IconIdx As Integer
			Dim rv As Boolean
			Dim iStm As Integer

			For iDevice = 1 To MaxRowsRead
				IconIdx = IconIdx_Device(ReadArray(iDevice, 1))
				' Icon 26 is replaced by 65 only when the device's DX_S4 is positive and
				' AreaHasValidGroupID confirms it; the move buttons map these two as a pair.
				If PRO_TRSMODE_INTELLIGENT Then
					If IconIdx = 26 Then
						Dim DxNr As Integer = valI(ReadArray(iDevice, 2))
						iStm = Get_Result("quadalin.Devices", "DX_S4", WhereDeviceNr(DxNr), bError)
						If bError Then GoTo ControlExit
						If iStm > 0 Then
							rv = AreaHasValidGroupID(DxNr, bError)
							If bError Then GoTo ControlExit
							If rv Then
								IconIdx = 65
							End If
						End If
					End If
				End If
				itmDx = _lvGpDevices_1.ListItems.Add(ReadArray(iDevice, 5), IconIdx)
				itmC = itmDx.Index
				' The zone always lands in the column given by LastCol1: 2 when BEREICHGRUPPEN
				' hides the device-number column, 3 otherwise.
				If BEREICHGRUPPEN Then
					_lvGpDevices_1.xSubItems(itmC, 1) = ReadArray(iDevice, 3)
					_lvGpDevices_1.xSubItems(itmC, 2) = ReadArray(iDevice, 4)
				Else
					_lvGpDevices_1.xSubItems(itmC, 1) = ReadArray(iDevice, 2)
					_lvGpDevices_1.xSubItems(itmC, 2) = ReadArray(iDevice, 3)
					_lvGpDevices_1.xSubItems(itmC, 3) = ReadArray(iDevice, 4)
				End If
				itmDx.Name = "DXNR-" & ReadArray(iDevice, 2)
				' Tag "1" plus the zone records the loaded state that cmdOkX_Click compares
				' against.
				itmDx.Tag = "1" & ReadArray(iDevice, 4)
				If okSelectedValue Then
					Dim i As Integer
					For i = 1 To iAnz
						If ReadArray(iDevice, 2) = ItemSelected(i) Then
							xSetFocused(itmDx, True)
							' A matched entry is blanked so it cannot match a second row.
							ItemSelected(i) = ""
							FocusToDeviceList1 = True
							Exit For
						End If
					Next
				End If
			Next
			If okSelectedValue Then ItemSelected = Nothing

			'Und alle übrigen, zuteilbaren, Geräte finden. Hinweis:
			'ReadArray in Listview2 wird jetzt wieder benötigt!
			tbl = "quadalin.Devices"
			sSelect = "DeviceTyp,DeviceNr,LeserNr,Beschreibung,DX_S4"
			If BEREICHGRUPPEN Then
				If AUSSENSTELLEN Then
					stm = "'0A','0B'," & AddHk("FF")
				Else
					stm = AddHk("FF")
				End If
			Else
				stm = "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'"
			End If
			' Available devices are limited to the listed DeviceTyp codes; for an existing group,
			' devices already mapped to it are excluded.
			sWhere = using1S("where DeviceTyp in (#)", stm)
			If GruppenNr > 0 Then
				sWhere = sWhere & using2S(" and not DeviceNr in (select DeviceNr from # where GruppenNr=#)", "quadalin.VDevice_GpZuordnung", CStr(GruppenNr))
			End If
			sOrder = "order by DeviceTyp,Beschreibung"
			maxTableFields = 5
			' The buffer is re-dimensioned for the second read with the same row bound.
			ReDim ReadArray(rowsVDeviceFound, maxTableFields)
			MandantSelectX1(GruppenMndt, tbl, sWhere)
			If Not ReadXRowsXFields(tbl, sSelect, sWhere, sOrder, maxTableFields, rowsVDeviceFound, ReadArray, 100, MaxRowsRead, moreToRead, 0, 0) Then
				ReadArray = Nothing
				Exit Function
			Else
				With lvGpDevices(0)
					For iDevice = 1 To MaxRowsRead
						IconIdx = IconIdx_Device_ZE0(ReadArray(iDevice, 1))
						If PRO_TRSMODE_INTELLIGENT Then
							' Same icon upgrade as above for the available list, 35 to 66, using
							' DX_S4 read with the row instead of a separate query.
							If IconIdx = 35 Then
								'Dx/S4 mit StandortNrValid?
								Dim DxNr As Integer = valI(ReadArray(iDevice, 2))
								Dim dxS4 As Integer = valI(ReadArray(iDevice, 5))
								If dxS4 > 0 Then
									rv = AreaHasValidGroupID(DxNr, bError)
									If bError Then GoTo ControlExit
									If rv Then
										IconIdx = 66
									End If
								End If
							End If
						End If
						itmDx = _lvGpDevices_0.ListItems.Add(ReadArray(iDevice, 4), IconIdx)
						itmC = itmDx.Index
						If BEREICHGRUPPEN Then
							_lvGpDevices_0.xSubItems(itmC, 1) = ReadArray(iDevice, 3)
						Else
							_lvGpDevices_0.xSubItems(itmC, 1) = ReadArray(iDevice, 2)
							_lvGpDevices_0.xSubItems(itmC, 2) = ReadArray(iDevice, 3)
						End If
						itmDx.Name = "DXNR-" & ReadArray(iDevice, 2)
						' Tag "0" marks the device as not assigned when loaded.
						itmDx.Tag = "0"
					Next
				End With

				' In read-only mode the move buttons stay disabled; the zone button also needs at
				' least one time zone.
				cmdDevZuo(0).Enabled = Not SelectOnly And _lvGpDevices_0.Count > 0
				cmdDevZuo(1).Enabled = Not SelectOnly And _lvGpDevices_1.Count > 0
				cmdZzoneZuo.Enabled = cmdDevZuo(1).Enabled And lvZeitzonen.Count > 0
				ReadArray = Nothing
				Get_Group_Devices = True
			End If
		End If
' Reached on any read error; the function then returns False.
ControlExit:
	End Function

	''' <summary>
	''' Moves the selected items of list Index to the other list: 0 assigns them, 1 removes them.
	''' Assigning requires a selected time zone, whose number goes into the zone column of each
	''' moved item.
	''' </summary>
	Private Sub cmdDevZuo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDevZuo.Click
		Dim Index As Short = cmdDevZuo.GetIndex(eventSender)

		Dim iSelCount As Integer
		Dim Zi As Integer
		Dim iImage As Integer
		Dim iAnz As Integer
		iSelCount = CType(lvGpDevices(Index), skctrl4.ctrl_lv).SelectCount
		If iSelCount = 0 Then
			If Index = 0 Then
				MsgBox1(LG(918), MsgBoxStyle.Information, "")
			Else
				MsgBox1(LG(919), MsgBoxStyle.Information, "")
			End If
			xSetFocus(lvGpDevices(Index), False)
			Exit Sub
		ElseIf Index = 0 Then
			If lvZeitzonen.SelectCount = 0 Then
				MsgBox1(LG(516), MsgBoxStyle.Information, "")
				xSetFocus(lvZeitzonen, False)
				Exit Sub
			End If
		End If
		itmZz = lvZeitzonen.SelectedItem
		Dim ZzoneNr As Integer
		If Not itmZz Is Nothing Then ZzoneNr = valI(itmZz.SubItems(1).Text)

		Dim snip As System.Windows.Forms.ListViewItem
		If Index = 0 Then
			' The target list's sort key is reset to -1 before items are added to it.
			If _lvGpDevices_1.SortKey >= 0 Then _lvGpDevices_1.SortKey = -1
		Else
			If _lvGpDevices_0.SortKey >= 0 Then _lvGpDevices_0.SortKey = -1
		End If
		With lvGpDevices(Index)
			Zi = 1
			' Zi advances only past unselected items, because RemoveAt shifts the following items
			' down into the current position.
			Do While Zi <= .Items.Count
				itmDx = .Items(Zi - 1)
				If itmDx.Selected Then
					If Index = 0 Then
						' Maps the available-list icon to its assigned-list partner; unknown icons
						' fall back to 7. The table below is the exact inverse, with fallback 8.
						Select Case itmDx.ImageIndex
							Case 36 : iImage = 17
							Case 14 : iImage = 3
							Case 15 : iImage = 6
							Case 21 : iImage = 20
							Case 25 : iImage = 24
							Case 39 : iImage = 38
							Case 44 : iImage = 43
							Case 49 : iImage = 48
							Case 58 : iImage = 57
							Case 68 : iImage = 67
							Case 64 : iImage = 63
							Case 35 : iImage = 26
							Case 66 : iImage = 65
							Case 70 : iImage = 69
							Case Else : iImage = 7
						End Select
						snip = _lvGpDevices_1.ListItems.Add(itmDx.Text, iImage)
						iAnz = snip.Index
						' The zone column is written first, then the visible columns; without
						' BEREICHGRUPPEN one more column is copied.
						_lvGpDevices_1.xSubItems(iAnz, LastCol1) = CStr(ZzoneNr)
						_lvGpDevices_1.xSubItems(iAnz, 1) = itmDx.SubItems(1).Text
						If Not BEREICHGRUPPEN Then
							_lvGpDevices_1.xSubItems(iAnz, 2) = itmDx.SubItems(2).Text
						End If
					Else
						Select Case itmDx.ImageIndex
							Case 17 : iImage = 36
							Case 3 : iImage = 14
							Case 6 : iImage = 15
							Case 20 : iImage = 21
							Case 24 : iImage = 25
							Case 38 : iImage = 39
							Case 43 : iImage = 44
							Case 48 : iImage = 49
							Case 57 : iImage = 58
							Case 67 : iImage = 68
							Case 63 : iImage = 64
							Case 26 : iImage = 35
							Case 65 : iImage = 66
							Case 69 : iImage = 70
							Case Else : iImage = 8
						End Select
						snip = _lvGpDevices_0.ListItems.Add(itmDx.Text, iImage)
						iAnz = snip.Index
						_lvGpDevices_0.xSubItems(iAnz, 1) = itmDx.SubItems(1).Text
						If Not BEREICHGRUPPEN Then
							_lvGpDevices_0.xSubItems(iAnz, 2) = itmDx.SubItems(2).Text
						End If
					End If
					snip.Name = itmDx.Name
					' The Tag moves with the item, so cmdOkX_Click can still see the loaded state.
					snip.Tag = itmDx.Tag
					xSetFocused(snip, True)
					.Items.RemoveAt(itmDx.Index)
				Else
					Zi = Zi + 1
				End If
			Loop
		End With
		If Index = 0 Then
			xSetFocus(lvGpDevices(1), False)
		Else
			xSetFocus(lvGpDevices(0), False)
		End If
		' Buttons are re-enabled from the list contents alone, without checking SelectOnly; the
		' buttons are only reachable when they are not read-only.
		cmdDevZuo(0).Enabled = lvGpDevices(0).Items.Count > 0
		cmdDevZuo(1).Enabled = lvGpDevices(1).Items.Count > 0
		cmdZzoneZuo.Enabled = cmdDevZuo(1).Enabled And lvZeitzonen.Count > 0
	End Sub

	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click

		' Tag "cancel" and DialogResult Cancel report the outcome; ulCancel keeps FormClosing from
		' starting the unload timer.
		Me.Tag = "cancel"
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub

	''' <summary>
	''' Guard against re-entry while a save is running, for example from a second click while
	''' message boxes are open.
	''' </summary>
	Private bh As Boolean
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		If bh Then Exit Sub
		bh = True
		MousePointer = 11 ' vbHourglass
		cmdOkX_Click()
		MousePointer = 0 ' vbDefault
		bh = False
	End Sub

	''' <summary>
	''' Writes the selected time zone's number into the zone column of every selected assigned
	''' device; the database is only changed later by cmdOkX_Click.
	''' </summary>
	Private Sub cmdZzoneZuo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdZzoneZuo.Click

		Dim iSelCount As Integer
		iSelCount = _lvGpDevices_1.SelectCount
		If iSelCount = 0 Then
			If Not BEREICHGRUPPEN Then
				MsgBox1(LG(515), MsgBoxStyle.Information, "")
			Else
				MsgBox1(LG(1330), MsgBoxStyle.Information, "")
			End If
			xSetFocus(lvGpDevices(1), False)
			Exit Sub
		Else
			If lvZeitzonen.SelectCount = 0 Then
				MsgBox1(LG(516), MsgBoxStyle.Information, "")
				xSetFocus(lvZeitzonen, False)
				Exit Sub
			End If
		End If
		itmZz = lvZeitzonen.SelectedItem
		Dim ZzoneNr As Integer = valI(itmZz.SubItems(1).Text)

		Dim DxNr As Integer
		Dim Zi As Integer
		' One selected item uses SelectedItem, several use SelectedItems; both paths make the same
		' change.
		If iSelCount = 1 Then
			itmDx = _lvGpDevices_1.SelectedItem
			DxNr = valI(Mid(itmDx.Name, 6))
			If itmDx.SubItems(LastCol1).Text <> itmZz.SubItems(1).Text Then
				itmDx.SubItems(LastCol1).Text = itmZz.SubItems(1).Text
			End If
		Else
			For Zi = 0 To _lvGpDevices_1.SelectCount - 1
				itmDx = _lvGpDevices_1.SelectedItems(Zi)
				DxNr = valI(Mid(itmDx.Name, 6))
				If itmDx.SubItems(LastCol1).Text <> itmZz.SubItems(1).Text Then
					itmDx.SubItems(LastCol1).Text = itmZz.SubItems(1).Text
				End If
			Next
		End If
	End Sub

	Private Sub gruppeF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		' F1 opens help only without Shift, Ctrl or Alt.
		If eventArgs.Shift Or (eventArgs.Control) Or (eventArgs.Alt) Then
			Exit Sub
		End If
		Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode

		Select Case (KeyCode)
			Case System.Windows.Forms.Keys.F1 '...Hilfe
				els4F.ShowHelpContextID(4270)
		End Select
	End Sub

	Private Sub gruppeF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)

		Select Case (KeyAscii)
			' Enter is turned into Tab, so it moves to the next control instead of triggering a
			' button.
			Case 13 'Enter
				System.Windows.Forms.SendKeys.SendWait("{Tab}")
				eventArgs.Handled = True
				Exit Sub
		End Select
	End Sub

	''' <summary>
	''' True when the user may only view; set in Shown and undone in FormClosing.
	''' </summary>
	Private SelectOnly As Boolean
	''' <summary>
	''' Index of the zone subitem in the assigned list, set in Load from BEREICHGRUPPEN.
	''' </summary>
	Private LastCol1 As Integer
	Private GruppenMndt As Integer
	Private FocusToDeviceList1 As Boolean
	Private FocusToDeviceList0 As Boolean
	''' <summary>
	''' Loads the data each time the form is shown. In update mode a failed read or a missing row
	''' closes it with Abort. Otherwise `ar` is filled, the controls are set up and the device lists
	''' are read.
	''' </summary>
	Private Sub gruppeF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
		MousePointer = 11

		Dim rowsGruppenFound As Integer

		Me.Refresh()

		SelectOnly = False
		If CStr(Me.Tag) = "update" Then
			txtEdit(0).Text = CStr(GruppenNr)
			' At most one row is expected for a single group number.
			rowsGruppenFound = 1
			Dim maxTableFields As Integer = MAX_TABLE_FIELDS
			Dim ReadArray(rowsGruppenFound, maxTableFields) As String
			Dim sSelect As String
			Dim tbl As String
			Dim sWhere As String
			Dim sOrder As String
			Dim MaxRowsRead As Integer
			Dim moreToRead As Boolean
			tbl = "quadalin.Gruppen"
			sSelect = "GruppenNr,Beschreibung,GP_C4,LetzteAenderung_am,LetzteAenderung_von,MandantNr"
			sWhere = "where GruppenNr=" & CStr(GruppenNr)
			sOrder = ""
			If Not ReadXRowsXFields(tbl, sSelect, sWhere, sOrder, maxTableFields, rowsGruppenFound, ReadArray, 100, MaxRowsRead, moreToRead, 0, 0) Then
				ReadArray = Nothing
				MousePointer = 0
				UnloadMode = CONSTS.UnloadModeEnum.ulCancel
				Me.DialogResult = System.Windows.Forms.DialogResult.Abort
				Exit Sub
			Else
				If MaxRowsRead = 0 Then
					MousePointer = 0
					MsgBoxDbg(tbl & "." & using1I(LG(905), GruppenNr), MsgBoxStyle.Exclamation, "")
					UnloadMode = CONSTS.UnloadModeEnum.ulCancel
					Me.DialogResult = System.Windows.Forms.DialogResult.Abort
					Exit Sub
				Else
					'edit:
					ReDim ar(6)

					Dim i As Integer
					For i = 1 To MAX_TABLE_FIELDS
						ar(i) = ReadArray(1, i)
					Next
					ReadArray = Nothing

					lblLastChanged.Text = DateTimeDbToGr(ar(4)) & vbCrLf & ar(5)
					' Read-only rights disable the fields and buttons and color them. FormClosing
					' undoes all of this so the next showing starts editable.
					If ZUGRIFFSRECHT(2) = 1 Then
						SelectOnly = True
						txtEdit(1).Enabled = False
						txtEdit(1).BackColor = ColorTranslator.FromOle(&HC0FFFF)
						txtEdit(2).Enabled = False
						txtEdit(2).BackColor = ColorTranslator.FromOle(&HC0FFFF)
						lvGpDevices(0).BackColor = ColorTranslator.FromOle(&HC0FFFF)
						lvGpDevices(1).BackColor = ColorTranslator.FromOle(&HC0FFFF)
						lvZeitzonen.BackColor = ColorTranslator.FromOle(&HC0FFFF)
						cmdDevZuo(0).Enabled = False
						cmdDevZuo(1).Enabled = False
						cmdZzoneZuo.Enabled = False

						cmdOk.Enabled = False
						cmdOk.Tag = "cancel"
						lblAction.Text = using1S(LG(914), ar(2))
					Else
						lblAction.Text = using1S(LG(915), ar(2))
					End If
				End If
			End If
		Else	'-----------------------------------------------------------------------------
			' New group: number 0 until save, and all fields of `ar` empty except the current
			' mandant, so every typed value counts as changed.
			GruppenNr = 0

			ReDim ar(6)
			ar(1) = ""
			ar(2) = ""
			ar(3) = ""
			ar(4) = ""
			ar(5) = ""
			ar(6) = CStr(mandant.MandantNr)
			lblAction.Text = LG(912)
			lblLastChanged.Text = StringS(".", 25) & vbCrLf & StringS(".", 25)
			txtEdit(0).Text = ar(1)

		End If

		txtEdit(1).Text = ar(2)
		txtEdit(2).Text = ar(3)
		If Not SelectOnly Then
			' Once set, GP_C4 can be edited only by a DBA.
			If (ar(3) = "") Or UserIsDBA Then
				txtEdit(2).Enabled = True
				txtEdit(2).BackColor = ColorTranslator.FromOle(&HF0FFFF)
			Else
				txtEdit(2).Enabled = False
				txtEdit(2).BackColor = ColorTranslator.FromOle(&HC0FFFF)
			End If
		End If
		' GruppenMndt must be set before Get_Group_Devices, which passes it to MandantSelectX1.
		GruppenMndt = valI(ar(6))

		'Neue Devices finden:
		Get_Group_Devices()

		MousePointer = 0

		' Focus goes to the list that received the preselection, then the available list when
		' requested, then the number field (which passes focus on to the description), else
		' Cancel.
		If FocusToDeviceList1 Then
			FocusToDeviceList1 = False
			xSetFocus(lvGpDevices(1), False)
		ElseIf FocusToDeviceList0 Then
			FocusToDeviceList0 = False
			xSetFocus(lvGpDevices(0), False)
		ElseIf txtEdit(0).Enabled Then
			xSetFocus(txtEdit(0), False)
		Else
			xSetFocus(cmdEsc, False)
		End If
		' itmZz is whatever zone item was stored last, from Load or a move.
		xSetFocused(itmZz, True)

		UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub

	Private Sub gruppeF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

		' One-time setup guarded by gruppeF_loaded, which Disposed clears, so a reopened instance
		' does not add columns again.
		If gruppeF_loaded Then Exit Sub
		gruppeF_loaded = True
		UnloadMode = CONSTS.UnloadModeEnum.ulLoading

		CenterToParent()
		' stammF is loaded because its buttons and list columns are copied below; Unload unloads
		' it again.
		stammF.LoadForm()

		Text = ELS4_INFO & LG(911)

		Me.Icon = IconOfBitmap(CType(els4F.imgSmallIcons.Images(18), Bitmap))
		pic1.Image = els4F.imgLargeIcons.Images(18)

		cmdDevZuo(0).Image = stammF.cmdGrpZuo(0).Image
		cmdDevZuo(1).Image = stammF.cmdGrpZuo(1).Image
		cmdZzoneZuo.Image = cmdDevZuo(0).Image

		lblAction.Text = ""
		lblChanged.Text = LG(117) & " :" & vbCrLf & LG(118) & " :"
		lblLastChanged.Text = ""
		lblEdit(0).Text = LG(904) & " :"
		lblEdit(1).Text = LG(120) & " :"
		lblEdit(2).Text = LG(916)
		lblEdit(3).Text = LG(917)
		lblEdit(4).Text = Format2(gruppe, LG(226)) & " :"

		Dim i As Short
		For i = 0 To 2
			txtEdit(i).Text = ""
		Next
		cmdDevZuo(0).Text = LG(534)
		cmdDevZuo(1).Text = LG(535)
		cmdZzoneZuo.Text = LG(534)
		cmdOk.Text = LG(97)
		cmdEsc.Text = LG(10)

		'linke Listview ListView1
		With _lvGpDevices_0
			.SmallIcons = els4F.imgSmallIcons

			With stammF.lvRechte
				Dim dummy As Integer
				Dim iai As Integer
				' The available list takes all source columns except the last one (the zone
				' column). With BEREICHGRUPPEN the second source column is dropped and its width
				' added to the first column.
				For iai = 1 To .ColumnHeaders.Count() - 1
					If BEREICHGRUPPEN And iai = 2 Then
						dummy = lvGpDevices(0).Columns(0).Width
						lvGpDevices(0).Columns(0).Width = dummy + .Columns(iai - 1).Width
					Else
						lvGpDevices(0).Columns.Add(.Columns(iai - 1).Text, .Columns(iai - 1).Width, .Columns(iai - 1).TextAlign)
					End If
				Next iai
			End With
			.FitColumnWidth0(0, 120)
		End With

		'rechte Listview ListView2
		With _lvGpDevices_1
			.SmallIcons = els4F.imgSmallIcons

			With stammF.lvRechte
				Dim iai As Integer
				Dim dummy As Integer
				' The assigned list takes every source column, including the zone column at
				' LastCol1.
				For iai = 1 To .ColumnHeaders.Count
					If BEREICHGRUPPEN And iai = 2 Then
						dummy = lvGpDevices(1).Columns(0).Width
						lvGpDevices(1).Columns(0).Width = dummy + .Columns(iai - 1).Width
					Else
						lvGpDevices(1).Columns.Add(.Columns(iai - 1).Text, .Columns(iai - 1).Width, .Columns(iai - 1).TextAlign)
					End If
				Next iai
			End With
			.FitColumnWidth0(0, 120)
		End With

		If BEREICHGRUPPEN Then
			lblEdit(2).Text = LG(1051)
			lblEdit(3).Text = LG(1052)
			For i = 0 To 1
				lvGpDevices(i).Columns(0).Text = LG(1049)
				lvGpDevices(i).Columns(1).Text = LG(226)
			Next i
			LastCol1 = 2
		Else
			LastCol1 = 3
		End If

		With lvZeitzonen
			.SmallIcons = els4F.imgSmallIcons

			With stammF.lvZzone
				Dim iai As Integer
				For iai = 0 To .Columns.Count - 1
					lvZeitzonen.Columns.Add(.Columns(iai).Text, .Columns(iai).Width, .Columns(iai).TextAlign)
				Next iai
			End With
			lvZeitzonen.Columns(0).Width = 181
		End With

		' Time zones come from cbZzone: the first five characters of each entry are cut off for
		' the text, and ItemData becomes subitem 1 and the Tag. Subitem 1 is what the move and
		' zone buttons copy.
		Call Get_Zeitzonen_cb(-2, cbZzone)
		With lvZeitzonen.ListItems
			If (cbZzone.ListCount > 0) Then
				Dim i1 As Integer
				For i1 = 1 To cbZzone.ListCount
					itmZz = .Add(Mid(cbZzone.List(i1 - 1), 6), 2)
					itmZz.SubItems.Add(CStr(cbZzone.ItemData(i1 - 1)))
					itmZz.Tag = itmZz.SubItems(1).Text
				Next
			End If
		End With

	End Sub

	''' <summary>
	''' Resets the form for reuse and clears the lists. Only a close started by the user schedules
	''' Unload; closes started by Unload, OK or Cancel have already set another mode.
	''' </summary>
	Private Sub gruppeF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		lblAction.Text = ""
		lblLastChanged.Text = ""
		If SelectOnly Then
			txtEdit(1).Enabled = True
			txtEdit(1).BackColor = ColorTranslator.FromOle(&HF0FFFF)
			txtEdit(2).Enabled = True
			txtEdit(2).BackColor = ColorTranslator.FromOle(&HF0FFFF)
			lvGpDevices(0).BackColor = ColorTranslator.FromOle(&HF0FFFF)
			lvGpDevices(1).BackColor = ColorTranslator.FromOle(&HF0FFFF)
			lvZeitzonen.BackColor = ColorTranslator.FromOle(&HF0FFFF)
			cmdDevZuo(0).Enabled = True
			cmdDevZuo(1).Enabled = True
			cmdZzoneZuo.Enabled = True
			cmdOk.Enabled = True
			cmdOk.Tag = "ok"
		End If

		Dim i As Short
		For i = 0 To 2
			txtEdit(i).Text = ""
		Next
		_lvGpDevices_0.Clear(False)
		_lvGpDevices_1.Clear(False)
		If Not lvZeitzonen.SelectedItem Is Nothing Then
			lvZeitzonen.SelectedItem.Selected = False
		End If
		ar = Nothing

		If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
			Call StartUnloadTimer()
		End If
	End Sub

	''' <summary>
	''' The unload runs on a later timer tick instead of inside the close event; ulUnload keeps this
	''' from being scheduled twice.
	''' </summary>
	Private Sub StartUnloadTimer()
		UnloadTimer.Interval = 40
		UnloadTimer.Enabled = True
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload	'Unload wird im Tick - Event des Timers nachgeholt.
	End Sub

	Private Sub gruppeF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
		gruppeF_loaded = False
	End Sub

	Private Sub lvGpDevices_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvGpDevices.DoubleClick
		Dim Index As Short = lvGpDevices.GetIndex(eventSender)

		If cmdDevZuo(Index).Enabled Then
			cmdDevZuo_Click(cmdDevZuo(Index), New System.EventArgs())
		End If
	End Sub

	''' <summary>
	''' In both device lists, Insert assigns the selection and Delete removes it, whichever list has
	''' focus; each button's Enabled state decides.
	''' </summary>
	Private Sub _lvGpDevices_0_KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer) Handles _lvGpDevices_0.KeyDownX
		Select Case KeyCode 'KeyCode =AscW.... geht bei diesem Event nicht
			Case System.Windows.Forms.Keys.Insert
				If cmdDevZuo(0).Enabled Then
					cmdDevZuo_Click(cmdDevZuo(0), New System.EventArgs())
				End If
			Case System.Windows.Forms.Keys.Delete 'Entf-Zeichen... geht bei diesem Event nicht
				If cmdDevZuo(1).Enabled Then
					cmdDevZuo_Click(cmdDevZuo(1), New System.EventArgs())
				End If
		End Select
	End Sub

	Private Sub _lvGpDevices_1_KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer) Handles _lvGpDevices_1.KeyDownX
		Select Case KeyCode 'KeyCode =AscW.... geht bei diesem Event nicht
			Case System.Windows.Forms.Keys.Insert
				If cmdDevZuo(0).Enabled Then
					cmdDevZuo_Click(cmdDevZuo(0), New System.EventArgs())
				End If
			Case System.Windows.Forms.Keys.Delete 'Entf-Zeichen... geht bei diesem Event nicht
				If cmdDevZuo(1).Enabled Then
					cmdDevZuo_Click(cmdDevZuo(1), New System.EventArgs())
				End If
		End Select
	End Sub

	Private Sub _lvGpDevices_0_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles _lvGpDevices_0.xStartFind
		Call Find_lv(Me, f1(0), _lvGpDevices_0, FindNext)
		findlvF_loaded = True
	End Sub

	Private Sub _lvGpDevices_1_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles _lvGpDevices_1.xStartFind
		Call Find_lv(Me, f1(1), _lvGpDevices_1, FindNext)
		findlvF_loaded = True
	End Sub

	Private Sub lvZeitzonen_DblClick() Handles lvZeitzonen.DblClick
		If cmdZzoneZuo.Enabled Then
			cmdZzoneZuo_Click(cmdZzoneZuo, New System.EventArgs())
		End If
	End Sub

	Private Sub lvZeitzonen_KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer) Handles lvZeitzonen.KeyDownX
		Select Case KeyCode
			Case System.Windows.Forms.Keys.Insert
				If cmdZzoneZuo.Enabled Then
					cmdZzoneZuo_Click(cmdZzoneZuo, New System.EventArgs())
				End If
		End Select
	End Sub

	Private Sub lvZeitzonen_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvZeitzonen.xStartFind
		Call Find_lv(Me, f2, lvZeitzonen, FindNext)
		findlvF_loaded = True
	End Sub

	Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
		' The timer is stopped first so Unload runs only once.
		UnloadTimer.Enabled = False
		Unload()
	End Sub

	Private Sub txtEdit_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEdit.Enter
		Dim Index As Short = txtEdit.GetIndex(eventSender)

		' The number field is display-only; entering it passes focus on to the description field.
		If Index = 0 Then
			xSetFocus(_txtEdit_1, False)
		End If
	End Sub
End Class
