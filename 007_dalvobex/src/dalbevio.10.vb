' Builds the byte frames for one device and sends them. SendToPTG is the entry point. It checks
' the command letter and has Build_PTG_Command fill the shared sendbuf. It then hands R and V to
' the high-level sender and every other accepted letter to Send_PTG_LowCmd, and finally turns the
' reply into retinfo, pstatbuf and eventbuf values. sendbuf holds the device number at index 0,
' followed by a chain of length-prefixed subframes that ends at the first zero length byte.
' Send_PTG_LowCmd walks that chain and runs a separate poll, acknowledge, send, acknowledge
' handshake for each subframe.
Option Compare Text
Option Strict Off
Option Explicit On
Partial Public Class dalbevio
    Const TYP_BSL_PRO_21 As Integer = 33
    Const TYP_BSL_PRO_22 As Integer = 34
    Const TYP_ACM3_SOLTEDOR_ITT As Integer = 63

    ''' <summary>
    ''' Fills sendbuf for one command letter. block selects a ten-key page for F and G, a timezone
    ''' entry (1-based) for L, and is sent as one byte for 9.
    ''' </summary>
    Private Sub Build_PTG_Command(ByVal cmd As String, ByVal DeviceSNr As Integer, ByVal block As Integer)

        Dim a, b, c, i, k, lenp, s, u, zlen, lenzz, zzoneStrH, zzoneStrM As Integer
        Dim H, M, w, zeit1, zeit2, yeardat, datum, zzoneStr, sday As String
        Dim intv, ifcV, rsv3, rsv4, rsv5 As String
        ' Clearing first leaves a zero after the last subframe written, and Send_PTG_LowCmd stops
        ' at that zero length byte.
        Array.Clear(sendbuf, 0, sendbuf.Length)
        ' Index 0 carries the device number. Send_PTG_LowCmd builds its poll address from it, and
        ' SendToPTG uses it to index pstatbuf and eventbuf.
        Insert_PTG_LesNr(DeviceSNr, 0, sendbuf)
        ' Under Option Compare Text these string cases match without regard to case, so for
        ' example "d" also builds the clock frame.
        Select Case cmd
            Case "9" 'Write Eprom Data
                ' The length counts the block byte plus the data bytes, and only the low 8 bits of
                ' block are sent.
                sendbuf(1) = 1 + Eprom_dLen
                sendbuf(2) = (block Mod 256)
                Insert_BufArray(3, Eprom_dLen, Eprom_dBuf, sendbuf)
            Case "D" 'Set Clock
                ' 13 is the command byte plus the twelve ASCII characters that follow.
                sendbuf(1) = 13
                sendbuf(2) = &H61
                H = DateString
                M = TimeString
                ' Weekday counts Monday as 1 through Sunday as 7 and is sent as two hex
                ' characters, so Wednesday gives "03".
                w = hex0(Weekday(Now, FirstDayOfWeek.Monday), 2)
                ' TimeString is laid out HH:mm:ss, so characters 1-2 are the hour digits and 4-5
                ' are the minute digits.
                sendbuf(3) = Asc(Mid(M, 1, 1))           'second
                sendbuf(4) = Asc(Mid(M, 2, 1))           'second
                sendbuf(5) = Asc(Mid(M, 4, 1))           'minut
                sendbuf(6) = Asc(Mid(M, 5, 1))           'minut
                sendbuf(7) = Asc(Mid(w, 1, 1))           'weekday
                sendbuf(8) = Asc(Mid(w, 2, 1))           'weekday
                ' DateString is laid out MM-dd-yyyy, so this takes day from characters 4-5, month
                ' from 1-2 and the last two year digits from 9-10.
                sendbuf(9) = Asc(Mid(H, 4, 1))           'day
                sendbuf(10) = Asc(Mid(H, 5, 1))          'day
                sendbuf(11) = Asc(Mid(H, 1, 1))          'month
                sendbuf(12) = Asc(Mid(H, 2, 1))          'month
                sendbuf(13) = Asc(Mid(H, 9, 1))          'year
                sendbuf(14) = Asc(Mid(H, 10, 1))         'year
                ' A second subframe starts at 15, right after the first one (1 + 1 + 13). Its
                ' length 17 is the command byte plus two eight-character entries.
                sendbuf(15) = &H11 'len
                sendbuf(16) = &H4C 'cmd
                lenp = &H11
                For k = 1 To 2
                    ' The loop below always encodes entries 1 and 2, whatever the count is.
                    If xFTagCnt <> 2 Then FTagCount = 2
                    ' Each entry becomes eight ASCII digits: jhdrt, jahr, monat and xtag, two
                    ' digits each.
                    H = str0(xFTagBuf(k).jhdrt, 2) & str0(xFTagBuf(k).jahr, 2)
                    datum = H & str0(xFTagBuf(k).monat, 2)
                    sday = datum & str0(xFTagBuf(k).xtag, 2)
                    For i = 1 To Len(sday)
                        sendbuf(lenp) = Asc(Mid(sday, i, 1))
                        lenp = lenp + 1
                    Next i
                Next k
            Case "F" 'ButlerCmd: GrpDelete/GrpAdd 
                zlen = 10
                lenp = 1
                k = -1
                ' A block covers keys (block-1)*10+1 to block*10, so block 2 means keys 11 to 20.
                ' The last block stops early at the device's key count.
                For u = (block - 1) * zlen + 1 To (block - 1) * zlen + zlen
                    If u > xDevKeyCntBuf(xdev) Then Exit For
                    ' k starts at -1 so that the first key always opens a subframe. A new subframe
                    ' opens only when the zone differs from the previous key's, so equal zones
                    ' that are not adjacent produce separate subframes.
                    If xKeyBuf(xdev, u).zzone <> k Then
                        k = xKeyBuf(xdev, u).zzone
                        lenzz = lenp
                        ' The starting length 9 is the command byte, two zone hex characters and
                        ' the first key's six characters.
                        sendbuf(lenp) = 9
                        lenp = lenp + 1
                        sendbuf(lenp) = BI_CMD_READ_RDR_VERSION
                        lenp = lenp + 1
                        H = hex0(k, 2)
                        sendbuf(lenp) = Asc(Mid(H, 1, 1))
                        lenp = lenp + 1
                        sendbuf(lenp) = Asc(Mid(H, 2, 1))
                        lenp = lenp + 1
                    Else
                        ' Each further key in the same zone adds its six characters to the length
                        ' byte of the open subframe.
                        sendbuf(lenzz) = sendbuf(lenzz) + 6
                    End If
                    H = Card4ToHex(xKeyBuf(xdev, u).tNum)
                    For i = 1 To 6
                        sendbuf(lenp) = Asc(Mid(H, i, 1))
                        lenp = lenp + 1
                    Next i
                Next u
                ' A closing subframe with command &H6E lists the same keys again. Its length is a
                ' placeholder until the keys are written.
                lenzz = lenp
                sendbuf(lenp) = &H0
                lenp = lenp + 1
                sendbuf(lenp) = &H6E                     'cmd
                lenp = lenp + 1
                For u = (block - 1) * zlen + 1 To (block - 1) * zlen + zlen
                    If u > xDevKeyCntBuf(xdev) Then Exit For
                    H = Card4ToHex(xKeyBuf(xdev, u).tNum)
                    For i = 1 To 6
                        sendbuf(lenp) = Asc(Mid(H, i, 1))
                        lenp = lenp + 1
                    Next i
                Next u
                ' Example: with 3 keys, lenp ends at lenzz+20, so the length is 19 (command byte
                ' plus 18 characters). With no keys in the block the length is 1.
                sendbuf(lenzz) = lenp - lenzz - 1        'len of butler command
            Case "G" 'Check Reader Version
                zlen = 10
                sendbuf(1) = &H0                         'len
                sendbuf(2) = &H71                        'cmd
                sendbuf(3) = &H30                        'p1
                sendbuf(4) = &H30                        'p2
                lenp = 5
                ' Uses the same ten-key paging as F, but puts all keys into one subframe after the
                ' fixed '0','0' parameters.
                For u = (block - 1) * zlen + 1 To (block - 1) * zlen + zlen
                    If u > xDevKeyCntBuf(xdev) Then Exit For
                    H = Card4ToHex(xKeyBuf(xdev, u).tNum)
                    For i = 1 To 6
                        sendbuf(lenp) = Asc(Mid(H, i, 1))
                        lenp = lenp + 1
                    Next i
                Next u
                ' Example: with 2 keys, lenp ends at 17, so the length is 15 (command, p1, p2 and
                ' 12 characters).
                sendbuf(1) = lenp - 2
            Case "H" 'Delete All Punishment groups (Reader)
                lenp = 1
                ' Splits card numbers 0 to Max_Ptg_CardNr into ranges of 2048, each in its own
                ' 16-byte subframe. A maximum of 5000 gives 1-2047, 2048-4095 and 4096-5000.
                lenzz = Max_Ptg_CardNr
                For k = 0 To lenzz Step 2048
                    sendbuf(lenp) = &HF 'len
                    lenp = lenp + 1
                    sendbuf(lenp) = &H71  'cmd
                    lenp = lenp + 1
                    sendbuf(lenp) = &H30  'p1
                    lenp = lenp + 1
                    sendbuf(lenp) = &H30 'p2
                    lenp = lenp + 1
                    If k = 0 Then 'area
                        i = 1
                    Else
                        i = k
                    End If
                    H = Card6ToHex(i, True)
                    For i = 1 To 6
                        sendbuf(lenp) = Asc(Mid(H, i, 1))
                        lenp = lenp + 1
                    Next i
                    ' The end of the last range is clamped to the maximum card number.
                    If (k + 2047) > lenzz Then
                        i = lenzz
                    Else
                        i = k + 2047
                    End If
                    datum = Card4ToHex(i)
                    For i = 1 To 6
                        sendbuf(lenp) = Asc(Mid(datum, i, 1))
                        lenp = lenp + 1
                    Next i
                Next k
            Case "K"
                zlen = 24
                ' Caps the count at 24 entries, giving a length of at most 24*8+1 = 193. With zero
                ' entries the length is 1 and only the command byte follows.
                If xFTagCnt > zlen Then
                    xFTagCnt = zlen
                ElseIf xFTagCnt = 0 Then '26.01.2007
                    FTagCount = 1
                End If
                lenp = 1
                sendbuf(lenp) = xFTagCnt * 8 + 1         'len
                lenp = lenp + 1
                sendbuf(lenp) = &H7C 'cmd
                lenp = lenp + 1
                For k = 1 To xFTagCnt
                    H = str0(xFTagBuf(k).jhdrt, 2) & str0(xFTagBuf(k).jahr, 2)
                    datum = H & str0(xFTagBuf(k).monat, 2)
                    sday = datum & str0(xFTagBuf(k).xtag, 2)
                    For i = 1 To Len(sday)
                        sendbuf(lenp) = Asc(Mid(sday, i, 1))
                        lenp = lenp + 1
                    Next i
                Next k
            Case "L" 'Write Timezones
                lenp = 1
                ' &HAB = 171: the command byte, two zone-number characters, and 7 days × 3
                ' intervals × 8 characters.
                sendbuf(lenp) = &HAB 'len
                lenp = lenp + 1
                sendbuf(lenp) = &H63 'cmd
                lenp = lenp + 1
                ' block is 1-based here, while xZzoneBuf is indexed from 0.
                H = hex0(xZzoneBuf(block - 1).zznr, 2)
                sendbuf(lenp) = Asc(Mid(H, 1, 1))     'zznr
                lenp = lenp + 1
                sendbuf(lenp) = Asc(Mid(H, 2, 1))     'zznr
                lenp = lenp + 1
                For u = 1 To 7
                    For k = 1 To 3
                        a = xZzoneBuf(block - 1).xtag(u).intv(k).vonZeitHH
                        c = xZzoneBuf(block - 1).xtag(u).intv(k).vonZeitMM
                        b = xZzoneBuf(block - 1).xtag(u).intv(k).bisZeitHH
                        i = xZzoneBuf(block - 1).xtag(u).intv(k).bisZeitMM
                        ' If any of the four fields is out of range, the whole interval is sent as
                        ' 00:00-00:00.
                        If a > 23 Or c > 59 Or b > 23 Or i > 59 Then
                            a = 0
                            c = 0
                            b = 0
                            i = 0
                        End If
                        ' The time is packed as the decimal number HHMM and split into bytes.
                        ' 08:30 gives 830, which is high byte 3 and low byte 62.
                        s = (a * 100) + c
                        zzoneStrH = s \ 256
                        zzoneStrM = s Mod 256
                        zeit1 = hex0(zzoneStrH, 2)
                        yeardat = hex0(zzoneStrM, 2)
                        s = (b * 100) + i
                        zzoneStrH = s \ 256
                        zzoneStrM = s Mod 256
                        zeit2 = hex0(zzoneStrH, 2)
                        intv = hex0(zzoneStrM, 2)
                        ' Low byte comes before high byte for each time, which gives eight hex
                        ' characters per interval.
                        zzoneStr = yeardat & zeit1 & intv & zeit2
                        ' Reusing i as the loop counter is harmless here, because its minute value
                        ' was already folded into s.
                        For i = 1 To Len(zzoneStr)
                            sendbuf(lenp) = Asc(Mid(zzoneStr, i, 1))
                            lenp = lenp + 1
                        Next i
                    Next k
                Next u
            Case "M" 'Read Event 
                sendbuf(1) = &H1                         'len
                sendbuf(2) = &H6B                        'cmd
            Case "Q" 'Check Machine Code
                sendbuf(1) = &H3                         'len
                sendbuf(2) = &H38                        'cmd
                sendbuf(3) = &H30                        'p1
                sendbuf(4) = &H66                        'p2
            ' Only the device number is set. The zero at index 1 leaves the chain empty.
            Case "R", "V" 'Poll Status
            ' Lays out a chain of subframes. At 1 is a length-3 query, at 5, 7 and 9 are one-byte
            ' subframes, at 11 is an 11-byte 'I' subframe, and from 23 come six 4-byte 'Z'
            ' subframes.
            Case Chr(198) 'enquair PTG Data 
                sendbuf(1) = &H3                         'len
                sendbuf(2) = &H7B                        'cmd
                sendbuf(3) = &H30                        'p1
                sendbuf(4) = &H30                        'p2
                sendbuf(5) = 1                           'Version PTG  (alt 1)
                sendbuf(6) = Asc("H")                    '(alt 1)
                sendbuf(7) = 1                           'Version Interface(alt 1)
                sendbuf(8) = Asc("R")                    '(alt 1)
                sendbuf(9) = 1                           'Version Interface(alt 1)
                sendbuf(10) = Asc("j")                    '(alt 1)
                ' 11 bytes: 'I', the four bytes placed at 13-16 by Insert_PTG_CustomNr, and six
                ' version bytes at 17-22.
                sendbuf(11) = &HB                        'len (resetVP F7V3.2, not longer 16)
                sendbuf(12) = Asc("I")
                Insert_PTG_CustomNr(DeviceSNr, 13, sendbuf)
                sendbuf(17) = BI_CMD_READ_STG_VERSION
                sendbuf(18) = BI_CMD_READ_STG_VERSION
                sendbuf(19) = BI_CMD_READ_STG_VERSION
                sendbuf(20) = BI_CMD_READ_STG_VERSION
                sendbuf(21) = BI_CMD_READ_STG_VERSION
                sendbuf(22) = BI_CMD_READ_STG_VERSION
                Array.Clear(sendbufX, 0, sendbufX.Length)
                ' The first six EPROM bytes are turned into two-character hex strings and sent in
                ' the 'Z' subframes below.
                Insert_BufArray(0, Eprom_dLen, Eprom_dBuf, sendbufX)
                H = hex0(sendbufX(0), 2)                           'ptg-Version
                M = hex0(sendbufX(1), 2)                           'reserve
                ifcV = hex0(sendbufX(2), 2)                        'field-interface
                rsv3 = hex0(sendbufX(3), 2)                        'reserve
                rsv4 = hex0(sendbufX(4), 2)                        'reserve
                rsv5 = hex0(sendbufX(5), 2)                        'reserve
                ' Each 'Z' subframe is length 4, then 'Z', a tag byte and two hex characters,
                ' covering 23-27, 28-32 up to 48-52. The constants used as indices here must land
                ' in that pattern for the length bytes to stay aligned.
                sendbuf(23) = 4                                   'len
                sendbuf(24) = Asc("Z")                           'cmd
                sendbuf(BI_CMD_SET_DOORSTATE) = Asc("a")                           '(alt 3)
                sendbuf(BI_CMD_SET_DOORSTATE_AC) = Asc(Mid(H, 1, 1))                '(alt 3)
                sendbuf(27) = Asc(Mid(H, 2, 1))                '(alt 3)
                sendbuf(28) = 4                                '(alt 3)
                sendbuf(29) = Asc("Z")                        '(alt 3)
                sendbuf(30) = Asc("b")                           '(alt 3)
                sendbuf(31) = Asc(Mid(M, 1, 1))                '(alt 3)
                sendbuf(32) = Asc(Mid(M, 2, 1))                '(alt 3)
                sendbuf(33) = 4                               '(alt 3)
                sendbuf(34) = Asc("Z")                        '(alt 3)
                sendbuf(35) = Asc("c")                                '(alt 3)
                sendbuf(36) = Asc(Mid(ifcV, 1, 1))                '(alt 3)
                sendbuf(37) = Asc(Mid(ifcV, 2, 1))                     '(alt 3)
                sendbuf(38) = 4                                   '(alt 3)
                sendbuf(39) = Asc("Z")                               '(alt 3)
                sendbuf(40) = Asc("d")                              '(alt 3)
                sendbuf(41) = Asc(Mid(rsv3, 1, 1))                    '(alt 3)
                sendbuf(42) = Asc(Mid(rsv3, 2, 1))                    '(alt 3)
                sendbuf(43) = 4                                    '(alt 3)
                sendbuf(44) = Asc("Z")                             '(alt 3)
                sendbuf(45) = BI_CMD_WRITE_MASTER_ID                             '(alt 3)
                sendbuf(46) = Asc(Mid(rsv4, 1, 1))                  '(alt 3)
                sendbuf(47) = Asc(Mid(rsv4, 2, 1))                  '(alt 3)
                sendbuf(48) = 4                                  '(alt 3)
                sendbuf(TYP_ACM1_READER) = Asc("Z")                          '(alt 3)
                sendbuf(TYP_STG_ACM1) = Asc("g")                             '(alt 3)
                sendbuf(TYP_ACM2_READER) = Asc(Mid(rsv5, 1, 1))                            '(alt 3)
                sendbuf(TYP_STG_ACM2) = Asc(Mid(rsv5, 2, 1))
            Case Else
                ' Any other letter raises error 100 with the command text in the message.
                RaiseError(100, "DALBEVIO.Build_PTG_Command() - Command: '" & cmd & "' not found")

        End Select

    End Sub

    ''' <summary>
    ''' Returns True when a usable reply was obtained. retcode carries the failure or status code
    ''' and retinfo carries the reply or the translated event.
    ''' </summary>
    Private Function SendToPTG(ByVal cmd1 As String, ByVal xwait As Integer, ByVal block As Integer, ByVal DeviceSNr As Integer, ByRef retcode As Integer, ByRef retinfo As String) As Boolean
        Dim ptghigh, rcvData As Boolean
        Dim oneByte As Byte
        Dim Event_Str As String
        Select Case cmd1
            ' These letters pass through the low-level path. R and V set ptghigh and go to the
            ' high-level sender.
            Case "9", "D", "F", "G", "H", "K", "L", "M", "Q"
            Case "R", "V"
                ptghigh = True
            Case "W"
                ' W is refused before anything is built, with retcode -4.
                retcode = -4
                Return False
            Case Chr(198)
            Case Else 'ILLEGAL COMMAND
                ' Unknown letters give retcode -1 without touching sendbuf.
                retcode = -1
                Return False
        End Select
        Build_PTG_Command(cmd1, DeviceSNr, block)
        ' The device number byte indexes pstatbuf and eventbuf below.
        oneByte = sendbuf(0)
        If ptghigh = True Then                    'send high-level command
            If Not (Send_PTG_HighCmd(xwait, retcode, retinfo)) Then
                ' Sender code 255 counts as success. R reports the stored status followed by "80",
                ' and V clears that device's stored event.
                If retcode = 255 Then
                    If cmd1 = "R" Then retinfo = hex0(pstatbuf(oneByte), 2) & "80" Else eventbuf(oneByte) = ""
                    retcode = 0 : rcvData = True
                ElseIf (retcode = -4) And (cmd1 = "R") Then
                    retinfo = hex0(pstatbuf(oneByte), 2) & "00"
                    retcode = 0 : rcvData = True
                End If
                ' Other failures return False with the retcode left by the sender.
                GoTo ExitSend
            End If
        Else
            ' Exit Function here returns False, because the result was never set.
            If Not (Send_PTG_LowCmd(xwait, retcode, retinfo)) Then Exit Function
        End If
        Select Case cmd1
            Case "Q"
                ' Q reports ten &HFF characters.
                retinfo = "" & Chr(&HFF) & Chr(&HFF) & Chr(&HFF) & Chr(&HFF) & Chr(&HFF)
                retinfo = retinfo & Chr(&HFF) & Chr(&HFF) & Chr(&HFF) & Chr(&HFF) & Chr(&HFF)
            Case "R"
                Event_Str = retinfo
                ' R stores the translated event per device and returns the status hex followed by
                ' "80". V returns the translated event itself.
                retinfo = TranslatePtgEvent(oneByte, Event_Str)
                eventbuf(oneByte) = retinfo
                retinfo = hex0(pstatbuf(oneByte), 2) & "80"
            Case "V"
                Event_Str = retinfo
                retinfo = TranslatePtgEvent(oneByte, Event_Str)
            Case Else
                ' Every other low-level letter ends here with retcode -4 and False, even after a
                ' completed exchange.
                retcode = -4
                GoTo ExitSend
        End Select
        rcvData = True
ExitSend:
        Return rcvData
    End Function

    ''' <summary>
    ''' Sends each subframe of sendbuf as a separate exchange: first a poll answered by DLE '0',
    ''' then the framed data answered by DLE '1'. It returns False with retcode -5 on timeout, -8 on
    ''' a wrong reply, or the negative code from Get_CommData.
    ''' </summary>
    Private Function Send_PTG_LowCmd(ByVal xwait As Integer, ByRef retcode As Integer, ByRef retinfo As String) As Boolean
        Dim SndStr, msgStr, recstr, tmpstr As String
        Dim cnt, zahl, bpos, leng, ind As Integer
        Dim ok As Boolean
        Dim i, p1, p2 As Integer
        Dim ss As String
        Dim tmout, rcvData As Boolean
        retcode = 0
        Call Clear_Comm()
        ind = sendbuf(0)
        ' Device numbers 1 to 256 map to two letters 'a'-'p'. Device 20 gives 19, so p1 is 'b' and
        ' p2 is 'd'.
        p1 = ind - 1 : p1 = p1 \ 16 + Asc("a")
        p2 = ind - 1 : p2 = p2 Mod 16 + Asc("a")
        ' The poll is EOT, each address letter twice, then ENQ. It is sent again for every
        ' subframe.
        SndStr = Chr(4) & Chr(p1) & Chr(p1) & Chr(p2) & Chr(p2) & Chr(5)
        'Calculate Message-Length

        bpos = 1
        While (True)
            zahl = sendbuf(bpos)
            If zahl = 0 Then Exit While
            tmpstr = hex0(zahl, 2)
            ' The frame body is the length as two hex characters followed by that many raw bytes.
            ' After the loop, i points at the next length byte.
            For i = bpos + 1 To (bpos + zahl)
                tmpstr = tmpstr & Chr(sendbuf(i))
            Next i
            bpos = i
            cnt = 0
            For ind = 1 To Len(tmpstr)
                cnt = cnt + Asc(Mid(tmpstr, ind, 1))
            Next ind
            ' The checksum is the character-code sum mod 256, masked to 6 bits, plus &H20. For
            ' "01" and 'k': 48+49+107 = 204, 204 And 63 = 12, plus 32 = 44.
            cnt = (cnt Mod 256) And &H3F
            cnt = cnt + &H20
            msgStr = Chr(1) & tmpstr & Chr(cnt) & Chr(3)
            ' zahl is reused from here as the SYN retry counter.
            zahl = 0
Weiter1:
            Do
                ' When TheklaAESIndex is positive, outgoing strings are encoded and replies are
                ' read into ss to be decoded into recstr.
                If TheklaAESIndex > 0 Then
                    tmpstr = THK_Encode_1_15(SndStr)
                Else
                    tmpstr = SndStr
                End If
                Comm_Output = tmpstr
                System.Windows.Forms.Application.DoEvents()
                xTimer(xwait, 1)
                ' tmout stays True unless a two-byte reply arrives, so every other way out of the
                ' loop ends as -5.
                tmout = True : recstr = "" : ss = ""
WeiterAscii1:
                If TheklaAESIndex > 0 Then
                    cnt = Get_CommData(ss)
                Else
                    cnt = Get_CommData(recstr)
                End If
                ' A negative read result ends the exchange with that result as retcode.
                If cnt < 0 Then
                    retinfo = recstr
                    retcode = cnt : GoTo ExitSub
                ElseIf cnt > 0 Then
                    ok = True
                    If TheklaAESIndex > 0 Then
                        ' If decoding fails, the function ends. If ok comes back False, the reply
                        ' is skipped and the timer restarts.
                        If Not (DecodeAES(ss, ok, retcode, recstr, retinfo)) Then GoTo ExitSub
                    End If
                    If ok = True Then
                        leng = Len(recstr)
                        Select Case leng
                            Case 1
                                Select Case recstr
                                    ' A lone DLE restarts the timer and keeps reading.
                                    Case Chr(&H10)
                                        GoTo WeiterWait1
                                    ' A NAK waits xwait and leaves the loop, which gives -5.
                                    Case Chr(&H15)
                                        DoWait(xwait)
                                        System.Windows.Forms.Application.DoEvents()
                                        Exit Do
                                    ' A SYN clears the channel and sends the poll again, up to 10
                                    ' times, so 11 polls in all. After that it ends as -5.
                                    Case Chr(&H16)
                                        If zahl < 10 Then
                                            zahl = zahl + 1
                                            DoWait(xwait)
                                            System.Windows.Forms.Application.DoEvents()
                                            Call Clear_Comm()
                                            GoTo Weiter1
                                        Else
                                            Exit Do
                                        End If
                                    Case Else
                                        Exit Do
                                End Select
                            Case 2
                                tmout = False 'ASCII-Data
                                Exit Do
                            Case Else
                                Exit Do
                        End Select
                    End If
WeiterWait1:
                    xTimer(xwait, 1)
                Else
                    System.Windows.Forms.Application.DoEvents()
                End If
                ' Reading continues until xTimer reports that the wait has expired.
                If xTimer(0, 2) Then Exit Do Else GoTo WeiterAscii1
            Loop
            ' On timeout, retinfo gets the hex text of whatever partial reply arrived.
            If tmout Then retinfo = HexAsciiStr(recstr) : retcode = -5 : GoTo ExitSub
            recvbuf(0) = leng
            For cnt = 1 To leng
                recvbuf(cnt) = Asc(Mid(recstr, cnt, 1))
            Next cnt
            ' The poll must be answered by exactly DLE followed by '0'.
            ok = (recvbuf(1) = &H10) : If ok Then ok = (recvbuf(2) = &H30)
            If Not (ok) Then retinfo = HexAsciiStr(recstr) : retcode = -8 : GoTo ExitSub

            If TheklaAESIndex > 0 Then
                msgStr = THK_Encode_1_15(msgStr)
            End If
            ' The framed subframe is sent only after the poll has been accepted.
            Comm_Output = msgStr
            System.Windows.Forms.Application.DoEvents()
            xTimer(xwait, 1)
            tmout = True : recstr = "" : ss = ""
            Do
WeiterAscii2:
                If TheklaAESIndex > 0 Then
                    cnt = Get_CommData(ss)
                Else
                    cnt = Get_CommData(recstr)
                End If
                If cnt < 0 Then
                    retinfo = recstr
                    retcode = cnt : GoTo ExitSub
                ElseIf cnt > 0 Then
                    ok = True
                    If TheklaAESIndex > 0 Then
                        If Not (DecodeAES(ss, ok, retcode, recstr, retinfo)) Then GoTo ExitSub
                    End If
                    If ok = True Then
                        leng = Len(recstr)
                        Select Case leng
                            Case 1
                                ' A lone DLE restarts the timer. Any other single byte leaves the
                                ' loop with tmout still set.
                                If (recstr = Chr(&H10)) Then
                                    GoTo Weiter2
                                Else
                                    Exit Do
                                End If
                            Case 2
                                tmout = False 'ASCII-Data
                                Exit Do
                            Case Else
                                Exit Do
                        End Select
                    End If
Weiter2:
                    xTimer(xwait, 1)
                Else
                    System.Windows.Forms.Application.DoEvents()
                End If
                If xTimer(0, 2) Then Exit Do Else GoTo WeiterAscii2
            Loop
            If tmout Then retinfo = HexAsciiStr(recstr) : retcode = -5 : GoTo ExitSub
            recvbuf(0) = leng
            For cnt = 1 To leng
                recvbuf(cnt) = Asc(Mid(recstr, cnt, 1))
            Next cnt
            ' The data must be answered by DLE followed by '1'. Then the loop moves on to the next
            ' subframe.
            ok = (recvbuf(1) = &H10) : If ok Then ok = (recvbuf(2) = &H31)
            If Not (ok) Then retinfo = HexAsciiStr(recstr) : retcode = -8 : GoTo ExitSub
        End While

        ' Reached only after the zero length byte, once every subframe has been acknowledged.
        rcvData = True
ExitSub:
        Return rcvData
    End Function
End Class
