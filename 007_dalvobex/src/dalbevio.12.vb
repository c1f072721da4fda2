' Prepares byte data for outgoing frames. PRO_Insert_Gueltig turns a numeric value into ten
' digits, moves its last two digits onto one of 0, 10, 15, 20, 30, 40, 45 or 50, and writes the
' result as five bytes into a caller's buffer. Build_PRO_TestCmd picks a wait time for a
' one-character command, builds the frame in the shared sendbuf from Eprom_dBuf and Eprom_dLen,
' appends a CRC and a terminator, and copies the frame into sendbufX. Eprom_dBuf and Eprom_dLen
' must be filled before Build_PRO_TestCmd runs. Option Compare Text makes the string matches in
' Select Case ignore case.
Option Compare Text

Partial Public Class dalbevio

#Region " Constants "

#End Region

#Region " Variables "

#End Region

    ''' <summary>
    ''' Only the last pair changes, except when rounding up from 51–99, which carries into earlier
    ''' pairs. idx is passed by value, so the caller's index does not advance, and Buffer needs five
    ''' free slots from idx.
    ''' </summary>
    Sub PRO_Insert_Gueltig(ByVal gu As Double, ByVal IsGUvon As Boolean, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim s As String
        Dim i, mm As Integer

        ' Pads to exactly ten digits, so 503241237 becomes 0503241237. Values with more than ten
        ' digits keep only their last ten.
        s = Right(StringS("0", 9) & gu, 10)         '9 Stellen MIN + 1 Tag
        mm = Val(Right(s, 2))
        ' Rounds the last pair up to the next step when IsGUvon is set and down otherwise: 37
        ' becomes 40 or 30, and 12 becomes 15 or 10. Values already on a step are left alone.
        Select Case mm
            Case 0, 10, 15, 20, 30, 40, 45, 50      '1, 2, 3, 4, 5, 6, 7, 8, 9, 0
            Case 1 To 9, 11 To 14, 16 To 19
                Select Case mm
                    Case 1 To 9
                        If IsGUvon Then
                            Mid(s, 9, 2) = "10"         '1, 2, 3, 4, 5, 6, 7, 8, 9, 0
                        Else
                            Mid(s, 9, 2) = "00"         '1, 2, 3, 4, 5, 6, 7, 8, 9, 0
                        End If
                    Case 11 To 14
                        If IsGUvon Then
                            Mid(s, 9, 2) = "15"         '5, 6, 7, 8, 9, 0
                        Else
                            Mid(s, 9, 2) = "10"
                        End If
                    Case 16 To 19
                        If IsGUvon Then
                            Mid(s, 9, 2) = "20"         '0
                        Else
                            Mid(s, 9, 2) = "15"         '5, 6, 7, 8, 9, 0
                        End If
                End Select
            Case 21 To 29
                If IsGUvon Then
                    Mid(s, 9, 2) = "30"
                Else
                    Mid(s, 9, 2) = "20"
                End If
            Case 31 To 39
                If IsGUvon Then
                    Mid(s, 9, 2) = "40"
                Else
                    Mid(s, 9, 2) = "30"
                End If
            Case 41 To 44
                If IsGUvon Then
                    Mid(s, 9, 2) = "45"         '5, 6, 7, 8, 9, 0
                Else
                    Mid(s, 9, 2) = "40"
                End If
            Case 46 To 49
                If IsGUvon Then
                    Mid(s, 9, 2) = "50"         '0
                Else
                    Mid(s, 9, 2) = "45"         '5, 6, 7, 8, 9, 0
                End If
            ' Values 51–99: rounding down gives 50, while rounding up sets the last pair to 00 and
            ' adds one to the pair at positions 7–8, carrying as needed.
            Case Else
                If IsGUvon Then
                    ' This prefix is the ceiling, so instead of carrying past it the result is
                    ' clamped to 50 in the last pair.
                    If (Left(s, 8) = "31129923") Then
                        s = "3112992350"
                    Else
                        Dim mm1, dd, hh, hh1 As Integer
                        ' WAIT_OK is added to mm1 while mm1 is passed to xLastDay and is removed
                        ' again before formatting, so the written pair keeps its original scale.
                        mm1 = WAIT_OK + Val(Mid(s, 5, 2))
                        dd = Val(Mid(s, 3, 2))
                        hh = Val(Mid(s, 1, 2))
                        hh1 = Val(Mid(s, 7, 2))
                        hh1 = hh1 + 1
                        ' Carry chain: positions 7–8 wrap after 23 into positions 1–2, which
                        ' restart at 1 once they pass xLastDay(dd, mm1). That carries into 3–4,
                        ' which restart at 1 past 12 and carry into 5–6. Example: 1503241255
                        ' rounding up gives 13 at positions 7–8 and 00 at the end.
                        If hh1 > 23 Then
                            hh1 = 0
                            hh = hh + 1
                            If hh > xLastDay(dd, mm1) Then
                                hh = 1
                                dd = dd + 1
                                If dd > 12 Then
                                    dd = 1
                                    mm1 = mm1 + 1
                                End If
                            End If
                        End If
                        mm1 = mm1 - WAIT_OK
                        s = str0(hh, 2) & str0(dd, 2) & str0(mm1, 2) & str0(hh1, 2) & "00"
                    End If
                Else
                    Mid(s, 9, 2) = "50"
                End If
        End Select

        ' Each two-digit pair becomes one byte holding its decimal value, so "40" gives 40.
        For i = 1 To 10 Step 2
            Buffer(idx) = CByte(Mid(s, i, 2))
            idx = idx + 1
        Next i
    End Sub

    ''' <summary>
    ''' xwait returns to the caller by reference. sendbuf is cleared first so that bytes from a
    ''' longer earlier frame do not remain past the new terminator.
    ''' </summary>
    Private Sub Build_PRO_TestCmd(ByVal cmd As String, ByRef xwait As Integer)
        Array.Clear(sendbuf, 0, sendbuf.Length)
        Dim crc16 As Short
        Dim hi As Byte
        Dim lo As Byte
        Dim i, idx As Integer
        Dim CrcStr As String

        Select Case cmd
            Case "B"            'Display-Test
                xwait = WAIT_OK
            Case "F"            'Thekla F
                ' This wait scales with Eprom_dBuf(1), so the buffer must already hold this
                ' command's data; a value of 4 gives 4*15+600 = 660.
                xwait = Eprom_dBuf(1) * 15 + 600
            Case "G"            'Schalter
                xwait = 2400
            Case "K"            'Normstecker
                ' Bytes 1 and 2 form a big-endian 16-bit count, so 1 and 44 give 300 plus WAIT_OK.
                xwait = Eprom_dBuf(1) * 256 + Eprom_dBuf(2) + WAIT_OK
            Case "L"            'Reset
                xwait = WAIT_OK
            Case "M"            'NullPunktAbgleich
                xwait = WAIT_OK
            Case "V"            'Schirmdruck
                xwait = Eprom_dBuf(1) * 10 + 600
            Case "Z"            'Vierwege
                xwait = WAIT_OK
            Case Chr(&HCA)         'DL762 - Messung
                xwait = 8000
            Case Chr(&HCB)         'DL762 - Reset
                xwait = Eprom_dBuf(1) * 10 + 600
            Case Chr(&HCD)         'DL762 - Sensor-Kalibrierung
                xwait = Eprom_dBuf(1) * 20 + 1900
            ' Unlisted commands get 600, including unknown ones that raise an error below.
            Case Else
                xwait = 600
        End Select

        ' Frame layout: byte 0 holds the index of the terminator (6 plus the data length), byte 1
        ' holds BI_CMD_TESTMODE_STG_OFF, byte 2 the command code and byte 3 the data length,
        ' followed by the data.
        Select Case cmd
            Case "A", "B", "C", "D", "E", "G", "I", "J", "L", "M", "O", "Q", "S", "T", "U", "X", "Z"        '"nur Command + ? + ? + ?"
                sendbuf(0) = 6
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = Asc(cmd)
                sendbuf(3) = 0
            Case "F", "H", "K", "N", "P", "R", "V", "W", "Y"        'command + ? + length + databuffer  
                sendbuf(0) = 6 + Eprom_dLen             'inkl. CMD
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = Asc(cmd)
                sendbuf(3) = Eprom_dLen
                Insert_BufArray(4, Eprom_dLen, Eprom_dBuf, sendbuf)
            ' Here the command byte is BI_CMD_READ_STG_VERSION rather than the character's code.
            Case "µ"        'Read Main software version number
                sendbuf(0) = 6 + Eprom_dLen             'inkl. CMD
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = BI_CMD_READ_STG_VERSION
                sendbuf(3) = Eprom_dLen
                Insert_BufArray(4, Eprom_dLen, Eprom_dBuf, sendbuf)
            Case Chr(&HC1), Chr(&HC2), Chr(&HC4), Chr(&HC5), Chr(&HC7), Chr(&HC8), Chr(&HCA), Chr(&HCE), Chr(TYP_THEKLA_F), Chr(&HD1), Chr(&HD2), Chr(&HD3)
                'Nur Command
                sendbuf(0) = 6
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = Asc(cmd)
                sendbuf(3) = 0
            Case Chr(&HC3), Chr(&HC6), Chr(&HC9), Chr(&HCB), Chr(&HCC), Chr(&HCD), Chr(&HD0)
                sendbuf(0) = 6 + Eprom_dLen             'inkl. CMD
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = Asc(cmd)
                sendbuf(3) = Eprom_dLen
                Insert_BufArray(4, Eprom_dLen, Eprom_dBuf, sendbuf)
            Case Else
                RaiseError(100, "DALBEVIO.Build_PRO_TestCmd() - Command: '" & cmd & "' not found")
        End Select

        idx = 0
        crc16 = 0
        ' The CRC covers only the data bytes at 4 to 3+Eprom_dLen. For frames without data the
        ' loop does not run and the CRC stays 0.
        For i = 4 To sendbuf(0) - 3
            crc16 = M16C_crc16(sendbuf(i), crc16)
            idx += 1
        Next i
        ' The four-digit hex text splits into the high and low bytes, and the low byte is stored
        ' first. With 2 data bytes, byte 0 is 8, the data sits at 4–5, the low CRC byte at 6, the
        ' high at 7 and 13 at 8.
        CrcStr = hex0(crc16, 4)
        hi = valHexStrB(Mid(CrcStr, 1, 2))
        lo = valHexStrB(Mid(CrcStr, 3, 2))
        sendbuf(sendbuf(0) - 2) = lo
        sendbuf(sendbuf(0) - 1) = hi
        sendbuf(sendbuf(0)) = 13
        ' sendbufX receives a full copy, so it must be at least as long as sendbuf.
        Array.Copy(sendbuf, sendbufX, sendbuf.Length)
    End Sub

End Class
