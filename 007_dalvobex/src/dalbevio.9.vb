' Sends one short command to a device and checks its fixed-length acknowledgement, and provides
' the helpers around it. These are three independent polled timeouts, a reversible scrambling of
' serial numbers, hex reordering for card numbers, and the translation of text event records into
' 10-character binary events. Send_ShortAck_Request runs Build_Command, sends the plain copy in
' sendbufX, and polls Get_CommData against xTimer until the reply is complete or the time runs
' out. It then checks the decrypted reply. TranslatePtgEvent decodes date, time and card fields
' through GetTslDate, GetTslTime and GetTslCard. For a malformed record it falls back to
' CreateUndefEvent. Option Compare Text makes the string Select Case tests below case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports skwsock4
Imports skwcomm4
Partial Public Class dalbevio

#Region "Constants"
#End Region

#Region "Variables"
    ''' <summary>
    ''' Each timer function owns one start/wait pair: xTimer uses the x fields, pTimer the p fields,
    ''' wTimer the w fields. Restarting one timer never disturbs the others.
    ''' </summary>
    Private xTimerStart As Integer
    Private pTimerStart As Integer
    Private wTimerStart As Integer
    Private xTimerWait As Integer
    Private pTimerWait As Integer
    Private wTimerWait As Integer
#End Region

#Region "Units Command without HubList"
	''' <summary>
	''' Returns True only for a good acknowledgement, or for "&gt;" which expects no reply. On a
	''' communication error it returns False with retcode set to the negative Get_CommData result. A
	''' timeout gives retcode -5, or 5 when more than 8 characters of a 12-character reply arrived
	''' for F/G/V/W. A reply that fails the checks gives retcode -8, or 8 for F/G/V/W on a
	''' non-handheld. WaitNextAck is only set on the long serial path.
	''' </summary>
	Private Function Send_ShortAck_Request(ByVal cmd1 As String, ByVal block As Integer, ByVal xwait As Integer, ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByVal IsHandheld As Boolean, ByVal UseIRDongle As Boolean, ByRef retcode As Integer, ByRef WaitNextAck As Integer, ByRef retinfo As String) As Boolean
		Dim LRCsum As Integer
		Dim es As String
		Dim RawAsciiStr As String
		Dim Nr, ExpLen, RetLen As Integer
		Dim RecO As String
		Dim j, WaitMs As Integer
		Dim RetOK, Wait1 As Boolean
		Dim RetLenX, i As Integer
        Dim stx As Integer
		RawAsciiStr = ""
		' Handhelds only take the ">" command; any other command is reported as done without
		' sending anything.
		If IsHandheld And cmd1 <> ">" Then
			Send_ShortAck_Request = True
			Exit Function
		End If
		Call Build_Command(cmd1, block, DeviceTyp, DeviceSNr, False, UseIRDongle)
		' ">" gets no answer, so ExpLen 0 makes the function return right after sending. Every
		' other command waits for exactly 12 reply characters.
		If cmd1 = ">" Then
			ExpLen = 0
		Else
			ExpLen = 12
		End If
		' sendbufX(0) holds the command length, and bytes 1 to that length are turned back into a
		' character string for output.
		RetLenX = sendbufX(0)
		' Do not use as crypto Terminator from Next Block
		' Build_Command leaves this Command in SendbufX and crypto it into Sendbuf
		For j = 1 To RetLenX
			RawAsciiStr = RawAsciiStr & Chr(sendbufX(j))
		Next 
		Call Clear_Comm()
		If (IsHandheld = True) Or (IsModem = True) Or (IsTCP = True) Then
			' When TheklaAESIndex is above zero, the command goes through THK_Encode_1_15, and the
			' reply is gathered and decoded in this inner loop instead of the plain loop below.
			If TheklaAESIndex > 0 Then
				RawAsciiStr = THK_Encode_1_15(RawAsciiStr)
				Comm_Output = RawAsciiStr ' send to sock
				System.Windows.Forms.Application.DoEvents()
				If ExpLen = 0 Then ' > also after loculation of UMR
					Send_ShortAck_Request = True
					Exit Function
				End If
				Call xTimer(xwait, 1)
				Wait1 = True ' wait for end, blanks or TerminatorString
				RecO = ""
				RawAsciiStr = ""
				Do
					RetLen = Get_CommData(RecO)
					If RetLen < 0 Then
						retinfo = RecO
						retcode = RetLen
						Exit Function
					End If
					If RetLen > 0 Then
						Nr = Len(RecO)
						' A received text longer than 240 characters is replaced by the marker
						' "LEN" and treated as complete, so it goes to the reply check instead of
						' the timeout branch.
						If Nr > 240 Then ' reclen
							RawAsciiStr = "LEN"
							RetLenX = Len(RawAsciiStr)
							Wait1 = False
							GoTo fertig
						End If
						' Only a whole multiple of 16 characters is decoded; a partial block is
						' left in RecO for the next poll.
						If Nr Mod 16 = 0 Then
							es = THK_Decode_1_15(RecO, RetOK)
							' An empty decode result is replaced by the marker "AES" and handled
							' like a received reply.
							If es = "" Then
								RawAsciiStr = "AES"
								RetLenX = Len(RawAsciiStr)
								Wait1 = False
								GoTo fertig
							End If
							RawAsciiStr = RawAsciiStr & es
							RetLenX = Len(RawAsciiStr)
							RecO = "" ' get new 16 + n* 16 Blocks
							If RetOK Then
								If RetLenX = ExpLen Then
									Wait1 = False
									GoTo fertig
								End If
							End If
						End If
						' The timeout restarts after each chunk, so xwait limits the silence
						' between chunks rather than the whole exchange.
						Call xTimer(xwait, 1)
					Else
						System.Windows.Forms.Application.DoEvents()
					End If
				Loop While xTimer(0, 2) = False
				' Reached when the loop times out: Wait1 is still True, so the timeout branch
				' reports the result.
				GoTo fertig
			Else
				Comm_Output = RawAsciiStr ' send to sock
				System.Windows.Forms.Application.DoEvents()
			End If
		Else
			' Serial commands longer than 60 characters go out as six 10-character pieces with a
			' pause after each, then the rest. For a 75-character command this sends characters
			' 1–60 in six pieces, then 61–75, because j is 6 after the loop. The pause is 10 for
			' TYP_ZYLINDER and 30 otherwise.
			If RetLenX > 60 Then
				If DeviceTyp = TYP_ZYLINDER Then
					WaitMs = 10
					WaitNextAck = 440
				Else
					WaitMs = 30
					WaitNextAck = 320
				End If
				For j = 0 To 5
					Comm_Output = Mid(RawAsciiStr, j * 10 + 1, 10) ' send to serial port
					DoWait(WaitMs)
				Next
				Comm_Output = Mid(RawAsciiStr, j * 10 + 1)
			Else
				Comm_Output = RawAsciiStr ' send to serial port
			End If
		End If
		If ExpLen = 0 Then ' > also after loculation of UMR
			Send_ShortAck_Request = True
			Exit Function
		End If
		Call xTimer(xwait, 1)
		Wait1 = True ' wait for end, blanks or TerminatorString
		RawAsciiStr = ""
		' The plain path has no per-chunk restart: xwait bounds the whole wait. The loop ends only
		' when the text length equals ExpLen exactly.
		Do While xTimer(0, 2) = False
			RetLen = Get_CommData(RawAsciiStr)
			If RetLen < 0 Then
				retinfo = RawAsciiStr
				retcode = RetLen
				Exit Function
			End If
			If RetLen > 0 Then
				If Len(RawAsciiStr) = ExpLen Then ' reclen
					Wait1 = False
					Exit Do
				Else
                    ' nix show
				End If
			Else
				System.Windows.Forms.Application.DoEvents() ' allow other to run
			End If
		Loop 
fertig: 
		' Wait1 still True means no complete reply arrived in time. Whatever partial text exists
		' is returned as hex in retinfo.
		If Wait1 = True Then
			If ExpLen = 12 Then
				RetLenX = Len(RawAsciiStr)
				If RetLenX > 8 Then ' recv Terminator String
					Select Case cmd1
						Case "F", "G", "V", "W"
							retinfo = HexAsciiStr(RawAsciiStr)
							retcode = 5
							Exit Function
					End Select
				End If
			End If
			retinfo = HexAsciiStr(RawAsciiStr)
			retcode = -5
			Exit Function
		Else
			RetLenX = Len(RawAsciiStr)
			' The reply is copied into both buffers with its length in recvbufX(0). Crypto,
			' started at index 6, then produces the decoded bytes in recvbuf that are checked
			' below.
			recvbufX(0) = RetLenX
			For i = 1 To RetLenX
				recvbuf(i) = Asc(Mid(RawAsciiStr, i, 1))
				recvbufX(i) = recvbuf(i)
			Next 
			If ExpLen = 12 Then
				stx = 6
				Call Crypto(DeviceTyp, DeviceSNr, recvbufX, recvbuf, stx)
			End If
			If ExpLen = 1 Then
				' direct ack module
				RetOK = recvbufX(1) = &H61
				If RetOK = False Then GoTo fertig1
				Send_ShortAck_Request = RetOK
				Exit Function
			Else
				RetOK = True
			End If
			' Each check runs only if the previous ones passed. Byte 2 must be the device type,
			' bytes from 3 must give the serial number, bytes 7 and 8 must be &H7A and 2, and byte
			' 9 must equal the second-to-last byte of the sent frame sendbuf. Byte 10 must be 0.
			If RetOK Then RetOK = recvbuf(2) = DeviceTyp
			If RetOK Then RetOK = DeviceSNr = Extract_DeviceSNr(3, recvbuf)
			If RetOK Then RetOK = recvbuf(7) = &H7A
			If RetOK Then RetOK = recvbuf(8) = &H2
			If RetOK Then RetOK = recvbuf(9) = sendbuf(sendbuf(0) - 1)
			If RetOK Then RetOK = recvbuf(10) = 0
			If RetOK Then
				' The checksum is the low 8 bits of the sum of bytes 2 to 10. For example, a sum
				' of &H1A3 must match &HA3 in byte 11. Byte 12 must be 13, a carriage return.
				LRCsum = 0
				For j = 2 To 10
					LRCsum = LRCsum + recvbuf(j)
				Next 
				LRCsum = LRCsum And &HFF
				RetOK = recvbuf(11) = LRCsum
			End If
			If RetOK Then RetOK = recvbuf(12) = 13
fertig1: 
			' On a failed check, retinfo receives the decoded recvbuf bytes as hex text for
			' diagnosis.
			If RetOK = False Then
				RawAsciiStr = ""
				' recvbufX is encrypted here
				For i = 1 To RetLenX
					RawAsciiStr = RawAsciiStr & Chr(recvbuf(i))
				Next 
				retinfo = HexAsciiStr(RawAsciiStr)
				retcode = -8
				If Not IsHandheld Then
					Select Case cmd1
						Case "F", "G", "V", "W"
							retcode = 8
					End Select
				End If
			Else
				Send_ShortAck_Request = True
			End If
		End If
	End Function
#End Region

#Region "Some Conversion Functions"
	''' <summary>
	''' Right keeps only the last stellen characters, so a wider number loses leading digits:
	''' str0(1234, 3) gives "234".
	''' </summary>
	Private Function str0(ByVal x As Integer, ByVal stellen As Integer) As String
		str0 = Right(StringS("0", stellen) & x, stellen)
	End Function
	'* 222 --> " 222" zahlen rechtsbuendig in stellen hinzufuegen
	Private Function strS(ByVal x As Integer, ByVal stellen As Integer) As String
		strS = Right(StringS(" ", stellen) & x, stellen)
	End Function
	''' <summary>
	''' Mode 1 starts the timer; mode 2 returns True once the tick count is at least msec past the
	''' start. With start 1000 and wait 500, a poll at 1499 gives False and a poll at 1500 gives
	''' True. A tick count below the start, as after a wrap, also counts as expired. Any other mode
	''' returns False.
	''' </summary>
	Private Function xTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Dim i As Integer
        Select Case mode
            Case 1
                xTimerStart = Get_TickCount()
                xTimerWait = msec
            Case 2
                i = Get_TickCount()
                If xTimerStart > i Then
                    ' Clearing the wait keeps later mode-2 polls returning True until mode 1
                    ' restarts the timer.
                    xTimerWait = 0
                    xTimer = True
                    Exit Function
                End If
                If i - xTimerStart >= xTimerWait Then
                    xTimerWait = 0
                    xTimer = True
                    Exit Function
                End If
        End Select
    End Function
	''' <summary>
	''' Same start/poll scheme as xTimer, but on its own pTimer fields.
	''' </summary>
	Private Function pTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Dim i As Integer
        Select Case mode
            Case 1
                pTimerStart = Get_TickCount()
                pTimerWait = msec
            Case 2
                i = Get_TickCount()
                If pTimerStart > i Then
                    pTimerWait = 0
                    pTimer = True
                    Exit Function
                End If
                If i - pTimerStart >= pTimerWait Then
                    pTimerWait = 0
                    pTimer = True
                    Exit Function
                End If
        End Select
    End Function
	''' <summary>
	''' Same start/poll scheme as xTimer, but on its own wTimer fields.
	''' </summary>
	Private Function wTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Dim i As Integer
        Select Case mode
            Case 1
                wTimerStart = Get_TickCount()
                wTimerWait = msec
            Case 2
                i = Get_TickCount()
                If wTimerStart > i Then
                    wTimerWait = 0
                    wTimer = True
                    Exit Function
                End If
                If i - wTimerStart >= wTimerWait Then
                    wTimerWait = 0
                    wTimer = True
                    Exit Function
                End If
        End Select
	End Function
	''' <summary>
	''' The serial is taken as 8 hex digits. The first 7 are XORed with a fixed 7-digit hex value,
	''' and the result is rotated left by the last digit mod 7. The last digit is appended
	''' unchanged, and the four digit pairs are reversed, e.g. "12345678" becomes "78563412". The
	''' result is parsed back as a number.
	''' </summary>
	Private Function BI_EncodeSerialNr(ByVal DeviceSNr As Integer) As Integer
		Dim FirstStr, UartSer, xs, RotStr As String
		Dim shift, x7, x1, x2 As Integer
		Dim xam As Integer
        UartSer = hex0(DeviceSNr, 8)
        FirstStr = Mid(UartSer, 1, 7)
        x7 = valHexStrI(FirstStr)
        xs = "1891967"
        x1 = valHexStrI(xs)
        x2 = x7 Xor x1
        RotStr = hex0(x2, 7)
        xs = Mid(UartSer, 8, 1)
        ' Mod 7 keeps the shift below the 7-character length; a last digit of 9 rotates by 2, and
        ' 7 rotates by 0. Since the last digit is kept, BI_DecodeSerialNr can recover the same
        ' shift.
        shift = valHexStrI(xs) Mod 7
        FirstStr = RotateStringLeft(RotStr, shift)
        RotStr = FirstStr & xs
        FirstStr = Mid(RotStr, 7, 2) & Mid(RotStr, 5, 2) & Mid(RotStr, 3, 2) & Mid(RotStr, 1, 2)
        RotStr = FirstStr
        xam = valHexStrI(RotStr)
        BI_EncodeSerialNr = xam
    End Function
	''' <summary>
	''' Moves the first character to the end cnt times, so "ABCDEFG" rotated by 2 gives "CDEFGAB".
	''' An empty or one-character string is returned as is.
	''' </summary>
	Private Function RotateStringLeft(ByVal s As String, ByVal cnt As Integer) As String
		Dim i, ln As Integer
		Dim left, u, S1 As String
		ln = Len(s)
		If ln = 0 Then
			RotateStringLeft = ""
			Exit Function
		End If
		If (cnt = 0) Or (ln = 1) Then
			RotateStringLeft = s
			Exit Function
		End If
		S1 = s
		For i = 1 To cnt
			left = Mid(S1, 1, 1)
            u = Mid(S1, 2)
            S1 = u & left
        Next
        RotateStringLeft = S1
    End Function
	''' <summary>
	''' Inverse of BI_EncodeSerialNr, with the steps in reverse order. It swaps the pairs back
	''' first, then reads the shift from the now-last digit. It rotates the first 7 digits right and
	''' XORs with the same constant.
	''' </summary>
	Private Function BI_DecodeSerialNr(ByVal DeviceSNr As Integer) As Integer
		Dim FirstStr, UartSer, xs As String
		Dim shift, x7, x1, x2 As Integer
		Dim xam As Integer
        UartSer = hex0(DeviceSNr, 8)
		FirstStr = Mid(UartSer, 7, 2) & Mid(UartSer, 5, 2) & Mid(UartSer, 3, 2) & Mid(UartSer, 1, 2)
		UartSer = FirstStr
		FirstStr = Mid(UartSer, 1, 7)
		xs = Mid(UartSer, 8, 1)
		shift = valHexStrI(xs) Mod 7
		xs = RotateStringRight(FirstStr, shift)
		x7 = valHexStrI(xs)
		xs = "1891967"
		x1 = valHexStrI(xs)
		x2 = x7 Xor x1
		xs = hex0(x2, 7)
		FirstStr = xs
		xs = Mid(UartSer, 8, 1)
		UartSer = FirstStr & xs
		xam = valHexStrI(UartSer)
		BI_DecodeSerialNr = xam
	End Function
	''' <summary>
	''' Moves the last character to the front cnt times, so "ABCDEFG" rotated by 2 gives "FGABCDE".
	''' </summary>
	Private Function RotateStringRight(ByVal s As String, ByVal cnt As Integer) As String
        Dim i, ln As Integer
        Dim left, u, S1 As String
        ln = Len(s)
        If ln = 0 Then
            RotateStringRight = ""
            Exit Function
        End If
        If (cnt = 0) Or (ln = 1) Then
            RotateStringRight = s
            Exit Function
        End If
		S1 = s
		For i = 1 To cnt
			left = Mid(S1, ln, 1)
			u = Mid(S1, 1, ln - 1)
			S1 = left & u
		Next 
		RotateStringRight = S1
	End Function
	''' <summary>
	''' Swaps the last two byte pairs of the 6-digit hex form: &amp;H123456 gives "125634". With
	''' range set, the first digit is overwritten with "8", giving "825634".
	''' </summary>
	Private Function Card6ToHex(ByVal cardL As Integer, ByVal range As Boolean) As String
        Dim cards As String
        cards = hex0(cardL, 6)
        Card6ToHex = Mid(cards, 1, 2) & Mid(cards, 5, 2) & Mid(cards, 3, 2)
        If range Then
            Mid(Card6ToHex, 1, 1) = "8"
        End If
	End Function
	''' <summary>
	''' Pads to three bytes and swaps the two low bytes: &amp;H1234 gives "003412".
	''' </summary>
	Private Function Card4ToHex(ByVal cardL As Integer) As String
        Dim cards4 As String
        cards4 = hex0(cardL, 4)
        Card4ToHex = "00" & Mid(cards4, 3, 2) & Mid(cards4, 1, 2)
    End Function
	''' <summary>
	''' The first hex byte is the low 8 bits of the day of the year. The second is year*2 plus the
	''' ninth day bit. For "2D2B", the day is 45+256 = 301 and the year is 21, which is not a leap
	''' year. 301 is past 273, so the date is day 28 of month 10, century 20. Years from 80 upward
	''' get century 19. Day 0 yields the fallback 1/1/20, year 0.
	''' </summary>
	Private Sub GetTslDate(ByVal TslHex4 As String, ByRef xtag As Byte, ByRef monat As Byte, ByRef jh As Byte, ByRef jahr As Byte)
        Dim szday, szmonth, szyear, modulox, modx, schalt, index As Integer
        szday = Val("&H" & Mid(TslHex4, 1, 2))
        szmonth = Val("&H" & Mid(TslHex4, 3, 2))
		modulox = szmonth Mod 2
		If modulox > 0 Then szmonth = szmonth - 1
        szyear = szmonth \ 2
        modx = szyear Mod 4
        ' A year divisible by 4 shifts every month boundary from March onward by one day; the
        ' February threshold 31 is unaffected.
        If modx = 0 Then
            schalt = 1
        Else
            schalt = 0
        End If
		If modulox = 1 Then szday = szday + 256
        Select Case szday
            Case Is > 334 + schalt
                index = szday - 334 - schalt
                monat = 12
            Case Is > 304 + schalt
                index = szday - 304 - schalt
                monat = 11
            Case Is > 273 + schalt
                index = szday - 273 - schalt
                monat = 10
            Case Is > 243 + schalt
                index = szday - 243 - schalt
                monat = 9
            Case Is > 212 + schalt
                index = szday - 212 - schalt
                monat = 8
            Case Is > 181 + schalt
                index = szday - 181 - schalt
                monat = 7
            Case Is > 151 + schalt
                index = szday - 151 - schalt
                monat = 6
            Case Is > 120 + schalt
                index = szday - 120 - schalt
                monat = 5
            Case Is > 90 + schalt
                index = szday - 90 - schalt
                monat = 4
            Case Is > 59 + schalt
                index = szday - 59 - schalt
                monat = 3
            Case Is > 31
                index = szday - 31
                monat = 2
            Case Is > 0
                index = szday
                monat = 1
            Case Else 'ungutlig
                xtag = 1
                monat = 1
                jh = 20
                jahr = 0
                Exit Sub
        End Select
        If szyear >= 80 Then
            jh = 19
        Else
            jh = 20
        End If
        xtag = index
        jahr = szyear
    End Sub
	''' <summary>
	''' Val here reads the pairs as decimal text, so "1430" gives hour 14 and minute 30.
	''' </summary>
	Private Sub GetTslTime(ByVal TslHex4 As String, ByRef hh As Byte, ByRef mm As Byte)
		hh = Val(Mid(TslHex4, 1, 2))
		mm = Val(Mid(TslHex4, 3, 2))
	End Sub
	''' <summary>
	''' Splits three hex byte pairs. Callers pass event slots 8, 10 and 9, so the middle pair lands
	''' in slot 10.
	''' </summary>
	Private Sub GetTslCard(ByVal TslHex6 As String, ByRef xhigh1 As Byte, ByRef xlow As Byte, ByRef xhigh As Byte)
		xhigh1 = Val("&H" & Mid(TslHex6, 1, 2))
		xlow = Val("&H" & Mid(TslHex6, 3, 2))
		xhigh = Val("&H" & Mid(TslHex6, 5, 2))
	End Sub
	''' <summary>
	''' Builds the 10-character event for unreadable records: code 254, then the current day, month,
	''' the first two and last two year digits, hour and minute. These are followed by three 255
	''' bytes in the card slots. DateString is read as MM-dd-yyyy and TimeString as HH:mm:ss.
	''' </summary>
	Private Function CreateUndefEvent() As String
		Dim Event_Renamed(10) As Byte
		Dim dstr, tstr, resstr As String
        Dim i As Integer

        dstr = DateAndTime.DateString
        tstr = DateAndTime.TimeString
        ' date format MM-DD-YYYY
        Event_Renamed(1) = 254
        Event_Renamed(2) = Val(Mid(dstr, 4, 2)) ' day
        Event_Renamed(3) = Val(Mid(dstr, 1, 2)) ' month
        Event_Renamed(4) = Val(Mid(dstr, 7, 2)) ' century
        Event_Renamed(5) = Val(Mid(dstr, 9, 2)) ' jahr
        ' time format hh:mm:ss
        Event_Renamed(6) = Val(Mid(tstr, 1, 2))
        Event_Renamed(7) = Val(Mid(tstr, 4, 2))
        Event_Renamed(8) = 255
        Event_Renamed(9) = 255
        Event_Renamed(10) = 255
        resstr = ""
        For i = 1 To 10
            resstr = resstr & Chr(Event_Renamed(i))
        Next
        CreateUndefEvent = resstr
    End Function
	''' <summary>
	''' The raw record is also kept in PTGUnknownData. Each leading character needs one exact length
	''' (hex-range 13, I 11, N 17, Q 15, T 13, t 13, | 17) or the result is CreateUndefEvent. The
	''' result is always ten characters with card slots 8–10 defaulting to 255. Later cases read the
	''' date from characters 2–5 and the time from 6–9.
	''' </summary>
	Private Function TranslatePtgEvent(ByVal LesNr As Byte, ByVal PtgEvent As String) As String
		Dim Event_Renamed(10) As Byte
		Dim tl, state As Integer
		Dim dstr, resstr As String
        Dim i As Integer

        PTGUnknownData = PtgEvent
        Event_Renamed(8) = 255
        Event_Renamed(9) = 255
        Event_Renamed(10) = 255
        tl = Len(PtgEvent)
        Select Case Mid(PtgEvent, 1, 1)
            ' With text comparison, lowercase a–f in the first position also match here. The third
            ' character must be "f" or "F".
            Case "8", "9", "A", "B", "C", "D", "E", "F"
                dstr = Mid(PtgEvent, 1, 2)
                Select Case Mid(PtgEvent, 3, 1)
                    Case "f"
                        If tl <> 13 Then
                            TranslatePtgEvent = CreateUndefEvent
                            Exit Function
                        End If
                        Event_Renamed(1) = 232 ' media download
                        Event_Renamed(2) = Val("&H" & Mid(PtgEvent, 4, 2))
                        Event_Renamed(3) = Val("&H" & Mid(PtgEvent, 6, 2))
                        Event_Renamed(4) = Val("&H" & Mid(PtgEvent, 8, 2))
                        Event_Renamed(5) = 255
                        Event_Renamed(6) = Val("&H" & Mid(PtgEvent, 10, 2))
                        Event_Renamed(7) = Val("&H" & Mid(PtgEvent, 12, 2))
                    Case Else
                        TranslatePtgEvent = CreateUndefEvent
                        Exit Function
                End Select
            Case "I"
                If tl <> 11 Then
                    TranslatePtgEvent = CreateUndefEvent
                    Exit Function
                End If
                ' The two hex digits after date and time select the event code; GoTo fertig only
                ' jumps to the string assembly that follows anyway.
                Call GetTslDate(Mid(PtgEvent, 2, 4), Event_Renamed(2), Event_Renamed(3), Event_Renamed(4), Event_Renamed(5))
                Call GetTslTime(Mid(PtgEvent, 6, 4), Event_Renamed(6), Event_Renamed(7))
                'info elm (heizstatio)device
                Select Case Val("&H" & Mid(PtgEvent, 10, 2))
                    Case 0 'schalt
                        Event_Renamed(1) = 233
                        GoTo fertig
                    Case 1
                        Event_Renamed(1) = 48
                        GoTo fertig
                    Case 4 'alarm
                        Event_Renamed(1) = 234
                        GoTo fertig
                    Case Else
                        Event_Renamed(1) = 236
                        GoTo fertig
                End Select
            Case "N" 'Vacon
                If tl <> 17 Then
                    TranslatePtgEvent = CreateUndefEvent
                    Exit Function
                End If
                Call GetTslDate(Mid(PtgEvent, 2, 4), Event_Renamed(2), Event_Renamed(3), Event_Renamed(4), Event_Renamed(5))
                Call GetTslTime(Mid(PtgEvent, 6, 4), Event_Renamed(6), Event_Renamed(7))
                Select Case Val("&H" & Mid(PtgEvent, 10, 2))
                    Case 0 'media out
                        Event_Renamed(1) = 128
                    Case 2 'Call info
                        Event_Renamed(1) = 237
                    Case Else ' media info
                        Event_Renamed(1) = 239
                End Select
                Call GetTslCard(Mid(PtgEvent, 12, 6), Event_Renamed(8), Event_Renamed(10), Event_Renamed(9))
                ' A Vacon media-out event with an all-zero card number becomes code 163, and its
                ' card slots go back to 255.
                If Event_Renamed(10) = 0 Then
                    If Event_Renamed(9) = 0 And Event_Renamed(8) = 0 Then
                        If Event_Renamed(1) = 128 Then
                            ' Event_ReadNoCard
                            Event_Renamed(1) = 163
                            Event_Renamed(8) = 255
                            Event_Renamed(9) = 255
                            Event_Renamed(10) = 255
                        End If
                    End If
                End If
            Case "Q"
                If tl <> 15 Then
                    TranslatePtgEvent = CreateUndefEvent
                    Exit Function
                End If
                Call GetTslDate(Mid(PtgEvent, 2, 4), Event_Renamed(2), Event_Renamed(3), Event_Renamed(4), Event_Renamed(5))
                Call GetTslTime(Mid(PtgEvent, 6, 4), Event_Renamed(6), Event_Renamed(7))
                Event_Renamed(1) = &H52 ' acm3c reset/failure
                ' Or 3 then Xor 2 sets bit 0 and clears bit 1 whatever they held; e.g. &H06
                ' becomes &H07, then &H05.
                pstatbuf(LesNr) = pstatbuf(LesNr) Or 3
                pstatbuf(LesNr) = pstatbuf(LesNr) Xor 2
                Call GetTslCard(Mid(PtgEvent, 10, 6), Event_Renamed(8), Event_Renamed(10), Event_Renamed(9))
                ' An all-zero card number is stored as 255 in all three card slots.
                If Event_Renamed(10) = 0 Then
                    If Event_Renamed(9) = 0 And Event_Renamed(8) = 0 Then
                        Event_Renamed(8) = 255
                        Event_Renamed(9) = 255
                        Event_Renamed(10) = 255
                    End If
                End If
            ' Gives "T" only for an exact uppercase T, so a lowercase "t" goes on to its own case
            ' despite text comparison. An empty record matches the empty result here but fails the
            ' length check.
            Case If(String.CompareOrdinal(Mid(PtgEvent, 1, 1), "T") = 0, "T", "")
                If tl <> 13 Then
                    TranslatePtgEvent = CreateUndefEvent
                    Exit Function
                End If
                Call GetTslDate(Mid(PtgEvent, 2, 4), Event_Renamed(2), Event_Renamed(3), Event_Renamed(4), Event_Renamed(5))
                Call GetTslTime(Mid(PtgEvent, 6, 4), Event_Renamed(6), Event_Renamed(7))
                Select Case Val("&H" & Mid(PtgEvent, 10, 2))
                    Case 0
                        If Mid(PtgEvent, 12, 2) = "00" Then
                            Event_Renamed(1) = 83 ' acm3c power on hot
                            ' Bit 0 set and bit 1 cleared for power on hot; the alive branch below
                            ' does the reverse (bit 1 set, bit 0 cleared).
                            pstatbuf(LesNr) = pstatbuf(LesNr) Or &H3
                            pstatbuf(LesNr) = pstatbuf(LesNr) Xor &H2
                        Else
                            Event_Renamed(1) = &H50 ' acm3c power on alive
                            pstatbuf(LesNr) = pstatbuf(LesNr) Or &H3
                            pstatbuf(LesNr) = pstatbuf(LesNr) Xor &H1
                        End If
                    Case 1
                        If Mid(PtgEvent, 12, 2) = "00" Then
                            Event_Renamed(1) = 240 'PtgDisplErr
                        Else
                            Event_Renamed(1) = 241 'PtgAntenErr
                        End If
                    Case 2
                        If Mid(PtgEvent, 12, 2) = "01" Then
                            Event_Renamed(1) = 192 ' Theklaarm
                            ' Bits 2 and 3 are a pair in the same way: Xor 8 leaves bit 2 set for
                            ' the alarm, Xor 4 leaves bit 3 set for its end.
                            pstatbuf(LesNr) = pstatbuf(LesNr) Or &HC
                            pstatbuf(LesNr) = pstatbuf(LesNr) Xor &H8
                        Else
                            Event_Renamed(1) = 193 ' Theklaausend
                            pstatbuf(LesNr) = pstatbuf(LesNr) Or &HC
                            pstatbuf(LesNr) = pstatbuf(LesNr) Xor &H4
                        End If
                    Case 3
                        If Mid(PtgEvent, 12, 2) = "01" Then
                            Event_Renamed(1) = 242 'PtgErrBeg
                        Else
                            Event_Renamed(1) = 243 'PtgErrEnde
                        End If
                    Case Else
                        Event_Renamed(1) = 246 'PtgAuto
                End Select
            Case "t" ' Newtlmietdevice
                If tl <> 13 Then
                    TranslatePtgEvent = CreateUndefEvent
                    Exit Function
                End If
                Call GetTslDate(Mid(PtgEvent, 2, 4), Event_Renamed(2), Event_Renamed(3), Event_Renamed(4), Event_Renamed(5))
                Call GetTslTime(Mid(PtgEvent, 6, 4), Event_Renamed(6), Event_Renamed(7))
                state = Val("&H" & Mid(PtgEvent, 10, 2))
                Select Case state
                    Case 0 'initride- lock
                        If Mid(PtgEvent, 12, 2) = "00" Then
                            Event_Renamed(1) = 83 ' rs422 power on hot
                            ' Same power-on bit handling as the T case: hot sets bit 0 and clears
                            ' bit 1, alive the reverse.
                            pstatbuf(LesNr) = pstatbuf(LesNr) Or &H3
                            pstatbuf(LesNr) = pstatbuf(LesNr) Xor &H2
                        Else
                            Event_Renamed(1) = &H50 ' rs422 power on alive
                            pstatbuf(LesNr) = pstatbuf(LesNr) Or &H3
                            pstatbuf(LesNr) = pstatbuf(LesNr) Xor &H1
                        End If
                    Case Else 'other signal statechange
                        Event_Renamed(1) = 247
                End Select
            Case "|"
                If tl <> 17 Then
                    TranslatePtgEvent = CreateUndefEvent
                    Exit Function
                End If
                Call GetTslDate(Mid(PtgEvent, 2, 4), Event_Renamed(2), Event_Renamed(3), Event_Renamed(4), Event_Renamed(5))
                Call GetTslTime(Mid(PtgEvent, 6, 4), Event_Renamed(6), Event_Renamed(7))
                Select Case Val("&H" & Mid(PtgEvent, 10, 2))
                    Case 0
                        Event_Renamed(1) = 248 'PtgMtronic
                    Case 2
                        Event_Renamed(1) = 249 'PtgMtronicI
                    Case 3, 4, 5
                        Event_Renamed(1) = 147 'ElsterBell
                    Case 6
                        Event_Renamed(1) = 146 'ElsterNoEmpf
                    Case 7
                        Event_Renamed(1) = 250 'ElsterDauerEmpf
                    Case Else
                        Event_Renamed(1) = 253 'Elster Vari
                End Select
                ' Unlike the N and Q cases, an all-zero card here stays as zeros.
                Call GetTslCard(Mid(PtgEvent, 12, 6), Event_Renamed(8), Event_Renamed(10), Event_Renamed(9))
            Case Else
                TranslatePtgEvent = CreateUndefEvent
                Exit Function
        End Select
fertig: 
        resstr = ""
        For i = 1 To 10
            resstr = resstr & Chr(Event_Renamed(i))
        Next
        TranslatePtgEvent = resstr
    End Function
#End Region

#Region "Public Properties/Methods"
	''' <summary>
	''' A stored 0 is treated as unset and replaced by 20000 on first read. The setter accepts 16383
	''' to 65000 inclusive. Any other value calls RaiseError(100, …) and leaves the stored value
	''' unchanged.
	''' </summary>
	Public Property Max_Ptg_CardNr() As Integer
		Get
			If MaxPtgCardNr = 0 Then
				MaxPtgCardNr = 20000
			End If
			Max_Ptg_CardNr = MaxPtgCardNr
		End Get
		Set(ByVal value As Integer)
			If value < 16383 Or value > 65000 Then
				RaiseError(100, "DALBEVIO.Max_Ptg_CardNr() - NewMaxPtgCardNr: " & CStr(value) & " is not valid.!")
            Else
                MaxPtgCardNr = value
			End If
		End Set
	End Property
#End Region

End Class
