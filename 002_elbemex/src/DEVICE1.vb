' Holds the shared device tables, online status codes and send settings of the device layer, plus
' helpers that read device, reader and time-zone data from the quadalin tables through
' ReadXRowsXFields and Get_Field. Online status is a plain integer: the SetOnline functions move
' it between ok, try-again and programming, and xCheckForMsg reads it while scanning xDevice.
' Build_SendDevice fills the global SendDevice from the TCP_IP_ON_ACCESS section of the line ini
' file, and Check_TcpIpOnAccess_IniFile tests a value tied to ANLAGEN_NR in that same section. The
' LeserName family turns a device record or a Devices row into a display name, and the Get_
' functions return False and leave defaults when a read fails.
Option Strict Off
Option Explicit On
Partial Module DEVICE1
	
	Public Const ONLINE_PROGDEV As Integer = - 3
	Public Const ONLINE_WAITING As Integer = - 2
	Public Const ONLINE_OK As Integer = - 1
	Public Const ONLINE_DISABLED As Integer = 0
	Public Const ONLINE_TRY_AGAIN As Integer = 1
    Public Const ONLINE_ERROR As Integer = 37
	Public Const MAX_ONLINE_CHECK As Integer = 4 'wenn nach 4 call nichts kam, Meldung abgeben und disablen
	
	''' <summary>
	''' Build_SendDevice resizes this to SendDeviceAnz and fills it from index 1; when the list is
	''' "*" it is left as it was.
	''' </summary>
	Public sDevice() As String
	''' <summary>
	''' Read with indexes 1 to ActiveDevices by xCheckForMsg and Get_DeviceIndex, so slot 0 is never
	''' scanned.
	''' </summary>
	Public xDevice() As CONFIG.DeviceType
	Public hDevice() As Integer
	Public ProgDeviceX() As Boolean
	Public ProgGeraetDX() As Boolean
	Public ProgModemDX() As Boolean
	Public ProgFailed() As Boolean
	Public SendDevice As CONFIG.SendDeviceType
	Public xEpromBuf As String
	Public xEpromAdr As Integer
	Public xEpromLen As Integer
	Public ActiveDevices As Integer
	Public ProgDeviceWaiting As Integer
	Public HandheldCount As Integer
	Public SendDeviceAnz As Integer
	Public ReadVersionRequired As Boolean
	Public SendDeviceAll As Boolean
	Public R1_CmdDone As Boolean
	
	''' <summary>
	''' Get_Zeitzonen_XX sets indexes 1 to 32 for time zones found in the Zeitzonen table; index 0
	''' is cleared but not set by it.
	''' </summary>
	Public ZzoneDa(32) As Boolean
	
	''' <summary>
	''' Counts a device as online and returns True when its status may be treated as ok. Type "17"
	''' is counted only when already ok and returns False in both cases. For other types, ok counts
	''' and returns True; try-again is promoted to ok only for type "11"; any other status returns
	''' False with nothing changed. Example: type "11" with status 1 becomes -1, the counter grows
	''' by 1 and the result is True.
	''' </summary>
	Public Function SetOnlineOnlineOk(ByVal DeviceTyp As String, ByRef OnlineStatus As Integer, ByRef OnlineOkCnt As Integer) As Boolean
		If DeviceTyp = "17" Then
			If OnlineStatus = ONLINE_OK Then
				incrI(OnlineOkCnt, 1)
			End If
			Exit Function
		End If
		If OnlineStatus = ONLINE_OK Then
			incrI(OnlineOkCnt, 1)
		ElseIf OnlineStatus = ONLINE_TRY_AGAIN Then 
			If DeviceTyp = "11" Then
				OnlineStatus = ONLINE_OK
				incrI(OnlineOkCnt, 1)
			Else
				Exit Function
			End If
		Else
			Exit Function
		End If
		SetOnlineOnlineOk = True
	End Function
	
	''' <summary>
	''' Switches an ok or try-again status to ONLINE_PROGDEV and returns True; type "17" and every
	''' other status leave the status unchanged and return False.
	''' </summary>
	Public Function SetOnlineProgDev(ByVal DeviceTyp As String, ByRef OnlineStatus As Integer) As Boolean
		
		If DeviceTyp = "17" Then
			Exit Function
		End If
		
		If OnlineStatus = ONLINE_OK Or OnlineStatus = ONLINE_TRY_AGAIN Then
			OnlineStatus = ONLINE_PROGDEV
			SetOnlineProgDev = True
		End If
		
	End Function
	
    ''' <summary>
    ''' Rotates left one character per pass, so cnt larger than the length wraps around: "ABCD" with
    ''' cnt 5 gives "BCDA". A negative cnt runs no pass and returns s unchanged.
    ''' </summary>
    Public Function RotateStringLeft(ByVal s As String, ByVal cnt As Integer) As String
		Dim x, left1, right1 As String
		Dim i, l As Integer
		
		l = Len(s)
		
		If l = 0 Then
            RotateStringLeft = ""
            Exit Function
        ElseIf cnt = 0 Or l = 1 Then
            RotateStringLeft = s
            Exit Function
        End If
		
		x = s
		
		For i = 1 To cnt
			left1 = Mid(x, 1, 1)
			right1 = Mid(x, 2)
			x = right1 & left1
		Next 
		
        RotateStringLeft = x
		
	End Function
	
	
	''' <summary>
	''' Returns True only when the 8-character hex value stored in TCP_IP_ON_ACCESS under the key
	''' built from ANLAGEN_NR, XORed with two values derived from ANLAGEN_NR, gives exactly 1. Any
	''' other length, including the "@" returned for a missing key, gives False.
	''' </summary>
	Public Function Check_TcpIpOnAccess_IniFile() As Boolean
		
		Dim s, Srot, h1, h2, h3, ss, ssx As String
		Dim ch1, ch2, val3, vh0, vh1, l As Integer
		
		s = USINGX.using1I("License_#", ANLAGEN_NR)
		
		Srot = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", s, "@")
		
        l = Len(Srot)
		If l <> 8 Then
			Exit Function
		End If
		
		ch1 = valHexStrI(Srot)
		
		' ch2 places the character codes of "T" and "X" in the upper two bytes and adds ANLAGEN_NR
		' into the lower part.
		h1 = Hex(Asc("T"))
		h2 = Hex(Asc("X"))
		ch2 = valHexStrI(h1 & h2 & "0000")
		ch2 = ch2 + ANLAGEN_NR
		
		' The remainder 0 to 7 sets how many places the eight-digit string is rotated before it is
		' read as hex.
		vh0 = ANLAGEN_NR Mod 8
		
		ss = "21972302"
		
		ssx = RotateStringLeft(ss, vh0)
		
		vh1 = valHexStrI(ssx)
		
		val3 = ch1 Xor ch2 Xor vh1
		
		h3 = Hex(val3)
		
		' Hex returns "1" only for the value 1, so every other XOR result fails.
		Check_TcpIpOnAccess_IniFile = (h3 = "1")
		
	End Function
	
	''' <summary>
	''' Reads the send target from TCP_IP_ON_ACCESS, where "@" marks an absent key. A SendWhat other
	''' than NA, PN or KA, or a missing host or empty port, beeps and stops; after a host or port
	''' failure SendWhat is cleared again, so callers see no send kind. Every later field is only
	''' set once these three keys pass.
	''' </summary>
	Public Sub Build_SendDevice(ByVal SendDev As String)
		
		Dim a() As String
		Dim s As String
		Dim i As Integer
		
		s = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "SendWhat", "@")
		
		Select Case UCase(s)
			Case "NA", "PN", "KA"
                SendDevice.SendWhat = UCase(s)
            Case Else
                Beep()
                Exit Sub
        End Select
		
		s = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "RemoteHost", "@")
		If s = "@" Then
            SendDevice.SendWhat = ""
            Beep()
            Exit Sub
        End If
		SendDevice.xdev.IP_Adresse = LCase(s)
		
		s = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "RemotePort", "@")
		If s = "@" Then
            SendDevice.SendWhat = ""
            SendDevice.xdev.IP_Adresse = ""
            Beep()
            Exit Sub
        End If
		SendDevice.xdev.Port = s
        If SendDevice.xdev.Port = "" Then
            SendDevice.SendWhat = ""
            SendDevice.xdev.IP_Adresse = ""
            Beep()
            Exit Sub
        End If
		
		s = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "SendLength", "@")
		If s <> "@" Then
			' Without a positive SendLength, from this key or from earlier, the two format flags
			' are not read.
			SendDevice.SendLength = StringToInt(s, 0, 0, 80)
		End If
        If SendDevice.SendLength > 0 Then
            s = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "FormatLeft", "@")
            ' The flags become True only for the exact value "1"; an absent key yields "@" and
            ' therefore False.
            SendDevice.FormatLeft = s = "1"
            s = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "FormatZero", "@")
            SendDevice.FormatZero = s = "1"
        End If
		
		
		
		s = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "IncludeDateTime", "@")
		SendDevice.IncludeDateTime = s = "1"
		
		
        s = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "IncludeDeviceID", "@")
        SendDevice.IncludeDeviceID = s = "1"

        s = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "IncludeDeviceTyp", "@")
        SendDevice.IncludeDeviceTyp2 = s = "1"

        s = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "IncludeDeviceRdr", "@")
        SendDevice.IncludeDeviceRdr1 = s = "1"

        s = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "IncludeReaderNr", "@")
		SendDevice.IncludeReaderNr = s = "1"
        ' The reader-number length and its format flags are only read when reader numbers are
        ' included at all.
        If SendDevice.IncludeReaderNr Then
            s = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "SendReaderLength", "@")
            If s <> "@" Then
                SendDevice.SendReaderLength = StringToInt(s, 0, 0, 20)
            End If
            If SendDevice.SendReaderLength > 0 Then
                s = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "FormatReaderLeft", "@")
                SendDevice.FormatReaderLeft = s = "1"
                s = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "FormatReaderZero", "@")
                SendDevice.FormatReaderZero = s = "1"
            End If
        End If
		
		
		s = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "FieldSeparator", "@")
		If s <> "@" Then
			SendDevice.FieldSeparator = s
		End If
		
		' EndMessageWith is a comma list of character codes, e.g. "13,10" gives carriage return
		' plus line feed; entries for which StringToInt returns 256 are left out, and the first
		' entry starts the string afresh.
		s = SearchIniString(LINE_Inifile, "TCP_IP_ON_ACCESS", "EndMessageWith", "@")
		
		If s <> "@" Then
			a = Split(s, ",", -1, CompareMethod.Text)
			s = ""
			For i = 1 To UBound(a) + 1
				If i = 1 Then
					Dim ii As Integer
					ii = StringToInt(a(0), 256, 0, 256)
					If ii <> 256 Then
                        s = Chr(ii)
					End If
				Else
					Dim ii As Integer
					ii = StringToInt(a(i - 1), 256, 0, 256)
					If ii <> 256 Then
                        s = s & Chr(ii)
					End If
				End If
				SendDevice.EndMessageWith = s
			Next 
		End If
		
		' The send target is stored as a device record of type "FF" with eight zero digits as
		' serial, its host as description and its port as reader number.
		SendDevice.xdev.DeviceTyp.Value = "FF"
        SendDevice.xdev.DeviceSNr.Value = StringS("0", 8)
		SendDevice.xdev.DeviceDesc = SendDevice.xdev.IP_Adresse
		SendDevice.xdev.LeserNr = SendDevice.xdev.Port
		
		' SendDev is a comma list of device entries; a single "*" sets SendDeviceAll and leaves
		' sDevice alone, any other list is trimmed into sDevice from index 1.
		a = Split(SendDev, ",", -1, CompareMethod.Text)
		
		SendDeviceAnz = UBound(a) + 1
        If SendDeviceAnz = 1 And Trim(a(0)) = "*" Then
            SendDeviceAll = True
        Else
            ReDim sDevice(SendDeviceAnz)
            For i = 1 To SendDeviceAnz
                sDevice(i) = Trim(a(i - 1))
            Next
        End If
		
	End Sub
	
	''' <summary>
	''' For the six reader types listed, maps the type to its companion code and fills name, short
	''' name and ZE booking flag for one reader; any other type returns True with the ByRef values
	''' untouched. Device_History is asked first for the newest row at or before erDatum, then
	''' Device_OtherData; a failed read returns False. If neither has a row, xName becomes the
	''' incoming name cut to 20 characters, " - ", lg(2) and the reader index, or "B" for index 1 on
	''' type "43".
	''' </summary>
	Public Function Get_DeviceReaderInfo(ByVal DeviceTyp As String, ByVal erDatum As String, ByVal DeviceNr As Integer, ByVal LeserIdx As Integer, ByRef KBez20 As String, ByRef xName As String, ByRef ZEBuc As Integer) As Boolean
		
		Dim dtyp2, dsnr10, dTab, dFld, dWhere, dSort As String
		Dim dDevX, dReq, dAllArr As Integer
		Dim dEof, dDatenbankError As Boolean
        Dim dArr(,) As String

        Select Case DeviceTyp
            Case "32"
                dtyp2 = "31"
            Case "34"
                dtyp2 = "33"
            Case "36"
                dtyp2 = "35"
            Case "3C"
                dtyp2 = "3B"
            Case "3E"
                dtyp2 = "3D"
            Case "4F"
                dtyp2 = "43"
            Case Else
                Get_DeviceReaderInfo = True
                Exit Function
        End Select

        dTab = "quadalin.Device_History"
        dFld = "Beschreibung,LeserNr,ZE_Buchung"
        ' The history key is the two-character companion type followed by LeserIdx formatted to
        ' eight places by str0.
        dsnr10 = dtyp2 & str0(LeserIdx, 8)
        ' Appending ":59" to the first 16 characters of erDatum makes rows changed later within
        ' that same minute still match.
        dWhere = WSQLLINE.Convert_DateTime(Mid(erDatum, 1, 16) & ":59")
        dWhere = using2S("where DeviceTypSNr='#' and LetzteAenderung_am <= #", dsnr10, dWhere)
        dWhere = dWhere & " and DeviceNr=" & DeviceNr
        dSort = "order by LetzteAenderung_am desc"
        dReq = 3
        dAllArr = 1
        ReDim dArr(dAllArr, dReq)
        If Not ReadXRowsXFields(dTab, dFld, dWhere, dSort, dReq, dAllArr, dArr, 100, dEof, dDevX, dDatenbankError, 1) Then
            dArr = Nothing
            Exit Function
        End If

        If dDevX > 0 Then
            ' From history, Beschreibung goes to xName and the LeserNr column to KBez20.
            xName = dArr(1, 1)
            KBez20 = dArr(1, 2)
            ZEBuc = valI(dArr(1, 3))
            dArr = Nothing
            Get_DeviceReaderInfo = True
            Exit Function
        End If

        dTab = "quadalin.Device_OtherData"
        dFld = "Beschreibung,KBez20,ZE_Buchung"
        dWhere = "where DeviceNr=" & DeviceNr & " and DeviceTyp=" & AddHk(dtyp2)
        dWhere = dWhere & " and LeserIdx=" & LeserIdx
        dSort = ""
        dReq = 3
        dAllArr = 1
        ReDim dArr(dAllArr, dReq)
        If Not ReadXRowsXFields(dTab, dFld, dWhere, dSort, dReq, dAllArr, dArr, 100, dEof, dDevX, dDatenbankError, 0) Then
            dArr = Nothing
            Exit Function
        End If
        If dDevX = 0 Then
            xName = StringMaxChars(xName, 20) & " - " & lg(2) & " "
            If LeserIdx = 1 And dtyp2 = "43" Then
                xName = xName & "B"
            Else
                xName = xName & LeserIdx
            End If
            KBez20 = ""
            ZEBuc = 0
        Else
            xName = dArr(1, 1)
            KBez20 = dArr(1, 2)
            ZEBuc = valI(dArr(1, 3))
        End If

        dArr = Nothing
        Get_DeviceReaderInfo = True

    End Function
	
	''' <summary>
	''' Resolves a type and serial to DeviceNr, reader number, name, ZE flag and tenant, resetting
	''' every output except xName first. dTyp "null" sets xName to lg(85) and returns False. xName
	''' starts as a fallback made of type characters 2-3, serial characters 2-9 and lg(86). With
	''' erDatum set, Device_History at that time is tried first; if it has no row the loop makes one
	''' more pass on Devices with dDeviceNotFound set, so reader number and ZE flag stay empty and
	''' xName keeps the fallback, while the tenant is still taken.
	''' </summary>
	Public Function Get_DeviceInfo(ByVal erDatum As String, ByVal dTyp As String, ByVal dSNr As String, ByRef DeviceNr As Integer, ByRef LeserNr As String, ByRef xName As String, ByRef ZEBuc As Integer, ByRef DeviceMndt As Integer) As Boolean
		
        Dim dTab, dFld, dWhere, dSort, dDatum As String
        Dim dReq, dAllArr, dDevX As Integer
		Dim dDeviceNotFound, dEof, dDatenbankError As Boolean
		Dim Fehler1, dHistIni As Boolean
		
		DeviceNr = 0
		LeserNr = ""
		ZEBuc = 0
		DeviceMndt = 0
		
		
		If dTyp = "null" Then
            xName = lg(85)
            Exit Function
        End If

        xName = Mid(dTyp, 2, 2) & "." & Mid(dSNr, 2, 8) & " "
		xName = xName & lg(86)
		
		If erDatum <> "" Then
			dHistIni = True
		End If
		
		Dim dArr(,) As String
		dReq = 5
		dAllArr = 1
		ReDim dArr(dAllArr, dReq)
		dFld = "DeviceNr,LeserNr,Beschreibung,ZE_Buchung,MandantNr"
		Do 
			If dHistIni Then
				dTab = "quadalin.Device_History"
				dDatum = Mid(dTyp, 2, 2) & Mid(dSNr, 2, 8)
				dWhere = WSQLLINE.Convert_DateTime(Mid(erDatum, 1, 16) & ":59")
				dWhere = using2S("where DeviceTypSNr='#' and LetzteAenderung_am <= #", dDatum, dWhere)
				dSort = "order by LetzteAenderung_am desc"
			Else
				dTab = "quadalin.Devices"
				dWhere = using2S("where DeviceTyp=# and DeviceSerienNr=#", dTyp, dSNr)
				dSort = ""
			End If
			If Not ReadXRowsXFields(dTab, dFld, dWhere, dSort, dReq, dAllArr, dArr, 100, dEof, dDevX, dDatenbankError, 1) Then
				dArr = Nothing
				Exit Function
			End If
			
			If dDevX > 0 Then
				DeviceNr = valI(dArr(1, 1))
				If dHistIni Then
					' A history hit whose DeviceNr is gone from Devices returns False with
					' DeviceNr 0 but the historical reader number and name filled in; a database
					' error returns False with DeviceNr 0.
					dDatum = Get_Field("quadalin.Devices", "DeviceNr", "where DeviceNr=" & DeviceNr, Fehler1)
					If Fehler1 Then
						Get_DeviceInfo = False
						DeviceNr = 0
						dArr = Nothing
						Exit Function
					End If
					If dDatum = "" Then
						DeviceNr = 0
						LeserNr = dArr(1, 2)
						xName = dArr(1, 3)
						dArr = Nothing
						Exit Function
					End If
				End If
				If dDeviceNotFound Then
					LeserNr = ""
					ZEBuc = 0
				Else
					xName = dArr(1, 3)
					LeserNr = dArr(1, 2)
					ZEBuc = StringToInt(dArr(1, 4), 0, 0, 0)
				End If
				' The tenant is taken in both branches, including the fallback pass.
				DeviceMndt = StringToInt(dArr(1, 5), 0, 0, 0)
				Get_DeviceInfo = True
				Exit Do
			ElseIf dHistIni Then 
				' The next pass reads quadalin.Devices.
				dDeviceNotFound = True
				dHistIni = False
			Else
				Exit Do
			End If
		Loop 
		
		dArr = Nothing
		
	End Function
	
	''' <summary>
	''' Finds DeviceNr and LineNr in Devices by quoted type and serial; both stay 0 and the result
	''' False when the read fails or no row matches.
	''' </summary>
	Public Function Get_DeviceLineNr(ByVal dTyp2 As String, ByVal dSNr8 As String, ByRef DeviceNr As Integer, ByRef LineNr As Integer) As Boolean
		
		Dim dTab, dFld, dWhere, dSort As String
		Dim dReq, dAllArr, dDevX As Integer
		Dim dEof, dDatenbankError As Boolean
        Dim dArr(,) As String

        DeviceNr = 0
        LineNr = 0

        dReq = 2
        dAllArr = 1
        ReDim dArr(dAllArr, dReq)
        dTab = "quadalin.Devices"
        dFld = "DeviceNr,LineNr"
        dWhere = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", dTyp2, dSNr8)
        dSort = ""
        If Not ReadXRowsXFields(dTab, dFld, dWhere, dSort, dReq, dAllArr, dArr, 100, dEof, dDevX, dDatenbankError, 0) Then
            dArr = Nothing
            Exit Function
        End If

        If dDevX > 0 Then
            DeviceNr = valI(dArr(1, 1))
            LineNr = valI(dArr(1, 2))
            Get_DeviceLineNr = True
        End If

        dArr = Nothing
	End Function
	
	''' <summary>
	''' Sets CheckMsgDone, then for each active device with flags moves bit 4 to bit 1 and bit 8 to
	''' bit 2 (e.g. 12 becomes 3), stopping at the first device that is ONLINE_OK and returning
	''' True; devices after it are not converted in this call. With UDP2 devices present and no TCP
	''' events, every UDP2 device gets LowHighLevelDone bits 1, 2, 4 and 8; with TCP events the
	''' function returns at once. Only when no online device had flags is NoMoreEventsAvailable set
	''' and, for PTG or ACM installations with no programming device waiting, the pass control check
	''' run.
	''' </summary>
	Public Function xCheckForMsg(ByVal TcpEventsAvailable As Boolean) As Boolean
		
		Dim i As Integer
		Dim w1 As Boolean
		
		CheckMsgDone = True
		
		For i = 1 To ActiveDevices
			
			If xDevice(i).CheckForMsg = 0 Then
			Else
				
				If (xDevice(i).CheckForMsg And 4) > 0 Then
					xDevice(i).CheckForMsg = xDevice(i).CheckForMsg Or 1
					' Xor clears bit 4 here because the test above proved it set; the same holds
					' for bit 8 below.
					xDevice(i).CheckForMsg = xDevice(i).CheckForMsg Xor 4
				End If
				If (xDevice(i).CheckForMsg And 8) > 0 Then
					xDevice(i).CheckForMsg = xDevice(i).CheckForMsg Or 2
					xDevice(i).CheckForMsg = xDevice(i).CheckForMsg Xor 8
				End If
				
				If xDevice(i).OnlineStatus = ONLINE_OK Then
					xCheckForMsg = True
					w1 = True
					Exit For
				End If
				
			End If
			
		Next 
		
		If Udp2DeviceCnt > 0 Then
			If Not TcpEventsAvailable Then
				For i = 1 To ActiveDevices
					If xDevice(i).IsUdp2Device Then
						xDevice(i).LowHighLevelDone = xDevice(i).LowHighLevelDone Or 1
						xDevice(i).LowHighLevelDone = xDevice(i).LowHighLevelDone Or 4
						xDevice(i).LowHighLevelDone = xDevice(i).LowHighLevelDone Or 2
						xDevice(i).LowHighLevelDone = xDevice(i).LowHighLevelDone Or 8
					End If
				Next 
			Else
				Exit Function
			End If
		End If
		
		If Not w1 Then
			NoMoreEventsAvailable = True
			If XXX_PTG_DEVICES Or XXX_ACM_DEVICES Then
				If ProgDeviceWaiting = 0 Then
                    PTG_ACM_RDR.Check_PassControl()
                End If
			End If
		End If
		
	End Function
	
	''' <summary>
	''' Writes 1 into a(i) for each "1" at position i+1 of s and 0 otherwise, for i from 0 to x; a
	''' needs at least x+1 elements and positions past the end of s give 0. Example: "101" with x 3
	''' gives 1, 0, 1, 0, since CInt(True) is -1 and Abs turns it into 1.
	''' </summary>
	Public Sub String1ToArray(ByVal s As String, ByRef a() As Byte, ByVal x As Integer)
		
		Dim i As Integer
		
		For i = 0 To x
            a(i) = Math.Abs(CInt(Mid(s, i + 1, 1) = "1"))
        Next
		
	End Sub
	
	''' <summary>
	''' Returns the first slot from 1 to ActiveDevices holding that DeviceNr, or 0 when none
	''' matches.
	''' </summary>
	Public Function Get_DeviceIndex(ByVal DeviceNr As Integer) As Integer
		
		Dim i As Integer
		
		For i = 1 To ActiveDevices
			If xDevice(i).DeviceNr = DeviceNr Then
				Get_DeviceIndex = i
				Exit For
			End If
		Next 
		
	End Function
	
	''' <summary>
	''' DbError is passed straight through from Get_Field.
	''' </summary>
	Public Function Get_DeviceTyp(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As String
		
		Dim dFld, dWhere As String
		
		dFld = "DeviceTyp"
		dWhere = PROTECTOR.WhereDeviceNr(DeviceNr)
		Get_DeviceTyp = Get_Field("quadalin.Devices", dFld, dWhere, DbError)
		
	End Function
	
	''' <summary>
	''' Returns True when Status is "1"; if DX_S0 is "2" it also needs DX_C3 to be exactly 46
	''' characters long. DeviceNotFound is set only when the read succeeds with no row; a failed
	''' read returns False with DeviceNotFound False and LineNr 0.
	''' </summary>
	Public Function Get_DeviceStatusOnline(ByVal DeviceNr As Integer, ByRef LineNr As Integer, ByRef DeviceNotFound As Boolean) As Boolean
		
		Dim dTab, dFld, dWhere, dSort As String
		Dim dReq, dAllArr, dDevX As Integer
		Dim dEof, dDatenbankError As Boolean
        Dim dArr(,) As String

        LineNr = 0
        DeviceNotFound = False

        dReq = 4
        dAllArr = 1
        ReDim dArr(dAllArr, dReq)
        dTab = "quadalin.Devices"
        dFld = "Status,LineNr,DX_S0,DX_C3"
        dWhere = using1I("where DeviceNr=#", DeviceNr)
        dSort = ""
        If Not ReadXRowsXFields(dTab, dFld, dWhere, dSort, dReq, dAllArr, dArr, 100, dEof, dDevX, dDatenbankError, 0) Then
            dArr = Nothing
            Exit Function
        End If

        If dDevX = 0 Then
            dArr = Nothing
            DeviceNotFound = True
            Exit Function
        End If

        If dArr(1, 1) = "1" Then
            If dArr(1, 3) = "2" Then
                Get_DeviceStatusOnline = (Len(dArr(1, 4)) = 46)
            Else
                Get_DeviceStatusOnline = True
            End If
        End If

        LineNr = StringToInt(dArr(1, 2), 0, 0, 0)

        dArr = Nothing

    End Function
	
	''' <summary>
	''' Writes the tab-indented lg(89) message with xxdev to onlineF and returns True; type "17"
	''' writes nothing and returns False.
	''' </summary>
	Public Function Display_NotOnline(ByVal DeviceTyp As String, ByVal xxdev As String) As Boolean
		
		Dim s As String
		
		If DeviceTyp = "17" Then
			Exit Function
		End If
		
		s = vbTab & using1S(lg(89), xxdev)
        onlineF.AddToText(s, 12, False, False)
		
		Display_NotOnline = True
		
	End Function
	
	''' <summary>
	''' Clears ZzoneDa, reads up to 32 ZeitzonenNr rows in ascending order and flags numbers 1 to
	''' 32; any other number shows a message and is skipped. CancelProgram returns False before
	''' clearing, a failed read returns False after clearing.
	''' </summary>
	Public Function Get_Zeitzonen_XX() As Boolean
		
		Dim xZzone As Integer
		Dim da, dZzoneMax, dReq, dAllArr As Integer
		Dim dEof, dDatenbankError As Boolean
        Dim dArr(,) As String

        If CancelProgram Then
            Exit Function
        End If

        System.Array.Clear(ZzoneDa, 0, ZzoneDa.Length)

        dReq = 1
        dAllArr = 32
        ReDim dArr(dAllArr, dReq)
        If Not ReadXRowsXFields("quadalin.Zeitzonen", "ZeitzonenNr", "", "order by ZeitzonenNr asc", dReq, dAllArr, dArr, 100, dEof, dZzoneMax, dDatenbankError, 0) Then
            dArr = Nothing
            Exit Function
        End If
        For da = 1 To dZzoneMax
            xZzone = valI(dArr(da, 1))
            Select Case xZzone
                Case 1 To 32
                    ZzoneDa(xZzone) = True
                Case Else
                    MsgBox1(using1I(lg(90), xZzone), MsgBoxStyle.Exclamation, "")
            End Select
        Next da

        dArr = Nothing
        Get_Zeitzonen_XX = True

    End Function
	
	Public Function LeserNameX(ByRef xdev As CONFIG.DeviceType) As String
		
		LeserNameX = LeserName(xdev.DeviceNr, xdev.DeviceTyp.Value, xdev.LeserNr, xdev.DeviceDesc)
		
	End Function
	
	''' <summary>
	''' MinI keeps shorter descriptions at their own length, so fmStrL only cuts those longer than
	''' 20 characters.
	''' </summary>
	Public Function LeserNameX20(ByRef xdev As CONFIG.DeviceType) As String
		
		Dim s As String
		
		s = fmStrL(xdev.DeviceDesc, MinI(Len(xdev.DeviceDesc), 20))
		
		LeserNameX20 = LeserName(xdev.DeviceNr, xdev.DeviceTyp.Value, xdev.LeserNr, s)
		
	End Function
	
	''' <summary>
	''' Reads type, reader number and description for DeviceNr; when the read fails or finds no row,
	''' the DeviceNr itself, converted to text, is returned.
	''' </summary>
	Public Function Get_LeserName(ByVal DeviceNr As Integer) As String
		
		Dim dDeviceNotFound As Boolean
		Dim l As Integer
		Dim dReq, dAllArr As Integer
        Dim dDatenbankError, dEof As Boolean
        Dim dArr(,) As String

        dReq = 3
        dAllArr = 1
        ReDim dArr(dAllArr, dReq)
        dDeviceNotFound = ReadXRowsXFields("quadalin.Devices", "DeviceTyp,LeserNr,Beschreibung", "where DeviceNr=" & DeviceNr, "", dReq, dAllArr, dArr, 100, dEof, l, dDatenbankError, 0)
        If Not dDeviceNotFound Or l = 0 Then
            dArr = Nothing
            Get_LeserName = DeviceNr
            Exit Function
        End If

        Get_LeserName = LeserName(DeviceNr, dArr(1, 1), dArr(1, 2), dArr(1, 3))
        dArr = Nothing

    End Function
	
	''' <summary>
	''' Builds "&lt;description&gt; [reader]": an empty reader number gives "[" &amp; lg(91) &amp;
	''' ": 5]" for device 5; device 0 or types "0A" and "0B" give "[R3]" for reader R3; other
	''' devices give "[" &amp; leser &amp; ": R3]". The angle-bracket prefix is omitted when the
	''' description is empty.
	''' </summary>
	Public Function LeserName(ByVal DeviceNr As Integer, ByVal DeviceTyp As String, ByVal LeserNr As String, ByVal DeviceDesc As String) As String
		
		Dim lName, s As String
		Dim dIsSmartClassic As Boolean
		
		dIsSmartClassic = (DeviceTyp = "0A" Or DeviceTyp = "0B")
		
		If LeserNr = "" Then
			s = "[" & lg(91) & ": " & DeviceNr & "]"
		Else
			If DeviceNr = 0 Or dIsSmartClassic Then
				s = "[" & LeserNr & "]"
			Else
				s = "[" & leser & ": " & LeserNr & "]"
			End If
		End If
		
		If DeviceDesc = "" Then
			lName = s
		Else
			lName = "<" & DeviceDesc & "> " & s
		End If
		LeserName = lName
		
	End Function
	
	''' <summary>
	''' Same as LeserName with the description first cut to at most 20 characters.
	''' </summary>
	Public Function LeserName20(ByVal DeviceNr As Integer, ByVal DeviceTyp As String, ByVal LeserNr As String, ByVal DeviceDesc As String) As String
		
		Dim lName, s As String
		
		s = fmStrL(DeviceDesc, MinI(Len(DeviceDesc), 20))
		
		lName = LeserName(DeviceNr, DeviceTyp, LeserNr, s)
		
		LeserName20 = lName
		
	End Function
	
	''' <summary>
	''' Same lookup and DeviceNr fallback as Get_LeserName, but names through LeserName20.
	''' </summary>
	Public Function Get_LeserName20(ByVal DeviceNr As Integer) As String
		
		Dim dDeviceNotFound As Boolean
		Dim dLen, dReq, dAllArr As Integer
		Dim dEof As Boolean
		Dim dDatenbankError As Boolean
        Dim dArr(,) As String

        dReq = 3
        dAllArr = 1
        ReDim dArr(dAllArr, dReq)
        dDeviceNotFound = ReadXRowsXFields("quadalin.Devices", "DeviceTyp,LeserNr,Beschreibung", "where DeviceNr=" & DeviceNr, "", dReq, dAllArr, dArr, 100, dEof, dLen, dDatenbankError, 0)
        If Not dDeviceNotFound Or dLen = 0 Then
            dArr = Nothing
            Get_LeserName20 = DeviceNr
            Exit Function
        End If

        Get_LeserName20 = LeserName20(DeviceNr, dArr(1, 1), dArr(1, 2), dArr(1, 3))
        dArr = Nothing

    End Function
End Module
