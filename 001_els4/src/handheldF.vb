Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class handheldF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Find dialog used by Find_lv for lv1 searches; released in Unload through UnloadNewFindLvF.
	''' </summary>
	Private f1 As findlvF
	
	''' <summary>
	''' The # in the where templates is replaced with a number by using1I; xwhere1 is built once in
	''' Shown from xwhere_1 and HandheldNr and prefixes every queue query, and min(LfdNr) makes the
	''' oldest queued command run first.
	''' </summary>
	Private Const xtable_1 As String = "quadalin.HandheldCmd"
	Private Const xfield_1 As String = "min(LfdNr)"
	Private Const xfield_2 As String = "Kommando,DeviceNr,StammNr,Parameter"
	Private Const xwhere_1 As String = "where HandheldNr=#"
	Private Const xwhere_2 As String = "where LfdNr=#"
	Private xwhere1 As String
	
	''' <summary>
	''' kommando is the current queue command; the t* fields describe the transponder of StammNr,
	''' filled by Get_StammData or parsed from a command parameter.
	''' </summary>
	Private kommando As String
	Private tTyp As String
	Private tSNr As String
	Private tName As String
	Private tKarte As String
	''' <summary>
	''' Filled by Get_DeviceData for the current DeviceNr; cleared first, so they are empty after a
	''' failed lookup.
	''' </summary>
	Private dTyp As String
	Private dSNr As String
	Private dName As String
	Private dLeser As String
	
	''' <summary>
	''' Device record of the handheld itself, copied from xdevice(1) in Shown; every progdev call
	''' that targets the handheld uses its IP address and port.
	''' </summary>
	Private hdev As CONSTS.DeviceType
	
	''' <summary>
	''' Set from each queue row and also overwritten inside the loop of Check_DeviceStamm.
	''' </summary>
	Private StammNr As Integer
	Private DeviceNr As Integer
	Private HandheldNr As Integer
	''' <summary>
	''' CancelRequest is set by cmdEsc while processing; DC_Error is reset and set by progdev and
	''' reflects only its most recent call; UpdateDone marks the end of queue processing and changes
	''' what Esc does.
	''' </summary>
	Private CancelRequest As Boolean
	Private DC_Error As Boolean
	Private UpdateDone As Boolean
	
	''' <summary>
	''' Once the log exceeds MAX_TEXTLEN characters, AddToText cuts everything up to the first line
	''' feed at or after position CLR_TEXTLEN.
	''' </summary>
	Private Const MAX_TEXTLEN As Integer = 30000
	Private Const CLR_TEXTLEN As Integer = 6000
	''' <summary>
	''' Values chosen per device type in Add_lv1 and passed as the third argument of
	''' lv1.ListItems.Add.
	''' </summary>
	Private Const HH_ICON_NEW As Integer = 1
	Private Const HH_ICON_KNAUFZYL As Integer = 2
	Private Const HH_ICON_HANDHELD As Integer = 3
	Private Const HH_ICON_LESEREINHEIT As Integer = 4
	Private Const HH_ICON_STG_MFS As Integer = 5
	Private Const HH_ICON_STG_V10 As Integer = 6
	Private Const HH_ICON_STG_OEM As Integer = 7
	Private Const HH_ICON_STG_BUT As Integer = 8
	Private Const HH_ICON_STG_ACM As Integer = 9
	Private Const HH_ICON_ZYL_PRO As Integer = 10
	Private Const HH_ICON_ACM3_DOM_ITT As Integer = 11
	Private Const HH_ICON_BSL_PRO As Integer = 12
	''' <summary>
	''' QBColor palette indexes (0 to 15), turned into colours by AddToText.
	''' </summary>
	Private Const COL_SCHWARZ As Integer = 0
	Private Const COL_D_BLAU As Integer = 1
	Private Const COL_D_GRUEN As Integer = 2
	Private Const COL_TUERKIS As Integer = 3
	Private Const COL_D_ROT As Integer = 4
	Private Const COL_D_VIOLETT As Integer = 5
	Private Const COL_OCKER As Integer = 6
	Private Const COL_BLAU As Integer = 9
	Private Const COL_ROT As Integer = 12
	Private Const COL_VIOLETT As Integer = 13
	Private Const COL_GELB As Integer = 14
	Private Const COL_WEISS As Integer = 15
	
	''' <summary>
	''' Defers Unload out of the current event handler, such as Shown or FormClosing.
	''' </summary>
	Private WithEvents UnloadTimer As New Timer
	
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	
	''' <summary>
	''' Setting ulUnload makes FormClosing let the later Close proceed without restarting the timer.
	''' </summary>
	Private Sub StartUnloadTimer()
		UnloadTimer.Interval = 40
		UnloadTimer.Enabled = True
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
	End Sub
	''' <summary>
	''' When the form is loaded, warns if the run was cancelled or hit a device error, hides the
	''' menu entry and releases the find dialog; ulUnload lets FormClosing pass the final Close.
	''' </summary>
	Public Sub Unload()
		If Not handheldF_loaded Then
		Else
			Dim errmsg As String
			Dim errpara As String
			If CancelRequest Or DC_Error Then
				If CancelRequest Then
					errpara = LG(382)
				Else
					errpara = LG(383)
				End If
				errmsg = errpara & vbNewLine
				errmsg = errmsg & LG(384)
				MsgBox1(errmsg, MsgBoxStyle.Exclamation, "")
			End If
			els4F.mDalbeVio_Handheld.Visible = False
			UnloadNewFindLvF(f1)
			hdev = Nothing
		End If
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	Private FormMousePtr As Integer
	''' <summary>
	''' Maps VB6-style pointer codes to cursors; only 0, 11 and 13 are accepted, and any other value
	''' raises error 5. Shown treats a non-zero value as a run in progress.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal newval As Integer)
			FormMousePtr = newval
			Select Case FormMousePtr
				Case 0 'Standard Pointer
					Me.Cursor = Cursors.Default
				Case 11 'Biene
					Me.Cursor = Cursors.WaitCursor
				Case 13 'Pfeil mit Sanduhr
					Me.Cursor = Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property

	''' <summary>
	''' Appends msg at the end of txt1 in the QBColor selcol. Messages starting with a tab are
	''' indented detail lines written without a timestamp; others get an "  H:mm:ss - " prefix.
	''' DoEvents lets clicks such as Esc run during long loops, which is how CancelRequest gets set.
	''' </summary>
	Private Sub AddToText(ByVal msg As String, ByVal selcol As Integer)
		Dim tmpLen, dpos As Integer
		Dim Text1 As String = ""
		tmpLen = Len(txt1.Text)
		If tmpLen > MAX_TEXTLEN Then
			Text1 = txt1.Text
			' InStr is 1-based and dpos counts the line feed itself, so the cut removes whole
			' lines: with 30500 characters and the first line feed after 6000 at 6040, the first
			' 6040 characters go. With no such line feed, the whole log is cleared.
			dpos = InStr(CLR_TEXTLEN, Text1, vbLf)
			If dpos > 0 Then
				txt1.SelectionStart = 0
				txt1.SelectionLength = dpos
				txt1.SelectedText = ""
			Else
				txt1.Text = ""
			End If
			' Recomputed after trimming so that the insertion point is the new end of the text.
			tmpLen = Len(txt1.Text)
			Text1 = ""
		End If
		If msg <> "" Then
			If Mid(msg, 1, 1) = vbTab Then
				Text1 = msg & vbNewLine
			Else
				Text1 = VB6.Format(Now, "  H:mm:ss") & " - " & msg & vbNewLine
			End If
		End If
		txt1.SelectionStart = tmpLen
		txt1.SelectionColor = System.Drawing.ColorTranslator.FromOle(QBColor(selcol))
		txt1.SelectedText = Text1
		System.Windows.Forms.Application.DoEvents()
	End Sub
	
	''' <summary>
	''' Marks the device at DEVICE1.xdevice(xDeviceIndex) as programmed (ZU) and, if requested, also
	''' in the ZE and FE columns.
	''' </summary>
	Public Sub xAdd_ZU_lv1(ByVal xDeviceIndex As Integer, ByVal IncludeSysProg As Boolean)
		Add_lv1(DEVICE1.xdevice(xDeviceIndex), "ZU")
		If IncludeSysProg Then
			Add_lv1(DEVICE1.xdevice(xDeviceIndex), "ZE")
			Add_lv1(DEVICE1.xdevice(xDeviceIndex), "FE")
		End If
	End Sub
	''' <summary>
	''' Finds or creates one lv1 row per device, keyed by "D-" plus DeviceNr, and puts an "x" in the
	''' column for xOption. Columns are: description, DeviceNr, LeserNr, the Mndt column only in
	''' MANDANTEN_VERSION, then ZU, ZE and FE. xColumn_add shifts ZU from column 3 to 4, ZE from 4
	''' to 5 and FE from 5 to 6. "SZ" only ensures the row exists.
	''' </summary>
	Private Sub Add_lv1(ByRef xdev As CONSTS.DeviceType, ByVal xOption As String)
		Dim errmsg As String
		Dim errpara As String
		Dim errnr As Integer
		Dim errdesc As String
		Dim tmplName As String
		' The handheld itself never gets a row.
		If xdev.DeviceNr = HandheldNr Then Exit Sub
		Dim xColumn_add As Integer
		If MANDANTEN_VERSION Then xColumn_add = 1
		Dim xSortKey As Integer
		Select Case xdev.DeviceTyp.Value
			Case "04", "05"
				xSortKey = HH_ICON_STG_MFS
			Case "11"
				xSortKey = HH_ICON_LESEREINHEIT
			Case "12"
				xSortKey = HH_ICON_STG_ACM
			Case "13"
				xSortKey = HH_ICON_STG_V10
			Case "14"
				xSortKey = HH_ICON_STG_OEM
			Case "15"
				xSortKey = HH_ICON_STG_BUT
			Case "16"
				xSortKey = HH_ICON_STG_BUT
			Case "20", "21", "22"
				xSortKey = HH_ICON_BSL_PRO
			Case "32", "34", "36", "3C", "3E"
				xSortKey = HH_ICON_STG_ACM
			Case "3F"
				xSortKey = HH_ICON_ACM3_DOM_ITT
			Case "40", "41", "42", "49", "4B", "4D", "4F"
				xSortKey = HH_ICON_ZYL_PRO
			Case Else
				xSortKey = HH_ICON_NEW
		End Select
		Dim xtext As String = "D-" & xdev.DeviceNr
		Dim lvitm As System.Windows.Forms.ListViewItem = lv1.FindItemTag(xtext)
		Dim lvRow As Integer
		' Errors from here on are logged in red with the device name, shown in a debug box, and
		' end the call.
		On Error GoTo Add_lv1_ERR
		If lvitm Is Nothing Then
			lvitm = lv1.ListItems.Add(xtext, xdev.DeviceDesc, xSortKey)
			lvitm.Tag = xtext
			lvRow = lvitm.Index
			lv1.xSubItems(lvRow, 1) = CStr(xdev.DeviceNr)
			lv1.xSubItems(lvRow, 2) = xdev.LeserNr
		Else
			lvRow = lvitm.Index
		End If
		If lvitm.Selected Then
			lvitm.Selected = False
		End If
		If MANDANTEN_VERSION Then
			lv1.xSubItems(lvRow, 3) = CStr(xdev.DeviceMndt)
		End If
		Select Case xOption
			Case "ZE"
				If lv1.xSubItems(lvRow, 4 + xColumn_add) <> "x" Then
					lv1.xSubItems(lvRow, 4 + xColumn_add) = "x"
				End If
			Case "FE"
				If lv1.xSubItems(lvRow, 5 + xColumn_add) <> "x" Then
					lv1.xSubItems(lvRow, 5 + xColumn_add) = "x"
				End If
			Case "SZ"
				Exit Sub
			Case "ZU"
				' The journal entry is written only when ZU is first marked for a row, so repeated
				' blocks do not log twice, and never when the form Tag is "done".
				If lv1.xSubItems(lvRow, 3 + xColumn_add) <> "x" Then
					lv1.xSubItems(lvRow, 3 + xColumn_add) = "x"
					If Tag = "done" Then
					Else
						tmplName = lesername20(xdev.DeviceNr, xdev.LeserNr, xdev.DeviceDesc, xdev.DeviceTyp.Value)
						errpara = tmplName & " : " & LG(940)
						Write_Journal("O", TBL_LESER, "", errpara, bediener, xdev.DeviceMndt, True)
					End If
				End If
			Case Else
				MsgBoxDbg("Unknown command """ & kommando & """ in function Add_lv1", MsgBoxStyle.Exclamation, "ELS4 <Internal error>")
	
		End Select
Add_lv1_EXIT:
		Exit Sub
		
Add_lv1_ERR:
		errnr = Err.Number
		errpara = Err.Description
		tmplName = lesername20(xdev.DeviceNr, xdev.LeserNr, xdev.DeviceDesc, xdev.DeviceTyp.Value)
		errdesc = using1I(LG(772), errnr)
		errmsg = Format2(errpara, "handheldF.Add_lv1")
		AddToText(vbTab & tmplName & " - " & errdesc & " - " & errmsg, COL_D_ROT)
		errpara = tmplName & vbNewLine & errdesc & vbNewLine & errmsg
		MsgBoxDbg(errpara, MsgBoxStyle.Exclamation, "")
		Resume Add_lv1_EXIT
	End Sub
	
	''' <summary>
	''' Get_ZuodevDevicesOrAreas fills DEVICE1.xdevice(1..zindex) for hdev and DeviceNr; when it
	''' reports areaDev, no rows are added, otherwise each listed device is marked with xOption.
	''' </summary>
	Private Sub Insert_lv1(ByVal DeviceNr As Integer, ByVal xOption As String)
		Dim areaDev As Boolean
		Dim zindex, i As Integer
		Get_ZuodevDevicesOrAreas(False, hdev, DeviceNr, zindex, areaDev)
		If areaDev Then
			Exit Sub
		End If
		For i = 1 To zindex
			Add_lv1(DEVICE1.xdevice(i), xOption)
		Next 
	End Sub
	''' <summary>
	''' Sends blocks 1..xblock of cmd to xdev through Send_DalbeVio and marks xdev as ZU in lv1
	''' after each successful block. It stops on a failed send (DC_Error set), after the last block,
	''' or on cancel. Cancel is checked only after a send, so block 1 always goes out when xblock is
	''' at least 1. An xblock of 0 returns at once with DC_Error false. The second progress bar
	''' pb1(1) is created only for more than one block: with xblock 3 it runs 0 to 3 and is unloaded
	''' afterwards.
	''' </summary>
	Private Sub progdev(ByRef xdev As CONSTS.DeviceType, ByVal xblock As Integer, ByVal cmd As String)
		Dim i As Integer
		Dim Reply As String = ""
		Dim UseProgres As Boolean
		DC_Error = False
		If xblock = 0 Then Exit Sub
		If xblock > 1 Then
			pb1.Load(CType(1, Short))
			pb1(CType(1, Short)).Maximum = xblock
			pb1(CType(1, Short)).Value = 0
			pb1(CType(1, Short)).Visible = True
			pb1(CType(0, Short)).Visible = False
			System.Windows.Forms.Application.DoEvents()
			UseProgres = True
		End If
		Do 
			i = i + 1
			If Not Send_DalbeVio(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, cmd, i, 0, True, Reply) Then
				DC_Error = True
				Exit Do
			End If
			Add_lv1(xdev, "ZU")
			If UseProgres Then
				pb1(CType(1, Short)).Value = pb1(CType(1, Short)).Value + 1
				System.Windows.Forms.Application.DoEvents()
			End If
			If i >= xblock Then
				Exit Do
			End If
			If CancelRequest Then
				Exit Do
			End If
		Loop 
		If UseProgres Then
			pb1(CType(0, Short)).Visible = True
			pb1.Unload(CType(1, Short))
			System.Windows.Forms.Application.DoEvents()
		End If
	End Sub
	''' <summary>
	''' Set when the current key's Stamm row is missing or it lost all rights on the handheld's
	''' devices; Execute_HandheldCmd then deletes every queued row of that StammNr.
	''' </summary>
	Dim KeyDeleted As Boolean
	''' <summary>
	''' Counts Device_Rechte rows for StammNr on any device assigned to this handheld (subquery on
	''' Device_Zuordnung); true only with no error and a count above 0. The local constants hide the
	''' class-level ones.
	''' </summary>
	Private Function IsHandheldKey() As Boolean
		Dim IsErr As Boolean
		Dim cnt As Integer
		Const xtable_1 As String = "quadalin.Device_Rechte"
		Const xfield_1 As String = "count(StammNr)"
		Dim xwhere_1 As String = "select DeviceNr from quadalin.Device_Zuordnung where HandheldNr=" & HandheldNr
		Dim xwhere_2 As String = "where DeviceNr in (" & xwhere_1 & ")"
		xwhere_2 = xwhere_2 & " and StammNr=" & StammNr
		cnt = Get_Result(xtable_1, xfield_1, xwhere_2, IsErr)
		IsHandheldKey = Not IsErr And cnt > 0
	End Function
	
	''' <summary>
	''' After a device leaves this handheld, goes through every Stamm with rights on DeviceNr (up to
	''' MAX_PERSON) and removes from the handheld each one that now has no rights on any of its
	''' devices. The loop stops on a device error or cancel.
	''' </summary>
	Private Sub Check_DeviceStamm()
		Dim i, cnt, rows As Integer
		Dim IsError As Boolean
		Dim more_rows As Boolean
		Dim xdata(,) As String
		Const xtable_1 As String = "quadalin.Device_Rechte"
		Const xfield_1 As String = "StammNr"
		Dim xwhere_1 As String = "where DeviceNr=" & DeviceNr
		Dim xorder_1 As String = ""
		cnt = Get_Count(xtable_1, xwhere_1, MAX_PERSON, IsError)
		If IsError Then
			Exit Sub
		End If
		Dim xfields As Integer = 1
		ReDim xdata(cnt, xfields)
		If ReadXRowsXFields(xtable_1, xfield_1, xwhere_1, xorder_1, xfields, cnt, xdata, 100, rows, more_rows, 0, 0) = False Then
			xdata = Nothing
			Exit Sub
		End If
		If rows = 0 Then
			xdata = Nothing
			Exit Sub
		End If
		For i = 1 To rows
			' Overwrites the class-level StammNr, which IsHandheldKey, Get_StammData and
			' Delete_StammInHandheld then read.
			StammNr = valI(xdata(i, 1))
			' Get_StammData loads tTyp and tSNr, which Delete_StammInHandheld("") sends.
			If Not IsHandheldKey() AndAlso Get_StammData() Then
				AddToText(vbTab & using1S(LG(352), tName), COL_D_ROT)
				Delete_StammInHandheld("")
				If DC_Error Or CancelRequest Then
					Exit For
				End If
			End If
		Next 
		xdata = Nothing
	End Sub
	
	''' <summary>
	''' Looks up StammNr by transponder type and serial, doubling quotes for the SQL literal; true
	''' only when a positive StammNr is found without error.
	''' </summary>
	Private Function Get_TransponderData() As Boolean
		Dim IsError As Boolean
		Const xtable_1 As String = "quadalin.Stamms"
		Const xfield_1 As String = "StammNr"
		Dim xwhere_1 As String = "where TransponderTyp='" & Replace(tTyp, "'", "''") & "' and TransponderSNr='" & Replace(tSNr, "'", "''") & "'"
		StammNr = Get_Result(xtable_1, xfield_1, xwhere_1, IsError)
		Get_TransponderData = Not IsError And StammNr > 0
	End Function
	
	''' <summary>
	''' Clears the t* fields first, then reads the single Stamms row of StammNr; tName combines
	''' number, card and name through KartenName20. Returns true only when a row was read.
	''' </summary>
	Private Function Get_StammData() As Boolean
		tTyp = ""
		tSNr = ""
		tName = ""
		tKarte = ""
		Dim xvalue As Boolean
		Const xfields As Integer = 5
		Const xrows As Integer = 1
		Dim more_rows As Boolean
		Dim rows As Integer
		Dim xdata(xrows, xfields) As String
		Const xtable_1 As String = "quadalin.Stamms"
		Const xfield_1 As String = "Transpondertyp,TransponderSNr,Name,Vorname,KartenNr"
		Dim xwhere_1 As String = "where StammNr=" & StammNr
		Dim xorder_1 As String = ""
		If ReadXRowsXFields(xtable_1, xfield_1, xwhere_1, xorder_1, xfields, xrows, xdata, 100, rows, more_rows, 0, 0) = False Then
			xdata = Nothing
		Else
			If rows > 0 Then
				tTyp = xdata(1, 1)
				tSNr = xdata(1, 2)
				tKarte = xdata(1, 5)
				tName = KartenName20(StammNr, tKarte, NameVorname(xdata(1, 3), xdata(1, 4)))
				xvalue = True
			End If
			xdata = Nothing
		End If
		Get_StammData = xvalue
	End Function
	''' <summary>
	''' Same pattern for DeviceNr in quadalin.Devices: dName is built by lesername20 from number,
	''' LeserNr, Beschreibung and type.
	''' </summary>
	Private Function Get_DeviceData() As Boolean
		dTyp = ""
		dSNr = ""
		dName = ""
		dLeser = ""
		Dim xvalue As Boolean
		Const xfields As Integer = 4
		Const xrows As Integer = 1
		Dim more_rows As Boolean
		Dim rows As Integer
		Dim xdata(xrows, xfields) As String
		Const xtable_1 As String = "quadalin.Devices"
		Const xfield_1 As String = "DeviceTyp,DeviceSerienNr,LeserNr,Beschreibung"
		Dim xwhere_1 As String = "where DeviceNr=" & DeviceNr
		Dim xorder_1 As String = ""
		If ReadXRowsXFields(xtable_1, xfield_1, xwhere_1, xorder_1, xfields, xrows, xdata, 100, rows, more_rows, 0, 0) = False Then
			xdata = Nothing
		Else
			If rows > 0 Then
				dTyp = xdata(1, 1)
				dSNr = xdata(1, 2)
				dLeser = xdata(1, 3)
				dName = lesername20(DeviceNr, dLeser, xdata(1, 4), xdata(1, 1))
				xvalue = True
			End If
			xdata = Nothing
		End If
		Get_DeviceData = xvalue
	End Function
	
	''' <summary>
	''' Sends a single "D" block to the handheld only when Prepare_Sommerzeit succeeds.
	''' </summary>
	Private Sub Prog_Sommerzeit()
		AddToText(LG(353), COL_D_BLAU)
		If Prepare_Sommerzeit() Then
			progdev(hdev, 1, "D")
		End If
	End Sub
	''' <summary>
	''' Sends cnt "L" blocks and then marks the devices returned for DeviceNr 0 in the ZE column.
	''' </summary>
	Private Sub Prog_Zeitzonen()
		Dim cnt As Integer
		AddToText(LG(354), COL_D_BLAU)
		If Prepare_Zeitzonen(True, cnt) Then
			progdev(hdev, cnt, "L")
			Insert_lv1(0, "ZE")
		End If
	End Sub
	''' <summary>
	''' Prepares the holiday calendar of the handheld (hdev.FTagKalenderNr), sends one "K" block and
	''' marks the FE column.
	''' </summary>
	Private Sub Prog_Feiertage()
		Dim cnt As Integer
		AddToText(LG(355), COL_D_BLAU)
		If Prepare_Feiertage(hdev.FTagKalenderNr, cnt) Then
			progdev(hdev, 1, "K")
			Insert_lv1(0, "FE")
		End If
	End Sub
	
	''' <summary>
	''' If the device row is missing, only logs it as not found. If the assignment read for DeviceNr
	''' reports a number other than HandheldNr, deletes the device from the handheld and then purges
	''' keys through Check_DeviceStamm. Otherwise sends the device description in BlockCount "S1"
	''' blocks.
	''' </summary>
	Private Sub Prog_DeviceDesc()
		Dim IsError As Boolean
		Dim msg As String
		Dim BlockCount As Integer
		Dim xZuoDevice As CONSTS.ZuoDeviceType = Nothing
		xZuoDevice.Initialize()
		
		If Not Get_DeviceData() Then
			msg = LG(169) & ": " & DeviceNr
			AddToText(using1S(LG(356), msg), COL_D_BLAU)
			AddToText(vbTab & using1S(LG(357), msg), COL_ROT)
		Else
			Get_Device_Zuordnung(DeviceNr, xZuoDevice, IsError)
			If IsError Then
				Exit Sub
			End If
			If xZuoDevice.DeviceNr <> HandheldNr Then
				AddToText(using1S(LG(358), dName), COL_D_ROT)
				' Passing "" makes Delete_DeviceInHandheld use the dTyp and dSNr just loaded by
				' Get_DeviceData.
				Delete_DeviceInHandheld("")
				If DC_Error Or CancelRequest Then
					Exit Sub
				End If
				Check_DeviceStamm()
			Else
				AddToText(using1S(LG(356), dName), COL_D_BLAU)
				If Prepare_DeviceDesc(CStr(DeviceNr), False, False, False, BlockCount) Then
					progdev(hdev, BlockCount, "S1")
				End If
			End If
		End If
	End Sub
	
	''' <summary>
	''' A missing Stamm row or lost rights set KeyDeleted so that all queued rows of the key are
	''' dropped; otherwise the key description goes to the handheld as "S2" blocks.
	''' </summary>
	Private Sub Prog_KeyDesc()
		Dim msg As String
		Dim BlockCount As Integer
		If Not Get_StammData() Then
			msg = LG(359) & ": " & StammNr
			AddToText(using1S(LG(360), msg), COL_D_BLAU)
			AddToText(vbTab & using1S(LG(357), msg), COL_ROT)
			KeyDeleted = True
		ElseIf Not IsHandheldKey() Then
			AddToText(using1S(LG(352), tName), COL_D_ROT)
			Delete_StammInHandheld("")
			KeyDeleted = True
		Else
			AddToText(using1S(LG(360), tName), COL_D_BLAU)
			If Prepare_TrspndrDesc(HandheldNr, "", "", StammNr, False, BlockCount) Then
				progdev(hdev, BlockCount, "S2")
			End If
		End If
	End Sub
	
	''' <summary>
	''' A 10-character cmdpara is split into type and serial, e.g. "12ABCDEF01" gives dTyp "12" and
	''' dSNr "ABCDEF01"; any other length keeps the values from the last Get_DeviceData. Sends "01"
	''' plus type plus serial as one "C8" block at EPROM address 6/65535.
	''' </summary>
	Private Sub Delete_DeviceInHandheld(ByVal cmdpara As String)
		If Len(cmdpara) = 10 Then
			dTyp = Mid(cmdpara, 1, 2)
			dSNr = Mid(cmdpara, 3)
			AddToText(using2S(LG(361), dTyp, dSNr), COL_D_ROT)
		End If
		dalbevio.Set_EpromAddr(6%, 65535)
		dalbevio.Set_EpromHexBuf("01" & dTyp & dSNr)
		progdev(hdev, 1, "C8")
	End Sub
	
	''' <summary>
	''' A cmdpara of 10 or more characters gives type (2), serial (8) and card number (rest):
	''' "12ABCDEF01K7" gives "12", "ABCDEF01" and "K7". Otherwise the t* fields must already hold
	''' the key, and its handheld record is removed from the database first. Then sends "02" plus
	''' type plus serial as a "C8" block.
	''' </summary>
	Private Sub Delete_StammInHandheld(ByVal cmdpara As String)
		Dim tmpDesc As String
		Dim errpara As String
		Dim errnr As Integer
		Dim errdesc As String
		Dim errmsg As String
		Dim IsError As Boolean
		If Len(cmdpara) >= 10 Then
			tTyp = Mid(cmdpara, 1, 2)
			tSNr = Mid(cmdpara, 3, 8)
			tKarte = Mid(cmdpara, 11)
			tmpDesc = tTyp & "." & tSNr
			If tKarte <> "" Then
				errpara = karte & ": " & tKarte
				AddToText(using2S(LG(362), errpara, tmpDesc), COL_VIOLETT)
			Else
				AddToText(using1S(LG(363), tmpDesc), COL_VIOLETT)
			End If
		Else
			' A database failure ends the call before anything is sent to the device.
			If StammNr > 0 Then
				Delete_HandheldStamm(HandheldNr, StammNr, False, IsError)
				If IsError Then
					Exit Sub
				End If
			End If
		End If
		' Errors while sending are logged in red with the transponder and shown in a debug box.
		On Error GoTo Delete_StammInHandheld_ERR
		dalbevio.Set_EpromAddr(6%, -1)
		dalbevio.Set_EpromHexBuf("02" & tTyp & tSNr)
		progdev(hdev, 1, "C8")
		' Marks the devices of DeviceNr in lv1 only for a non-zero DeviceNr.
		If DeviceNr > 0 Then
			Insert_lv1(DeviceNr, "ZU")
		End If
	Delete_StammInHandheld_EXIT: 
		Exit Sub
		
	Delete_StammInHandheld_ERR: 
		errnr = Err.Number
		errpara = Err.Description
		tmpDesc = using2S("Transponder: '#.#'", tTyp, tSNr)
		errdesc = using1I(LG(772), errnr)
		errmsg = Format2(errpara, "handheldF.Delete_StammInHandheld")
		AddToText(vbTab & tmpDesc & " - " & errdesc & " - " & errmsg, COL_D_ROT)
		errpara = tmpDesc & vbNewLine & errdesc & vbNewLine & errmsg
		MsgBoxDbg(errpara, MsgBoxStyle.Exclamation, "")
		Resume Delete_StammInHandheld_EXIT
	End Sub
	
	''' <summary>
	''' Only logs that a key was removed on DeviceNr and marks the devices in lv1; nothing is sent.
	''' If the device row is missing, its number is used as the label.
	''' </summary>
	Private Sub DeviceInfo_StammDeleted(ByVal cmdpara As String)
		If Not Get_DeviceData() Then
			dName = LG(169) & ": " & DeviceNr
		End If
		tTyp = Mid(cmdpara, 1, 2)
		tSNr = Mid(cmdpara, 3, 8)
		tKarte = Mid(cmdpara, 11)
		Dim msg As String
		Dim tmpDesc As String = tTyp & "." & tSNr
		If tKarte <> "" Then
			msg = karte & ": " & tKarte
			AddToText(dName & " - " & using2S(LG(364), msg, tmpDesc), COL_VIOLETT)
		Else
			AddToText(dName & " - " & using1S(LG(365), tmpDesc), COL_VIOLETT)
		End If
		Insert_lv1(DeviceNr, "ZU")
	End Sub
	
	''' <summary>
	''' Programs one key into the devices returned by Get_ZuodevDevicesOrAreas for hdev and
	''' DeviceNr, where DeviceNr 0 selects the message for the whole handheld. It exits early when
	''' the Stamm row is missing, when the key has no rights left (deleting it from the handheld) or
	''' when no device is returned. For each device it prepares the buffers and then sends either an
	''' "F" block or a "G" block carrying the single key, stopping on a preparation failure, device
	''' error or cancel.
	''' </summary>
	Private Sub Prog_Key()
		Dim IsError As Boolean
		Dim stmm As String
		Dim tmpDesc As String
		Dim RightStatus As Boolean
		stmm = LG(359) & ": " & StammNr
		tmpDesc = using1S(LG(366), stmm)
		If Not Get_StammData() Then
			AddToText(tmpDesc, COL_D_BLAU)
			AddToText(vbTab & using1S(LG(357), stmm), COL_ROT)
			KeyDeleted = True
			Exit Sub
		End If
		If DeviceNr = 0 Then
			tmpDesc = using1S(LG(367), tName)
		Else
			Dim dev As String = LG(169) & ": " & DeviceNr
			' On failure dName stays empty, so the heading built below contains an empty device
			' name.
			If Not Get_DeviceData() Then
				AddToText(tmpDesc, COL_D_BLAU)
				AddToText(vbTab & using1S(LG(357), dev), COL_ROT)
			End If
			tmpDesc = using2S(LG(368), tName, dName)
		End If
		If Not IsHandheldKey() Then
			AddToText(tmpDesc, COL_D_BLAU)
			AddToText(vbTab & using1S(LG(352), tName), COL_D_ROT)
			Delete_StammInHandheld("")
			KeyDeleted = True
			Exit Sub
		End If
		Dim zindex As Integer
		Get_ZuodevDevicesOrAreas(False, hdev, DeviceNr, zindex, IsError)
		If IsError Then
			Exit Sub
		End If
		If zindex = 0 Then
			AddToText(tmpDesc, COL_D_BLAU)
			If DeviceNr = 0 Then
				AddToText(vbTab & LG(369), COL_ROT)
			Else
				AddToText(vbTab & using1S(LG(370), dName), COL_ROT)
			End If
			Exit Sub
		End If
		AddToText(tmpDesc, COL_D_BLAU)
		' The handheld type and serial are parsed as hex for dalbevio; one key (KeyCount 1) is
		' sent to zindex devices.
		dalbevio.Set_HandheldDevice(valHexStrB(hdev.DeviceTyp.Value), valHexStrI(hdev.DeviceSNr.Value))
		dalbevio.DeviceCount = zindex
		dalbevio.KeyCount = 1%
		Dim i As Integer
		For i = 1 To zindex
			Dim j As Integer
			If Not Prepare_DeviceTransponder(False, i, xdevice(i).DeviceNr, StammNr, j) Then
				Exit Sub
			End If
			dalbevio.KeyDevice = i
			If xdevice(i).LeserNr = "" Then
				stmm = LG(169) & ": " & xdevice(i).DeviceNr
			Else
				stmm = leser & ": " & xdevice(i).LeserNr
			End If
			Dim errpara As String = Format2(stmm, xdevice(i).DeviceDesc)
			' A non-zero DeviceKeyCount from Prepare_DeviceTransponder sends an "F" block; with
			' zero, a "G" block with the one key is sent, after a rights check through
			' Get_Device_Rechte when DeviceNr is 0, and unconditionally for a specific DeviceNr.
			If dalbevio.DeviceKeyCount <> 0 Then
				AddToText(vbTab & LG(371) & " - " & errpara, COL_TUERKIS)
				progdev(xdevice(i), 1, "F")
			Else
				If DeviceNr = 0 Then
					RightStatus = Get_Device_Rechte(StammNr, xdevice(i).DeviceNr, 0)
				Else
					RightStatus = True
				End If
				If RightStatus Then
					AddToText(vbTab & LG(372) & " - " & errpara, COL_VIOLETT)
					dalbevio.Set_DevKeyCntBuf(i, 1%)
					dalbevio.Set_KeyBuf(i, 1%, valHexStrB(tTyp), valHexStrI(tSNr), 0)
					progdev(xdevice(i), 1, "G")
				End If
			End If
			If DC_Error Or CancelRequest Then
				Exit For
			End If
		Next i
	End Sub
	
	''' <summary>
	''' Runs the oldest queued command of this handheld and deletes the rows it settles. It returns
	''' false when the queue is empty, on a read error, on a device error or cancel, or when the
	''' delete fails, which ends the loop in Shown. Refresh_pb1 tells the caller to recount the
	''' remaining rows rather than step the bar by one.
	''' </summary>
	Private Function Execute_HandheldCmd(ByRef Refresh_pb1 As Boolean) As Boolean
		Dim except As Boolean
		Dim KeyDeletecmd As Boolean
		Dim ParaNrsCmd As Boolean
		Dim ParaNr1Cmd As Boolean
		Dim ParaNr2Cmd As Boolean
		Dim IsError As Boolean
		Dim ParaNrCmd As Boolean
		Dim LfdNr As Integer
		Dim NO_DEL_msg As String
		Dim rows As Integer
		Dim xdata(,) As String
		Const xfields As Integer = 4
		Const order As String = ""
		Dim xwhere As String
		
		LfdNr = Get_Result(xtable_1, xfield_1, xwhere1, IsError)
		If IsError Or LfdNr = 0 Then
			' tabelle ist leer.
			Exit Function
		End If
		
		ReDim xdata(1, xfields)
		Dim more_rows As Boolean
		Dim xwhere_hhCmd As String = using1I(xwhere_2, LfdNr)
		If ReadXRowsXFields(xtable_1, xfield_2, xwhere_hhCmd, order, xfields, 1, xdata, 100, rows, more_rows, 0, 0) = False Then
			xdata = Nothing
			Exit Function
		End If
		
		' Field order follows xfield_2: Kommando, DeviceNr, StammNr, Parameter.
		kommando = xdata(1, 1)
		DeviceNr = valI(xdata(1, 2))
		StammNr = valI(xdata(1, 3))
		
		Dim tmppara As String = xdata(1, 4)
		KeyDeleted = False
		' Each case sets the flag that picks the deletion scope below; DI and YY set none, so only
		' their own row is deleted.
		Select Case kommando
			Case "DD"
				Delete_DeviceInHandheld(tmppara)
				KeyDeletecmd = True
			Case "DI"
				DeviceInfo_StammDeleted(tmppara)
			Case "DN"
				Prog_DeviceDesc()
				ParaNrCmd = True
			Case "DS"
				Delete_StammInHandheld(tmppara)
				KeyDeletecmd = True
			Case "FE"
				Prog_Feiertage()
				ParaNrsCmd = True
			Case "SN"
				Prog_KeyDesc()
				ParaNr1Cmd = True
			Case "SZ"
				Insert_lv1(0, "SZ")
				ParaNrsCmd = True
			Case "YY"
				Prog_Sommerzeit()
			Case "ZE"
				Prog_Zeitzonen()
				ParaNrsCmd = True
			Case "ZU"
				If DeviceNr = 0 Then
					Prog_Key()
					ParaNr1Cmd = True
				Else
					Prog_Key()
					ParaNr2Cmd = True
				End If
			Case Else
				MsgBoxDbg("Unknown command """ & kommando & """ in function Execute_HandhelCmd", MsgBoxStyle.Exclamation, "ELS4 <Internal error>")
				ParaNrsCmd = True
		End Select
		' On a device error or cancel nothing is deleted, so the same row runs again next time.
		If DC_Error Or CancelRequest Then
			Exit Function
		End If
		Refresh_pb1 = True 'ok.
		Dim sqlKommando As String = Replace(kommando, "'", "''")
		' KeyDeleted wins over every other flag. With HandheldNr 5 and StammNr 42 the condition
		' becomes "where HandheldNr=5 and StammNr=42", dropping all queued commands of that key.
		' The other flags narrow by Kommando plus DeviceNr, StammNr or Parameter.
		If KeyDeleted Then
			xwhere = xwhere1 & " and StammNr=" & StammNr
		ElseIf ParaNrsCmd Then
			xwhere = xwhere1 & " and Kommando='" & sqlKommando & "'"
		ElseIf ParaNrCmd Then
			xwhere = xwhere1 & " and Kommando='" & sqlKommando & "' and DeviceNr=" & DeviceNr
		ElseIf ParaNr1Cmd Then
			xwhere = xwhere1 & " and Kommando='" & sqlKommando & "' and StammNr=" & StammNr
		ElseIf KeyDeletecmd Then
			xwhere = xwhere1 & " and Kommando='" & sqlKommando & "' and Parameter='" & Replace(tmppara, "'", "''") & "'"
		ElseIf ParaNr2Cmd Then
			xwhere = xwhere1 & " and Kommando='" & sqlKommando & "' and DeviceNr=" & DeviceNr & " and StammNr=" & StammNr
		Else
			' Only the executed row is deleted, and Refresh_pb1 stays false so the bar advances by
			' one step.
			xwhere = xwhere_hhCmd
			Refresh_pb1 = False 'nothing to do.
		End If
		Dim sql_stmt As String = using2S("delete from # #", xtable_1, xwhere)
		' A failed delete is rolled back and stops processing; a "row not found" exception is
		' rolled back and reported, but the function still returns true and the loop continues.
		If Not SQL_ExecDeleteStatement(TBL_HANDHELD_CMD, "", "", sql_stmt, 100100, except, "", -1, True) Then
			' Fehler.
			Rollback()
			Exit Function
		End If
		
		If except Then
			' interner Fehler.
			Rollback()
			NO_DEL_msg = "Internal error (Row not found)" & vbNewLine & sql_stmt
			MsgBoxDbg(NO_DEL_msg, MsgBoxStyle.Exclamation, "")
		End If
		
		Execute_HandheldCmd = True
	End Function
	
	''' <summary>
	''' While processing, Esc requests a cancel that the running loop sees after its next DoEvents,
	''' and shows the wait cursor. After a cancelled or failed run it schedules Unload. After a good
	''' run, the first press replaces the log with the device list and shows the print button, and a
	''' second press closes with Cancel. DialogResult None keeps the form open in every other path.
	''' </summary>
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		If UpdateDone Then
			If CancelRequest Or DC_Error Then
				Me.DialogResult = Windows.Forms.DialogResult.None
				StartUnloadTimer()
				Exit Sub
			ElseIf lv1.Visible Then
				els4F.mDalbeVio_Handheld.Visible = True
				UnloadMode = CONSTS.UnloadModeEnum.ulCancel
				Me.DialogResult = Windows.Forms.DialogResult.Cancel
				Exit Sub
			Else
				lv1.Left = txt1.Left
				lv1.Top = txt1.Top
				lv1.Width = txt1.Width
				lv1.Height = txt1.Height
				lv1.Visible = True
				txt1.TabStop = False
				lv1.BringToFront()
				cmdPrint.Text = LG(373)
				cmdPrint.Width = Me._pb1_0.Width + 12
				cmdPrint.Visible = True
				cmdPrint.BringToFront()
				cmdPrint.Focus()
			End If
		Else
			If Not CancelRequest Then
				AddToText(LG(374), COL_ROT)
				DC_CancelRequest = True
				CancelRequest = True
				MousePointer = 11
			End If
		End If
		Me.DialogResult = Windows.Forms.DialogResult.None
	End Sub
	
	Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
		' The temporary print file name is prefixed with the session id.
		Dim xfile As String = TS_SESSION_ID & "handheld.$$$"
		els4F.mDalbeVio_Handheld.Visible = True
		Dim tmptitle As String = Format2(Text, LG(376))
		Print_ListView_lv(Me, lv1, LG(375), tmptitle, xfile, False)
    End Sub
    ''' <summary>
    ''' Shift holds the modifier bits (Shift 1, Control 2, Alt 4): Ctrl+F1 has KeyData &amp;H20070,
    ''' which gives 2, so help opens only for F1 pressed alone.
    ''' </summary>
    Private Sub handheldF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If (Shift And 7) > 0 Then Exit Sub
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(6110)
        End Select
    End Sub
    Private Sub handheldF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        ' Guards against a second run when the form is shown again or a run is in progress.
        If UpdateDone Or MousePointer <> 0 Then
            UnloadMode = CONSTS.UnloadModeEnum.ulUser
            Exit Sub
        End If
        ' A Tag of "done" skips processing and acts as Esc after a finished run, which shows the
        ' device list.
        If Me.Tag = "done" Then
            UpdateDone = True
            UnloadMode = CONSTS.UnloadModeEnum.ulUser
            cmdEsc_Click(cmdEsc, New System.EventArgs)
            Exit Sub
        End If
        MousePointer = 13
        Me.Refresh()
        ' Tag carries the handheld number.
        HandheldNr = valI(Me.Tag)
        xwhere1 = using1I(xwhere_1, HandheldNr)
        Dim IsError As Boolean
        Dim HasDevices As Integer = 1
        Dim xKey, ssatz As Boolean
        ' Loads the devices for Tag into xdevice; HasDevices 0 means no device was found, and
        ' xdevice(1) is then taken as the handheld.
        Get_TaggedDevices(Me.Tag, HasDevices, xKey, ssatz, IsError, False)
        If IsError Then
            StartUnloadTimer()
            Exit Sub
        End If
        Dim errpara As String
        If HasDevices = 0 Then
            errpara = LG(169) & ": " & HandheldNr
            MsgBoxDbg(using1S(LG(377), errpara), MsgBoxStyle.Exclamation, "")
            StartUnloadTimer()
            Exit Sub
        End If
        hdev = Nothing
        hdev.Initialize()
        hdev = xdevice(1)
        lv1.Clear(False)
        ' The bar maximum is the queue size at the start; after a recount the value is maximum
        ' minus remaining, clamped at 0. With 20 at start and 5 left the bar shows 15; if the
        ' queue grew to 25 it shows 0.
        pb1(0%).Maximum = Get_HandheldCmdCount(HandheldNr, IsError)
        If IsError Then
            StartUnloadTimer()
            Exit Sub
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
        Dim Refresh_pb1 As Boolean
        Do
            If Execute_HandheldCmd(Refresh_pb1) = False Then
                Exit Do
            End If
            If Refresh_pb1 Then
                Dim cnt As Integer = Get_HandheldCmdCount(HandheldNr, IsError)
                pb1(0%).Value = MaxI(pb1(0%).Maximum - cnt, 0)
            ElseIf pb1(0%).Value < pb1(0%).Maximum Then
                pb1(0%).Value = pb1(0%).Value + 1
            End If
            System.Windows.Forms.Application.DoEvents()
            If CancelRequest Then
                Exit Do
            End If
        Loop
        ' Only a run without cancel or device error sends the online "YY" command and clears the
        ' programming flag of the handheld's assigned devices, so after a failure they stay
        ' flagged.
        If CancelRequest Or DC_Error Then
        Else
            Send_OnlineCmd("YY", 0, 0, CStr(HandheldNr), True, 0, False)
            Dim xwhere As String = using2S("select DeviceNr from # where HandheldNr=#", "quadalin.Device_Zuordnung", CStr(HandheldNr))
            Clear_ProgFlag(xwhere, True)
            AddToText(LG(378), 0)
        End If
        ' Reached after every run of the loop; from here Esc and closing stop cancelling and start
        ' closing the form.
        UpdateDone = True
        MousePointer = 0
        cmdEsc.Text = LG(379)
    End Sub
	
	''' <summary>
	''' Calls the Load handler directly; the handheldF_loaded guard keeps it from running twice when
	''' the real Load event follows.
	''' </summary>
	Public Sub LoadForm()
		handheldF_Load(Me, New System.EventArgs)
	End Sub
	
    ''' <summary>
    ''' Column order must match the indexes used by Add_lv1. The Mndt column exists only in
    ''' MANDANTEN_VERSION, and the reader column is at least 80 pixels or 7 per character of
    ''' LeserNrLen (15 gives 105).
    ''' </summary>
    Private Sub handheldF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        If handheldF_loaded Then Exit Sub
        handheldF_loaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        Me.CenterToParent()
        If Me.Left < 50 Or Me.Top < 50 Then CenterForm(Me, Nothing)
        cmdEsc.Text = LG(10)
        With lv1
            .ColumnHeaders.Add(LG(255), 134)
            .ColumnHeaders.Add(LG(169), 50, System.Windows.Forms.HorizontalAlignment.Center)
            .ColumnHeaders.Add(leser, MaxI(80, (LeserNrLen * 7)), System.Windows.Forms.HorizontalAlignment.Center)
            If MANDANTEN_VERSION Then
                .ColumnHeaders.Add(LG(291), 40, System.Windows.Forms.HorizontalAlignment.Center)
            End If
            .ColumnHeaders.Add(LG(380), 71, System.Windows.Forms.HorizontalAlignment.Center)
            .ColumnHeaders.Add(LG(334), 71, System.Windows.Forms.HorizontalAlignment.Center)
            .ColumnHeaders.Add(LG(335), 71, System.Windows.Forms.HorizontalAlignment.Center)
            .FitColumnWidth0(0, 134)
            .Sorting = Windows.Forms.SortOrder.Ascending
            .SortKey = 0 'Column
        End With
        lv1.SmallIcons = imgTreeIcons
        CancelRequest = False
        DC_Error = False
        UpdateDone = False
    End Sub
    ''' <summary>
    ''' A user close during processing is turned into a cancel request and the close is refused.
    ''' After processing, a user close switches to ulUnload through the unload timer and proceeds.
    ''' Closes in any other mode pass through.
    ''' </summary>
    Private Sub handheldF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            If UpdateDone = False Then
                cmdEsc_Click(cmdEsc, New System.EventArgs)
                eventArgs.Cancel = True
                Exit Sub
            End If
        End If
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            StartUnloadTimer()
        End If
    End Sub
    ''' <summary>
    ''' Clears the loaded flag so that the next instance initialises again.
    ''' </summary>
    Private Sub handheldF_Disposed(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        handheldF_loaded = False
    End Sub
    Private Sub lv1_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lv1.xStartFind
        ' Forwards lv1 search requests to Find_lv with the shared dialog f1 and reports the dialog
        ' as loaded.
        Call Find_lv(Me, f1, lv1, FindNext)
        findlvF_loaded = True
    End Sub
	
	Private Sub UnloadTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UnloadTimer.Tick
		' Disabling the timer first makes each started timer trigger Unload only once.
		UnloadTimer.Enabled = False
		Unload()
	End Sub
End Class
