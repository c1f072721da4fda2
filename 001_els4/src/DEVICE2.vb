' Device helpers for readers, handhelds and transponder programming. They read and update fields
' in the Devices table, check keys and firmware versions, and send device commands through
' DC.Send_DalbeVio. HitagSTrsProg is the largest path: it reads a type '0C' transponder, checks
' its master record, can move the record onto it through SelectStammForReplace and
' ReplaceTransponder, then builds encrypted header and ID blocks with GenTrsData.DOMTransponder
' and AES128 and writes them. PRO_GetDeviceRechte decides which rights go into group-ID or
' single-ID slots, using the DX_S4 group IDs kept by PRO_AssignGroupID and PRO_CheckGroupIDs. The
' last three routines fill DC.dalbevio key buffers from the database and send them in packets.
Option Strict Off
Option Explicit On
Friend Module DEVICE2

	''' <summary>
	''' Module-wide switch for the "no free group ID" message. PRO_CheckGroupIDs sets it True when
	''' the user answers No, and PRO_AssignGroupID then stays silent. A call to PRO_AssignGroupID
	''' with DoGroupErrorMsgAnyway = True clears it again.
	''' </summary>
	Private GroupErrorMsgDisabled As Boolean

	''' <summary>
	''' Builds a label for a radio quality byte from the localized caption LG(1463), the byte as
	''' formatted by hex0 with two digits, and a marker running from '&lt;++&gt;' for 0 to
	''' '&lt;--&gt;' for 3. For example, q = 2 yields the caption, hex0(2, 2) and '&lt;-&gt;'. Any
	''' value above 3 gets '&lt;?&gt;'.
	''' </summary>
	Public Function RFQualityString(ByVal q As Byte) As String
		Dim sQualityText As String
		Select Case q
			Case 0
				sQualityText = "<++>"
			Case 1
				sQualityText = "<+>"
			Case 2
				sQualityText = "<->"
			Case 3
				sQualityText = "<-->"
			Case Else
				sQualityText = "<?>"
		End Select
		RFQualityString = ELS_4.LG(1463) & ": " & hex0(q, 2) & " " & sQualityText
	End Function

	''' <summary>
	''' Reads DX_S0 and DX_C3 from the device's row. NetManagerDefined becomes True when DX_S0 is
	''' '2', '3' or '4', and the result is True only if DX_C3 is then exactly 46 characters long. A
	''' failed read sets DbError and returns False. A missing row returns False with
	''' NetManagerDefined False. DbError is only ever set True here, so callers pass it in as False.
	''' </summary>
	Public Function AES_NetManager_OK(ByVal DeviceNr As Integer, ByRef NetManagerDefined As Boolean, ByRef DbError As Boolean) As Boolean
		Dim XTbl As String
		Dim XFeld As String
		Dim XBed As String
		Dim XOrdr As String
		Dim XFeldAnz As Integer
		Dim XSatzAnz As Integer
		Dim XSTab(,) As String
		Dim XSatzAnzPuffer As Integer
		Dim EndOfTable As Boolean

		NetManagerDefined = False
		XTbl = "domtronic.Devices"
		XFeld = "DX_S0,DX_C3"
		XBed = WhereDeviceNr(DeviceNr)
		XOrdr = ""
		XFeldAnz = 2
		XSatzAnz = 1
		' ReDim with bounds 1 and 2 gives indices 0..1 and 0..2. Rows and fields are addressed
		' from 1, as XSTab(1, 1) below shows.
		ReDim XSTab(XSatzAnz, XFeldAnz)
		If Not ReadXRowsXFields(XTbl, XFeld, XBed, XOrdr, XFeldAnz, XSatzAnz, XSTab, 0, XSatzAnzPuffer, EndOfTable, 0, 0) Then
			DbError = True
			Exit Function
		End If
		' XSatzAnzPuffer is the number of rows actually read, so zero means no row exists for this
		' device number.
		If XSatzAnzPuffer = 0 Then
			Exit Function
		End If
		Select Case XSTab(1, 1)
			Case "2", "3", "4"
				NetManagerDefined = True
				If Len((XSTab(1, 2))) = 46 Then
					AES_NetManager_OK = True
				End If
		End Select

	End Function

	''' <summary>
	''' Accepts only DX_S0 = '4'. Besides DX_C3 being 46 characters, DX_C1 must hold exactly 32
	''' characters; DX_C1 is the field that Update_PRO_AESKey32 and Undef_PRO_AESKey32 write. Error
	''' and missing-row handling match AES_NetManager_OK.
	''' </summary>
	Public Function AES_NetManager_PRO_OK(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Boolean
		Dim XSTab(,) As String

		Dim XTbl As String
		Dim XFeld As String
		Dim XBed As String
		Dim XOrdr As String
		Dim XFeldAnz As Integer
		Dim XSatzAnz As Integer
		Dim XSatzAnzPuffer As Integer
		Dim EndOfTable As Boolean

		XTbl = "domtronic.Devices"
		XFeld = "DX_S0,DX_C1,DX_C3"
		XBed = WhereDeviceNr(DeviceNr)
		XOrdr = ""
		XFeldAnz = 3
		XSatzAnz = 1
		ReDim XSTab(XSatzAnz, XFeldAnz)
		If Not ReadXRowsXFields(XTbl, XFeld, XBed, XOrdr, XFeldAnz, XSatzAnz, XSTab, 0, XSatzAnzPuffer, EndOfTable, 0, 0) Then
			DbError = True
			Exit Function
		End If
		If XSatzAnzPuffer = 0 Then
			Exit Function
		End If
		If XSTab(1, 1) = "4" Then
			If Len((XSTab(1, 2))) = 32 Then
				If Len((XSTab(1, 3))) = 46 Then
					AES_NetManager_PRO_OK = True
				End If
			End If
		End If

	End Function

	''' <summary>
	''' Adjusts a device label by type code. For '3F', and separately for '22', '4B' and '4F', a
	''' fixed label inside txt is replaced with a longer type-specific label. Any other type, or
	''' text without the label, comes back unchanged.
	''' </summary>
	Public Function RenameIfRFOrITTNM(ByVal DeviceTyp As String, ByVal txt As String) As String
		Select Case DeviceTyp
			Case "3F"
				If InStr(1, txt, "DOM NetManager", CompareMethod.Text) > 0 Then
					RenameIfRFOrITTNM = Replace(txt, "DOM NetManager", "DOM ITT (NetManager)")
				Else
					RenameIfRFOrITTNM = txt
				End If
			Case "22", "4B", "4F"
				If InStr(1, txt, "DOM NetManager", CompareMethod.Text) > 0 Then
					RenameIfRFOrITTNM = Replace(txt, "DOM NetManager", "DOM RF NetManager")
				Else
					RenameIfRFOrITTNM = txt
				End If
			Case Else
				RenameIfRFOrITTNM = txt
		End Select
	End Function

	''' <summary>
	''' Builds the WHERE clause used by every Devices lookup in this module; for example, 17 gives
	''' 'where DeviceNr=17'. The number is inserted without quotes, so the clause only fits numeric
	''' key columns.
	''' </summary>
	Public Function WhereDeviceNr(ByVal DeviceNr As Integer) As String
		WhereDeviceNr = "where DeviceNr=" & CStr(DeviceNr)
	End Function

	''' <summary>
	''' Version gate: reads DX_S3 through GetDxVersion and compares it with a fixed minimum of 21. A
	''' database error returns False, so a failed lookup is treated like an older version.
	''' </summary>
	Public Function IsButV21(ByVal xDeviceNr As String) As Boolean
		Dim xDxVersion As Integer
		Dim DbError As Boolean

		xDxVersion = GetDxVersion(valI(xDeviceNr), DbError)
		If DbError Then Exit Function
		IsButV21 = (xDxVersion >= 21)
	End Function

	''' <summary>
	''' Same gate with minimum 41; a stored version of 40 returns False and 41 returns True.
	''' </summary>
	Public Function IsPdaV41(ByVal xDeviceNr As String) As Boolean
		Dim xDxVersion As Integer
		Dim DbError As Boolean

		xDxVersion = GetDxVersion(valI(xDeviceNr), DbError)
		If DbError Then Exit Function
		IsPdaV41 = (xDxVersion >= 41)
	End Function

	''' <summary>
	''' Same gate with minimum 40; a stored version of 39 returns False.
	''' </summary>
	Public Function IsPdaV40(ByVal xDeviceNr As String) As Boolean
		Dim xDxVersion As Integer
		Dim DbError As Boolean

		xDxVersion = GetDxVersion(valI(xDeviceNr), DbError)
		If DbError Then Exit Function
		IsPdaV40 = (xDxVersion >= 40)
	End Function

	''' <summary>
	''' Same gate with minimum 32; a stored version of 32 or higher returns True.
	''' </summary>
	Public Function IsPdaV32(ByVal xDeviceNr As String) As Boolean
		Dim xDxVersion As Integer
		Dim DbError As Boolean

		xDxVersion = GetDxVersion(valI(xDeviceNr), DbError)
		If DbError Then Exit Function
		IsPdaV32 = (xDxVersion >= 32)
	End Function

	''' <summary>
	''' Same gate with minimum 30; a stored version of 29 returns False.
	''' </summary>
	Public Function IsPdaV30(ByVal xDeviceNr As String) As Boolean
		Dim xDxVersion As Integer
		Dim DbError As Boolean

		xDxVersion = GetDxVersion(valI(xDeviceNr), DbError)
		If DbError Then Exit Function
		IsPdaV30 = (xDxVersion >= 30)
	End Function

	''' <summary>
	''' Same gate with minimum 22; a stored version of 21 returns False and 22 returns True.
	''' </summary>
	Public Function IsPdaV22(ByVal xDeviceNr As String) As Boolean
		Dim xDxVersion As Integer
		Dim DbError As Boolean

		xDxVersion = GetDxVersion(valI(xDeviceNr), DbError)
		If DbError Then Exit Function
		IsPdaV22 = (xDxVersion >= 22)
	End Function

	''' <summary>
	''' Same gate with minimum 21, the same threshold IsButV21 uses.
	''' </summary>
	Public Function IsPdaV21(ByVal xDeviceNr As String) As Boolean
		Dim xDxVersion As Integer
		Dim DbError As Boolean

		xDxVersion = GetDxVersion(valI(xDeviceNr), DbError)
		If DbError Then Exit Function
		IsPdaV21 = (xDxVersion >= 21)
	End Function

	''' <summary>
	''' Reads the DX_S3 text of the device and converts it with valI. On error it returns 0 with
	''' DbError set, so callers must check DbError before trusting a 0.
	''' </summary>
	Public Function GetDxVersion(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
		Dim sDxVersion As String
		Dim XTbl As String
		Dim XFeld As String

		XTbl = "domtronic.Devices"
		XFeld = "DX_S3"
		sDxVersion = ELS_4.Get_Field(XTbl, XFeld, WhereDeviceNr(DeviceNr), DbError, False)
		If DbError Then Exit Function
		GetDxVersion = valI(sDxVersion)
	End Function

	''' <summary>
	''' Writes a new DX_S3 only when it differs from the stored value; an unchanged version returns
	''' True without opening a privileged connection. Otherwise it opens a ConnectAsDomtronic
	''' session, updates through UpdateX_DeviceFeldX and returns that call's result. A read error
	''' returns False. DisconnectDomtronic runs whether or not the connect succeeded.
	''' </summary>
	Public Function UpdateDxVersion(ByVal DeviceNr As Integer, ByVal v2 As Integer) As Boolean
		Dim XTbl As String
		Dim v1 As Integer
		Dim DbError As Boolean
		v1 = GetDxVersion(DeviceNr, DbError)
		If DbError Then Exit Function
		If v1 = v2 Then
			UpdateDxVersion = True
			Exit Function
		End If
		If ConnectAsDomtronic() Then
			' XTbl holds a column name here, not a table name, because UpdateX_DeviceFeldX takes
			' the field to change.
			XTbl = "DX_S3"
			UpdateDxVersion = UpdateX_DeviceFeldX(DeviceNr, XTbl, CStr(v2), True)
		End If
		DisconnectDomtronic()
	End Function

	''' <summary>
	''' Stores SpEreigLog16 unchanged in the SP_EreigLogs column with the same connect, update and
	''' disconnect sequence as UpdateDxVersion. The current value is not read first, so every call
	''' writes.
	''' </summary>
	Public Function UpdateDxSPEreigLog(ByVal DeviceNr As Integer, ByVal SpEreigLog16 As String) As Boolean
		Dim XTbl As String
		If ConnectAsDomtronic() Then
			XTbl = "SP_EreigLogs"
			UpdateDxSPEreigLog = UpdateX_DeviceFeldX(DeviceNr, XTbl, SpEreigLog16, True)
		End If
		DisconnectDomtronic()
	End Function

	''' <summary>
	''' Maps a two-character device type code to an index in els4F.imgLargeIcons and shows that
	''' image. Several codes share a picture: '0E' and '16' both use 43, and '31' and '32' both use
	''' 57. An unknown code clears the picture rather than leaving the previous device's image.
	''' </summary>
	Public Sub SetDevicePicture(ByVal pic As System.Windows.Forms.PictureBox, ByVal DeviceTyp As String)
		Dim imgIndex As Integer
		Select Case DeviceTyp
			Case "04", "05", "06", "07"
				imgIndex = 4
			Case "08", "09"
				imgIndex = 40 'ITT Handreader
			Case "0A", "0B"
				imgIndex = 17 'Offline Programmiergerät
			Case "0E"
				imgIndex = 43
			Case "31", "33", "35"
				imgIndex = 57
			Case "FF"
				imgIndex = 26 'ACM 20
			Case "11"
				imgIndex = 3
			Case "12"
				imgIndex = 6
			Case "13"
				imgIndex = 20
			Case "14"
				imgIndex = 24
			Case "15"
				imgIndex = 38
			Case "16"
				imgIndex = 43
			Case "18"
				imgIndex = 48
			Case "20", "21", "22"
				imgIndex = 69 'NetManager
			Case "32", "34", "36", "3C", "3E"
				imgIndex = 57 'DOMITT
			Case "3F"
				imgIndex = 67 'DOM ITT (NetManager)
			Case "40", "41", "42", "49", "4B", "4D", "4F"
				imgIndex = 63 'RF NetManager
			Case Else
				imgIndex = -1
		End Select
		If imgIndex = -1 Then
			pic.Image = Nothing
		Else
			pic.Image = els4F.imgLargeIcons.Images(imgIndex)
		End If
	End Sub

	''' <summary>
	''' Fetches a device's key over the IR dongle, returns it in AESKey32 and stores it; the return
	''' value is Update_PRO_AESKey32's result. Any raised error goes to errh, which shows the
	''' message and returns False.
	''' </summary>
	Public Function GetPRODeviceData(ByVal DeviceNr As Integer, ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String, ByRef AESKey32 As String) As Boolean
		On Error GoTo errh
		' The dongle flag DC.IRDongle2 must be nonzero. If it is 0 while online or direct-connect
		' mode is active, Err.Raise jumps to errh. Otherwise the flag is set to 1 and saved to the
		' ini file.
		If DC.IRDongle2 = 0 Then
			If (ELSLINE_ONLINE2 Or directconnectF_active) Then
				Err.Raise(5, , "<!> " & ELS_4.LG(1177) & " <!>")
			Else
				DC.IRDongle2 = 1
				WriteIniString(ELS4_Inifile, "Settings", "DeviceXX_IRDongle", CStr(DC.IRDongle2))
			End If
		End If
		Dim xCommPort As Integer
		xCommPort = DC.xxCOM(2)
		' Reopens the link only when the configured port DC.xxCOM(2) differs from the open one;
		' CloseComm runs before the port number is changed.
		If DC.xComm1.CommPort <> xCommPort Then
			DC.CloseComm(DC.xComm1)
			DC.xComm1.CommPort = xCommPort
		End If
		Call DC.Init_IR_Dongle(DeviceTyp, False, False)
		Dim inResponse As String
		inResponse = ""
		DC.dalbevio.Set_EpromAddr(5, -1)
		DC.dalbevio.Set_EpromHexBuf(DeviceTyp & DeviceSNr)
		If Not (DC.Send_DalbeVio("", "", DeviceTyp, DeviceSNr, DeviceDesc, "N", -1, 2, False, inResponse)) Then
			Call ELS_4.DisplayDebug("Command: N (GetSerialNo) failed.!")
			Exit Function
		End If
		' Characters 11–18 of the 'N' reply become the 8-character data for 'O°' at address 4. A
		' shorter reply gives a shorter buffer, because Mid returns whatever is left.
		DC.dalbevio.Set_EpromAddr(4, -1)
		DC.dalbevio.Set_EpromHexBuf(Mid(inResponse, 11, 8))
		If Not (DC.Send_DalbeVio("", "", DeviceTyp, DeviceSNr, DeviceDesc, "O°", -1, 2, False, inResponse)) Then
			Call ELS_4.DisplayDebug("Command: O (GetAESKey) failed.!")
			Exit Function
		End If
		' The 'O°' reply is handed back to the caller as the key even if storing it below fails.
		AESKey32 = inResponse
		GetPRODeviceData = Update_PRO_AESKey32(DeviceNr, AESKey32)
errh_exit:
		Exit Function
errh:
		Call Display_ErrMsg(Err, "DEVICE2", "GetPRODeviceData", "", False)
		Resume errh_exit
	End Function

	''' <summary>
	''' Encrypts the key with AES128.Encrypt4_32 under AES.ELS2Key and writes the result into the
	''' device's DX_C1 inside a ConnectAsDomtronic session. DC.PRO_SetAES128Key is first called with
	''' blank arguments. A failed connect returns False, and DisconnectDomtronic is always called.
	''' </summary>
	Private Function Update_PRO_AESKey32(ByVal DeviceNr As Integer, ByVal AESKey32 As String) As Boolean
		Dim AES34 As String
		Dim AES As AES128
		Dim XTbl As String
		If ConnectAsDomtronic() Then
			Call DC.PRO_SetAES128Key("  ", Space(8), False)
			AES = New AES128
			AES34 = AES.Encrypt4_32(AESKey32, AES.ELS2Key)
			AES = Nothing
			XTbl = "DX_C1"
			Update_PRO_AESKey32 = UpdateX_DeviceFeldX(DeviceNr, XTbl, AES34, True)
		End If
		DisconnectDomtronic()
	End Function

	''' <summary>
	''' Writes AESKey34 into DX_C1 as given, without encryption, after the same blank
	''' PRO_SetAES128Key call. The caller chooses the value; AES_NetManager_PRO_OK accepts only
	''' DX_C1 values of exactly 32 characters.
	''' </summary>
	Public Function Undef_PRO_AESKey32(ByVal DeviceNr As Integer, ByVal AESKey34 As String) As Boolean
		Dim XTbl As String
		If ConnectAsDomtronic() Then
			Call DC.PRO_SetAES128Key("  ", Space(8), False)
			XTbl = "DX_C1"
			Undef_PRO_AESKey32 = UpdateX_DeviceFeldX(DeviceNr, XTbl, AESKey34, True)
		End If
		DisconnectDomtronic()
	End Function

	''' <summary>
	''' Sends an open-door request over IP and returns True only on a recognised success reply.
	''' Types '20', '21', '40', '41', '42', '49' and '4D' return False at once. Types '34', '36',
	''' '3C', '3E' and '3F' use the encrypted 'M' exchange; '22', '4B' and '4F' use 'M8°' without
	''' local encryption. All other types send one plain 'M' with 0 instead of 2 after the -1
	''' argument.
	''' </summary>
	Public Function OpenDoorOnline1(ByVal IPAddr As String, ByVal IPPort As String, ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String) As Boolean
		Dim AES As AES128
		Dim cmdkey32 As String
		Dim inResponse As String
		Dim is_updateable_LESER_O_Pro_Wand As Boolean
		Dim is_RF_Leser_B As Boolean
		Dim is_secure_device As Boolean
		Dim xData32 As String

		inResponse = ""
		Select Case DeviceTyp
			Case "20", "21" 'Domtronic v1
				Exit Function
			Case "22" 'Domtronic v1.1 Ger, nonPRO
				is_RF_Leser_B = True
			Case "34" 'Handreader V1
				is_updateable_LESER_O_Pro_Wand = True
			Case "36", "3C", "3E", "3F"
				is_secure_device = True
			Case "40", "41", "42", "49", "4D"
				Exit Function
			Case "4B", "4F"
				is_RF_Leser_B = True
		End Select
		' Encrypted exchange: 32 zero characters are encrypted with the command key and sent to
		' address 16. A 32-character reply is decrypted, stamped with the time and sent back
		' re-encrypted. Success needs a second 32-character reply whose decrypted text starts with
		' eight '0' characters. A first reply of exactly 'STATUS 1' also counts as success.
		If is_updateable_LESER_O_Pro_Wand Or is_secure_device Then 'ITT-Handreader V1 + V1.1
			AES = New AES128
			cmdkey32 = AES.CmdKey(False)
			xData32 = AES.Encrypt4_32(str0(0, 32), cmdkey32)
			Call DC.dalbevio.Set_EpromAddr(16, -1)
			Call DC.dalbevio.Set_EpromHexBuf(xData32)
			If DC.Send_DalbeVio(IPAddr, IPPort, DeviceTyp, DeviceSNr, DeviceDesc, "M", -1, 2, False, inResponse) Then
				If Len(inResponse) = 32 Then
					xData32 = AES.Decrypt4_32(inResponse, cmdkey32)
					' Mid used as a statement overwrites characters 27–32 in place, so the block
					' stays 32 characters long and can be encrypted again.
					Mid(xData32, 27, 6) = str0(TimeToInteger6(), 6)
					xData32 = AES.Encrypt4_32(xData32, cmdkey32)
					Call DC.dalbevio.Set_EpromAddr(16, -1)
					Call DC.dalbevio.Set_EpromHexBuf(xData32)
					If DC.Send_DalbeVio(IPAddr, IPPort, DeviceTyp, DeviceSNr, DeviceDesc, "M", -1, 2, False, inResponse) Then
						xData32 = AES.Decrypt4_32(inResponse, cmdkey32)
						If Len(inResponse) = 32 Then 'v1.1 reply
							If Left(xData32, 8) = str0(0, 8) Then
								OpenDoorOnline1 = True
								Exit Function
							End If
						End If
					End If
				ElseIf inResponse = "STATUS 1" Then 'V1
					OpenDoorOnline1 = True
					Exit Function
				End If
			End If
			AES = Nothing
		ElseIf is_RF_Leser_B Then
			xData32 = str0(0, 32)
			Call DC.dalbevio.Set_EpromAddr(16, -1)
			Call DC.dalbevio.Set_EpromHexBuf(xData32)
			If DC.Send_DalbeVio(IPAddr, IPPort, DeviceTyp, DeviceSNr, DeviceDesc, "M8°", -1, 2, False, inResponse) Then
				If Len(inResponse) = 32 Then 'AES protected connection
					xData32 = inResponse
					Mid(xData32, 27, 6) = str0(TimeToInteger6(), 6)
					Call DC.dalbevio.Set_EpromAddr(16, -1)
					Call DC.dalbevio.Set_EpromHexBuf(xData32)
					If DC.Send_DalbeVio(IPAddr, IPPort, DeviceTyp, DeviceSNr, DeviceDesc, "M8°", -1, 2, False, inResponse) Then
						If Len(inResponse) = 32 Then
							If Left(inResponse, 8) = str0(0, 8) Then
								OpenDoorOnline1 = True
							End If
						End If
					End If
				ElseIf inResponse = "STATUS 1" Then 'V1
					OpenDoorOnline1 = True
				End If
			End If
		ElseIf DC.Send_DalbeVio(IPAddr, IPPort, DeviceTyp, DeviceSNr, DeviceDesc, "M", -1, 0, False, inResponse) Then
			If inResponse = "STATUS 1" Then 'V1
				OpenDoorOnline1 = True
			End If
		End If

	End Function

	''' <summary>
	''' Number of group-ID slots for the current PRO_TRSCONFIG: 260, 160 or 80 for configurations 0,
	''' 1 and 2. It is 0 outside intelligent mode or for any other configuration; then HitagSTrsProg
	''' writes no group blocks and PRO_AssignGroupID returns 0. Slots fill 20-entry blocks, so 160
	''' gives 8 blocks.
	''' </summary>
	Public Function Get_MaxGroupIDs() As Integer
		If (PRO_TRSMODE_INTELLIGENT = False) Then Exit Function
		Select Case PRO_TRSCONFIG
			Case 0 'Config I
				Get_MaxGroupIDs = 260
			Case 1 'Config II
				Get_MaxGroupIDs = 160
			Case 2 'Config III
				Get_MaxGroupIDs = 80
		End Select
	End Function

	''' <summary>
	''' Number of single-ID slots for PRO_TRSCONFIG: 25, 45 or 65 for configurations 1, 2 and 3, and
	''' 0 otherwise, including configuration 0. Unlike Get_MaxGroupIDs it does not check the mode.
	''' HitagSTrsProg packs these five per block, so 45 gives 9 blocks.
	''' </summary>
	Public Function Get_MaxSingleIDs() As Integer
		Select Case PRO_TRSCONFIG
			Case 1 'Config II
				Get_MaxSingleIDs = 25
			Case 2 'Config III
				Get_MaxSingleIDs = 45
			Case 3 'Config IV
				Get_MaxSingleIDs = 65
		End Select
	End Function

	''' <summary>
	''' Lets the user pick a new end of validity in the gueltigx4F dialog. The end picker runs up to
	''' GUbis19, and the day counter is capped at the days left until then. On OK, GUbis19 is
	''' overwritten with the chosen value in database format and True is returned. Cancel or a
	''' database error returns False with GUbis19 unchanged; an exception shows a message and
	''' returns False.
	''' </summary>
	Private Function SelectStammValidTo(ByVal GUvon19 As String, ByRef GUbis19 As String) As Boolean
		On Error GoTo err_

		Dim res As System.Windows.Forms.DialogResult
		Dim dt1, dt2, dt3 As Date
		Dim v2 As String
		Dim diff As Integer
		Dim DbError As Boolean

		Dim sF As gueltigx4F
		sF = New gueltigx4F
		dt1 = CDate(GUvon19)
		sF.dtVon.Value = dt1

		v2 = DateToDateTimeDB(Date.Now)
		' diff is the day count from now to GUbis19 as computed by SelectDaysToDay. The spinner
		' maximum is only ever lowered and never set below 1, so a diff of 0 still allows 1.
		diff = SelectDaysToDay(v2, GUbis19, DbError)
		If DbError Then
			Exit Function
		End If
		If CInt(sF.numTage.Maximum) > diff Then
			sF.numTage.Maximum = MaxI(1, diff)
		End If

		dt2 = CDate(GUbis19)
		sF.dtBis.Value = dt2
		sF.dtBis.MaxDate = dt2
		' The dialog receives the old maximum end date in dtBis.Tag and, in cmdMaxGU.Tag, a
		' caption showing that date.
		sF.dtBis.Tag = dt2
		sF.cmdMaxGU.Tag = ELS_4.LG(1170) & ": " & DateTimeDbToGr((GUbis19))

		' Future start: the earliest end is the start plus 60 minutes if that is still before the
		' maximum, otherwise the start itself. If that earliest end is not today, the three quick
		' options and the day counter are disabled.
		If dt1 > Date.Now Then
			sF.dtBis.MinDate = dt1
			dt3 = DateAdd(DateInterval.Minute, 60, dt1)
			If dt3 < sF.dtBis.MaxDate Then sF.dtBis.MinDate = dt3
			If Not DateIsToday((sF.dtBis.MinDate)) Then
				sF.opt1.Enabled = False
				sF.opt2.Enabled = False
				sF.opt3.Enabled = False
				sF.numTage.Enabled = False
			End If
		Else
			' Start already reached: the same one-hour rule applies, counted from now, and the
			' quick options stay enabled.
			sF.dtBis.MinDate = Date.Now
			dt3 = DateAdd(DateInterval.Minute, 60, Date.Now)
			If dt3 < sF.dtBis.MaxDate Then sF.dtBis.MinDate = dt3
		End If

		res = CType(sF.ShowDialog(), System.Windows.Forms.DialogResult)
		' DoEvents(False) lets pending window messages run after the modal dialog closes and
		' before the form is unloaded.
		DoEvents(False)
		If res = System.Windows.Forms.DialogResult.OK Then
			GUbis19 = DateToDateTimeDB((sF.dtBis.Value))
		End If
		sF.Unload()
		sF = Nothing
		If res = System.Windows.Forms.DialogResult.OK Then SelectStammValidTo = True
err_exit:
		Exit Function
err_:
		' On an exception the dialog is unloaded if it was created, and the function returns False
		' through err_exit.
		Display_ErrMsg(Err, "DEVICE2", "SelectStammValidTo", GUbis19, False)
		If sF IsNot Nothing Then
			sF.Unload()
			sF = Nothing
		End If
		Resume err_exit
	End Function

	''' <summary>
	''' Opens the search form in single-select mode, limited to unlocked type '0C' records with
	''' ST_S2 = -1 and a set ST_T1, and returns the chosen StammNr. The item data carries two
	''' trailing characters that are cut off: 123401 gives StammNr 1234. Item data of two characters
	''' or fewer is rejected. A loaded form is unloaded before and after.
	''' </summary>
	Private Function SelectStammForReplace(ByRef StammNr As Integer) As Boolean
		Dim res As System.Windows.Forms.DialogResult
		Dim s As String

		If searchstammF_loaded Then searchstammF.Unload()
		With searchstammF
			.Tag = "singleselect"
			.SearchFilter = "TransponderTyp='0C' and gesperrt=0 and ST_S2=-1 and not (ST_T1 is null)"
			.SearchFilterInfo = "[@] Hitag-S"
			res = .ShowDialog
			Call pause(100)
			If res = System.Windows.Forms.DialogResult.OK Then
				s = CStr(.lstFound.ItemData(.lstFound.ListIndex))
				If Len(s) > 2 Then
					StammNr = valI(Left(s, Len(s) - 2))
					SelectStammForReplace = True
				End If
			End If
		End With
		searchstammF.Unload()
	End Function

	''' <summary>
	''' Moves master record StammNr from its current transponder to tTyp2/tSNr8 in one transaction.
	''' It applies the updates and the history, blacklist and journal writes, sends 'DS' and 'ZU',
	''' then commits. Any failed step jumps to err_, which rolls back and returns False. Read
	''' failures at the start return False before anything changes.
	''' </summary>
	Private Function ReplaceTransponder(ByVal StammNr As Integer, ByVal tTyp2 As String, ByVal tSNr8 As String, ByVal KartenBezNft As String, ByVal CreateLockedCopy As Boolean, ByVal WriteToBlacklist As Boolean) As Boolean
		Dim sh As String
		Dim Journal As Boolean
		Dim InBlacklist As Boolean
		Dim BlacklistIsFull As Boolean
		Dim xName As String
		Dim xMandantNr As Integer

		Dim XTbl As String
		Dim XFeld As String
		Dim XBed As String
		Dim XOrdr As String
		Dim xSql As String
		Dim XFeldAnz As Integer
		Dim XSatzAnz As Integer
		Dim XSTab(,) As String
		Dim XSatzAnzPuffer As Integer
		Dim EndOfTable As Boolean
		Dim xStammZA As String
		Dim xTransponderTyp As String
		Dim xTransponderSNr As String
		Dim xTransponderLfdNr As String
		Dim Kartennummer As String
		Dim yName As String
		Dim yVorname As String
		Dim xStammNameVorname As String
		Dim yFeld1 As String
		Dim yFeld2 As String
		Dim yFeld3 As String
		Dim xGueltigVon As String
		Dim xGueltigBis As String
		Dim xStammSTA As Integer
		Dim xStammInd As Integer
		Dim yStammInd As String
		Dim yStammIndD As String
		Dim xStammT1 As String
		Dim xStammT2 As String
		Dim Bemerkung As String
		Dim Bemerkung2 As String
		Dim xStammNrNew As Integer
		Dim LastSqlError As Boolean
		' Committing first separates earlier work from the changes below, so the Rollback at err_
		' undoes only this replacement.
		If Not Commit() Then Exit Function

		' Reads 19 fields; XSTab columns 1–19 follow the XFeld order, so column 12 is ST_S1 and
		' column 19 is MandantNr.
		XTbl = "domtronic.Stamms"
		XFeld = "StammTyp,TransponderTyp,TransponderSNr,KartenNr,Name,Vorname,Feld1,Feld2,Feld3,Gueltig_von,Gueltig_bis,ST_S1,ST_S2,ST_I1,ST_I2,ST_T1,ST_T2,Bemerkung,MandantNr"
		XBed = WhereStammNr(StammNr)
		XOrdr = ""
		XFeldAnz = 19
		XSatzAnz = 1
		ReDim XSTab(XSatzAnz, XFeldAnz)
		If Not ReadXRowsXFields(XTbl, XFeld, XBed, XOrdr, XFeldAnz, XSatzAnz, XSTab, 0, XSatzAnzPuffer, EndOfTable, 0, 0) Then Exit Function
		If XSatzAnzPuffer = 0 Then Exit Function
		xStammZA = XSTab(1, 1)
		xTransponderTyp = XSTab(1, 2)
		xTransponderSNr = XSTab(1, 3)
		xTransponderLfdNr = xTransponderTyp & xTransponderSNr
		Kartennummer = XSTab(1, 4)
		yName = XSTab(1, 5)
		yVorname = XSTab(1, 6)
		xStammNameVorname = NameVorname(yName, yVorname)
		yFeld1 = XSTab(1, 7)
		yFeld2 = XSTab(1, 8)
		yFeld3 = XSTab(1, 9)
		' Date values keep only their first 19 characters before being reused in the UPDATE
		' statements.
		xGueltigVon = Mid(XSTab(1, 10), 1, 19)
		xGueltigBis = Mid(XSTab(1, 11), 1, 19)
		xStammSTA = valI(XSTab(1, 12))
		xStammInd = valI(XSTab(1, 13))
		' Empty columns become SQL literals for the copy below: ST_I1 becomes 0, and ST_I2, ST_T1
		' and ST_T2 become null.
		If XSTab(1, 14) = "" Then
			yStammInd = "0"
		Else
			yStammInd = XSTab(1, 14)
		End If
		If XSTab(1, 15) = "" Then
			yStammIndD = "null"
		Else
			yStammIndD = XSTab(1, 15)
		End If
		If XSTab(1, 16) = "" Then
			xStammT1 = "null"
		Else
			xStammT1 = Mid(XSTab(1, 16), 1, 19)
		End If
		If XSTab(1, 17) = "" Then
			xStammT2 = "null"
		Else
			xStammT2 = Mid(XSTab(1, 17), 1, 19)
		End If
		'Bemerkung
		sh = DateTimeDbToGr(DateTimeToDB()) & " : " & Format2(ELS_4.LG(1380), ELS_4.bediener) & vbLf
		Bemerkung = StringMaxChars((sh & XSTab(1, 18)), 400)
		'Bemerkung2
		sh = DateTimeDbToGr(DateTimeToDB()) & " : " & Format2(ELS_4.LG(1378), ELS_4.bediener) & vbLf
		Bemerkung2 = StringMaxChars((sh & XSTab(1, 18)), 400)
		'Mandant
		xMandantNr = valI(XSTab(1, 19))

		'************************
		'CreateLockedCopy
		'************************
		If CreateLockedCopy Then
			' Locked copy: Insert_Stamm_Dummy creates a record with the same name fields and
			' returns its number in xStammNrNew. The original then gets the new transponder, and
			' the copy gets the old transponder with gesperrt=1 and the original validity and
			' index values. The history entry names the copy.
			If Not Insert_Stamm_Dummy(xStammSTA, xStammZA, "FF", "", yName, yVorname, yFeld1, yFeld2, yFeld3, "", bediener, xMandantNr, xStammNrNew, False) Then GoTo err_

			sh = "TransponderTyp=" & AddHk(tTyp2)
			sh = sh & ",TransponderSNr=" & AddHk(tSNr8)
			sh = sh & ",KartenNr=" & EncloseOrNull(KartenBezNft)
			' ST_I2 of the original receives the old serial number as an integer. HitagSTrsProg
			' turns ST_I2 back into the four bytes it writes with Init_Lesernr 9 and 10 when no
			' replacement is running.
			sh = sh & ",ST_I2=" & CStr(valHexStrI(xTransponderSNr))
			sh = sh & ",Bemerkung=" & AddHk((Bemerkung))
			sh = sh & ",LetzteAenderung_am=now(*)"
			sh = sh & ",LetzteAenderung_von=" & AddHk((bediener))
			' XBed still holds the clause for StammNr here; it switches to xStammNrNew only for
			' the second UPDATE.
			xSql = using2S("update # set # ", "domtronic.Stamms", sh) & XBed

			xName = KartenName20(StammNr, Kartennummer, xStammNameVorname) & " : "
			sh = using2S(" # -> #", xTransponderTyp & "." & xTransponderSNr, tTyp2 & "." & tSNr8)
			xName = AddByComma(xName, Format2(ELS_4.LG(1378), sh))
			If Not SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", xName, xSql, 0, LastSqlError, bediener, xMandantNr, False) Then GoTo err_

			sh = "TransponderTyp=" & AddHk(xTransponderTyp)
			sh = sh & ",TransponderSNr=" & AddHk(xTransponderSNr)
			sh = sh & ",gesperrt=1"
			sh = sh & ",Gueltig_von = " & Convert_DateTime(xGueltigVon)
			sh = sh & ",Gueltig_bis = " & Convert_DateTime(xGueltigBis)
			sh = sh & ",ST_S1=" & CStr(xStammSTA)
			sh = sh & ",ST_S2=" & CStr(xStammInd)
			sh = sh & ",ST_I1=" & yStammInd
			sh = sh & ",ST_I2=" & yStammIndD
			sh = sh & ",ST_T1=" & Convert_DateTime(xStammT1)
			sh = sh & ",ST_T2=" & Convert_DateTime(xStammT2)
			sh = sh & ",Bemerkung=" & AddHk(Bemerkung2)
			XBed = WhereStammNr(xStammNrNew)
			xSql = using2S("update # set # ", "domtronic.Stamms", sh) & XBed

			xName = KartenName20(xStammNrNew, Kartennummer, xStammNameVorname) & " : "
			xName = AddByComma(xName, using1I(ELS_4.LG(589), 1))
			If Not SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", xName, xSql, 0, LastSqlError, bediener, xMandantNr, False) Then GoTo err_

			sh = StringMaxChars("[" & CheckSql(LG(1379), True) & "] " & yName, 40)
			If Not Write_StammHistory(xTransponderLfdNr, "", sh, yVorname, xStammNrNew, xStammZA, 0, bediener, xMandantNr, False) Then GoTo err_
		Else
			' No copy: a history entry for the old transponder is written first, with type.serial
			' plus a localized tag as name and the old name in brackets. The name is cut to 38
			' characters so the bracketed text stays within 40. The original record is then
			' updated as above.
			yName = xTransponderTyp & "." & xTransponderSNr & " " & AddHdLR(CheckSql(LG(1379), True))
			yVorname = "(" & StringMaxChars(xStammNameVorname, 38) & ")"
			If Not Write_StammHistory(xTransponderLfdNr, "", yName, yVorname, 0, xStammZA, 0, bediener, xMandantNr, False) Then GoTo err_

			sh = "TransponderTyp=" & AddHk(tTyp2)
			sh = sh & ",TransponderSNr=" & AddHk(tSNr8)
			sh = sh & ",KartenNr=" & EncloseOrNull(KartenBezNft)
			sh = sh & ",ST_I2=" & CStr(valHexStrI(xTransponderSNr))
			sh = sh & ",Bemerkung=" & AddHk((Bemerkung))
			sh = sh & ",LetzteAenderung_am=now(*)"
			sh = sh & ",LetzteAenderung_von=" & AddHk((bediener))
			xSql = using2S("update # set # ", "domtronic.Stamms", sh) & XBed

			xName = KartenName20(StammNr, Kartennummer, xStammNameVorname) & " : "
			sh = using2S("# -> #", xTransponderTyp & "." & xTransponderSNr, tTyp2 & "." & tSNr8)
			xName = AddByComma(xName, Format2(ELS_4.LG(1378), sh))
			If Not SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", xName, xSql, 0, LastSqlError, bediener, xMandantNr, False) Then GoTo err_
		End If

		' Writes the history row for the changed record in both variants.
		If Not Write_StammHistory_X(StammNr, bediener, False) Then GoTo err_

		' With WriteToBlacklist, the old transponder goes onto the blacklist, and a full list adds
		' a note to the journal text. Without it, an old transponder that is already blacklisted
		' aborts and rolls back.
		If WriteToBlacklist Then
			If Not Write_StammBlacklisted(xTransponderLfdNr, xStammInd, 0, xStammNameVorname, xStammT1, xStammT2, True, BlacklistIsFull, bediener, xMandantNr, False) Then GoTo err_
			Journal = Not BlacklistIsFull
			sh = using1S(ELS_4.LG(1419), ELS_4.LG(70))
		Else
			sh = using1S(ELS_4.LG(1419), ELS_4.LG(1420))
			BlacklistIsFull = Get_StammBlacklisted(xTransponderLfdNr, InBlacklist)
			If InBlacklist Then GoTo err_
		End If
		If BlacklistIsFull Then
			sh = Format2(sh, ELS_4.LG(1421) & "!")
		End If

		'Journal
		If CreateLockedCopy Then
			' The journal line names the locked copy when one was made; otherwise it names the
			' original record plus the old type.serial.
			xName = KartenName20(xStammNrNew, Kartennummer, xStammNameVorname) & " : "
		Else
			xName = KartenName20(StammNr, Kartennummer, xStammNameVorname) & " : "
			xName = Format2(xName, xTransponderTyp & "." & xTransponderSNr) & " : "
		End If
		xName = AddByComma(xName, sh)
		If Not Write_Journal("O", TBL_STAMMSATZ, "", xName, bediener, xMandantNr, False) Then GoTo err_

		'*********************
		'Senden: 'DS' + 'ZU'
		'*********************
		sh = xTransponderLfdNr & StringMaxChars(xStammNameVorname, 20)
		' Online notification: 'DS' carries the old type and serial plus up to 20 name characters,
		' then 'ZU' names StammNr. Both sends come before the final Commit, so a failed send rolls
		' the database back.
		If Not Send_OnlineCmd("DS", 0, 0, sh, False, 0, False) Then GoTo err_
		Journal = False
		If Not Send_OnlineCmd("ZU", 0, StammNr, "0", False, 0, Journal) Then GoTo err_

		If Not Commit() Then GoTo err_
		ReplaceTransponder = True
		Exit Function
err_:
		Rollback()
	End Function

	''' <summary>
	''' Programs a type '0C' transponder at the tagged reader (type '33' or '35') with header,
	''' group-ID and single-ID blocks. The order is fixed: read with 'S'; check type, authentication
	''' and client; optionally replace; refuse locked records; pick the end date; prepare index and
	''' replacement ID; write the header, then the ID blocks; read again. Failed commands or reads
	''' end silently, and DOMTransponder builder failures show the failing call.
	''' </summary>
	Public Sub HitagSTrsProg(ByVal DeviceNr As Integer)
		Dim DbError As Boolean
		Dim GruppenIDsCount As Integer
		Dim LastSqlError As Boolean
		Dim xStammNrNew As Integer
		Dim Schlussphase As Boolean
		Dim WasBlacklisted As Boolean
		Dim yStammNrOther As Integer
		Dim SingleIDsCount As Integer
		Dim yMandantNr As Integer
		Dim StammNr As Integer
		Dim yDeviceNr As Integer
		Dim CreateLockedCopy As Boolean
		Dim SysScan_Ja_Nein As Boolean
		Dim BlockOK As Boolean
		Dim WriteTrsOpen As Boolean
		Dim burst As Boolean
		Dim abortit As Boolean
		Dim SperrCode As Boolean

		Dim dx As AES128
		Dim bRet As Byte
		Dim BlacklistDate As String
		Dim Init_Lesernr As Integer
		Dim Header32 As String
		Dim xData As String
		Dim GrpBlock20(19) As Byte
		Dim Header16(15) As Byte
		Dim cmd As String
		Dim y10 As String
		Dim trs As GenTrsData.DOMTransponder
		Dim errC As String
		Dim xAreaIdx As Integer
		Dim gru_array(,) As Integer
		Dim gr As Integer
		Dim y As Double
		Dim yGueltigBis As String
		Dim GueltigBis As String
		Dim X1 As Double
		Dim xGueltigVon As String
		Dim GueltigVon As String
		Dim idx As Integer
		Dim idx3 As Integer
		Dim y4() As Integer
		Dim yStammNrObsolete As Integer
		Dim idx2 As Integer
		Dim KartenNrNew As String
		Dim StammKartenNr As String
		Dim errM As String
		Dim MandantOK As Boolean
		Dim sResp As String
		Dim up As Byte
		Dim SFunction2 As String
		Dim xSingleIDFailedArrayCount As Integer
		Dim nonauthd_singl_array(,) As Integer
		Dim nonauthd_array(,) As Integer
		Dim se As Integer
		Dim KartenNr2 As String
		Dim xKartenTyp As String
		Dim errT As String
		Dim AuthMode2 As String
		Dim TrsSNr8 As String
		Dim ReplacedID10 As String
		Dim TrsTyp2 As String
		Dim ReplacedID14 As String
		Dim byTT(3) As Byte
		Dim M3ID_Neu(3) As Byte
		BlacklistDate = ""
		KartenNrNew = ""
		xData = ""
		' Requires indexed or intelligent mode; otherwise the routine only beeps.
		If (PRO_TRSMODE_INDIZIERT = False) And (PRO_TRSMODE_INTELLIGENT = False) Then
			BeepZ()
			Exit Sub
		End If
		' Resolves the tagged device; every later command goes to DEVICE1.xdevice(1).
		DEVICE1.Get_TaggedDevices(CStr(DeviceNr), yDeviceNr, burst, abortit, DbError, False)
		If DbError Or (yDeviceNr = 0) Then Exit Sub
		Dim ProgEnabled As Boolean
		Dim x As Integer
		Dim E As Integer
		Dim XFeld As String
		Dim yName As String
		Dim xSql As String
		Dim XTbl As String
		Dim XBed As String
		Dim xValue As String
		Dim GruppenNr2 As Integer
		Dim GrpIDs(,) As Byte
		Dim SglIDs(,,) As Byte
		Dim xIndex As MsgBoxResult
		Dim errorstring As String
		Dim K6Neu As String
		Dim dg_gueltig() As Byte
		Dim datastream() As Byte
		Dim byAN() As Byte
		Dim sids() As GenTrsData.SINGLE_ID
		Dim xKartenBez As String
		Dim yCount As Integer
		Dim xName As String
		Dim sh As String
		' Only types '33' and '35' are accepted. ProgEnabled means all ID blocks are sent in one
		' bulk write; it applies only to '35' and is switched off by HitagSBlockProg=1 in the ini
		' file. In debug mode, any value other than '1' is written back as '0'.
		With DEVICE1.xdevice(1)
			If (.DeviceTyp.Value <> "33") And (.DeviceTyp.Value <> "35") Then
				BeepZ()
				Exit Sub
			End If
			ProgEnabled = (.DeviceTyp.Value <> "33")
			If ProgEnabled Then
				xValue = SearchIniString(ELS4_Inifile, "Settings", "HitagSBlockProg", "")
				If xValue = "1" Then
					ProgEnabled = False
				ElseIf DO_DEBUGMODE Then
					Call WriteIniString(ELS4_Inifile, "Settings", "HitagSBlockProg", "0")
				End If
			End If
		End With
		' Each round sends 'S' twice and keeps the second reply; a 16-character reply means a
		' transponder was read. The first miss asks the user to present a transponder, and Cancel
		' exits. The second miss shows a final message and exits.
		Do
			'**********************************************
			'HitagS: Senden: 'S'
			'**********************************************
			cmd = "S"
			sResp = ""
			For idx = 1 To 2
				If Not DC.Send_DalbeVio(DEVICE1.xdevice(1).IP_Adresse, DEVICE1.xdevice(1).IP_Port, DEVICE1.xdevice(1).DeviceTyp.Value, DEVICE1.xdevice(1).DeviceSNr.Value, DEVICE1.xdevice(1).DeviceDesc, cmd, 0, 2, burst, sResp) Then Exit Sub
			Next
			If Len(sResp) = 16 Then Exit Do
			If Schlussphase Then
				errM = LG(1387)
				Call MsgBox1(errM, MsgBoxStyle.Information, "")
				Exit Sub
			End If
			errM = Format2(LG(1386), STAMM1.xTransponderDesc(6))
			xIndex = MsgBox1(errM, MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, "")
			If xIndex = MsgBoxResult.Cancel Then Exit Sub
			Schlussphase = True
		Loop
		' Reply layout: characters 5–6 are the transponder type, 7–14 the serial number, and 15–16
		' the authentication mode.
		TrsTyp2 = Mid(sResp, 5, 2)
		TrsSNr8 = Mid(sResp, 7, 8)
		AuthMode2 = Mid(sResp, 15, 2)
		' Any type other than '0C' is refused with its description. Types with no known
		' description get a raw '<Unknown transponder: ...>' message.
		If TrsTyp2 <> "0C" Then
			Select Case TrsTyp2
				Case "00"
					errT = STAMM1.xTransponderDesc(1)
				Case "01"
					errT = STAMM1.xTransponderDesc(2)
				Case "02"
					errT = STAMM1.xTransponderDesc(3)
				Case "03"
					errT = STAMM1.xTransponderDesc(4)
				Case "2A"
					errT = STAMM1.xTransponderDesc(7)
				Case "2B"
					errT = STAMM1.xTransponderDesc(8)
				Case Else
					errM = using2S("<Unknown transponder: '#.#'>", TrsTyp2, TrsSNr8)
					Call MsgBox1(errM, MsgBoxStyle.Exclamation, "")
					Exit Sub
			End Select
			errM = Format2(LG(1262), using1S(ELS_4.LG(188), AddHk(errT)))
			Call MsgBox1(errM, MsgBoxStyle.Exclamation, "")
			Exit Sub
		End If
		' Hitag-S Transponder erkannt
		If AuthMode2 <> hex0(1, 2) Then
			errT = "Transponder not in authentication mode"
			errM = Format2(LG(1262), errT)
			Call MsgBox1(errM, MsgBoxStyle.Exclamation, "")
			Exit Sub
		End If
		xKartenTyp = ""
		StammKartenNr = ""
		KartenNr2 = ""
		ReplacedID14 = ""
		ReplacedID10 = ""
		' Known transponder with a client selection active and a different client on the record: a
		' record without a client (0) may continue if Check_MandantenStamm allows it, with an
		' information message. Any other mismatch aborts.
		If STAMM1.Get_StammInfo("", AddHk(TrsTyp2), AddHk(TrsSNr8), StammNr, xKartenTyp, StammKartenNr, KartenNr2, SperrCode, yMandantNr) Then
			If mandant.MandantSel Then
				If yMandantNr <> mandant.MandantNr Then
					errorstring = TrsTyp2 & "." & TrsSNr8
					yName = STAMM1.Get_KartenName20(StammNr)
					If yMandantNr = 0 Then
						MandantOK = MANDANT1.Check_MandantenStamm(StammNr, yMandantNr, mandant.MandantNr, DbError)
						If DbError Then Exit Sub
						If MandantOK Then
							errM = using2S(LG(1106), errorstring, yName)
							Call MsgBox1(errM, MsgBoxStyle.Information, "")
						Else
							errM = "(" & using2S(LG(1106), errorstring, yName) & ")" & vbCrLf
							errM = errM & vbCrLf & using1I(LG(874), mandant.MandantNr) & " " & LG(321)
							errM = errM & vbCrLf & LG(1262)
							Call MsgBox1(errM, MsgBoxStyle.Exclamation, "")
							Exit Sub
						End If
					Else
						errM = using2S(LG(304), errorstring, yName)
						errM = errM & vbCrLf & LG(1262)
						Call MsgBox1(errM, MsgBoxStyle.Exclamation, "")
						Exit Sub
					End If
				End If
			End If
		Else
			' Unknown transponder: a SQL error ends silently. Only intelligent mode offers to put
			' this transponder onto an existing record. If a blacklist entry exists, the message
			' includes its DeInitialisiert state (0 or 1).
			If DATABASE.LastSqlError <> 0 Then Exit Sub
			errM = using1S(LG(1293), TrsTyp2 & "." & TrsSNr8)
			If PRO_TRSMODE_INTELLIGENT = False Then
				Call MsgBox1(errM, MsgBoxStyle.Exclamation, "")
				Exit Sub
			End If
			XTbl = "domtronic.Stamm_Blacklist"
			XFeld = "DeInitialisiert"
			XBed = "where TransponderTypSNr=" & AddHk(TrsTyp2 & TrsSNr8)
			xValue = ELS_4.Get_Field(XTbl, XFeld, XBed, DbError, False)
			If DbError Then Exit Sub
			If xValue <> "" Then
				If xValue = "0" Then
					errM = Format2(errM & vbCrLf, LG(1393))
				ElseIf xValue = "1" Then
					errM = Format2(errM & vbCrLf, LG(1394))
				End If
			End If
			errM = errM & vbCrLf & StringS("_", 92) & Space(10) & vbCrLf & vbCrLf
			errM = errM & LG(1395) & vbCrLf
			errM = Format2(errM, LG(1396))
			If MsgBox1(errM, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Ok Then Exit Sub
			' After the user picks a record, 'Y' with Init_Lesernr 8 returns the value that
			' Build_DOM_LfdNr turns into the new card number. The chosen record's current type and
			' serial are read into ReplacedID14 and ReplacedID10 and must still resolve to a
			' record.
			If Not SelectStammForReplace(StammNr) Then Exit Sub

			cmd = "Y"
			Init_Lesernr = 8
			K6Neu = ""
			If Not DC.Send_DalbeVio(DEVICE1.xdevice(1).IP_Adresse, DEVICE1.xdevice(1).IP_Port, DEVICE1.xdevice(1).DeviceTyp.Value, DEVICE1.xdevice(1).DeviceSNr.Value, DEVICE1.xdevice(1).DeviceDesc, cmd, Init_Lesernr, 2, burst, K6Neu) Then
				Exit Sub
			End If
			KartenNrNew = Build_DOM_LfdNr(K6Neu)
			ReplacedID14 = STAMM1.Get_TransponderTyp(StammNr, DbError)
			If DbError Then Exit Sub
			ReplacedID10 = STAMM1.Get_TransponderSNr(StammNr, DbError)
			If DbError Then Exit Sub
			If Not STAMM1.Get_StammInfo("", AddHk(ReplacedID14), AddHk(ReplacedID10), xStammNrNew, xKartenTyp, StammKartenNr, KartenNr2, SperrCode, yMandantNr) Then
				If DATABASE.LastSqlError <> 0 Then Exit Sub
				errM = using1I(LG(518), StammNr)
				Call MsgBoxDbg(errM, MsgBoxStyle.Exclamation, "")
				Exit Sub
			End If
			errM = LG(1397) & vbCrLf
			errM = Format2(errM, LG(1398))
			' Cancel aborts, and Yes requests a locked copy of the old transponder; any other
			' answer continues without a copy. WriteTrsOpen, passed as WriteToBlacklist, and
			' SysScan_Ja_Nein mark the replacement path from here on.
			Select Case MsgBox1(errM, MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, "")
				Case MsgBoxResult.Cancel
					Exit Sub
				Case MsgBoxResult.Yes
					CreateLockedCopy = True
			End Select
			WriteTrsOpen = True
			SysScan_Ja_Nein = True
		End If
		' A locked record (gesperrt <> 0) is refused. In intelligent mode without a replacement,
		' block 1 at address 16 is first overwritten with 32 zero characters, and the message says
		' so.
		yName = STAMM1.KartenName(StammNr, StammKartenNr, KartenNr2)
		XTbl = "domtronic.Stamms"
		XBed = STAMM1.WhereStammNr(StammNr)
		XFeld = "gesperrt"
		idx = ELS_4.Get_Result(XTbl, XFeld, XBed, DbError)
		If DbError Then Exit Sub
		If idx <> 0 Then
			errT = using1S(LG(1388), yName)
			errM = Format2(LG(1262), errT)
			If PRO_TRSMODE_INTELLIGENT And (SysScan_Ja_Nein = False) Then
				cmd = "Z8"
				Call DC.dalbevio.Set_EpromAddr(16, -1)
				Call DC.dalbevio.Set_EpromHexBuf(StringS("0", 32))
				Init_Lesernr = 1
				If Not DC.Send_DalbeVio(DEVICE1.xdevice(1).IP_Adresse, DEVICE1.xdevice(1).IP_Port, DEVICE1.xdevice(1).DeviceTyp.Value, DEVICE1.xdevice(1).DeviceSNr.Value, DEVICE1.xdevice(1).DeviceDesc, cmd, Init_Lesernr, 2, burst, sResp) Then Exit Sub
				errM = Format2(errM & vbCrLf, LG(1389))
			End If
			Call MsgBox1(errM, MsgBoxStyle.Exclamation, "")
			Exit Sub
		End If
		' GueltigVon keeps 19 characters for the dialog, and its first 16 go through
		' ShortDateTimeDbToDouble into X1. The user must confirm an end date in
		' SelectStammValidTo, and that result is converted the same way into y.
		XFeld = "Gueltig_von"
		xValue = ELS_4.Get_Field(XTbl, XFeld, XBed, DbError, False)
		If DbError Then Exit Sub
		GueltigVon = Mid(xValue, 1, 19)
		xGueltigVon = Mid(xValue, 1, 16)
		X1 = ShortDateTimeDbToDouble(xGueltigVon)
		XFeld = "Gueltig_bis"
		xValue = ELS_4.Get_Field(XTbl, XFeld, XBed, DbError, False)
		If DbError Then Exit Sub
		GueltigBis = Mid(xValue, 1, 19)
		If SelectStammValidTo(GueltigVon, GueltigBis) = False Then Exit Sub
		yGueltigBis = Mid(GueltigBis, 1, 16)
		y = ShortDateTimeDbToDouble(yGueltigBis)
		' ST_I1 is formatted by hex0(idx, 8), and its first two characters form the S-function
		' byte; if hex0 yields '12000000', the byte is parsed from '12'.
		XFeld = "ST_I1"
		idx = ELS_4.Get_Result(XTbl, XFeld, XBed, DbError)
		If DbError Then Exit Sub
		xValue = hex0(idx, 8)
		SFunction2 = Mid(xValue, 1, 2)
		' The four replacement-ID bytes come from the old serial during a replacement, otherwise
		' from ST_I2, where 0 is first turned into -1. Each pair of characters is parsed as one
		' hex byte: '1A2B3C4D' gives 1A, 2B, 3C and 4D.
		If SysScan_Ja_Nein Then
			M3ID_Neu(0) = valHexStrB(Mid(ReplacedID10, 1, 2))
			M3ID_Neu(1) = valHexStrB(Mid(ReplacedID10, 3, 2))
			M3ID_Neu(2) = valHexStrB(Mid(ReplacedID10, 5, 2))
			M3ID_Neu(3) = valHexStrB(Mid(ReplacedID10, 7, 2))
		Else
			XFeld = "ST_I2"
			idx = ELS_4.Get_Result(XTbl, XFeld, XBed, DbError)
			If DbError Then Exit Sub
			If idx = 0 Then idx = -1
			xValue = hex0(idx, 8)
			M3ID_Neu(0) = valHexStrB(Mid(xValue, 1, 2))
			M3ID_Neu(1) = valHexStrB(Mid(xValue, 3, 2))
			M3ID_Neu(2) = valHexStrB(Mid(xValue, 5, 2))
			M3ID_Neu(3) = valHexStrB(Mid(xValue, 7, 2))
		End If
		' Index normalisation, where -2 means a new index must be assigned. In intelligent mode
		' any value other than -1 becomes -2. In indexed mode values outside 0–31999 become -2.
		yStammNrObsolete = STAMM1.Get_StammIndexNr(StammNr, DbError)
		If DbError Then Exit Sub
		If yStammNrObsolete <> -2 Then
			If PRO_TRSMODE_INTELLIGENT Then
				If yStammNrObsolete <> -1 Then yStammNrObsolete = -2
			Else
				If (PRO_TRSMODE_INDIZIERT) Then
					If (yStammNrObsolete < 0) Or (yStammNrObsolete > 31999) Then yStammNrObsolete = -2
				End If
			End If
		End If
		' Commits pending work before the header is built and a new index may be taken.
		If Commit() = False Then Exit Sub

		'***************
		'Header-Block mit Hitag-S-Parametern
		'***************
		trs = New GenTrsData.DOMTransponder
		errC = ""
		' Each DOMTransponder setter returns 1 on success. Any other value stores the call name in
		' errC and jumps to trs_error.
		With trs
			bRet = .SetHeaderVersion(0)
			If bRet <> 1 Then
				errC = "SetHeaderVersion(0)"
				GoTo trs_error
			End If
			bRet = .SetIntelliConfig(PRO_TRSCONFIG)
			If bRet <> 1 Then
				errC = using1I("SetIntelliConfig(#)", PRO_TRSCONFIG)
				GoTo trs_error
			End If
			bRet = .SetTZLimiter(0)
			If bRet <> 1 Then
				errC = "SetTZLimiter(0)"
				GoTo trs_error
			End If

			' The transponder serial is split into four bytes like the replacement ID, and byTT is
			' reused for every ID block below.
			byTT(0) = valHexStrB(Mid(TrsSNr8, 1, 2))
			byTT(1) = valHexStrB(Mid(TrsSNr8, 3, 2))
			byTT(2) = valHexStrB(Mid(TrsSNr8, 5, 2))
			byTT(3) = valHexStrB(Mid(TrsSNr8, 7, 2))

			.SetTransponder(byTT)
			bRet = .SetAuthMode(1)
			If bRet <> 1 Then
				errC = "SetAuthMode(1)"
				GoTo trs_error
			End If

			up = valHexStrB(SFunction2)
			bRet = .SetSFunction(up)
			If bRet <> 1 Then
				errC = using1S("SetSFunction(0x#)", SFunction2)
				GoTo trs_error
			End If
			' PRO_Insert_Gueltig fills five bytes per date: the start uses X1 with True, and the
			' end uses y with False.
			dg_gueltig = New Byte(4) {}
			Call DC.dalbevio.PRO_Insert_Gueltig(X1, True, 0, dg_gueltig)
			bRet = .SetValidFrom(dg_gueltig(0), dg_gueltig(1), dg_gueltig(2), dg_gueltig(3), dg_gueltig(4))
			If bRet <> 1 Then
				errC = using1S("SetValidFrom(#)", CStr(X1))
				GoTo trs_error
			End If
			Call DC.dalbevio.PRO_Insert_Gueltig(y, False, 0, dg_gueltig)
			bRet = .SetValidTo(dg_gueltig(0), dg_gueltig(1), dg_gueltig(2), dg_gueltig(3), dg_gueltig(4))
			If bRet <> 1 Then
				errC = using1S("SetValidTo(#)", CStr(y))
				GoTo trs_error
			End If
			' The last two bytes of the encoded end are written into characters 12–13 and 15–16 of
			' GueltigBis. The end date saved by Update_Stamm_T1T2 and shown later therefore
			' matches the encoded value.
			Mid(GueltigBis, 12, 2) = str0(dg_gueltig(3), 2)
			Mid(GueltigBis, 15, 2) = str0(dg_gueltig(4), 2)
			' ANLAGEN_NR as six characters from str0 is split into three pairs, each read as hex:
			' '123456' gives 12, 34 and 56.
			xValue = str0(ANLAGEN_NR, 6)
			byAN = New Byte(2) {}
			byAN(0) = valHexStrB(Mid(xValue, 1, 2))
			byAN(1) = valHexStrB(Mid(xValue, 3, 2))
			byAN(2) = valHexStrB(Mid(xValue, 5, 2))
			bRet = .SetObjectID(byAN)
			If bRet <> 1 Then
				errC = using1S("SetObjectID(0x#)", xValue)
				GoTo trs_error
			End If

			' New index needed: indexed mode takes the next free number from STAMM1, and -1 (none
			' of the 32000 free) aborts; intelligent mode uses -1. BlockOK records that ST_S2 must
			' be saved after the first block write.
			If yStammNrObsolete = -2 Then
				If PRO_TRSMODE_INDIZIERT Then
					yStammNrObsolete = STAMM1.Get_NextFreeStammIndexNr(False, DbError)
					If DbError Then Exit Sub
					If yStammNrObsolete = -1 Then
						xValue = using1I(LG(1390), 32000)
						errM = Format2(LG(1262), xValue)
						Call MsgBox1(errM, MsgBoxStyle.Exclamation, "")
						Exit Sub
					End If
				Else
					yStammNrObsolete = -1
				End If
				BlockOK = True
			End If

			' The index becomes two bytes from hex0 of at least 0, so -1 is stored as 0. Index 300
			' gives '012C', that is bytes 01 and 2C.
			datastream = New Byte(1) {}
			xValue = hex0(MaxI(0, yStammNrObsolete), 4)
			datastream(0) = valHexStrB(Mid(xValue, 1, 2))
			datastream(1) = valHexStrB(Mid(xValue, 3, 2))

			bRet = .SetIndexedID(datastream)
			If bRet <> 1 Then
				errC = using1S("SetIndexedID(0x#)", xValue)
				GoTo trs_error
			End If

			' The 16-byte header is encrypted in place with ProKey and rendered as 32 hex
			' characters in Header32. In intelligent mode, the first block-1 write sends 32 zeros
			' instead; the real header follows only after all ID blocks.
			bRet = .CreateDomHeaderFromTransponder(Header16)
			If bRet <> 1 Then
				errC = "CreateDomHeaderFromTransponder()"
				GoTo trs_error
			End If

			dx = New AES128
			dx.Encrypt4(Header16, dx.ProKey(False), 10)
			xValue = ""
			For idx = 0 To 15
				xValue = xValue & hex0(Header16(idx), 2)
			Next
			Header32 = xValue
			If PRO_TRSMODE_INTELLIGENT Then
				xValue = StringS("0", 32)
			End If
		End With
		' First write: block 1 at address 16 via 'Z8'. On failure, an index taken in indexed mode
		' is rolled back.
		cmd = "Z8"
		Call DC.dalbevio.Set_EpromAddr(16, -1)
		Call DC.dalbevio.Set_EpromHexBuf(xValue)
		Init_Lesernr = 1
		If Not DC.Send_DalbeVio(DEVICE1.xdevice(1).IP_Adresse, DEVICE1.xdevice(1).IP_Port, DEVICE1.xdevice(1).DeviceTyp.Value, DEVICE1.xdevice(1).DeviceSNr.Value, DEVICE1.xdevice(1).DeviceDesc, cmd, Init_Lesernr, 2, burst, sResp) Then
			If PRO_TRSMODE_INDIZIERT And BlockOK Then
				DATABASE.Rollback()
			End If
			Exit Sub
		End If

		' Saves the new index in ST_S2 with a history text; the displayed number is the index plus
		' 1.
		If BlockOK Then
			xValue = STAMM1.Get_KartenName20(StammNr) & " : " & LG(1376)
			If PRO_TRSMODE_INDIZIERT Then
				xValue = Format2(xValue, using1I(LG(1374), yStammNrObsolete + 1))
			End If
			If Not STAMM1.Update_StammFeldX(StammNr, "ST_S2", CStr(yStammNrObsolete), xValue, bediener, False) Then
				DATABASE.Rollback()
				Exit Sub
			End If
			If Commit() = False Then Exit Sub
		End If
		' Indexed mode writes only OBJECT_PWD as block 11 with 'Z' at address 4 and leaves
		' nonauthd_array with bound 0. It then goes straight to the final read and success
		' message.
		If PRO_TRSMODE_INDIZIERT Then
			cmd = "Z"
			Call DC.dalbevio.Set_EpromAddr(4, -1)
			xValue = hex0(OBJECT_PWD, 8)
			Call DC.dalbevio.Set_EpromHexBuf(xValue)
			Init_Lesernr = 11
			If Not DC.Send_DalbeVio(DEVICE1.xdevice(1).IP_Adresse, DEVICE1.xdevice(1).IP_Port, DEVICE1.xdevice(1).DeviceTyp.Value, DEVICE1.xdevice(1).DeviceSNr.Value, DEVICE1.xdevice(1).DeviceDesc, cmd, Init_Lesernr, 2, burst, sResp) Then Exit Sub
			ReDim nonauthd_array(0, 0)
		Else
			' Intelligent mode first gives a group ID to every type 'FF' device that has readers
			' attached. It then writes the replacement ID as block 9, its bitwise inverse as block
			' 10 (1A becomes E5) and OBJECT_PWD as block 11.
			PRO_CheckGroupIDs(DbError)
			If DbError Then Exit Sub
			cmd = "Z"
			Call DC.dalbevio.Set_EpromAddr(4, -1)
			xValue = hex0(M3ID_Neu(0), 2) & hex0(M3ID_Neu(1), 2) & hex0(M3ID_Neu(2), 2) & hex0(M3ID_Neu(3), 2)
			Call DC.dalbevio.Set_EpromHexBuf(xValue)
			Init_Lesernr = 9
			If Not DC.Send_DalbeVio(DEVICE1.xdevice(1).IP_Adresse, DEVICE1.xdevice(1).IP_Port, DEVICE1.xdevice(1).DeviceTyp.Value, DEVICE1.xdevice(1).DeviceSNr.Value, DEVICE1.xdevice(1).DeviceDesc, cmd, Init_Lesernr, 2, burst, sResp) Then Exit Sub
			xValue = hex0(M3ID_Neu(0) Xor &HFF, 2) & hex0(M3ID_Neu(1) Xor &HFF, 2) & hex0(M3ID_Neu(2) Xor &HFF, 2) & hex0(M3ID_Neu(3) Xor &HFF, 2)
			Call DC.dalbevio.Set_EpromHexBuf(xValue)
			Init_Lesernr = 10
			If Not DC.Send_DalbeVio(DEVICE1.xdevice(1).IP_Adresse, DEVICE1.xdevice(1).IP_Port, DEVICE1.xdevice(1).DeviceTyp.Value, DEVICE1.xdevice(1).DeviceSNr.Value, DEVICE1.xdevice(1).DeviceDesc, cmd, Init_Lesernr, 2, burst, sResp) Then Exit Sub
			xValue = hex0(OBJECT_PWD, 8)
			Call DC.dalbevio.Set_EpromHexBuf(xValue)
			Init_Lesernr = 11
			If Not DC.Send_DalbeVio(DEVICE1.xdevice(1).IP_Adresse, DEVICE1.xdevice(1).IP_Port, DEVICE1.xdevice(1).DeviceTyp.Value, DEVICE1.xdevice(1).DeviceSNr.Value, DEVICE1.xdevice(1).DeviceDesc, cmd, Init_Lesernr, 2, burst, sResp) Then Exit Sub
			If SysScan_Ja_Nein Then
				' The database swap for a replacement runs only after blocks 9–11 are written;
				' afterwards the new card number names the record in messages.
				If ReplaceTransponder(StammNr, TrsTyp2, TrsSNr8, KartenNrNew, CreateLockedCopy, WriteTrsOpen) = False Then Exit Sub
				StammKartenNr = KartenNrNew
				yName = STAMM1.KartenName(StammNr, StammKartenNr, KartenNr2)
			End If
			'*****************************************************
			'Gruppenrechte-Array
			gr = Get_MaxGroupIDs()
			' PRO_GetDeviceRechte fills gru_array rows as (group ID, handheld device, time zone)
			' and nonauthd_singl_array rows as (device, time zone). It returns the number of
			' rights that fit in no slot.
			se = Get_MaxSingleIDs()
			ReDim gru_array(gr, 2)
			ReDim nonauthd_singl_array(se, 1)
			ReDim nonauthd_array(0, 0)
			xSingleIDFailedArrayCount = PRO_GetDeviceRechte(StammNr, gr, se, gru_array, nonauthd_singl_array, nonauthd_array, GruppenIDsCount, SingleIDsCount, DbError, Nothing)
			If DbError Then Exit Sub
			' Block numbers count up from 3, group blocks first and then single blocks.
			' Configuration 0 uses 13 group blocks (3–15). Configuration 1 uses 8 group and 5
			' single blocks (3–10, 11–15). Configuration 2 uses 4 group and 9 single blocks (3–6,
			' 7–15).
			Init_Lesernr = 3
			' GroupIDs
			If gr <> 0 Then
				' Group slots are laid out 20 per block: group g goes to block (g-1)\20+1 at
				' position (g-1) Mod 20, so group 46 lands in block 3 at position 5. Each slot
				' holds the time zone, and unused slots stay 0.
				x = gr \ 20
				ReDim GrpIDs(x, 19)
				If GruppenIDsCount > 0 Then
					ReDim y4(GruppenIDsCount)
					' Entries are processed in the order that SortIntegerArray returns in y4; in
					' debug mode the list is shown.
					SortIntegerArray(0, GruppenIDsCount, gru_array, y4, False)
					errM = "BEREICH-ID - ZE" & vbCrLf & StringS("-", 20) & vbCrLf
					For idx = 1 To GruppenIDsCount
						idx3 = y4(idx)
						xAreaIdx = gru_array(idx3, 0) - 1
						GruppenNr2 = gru_array(idx3, 2)
						If DO_DEBUGMODE Then
							xValue = DEVICE1.Get_DeviceDesc(CStr(gru_array(idx3, 1)), DbError)
							If DbError Then Exit Sub
							errM = errM & CStr(xAreaIdx) & " - " & Format2(CStr(GruppenNr2), xValue) & vbCrLf
						End If
						idx2 = xAreaIdx \ 20 + 1
						E = xAreaIdx Mod 20
						GrpIDs(idx2, E) = CByte(GruppenNr2)
					Next
					If DO_DEBUGMODE Then
						Call MsgBox1(errM, MsgBoxStyle.Information, "DEBUG")
					End If
				End If
				cmd = "Z8"
				Call DC.dalbevio.Set_EpromAddr(16, -1)
				' Each block is built, encrypted like the header, and then either appended to
				' xData for the bulk write or sent at once with 'Z8' under its block number.
				For idx2 = 1 To x
					For idx = 0 To 19
						GrpBlock20(idx) = GrpIDs(idx2, idx)
					Next
					Array.Clear(Header16, 0, 16)
					bRet = trs.CreateGroupIDsBlock(GrpBlock20, Header16, CByte(Init_Lesernr), byTT)
					If bRet <> 1 Then
						errC = using1I("CreateGroupIDsBlock(#)", Init_Lesernr)
						GoTo trs_error
					End If
					dx.Encrypt4(Header16, dx.ProKey(False), 10)
					xValue = ""
					For idx = 0 To 15
						xValue = xValue & hex0(Header16(idx), 2)
					Next
					If ProgEnabled Then
						xData = xData & xValue
					Else
						Call DC.dalbevio.Set_EpromHexBuf(xValue)
						If Not DC.Send_DalbeVio(DEVICE1.xdevice(1).IP_Adresse, DEVICE1.xdevice(1).IP_Port, DEVICE1.xdevice(1).DeviceTyp.Value, DEVICE1.xdevice(1).DeviceSNr.Value, DEVICE1.xdevice(1).DeviceDesc, cmd, Init_Lesernr, 2, burst, sResp) Then Exit Sub
					End If
					Init_Lesernr += 1
				Next
			End If
			' SingleIDs
			If se <> 0 Then
				' Single slots are five per block. Before rights are placed, the first se\2 slots
				' are preset with time zone 30 and a zero ID, and the rest with 31 and the ID
				' bytes 07 FF FF.
				x = se \ 5
				ReDim SglIDs(x, 4, 3)
				For idx = 1 To se
					idx3 = idx - 1
					idx2 = idx3 \ 5 + 1
					E = idx3 Mod 5
					If idx <= se \ 2 Then
						SglIDs(idx2, E, 0) = 30
						SglIDs(idx2, E, 1) = 0
						SglIDs(idx2, E, 2) = 0
						SglIDs(idx2, E, 3) = 0
					Else
						SglIDs(idx2, E, 0) = 31
						SglIDs(idx2, E, 1) = 7
						SglIDs(idx2, E, 2) = &HFF
						SglIDs(idx2, E, 3) = &HFF
					End If
				Next
				If SingleIDsCount > 0 Then
					ReDim y4(SingleIDsCount)
					SortIntegerArray(0, SingleIDsCount, nonauthd_singl_array, y4, False)
					' Rights are placed consecutively from slot se\2 - count\2, but not below 0,
					' which centres them on the boundary between the two preset halves. With se 25
					' and 6 rights they start at slot 9 (block 2, position 4) and end at slot 14.
					idx = se \ 2
					idx2 = SingleIDsCount \ 2
					idx3 = MaxI(0, idx - idx2)
					idx2 = idx3 \ 5 + 1
					E = idx3 Mod 5
					errM = "SINGLE-ID - ZE" & vbCrLf & StringS("-", 20) & vbCrLf
					For idx = 1 To SingleIDsCount
						idx3 = y4(idx)
						' The device number is formatted by str0 as six characters and split into
						' three hex-parsed pairs: '001234' gives 00, 12 and 34.
						y10 = str0(nonauthd_singl_array(idx3, 0), 6)
						GruppenNr2 = nonauthd_singl_array(idx3, 1)
						If DO_DEBUGMODE Then
							xValue = DEVICE1.Get_DeviceDesc(CStr(nonauthd_singl_array(idx3, 0)), DbError)
							If DbError Then Exit Sub
							errM = errM & "0x" & y10 & " - " & Format2(CStr(GruppenNr2), xValue) & vbCrLf
						End If
						SglIDs(idx2, E, 0) = CByte(GruppenNr2)
						SglIDs(idx2, E, 1) = valHexStrB(Mid(y10, 1, 2))
						SglIDs(idx2, E, 2) = valHexStrB(Mid(y10, 3, 2))
						SglIDs(idx2, E, 3) = valHexStrB(Mid(y10, 5, 2))
						E += 1
						If E > 4 Then
							idx2 += 1
							E = 0
						End If
					Next
					If DO_DEBUGMODE Then
						Call MsgBox1(errM, MsgBoxStyle.Information, "DEBUG")
					End If
				End If
				cmd = "Z8"
				Call DC.dalbevio.Set_EpromAddr(16, -1)
				For idx2 = 1 To x
					sids = New GenTrsData.SINGLE_ID(4) {}
					For idx = 0 To 4
						sids(idx).ID = New Byte(2) {}
						sids(idx).TZ = SglIDs(idx2, idx, 0)
						sids(idx).ID(0) = SglIDs(idx2, idx, 1)
						sids(idx).ID(1) = SglIDs(idx2, idx, 2)
						sids(idx).ID(2) = SglIDs(idx2, idx, 3)
					Next
					Array.Clear(Header16, 0, 16)
					bRet = trs.CreateSingleIDsBlock(sids, Header16, CByte(Init_Lesernr), byTT)
					If bRet <> 1 Then
						errC = using1I("CreateSingleIDsBlock(#)", Init_Lesernr)
						GoTo trs_error
					End If
					dx.Encrypt4(Header16, dx.ProKey(False), 10)
					xValue = ""
					For idx = 0 To 15
						xValue = xValue & hex0(Header16(idx), 2)
					Next
					If ProgEnabled Then
						xData = xData & xValue
					Else
						Call DC.dalbevio.Set_EpromHexBuf(xValue)
						If Not DC.Send_DalbeVio(DEVICE1.xdevice(1).IP_Adresse, DEVICE1.xdevice(1).IP_Port, DEVICE1.xdevice(1).DeviceTyp.Value, DEVICE1.xdevice(1).DeviceSNr.Value, DEVICE1.xdevice(1).DeviceDesc, cmd, Init_Lesernr, 2, burst, sResp) Then Exit Sub
					End If
					Init_Lesernr += 1
				Next
			End If
			' Bulk write: a single '1³' command at address 224 carries the header followed by all
			' ID blocks. Otherwise the header goes to block 1 with 'Z8' after the ID blocks.
			If ProgEnabled Then
				cmd = "1³"
				Call DC.dalbevio.Set_EpromAddr(224, -1)
				xValue = Header32 & xData
				Call DC.dalbevio.Set_EpromHexBuf(xValue)
				Init_Lesernr = -1
				If Not DC.Send_DalbeVio(DEVICE1.xdevice(1).IP_Adresse, DEVICE1.xdevice(1).IP_Port, DEVICE1.xdevice(1).DeviceTyp.Value, DEVICE1.xdevice(1).DeviceSNr.Value, DEVICE1.xdevice(1).DeviceDesc, cmd, Init_Lesernr, 2, burst, sResp) Then Exit Sub
			Else
				cmd = "Z8"
				Call DC.dalbevio.Set_EpromAddr(16, -1)
				Call DC.dalbevio.Set_EpromHexBuf(Header32)
				Init_Lesernr = 1
				If Not DC.Send_DalbeVio(DEVICE1.xdevice(1).IP_Adresse, DEVICE1.xdevice(1).IP_Port, DEVICE1.xdevice(1).DeviceTyp.Value, DEVICE1.xdevice(1).DeviceSNr.Value, DEVICE1.xdevice(1).DeviceDesc, cmd, Init_Lesernr, 2, burst, sResp) Then Exit Sub
			End If
			' Verification read: 'S' is sent twice, and a 16-character reply is required.
			cmd = "S"
			Init_Lesernr = 0
			For idx = 1 To 2
				If Not DC.Send_DalbeVio(DEVICE1.xdevice(1).IP_Adresse, DEVICE1.xdevice(1).IP_Port, DEVICE1.xdevice(1).DeviceTyp.Value, DEVICE1.xdevice(1).DeviceSNr.Value, DEVICE1.xdevice(1).DeviceDesc, cmd, Init_Lesernr, 2, burst, sResp) Then Exit Sub
			Next
			If Len(sResp) <> 16 Then
				errM = LG(267)
				Call MsgBox1(errM, MsgBoxStyle.Exclamation, "")
				Exit Sub
			End If
			' If this transponder is on the blacklist, the entry is deleted, journaled and sent as
			' 'BL' to online devices. Its date is kept for the closing notice.
			XTbl = "domtronic.Stamm_Blacklist"
			XFeld = "LetzteAenderung_am"
			XBed = "where TransponderTypSNr=" & AddHk(TrsTyp2 & TrsSNr8)
			xValue = ELS_4.Get_Field(XTbl, XFeld, XBed, DbError, False)
			If DbError Then Exit Sub
			If xValue <> "" Then
				xSql = using1S("delete from # ", XTbl) & XBed
				If Not DATABASE.SQL_ExecDeleteStatement(XTbl, "", "", xSql, 0, LastSqlError, "", -1, True) Then Exit Sub
				xName = STAMM1.KartenName20(StammNr, StammKartenNr, KartenNr2) & " : "
				xName = AddByComma(xName, using1S(LG(1419), LG(1422)))
				If Not DATABASE.Write_Journal("O", TBL_STAMMSATZ, "", xName, bediener, yMandantNr, True) Then Exit Sub
				xKartenBez = TrsTyp2 & TrsSNr8 & StringMaxChars(KartenNr2, 20)
				yCount = 1
				If Not ONLINE.Send_OnlineCmd("BL", 0, yCount, xKartenBez, True, 0, False) Then Exit Sub
				BlacklistDate = DATABASE.DateTimeDbToGr(xValue)
				WasBlacklisted = True
			End If
			' Another record whose ST_I2 equals this serial as an integer has ST_I2 set to null;
			' the user is told about that record at the end.
			XTbl = "domtronic.Stamms"
			XFeld = "StammNr"
			XBed = "where ST_I2=" & CStr(valHexStrI(TrsSNr8))
			xValue = ELS_4.Get_Field(XTbl, XFeld, XBed, DbError, False)
			If DbError Then Exit Sub
			If xValue <> "" Then
				yStammNrOther = valI(xValue)
				XBed = STAMM1.WhereStammNr(yStammNrOther)
				xSql = using1S("update # set ST_I2=null ", XTbl) & XBed
				If Not DATABASE.SQL_ExecUpdateStatement(XTbl, "", "", xSql, 0, LastSqlError, "", -1, True) Then Exit Sub
			End If
			' Some rights fit no slot. The message gives the programmed devices as rows read minus
			' failures, then names the failed devices, at most ten. The validity dates are still
			' saved, and the success message is skipped.
			If xSingleIDFailedArrayCount > 0 Then
				idx = UBound(nonauthd_array, 1)
				idx = idx - xSingleIDFailedArrayCount
				If idx = 1 Then
					errM = LG(1399)
				Else
					errM = using1I(LG(1400), idx)
				End If
				errM = errM & vbCrLf & StringS("_", 40) & vbCrLf & vbCrLf
				If xSingleIDFailedArrayCount = 1 Then
					xValue = DEVICE1.Get_DeviceDesc(CStr(nonauthd_array(1, 0)), DbError)
					If DbError Then Exit Sub
					GruppenNr2 = nonauthd_array(1, 1)
					errM = errM & LG(1401) & vbCrLf
					errM = Format2(errM, using1S(LG(758), AddHk(xValue) & " - " & using1I(LG(142), GruppenNr2)))
				Else
					errM = errM & using1I(LG(1402), xSingleIDFailedArrayCount) & vbCrLf & "("
					For idx = 1 To xSingleIDFailedArrayCount
						If idx > 10 Then
							errM = errM & ", .........."
							Exit For
						End If
						xValue = DEVICE1.Get_DeviceDesc(CStr(nonauthd_array(idx, 0)), DbError)
						If DbError Then Exit Sub
						GruppenNr2 = nonauthd_array(idx, 1)
						If idx > 1 Then
							errM = errM & "," & vbCrLf
						End If
						errM = errM & using1S(LG(758), AddHk(xValue) & " - " & using1I(LG(142), GruppenNr2))
					Next
					errM = errM & ")"
				End If
				Call MsgBox1(errM, MsgBoxStyle.Exclamation, "")
				If Not STAMM1.Update_Stamm_T1T2(StammNr, "now(*)", GueltigBis, True) Then Exit Sub
				GoTo ShowInfo
			End If
		End If
		' Final 'S' with Init_Lesernr 1; then ST_T1 and ST_T2 are set to now and to the chosen
		' end.
		cmd = "S"
		Init_Lesernr = 1
		If Not DC.Send_DalbeVio(DEVICE1.xdevice(1).IP_Adresse, DEVICE1.xdevice(1).IP_Port, DEVICE1.xdevice(1).DeviceTyp.Value, DEVICE1.xdevice(1).DeviceSNr.Value, DEVICE1.xdevice(1).DeviceDesc, cmd, Init_Lesernr, 2, burst, sResp) Then Exit Sub
		If Not STAMM1.Update_Stamm_T1T2(StammNr, "now(*)", GueltigBis, True) Then Exit Sub
		' Success text: indexed mode shows the index; intelligent mode shows the number of rights
		' devices plus the group and single counts, such as ' [3/2]'.
		errM = using1S(LG(1405), yName)
		If PRO_TRSMODE_INDIZIERT Then
			errM = Format2(errM, using1I(LG(1374), yStammNrObsolete + 1)) & vbCrLf
		Else
			sh = using2I(" [#/#]", GruppenIDsCount, SingleIDsCount)
			errM = errM & vbCrLf
			idx = UBound(nonauthd_array, 1)
			If idx = 1 Then
				errM = Format2(errM, LG(1406) & sh)
			Else
				errM = Format2(errM, using1I(LG(1407), idx) & sh)
			End If
			errM = errM & vbCrLf & vbCrLf
		End If
		errM = errM & using1S(LG(1427), DATABASE.DateTimeDbToGr(GueltigBis))
		Call MsgBox1(errM, MsgBoxStyle.Information, "")
ShowInfo:
		' Closing notices cover a removed blacklist entry, with the blacklist form unloaded if
		' open, and a record that lost its ST_I2. Send_ITTSync then runs, also after the
		' failed-singles path.
		If WasBlacklisted Then
			pause(200)
			If blacklistF_loaded Then
				blacklistF.Unload()
				pause(200)
			End If
			errM = using1S(LG(1408), BlacklistDate) & vbCrLf
			errM = errM & LG(1409) & vbCrLf
			If ELSLINE_ONLINE2 Then
				errM = errM & "(" & LG(1467) & ")" & vbCrLf
			End If
			errM = errM & vbCrLf & LG(1410)
			Call MsgBox1(errM, MsgBoxStyle.Exclamation, "")
		End If
		If yStammNrOther <> 0 Then
			pause(200)
			xValue = STAMM1.Get_KartenName(yStammNrOther)
			errM = LG(1411) & vbCrLf
			errM = Format2(errM, xValue) & vbCrLf
			errM = errM & LG(1412) & vbCrLf & vbCrLf
			errM = errM & LG(1413)
			Call MsgBox1(errM, MsgBoxStyle.Exclamation, "")
		End If
		ONLINE.Send_ITTSync(DbError)
		Exit Sub
' Reached only when a DOMTransponder setter or block builder fails; errC names the call.
trs_error:
		errM = "Error: GenTrsData.DOMTransponder." & errC
		Call MsgBox1(errM, MsgBoxStyle.Exclamation, "")
	End Sub

	''' <summary>
	''' Sorts the reader rights of StammNr into group-ID entries, single-ID entries and failures, in
	''' intelligent mode only; otherwise it returns 0. A reader can share a group slot only through
	''' its assigned handheld, whose DX_S4 must hold a group ID in 1..GroupIDMax with a matching
	''' time zone. The caller sizes the 1-based output arrays. Returns the failure count, or -1 when
	''' sb is given and a handheld has several groups.
	''' </summary>
	Public Function PRO_GetDeviceRechte(ByVal StammNr As Integer, ByVal GroupIDMax As Integer, ByVal SingleIDMax As Integer, ByRef GroupIDArray(,) As Integer, ByRef SingleIDArray(,) As Integer, ByRef SingleIDFailedArray(,) As Integer, ByRef gIDs As Integer, ByRef sIDs As Integer, ByRef DbError As Boolean, Optional ByVal sb As System.Text.StringBuilder = Nothing) As Integer
		Dim gCount As Integer
		Dim EndOfTable As Boolean
		Dim EndOfTable2 As Boolean
		Dim XSatzAnzPuffer As Integer
		Dim YSatzAnzPuffer As Integer
		Dim sCount As Integer
		Dim failCount As Integer
		Dim xDummy As Integer
		Dim GrpZZ As Integer
		Dim xDeviceNr As Integer
		Dim sDevNr As String
		Dim xCount As Integer
		Dim ZuoArray(,) As Integer
		Dim GroupID As Integer
		Dim h, i, k, o As Integer
		Dim XFeldAnz As Integer
		Dim XSatzAnz As Integer
		Dim msg As String
		Dim XSTab(,) As String
		Dim YSTab(,) As String
		Dim DevTypes As String
		Dim XFeld As String
		Dim XOrdr As String
		Dim XTbl As String
		Dim XBed As String
		Dim ZuoDeviceNr As Integer
		Dim xZZ As Integer
		Dim AllSameZZ As Boolean
		Dim zz As Integer
		Dim DeviceDesc As String
		Dim GruppenNamen As String
		Dim GruppenNr As Integer

		If PRO_TRSMODE_INTELLIGENT Then
			XTbl = "domtronic.VDevice_Rechte"
			' Reader types considered for transponder rights; PRO_AssignGroupID and
			' PRO_CheckGroupIDs use the same list.
			DevTypes = "'21','22','36','3F','41','49','4B','4D','4F'"
			XBed = using2S("where StammNr=# and DeviceTyp in (#)", CStr(StammNr), DevTypes)
			XSatzAnz = ELS_4.Get_Count(XTbl, XBed, 0, DbError)
			If DbError Or XSatzAnz = 0 Then Exit Function
			XFeld = "DeviceNr,ZeitzonenNr"
			XOrdr = ""
			XFeldAnz = 2
			ReDim XSTab(XSatzAnz, XFeldAnz)
			If Not ReadXRowsXFields(XTbl, XFeld, XBed, XOrdr, XFeldAnz, XSatzAnz, XSTab, 0, XSatzAnzPuffer, EndOfTable, 0, 0) Then
				DbError = True
			Else
				' The failure array is sized from the number of rights rows read.
				ReDim SingleIDFailedArray(XSatzAnzPuffer, 1)
				For h = 1 To XSatzAnzPuffer
					xDeviceNr = valI(XSTab(h, 1))
					xZZ = valI(XSTab(h, 2))
					' A row whose device was overwritten with '0' was already handled together
					' with an earlier reader of the same handheld, and is skipped.
					If xDeviceNr <> 0 Then
						' Group slots exhausted: the reader becomes a single ID if one is free,
						' otherwise a failure. The same fallback repeats in every branch below.
						If gCount >= GroupIDMax Then
							If sCount >= SingleIDMax Then
								failCount += 1
								SingleIDFailedArray(failCount, 0) = xDeviceNr
								SingleIDFailedArray(failCount, 1) = xZZ
							Else
								sCount += 1
								SingleIDArray(sCount, 0) = xDeviceNr
								SingleIDArray(sCount, 1) = xZZ
							End If
						Else
							XTbl = "domtronic.Device_Zuordnung"
							XBed = WhereDeviceNr(xDeviceNr)
							ZuoDeviceNr = ELS_4.Get_Result(XTbl, "HandheldNr", XBed, DbError)
							If DbError Then Exit Function
							' No assigned handheld, or a handheld without a group ID in range: the
							' reader becomes a single ID or a failure.
							If ZuoDeviceNr = 0 Then
								If sCount >= SingleIDMax Then
									failCount += 1
									SingleIDFailedArray(failCount, 0) = xDeviceNr
									SingleIDFailedArray(failCount, 1) = xZZ
								Else
									sCount += 1
									SingleIDArray(sCount, 0) = xDeviceNr
									SingleIDArray(sCount, 1) = xZZ
								End If
							Else
								XTbl = "domtronic.Devices"
								XFeld = "DX_S4"
								XBed = WhereDeviceNr(ZuoDeviceNr)
								GroupID = ELS_4.Get_Result(XTbl, XFeld, XBed, DbError)
								If DbError Then Exit Function
								If GroupID < 1 Or GroupID > GroupIDMax Then
									If sCount >= SingleIDMax Then
										failCount += 1
										SingleIDFailedArray(failCount, 0) = xDeviceNr
										SingleIDFailedArray(failCount, 1) = xZZ
									Else
										sCount += 1
										SingleIDArray(sCount, 0) = xDeviceNr
										SingleIDArray(sCount, 1) = xZZ
									End If
								Else
									' The handheld's group assignments for this record give the
									' group time zone GrpZZ, and none means 0, which falls back to
									' a single ID. More than one assignment is an error. Without
									' sb a message is shown and DbError set; with sb the text is
									' appended and -1 returned.
									XTbl = "domtronic.VStamms_GpZuordnung"
									XBed = using2I("where StammNr=# and DeviceNr=#", StammNr, ZuoDeviceNr)
									XSatzAnz = ELS_4.Get_Count(XTbl, XBed, 0, DbError)
									If DbError Then Exit Function
									If XSatzAnz = 0 Then
										GrpZZ = 0
									Else
										XFeld = "GruppenNr,ZeitzonenNr"
										XOrdr = "order by GruppenNr"
										XFeldAnz = 2
										ReDim YSTab(XSatzAnz, XFeldAnz)
										If Not ReadXRowsXFields(XTbl, XFeld, XBed, XOrdr, XFeldAnz, XSatzAnz, YSTab, 0, YSatzAnzPuffer, EndOfTable2, 0, 0) Then
											DbError = True
											Exit Function
										End If
										If YSatzAnzPuffer > 1 Then
											GruppenNamen = ""
											For i = 1 To YSatzAnzPuffer
												GruppenNr = valI(YSTab(i, 1))
												GruppenNamen = AddByComma(GruppenNamen, GRUPPE1.Get_GruppenName20(GruppenNr, xDummy, DbError))
												If DbError Then Exit Function
											Next
											DeviceDesc = DEVICE1.Get_DeviceDesc(CStr(ZuoDeviceNr), DbError)
											If DbError Then Exit Function
											If sb Is Nothing Then
												msg = using1S(LG(1443), AddHk(DeviceDesc)) & vbCrLf
												msg = Format2(msg, GruppenNamen) & vbCrLf & vbCrLf
												msg = msg & LG(1262)
												Call MsgBox1(msg, MsgBoxStyle.Exclamation, "")
												DbError = True
												Exit Function
											End If
											msg = LG(1262)
											sb.AppendLine(msg)
											msg = using1S(LG(1443), AddHk(DeviceDesc))
											sb.AppendLine(msg)
											msg = "(" & GruppenNamen & ")"
											sb.AppendLine(msg)
											Return -1
										End If
										GrpZZ = valI(YSTab(1, 2))
									End If
									If GrpZZ = 0 Then
										If sCount >= SingleIDMax Then
											failCount += 1
											SingleIDFailedArray(failCount, 0) = xDeviceNr
											SingleIDFailedArray(failCount, 1) = xZZ
										Else
											sCount += 1
											SingleIDArray(sCount, 0) = xDeviceNr
											SingleIDArray(sCount, 1) = xZZ
										End If
									Else
										' Counts the other readers of the listed types attached to
										' the same handheld.
										XTbl = "domtronic.VDevice_Zuordnung"
										XBed = using2S("where HandheldNr=# and DeviceTyp in (#)", CStr(ZuoDeviceNr), DevTypes)
										XBed = XBed & using1I(" and not (DeviceNr=#)", xDeviceNr)
										XSatzAnz = ELS_4.Get_Count(XTbl, XBed, 0, DbError)
										If DbError Then Exit Function
										' Only reader of this handheld: a matching time zone takes
										' a group slot. A different time zone takes a single ID
										' plus a group slot for the handheld, or fails if no
										' single ID is left.
										If XSatzAnz = 0 Then
											If gCount >= GroupIDMax Then
												If sCount >= SingleIDMax Then
													failCount += 1
													SingleIDFailedArray(failCount, 0) = xDeviceNr
													SingleIDFailedArray(failCount, 1) = xZZ
												Else
													sCount += 1
													SingleIDArray(sCount, 0) = xDeviceNr
													SingleIDArray(sCount, 1) = xZZ
												End If
											ElseIf xZZ = GrpZZ Then
												gCount += 1
												GroupIDArray(gCount, 0) = GroupID
												GroupIDArray(gCount, 1) = ZuoDeviceNr
												GroupIDArray(gCount, 2) = GrpZZ
											ElseIf sCount >= SingleIDMax Then
												failCount += 1
												SingleIDFailedArray(failCount, 0) = xDeviceNr
												SingleIDFailedArray(failCount, 1) = xZZ
											Else
												sCount += 1
												SingleIDArray(sCount, 0) = xDeviceNr
												SingleIDArray(sCount, 1) = xZZ
												gCount += 1
												GroupIDArray(gCount, 0) = GroupID
												GroupIDArray(gCount, 1) = ZuoDeviceNr
												GroupIDArray(gCount, 2) = GrpZZ
											End If
										Else
											' Several readers: ZuoArray row 0 is the current
											' reader and rows 1 onward are its siblings. Each row
											' holds the device, time zone and XSTab row if the
											' record has rights there; siblings without rights
											' keep device 0.
											XTbl = "domtronic.VDevice_Zuordnung"
											XFeld = "DeviceNr"
											XOrdr = ""
											XFeldAnz = 1
											ReDim YSTab(XSatzAnz, XFeldAnz)
											If Not ReadXRowsXFields(XTbl, XFeld, XBed, XOrdr, XFeldAnz, XSatzAnz, YSTab, 0, YSatzAnzPuffer, EndOfTable2, 0, 0) Then
												DbError = True
												Exit Function
											End If
											ReDim ZuoArray(YSatzAnzPuffer, 2)
											ZuoArray(0, 0) = xDeviceNr
											ZuoArray(0, 1) = xZZ
											ZuoArray(0, 2) = h
											xCount = 0
											AllSameZZ = True
											For i = 1 To YSatzAnzPuffer
												sDevNr = YSTab(i, 1)
												For k = 1 To XSatzAnzPuffer
													If XSTab(k, 1) = sDevNr Then
														ZuoArray(i, 0) = valI(sDevNr)
														ZuoArray(i, 2) = k
														zz = valI(XSTab(k, 2))
														ZuoArray(i, 1) = zz
														If zz <> xZZ Then
															AllSameZZ = False
														End If
														xCount += 1
														Exit For
													End If
												Next
											Next
											' All siblings have rights and a group slot is free.
											' If every time zone equals the current one and the
											' group's, one group entry covers them all. Otherwise,
											' if enough single IDs are free for readers whose time
											' zone differs from the group's, a group entry is
											' taken and only those become single IDs. Covered rows
											' are blanked.
											If xCount = YSatzAnzPuffer AndAlso gCount < GroupIDMax Then
												If AllSameZZ AndAlso xZZ = GrpZZ Then
													gCount += 1
													GroupIDArray(gCount, 0) = GroupID
													GroupIDArray(gCount, 1) = ZuoDeviceNr
													GroupIDArray(gCount, 2) = xZZ
													For i = 1 To YSatzAnzPuffer
														o = ZuoArray(i, 2)
														XSTab(o, 1) = "0"
													Next
													Continue For
												End If
												xCount = 0
												For i = 0 To YSatzAnzPuffer
													zz = ZuoArray(i, 1)
													If zz <> GrpZZ Then
														xCount += 1
													End If
												Next
												If SingleIDMax - sCount >= xCount Then
													gCount += 1
													GroupIDArray(gCount, 0) = GroupID
													GroupIDArray(gCount, 1) = ZuoDeviceNr
													GroupIDArray(gCount, 2) = GrpZZ
													For i = 0 To YSatzAnzPuffer
														zz = ZuoArray(i, 1)
														If zz <> GrpZZ Then
															xDeviceNr = ZuoArray(i, 0)
															xZZ = ZuoArray(i, 1)
															If sCount >= SingleIDMax Then
																failCount += 1
																SingleIDFailedArray(failCount, 0) = xDeviceNr
																SingleIDFailedArray(failCount, 1) = xZZ
															Else
																sCount += 1
																SingleIDArray(sCount, 0) = xDeviceNr
																SingleIDArray(sCount, 1) = xZZ
															End If
														End If
														If i > 0 Then
															o = ZuoArray(i, 2)
															XSTab(o, 1) = "0"
														End If
													Next
													Continue For
												End If
											End If
											' Neither case applied: every reader of this handheld
											' with rights becomes a single ID or a failure, and
											' the sibling rows are blanked.
											For i = 0 To YSatzAnzPuffer
												xDeviceNr = ZuoArray(i, 0)
												If xDeviceNr > 0 Then
													xZZ = ZuoArray(i, 1)
													If sCount >= SingleIDMax Then
														failCount += 1
														SingleIDFailedArray(failCount, 0) = xDeviceNr
														SingleIDFailedArray(failCount, 1) = xZZ
													Else
														sCount += 1
														SingleIDArray(sCount, 0) = xDeviceNr
														SingleIDArray(sCount, 1) = xZZ
													End If
													If i > 0 Then
														o = ZuoArray(i, 2)
														XSTab(o, 1) = "0"
													End If
												End If
											Next
										End If
									End If
								End If
							End If
						End If
					End If
				Next
				' Counts are returned only when the rights list was read; the function value is
				' the failure count.
				gIDs = gCount
				sIDs = sCount
				PRO_GetDeviceRechte = failCount
			End If
		End If
	End Function

	''' <summary>
	''' The result depends only on whether intelligent mode is on.
	''' </summary>
	Public Function AreaHasValidGroupID(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Boolean
		If PRO_TRSMODE_INTELLIGENT = False Then
			AreaHasValidGroupID = False
		Else
			AreaHasValidGroupID = True
		End If
	End Function

	''' <summary>
	''' Finds a reader's group ID through its assigned handheld's DX_S4. No handheld gives 0. A
	''' handheld without a positive ID gets one from PRO_AssignGroupID with the message forced on.
	''' Database errors return 0 with DbError set.
	''' </summary>
	Public Function PRO_GetGroupID(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
		Dim XTbl As String
		Dim XFeld As String
		Dim XBed As String
		Dim ZuoDeviceNr As Integer
		Dim GruppenNr As Integer

		XTbl = "domtronic.Device_Zuordnung"
		XFeld = "HandheldNr"
		XBed = WhereDeviceNr(DeviceNr)
		ZuoDeviceNr = ELS_4.Get_Result(XTbl, XFeld, XBed, DbError)
		If DbError Then Exit Function
		If ZuoDeviceNr = 0 Then
			Return 0
		End If
		XTbl = "domtronic.Devices"
		XFeld = "DX_S4"
		XBed = WhereDeviceNr(ZuoDeviceNr)
		GruppenNr = ELS_4.Get_Result(XTbl, XFeld, XBed, DbError)
		If DbError Then Exit Function
		If GruppenNr < 1 Then
			GruppenNr = PRO_AssignGroupID(ZuoDeviceNr, DbError, True)
			If DbError Then Exit Function
		End If
		Return GruppenNr
	End Function

	''' <summary>
	''' Gives handheld ZuoDeviceNr a group ID and stores it in DX_S4, only in intelligent mode with
	''' configuration 0–2. The first choice is one above the highest DX_S4 among type 'FF' devices,
	''' so a highest value of 57 gives 58. If that exceeds the maximum, the lowest free ID is taken.
	''' Returns 0 if none is free or the update fails, setting DbError for the failure.
	''' </summary>
	Public Function PRO_AssignGroupID(ByVal ZuoDeviceNr As Integer, ByRef DbError As Boolean, ByVal DoGroupErrorMsgAnyway As Boolean) As Integer
		Dim EndOfTable As Boolean
		Dim XSatzAnzPuffer As Integer
		Dim sDeviceDesc As String
		Dim xDeviceNr As Integer
		Dim sDeviceTyp As String
		Dim sDeviceTypDesc As String
		Dim GroupUsed() As Boolean
		Dim GroupID As Integer
		Dim MaxGroupIDs As Integer
		Dim xMin As Integer
		Dim i As Integer
		Dim XFeldAnz As Integer
		Dim XSatzAnz As Integer
		Dim errM As String
		Dim xCount As Integer
		Dim XSTab(,) As String
		Dim xValue As String
		Dim XFeld As String
		Dim XOrdr As String
		Dim XTbl As String
		Dim XBed As String

		If Not PRO_TRSMODE_INTELLIGENT Then
			Return 0
		End If
		Select Case PRO_TRSCONFIG
			Case 0, 1, 2
			Case Else
				Return 0
		End Select
		XTbl = "domtronic.Devices"
		XFeld = "max(DX_S4)"
		xValue = AddHk("FF")
		XBed = using1S("where DeviceTyp in (#) and not (DX_S4 is null)", xValue)
		GroupID = ELS_4.Get_Result(XTbl, XFeld, XBed, DbError)
		If DbError Then Exit Function
		MaxGroupIDs = Get_MaxGroupIDs()
		If MaxGroupIDs = 0 Then
			Return 0
		End If
		GroupID += 1
		' Recollection: handhelds without attached readers of the listed types have DX_S4 cleared
		' and block no ID, while out-of-range values only beep. GroupUsed is searched over
		' 1..MaxGroupIDs.
		If GroupID > MaxGroupIDs Then
			ReDim GroupUsed(MaxGroupIDs)
			XTbl = "domtronic.Devices"
			xValue = AddHk("FF")
			XBed = using1S("where DeviceTyp in (#) and not (DX_S4 is null)", xValue)
			XSatzAnz = ELS_4.Get_Count(XTbl, XBed, 0, DbError)
			If DbError Then Exit Function
			If XSatzAnz > 0 Then
				XFeld = "DeviceNr,DX_S4"
				XOrdr = ""
				XFeldAnz = 2
				ReDim XSTab(XSatzAnz, XFeldAnz)
				If Not ReadXRowsXFields(XTbl, XFeld, XBed, XOrdr, XFeldAnz, XSatzAnz, XSTab, 0, XSatzAnzPuffer, EndOfTable, 0, 0) Then
					DbError = True
					Exit Function
				End If
				For i = 1 To XSatzAnzPuffer
					xDeviceNr = valI(XSTab(i, 1))
					GroupID = valI(XSTab(i, 2))
					XBed = using2S("where HandheldNr=# and DeviceTyp in (#)", CStr(xDeviceNr), "'21','22','36','3F','41','49','4B','4D','4F'")
					xCount = ELS_4.Get_Count("domtronic.VDevice_Zuordnung", XBed, 0, DbError)
					If DbError Then Exit Function
					If xCount = 0 Then
						If Not DEVICE1.UpdateX_DeviceFeldX(xDeviceNr, "DX_S4", "null", True) Then
							DbError = True
							Exit Function
						End If
						GroupID = 0
						xMin = 0
					Else
						xMin = 1
					End If
					If GroupID < xMin Or GroupID > MaxGroupIDs Then
						BeepX()
					Else
						GroupUsed(GroupID) = True
					End If
				Next
			End If
			' If every ID is taken, the loop leaves i at MaxGroupIDs + 1, for example 81 in
			' configuration 2.
			For i = 1 To MaxGroupIDs
				If Not GroupUsed(i) Then Exit For
			Next
			' No free ID: the message names the handheld and the limit unless
			' GroupErrorMsgDisabled suppresses it; DoGroupErrorMsgAnyway re-enables it first.
			If i > MaxGroupIDs Then
				If DoGroupErrorMsgAnyway Then
					GroupErrorMsgDisabled = False
				End If
				If Not GroupErrorMsgDisabled Then
					sDeviceTyp = DEVICE1.Get_DeviceTyp(CStr(ZuoDeviceNr), DbError)
					If DbError Then Exit Function
					sDeviceTypDesc = DEVICE1.Get_DeviceTypDesc(sDeviceTyp, DbError)
					If DbError Then Exit Function
					sDeviceDesc = DEVICE1.Get_DeviceDesc(CStr(ZuoDeviceNr), DbError)
					If DbError Then Exit Function
					errM = using1I(LG(1391), MaxGroupIDs) & vbCrLf
					errM = errM & using2S(LG(1392), sDeviceTypDesc, sDeviceDesc)
					Call MsgBox1(errM, MsgBoxStyle.Information, "")
				End If
				Return 0
			End If
			GroupID = i
		End If
		If Not DEVICE1.UpdateX_DeviceFeldX(ZuoDeviceNr, "DX_S4", CStr(GroupID), True) Then
			DbError = True
		Else
			Return GroupID
		End If
	End Function

	''' <summary>
	''' Aligns stored data with the current mode and configuration. Five kinds of mismatch are
	''' counted, and each nonzero one is fixed by one UPDATE inside a single ConnectAsDomtronic
	''' session. The first failed update disconnects and sets DbError. Cleared handheld group IDs
	''' are reported afterwards in a debug message.
	''' </summary>
	Public Sub PRO_CheckTrsConfigAll(ByRef DbError As Boolean)
		' Outside intelligent mode Get_MaxGroupIDs is 0, so every positive DX_S4 counts as too
		' high.
		Dim MaxGroupIDs As Integer = Get_MaxGroupIDs()
		Dim LastSqlError As Boolean
		Dim cntGroupIDs, cntMaxTrs, cntIndex, cntST_S1, cntIndexNull, MaxTransponder As Integer
		Dim msg As String
		Dim DoCheck As Boolean
		Dim xValue As String = AddHk("FF")
		Dim xSql As String
		Dim XBedGroupIDs As String = using2S("where DeviceTyp in (#) and (DX_S4 > #)", xValue, CStr(MaxGroupIDs))
		cntGroupIDs = ELS_4.Get_Count("domtronic.Devices", XBedGroupIDs, 0, DbError)
		If DbError Then Exit Sub
		' Expected Max_Transponder per mode: 300 for intelligent, 32000 for indexed, 3000
		' otherwise.
		If PRO_TRSMODE_INTELLIGENT Then
			MaxTransponder = 300
		ElseIf PRO_TRSMODE_INDIZIERT Then
			MaxTransponder = 32000
		Else
			MaxTransponder = 3000
		End If
		' Drops ,'3F' once from the type list, so type '3F' devices keep their Max_Transponder
		' value.
		xValue = Replace("'21','22','36','3F','41','49','4B','4D','4F'", ",'3F'", "", 1, 1, CompareMethod.Text)
		Dim XBedMaxTrs As String = using2S("where DeviceTyp in (#) and (Max_Transponder <> #)", xValue, CStr(MaxTransponder))
		cntMaxTrs = ELS_4.Get_Count("domtronic.Devices", XBedMaxTrs, 0, DbError)
		If DbError Then Exit Sub
		Dim XBedIndex As String
		' Index conditions per mode: intelligent mode clears any ST_S2 >= 0, indexed mode clears
		' ST_S2 = -1, and other modes clear any non-null ST_S2. ST_T1 and ST_T2 are cleared along
		' with it.
		If PRO_TRSMODE_INTELLIGENT Then
			XBedIndex = using1S("where TransponderTyp='#' and ST_S2 >=0", "0C")
		ElseIf PRO_TRSMODE_INDIZIERT Then
			XBedIndex = using1S("where TransponderTyp='#' and ST_S2 = -1", "0C")
		Else
			XBedIndex = using1S("where TransponderTyp='#' and ST_S2 is not null", "0C")
		End If
		cntIndex = ELS_4.Get_Count("domtronic.Stamms", XBedIndex, 0, DbError)
		If DbError Then Exit Sub
		Dim XBedST_S1 As String
		' In both transponder modes, ST_S1 = 255 is reset to 1. In intelligent mode only, records
		' with ST_S1 = 1 and no ST_S2 get -1.
		If PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT Then
			XBedST_S1 = using1S("where TransponderTyp='#' and ST_S1=255", "0C")
			cntST_S1 = ELS_4.Get_Count("domtronic.Stamms", XBedST_S1, 0, DbError)
			If DbError Then Exit Sub
		Else
			XBedST_S1 = ""
			cntST_S1 = 0
		End If
		Dim XBedIndexNull As String
		If PRO_TRSMODE_INTELLIGENT Then
			XBedIndexNull = using1S("where TransponderTyp='#' and ST_S1=1 and ST_S2 is null", "0C")
			cntIndexNull = ELS_4.Get_Count("domtronic.Stamms", XBedIndexNull, 0, DbError)
			If DbError Then Exit Sub
		Else
			XBedIndexNull = ""
			cntIndexNull = 0
		End If
		' Apart from Max_Transponder, the corrections run only in intelligent mode or while Scroll
		' Lock is on.
		DoCheck = PRO_TRSMODE_INTELLIGENT OrElse My.Computer.Keyboard.ScrollLock
		If Not DoCheck Then
			cntGroupIDs = 0
			cntIndex = 0
			cntST_S1 = 0
			cntIndexNull = 0
		End If
		If cntGroupIDs = 0 AndAlso cntMaxTrs = 0 AndAlso cntIndex = 0 AndAlso cntST_S1 = 0 AndAlso cntIndexNull = 0 Then Exit Sub
		If Not ConnectAsDomtronic() Then
			DbError = True
			Exit Sub
		End If
		If cntGroupIDs > 0 Then
			xSql = using1S("update # set DX_S4=null ", "domtronic.Devices") & XBedGroupIDs
			If Not SQL_ExecUpdateStatement(TBL_LESER, "", "", xSql, 0, LastSqlError, "", -1, True) Then
				DisconnectDomtronic()
				DbError = True
				Exit Sub
			End If
		End If
		If cntMaxTrs > 0 Then
			xSql = using2S("update # set Max_Transponder=# ", "domtronic.Devices", CStr(MaxTransponder)) & XBedMaxTrs
			If Not SQL_ExecUpdateStatement(TBL_LESER, "", "", xSql, 0, LastSqlError, "", -1, True) Then
				DisconnectDomtronic()
				DbError = True
				Exit Sub
			End If
		End If
		If cntIndex > 0 Then
			xSql = using1S("update # set ST_S2=null, ST_T1=null, ST_T2=null ", "domtronic.Stamms") & XBedIndex
			If Not SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", "", xSql, 0, LastSqlError, "", -1, True) Then
				DisconnectDomtronic()
				DbError = True
				Exit Sub
			End If
		End If
		If cntST_S1 > 0 Then
			xSql = using1S("update # set ST_S1=1 ", "domtronic.Stamms") & XBedST_S1
			If Not SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", "", xSql, 0, LastSqlError, "", -1, True) Then
				DisconnectDomtronic()
				DbError = True
				Exit Sub
			End If
		End If
		If cntIndexNull > 0 Then
			xSql = using1S("update # set ST_S2=-1, ST_T1=null, ST_T2=null ", "domtronic.Stamms") & XBedIndexNull
			If Not SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", "", xSql, 0, LastSqlError, "", -1, True) Then
				DisconnectDomtronic()
				DbError = True
				Exit Sub
			End If
		End If
		DisconnectDomtronic()
		If cntGroupIDs > 0 Then
			If xLG_PG = 1 Then
				msg = using1I("INFO: # Bereich-Indexnummer(n) wurde(n) gelöscht.", cntGroupIDs) & vbCrLf
				msg = Format2(msg, using1I("Nummern > # sind nicht mehr verfügbar.!", MaxGroupIDs))
			Else
				msg = using1I("INFO: # area index number(s) deleted.", cntGroupIDs) & vbCrLf
				msg = Format2(msg, using1I("Numbers > # are no more available.!", MaxGroupIDs))
			End If
			Call MsgBoxDbg(msg, MsgBoxStyle.Information, "")
		End If
	End Sub

	''' <summary>
	''' In intelligent mode with configuration 0–2, assigns a group ID to each type 'FF' device
	''' without DX_S4 that has readers of the listed types attached. If any assignment returns 0,
	''' the user is asked once. Answering No sets GroupErrorMsgDisabled, which silences this prompt
	''' and PRO_AssignGroupID's message until it is reset.
	''' </summary>
	Public Sub PRO_CheckGroupIDs(ByRef DbError As Boolean)
		Dim xDeviceNr As Integer
		Dim GroupFailed As Boolean
		Dim GroupID As Integer
		Dim i As Integer
		Dim XFeldAnz As Integer
		Dim XSatzAnz As Integer
		Dim EndOfTable As Boolean
		Dim xCount As Integer
		Dim XSatzAnzPuffer As Integer
		Dim XSTab(,) As String
		Dim xValue As String
		Dim XFeld As String
		Dim XOrdr As String
		Dim XTbl As String
		Dim XBed As String
		Dim msg As String

		If Not PRO_TRSMODE_INTELLIGENT Then Exit Sub
		Select Case PRO_TRSCONFIG
			Case 0, 1, 2
				XTbl = "domtronic.Devices"
				xValue = AddHk("FF")
				XBed = using1S("where DeviceTyp in (#) and (DX_S4 is null)", xValue)
				XSatzAnz = ELS_4.Get_Count(XTbl, XBed, 0, DbError)
				If DbError Or XSatzAnz = 0 Then Exit Sub
				XFeld = "DeviceNr"
				XOrdr = ""
				XFeldAnz = 1
				ReDim XSTab(XSatzAnz, XFeldAnz)
				If Not ReadXRowsXFields(XTbl, XFeld, XBed, XOrdr, XFeldAnz, XSatzAnz, XSTab, 0, XSatzAnzPuffer, EndOfTable, 0, 0) Then
					DbError = True
					Exit Sub
				End If
				For i = 1 To XSatzAnzPuffer
					xDeviceNr = valI(XSTab(i, 1))
					XBed = using2S("where HandheldNr=# and DeviceTyp in (#)", CStr(xDeviceNr), "'21','22','36','3F','41','49','4B','4D','4F'")
					xCount = ELS_4.Get_Count("domtronic.VDevice_Zuordnung", XBed, 0, DbError)
					If xCount > 0 Then
						GroupID = PRO_AssignGroupID(xDeviceNr, DbError, False)
						If DbError Then Exit Sub
						If GroupID = 0 Then
							GroupFailed = True
						End If
					End If
				Next
				If GroupFailed AndAlso Not GroupErrorMsgDisabled Then
					msg = LG(898)
					GroupErrorMsgDisabled = Not (MsgBox1(msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes)
				End If
			Case Else
				Exit Sub
		End Select
	End Sub

	''' <summary>
	''' Sends the indexed transponder list to a reader. A start command goes first: G8³ for type
	''' '36', F8° for the other accepted types; '20', '40', '42' and unknown types exit. The keys
	''' follow in packets with O8³ or M°. A failed send sets the device's DeviceTypDesc to 'error'.
	''' The label and progress bar change between phases.
	''' </summary>
	Public Sub PRO_ACM3_IndexProg(ByVal dIdx As Integer, ByVal lblProgdevInfo As Label, ByVal pbProgdev As ProgressBar, ByRef DbError As Boolean)
		Dim cmdD As Double
		Dim cmd32 As Double
		Dim xHK8 As Boolean
		Dim EndOfTable As Boolean
		Dim XSatzAnzPuffer As Integer
		Dim yx As Integer
		Dim xCmd As String
		Dim ReaderIdx As Integer
		Dim burst As Boolean
		Dim y16 As String
		Dim XFeldAnz As Integer
		Dim XSatzAnz As Integer
		Dim yKey24 As Integer
		Dim XSTab(,) As String
		Dim sRet As String
		Dim ZeitZone As Integer
		Dim count8 As Integer
		Dim xModus As Byte
		Dim xx As Integer
		Dim y3 As Integer
		Dim yID14 As Byte
		Dim xCount As Integer
		Dim XFeld As String
		Dim XOrdr As String
		Dim XTbl As String
		Dim XBed As String
		Dim xDeviceName As String
		Dim xValue As String
		Dim TZ As Byte
		Dim xDeviceTyp As String

		sRet = ""
		burst = False
		xDeviceTyp = DEVICE1.xdevice(dIdx).DeviceTyp.Value
		Select Case xDeviceTyp
			Case "36"
				'RF_LESER_O_Wand
				xHK8 = True
				ReaderIdx = dIdx
			Case "20"
				Exit Sub '  DomNetManager v1
			Case "40"
				Exit Sub '  RF_NetManager_A
			Case "42"
				Exit Sub '  RF_NetManager_A1
			Case "21", "22", "41", "49", "4B", "4D", "4F"
				'DomNetManager v1.1 non-PRO
				'RF_NetManager_B
				'RF_NetManager_B1
				'RF_NetManager_Ba
				'RF_NetManager_C
				'RF_NetManager_C2
				ReaderIdx = dIdx
			Case Else
				Exit Sub
		End Select

		xDeviceName = DEVICE1.LeserName(DEVICE1.xdevice(ReaderIdx).DeviceNr, DEVICE1.xdevice(ReaderIdx).LeserNr, DEVICE1.xdevice(ReaderIdx).DeviceDesc, DEVICE1.xdevice(ReaderIdx).DeviceTyp.Value) & vbCrLf
		y16 = Format2(LG(613), ELS_4.LG(1372)) & " .........." & vbCrLf & LG(611)
		lblProgdevInfo.Text = xDeviceName & y16
		pbProgdev.Value = 0
		pbProgdev.Maximum = 1
		'sending cmd:
		If xHK8 Then
			xCmd = "G8³"
		Else
			xCmd = "F8°"
		End If
		' xTimer2(800, 1) starts a timer, and xTimer2(0, 2) reports when it has expired; the loop
		' pumps messages while waiting.
		Call ELS_4.xTimer2(800, 1)
		If Not DC.Send_DalbeVio(DEVICE1.xdevice(ReaderIdx).IP_Adresse, DEVICE1.xdevice(ReaderIdx).IP_Port, DEVICE1.xdevice(ReaderIdx).DeviceTyp.Value, DEVICE1.xdevice(ReaderIdx).DeviceSNr.Value, DEVICE1.xdevice(ReaderIdx).DeviceDesc, xCmd, -1, 2, burst, sRet) Then
			DEVICE1.xdevice(ReaderIdx).DeviceTypDesc = "error"
			Exit Sub
		End If
		pbProgdev.Value = 1
		Do While xTimer2(0, 2) = False
			Call DoEvents(True)
		Loop
		xDeviceName = DEVICE1.LeserName(DEVICE1.xdevice(ReaderIdx).DeviceNr, DEVICE1.xdevice(ReaderIdx).LeserNr, DEVICE1.xdevice(ReaderIdx).DeviceDesc, DEVICE1.xdevice(ReaderIdx).DeviceTyp.Value) & vbCrLf
		y16 = Format2(LG(615), ELS_4.LG(1372)) & " .........." & vbCrLf & LG(611)
		lblProgdevInfo.Text = xDeviceName & y16
		pbProgdev.Value = 0
		Call DoEvents(False)
		'Stammdaten ermitteln, die Bedienerberechtigungen erfüllen
		XTbl = "domtronic.Device_Rechte"
		XBed = WhereDeviceNr(DEVICE1.xdevice(ReaderIdx).DeviceNr)
		' The buffer is sized from the count of all Device_Rechte rows for this device. The
		' filtered read returns the unlocked type '0C' records with ST_S2 >= 0, ordered by ST_S2,
		' into XSatzAnzPuffer.
		XSatzAnz = ELS_4.Get_Count(XTbl, XBed, 1, DbError)
		If DbError Then Exit Sub
		XTbl = "domtronic.VDevice_Rechte"
		XFeld = "Transpondertyp,ST_S2,ZeitzonenNr,ST_S1,Gueltig_von,Gueltig_bis,sBytes,ST_I1"
		XBed = XBed & " and (ST_S2 >= 0)"
		XBed = XBed & " and gesperrt=0"
		xValue = AddHk("0C")
		XBed = XBed & using1S(" and TransponderTyp in (#)", xValue)
		XFeldAnz = 8
		XOrdr = "order by ST_S2"
		ReDim XSTab(XSatzAnz, XFeldAnz)
		If Not ReadXRowsXFields(XTbl, XFeld, XBed, XOrdr, XFeldAnz, XSatzAnz, XSTab, 100, XSatzAnzPuffer, EndOfTable, 0, 0) Then
			Erase XSTab
			Exit Sub
		End If
		DC.dalbevio.DeviceCount = 1
		' KeyCount is at least 1 even when there are no keys; buffers are filled only when rows
		' exist. Each key gets the type byte, ST_S2, the time zone, ST_S1 as mode, sBytes parsed
		' as hex and ST_I1 as the counter.
		DC.dalbevio.KeyCount = MaxI(1, XSatzAnzPuffer)
		If XSatzAnzPuffer > 0 Then
			DC.dalbevio.Set_DevKeyCntBuf(1, XSatzAnzPuffer)
			For yKey24 = 1 To XSatzAnzPuffer
				yID14 = valHexStrB(XSTab(yKey24, 1))
				y3 = valI(XSTab(yKey24, 2))
				TZ = valB(XSTab(yKey24, 3)) 'ZeitzonenNr
				xModus = valB(XSTab(yKey24, 4))
				ZeitZone = valHexStrI(XSTab(yKey24, 7))
				count8 = valI(XSTab(yKey24, 8))
				DC.dalbevio.Set_KeyBuf_OEM(1, yKey24, xModus, cmd32, cmdD, ZeitZone, count8)
				DC.dalbevio.Set_KeyBuf(1, yKey24, yID14, y3, TZ)
			Next
		End If
		Erase XSTab
		'20 Schlüssel pro Timeoutbox senden
		xx = 20
		' The packet count is keys divided by 20, rounded up. CInt(True) is -1, so Abs adds 1 when
		' there is a remainder: 45 keys give 2 + 1 = 3 packets, 40 give 2, and 0 give 0 with the
		' bar forced to 1.
		xCount = XSatzAnzPuffer \ xx + System.Math.Abs(CInt(Not XSatzAnzPuffer Mod xx = 0))
		pbProgdev.Value = 0
		pbProgdev.Maximum = MaxI(1, xCount)
		'sending: commmand:
		If xHK8 Then
			xCmd = "O8³"
		Else
			xCmd = "M°"
		End If
		Call ELS_4.xTimer2(800, 1)
		DC.dalbevio.KeyDevice = 1
		' The packet number yx goes in the argument position that other calls use for the block
		' number. KeyDevice = 1 selects the buffer filled above.
		For yx = 1 To xCount
			If Not DC.Send_DalbeVio(DEVICE1.xdevice(ReaderIdx).IP_Adresse, DEVICE1.xdevice(ReaderIdx).IP_Port, DEVICE1.xdevice(ReaderIdx).DeviceTyp.Value, DEVICE1.xdevice(ReaderIdx).DeviceSNr.Value, DEVICE1.xdevice(ReaderIdx).DeviceDesc, xCmd, yx, 2, burst, sRet) Then
				DEVICE1.xdevice(ReaderIdx).DeviceTypDesc = "error"
				Exit Sub
			End If
			pbProgdev.Value = pbProgdev.Value + 1
		Next
		If pbProgdev.Value = 0 Then
			pbProgdev.Value = 1
		End If
		Do While xTimer2(0, 2) = False
			Call DoEvents(True)
		Loop
	End Sub

	''' <summary>
	''' Sends the blacklist to a handheld of type '08' or '09' whose ProgFlag is at least 30; other
	''' types do nothing. 'C8' with buffer '08' at address 1 goes first, followed by a wait. Entries
	''' not de-initialised and with Prog_Gueltig_bis in the future then go out with 'M8' in packets
	''' of 20. A failed send sets hdev.DeviceTypDesc to 'error'.
	''' </summary>
	Public Sub PRO_PDA_BlacklistProg(ByRef hdev As CONSTS.DeviceType, ByVal lblProgdevInfo As Label, ByVal pbProgdev As ProgressBar, ByRef DbError As Boolean)
		Dim EndOfTable As Boolean
		Dim xSTaError As Integer
		Dim XSatzAnzPuffer As Integer
		Dim yx As Integer
		Dim sKS As String
		Dim BlacklistSort() As Integer
		Dim burst As Boolean
		Dim yID2 As Integer
		Dim Y10 As String
		Dim yReservierteListeSize As Integer
		Dim XFeldAnz As Integer
		Dim XSatzAnz As Integer
		Dim xReservierteListeSize As Integer
		Dim yKey As Integer
		Dim XSTab(,) As String
		Dim inMessage As String
		Dim sh As String
		Dim xx As Integer
		Dim xID10 As Integer
		Dim y2 As String
		Dim xID14 As Byte
		Dim y1 As String
		Dim xCount As Integer
		Dim XFeld As String
		Dim XOrdr As String
		Dim XTbl As String
		Dim XBed As String
		Dim Y11 As String
		Dim xTransponderRechtZE As Byte
		Dim GueltigBis As String
		Dim yName As String
		Dim yDeviceTyp As String

		inMessage = ""
		burst = True
		yDeviceTyp = hdev.DeviceTyp.Value
		Select Case yDeviceTyp
			Case "08", "09" 'ITT-PDA!!!
				If hdev.ProgFlag < 30 Then Exit Sub
				Y11 = "<" & hdev.DeviceDesc & ">" & vbCrLf
				Y10 = LG(1425) & " .........." & vbCrLf & LG(611)
				lblProgdevInfo.Text = Y11 & Y10
				pbProgdev.Value = 0
				pbProgdev.Maximum = 1
				Call ELS_4.xTimer2(800, 1)
				sKS = "C8"
				Call DC.dalbevio.Set_EpromAddr(1, -1)
				Call DC.dalbevio.Set_EpromHexBuf("08")
				If Not DC.Send_DalbeVio(hdev.IP_Adresse, hdev.IP_Port, hdev.DeviceTyp.Value, hdev.DeviceSNr.Value, hdev.DeviceDesc, sKS, -1, 2, burst, inMessage) Then
					hdev.DeviceTypDesc = "error"
					Exit Sub
				End If
				pbProgdev.Value = 1
				Do While xTimer2(0, 2) = False
					Call DoEvents(True)
				Loop
				' Capacity: the ini value Blacklist_Reserved, default 200 and clamped to 30–600,
				' is held back from 2600 entries. The default leaves 2400; '10' becomes 30 and
				' leaves 2570; '900' becomes 600 and leaves 2000.
				sh = SearchIniString(ELS_4.ELS4_Inifile, "Settings", "Blacklist_Reserved", "")
				If sh = "" Then
					xReservierteListeSize = 200
				Else
					xReservierteListeSize = valI(sh)
					xReservierteListeSize = MaxI(30, xReservierteListeSize)
					xReservierteListeSize = MinI(600, xReservierteListeSize)
				End If
				yReservierteListeSize = 2600 - xReservierteListeSize
				Y10 = LG(1426) & " .........." & vbCrLf & LG(611)
				lblProgdevInfo.Text = Y11 & Y10
				pbProgdev.Value = 0
				Call DoEvents(False)
				XTbl = "domtronic.Stamm_Blacklist"
				XBed = "where DeInitialisiert=0 and Prog_Gueltig_bis > now(*)"
				XSatzAnz = ELS_4.Get_Count(XTbl, XBed, 1, DbError)
				If DbError Then Exit Sub
				' Above capacity, only the newest entries are read, ordered by LetzteAenderung_am
				' descending, and xSTaError counts those left out.
				If XSatzAnz > yReservierteListeSize Then
					xSTaError = XSatzAnz - yReservierteListeSize
					XSatzAnz = yReservierteListeSize
				End If
				XFeld = "TransponderTypSNr"
				XOrdr = "order by LetzteAenderung_am DESC"
				XFeldAnz = 1
				ReDim XSTab(XSatzAnz, XFeldAnz)
				If Not ReadXRowsXFields(XTbl, XFeld, XBed, XOrdr, XFeldAnz, XSatzAnz, XSTab, 100, XSatzAnzPuffer, EndOfTable, 0, 0) Then
					Erase XSTab
					Exit Sub
				End If
				DC.dalbevio.DeviceCount = 1
				DC.dalbevio.KeyCount = MaxI(1, XSatzAnzPuffer)
				If XSatzAnzPuffer > 0 Then
					' Overflow notice: shows the date of the oldest entry that still fit, and
					' writes a missing ini value back as its default.
					If xSTaError > 0 Then
						XFeld = "LetzteAenderung_am"
						XBed = "where TransponderTypSNr=" & AddHk((XSTab(XSatzAnzPuffer, 1)))
						GueltigBis = ELS_4.Get_Field(XTbl, XFeld, XBed, DbError, False)
						If DbError Then
							Erase XSTab
							Exit Sub
						End If
						yName = using1I(LG(1428), yReservierteListeSize + xSTaError) & vbCrLf & vbCrLf
						yName = yName & using2I(LG(1429), xReservierteListeSize, yReservierteListeSize) & vbCrLf
						yName = yName & using1S(LG(1430), DateTimeDbToGr(GueltigBis))
						Call MsgBoxDbg(yName, MsgBoxStyle.Exclamation, "")
						If sh = "" Then Call WriteIniString(ELS_4.ELS4_Inifile, "Settings", "Blacklist_Reserved", CStr(xReservierteListeSize))
					End If
					' Entries are sent in the order SortStringArray gives for the
					' TransponderTypSNr text. Each splits into a type byte from the first two
					' characters and a serial from the next eight, both hex-parsed, with time zone
					' 0.
					ReDim BlacklistSort(XSatzAnzPuffer)
					Call SortStringArray(1, XSatzAnzPuffer, XSTab, BlacklistSort, False)
					xTransponderRechtZE = 0
					DC.dalbevio.Set_DevKeyCntBuf(1, XSatzAnzPuffer)
					For yKey = 1 To XSatzAnzPuffer
						yID2 = BlacklistSort(yKey)
						y1 = Mid(XSTab(yID2, 1), 1, 2)
						y2 = Mid(XSTab(yID2, 1), 3, 8)
						xID14 = valHexStrB(y1)
						xID10 = valHexStrI(y2)
						DC.dalbevio.Set_KeyBuf(1, yKey, xID14, xID10, xTransponderRechtZE)
					Next
				End If
				Erase XSTab
				'20 Schlüssel pro Timeoutbox senden
				xx = 20
				xCount = XSatzAnzPuffer \ xx + System.Math.Abs(CInt(Not XSatzAnzPuffer Mod xx = 0))
				pbProgdev.Value = 0
				pbProgdev.Maximum = MaxI(1, xCount)
				'sending: commmand:
				sKS = "M8"
				Call ELS_4.xTimer2(800, 1)
				DC.dalbevio.KeyDevice = 1
				For yx = 1 To xCount
					If Not DC.Send_DalbeVio(hdev.IP_Adresse, hdev.IP_Port, hdev.DeviceTyp.Value, hdev.DeviceSNr.Value, hdev.DeviceDesc, sKS, yx, 2, burst, inMessage) Then
						hdev.DeviceTypDesc = "error"
						Exit Sub
					End If
					pbProgdev.Value = pbProgdev.Value + 1
				Next
				If pbProgdev.Value = 0 Then
					pbProgdev.Value = 1
				End If
				Do While xTimer2(0, 2) = False
					Call DoEvents(True)
				Loop
		End Select

	End Sub

	''' <summary>
	''' Blacklist transfer for readers: type '36' uses C8³ then B8³, and the other accepted types W°
	''' then V°; '20', '40', '42' and unknown types exit. burst is False here, and a failed send
	''' marks DEVICE1.xdevice(ReaderIdx).
	''' </summary>
	Public Sub PRO_ACM3_BlacklistProg(ByVal dIdx As Integer, ByVal lblProgdevInfo As Label, ByVal pbProgdev As ProgressBar, ByRef DbError As Boolean)
		Dim xHK8 As Boolean
		Dim EndOfTable As Boolean
		Dim xSTaError As Integer
		Dim XSatzAnzPuffer As Integer
		Dim yx As Integer
		Dim xCmd As String
		Dim ReaderIdx As Integer
		Dim BlacklistSort() As Integer
		Dim burst As Boolean
		Dim yID2 As Integer
		Dim y16 As String
		Dim yReservierteListeSize As Integer
		Dim XFeldAnz As Integer
		Dim XSatzAnz As Integer
		Dim xReservierteListeSize As Integer
		Dim yKey As Integer
		Dim XSTab(,) As String
		Dim sRet As String
		Dim sh As String
		Dim xx As Integer
		Dim xID10 As Integer
		Dim y2 As String
		Dim xID14 As Byte
		Dim y1 As String
		Dim xCount As Integer
		Dim XFeld As String
		Dim XOrdr As String
		Dim XTbl As String
		Dim XBed As String
		Dim xDeviceName As String
		Dim xTransponderRechtZE As Byte
		Dim GueltigBis As String
		Dim yName As String
		Dim xDeviceTyp As String

		sRet = ""
		burst = False
		xDeviceTyp = DEVICE1.xdevice(dIdx).DeviceTyp.Value
		Select Case xDeviceTyp
			Case "36"
				'RF_LESER_O_Wand
				xHK8 = True
				ReaderIdx = dIdx
			Case "20"
				Exit Sub '  DomNetManager v1
			Case "40"
				Exit Sub '  RF_NetManager_A
			Case "42"
				Exit Sub '  RF_NetManager_A1
			Case "21", "22", "41", "49", "4B", "4D", "4F"
				'DomNetManager v1.1 non-PRO
				'RF_NetManager_B
				'RF_NetManager_B1
				'RF_NetManager_Ba
				'RF_NetManager_C
				'RF_NetManager_C2
				ReaderIdx = dIdx
			Case Else
				Exit Sub
		End Select

		xDeviceName = DEVICE1.LeserName(DEVICE1.xdevice(ReaderIdx).DeviceNr, DEVICE1.xdevice(ReaderIdx).LeserNr, DEVICE1.xdevice(ReaderIdx).DeviceDesc, DEVICE1.xdevice(ReaderIdx).DeviceTyp.Value) & vbCrLf
		y16 = LG(1425) & " .........." & vbCrLf & LG(611)
		lblProgdevInfo.Text = xDeviceName & y16
		pbProgdev.Value = 0
		pbProgdev.Maximum = 1
		'sending cmd:
		If xHK8 Then
			xCmd = "C8³"
		Else
			xCmd = "W°"
		End If
		Call ELS_4.xTimer2(800, 1)
		If Not DC.Send_DalbeVio(DEVICE1.xdevice(ReaderIdx).IP_Adresse, DEVICE1.xdevice(ReaderIdx).IP_Port, DEVICE1.xdevice(ReaderIdx).DeviceTyp.Value, DEVICE1.xdevice(ReaderIdx).DeviceSNr.Value, DEVICE1.xdevice(ReaderIdx).DeviceDesc, xCmd, -1, 2, burst, sRet) Then
			DEVICE1.xdevice(ReaderIdx).DeviceTypDesc = "error"
			Exit Sub
		End If
		pbProgdev.Value = 1
		Do While xTimer2(0, 2) = False
			Call DoEvents(True)
		Loop
		' Same capacity rule as PRO_PDA_BlacklistProg: the default of 200 reserved leaves 2400
		' entries, and values are clamped to 30–600.
		sh = SearchIniString(ELS4_Inifile, "Settings", "Blacklist_Reserved", "")
		If sh = "" Then
			xReservierteListeSize = 200
		Else
			xReservierteListeSize = valI(sh)
			xReservierteListeSize = MaxI(30, xReservierteListeSize)
			xReservierteListeSize = MinI(600, xReservierteListeSize)
		End If
		yReservierteListeSize = 2600 - xReservierteListeSize
		xDeviceName = DEVICE1.LeserName(DEVICE1.xdevice(ReaderIdx).DeviceNr, DEVICE1.xdevice(ReaderIdx).LeserNr, DEVICE1.xdevice(ReaderIdx).DeviceDesc, DEVICE1.xdevice(ReaderIdx).DeviceTyp.Value) & vbCrLf
		y16 = LG(1426) & " .........." & vbCrLf & LG(611)
		lblProgdevInfo.Text = xDeviceName & y16
		pbProgdev.Value = 0
		Call DoEvents(False)
		XTbl = "domtronic.Stamm_Blacklist"
		XBed = "where DeInitialisiert=0 and Prog_Gueltig_bis > now(*)"
		XSatzAnz = ELS_4.Get_Count(XTbl, XBed, 1, DbError)
		If DbError Then Exit Sub
		' With 2500 active entries and 2400 capacity, xSTaError is 100 and only the 2400 newest
		' are read.
		If XSatzAnz > yReservierteListeSize Then
			xSTaError = XSatzAnz - yReservierteListeSize
			XSatzAnz = yReservierteListeSize
		End If
		XFeld = "TransponderTypSNr"
		XOrdr = "order by LetzteAenderung_am DESC"
		XFeldAnz = 1
		ReDim XSTab(XSatzAnz, XFeldAnz)
		If Not ReadXRowsXFields(XTbl, XFeld, XBed, XOrdr, XFeldAnz, XSatzAnz, XSTab, 100, XSatzAnzPuffer, EndOfTable, 0, 0) Then
			Erase XSTab
			Exit Sub
		End If
		DC.dalbevio.DeviceCount = 1
		DC.dalbevio.KeyCount = MaxI(1, XSatzAnzPuffer)
		If XSatzAnzPuffer > 0 Then
			If xSTaError > 0 Then
				XFeld = "LetzteAenderung_am"
				XBed = "where TransponderTypSNr=" & AddHk((XSTab(XSatzAnzPuffer, 1)))
				GueltigBis = ELS_4.Get_Field(XTbl, XFeld, XBed, DbError, False)
				If DbError Then
					Erase XSTab
					Exit Sub
				End If
				yName = using1I(LG(1428), yReservierteListeSize + xSTaError) & vbCrLf & vbCrLf
				yName = yName & using2I(LG(1429), xReservierteListeSize, yReservierteListeSize) & vbCrLf
				yName = yName & using1S(LG(1430), DateTimeDbToGr(GueltigBis))
				Call MsgBoxDbg(yName, MsgBoxStyle.Exclamation, "")
				If sh = "" Then Call WriteIniString(ELS4_Inifile, "Settings", "Blacklist_Reserved", CStr(xReservierteListeSize))
			End If
			ReDim BlacklistSort(XSatzAnzPuffer)
			Call SortStringArray(1, XSatzAnzPuffer, XSTab, BlacklistSort, False)
			xTransponderRechtZE = 0
			DC.dalbevio.Set_DevKeyCntBuf(1, XSatzAnzPuffer)
			For yKey = 1 To XSatzAnzPuffer
				yID2 = BlacklistSort(yKey)
				y1 = Mid(XSTab(yID2, 1), 1, 2)
				y2 = Mid(XSTab(yID2, 1), 3, 8)
				xID14 = valHexStrB(y1)
				xID10 = valHexStrI(y2)
				DC.dalbevio.Set_KeyBuf(1, yKey, xID14, xID10, xTransponderRechtZE)
			Next
		End If
		Erase XSTab
		'20 Schlüssel pro Timeoutbox senden
		xx = 20
		' Packets of 20, rounded up: 2400 entries give 120 packets and 21 entries give 2.
		xCount = XSatzAnzPuffer \ xx + System.Math.Abs(CInt(Not XSatzAnzPuffer Mod xx = 0))
		pbProgdev.Value = 0
		pbProgdev.Maximum = MaxI(1, xCount)
		'sending: commmand:
		If xHK8 Then
			xCmd = "B8³"
		Else
			xCmd = "V°"
		End If
		Call ELS_4.xTimer2(800, 1)
		DC.dalbevio.KeyDevice = 1
		For yx = 1 To xCount
			If Not DC.Send_DalbeVio(DEVICE1.xdevice(ReaderIdx).IP_Adresse, DEVICE1.xdevice(ReaderIdx).IP_Port, DEVICE1.xdevice(ReaderIdx).DeviceTyp.Value, DEVICE1.xdevice(ReaderIdx).DeviceSNr.Value, DEVICE1.xdevice(ReaderIdx).DeviceDesc, xCmd, yx, 2, burst, sRet) Then
				DEVICE1.xdevice(ReaderIdx).DeviceTypDesc = "error"
				Exit Sub
			End If
			pbProgdev.Value = pbProgdev.Value + 1
		Next
		If pbProgdev.Value = 0 Then
			pbProgdev.Value = 1
		End If
		Do While xTimer2(0, 2) = False
			Call DoEvents(True)
		Loop
	End Sub

End Module
