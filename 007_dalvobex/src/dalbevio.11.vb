' Runs framed request and reply exchanges with a device over the Comm_Output / Get_CommData
' channel, and builds and checks the frames involved. Send_PTG_HighCmd sends a short command,
' gathers a length-prefixed, checksummed reply into recvbuf and then completes a second short
' exchange. When TheklaAESIndex is above zero, every outgoing string goes through THK_Encode_1_15
' and every incoming chunk through DecodeAES and THK_Decode_1_15, using the key at that index of
' TheklaAESKey16Buf. Build_THK_Command and SendToTHK produce the hex-text low-level commands from
' Eprom_dBuf. Tick-count timing, key parsing and small numeric helpers sit alongside them.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System

Partial Public Class dalbevio
#Region "Definitions"
	
#End Region

#Region "Variables"
#End Region

#Region "Functions/Subs"
	''' <summary>
	''' Returns True only when the reply frame passes its length, terminator and checksum tests and
	''' the following one-character reply is 4. Every other path leaves the result False with
	''' retcode and retinfo set: 255 for a pending event text, a negative Get_CommData code, -4, -5,
	''' -8 or -10 (from DecodeAES).
	''' </summary>
	Private Function Send_PTG_HighCmd(ByVal xwait As Integer, ByRef retcode As Integer, ByRef retinfo As String) As Boolean
		Dim lendata As Integer
		Dim d2 As String
		Dim Empfang As String
		Dim EncEmpfang As String
		Dim d1 As String
		Dim d3 As String
		Dim z1 As String
		Dim ein As Integer
		Dim ok As Boolean
		Dim incomplete As Boolean
		Dim ix As Integer
		Dim ChkSum As Integer
		Dim CalcSum As Integer
		
		Empfang = ""
		
		' A non-empty eventbuf entry for this command ends the call before anything is sent, and
		' that text is handed back in retinfo.
		d2 = eventbuf(sendbuf(0))
		If d2 <> "" Then
			retinfo = d2
			retcode = 255
			Exit Function
		End If
		
		retcode = 0
		lendata = 0
		' The command number is split into two letters from 'A' upward. For sendbuf(0) = 20, (19 \
		' 16) + 65 gives "B" and (19 Mod 16) + 65 gives "D", so the frame is Chr(4) & "BBDD" &
		' Chr(5).
		d1 = Chr((sendbuf(0) - 1) \ 16 + 65)
		d3 = Chr((sendbuf(0) - 1) Mod 16 + 65)
		Dim CmdString As String = Chr(4) & d1 & d1 & d3 & d3 & Chr(5)
		
		Clear_Comm()

		' Clear_Comm runs before the send so that leftover input cannot be taken as part of this
		' reply.
		If (TheklaAESIndex > 0) Then
			CmdString = THK_Encode_1_15(CmdString)
		End If
		
		Comm_Output = CmdString
		System.Windows.Forms.Application.DoEvents()

		'------------------------------------1------------------------------------
		xTimer(xwait, 1)
		Dim izEmpf As String
		' With AES, raw ciphertext collects in Empfang and only decrypted text reaches izEmpf.
		' Without AES, Get_CommData fills izEmpf directly. incomplete stays True unless the length
		' rule below is met.
		incomplete = True
		izEmpf = ""
		Do 
			If TheklaAESIndex > 0 Then
				ein = Get_CommData(Empfang)
			Else
				ein = Get_CommData(izEmpf)
			End If
			If ein  <  0 Then
				retinfo = izEmpf
				retcode = ein
				Exit Function
			End If
			
			If ein  >  0 Then
				
				ok = True
				
				If TheklaAESIndex > 0 Then
					' DecodeAES sets ok to False while a partial 16-byte block is pending or more
					' blocks are announced, so the frame checks below run only on whole decrypted
					' data.
					If DecodeAES(Empfang, ok, retcode, izEmpf, retinfo) = False Then
						'Function sets retcode and retinfo
						Exit Function
					End If
				End If
				
				If ok = True Then
					' Only the first data seen is tested. A lone 4, 21 or 22 gives -4. The same
					' lead character followed by more data gives -8 with a hex dump, and the jump
					' skips all later steps.
					If lendata = 0 Then
						d1 = Mid(izEmpf, 1, 1)
						Select Case d1
							Case Chr(4), Chr(21), Chr(22)
								If Len(izEmpf) = 1 Then
									retcode = -4
								Else
									retinfo = HexAsciiStr(izEmpf)
									retcode = -8
								End If
								GoTo END_SEND_HIGH
							Case Else
								' Mögliche Daten empfangen
						End Select
						
					End If
					
					lendata = Len(izEmpf)

					' ChkSum is read once from the two hex characters at positions 2 and 3 and
					' acts as the data length. If that field reads as 0, it is read again on each
					' pass and the length rule below can never match.
					If ChkSum = 0 Then
						If lendata >= 3 Then
							ChkSum = CByte(Val("&H" & Mid(izEmpf, 2, 2)))
						End If
					End If

					If ChkSum > 0 Then
						' A frame is lead character, two length characters, ChkSum data
						' characters, a check character and a terminator. For ChkSum = 10 the loop
						' ends when 15 characters are held.
						If lendata = ChkSum + 5 Then
							incomplete = False
							Exit Do
						End If
					End If
					
					' More than 255 characters ends the wait with incomplete still True, so the
					' call fails with -5.
					If lendata  >  255 Then
						lendata = 255
						Exit Do
					End If
					
				End If
				
				' xTimer(xwait, 1) is called again after each chunk that arrives. The loop ends
				' when xTimer(0, 2) returns True.
				xTimer(xwait, 1)
			Else
				System.Windows.Forms.Application.DoEvents()
			End If
			
			If xTimer(0, 2) = True Then Exit Do
		Loop 
		
		If incomplete Then
			retinfo = HexAsciiStr(izEmpf)
			retcode = -5
			Exit Function
		End If
		recvbuf(0) = lendata
		Dim iz As Integer
		For iz = 1 To lendata
			recvbuf(iz) = Asc(Mid(izEmpf, iz, 1))
		Next 
		
		Dim cksum_ok As Boolean
		' The last character must be 3 or 23. The check character is then compared with the sum of
		' positions 2 through lendata-2 (length field plus data).
		cksum_ok = recvbuf(lendata) = 3 OrElse recvbuf(lendata) = 23
		If cksum_ok Then
			CalcSum = 0
			' The sum is taken Mod 256, masked to 6 bits and raised by &H20. For example, a sum of
			' &H1A5 gives &HA5, then &H25, then &H45 ("E"), so the check character always lies in
			' &H20..&H5F.
			For ix = 2 To lendata - 2
				CalcSum = CalcSum + recvbuf(ix)
			Next ix
			'calculate checksum
			CalcSum = ((CalcSum Mod 256) And &H3F) + &H20
			cksum_ok = recvbuf(lendata - 1) = CalcSum
		End If
		If Not cksum_ok Then
			retinfo = HexAsciiStr(izEmpf)
			retcode = -8
			Exit Function
		End If
		'------------------------------------0------------------------------------
		
		z1 = Chr(16) + "1"

		' Once the frame is verified, Chr(16) & "1" is sent, encrypted the same way as the command
		' when AES is on.
		If (TheklaAESIndex > 0) Then
			z1 = THK_Encode_1_15(z1)
		End If

		Comm_Output = z1
		System.Windows.Forms.Application.DoEvents()
		
		'------------------------------------1------------------------------------
		xTimer(xwait, 1)
		incomplete = True
		Empfang = ""
		EncEmpfang = ""
		Do 
			If TheklaAESIndex > 0 Then
				ein = Get_CommData(Empfang)
			Else
				ein = Get_CommData(EncEmpfang)
			End If
			If ein  <  0 Then
				retinfo = EncEmpfang
				retcode = ein
				Exit Function
			End If
			
			If ein  >  0 Then
				ok = True
				If TheklaAESIndex > 0 Then
					If DecodeAES(Empfang, ok, retcode, EncEmpfang, retinfo) = False Then
						Exit Function
					End If
				End If
				
				If ok = True Then
					lendata = Len(EncEmpfang)

					' Any decoded chunk ends this wait. Only a chunk of exactly one character
					' clears incomplete, so a longer reply fails with -5.
					If lendata = 1 Then
						incomplete = False
						Exit Do
					End If
					Exit Do

				End If
			Else
				System.Windows.Forms.Application.DoEvents()
			End If
			
			If xTimer(0, 2) = True Then Exit Do
		Loop 
		If incomplete Then
			' Failure dumps include the first frame as well as the second reply, so both exchanges
			' can be seen.
			retinfo = HexAsciiStr(izEmpf & EncEmpfang)
			retcode = -5
			Exit Function
		End If
		recvbuf(0) = lendata
		For iz = 1 To lendata
			recvbuf(iz) = Asc(Mid(EncEmpfang, iz, 1))
		Next 
		' The single reply character must be 4. Anything else gives -8.
		cksum_ok = recvbuf(1) = 4
		If Not cksum_ok Then
			retinfo = HexAsciiStr(izEmpf & EncEmpfang)
			retcode = -8
			Exit Function
		End If

		' retinfo gets just the data characters, starting after the lead character and the two
		' length characters.
		retinfo = Mid(izEmpf, 4, ChkSum)

		Send_PTG_HighCmd = True
END_SEND_HIGH: 
		
	End Function
	
	''' <summary>
	''' Returns False only after setting retcode -10, with retinfo "LEN" or "AES". Otherwise it
	''' returns True and tells the caller through CheckRecvString whether recv now ends a complete
	''' message.
	''' </summary>
	Private Function DecodeAES(ByRef encData As String, ByRef CheckRecvString As Boolean, ByRef retcode As Integer, ByRef recv As String, ByRef retinfo As String) As Boolean
		Dim lastAESBlockDone As Boolean
		Dim tmp As String
		Dim lenencData As Integer
		
		lenencData = Len(encData)
		
		' At most 15 blocks of 16 bytes (240 characters) may be buffered before decoding.
		If lenencData > 15 * 16 Then
			retinfo = "LEN"
			retcode = -10
			Exit Function
		End If
		
		' Until whole 16-byte blocks are present, nothing is decoded and the caller keeps waiting.
		' An empty buffer also passes this test and then fails in THK_Decode_1_15 as "AES".
		If lenencData Mod 16 = 0 Then
			tmp = THK_Decode_1_15(encData, lastAESBlockDone)

			If tmp = "" Then
				retinfo = "AES"
				retcode = -10
				Exit Function
			End If

			recv = recv + tmp
			' Decoded ciphertext is dropped so that the next chunk starts a fresh block set, while
			' its plaintext keeps accumulating in recv.
			encData = ""
			CheckRecvString = lastAESBlockDone
			
		Else
			CheckRecvString = False
		End If
		
		DecodeAES = True
	End Function

	''' <summary>
	''' Splits the text into 15-byte slices. Each slice is placed after a marker byte to form a
	''' 16-byte block, which is encrypted with AES.Encrypt4. The marker is 15 for every block except
	''' the last, which carries 16 plus the count of real bytes left. Empty input gives no blocks
	''' and returns "".
	''' </summary>
	Private Function THK_Encode_1_15(ByVal sData1 As String) As String
		
		Dim tmp As String
		Dim AESKey16 As String
		Dim datlen_cur As Integer
		Dim values_all As Integer
		
		Dim sData As String
		
		Dim values_cur As Integer
		
		Dim offset As Integer
		Dim i As Integer
		Dim AES_Blocks(15) As Byte
		
		AESKey16 = TheklaAESKey16Buf(TheklaAESIndex)
		
		sData = sData1
		
		' length
		datlen_cur = Len(sData)
		' values_all keeps the unpadded length. The NUL padding only fills out the last slice.
		values_all = datlen_cur
		
		
		' rest of the modulo (15)
		' ===================================================
		Do While datlen_cur Mod 15 <> 0
			' fill char - Nullbyte
			sData = sData + Chr(0)
			datlen_cur = Len(sData)
		Loop 
		
		' Blocks to process
		' ===================================================
		' result string
		' -----------
		
		tmp = ""
		
		values_cur = datlen_cur \ 15

		Dim offset_all As Integer
		Dim offset_blk As Integer = 0
		' For the 6-character command frame there is one block with marker 16 + 6 = 22. For 20
		' characters there are two blocks: marker 15 first, then 16 + 5 = 21.
		For offset_all = 1 To datlen_cur Step 15
			offset_blk = offset_blk + 1


			' ======================================================================
			' block length
			' -----------
			If offset_blk = values_cur Then
				' last block
				AES_Blocks(0) = 16 + values_all
			Else
				AES_Blocks(0) = 15
				values_all = values_all - 15
			End If

			' ======================================================================


			' ======================================================================
			' copying data - plaintext
			' -----------
			offset = 1
			For i = 0 To 15 - 1

				' Block bytes 1..15 take the slice, and byte 0 keeps the marker set above.
				AES_Blocks(offset) = Asc(Mid(sData, offset_all + i, 1))
				offset = offset + 1
			Next i
			' copy done
			' ======================================================================

			' encrypting blocks
			' -----------
			AES.Encrypt4(AES_Blocks, AESKey16, 10)


			' ======================================================================
			' building string - result
			' -----------
			For i = 0 To 15
				tmp = tmp + Chr(CShort(AES_Blocks(i)))
			Next i

			' block done
			' ======================================================================

		Next offset_all

		' ======================================================================
		' all blocks done
		' ===================================================

		THK_Encode_1_15 = tmp
	End Function
	
	''' <summary>
	''' Reverses THK_Encode_1_15. It returns "" for an empty input, a length that is not a multiple
	''' of 16, or a bad marker. LastAESBlockDone becomes False when the last block still carries
	''' marker 15, meaning more blocks will follow in a later chunk.
	''' </summary>
	Private Function THK_Decode_1_15(ByVal rData1 As String, ByRef LastAESBlockDone As Boolean) As String
		
		Dim tmp As String
		Dim AESKey16 As String
		Dim datlen_cur As Integer
		
		Dim sData As String
		
		Dim values_cur As Integer
		
		Dim AES_Blocks(15) As Byte
		
		Dim i As Integer
		Dim in_cur As Integer
		
		AESKey16 = TheklaAESKey16Buf(TheklaAESIndex)
		
		sData = rData1
		
		LastAESBlockDone = True
		
		' length
		datlen_cur = Len(sData)
		' Empty input or a partial block cannot be decoded and is reported as "".
		If datlen_cur Mod 16 <> 0 Or datlen_cur = 0 Then
			THK_Decode_1_15 = ""
			Exit Function
		End If
		
		' Blocks to process
		' ===================================================
		' result string
		' -----------
		
		tmp = ""
		
		values_cur = datlen_cur \ 16

		
		Dim offset_all As Integer
		Dim offset_blk As Integer = 0
		For offset_all = 1 To datlen_cur Step 16

			' ======================================================================

			' ======================================================================
			' copying data - chiffre
			' -----------
			For i = 0 To 15


				AES_Blocks(i) = Asc(Mid(sData, offset_all + i, 1))
			Next i
			' copy done
			' ======================================================================

			' decrypting blocks
			' ----------

			AES.Decrypt4(AES_Blocks, AESKey16, 10)

			' ======================================================================
			' block length
			'------------------------------------------------------------------
			' decrypting only 5bit
			' -----------
			' 0 - 15 Data CRYPTED is always with 0x10 (16) !
			offset_blk = offset_blk + 1
			' Every block before the last must carry marker 15. The last block may carry 15 (more
			' to come) or any value from &H10 to &H1F.
			in_cur = AES_Blocks(0)

			If offset_blk = values_cur Then
				If (in_cur And 240) <> 16 Then
					If in_cur <> 15 Then

						THK_Decode_1_15 = ""
						Exit Function
					Else
						LastAESBlockDone = False
					End If
				End If
				' The low 4 bits give the count of real bytes. Marker &H16 yields bytes 1..6, and
				' &H1F or 15 yields all 15, so padding NULs are dropped.
				in_cur = in_cur And 15
			Else

				If in_cur <> 15 Then

					THK_Decode_1_15 = ""
					Exit Function
				Else
					in_cur = 15
				End If
			End If
			' ======================================================================

			' ======================================================================
			' building string - result
			' -----------
			For i = 1 To in_cur

				tmp = tmp + Chr(CShort(AES_Blocks(i)))
			Next i
			' block done
			' ======================================================================

		Next offset_all
		' ======================================================================
		' all blocks done
		' ===================================================

		THK_Decode_1_15 = tmp
	End Function
	
	
	''' <summary>
	''' Starts with hex0 text of the command character, the device type (width 2) and the serial
	''' number (width 8). Most commands then append Eprom_dBuf(1..Eprom_dLen) as two hex0 characters
	''' per byte. An unknown command goes to RaiseError 100.
	''' </summary>
	Private Function Build_THK_Command(ByVal cmd As String, ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer) As String
		Build_THK_Command = hex0(Asc(cmd), 2)
		Build_THK_Command = Build_THK_Command & hex0(DeviceTyp, 2)
		Build_THK_Command = Build_THK_Command & hex0(DeviceSNr, 8)

		Dim d1 As String
		Dim i As Integer
		Dim d2 As String
		Dim d3 As String
		Select Case cmd
			Case "0"
				' "0" and "V" replace the header with the command character alone, dropping device
				' type and serial number.
				Build_THK_Command = hex0(Asc(cmd), 2)
				
				d1 = StringC(Chr(0), Eprom_dLen * 2)
				i = 1
				' d1 is pre-sized to two characters per byte, and the Mid statement fills each
				' pair in place. An Eprom_dLen of 0 appends nothing.
				For j As Integer = 1 To Eprom_dLen * 2 Step 2
					Mid(d1, j, 2) = hex0(Eprom_dBuf(i), 2)
					i = i + 1
				Next 
				Build_THK_Command = Build_THK_Command & d1
			Case "1"
				d1 = StringC(Chr(0), Eprom_dLen * 2)
				i = 1
				For j As Integer = 1 To Eprom_dLen * 2 Step 2
					Mid(d1, j, 2) = hex0(Eprom_dBuf(i), 2)
					i = i + 1
				Next 
				Build_THK_Command = Build_THK_Command & d1
			Case "A"
				If DeviceTyp = 193 Then
					d1 = StringC(Chr(0), Eprom_dLen * 2)
					i = 1
					For j As Integer = 1 To Eprom_dLen * 2 Step 2
						Mid(d1, j, 2) = hex0(Eprom_dBuf(i), 2)
						i = i + 1
					Next 
					Build_THK_Command = Build_THK_Command & d1
				End If
			Case "B"
				If DeviceTyp = 193 Then
					d1 = StringC(Chr(0), Eprom_dLen * 2)
					i = 1
					For j As Integer = 1 To Eprom_dLen * 2 Step 2
						Mid(d1, j, 2) = hex0(Eprom_dBuf(i), 2)
						i = i + 1
					Next 
					Build_THK_Command = Build_THK_Command & d1
				Else
					Build_THK_Command = Build_THK_Command & hex0(Eprom_dBuf(1), 2)
				End If
			Case "G"
				If DeviceTyp = 193 Then
					Build_THK_Command = Build_THK_Command & hex0(Eprom_dBuf(1), 2)
				End If
			Case "H"
			Case "I"
			Case "J"
			Case "K"
				' "K" takes its size from TYP_BSL_PRO_20 rather than Eprom_dLen, using
				' TYP_BSL_PRO_20 / 2 bytes of Eprom_dBuf.
				d2 = StringC(Chr(0), TYP_BSL_PRO_20)
				i = 1
				For j As Integer = 1 To TYP_BSL_PRO_20 Step 2
					Mid(d2, j, 2) = hex0(Eprom_dBuf(i), 2)
					i = i + 1
				Next 
				Build_THK_Command = Build_THK_Command & d2
			Case "L"
				d3 = StringC(Chr(0), Eprom_dLen * 2)
				i = 1
				For j As Integer = 1 To Eprom_dLen * 2 Step 2
					Mid(d3, j, 2) = hex0(Eprom_dBuf(i), 2)
					i = i + 1
				Next 
				Build_THK_Command = Build_THK_Command & d3
			Case "O"
				Build_THK_Command = Build_THK_Command & hex0(Eprom_dBuf(1), 2)
			Case "Q"
				d3 = StringC(Chr(0), Eprom_dLen * 2)
				i = 1
				For j As Integer = 1 To Eprom_dLen * 2 Step 2
					Mid(d3, j, 2) = hex0(Eprom_dBuf(i), 2)
					i = i + 1
				Next 
				Build_THK_Command = Build_THK_Command & d3
			Case "R"
			Case "S"
				If DeviceTyp <> 193 Then
					d1 = StringC(Chr(0), Eprom_dLen * 2)
					i = 1
					For j As Integer = 1 To Eprom_dLen * 2 Step 2
						Mid(d1, j, 2) = hex0(Eprom_dBuf(i), 2)
						i = i + 1
					Next 
					Build_THK_Command = Build_THK_Command & d1
				End If
			Case "T"
				d3 = StringC(Chr(0), Eprom_dLen * 2)
				i = 1
				For j As Integer = 1 To Eprom_dLen * 2 Step 2
					Mid(d3, j, 2) = hex0(Eprom_dBuf(i), 2)
					i = i + 1
				Next 
				Build_THK_Command = Build_THK_Command & d3
			Case "U"
				Build_THK_Command = Build_THK_Command & hex0(Eprom_dBuf(1), 2)
				Build_THK_Command = Build_THK_Command & hex0(Eprom_dBuf(2), 2)
			Case "V"
				Build_THK_Command = hex0(Asc(cmd), 2)
			Case "W"
				d1 = StringC(Chr(0), Eprom_dLen * 2)
				i = 1
				For j As Integer = 1 To Eprom_dLen * 2 Step 2
					Mid(d1, j, 2) = hex0(Eprom_dBuf(i), 2)
					i = i + 1
				Next 
				Build_THK_Command = Build_THK_Command & d1
				
			Case Else
				RaiseError(100, "DALBEVIO.Build_THK_Command() - Command: '" & cmd & "' not found")

		End Select
		
	End Function
	
	''' <summary>
	''' Rejects unknown commands, and "V" when IsTCP is set, with retcode -1 before anything is
	''' built or sent. After that, Send_THK_Command decides retcode and retinfo on failure.
	''' </summary>
	Private Function SendToTHK(ByVal cmd1 As String, ByVal xwait As Integer, ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByRef retcode As Integer, ByRef retinfo As String) As Boolean
		'----------------low cmds--------------------------
		Dim Cmd As String
		
		Select Case cmd1
			Case "0", "1", "A", "B", "G", "H", "I", "J", "K", "L", "O", "Q", "R", "S", "T", "U", "W"
			Case "V"
				If IsTCP Then
					retcode = -1
					GoTo ErrorExit
				End If
			Case Else
				retcode = -1
				GoTo ErrorExit
		End Select
		
		Cmd = Build_THK_Command(cmd1, DeviceTyp, DeviceSNr)
		
		If Send_THK_Command(cmd1, Cmd, xwait, retcode, retinfo) = False Then
			Exit Function
		End If
		
		Select Case cmd1
			Case "0", "1", "A", "B", "G", "H", "I", "J", "K", "L", "O", "Q", "R", "S", "T", "U", "V", "W"
				
			Case Else
				retcode = -4
				GoTo ErrorExit
		End Select
		
		SendToTHK = True
ErrorExit: 
		
	End Function
	
	''' <summary>
	''' Reads the text as hex. Input that CByte cannot convert, such as "1FF" (511), is skipped by
	''' Resume Next and gives 0.
	''' </summary>
	Private Function valHexStrB(ByVal v As String) As Byte
		On Error GoTo valHexStrB_Err
		
		valHexStrB = CByte("&H" & v)
valHexStrB_End: 
		Exit Function
valHexStrB_Err: 
		Resume Next
		
	End Function
	
	''' <summary>
	''' Masks the tick count to its low 30 bits. The existing comment notes the raw value jumps to
	''' 80000000h instead of wrapping. The result is always between 0 and 1073741823.
	''' </summary>
	Private Function Get_TickCount() As Integer
		Dim len24 As Integer
		len24 = My.Computer.Clock.TickCount()
		' win95 .. vb2.0    === BUG BUG BUG
		' der Tickwert läuft nicht 24 Bit um, sondern springt auf
		' 80000000h  (naturlich negativ)
		len24 = len24 And (1073741823)
		Return len24
	End Function
	
	''' <summary>
	''' Action 1 stores the start tick in a Static shared by every call on the instance and returns
	''' 0. Any other action returns the milliseconds since that start. Starting at &amp;H3FFFFF00
	''' and reading &amp;H100 gives -1073741312 + &amp;H40000000 = 512.
	''' </summary>
	Private Function StopTimer1(ByVal action As Integer) As Integer
		Static m As Integer
		Dim t1 As Integer
		Dim t2 As Integer
		If action = 1 Then
			m = Get_TickCount()
		Else
			t2 = Get_TickCount()
			t1 = t2 - m
			' After a wrap the 2^30 ms period is added back.
			If t1  <  0 Then
				t1 = t1 + &H40000000
			End If
			StopTimer1 = t1
		End If
	End Function
	
	Public Function Get_SendBufDebug() As String
		Return "<no debug>"
	End Function
	
	Public Function Get_RecvBufDebug() As String
		Return "<no debug>"
	End Function
	
	''' <summary>
	''' Rounds up to the next multiple of 16 and keeps the low 8 bits: 17 gives 32, 256 gives 0, and
	''' 250 rounds to 256 and so also gives 0.
	''' </summary>
	Private Function MOD16(ByVal value As Integer) As Byte
		Do While value Mod 16 <> 0
			value = value + 1
		Loop 
		MOD16 = value And &HFF
	End Function
	
	
	Public Property PRO_PruefModus() As Boolean
		Get
			Return ProTestModeEnabled
		End Get
		Set(ByVal Value As Boolean)
			ProTestModeEnabled = Value
		End Set
	End Property
	
	
	Public WriteOnly Property PRO_DisableSNrCheck() As Boolean
		Set(ByVal Value As Boolean)
			DisableProSNrCheck = Value
		End Set
	End Property
	
	
	''' <summary>
	''' Parses TYP_BSL_PRO_20 characters of AESKey32 as two-digit hex pairs, one byte each, and
	''' stores the resulting characters in ProtectorAESKey. Val returns 0 for a pair that is not
	''' hex.
	''' </summary>
	Public Sub PRO_SetAESKeyBuf32(ByVal AESKey32 As String, Optional ByVal DecryptWithELS2Key As Boolean = False)

		Dim tmp8 As Byte
		Dim aesb(15) As Byte
		Dim AESKey16 As New VB6.FixedLengthString(16)
		Dim ipos As Integer
		Dim i As Integer
		
		' In this branch the 16 parsed bytes are first decrypted with AES.ELS2Key. Only the
		' decrypted bytes become the key.
		If DecryptWithELS2Key Then
			' AESKey32 contains the protectors encrypted AES Key!
			ipos = 0
			For i = 1 To TYP_BSL_PRO_20 Step 2
				tmp8 = CByte(Val("&H" & Mid(AESKey32, i, 2)))
				aesb(ipos) = tmp8

				ipos = ipos + 1
			Next 
			AES.Decrypt4(aesb, AES.ELS2Key, 10)
			ipos = 1
			For i = 0 To 15
				Mid(AESKey16.Value, ipos, 1) = Chr(aesb(i))

				ipos = ipos + 1
			Next 
		Else
			' AESKey32 contains the real key.
			' Convert into real raw Key data
			ipos = 1
			For i = 1 To TYP_BSL_PRO_20 Step 2
				tmp8 = CByte(Val("&H" & Mid(AESKey32, i, 2)))
				Mid(AESKey16.Value, ipos, 1) = Chr(tmp8)

				ipos = ipos + 1

			Next 
		End If
		
		ProtectorAESKey = AESKey16.Value
	End Sub
	
	''' <summary>
	''' February gives 29 whenever jahr Mod 4 is 0 and 28 otherwise. Months 4, 6, 9 and 11 give 30,
	''' and every other value, including numbers outside 1..12, gives 31.
	''' </summary>
	Private Function xLastDay(ByVal monat As Integer, ByVal jahr As Integer) As Integer
		Select Case (monat)
			Case 2
				If (jahr Mod 4 = 0) Then xLastDay = 29 Else xLastDay = 28
			Case 4, 6, 9, 11
				xLastDay = 30
			Case Else
				xLastDay = 31
		End Select
		
	End Function
#End Region
End Class
