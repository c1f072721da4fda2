' Assembles one command frame for a device from a one-character command code and leaves it in two
' shared buffers: sendbuf holds the plain frame and sendbufX the copy that goes out with its body
' encrypted. Every branch writes the same header: the frame length at byte 0, the constant
' BI_CMD_TESTMODE_STG_OFF at byte 1, the device type at 2, the serial number in bytes 3 to 6, the
' command character at 7, the payload length at 8 and a sequence number from byte 9. Each branch
' then writes its own payload from index TYP_ISDN_TA. After the Select, one common tail pads the
' unused payload with "-", appends a 16-bit CRC and a carriage return, and encrypts everything
' from byte 9 through the CRC. Payloads are read from fields that callers must fill first, such as
' Eprom_dBuf and Eprom_dLen, the key table xKeyBuf for device xdev, the holiday table xFTagBuf and
' the time-zone table xZzoneBuf.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class dalbevio

#Region "Build Fetch Commands 2"
    ''' <summary>
    ''' cmd picks the frame layout. block is a 1-based page number for the paged key lists and
    ''' selects the time-zone record for "L"; for several other commands it becomes a plain byte or
    ''' an offset multiplier. DeviceTyp and DeviceSNr fill header bytes 2 to 6, except for commands
    ''' that take those bytes from Eprom_dBuf or write 255 there.
    ''' </summary>
    Private Sub Build_PRO_Command(ByVal cmd As String, ByVal block As Integer, ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer)

        Dim teco As Byte                                    'internal byte variables
        Dim mbuf() As Byte
        Dim term As Int16
        Dim delta As Byte
        Dim mint As Integer                                 'internal integer variables
        Dim i As Integer
        Dim j As Integer
        Dim cnt As Integer
        Dim item1 As Integer
        Dim hh As Integer
        Dim mm As Integer
        Dim m As Integer
        Dim n1 As Integer

        Dim sHex As String 'internal string variables
        Dim s1 As String
        Dim s2 As String

        Dim tmplen As Integer
        Dim encBuf() As Byte


        ' Zeroing first means any payload byte a branch does not write stays 0. It also keeps
        ' bytes from the previous frame out of the padding, the CRC and the encryption input.
        Array.Clear(sendbuf, 0, sendbuf.Length)

        ' Because the file uses Option Compare Text, these string cases match without regard to
        ' letter case, so "b" selects the same branch as "B".
        Select Case cmd

            Case "4"    ' PROCodeWrite
                mint = Eprom_dLen
                ' Computed frame length: 9 header bytes plus MOD16 of the payload length plus 4.
                ' The tail uses sendbuf(0) as the index of the closing carriage return, so
                ' padding, CRC placement and encryption length all follow from it. CByte throws an
                ' OverflowException if the sum exceeds 255.
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                ' The command character is echoed at byte 7, so the device receives the same code
                ' that selected this branch.
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(mint)
                ' The sequence number starts at byte 9, which is the first byte the tail includes
                ' in the CRC and in the encrypted body.
                Insert_SequenceNr2(9, sendbuf)
                ' Copies Eprom_dLen bytes from Eprom_dBuf into the payload starting at
                ' TYP_ISDN_TA; the same call with other offsets and lengths recurs below.
                Insert_BufArray(TYP_ISDN_TA, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case "B"    ' PROCodeRead
                ' The payload is a three-byte EPROM address followed by Eprom_dLen data bytes,
                ' hence 3 + Eprom_dLen. The address is written at TYP_ISDN_TA and the data at
                ' TYP_BUTLER_READER.
                mint = 3 + Eprom_dLen
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(mint)
                Insert_SequenceNr2(9, sendbuf)
                Insert_EpromAdr3(TYP_ISDN_TA, sendbuf)
                Insert_BufArray(TYP_BUTLER_READER, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case "C"    ' PRODoorEventSet
                ' Branches that put BI_CMD_SET_DOORSTATE in byte 0 use that constant as the frame
                ' length instead of computing one. The tail pads, checksums and terminates the
                ' frame according to that fixed length.
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 4
                Insert_SequenceNr2(9, sendbuf)
                ' Four payload bytes: Eprom_dLen as a single byte at TYP_ISDN_TA, then the EPROM
                ' address written from index 12.
                sendbuf(TYP_ISDN_TA) = Eprom_dLen
                Insert_EpromAdr3(12, sendbuf)

            Case "D"    ' PRODateTimeSet
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 8
                Insert_SequenceNr2(9, sendbuf)
                ' DateString returns "MM-dd-yyyy" and TimeString "HH:mm:ss". The fixed Mid
                ' positions below therefore pick out day, month, the two century digits and the
                ' two year digits, then hours, minutes and seconds.
                s1 = DateString
                s2 = TimeString
                ' Payload order is day, month, century, year, weekday, hour, minute, second: the
                ' eight bytes declared in byte 8.
                sendbuf(TYP_ISDN_TA) = CByte(Val(VB.Mid(s1, 4, 2)))
                sendbuf(12) = CByte(Val(VB.Mid(s1, 1, 2)))
                sendbuf(13) = CByte(Val(VB.Mid(s1, 7, 2)))
                sendbuf(TYP_BUTLER_READER) = CByte(Val(VB.Mid(s1, 9, 2)))
                ' Weekday with Monday as first day returns 1 for Monday, so subtracting 1 sends
                ' Monday as 0 and Sunday as 6.
                sendbuf(15) = CByte(Weekday(Now, FirstDayOfWeek.Monday) - 1)
                sendbuf(16) = CByte(Val(VB.Mid(s2, 1, 2)))
                sendbuf(TYP_ZYLINDER) = CByte(Val(VB.Mid(s2, 4, 2)))
                sendbuf(TYP_SWITCHBOX) = CByte(Val(VB.Mid(s2, 7, 2)))


            Case "E"    ' PROArmSet
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
                Insert_SequenceNr2(9, sendbuf)

            Case "F"    ' SOLTEDOR_SetCodeID
                ' Key lists are sent in pages: block 1 covers keys 1 to maxItems, block 2 the next
                ' maxItems, and so on. For this command a page holds 5 full key records.
                item1 = 5
                Dim maxItems As Integer = item1
                ' cnt is the number of keys left for this page, capped at maxItems. With 12 keys
                ' and block 3, 12 - 10 = 2 records are sent. If block lies beyond the last key,
                ' cnt is negative and CByte(mint) throws an OverflowException.
                cnt = xDevKeyCntBuf(xdev) - (block - 1) * maxItems
                If cnt > maxItems Then
                    cnt = maxItems
                End If
                mint = cnt * TYP_READER_UNIT
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(mint)
                Insert_SequenceNr2(9, sendbuf)
                j = TYP_ISDN_TA

                ' Walks the 1-based key indices of this page and stops at the device's last key,
                ' so a short final page writes only cnt records.
                For i = (block - 1) * maxItems + 1 To ((block - 1) * maxItems + maxItems)
                    If i > xDevKeyCntBuf(xdev) Then Exit For

                    ' Each record written here is 19 bytes: type, a four-byte number, mode, two
                    ' five-byte validity values (guVon with True, guBis with False), then sByte1,
                    ' sByte4 and zzone. j advances by exactly those widths.
                    sendbuf(j) = xKeyBuf(xdev, i).tTyp
                    j += 1
                    Insert_DeviceSNr(xKeyBuf(xdev, i).tNum, j, sendbuf)
                    j += 4
                    sendbuf(j) = xKeyBuf(xdev, i).tMode : j += 1
                    PRO_Insert_Gueltig(xKeyBuf(xdev, i).guVon, True, j, sendbuf)
                    j += 5
                    PRO_Insert_Gueltig(xKeyBuf(xdev, i).guBis, False, j, sendbuf)
                    j += 5
                    sendbuf(j) = xKeyBuf(xdev, i).sByte1 : j += 1
                    sendbuf(j) = xKeyBuf(xdev, i).sByte4 : j += 1
                    sendbuf(j) = xKeyBuf(xdev, i).zzone : j += 1
                Next i

            Case "G"    ' SOLTEDOR_SetKeyDefinitions
                ' Same paging with 20 keys per page. Each key is 5 bytes, its type plus a
                ' four-byte number, so a full page declares 100 payload bytes.
                item1 = 20
                Dim maxItems As Integer = item1
                cnt = xDevKeyCntBuf(xdev) - (block - 1) * maxItems
                If cnt > maxItems Then cnt = maxItems
                mint = cnt * 5
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(mint)
                Insert_SequenceNr2(9, sendbuf)
                j = TYP_ISDN_TA
                For i = (block - 1) * maxItems + 1 To ((block - 1) * maxItems + maxItems)
                    If i > xDevKeyCntBuf(xdev) Then Exit For
                    sendbuf(j) = xKeyBuf(xdev, i).tTyp : j += 1
                    Insert_DeviceSNr(xKeyBuf(xdev, i).tNum, j, sendbuf)
                    j += 4
                Next i

            Case "H"    ' SetExtendedBTSParams
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                ' Header-only request. The payload length is 0, so the tail's padding starts right
                ' at TYP_ISDN_TA.
                sendbuf(8) = 0
                Insert_SequenceNr2(9, sendbuf)

            Case "I"    ' GetExtendedBTSParams
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
                Insert_SequenceNr2(9, sendbuf)

            Case "J"    ' ExtendedBTSDownload
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
                Insert_SequenceNr2(9, sendbuf)

            Case "K"    ' PROHolidaySet
                item1 = TYP_BSL_PRO_20
                ' The holiday count is clamped in the shared field xFTagCnt itself, so any code
                ' that reads it afterwards also sees the reduced count.
                If xFTagCnt > item1 Then xFTagCnt = item1
                ' Four bytes per holiday: day, month and year from xFTagBuf, plus a constant 1.
                mint = xFTagCnt * 4
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(mint)
                Insert_SequenceNr2(9, sendbuf)
                j = TYP_ISDN_TA

                For i = 1 To item1
                    If i > xFTagCnt Then Exit For
                    sendbuf(j) = xFTagBuf(i).xtag : j += 1
                    sendbuf(j) = xFTagBuf(i).monat : j += 1
                    sendbuf(j) = xFTagBuf(i).jahr : j += 1
                    sendbuf(j) = 1 : j += 1
                Next i

            Case "L"    ' PROTimeZoneSet
                ' Fixed payload of 100 bytes. It is made of the zone number, plus 7 days × 3
                ' intervals × 3 bytes (63), plus 4 ftag entries × 3 intervals × 3 bytes (36).
                mint = 100
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(mint)
                Insert_SequenceNr2(9, sendbuf)
                ' block is 1-based here too, so block 1 sends xZzoneBuf(0).
                sendbuf(TYP_ISDN_TA) = xZzoneBuf(block - 1).zznr

                j = 12
                For i = 1 To 7
                    For k As Byte = 1 To 3
                        hh = CInt(xZzoneBuf(block - 1).xtag(i).intv(k).vonZeitHH)
                        mm = CInt(xZzoneBuf(block - 1).xtag(i).intv(k).vonZeitMM)
                        m = CInt(xZzoneBuf(block - 1).xtag(i).intv(k).bisZeitHH)
                        n1 = CInt(xZzoneBuf(block - 1).xtag(i).intv(k).bisZeitMM)
                        ' An interval whose four times are all 0 counts as unused and is sent with
                        ' every field set to 255 instead.
                        If (hh <> 0 Or mm <> 0 Or m <> 0 Or n1 <> 0) Then
                        Else
                            hh = 255 : mm = 255 : m = 255 : n1 = 255
                        End If
                        ' Each interval packs four times into three bytes. Bits 4 and 5 of hh fill
                        ' the low bits of the first byte beside the masked minutes. The low nibble
                        ' of hh fills the high nibble of the second byte beside bits 1 to 4 of m.
                        ' Bit 0 of m becomes the top bit of the third byte above n1's seven bits.
                        ' Example with hh=8, m=17, n1=30: the second byte is 8*16 + 8 = 136 and
                        ' the third is 30 + 128 = 158.
                        sendbuf(j) = CByte((mm And TYP_ACM3_SOLTEDOR_ITT) * 4 + ((hh And &H30S) \ 16)) : j += 1
                        sendbuf(j) = CByte(((m And &H1E) \ 2) + (hh And &HFS) * 16) : j += 1
                        sendbuf(j) = CByte((n1 And &H7F) + (m And 1) * 128) : j += 1
                    Next
                Next


                ' The four ftag entries follow the seven days without resetting j, so they
                ' continue from index 75 with the same packing.
                For i = 1 To 4
                    For k As Byte = 1 To 3
                        hh = CInt(xZzoneBuf(block - 1).ftag(i).intv(k).vonZeitHH)
                        mm = CInt(xZzoneBuf(block - 1).ftag(i).intv(k).vonZeitMM)
                        m = CInt(xZzoneBuf(block - 1).ftag(i).intv(k).bisZeitHH)
                        n1 = CInt(xZzoneBuf(block - 1).ftag(i).intv(k).bisZeitMM)
                        If (hh <> 0 Or mm <> 0 Or m <> 0 Or n1 <> 0) Then
                        Else
                            hh = 255 : mm = 255 : m = 255 : n1 = 255
                        End If
                        sendbuf(j) = CByte((mm And TYP_ACM3_SOLTEDOR_ITT) * 4 + ((hh And &H30S) \ 16)) : j += 1
                        sendbuf(j) = CByte(((m And &H1E) \ 2) + (hh And &HFS) * 16) : j += 1
                        sendbuf(j) = CByte((n1 And &H7F) + (m And 1) * 128) : j += 1
                    Next
                Next

            Case "M"

                ' Same paging with 20 keys per page, 5 bytes each: a two-byte index number from
                ' tNum followed by sByte1, sByte4 and zzone.
                Dim limit As Integer = 20
                item1 = limit
                Dim maxItems As Integer = item1
                cnt = xDevKeyCntBuf(xdev) - (block - 1) * maxItems
                If cnt > maxItems Then
                    cnt = maxItems
                End If
                mint = cnt * 5

                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(mint)
                Insert_SequenceNr2(9, sendbuf)
                j = TYP_ISDN_TA

                For i = (block - 1) * maxItems + 1 To ((block - 1) * maxItems + maxItems)
                    If i > xDevKeyCntBuf(xdev) Then Exit For

                    ' Insert_IndexNr2 fills the two bytes at j and j + 1, which is why j then
                    ' advances by 2.
                    Insert_IndexNr2(xKeyBuf(xdev, i).tNum, j, sendbuf, False)
                    j += 2
                    sendbuf(j) = xKeyBuf(xdev, i).sByte1 : j += 1
                    sendbuf(j) = xKeyBuf(xdev, i).sByte4 : j += 1
                    sendbuf(j) = xKeyBuf(xdev, i).zzone : j += 1
                Next i

            Case "N"    ' PROUnitChange
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                ' Unlike most branches, the device type and serial number come from the first five
                ' bytes of Eprom_dBuf, copied into bytes 2 to 6, not from the parameters.
                Insert_BufArray(2, 5, Eprom_dBuf, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 5
                Insert_SequenceNr2(9, sendbuf)
                ' Five-byte payload: the value 8, followed by AnlagenSNr written from index 12.
                sendbuf(TYP_ISDN_TA) = 8
                Insert_DeviceSNr(AnlagenSNr, 12, sendbuf)

            Case "O"    ' PROComponentsWrite
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 4
                Insert_SequenceNr2(9, sendbuf)
                Insert_BufArray(TYP_ISDN_TA, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case "P"    ' PRODateWrite
                ' The payload is the raw Eprom_dLen bytes, and byte 8 is set from Eprom_dLen
                ' directly, which equals mint.
                mint = Eprom_dLen
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(Eprom_dLen)
                Insert_SequenceNr2(9, sendbuf)
                Insert_BufArray(TYP_ISDN_TA, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case "Q"    ' PRODelAllUser
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
                Insert_SequenceNr2(9, sendbuf)

            Case "R"    ' PROUnitChange
                ' Builds the same frame as "N" apart from the command character in byte 7.
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                Insert_BufArray(2, 5, Eprom_dBuf, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 5
                Insert_SequenceNr2(9, sendbuf)
                sendbuf(TYP_ISDN_TA) = 8
                Insert_DeviceSNr(AnlagenSNr, 12, sendbuf)

            Case "S"    ' PROPointerRead
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 3
                Insert_SequenceNr2(9, sendbuf)
                ' Read request with a three-byte payload: a count of 28, then the 16-bit start
                ' offset block*28, low byte first. For block 10, the offset 280 is sent as 24 and
                ' 1.
                hh = block * 28
                sendbuf(TYP_ISDN_TA) = 28    ' as byte
                sendbuf(12) = hh Mod 256
                sendbuf(13) = hh \ 256

            Case "T"    ' PRODelUser
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 3
                Insert_SequenceNr2(9, sendbuf)
                ' Same layout with a step and count of 5. Block 60 gives offset 300, which is sent
                ' as 44 and 1.
                hh = block * 5
                sendbuf(TYP_ISDN_TA) = 5
                sendbuf(12) = hh Mod 256
                sendbuf(13) = hh \ 256

            Case "U"    ' PROKeyNrRead
                ' Pages of 20 keys, 5 bytes each (type plus a four-byte number), the same payload
                ' as "G". "V" below builds an identical payload.
                item1 = 20
                Dim maxItems As Integer = item1
                cnt = xDevKeyCntBuf(xdev) - (block - 1) * maxItems
                If cnt > maxItems Then
                    cnt = maxItems
                End If
                mint = cnt * 5
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(mint)
                Insert_SequenceNr2(9, sendbuf)
                j = TYP_ISDN_TA
                For i = (block - 1) * maxItems + 1 To ((block - 1) * maxItems + maxItems)
                    If i > xDevKeyCntBuf(xdev) Then Exit For
                    sendbuf(j) = xKeyBuf(xdev, i).tTyp : j += 1
                    Insert_DeviceSNr(xKeyBuf(xdev, i).tNum, j, sendbuf)
                    j += 4
                Next i

            Case "V"    ' PROKeyNrWrite
                item1 = 20
                Dim maxItems As Integer = item1
                cnt = xDevKeyCntBuf(xdev) - (block - 1) * maxItems
                If cnt > maxItems Then
                    cnt = maxItems
                End If

                mint = cnt * 5
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(mint)
                Insert_SequenceNr2(9, sendbuf)
                j = TYP_ISDN_TA
                For i = (block - 1) * maxItems + 1 To ((block - 1) * maxItems + maxItems)
                    If i > xDevKeyCntBuf(xdev) Then Exit For
                    sendbuf(j) = xKeyBuf(xdev, i).tTyp : j += 1
                    Insert_DeviceSNr(xKeyBuf(xdev, i).tNum, j, sendbuf)
                    j += 4
                Next i


            Case "W"    ' ProtectorReset
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
                Insert_SequenceNr2(9, sendbuf)

            Case "X"    ' ProtectorFreeze
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
                Insert_SequenceNr2(9, sendbuf)

            Case "Y"    ' PROOldSNrRead
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 3
                Insert_SequenceNr2(9, sendbuf)
                ' Same three-byte layout as "S", with a step and count of 20.
                hh = block * 20
                sendbuf(TYP_ISDN_TA) = 20
                sendbuf(12) = hh Mod 256
                sendbuf(13) = hh \ 256

            Case "Z"    ' Pro2Ind
                ' Pages of TYP_STG_ACM1 keys, each sent only as its two-byte index number from
                ' tNum, hence cnt * 2.
                item1 = TYP_STG_ACM1
                Dim maxItems As Integer = item1
                cnt = xDevKeyCntBuf(xdev) - (block - 1) * maxItems
                If cnt > maxItems Then
                    cnt = maxItems
                End If
                mint = cnt * 2
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(mint)
                Insert_SequenceNr2(9, sendbuf)
                j = TYP_ISDN_TA
                For i = (block - 1) * maxItems + 1 To ((block - 1) * maxItems + maxItems)

                    If i > xDevKeyCntBuf(xdev) Then Exit For
                    Insert_IndexNr2(xKeyBuf(xdev, i).tNum, j, sendbuf, False)
                    j += 2
                Next i


            Case Chr(193)    ' PROCodeWrite
                ' Built like the other raw-buffer writes: Eprom_dLen bytes from Eprom_dBuf, with
                ' byte 8 set from Eprom_dLen.
                mint = Eprom_dLen
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(Eprom_dLen)
                Insert_SequenceNr2(9, sendbuf)
                Insert_BufArray(TYP_ISDN_TA, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case Chr(194)    ' PROInspectorWrite
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
                Insert_SequenceNr2(9, sendbuf)

            Case Chr(195)    ' PROInspectorStatusRead
                ' One byte holding the low 8 bits of block, followed by Eprom_dLen bytes from
                ' index 12, hence 1 + Eprom_dLen.
                mint = 1 + Eprom_dLen
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(mint)
                Insert_SequenceNr2(9, sendbuf)
                sendbuf(TYP_ISDN_TA) = CByte(block And 255)
                Insert_BufArray(12, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case Chr(196)    ' PROInspectorStatusWrite
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 2
                Insert_SequenceNr2(9, sendbuf)
                ' Two-byte payload: the low byte of block, then Eprom_dLen itself as a value
                ' rather than as a copy length.
                sendbuf(TYP_ISDN_TA) = CByte(block And 255)
                sendbuf(12) = Eprom_dLen

            Case Chr(197)    ' PROInstTimeFetch
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
                Insert_SequenceNr2(9, sendbuf)

            Case Chr(198)    ' PROInstTimeStoring
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
                Insert_SequenceNr2(9, sendbuf)

            Case Chr(199)    ' PROMachineNrWrite
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
                Insert_SequenceNr2(9, sendbuf)

            Case Chr(200)    ' PROMachineNrRead
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 1
                Insert_SequenceNr2(9, sendbuf)
                ' One payload byte: the first byte of Eprom_dBuf.
                Insert_BufArray(TYP_ISDN_TA, 1, Eprom_dBuf, sendbuf)

            Case Chr(201)    ' PROMultikeyBlock
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
                Insert_SequenceNr2(9, sendbuf)

            Case Chr(202)    ' IDGProductionData
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                ' This command carries no device type or serial number; bytes 2 to 6 are all 255.
                sendbuf(2) = 255 : sendbuf(3) = 255 : sendbuf(4) = 255
                sendbuf(5) = 255 : sendbuf(6) = 255
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 5
                Insert_SequenceNr2(9, sendbuf)
                sendbuf(TYP_ISDN_TA) = BI_CMD_WRITE_IDG_PRODDATA
                sendbuf(12) = BI_CMD_INITIALIZE_IDG
                sendbuf(13) = 110
                sendbuf(TYP_BUTLER_READER) = Asc("g")
                sendbuf(15) = TYP_ACM3_SOLTEDOR_ITT


            Case Chr(203)    ' PROMultikeyDataWrite
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 1
                Insert_SequenceNr2(9, sendbuf)
                ' Single payload byte: block reduced with Mod 256.
                sendbuf(TYP_ISDN_TA) = CByte(block Mod 256)

            Case Chr(204)    ' PROMultikeyDataRead
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                ' The frame length stays at the fixed BI_CMD_SET_DOORSTATE value, while byte 8 and
                ' the copied data follow Eprom_dLen.
                sendbuf(8) = CByte(Eprom_dLen)
                Insert_SequenceNr2(9, sendbuf)
                Insert_BufArray(TYP_ISDN_TA, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case Chr(205)    ' PROBitGroupRead
                ' The bit-group read and write branches build identical frames; only the command
                ' character in byte 7 differs.
                mint = Eprom_dLen
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(Eprom_dLen)
                Insert_SequenceNr2(9, sendbuf)
                Insert_BufArray(TYP_ISDN_TA, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case Chr(206)    ' PROBitGroupWrite
                mint = Eprom_dLen
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(Eprom_dLen)
                Insert_SequenceNr2(9, sendbuf)
                Insert_BufArray(TYP_ISDN_TA, Eprom_dLen, Eprom_dBuf, sendbuf)

            ' The case label is built with Chr from the constant TYP_THEKLA_F, so it matches
            ' whatever character that constant's code produces.
            Case Chr(TYP_THEKLA_F)    ' PROEpromSimulationSet
                mint = Eprom_dLen
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(Eprom_dLen)
                Insert_SequenceNr2(9, sendbuf)
                Insert_BufArray(TYP_ISDN_TA, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case Chr(208)       'private holidays
                ' Up to 30 holidays, clamped in the shared xFTagCnt as in "K". Each holiday takes
                ' only three bytes (day, month, year), without the trailing 1.
                item1 = 30
                Dim limit As Integer = item1
                If xFTagCnt > limit Then
                    xFTagCnt = limit
                End If
                mint = xFTagCnt * 3
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(mint)
                Insert_SequenceNr2(9, sendbuf)
                j = TYP_ISDN_TA

                For i = 1 To limit
                    If i > xFTagCnt Then Exit For
                    sendbuf(j) = xFTagBuf(i).xtag : j += 1
                    sendbuf(j) = xFTagBuf(i).monat : j += 1
                    sendbuf(j) = xFTagBuf(i).jahr : j += 1
                Next i

            Case Chr(209)    ' PROActivationSet
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                ' Fixed 12-byte payload copied from the start of Eprom_dBuf.
                sendbuf(8) = 12
                Insert_SequenceNr2(9, sendbuf)
                Insert_BufArray(TYP_ISDN_TA, 12, Eprom_dBuf, sendbuf)

            Case Chr(210)
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
                Insert_SequenceNr2(9, sendbuf)
            Case Chr(211)
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 1
                Insert_SequenceNr2(9, sendbuf)
                ' One payload byte holding the low 8 bits of block.
                sendbuf(TYP_ISDN_TA) = CByte(block And 255)
            Case Chr(212)
                ' IPC-32
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
                Insert_SequenceNr2(9, sendbuf)

            Case Chr(213)
                ' IPC-32
                mint = Eprom_dLen
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(mint)
                Insert_SequenceNr2(9, sendbuf)
                Insert_BufArray(TYP_ISDN_TA, Eprom_dLen, Eprom_dBuf, sendbuf)


            Case Chr(214)
                sendbuf(0) = BI_CMD_SET_DOORSTATE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0
                Insert_SequenceNr2(9, sendbuf)

            Case Chr(215)
                ' IPC-32
                mint = Eprom_dLen
                sendbuf(0) = CByte(8 + 1 + MOD16(mint + 4))
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = CByte(DeviceTyp)
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = CByte(Eprom_dLen)
                Insert_SequenceNr2(9, sendbuf)
                Insert_BufArray(TYP_ISDN_TA, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case Else
                ' Codes with no matching branch go to RaiseError with number 100 and the offending
                ' command in the message.
                RaiseError(100, "DALBEVIO.Build_PRO_Command() - Command: '" & cmd & "' not found")
        End Select

        ' Fills every byte between the end of the declared payload (TYP_ISDN_TA + byte 8) and the
        ' two CRC bytes with "-". When the payload already reaches the CRC position, the loop runs
        ' zero times.
        For j = TYP_ISDN_TA + sendbuf(8) To sendbuf(0) - 3
            sendbuf(j) = Asc("-")
        Next

        ' With L = sendbuf(0), mbuf gets L - 9 elements: the L - 11 bytes from index 9 to L - 3,
        ' plus the two CRC bytes. Example: for L = 41 there are 30 data bytes and 2 CRC bytes, 32
        ' in all.
        cnt = sendbuf(0) - 10
        ReDim mbuf(cnt)
        i = 0 : term = 0
        ' Chains M16C_crc16 over bytes 9 to L - 3, starting from 0, while copying the same bytes
        ' into mbuf. Header bytes 0 to 8 are neither checksummed nor encrypted.
        For j = 9 To sendbuf(0) - 2 - 1
            term = M16C_crc16(sendbuf(j), term) : mbuf(i) = sendbuf(j) : i += 1
        Next j
        ' The first two hex digits of the checksum become teco and the last two become delta. If
        ' sHex is "1A2B", teco holds the value of "1A" and delta that of "2B".
        sHex = hex0(CInt(term), 4)
        teco = valHexStrB(VB.Mid(sHex, 1, 2))
        delta = valHexStrB(VB.Mid(sHex, 3, 2))
        mbuf(i) = delta : i += 1 : mbuf(i) = teco

        ' The CRC is stored with delta first, at L - 2, and teco at L - 1. This is the same order
        ' in which it was appended to mbuf.
        sendbuf(sendbuf(0) - 2) = delta                     ' 16-bit crc value
        sendbuf(sendbuf(0) - 1) = teco


        sendbuf(sendbuf(0)) = 13                            ' terminating carriage return is not crypted

        Select Case cmd

            ' These command codes encrypt the whole body with AES.ProKey(False) and a fixed 10 as
            ' the last argument. Every other command uses ProtectorAESKey below.
            Case "N", "O", "R", Chr(202), Chr(218)

                AES.Encrypt4(mbuf, AES.ProKey(False), 10)

            Case Else

                ' The last Encrypt4 argument is 2, or 10 when IsTCP is set.
                tmplen = 2 : If (IsTCP) Then tmplen = 10

                ' i now indexes the last CRC byte, so the body is i + 1 bytes long. Bodies of at
                ' most 16 bytes are encrypted in a single call.
                If i < 16 Then
                    AES.Encrypt4(mbuf, ProtectorAESKey, tmplen)
                Else
                    Dim blocks As Integer
                    ' Longer bodies are encrypted 16 bytes at a time. Each chunk is copied into
                    ' encBuf, encrypted, and written back to the same position in mbuf. With a
                    ' 32-byte body (i = 31), the chunks start at 0 and 16.
                    For blocks = 0 To i Step 16
                        ReDim encBuf(15)
                        For j = 0 To 15
                            encBuf(j) = mbuf(blocks + j)
                        Next j
                        AES.Encrypt4(encBuf, ProtectorAESKey, tmplen)
                        For j = 0 To 15
                            mbuf(blocks + j) = encBuf(j)
                        Next j
                    Next blocks
                End If

        End Select

        ' sendbufX receives the frame to transmit: plain header bytes 0 to 8, the encrypted body
        ' from index 9, and the carriage return. sendbuf keeps the unencrypted copy.
        Array.Clear(sendbufX, 0, sendbufX.Length)
        For j = 0 To 8
            sendbufX(j) = sendbuf(j)
        Next j
        i = 0
        For j = 9 To sendbuf(0) - 1
            sendbufX(j) = mbuf(i) : i += 1
        Next j
        ' sendbufX(0) was just copied from sendbuf(0), so this places the unencrypted carriage
        ' return at the same index L.
        sendbufX(sendbufX(0)) = sendbuf(sendbuf(0))

    End Sub
#End Region

End Class
