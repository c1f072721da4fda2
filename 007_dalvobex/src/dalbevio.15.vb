Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class dalbevio

	''' <summary>
	''' Sends one NetManager (Thekla) command and waits for its reply. Cmd is the hex text from
	''' Build_THK_Command, sent as bytes. The frame is the same both ways: STX, the length of the
	''' AES blocks plus 2, the blocks (THK_Encode_1_15 with the key at THK_AESIndex), the CRC-16 over
	''' the blocks low byte first, ETX. The reply starts with the command byte plus 32 ("I" gives
	''' "i"), and retinfo gets the rest in hex: type, serial and data. An error reply ("e") carries a
	''' three-letter text after type and serial and gives retcode -4 with "Error message: &lt;XXX&gt;
	''' received.!". A frame that fails the checks gives -8, an undecodable one -10 "AES", no
	''' complete frame in time -5.
	''' </summary>
	Private Function Send_THK_Command(ByVal cmd1 As String, ByVal Cmd As String, ByVal xwait As Integer, ByRef retcode As Integer, ByRef retinfo As String) As Boolean
		Dim i As Integer
		Dim ein As Integer
		Dim flen As Integer
		Dim crc As Short
		Dim sData As String = ""
		Dim Empfang As String = ""
		Dim blocks As String
		Dim x As String
		Dim LastBlock As Boolean

		For i = 1 To Len(Cmd) Step 2
			sData = sData & Chr(valHexStrB(Mid(Cmd, i, 2)))
		Next
		blocks = THK_Encode_1_15(sData)
		crc = 0
		For i = 1 To Len(blocks)
			crc = M16C_crc16(Asc(Mid(blocks, i, 1)), crc)
		Next
		x = hex0(crc, 4)

		Clear_Comm()
		Comm_Output = Chr(2) & Chr(Len(blocks) + 2) & blocks & Chr(valHexStrB(Mid(x, 3, 2))) & Chr(valHexStrB(Mid(x, 1, 2))) & Chr(3)
		System.Windows.Forms.Application.DoEvents()

		' The length byte tells the frame length (plus STX, itself and ETX); xwait limits the gap
		' between chunks, as in Send_PTG_HighCmd.
		xTimer(xwait, 1)
		Do
			ein = Get_CommData(Empfang)
			If ein < 0 Then
				retinfo = Empfang
				retcode = ein
				Exit Function
			End If
			If ein > 0 Then
				If flen = 0 AndAlso Len(Empfang) >= 2 Then flen = Asc(Mid(Empfang, 2, 1)) + 3
				If flen > 0 AndAlso Len(Empfang) >= flen Then Exit Do
				xTimer(xwait, 1)
			Else
				System.Windows.Forms.Application.DoEvents()
			End If
			If xTimer(0, 2) = True Then
				retinfo = HexAsciiStr(Empfang)
				retcode = -5
				Exit Function
			End If
		Loop

		' STX, whole 16-byte blocks, ETX, and the CRC over blocks and CRC bytes comes out 0.
		retcode = -8
		retinfo = HexAsciiStr(Empfang)
		If Len(Empfang) <> flen OrElse Mid(Empfang, 1, 1) <> Chr(2) OrElse Mid(Empfang, flen, 1) <> Chr(3) Then Exit Function
		If flen < 21 OrElse (flen - 5) Mod 16 <> 0 Then Exit Function
		crc = 0
		For i = 3 To flen - 1
			crc = M16C_crc16(Asc(Mid(Empfang, i, 1)), crc)
		Next
		If crc <> 0 Then Exit Function

		x = THK_Decode_1_15(Mid(Empfang, 3, flen - 5), LastBlock)
		If x = "" Then
			retinfo = "AES"
			retcode = -10
			Exit Function
		End If

		If Asc(Mid(x, 1, 1)) = Asc("E") + 32 AndAlso Len(x) = 9 Then
			retinfo = "Error message: <" & Mid(x, 7, 3) & "> received.!"
			retcode = -4
			Exit Function
		End If
		If Asc(Mid(x, 1, 1)) <> ((Asc(Mid(sData, 1, 1)) + 32) And &HFF) Then Exit Function

		retinfo = ""
		For i = 2 To Len(x)
			retinfo = retinfo & hex0(Asc(Mid(x, i, 1)), 2)
		Next
		retcode = 0
		Send_THK_Command = True
	End Function

End Class
