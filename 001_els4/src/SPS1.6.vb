' Reads, checks and stores device I/O and SPS assignment settings, using the device type code to
' choose the tables and fields. Device type "12" uses the MFS tables, "15" the OEM tables, and the
' ACM codes listed in each function the ACM tables; any other type beeps and returns False. The
' Get_*_deviceF functions fill txtEdit fields on deviceF from hex-pair strings and copy each Text
' into Tag. The Check_* functions then compare Text with Tag, so the matching Get must run first.
' Config_PTG_IO sends a stored DX_C1 value to a type "18" device through the shared
' SPS_EpromBuf/SPS_EpromLen slot 1 and progdev.
Option Strict Off
Option Explicit On
Partial Module SPS1

	'****************************************************************************************************
	'Zuordnung einer SPS zu einem Schliessgerät/Leser
	
	Function Insert_SPS_Config_Zuo(ByVal DeviceTyp As String, ByVal SPS_ConfigNr As Integer, ByVal SPS_Desc As String, ByRef xdev As DeviceType, ByRef zx() As Integer, ByVal Zuo_Changed As Boolean) As Boolean
		' Writes one assignment row through an insert. When the insert call sets B_ok, the same
		' values are written again with an update keyed by DeviceNr. The function returns True
		' only if both calls that run succeed.
		Dim j, PTGS4data(3), PTG_Std_4Tagen As Integer
		Dim b_ok, B_ok1, b_IstZuo As Boolean
		Dim b_CMT3 As Boolean
		Dim b_Std_6Tagen(3) As Boolean
		Dim b_ACM As Boolean
		Dim b_OEM As Boolean
		Dim sql, t As String
		Dim str255 As Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString
		Dim Protokoll_Txt, tbl, FldName_SPS_ID, zwt As String

		b_CMT3 = CBool(DeviceTyp = "12")
		b_OEM = CBool(DeviceTyp = "15")

		Select Case DeviceTyp
			Case "32",  "34",  "36",  "3C",  "3E",  "3F"
				b_ACM = True
		End Select

		If (b_CMT3 Or b_OEM Or b_ACM) = False Then BeepX() : GoTo EndFn
		' Holds 66 characters, padded with spaces. For ACM it starts from lblSPS(1).Tag, and the
		' time values overwrite fixed positions in it, so the other characters keep their earlier
		' contents.
		str255 = New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(66, Chr(32))

		zwt = xdev.DeviceNr & ","
		zwt = zwt & SPS_ConfigNr & ","

		If b_ACM Then
			str255.Value = CStr(deviceF.lblSPS(1).Tag)
			For j = 0 To 3
				' lblSPS(2).Tag holds one flag character per slot. For a slot flagged "1", the
				' value goes through integer division by 10 before the hex conversion, so
				' zx(1)=125 is stored as 12.
				b_Std_6Tagen(j) = (Mid(CStr(deviceF.lblSPS(2).Tag), j + 1, 1) = "1")
				If b_Std_6Tagen(j) Then
					PTGS4data(j) = CInt(zx(j) \ 10)
				Else
					PTGS4data(j) = zx(j)
				End If
			Next 
			' Slot 0 takes only two hex digits at characters 1-2. Slots 1-3 take four digits each
			' at 3-6, 7-10 and 11-14, and the zone number goes at SPS_ZZ_OFS_ACM.
			Mid(str255.Value, 1, 2) = Hex0(PTGS4data(0), 2)     'ptg2
			Mid(str255.Value, 3, 4) = Hex0(PTGS4data(1), 4)     'ptg3
			Mid(str255.Value, 7, 4) = Hex0(PTGS4data(2), 4)     'ptg8
			Mid(str255.Value, 11, 4) = Hex0(PTGS4data(3), 4)    'ptg9
			Mid(str255.Value, SPS_ZZ_OFS_ACM, 4) = Hex0(zx(4), 4)
			' ACM keeps the whole buffer as one quoted value. The other types store the zone
			' number first and then the four slot values, the same order the update below uses for
			' ZeitzonenNr and Z1-Z4.
			zwt = zwt & AddHk(str255.Value) & ","
		Else
			zwt = zwt & zx(4) & ","
			zwt = zwt & zx(0) & ","
			zwt = zwt & zx(1) & ","
			zwt = zwt & zx(2) & ","
			zwt = zwt & zx(3) & ","
		End If
		' now(*) is passed into the SQL text as written, and the operator name is quoted with
		' AddHk.
		zwt = zwt & "now(*)," & AddHk(bediener)

		If b_OEM Then
			tbl = "quadalin.OEM_SPS_Zuordnung"
			FldName_SPS_ID = "SPS_ConfigNr_OEM=" & SPS_ConfigNr & ", "
		ElseIf b_ACM Then
			tbl = "quadalin.ACM_SPS_Zuordnung"
			FldName_SPS_ID = "SPS_ConfigNr_ACM=" & SPS_ConfigNr & ", "
		Else
			tbl = "quadalin.MFS_SPS_Zuordnung"
			FldName_SPS_ID = "SPS_ConfigNr=" & SPS_ConfigNr & ", "
		End If
		' using2S replaces the # markers in order: first the table name, then the value list.
		sql = using2S("insert into # values(#)", tbl, zwt)

		Protokoll_Txt = LeserName(xdev.DeviceNr, xdev.LeserNr, xdev.DeviceDesc, xdev.DeviceTyp.Value)
		t = using2S(LG(349), Protokoll_Txt, SPS_Desc)
		' If the call returns False the function exits and returns False. The log text t is the
		' device name plus SPS_Desc, placed into LG(349).
		If SQL_ExecInsertStatement(TBL_SPSZUORDNUNG, "", t, sql, -193, B_ok, bediener, xdev.DeviceMndt, True) = False Then GoTo EndFn
		If B_ok Then
			zwt = FldName_SPS_ID
			If b_ACM Then
				zwt = zwt & "Z66=" & AddHk(str255.Value) & ","
			Else
				zwt = zwt & "ZeitzonenNr=" & zx(4) & ","
				zwt = zwt & "Z1=" & zx(0) & ","
				zwt = zwt & "Z2=" & zx(1) & ","
				zwt = zwt & "Z3=" & zx(2) & ","
				zwt = zwt & "Z4=" & zx(3) & ","
			End If
			zwt = zwt & "LetzteAenderung_am=now(*),"
			zwt = zwt & "LetzteAenderung_von=" & AddHk(bediener)

			' The update sets the configuration-number field picked above together with the same
			' values. The where clause uses only DeviceNr, so each device has one row per
			' assignment table.
			sql = using2S("update # set # ", tbl, zwt)
			sql = sql & "where DeviceNr=" & xdev.DeviceNr

			' When the assignment itself is unchanged, the log text becomes the device name plus
			' LG(350) instead of the text from LG(349).
			If Zuo_Changed = False Then
				zwt = LG(350)
				t = using2S("# - #", Protokoll_Txt, zwt)
			End If
			If SQL_ExecUpdateStatement(TBL_SPSZUORDNUNG, "", t, sql, 0, B_ok, bediener, xdev.DeviceMndt, True) = False Then GoTo EndFn
		End If
		Insert_SPS_Config_Zuo = True
EndFn: 
	End Function
	
	'****************************************************************************************************
	'****************************************************************************************************
	'****************************************************************************************************
	'****************************************************************************************************
	
	
	Function Delete_SPS_Config(ByVal DeviceTyp As String, ByVal xSPS_ConfigNr As Integer, ByVal SPS_ConfigCnt As Integer, ByVal xSPS_Desc As String, ByRef DisplayInfo As Boolean) As Boolean
	'****************************************************************************************************
		' in SPS_Config, SPS_Config_OEM bzw. SPS_Config_ACM den Datensatz mit SPS_ConfigNr = xSPS_ConfigNr und seine Zuordnungen löschen
	'
	'****************************************************************************************************
		Dim B_ok_, B_ok As Boolean
		' Picks the table with the same type-code rules as Insert_SPS_Config_Zuo; unknown types
		' beep and return False.
		Dim b_CMT3, b_OEM, b_ACM As Boolean
		Dim tbl, sql, t, u As String
		Dim RecCount As Integer

		b_CMT3 = CBool(DeviceTyp = "12")
		b_OEM = CBool(DeviceTyp = "15")

		Select Case DeviceTyp
			Case "32",  "34",  "36",  "3C",  "3E",  "3F"
				b_ACM = True
		End Select

		If (b_CMT3 Or b_OEM Or b_ACM) = False Then BeepX() : GoTo EndFn

		If xSPS_ConfigNr = 1 And SPS_ConfigCnt > 1 Then
			t = using1S(LG(845), xSPS_Desc)
			u = "( " & LG(846) & " )"
		End If
		If b_OEM Then
			tbl = "quadalin.OEM_SPS_Zuordnung"
			sql = "where SPS_ConfigNr_OEM=" & xSPS_ConfigNr
		ElseIf b_ACM Then
			tbl = "quadalin.ACM_SPS_Zuordnung"
			sql = "where SPS_ConfigNr_ACM=" & xSPS_ConfigNr
		Else
			tbl = "quadalin.MFS_SPS_Zuordnung"
			sql = "where SPS_ConfigNr=" & xSPS_ConfigNr
		End If

		' Counts the devices assigned to this configuration. If Get_Result sets B_ok_ to True, the
		' function exits and nothing is deleted.
		RecCount = Get_Result(tbl, "count(DeviceNr)", sql, B_ok_)
		If B_ok_ Then GoTo EndFn
		' Picks the note shown in brackets. With 0 rows and configuration 1 it uses LG(847), with
		' exactly 1 row LG(848), and otherwise LG(849) with the count. For example, 3 rows, or 0
		' rows for configuration 5, both go through LG(849).
		If RecCount = 0 And xSPS_ConfigNr = 1 Then
			t = LG(847)
		ElseIf RecCount = 1 Then
			t = LG(848)
		Else
			t = using1I(LG(849), RecCount)
		End If
		u = vbCrLf & "( " & t & " )"
		' Nothing is deleted unless the user answers Yes.
		If MsgBox1(using2S(LG(284) & u, LG(212), xSPS_Desc), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then GoTo EndFn
		If RecCount > 0 Then
			' Reuses the where clause built for the count. The assignment rows go before the
			' configuration row, and any failure rolls back.
			t = using2S("DELETE FROM # #", tbl, sql)
			If SQL_ExecDeleteStatement(TBL_SPSZUORDNUNG, "", "", t, 100, B_ok, "", -1, False) = False Then Rollback() : GoTo EndFn
		End If

		If b_OEM Then
			tbl = "quadalin.SPS_Config_OEM"
		ElseIf b_ACM Then
			tbl = "quadalin.SPS_Config_ACM"
		Else
			tbl = "quadalin.SPS_Config"
		End If
		' The same where clause also fits the configuration table, because the
		' configuration-number column has the same name in both tables of each type.
		t = using2S("DELETE FROM # #", tbl, sql)
		If SQL_ExecDeleteStatement(TBL_SPSCONFIG, "", xSPS_Desc, t, 100, B_ok, bediener, device.DeviceMndt, False) = False Then Rollback() : GoTo EndFn
		' The two deletes are kept or rolled back together.
		If Commit() = False Then Rollback() : GoTo EndFn

		' Tells the caller whether any device assignments were removed.
		DisplayInfo = (RecCount > 0)
		Delete_SPS_Config = True
EndFn: 
	End Function
	
	''' <summary>
	''' Shows the start and stop fields and fills txtEdit 8-12 from xConfig, read as five
	''' two-character hex pairs. Tag gets the loaded text so that Check_PTG_IO_Config_deviceF can
	''' spot edits. The Integer result 1 becomes True.
	''' </summary>
	Function Get_PTG_IO_Config_deviceF(ByVal xConfig As String) As Boolean
		Dim zx, DX_1, Config_Pos As Integer
		Dim t As String

		With deviceF
			For zx = 0 To 7
				.lblSPS(zx).Text = ""
				.ToolTip1.SetToolTip(.lblSPS(zx), "")
				.lblSPS(zx).Tag = ""
			Next zx
			'IOs auf Controls anpassen:
			For zx = 12 To 19
				.lblEdit(zx).Visible = False
			Next zx
			For zx = 21 To 23
				.lblEdit(zx).Visible = True
			Next zx
			For zx = 1 To 3
				.txtEdit(8 + zx).Visible = True
			Next zx
			For zx = 26 To 28
				.lblEdit(zx).Visible = True
			Next zx

			.lblEdit(20).Text = LG(1246) & " :" '"Ablauf :"
			.lblEdit(21).Text = LG(1282) & " :" '"Start :"
			.lblEdit(22).Text = LG(1283) & " 1 :" '"Stop 1 :"
			.lblEdit(23).Text = LG(1283) & " 2 :" '"Stop 2 :"
			.lblEdit(24).Text = LG(1284) & " :" '"Expertensperre :"

			Config_Pos = 1
			For zx = 0 To 4
				' Slot zx reads characters 2*zx+1 and 2*zx+2; for example, zx=2 reads characters
				' 5-6.
				t = Mid(xConfig, Config_Pos, 2)
				DX_1 = valHexStrB(t)
				Config_Pos = Config_Pos + 2
				.txtEdit(8 + zx).Enabled = True
				.txtEdit(8 + zx).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
				.txtEdit(8 + zx).Text = CStr(DX_1)
				.txtEdit(8 + zx).Tag = .txtEdit(8 + zx).Text
			Next zx
			For zx = 0 To 4
				' When ZUGRIFFSRECHT(2) is 1, all five fields are disabled and get the read-only
				' background.
				If ZUGRIFFSRECHT(2) = 1 Then
					.txtEdit(8 + zx).Enabled = False
					.txtEdit(8 + zx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
				End If
			Next zx
		End With
		Get_PTG_IO_Config_deviceF = 1
	End Function
	
	
	
	Function Check_PTG_IO_Config_deviceF(ByRef DXC1 As String, ByRef IO_changed As Boolean) As Boolean
		Dim DXC1_Field(4) As String
		Dim chg_DXC1_Field(4) As Boolean
		Dim zx, DelayProg, MaxDxC1() As Integer
		Dim t As String
		Dim b_IO_chg As Boolean

		DXC1 = ""
		IO_changed = False
		' Fields 0-3 accept 1 to 254. Field 4 accepts 1 to 31, and also 0, which skips its range
		' check.
		MaxDxC1 = New Integer() {255 - 1, 255 - 1, 255 - 1, 255 - 1, 31}

		With deviceF
			For zx = 0 To 4
				DXC1_Field(zx) = Trim(.txtEdit(8 + zx).Text)
				' Only fields whose trimmed text differs from the Tag set at load time are
				' checked. Unchanged fields pass whatever they hold.
				chg_DXC1_Field(zx) = Not (DXC1_Field(zx) = CStr(.txtEdit(8 + zx).Tag))
				If chg_DXC1_Field(zx) Then
					b_IO_chg = True
					DelayProg = valI(DXC1_Field(zx)) ' Minuten
					If zx = 4 And DelayProg = 0 Then GoTo NextIO_Config_1
					Select Case DelayProg
						Case (1)  To (MaxDxC1(zx))
						Case Else
							' On an out-of-range value, for example "300" in field 0, it beeps and
							' focuses the field. It returns False with DXC1 empty and IO_changed
							' False.
							BeepZ()
							xSetFocus(.txtEdit(8 + zx), False)
							GoTo ExitFn
					End Select
				End If
NextIO_Config_1: 
			Next zx
			' Reached only when all edited fields passed, so DXC1 always describes accepted
			' values.
			For zx = 0 To 4
				DXC1 = DXC1 & ByteStringToHex(DXC1_Field(zx))
			Next zx
			' A sixth item "0" is appended. Config_PTG_IO later requires exactly 6 bytes, which is
			' 12 characters, in DX_C1.
			DXC1 = DXC1 & ByteStringToHex("0")

			If b_IO_chg Then
				t = LG(494)
				' Tags are refreshed only after both writes succeed. After a failure the fields
				' still count as changed, so they are written again on the next check.
				If Update_DeviceFeldX(device.DeviceTyp.Value, device.DeviceNr, "DX_C1", DXC1, t, bediener, True) = False Then GoTo ExitFn
				If Update_DeviceAenderung(device.DeviceTyp.Value, CStr(device.DeviceNr), "", bediener, -1, True) = False Then GoTo ExitFn
				For zx = 0 To 4
					.txtEdit(8 + zx).Tag = DXC1_Field(zx)
				Next zx
				IO_changed = True
			End If
		End With
		Check_PTG_IO_Config_deviceF = 1
ExitFn: 
	End Function
	
	'****************************************************************************************************
	'****************************************************************************************************
	
	Sub Config_PTG_IO(ByVal dIdx As Integer, ByVal TaggedDevices As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar, ByRef DbError As Boolean)
		Dim b_Info_ As Boolean
		Dim Info_Txt, Field_Name, where_, zt, zw, tbl As String

		b_Info_ = False
		' Acts only on type "18" devices; for the others it returns without touching DbError.
		If xdevice(dIdx).DeviceTyp.Value <> "18" Then GoTo EndFn 'Merker
		' Slot 1 of SPS_EpromBuf and SPS_EpromLen, filled here, is the slot whose number is passed
		' first to progdev.
		SPS_EpromLen(1) = 6
		tbl = "quadalin.Devices"
		Field_Name = "DX_C1"
		where_ = "where DeviceNr=" & xdevice(dIdx).DeviceNr
		SPS_EpromBuf(1) = Get_Field(tbl, Field_Name, where_, DbError, False)
		' An empty DX_C1 value or a database error ends the run without sending anything.
		If SPS_EpromBuf(1) = c_leer Or DbError Then GoTo ExitFn
		zt = LeserName(xdevice(dIdx).DeviceNr, xdevice(dIdx).LeserNr, xdevice(dIdx).DeviceDesc, xdevice(dIdx).DeviceTyp.Value) & vbCrLf
		zw = LG(494) & " .........."
		lblProgdevInfo.Text = zt & zw
		pause(200)
		' The stored text must be exactly twice the byte count, 12 characters. Otherwise a debug
		' message shows the value and nothing is sent.
		If SPS_EpromLen(1) * 2 <> Len(SPS_EpromBuf(1)) Then
			Info_Txt = Format2(using1S(LG(772), LG(494)), SPS_EpromBuf(1))
			MsgBoxDbg(Info_Txt, MsgBoxStyle.Exclamation, "Config_PTG_IO")
			GoTo ExitFn
		End If
		pbProgdev.Value = 0
		pbProgdev.Maximum = 1
		pause(200)

		' The device stays S_BUSY during progdev. If progdev sets S_ABBRUCH, DeviceTypDesc becomes
		' "error" and the status is left as S_ABBRUCH; otherwise the status returns to S_WAIT.
		xdevice(dIdx).OnlineStatus = S_BUSY
		progdev(1, "F8", TaggedDevices, b_Info_, pbProgdev, -1)
		If xdevice(dIdx).OnlineStatus = S_ABBRUCH Then xdevice(dIdx).DeviceTypDesc = "error" : GoTo ExitFn
		xdevice(dIdx).OnlineStatus = S_WAIT
		pause(200)
ExitFn: 
EndFn: 
	End Sub
	
	''' <summary>
	''' Uses the same form fields as the PTG layout. Fields 8 and 12 (zx 0 and 4 with Step 4) come
	''' from characters 1-2 and 3-4 of xConfig4. Fields 9 and 10 come from the second and third hex
	''' pairs of xConfig8, and its first pair is not read.
	''' </summary>
	Function Get_PRO_IO_Config_deviceF(ByVal IsProBSDevice As Boolean, ByVal xConfig4 As String, ByVal xConfig8 As String) As Boolean
		Dim zx, DX_1 As Integer
		Dim t As String
		Dim Config_Pos_S4 As Integer
		Dim DX_S4_S0, DX_S4_S1 As Integer
		Dim t_NotAllowed() As Boolean
		Dim b As Boolean

		With deviceF
			For zx = 0 To 7
				.lblSPS(zx).Text = ""
				.ToolTip1.SetToolTip(.lblSPS(zx), "")
				.lblSPS(zx).Tag = ""
			Next zx
			'IOs auf Controls anpassen:
			For zx = 12 To 19
				.lblEdit(zx).Visible = False
			Next zx
			For zx = 21 To 23
				.lblEdit(zx).Visible = False
			Next zx
			For zx = 1 To 3
				.txtEdit(8 + zx).Visible = False
			Next zx
			For zx = 26 To 28
				.lblEdit(zx).Visible = False
			Next zx

			.lblEdit(20).Text = LG(1370) & " :" '"Ablauf :"
			.lblEdit(21).Text = "" '"Start :"
			.lblEdit(22).Text = "" '"Stop 1 :"
			.lblEdit(23).Text = "" '"Stop 2 :"
			.lblEdit(24).Text = LG(1284) & " :" '"Expertensperre :"

			Config_Pos_S4 = 1
			For zx = 0 To 4 Step 4
				t = Mid(xConfig4, Config_Pos_S4, 2)
				DX_1 = valHexStrB(t)
				Config_Pos_S4 = Config_Pos_S4 + 2
				.txtEdit(8 + zx).Enabled = True
				.txtEdit(8 + zx).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
				.txtEdit(8 + zx).Text = CStr(DX_1)
				.txtEdit(8 + zx).Tag = .txtEdit(8 + zx).Text
			Next zx
			For zx = 0 To 4 Step 4
				If ZUGRIFFSRECHT(2) = 1 Then
					.txtEdit(8 + zx).Enabled = False
					.txtEdit(8 + zx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
				End If
			Next zx

			DX_S4_S0 = valHexStrB(Mid(xConfig8, 3, 2))
			DX_S4_S1 = valHexStrB(Mid(xConfig8, 5, 2))

			'Pulssperre
			.lblEdit(21).Visible = True
			.txtEdit(9).Visible = True
			'IO-Textänderungenssperre
			.lblEdit(22).Visible = IsProBSDevice
			.txtEdit(10).Visible = IsProBSDevice

			.lblEdit(21).Text = LG(1450) & " :" '"Pulssperre           :"
			.lblEdit(22).Text = LG(1451) & " :" '"IO-Textänderungensperre:"

			ReDim t_NotAllowed(2) ' <- 'Ein oder mehrere Bediener haben Zugriff auf die Prozesse. Daher dürfen nur die Prozesse im Bereich 1 - 5 geändert werden.
			' Despite the name, True here enables a field. Field 9 is editable only when
			' ZUGRIFFSRECHT(2) is not 1 and the user is a DBA, and field 10 also needs
			' IsProBSDevice. Index 0 only feeds the other two.
			t_NotAllowed(0) = Not (ZUGRIFFSRECHT(2) = 1)
			t_NotAllowed(1) = t_NotAllowed(0) And UserIsDBA
			t_NotAllowed(2) = t_NotAllowed(0) And UserIsDBA And IsProBSDevice
			For zx = 1 To 2
				If t_NotAllowed(zx) Then
					.txtEdit(8 + zx).Enabled = True
					.txtEdit(8 + zx).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
				Else
					.txtEdit(8 + zx).Enabled = False
					.txtEdit(8 + zx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
				End If
			Next zx
			.txtEdit(9).Text = CStr(DX_S4_S0)
			.txtEdit(9).Tag = .txtEdit(9).Text
			.txtEdit(10).Text = CStr(DX_S4_S1)
			.txtEdit(10).Tag = .txtEdit(10).Text
		End With
		Get_PRO_IO_Config_deviceF = 1
	End Function
	
	Function Check_PRO_IO_Config4_deviceF(ByRef DXS4 As String, ByRef IO_changed As Boolean) As Boolean
		Dim DXS4_Field(4) As String
		Dim chg_DXS4_Field(4) As Boolean
		Dim zx, wx, DelayOff, DelayProg As Integer
		Dim MaxDxS4() As Integer
		Dim t As String
		Dim HEX_DXS4 As Integer
		Dim b_IO_chg As Boolean

		DXS4 = ""
		IO_changed = False
		' Field 0 accepts 1 to 30 and field 4 accepts 0 to 31. The middle limits are never read,
		' because the loop steps by 4. Fields 9 and 10 are not checked or saved here.
		MaxDxS4 = New Integer() {30, 0, 0, 0, 31}

		With deviceF
			For zx = 0 To 4 Step 4
				DXS4_Field(zx) = Trim(.txtEdit(8 + zx).Text)
				chg_DXS4_Field(zx) = Not (DXS4_Field(zx) = CStr(.txtEdit(8 + zx).Tag))
				If chg_DXS4_Field(zx) Then
					b_IO_chg = True
					DelayProg = valI(DXS4_Field(zx)) ' Minuten
					If zx = 4 And DelayProg = 0 Then GoTo NextIO_Config4_1
					Select Case DelayProg
						Case (1)  To (MaxDxS4(zx))
						Case Else
							' Switches to the _TabX_Switch tab before focusing, so the rejected
							' field can be seen.
							.TabX.SelectedTab = ._TabX_Switch
							xSetFocus(.txtEdit(8 + zx), False)
							BeepZ()
							GoTo ExitFn
					End Select
				End If
NextIO_Config4_1: 
			Next zx
			For zx = 0 To 4 Step 4
				DXS4 = DXS4 & ByteStringToHex(DXS4_Field(zx))
			Next zx

			' The two hex pairs are joined into one number, and DX_S4 stores it as decimal text
			' through CStr.
			HEX_DXS4 = valHexStrI(DXS4)

			If b_IO_chg Then
				Dim strix As String = ""
				' The log text lists only the fields that changed, joined with AddByComma.
				If chg_DXS4_Field(0) Then strix = LG(1370) & "=" & DXS4_Field(0)
				If chg_DXS4_Field(4) Then strix = AddByComma(strix, LG(1284) & "=" & DXS4_Field(4))

				t = Format2(LG(494), strix)
				If Update_DeviceFeldX(device.DeviceTyp.Value, device.DeviceNr, "DX_S4", CStr(HEX_DXS4), t, bediener, True) = False Then GoTo ExitFn
				If Update_DeviceAenderung(device.DeviceTyp.Value, CStr(device.DeviceNr), "", bediener, -1, True) = False Then GoTo ExitFn
				For zx = 0 To 4 Step 4
					.txtEdit(8 + zx).Tag = DXS4_Field(zx)
				Next zx
				IO_changed = True
			End If
		End With
		Check_PRO_IO_Config4_deviceF = 1
ExitFn: 
	End Function
End Module
