' Builds one outgoing frame in the shared buffer sendbuf for a command chosen by a single command
' character, then adds a checksum and a carriage return and passes the frame to Crypto, which
' fills sendbufX. In the common layout, byte 0 holds the index of the frame's last byte, byte 1 a
' fixed constant, byte 2 the addressed type, bytes 3-6 its 4-byte serial, byte 7 the command code,
' byte 8 the payload length, and the payload starts at byte 9. Payloads come from class state
' (Eprom_dBuf/Eprom_dLen, xKeyBuf/xDevKeyCntBuf, xFTagBuf/xFTagCnt, xZzoneBuf, xDescBuf), so the
' caller must fill that state before calling. Handheld frames and IR-dongle frames each insert an
' extra 5-byte address block, and Crypto_Handheld decides whose identity Crypto uses. Option
' Compare Text makes the Select Case on cmd compare as text, so letter codes match in either case.
Option Compare Text

Partial Public Class dalbevio
    ' *********************************************************************************************************************************
    Private Sub Build_Command(ByVal cmd As String, ByVal block As Integer, ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByVal IsHandheld As Boolean, ByVal UseIRDongle As Boolean)
        ' The command character selects the frame layout. Depending on the command, block is a
        ' page number, a table index, an offset factor or a raw parameter byte. IsHandheld and
        ' UseIRDongle pick the wrapped variants. The method returns nothing; its results are
        ' sendbuf, sendbufX and the shared Crypto_Handheld flag, which later code may read.
        Dim z As Integer
        Dim pos As Integer
        ' itt and itt2 are Bytes that hold the start hour and minute of a time interval while it
        ' is packed. k and l hold the end hour and minute in that step, and serve as loop index
        ' and record count elsewhere.
        Dim itt, itt2 As Byte
        Dim i, j, s, k, l As Integer
        ' idxCnt and dLen2 hold the number of entries per block and the payload length in the key,
        ' holiday and time-zone branches. Cmd_DataLen is used instead in the Chr(193) and later
        ' ACM3 branches.
        Dim idxCnt, Cmd_DataLen, dLen2 As Integer
        ' Passed to Insert_IndexNr2. It is only set in the Chr(197) and TYP_THEKLA_F ACM3
        ' branches, where it is true only when DeviceTyp equals TYP_PTG_ACM3C.
        Dim Cmd_CalcCRC As Boolean
        Dim tstr, tstr1 As String
        ' The offset from which Crypto starts. It is chosen after the Select and depends on
        ' whether the dongle address block was inserted.
        Dim LuCryptStart As Integer

        Select Case cmd
            Case ">"        ' Standard Uhrzeit/Datum
                ' Raw pass-through: byte 0 takes Eprom_dLen and Eprom_dBuf fills the frame from
                ' byte 1. No header, checksum or terminator is added here, so the buffer must
                ' already be a complete frame.
                sendbuf(0) = Eprom_dLen
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                ' sendbufX is zeroed first so no bytes from an earlier frame remain past this one.
                ' The loop then copies indices 0 through sendbuf(0), which is sendbuf(0) + 1
                ' bytes.
                System.Array.Clear(sendbufX, 0, sendbufX.Length)
                For i = 0 To sendbuf(0)
                    sendbufX(i) = sendbuf(i)
                Next
                ' Returning here skips the dongle wrapping, the checksum and the Crypto call
                ' below, so sendbufX holds exactly the bytes copied above.
                Exit Sub

            Case "0"        ' Zuordnungsliste XID -> ID-Geber
                ' Generic data frame. A length index of 10 + Eprom_dLen places the payload at 9
                ' through 8 + Eprom_dLen, the checksum one byte later and the terminator at the
                ' index itself. With Eprom_dLen = 4 the payload is 9-12, the checksum 13 and the
                ' CR 14.
                sendbuf(0) = 10 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                ' Insert_DeviceSNr fills four bytes from the given index, here 3-6. The key loops
                ' below rely on this width, because they advance pos by 4 after the same call.
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                ' The command code travels at byte 7, so the Chr(193) and higher commands also
                ' reach the device as one byte.
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case "1"        ' Eventbuffer
                ' Cases "1" through "4" build the same frame as "0"; only the code in byte 7
                ' differs.
                sendbuf(0) = 10 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case "2"        ' Zylinderliste 1
                sendbuf(0) = 10 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case "3"        ' Zylinderliste 2
                sendbuf(0) = 10 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case "4"        ' Zylindereinstellung
                sendbuf(0) = 10 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case "7"        ' Status
                ' Status request with a two-byte payload: block as a little-endian 16-bit value.
                ' Block 300 gives 44 and 1. Length index 12 puts the checksum at 11 and the CR at
                ' 12.
                sendbuf(0) = 12
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 2
                sendbuf(9) = block Mod 256
                sendbuf(10) = block \ 256

            Case "B"        ' Eprom Schreiben
                ' OEM and ACM devices take a 3-byte EPROM address, written by Insert_EpromAdr3 at
                ' 10-12 with data from 13. Other devices take a 2-byte address at 10-11 with data
                ' from 12. The payload length is count byte + address width + data, so 4 +
                ' Eprom_dLen or 3 + Eprom_dLen.
                If IsOemDevice OrElse IsAcmDevice Then
                    sendbuf(0) = TYP_BUTLER_READER + Eprom_dLen
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 4 + Eprom_dLen
                    sendbuf(9) = Eprom_dLen
                    Insert_EpromAdr3(10, sendbuf)
                    Insert_BufArray(13, Eprom_dLen, Eprom_dBuf, sendbuf)
                Else
                    ' Non-OEM write: header up to byte 8, count at 9, address at 10-11, data from
                    ' 12 to 11 + Eprom_dLen, then the checksum and the CR at 13 + Eprom_dLen.
                    sendbuf(0) = 13 + Eprom_dLen
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 3 + Eprom_dLen
                    sendbuf(9) = Eprom_dLen
                    Insert_EpromAdr2(10, sendbuf)
                    Insert_BufArray(12, Eprom_dLen, Eprom_dBuf, sendbuf)
                End If

            Case "C"        ' Eprom Lesen
                ' Read request with the same address layouts as "B" but no data bytes. Here
                ' Eprom_dLen is the number of bytes requested, sent in byte 9.
                If IsOemDevice OrElse IsAcmDevice Then
                    sendbuf(0) = TYP_BUTLER_READER
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 4
                    sendbuf(9) = Eprom_dLen
                    Insert_EpromAdr3(10, sendbuf)
                Else
                    sendbuf(0) = 13
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 3
                    sendbuf(9) = Eprom_dLen
                    Insert_EpromAdr2(10, sendbuf)
                End If

            Case "H"        ' Testmode ON
                ' Handheld form: bytes 2-6 address the handheld (HandheldTyp/HandheldSNr), and the
                ' real target's type and serial become the first five payload bytes at 9-13. That
                ' gives payload 5 and length index 15. Setting Crypto_Handheld makes the final
                ' Crypto call use the handheld's identity.
                If IsHandheld Then
                    Crypto_Handheld = True
                    sendbuf(0) = 15
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = HandheldTyp
                    Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 5
                    sendbuf(9) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                Else
                    ' Direct form with an empty payload, so the checksum lands at 9 and the CR at
                    ' 10.
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                End If

            Case "E", "Q", "R", "U", "V", "W"      ' Stillegung der Anlage
                ' These six commands share the empty-payload frame and differ only in byte 7.
                sendbuf(0) = 10
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0

            Case "I", "J"
                ' Four layouts. OEM/ACM frames carry block as two little-endian bytes; other
                ' devices carry it as one byte. The handheld forms prepend the 5-byte target
                ' block, which moves block to byte 14 (and 15). OEM handheld: payload 7, length
                ' index set from TYP_ZYLINDER.
                If IsOemDevice OrElse IsAcmDevice Then
                    If IsHandheld Then
                        Crypto_Handheld = True
                        sendbuf(0) = TYP_ZYLINDER
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = HandheldTyp
                        Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 7
                        sendbuf(9) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                        sendbuf(14) = block Mod 256
                        sendbuf(15) = block \ 256
                    Else
                        sendbuf(0) = 12
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 2
                        sendbuf(9) = block Mod 256
                        sendbuf(10) = block \ 256
                    End If
                Else
                    If IsHandheld Then
                        Crypto_Handheld = True
                        ' Non-OEM handheld: 5 target bytes + 1 block byte = payload 6. Data
                        ' occupies 9-14, the checksum 15 and the CR 16.
                        sendbuf(0) = 16
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = HandheldTyp
                        Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 6
                        sendbuf(9) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                        ' Only one byte is written here, so this form carries just a single-byte
                        ' block value.
                        sendbuf(14) = block
                    Else
                        sendbuf(0) = TYP_ISDN_TA
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 1
                        sendbuf(9) = block
                    End If
                End If

            Case "D"          ' Datum/Zeit einstellen
                ' Date/time payload, eight bytes from 9: day, month, first two year digits, last
                ' two year digits, weekday, hour, minute, second. DateString has the form
                ' MM-dd-yyyy, so characters 4-5 are the day, 1-2 the month, 7-8 the century and
                ' 9-10 the year within it.
                If IsOemDevice OrElse IsAcmDevice Then
                    sendbuf(0) = TYP_SWITCHBOX
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 8
                    tstr = DateString
                    tstr1 = TimeString
                    sendbuf(9) = Val(Mid$(tstr, 4, 2))
                    sendbuf(10) = Val(Mid$(tstr, 1, 2))
                    sendbuf(11) = Val(Mid$(tstr, 7, 2))
                    sendbuf(12) = Val(Mid$(tstr, 9, 2))
                    ' Weekday with Monday as the first day returns 1 for Monday through 7 for
                    ' Sunday. Subtracting 1 sends Monday as 0 and Sunday as 6.
                    sendbuf(13) = Weekday(Now, FirstDayOfWeek.Monday) - 1
                    ' TimeString has the 24-hour form HH:mm:ss, so characters 1-2, 4-5 and 7-8
                    ' give the hour, minute and second.
                    sendbuf(14) = Val(Mid$(tstr1, 1, 2))
                    sendbuf(15) = Val(Mid$(tstr1, 4, 2))
                    sendbuf(16) = Val(Mid$(tstr1, 7, 2))
                Else
                    sendbuf(0) = BI_CMD_SET_DOORSTATE_AC
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    ' Non-OEM payload of 16 bytes: the same eight date/time bytes, then two
                    ' holiday entries from xFTagBuf at four bytes each (day, month, century,
                    ' year).
                    sendbuf(8) = 16
                    tstr = DateString
                    tstr1 = TimeString
                    sendbuf(9) = Val(Mid$(tstr, 4, 2))
                    sendbuf(10) = Val(Mid$(tstr, 1, 2))
                    sendbuf(11) = Val(Mid$(tstr, 7, 2))
                    sendbuf(12) = Val(Mid$(tstr, 9, 2))
                    sendbuf(13) = Weekday(Now, FirstDayOfWeek.Monday) - 1
                    sendbuf(14) = Val(Mid$(tstr1, 1, 2))
                    sendbuf(15) = Val(Mid$(tstr1, 4, 2))
                    sendbuf(16) = Val(Mid$(tstr1, 7, 2))
                    pos = TYP_ZYLINDER
                    ' Entries 1 and 2 of xFTagBuf are always sent here; xFTagCnt is not consulted
                    ' in this branch.
                    For k = 1 To 2
                        sendbuf(pos) = xFTagBuf(k).xtag
                        pos += 1
                        sendbuf(pos) = xFTagBuf(k).monat
                        pos += 1
                        sendbuf(pos) = xFTagBuf(k).jhdrt
                        pos += 1
                        sendbuf(pos) = xFTagBuf(k).jahr
                        pos += 1
                    Next
                End If

            Case "F", "G"        ' Einlesen der Schluesselliste
                If IsOemDevice OrElse IsAcmDevice Then
                    ' OEM key list "F". Block counts from 1, and each block carries up to five
                    ' 21-byte records: type 1, number 4, mode 1, valid-from 5, valid-to 5, time
                    ' zone 1 and four status bytes.
                    If cmd = "F" Then        ' Schluesselliste OEM
                        idxCnt = 5
                        ' l is the number of records left for this block. xdev is class state that
                        ' selects the row in xDevKeyCntBuf and xKeyBuf. Example: with 12 keys and
                        ' block 3, l = 12 - 10 = 2 and dLen2 = 42.
                        l = xDevKeyCntBuf(xdev) - ((block - 1) * idxCnt)
                        If l > idxCnt Then l = idxCnt
                        dLen2 = l * 21
                        ' The handheld form adds 5 to the payload length for the target type and
                        ' serial written at 9-13. The records then start at the pos set at the end
                        ' of this branch.
                        If IsHandheld Then
                            Crypto_Handheld = True
                            dLen2 += 5
                            sendbuf(0) = 10 + dLen2
                            sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                            sendbuf(2) = HandheldTyp
                            Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                            sendbuf(7) = Asc(cmd)
                            sendbuf(8) = dLen2
                            sendbuf(9) = DeviceTyp
                            Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                            pos = TYP_BUTLER_READER
                        Else
                            sendbuf(0) = 10 + dLen2
                            sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                            sendbuf(2) = DeviceTyp
                            Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                            sendbuf(7) = Asc(cmd)
                            sendbuf(8) = dLen2
                            pos = 9
                        End If
                        ' Walks the absolute key indices of this block. With 12 keys and block 3
                        ' it starts at k = 11, and the Exit For stops it after k = 12, in line
                        ' with l above.
                        For k = ((block - 1) * idxCnt) + 1 To ((block - 1) * idxCnt) + idxCnt
                            If k > xDevKeyCntBuf(xdev) Then Exit For
                            sendbuf(pos) = xKeyBuf(xdev, k).tTyp
                            pos += 1
                            Insert_DeviceSNr(xKeyBuf(xdev, k).tNum, pos, sendbuf)
                            pos += 4
                            sendbuf(pos) = xKeyBuf(xdev, k).tMode
                            pos += 1
                            ' ACM3 devices get validity dates through PRO_Insert_Gueltig, whose
                            ' Boolean is True for the start date and False for the end date. Other
                            ' devices use Insert_Gueltig. Both calls are followed by pos += 5, so
                            ' the record layout assumes each writes five bytes.
                            If IsAcm3Device Then
                                PRO_Insert_Gueltig(xKeyBuf(xdev, k).guVon, True, pos, sendbuf)
                            Else
                                Insert_Gueltig(xKeyBuf(xdev, k).guVon, pos, sendbuf)
                            End If
                            pos += 5
                            If IsAcm3Device Then
                                PRO_Insert_Gueltig(xKeyBuf(xdev, k).guBis, False, pos, sendbuf)
                            Else
                                Insert_Gueltig(xKeyBuf(xdev, k).guBis, pos, sendbuf)
                            End If
                            pos += 5
                            sendbuf(pos) = xKeyBuf(xdev, k).zzone
                            pos += 1
                            sendbuf(pos) = xKeyBuf(xdev, k).sByte1
                            pos += 1
                            sendbuf(pos) = xKeyBuf(xdev, k).sByte2
                            pos += 1
                            sendbuf(pos) = xKeyBuf(xdev, k).sByte3
                            pos += 1
                            sendbuf(pos) = xKeyBuf(xdev, k).sByte4
                            pos += 1
                        Next
                    Else                     ' Indexliste aufbauen
                        ' Index list "G": up to 20 entries of 5 bytes (type plus 4-byte number)
                        ' per block. With 45 keys, block 3 gives l = 45 - 40 = 5 and dLen2 = 25.
                        idxCnt = 20
                        l = xDevKeyCntBuf(xdev) - ((block - 1) * idxCnt)
                        If l > idxCnt Then l = idxCnt
                        dLen2 = l * 5
                        If IsHandheld Then
                            Crypto_Handheld = True
                            dLen2 += 5
                            sendbuf(0) = 10 + dLen2
                            sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                            sendbuf(2) = HandheldTyp
                            Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                            sendbuf(7) = Asc(cmd)
                            sendbuf(8) = dLen2
                            sendbuf(9) = DeviceTyp
                            Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                            pos = TYP_BUTLER_READER
                        Else
                            sendbuf(0) = 10 + dLen2
                            sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                            sendbuf(2) = DeviceTyp
                            Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                            sendbuf(7) = Asc(cmd)
                            sendbuf(8) = dLen2
                            pos = 9
                        End If
                        For k = ((block - 1) * idxCnt) + 1 To ((block - 1) * idxCnt) + idxCnt
                            If k > xDevKeyCntBuf(xdev) Then Exit For
                            sendbuf(pos) = xKeyBuf(xdev, k).tTyp
                            pos += 1
                            Insert_DeviceSNr(xKeyBuf(xdev, k).tNum, pos, sendbuf)
                            pos += 4
                        Next
                    End If
                Else                ' BSL
                    ' Non-OEM key list: up to 10 entries per block, 6 bytes each (type, 4-byte
                    ' number, time zone). With 23 keys, block 3 gives l = 3 and dLen2 = 18.
                    idxCnt = 10
                    l = xDevKeyCntBuf(xdev) - ((block - 1) * idxCnt)
                    If l > idxCnt Then l = idxCnt
                    dLen2 = l * 6
                    If IsHandheld Then
                        Crypto_Handheld = True
                        dLen2 += 5
                        sendbuf(0) = 10 + dLen2
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = HandheldTyp
                        Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = dLen2
                        sendbuf(9) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                        pos = TYP_BUTLER_READER
                    Else
                        sendbuf(0) = 10 + dLen2
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = dLen2
                        pos = 9
                    End If
                    For k = ((block - 1) * idxCnt) + 1 To ((block - 1) * idxCnt) + idxCnt
                        If k > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(pos) = xKeyBuf(xdev, k).tTyp
                        pos += 1
                        Insert_DeviceSNr(xKeyBuf(xdev, k).tNum, pos, sendbuf)
                        pos += 4
                        sendbuf(pos) = xKeyBuf(xdev, k).zzone
                        pos += 1
                    Next
                End If
            Case "K"        ' Einlesen der Feiertagsliste

                ' The holiday limit depends on the device family: TYP_BSL_PRO_20 entries for
                ' OEM/ACM, 16 for other devices.
                If IsOemDevice OrElse IsAcmDevice Then
                    z = TYP_BSL_PRO_20
                Else
                    z = 16
                End If
                ' The clamp writes back to the shared xFTagCnt, so the reduced count remains after
                ' this call.
                If xFTagCnt > z Then xFTagCnt = z
                ' Every entry is four bytes in both forms, so count * 4 holds. Non-ACM3 sends day,
                ' month, century and year. ACM3 drops the century and appends a fixed 1 instead.
                dLen2 = xFTagCnt * 4
                sendbuf(0) = 10 + dLen2
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = dLen2
                pos = 9
                ' The loop runs to the limit z, but Exit For ends it at xFTagCnt; xFTagBuf is
                ' indexed from 1.
                For k = 1 To z
                    If k > xFTagCnt Then Exit For
                    sendbuf(pos) = xFTagBuf(k).xtag
                    pos += 1
                    sendbuf(pos) = xFTagBuf(k).monat
                    pos += 1
                    If IsAcm3Device Then
                    Else
                        sendbuf(pos) = xFTagBuf(k).jhdrt
                        pos += 1
                    End If
                    sendbuf(pos) = xFTagBuf(k).jahr
                    pos += 1
                    If IsAcm3Device Then
                        sendbuf(pos) = 1
                        pos += 1
                    End If
                Next

            Case "L"        ' Einlesen der Zeitsteuerung
                ' Time-zone block taken from xZzoneBuf(block - 1), so block counts from 1. ACM3
                ' sends the zone number, 7 days x 3 intervals and 4 holiday kinds x 3 intervals,
                ' each interval packed into 3 bytes: 1 + 63 + 36 = 100.
                If IsAcm3Device Then
                    dLen2 = 100
                    sendbuf(0) = 10 + dLen2
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen2
                    sendbuf(9) = xZzoneBuf(block - 1).zznr
                    pos = 10
                    For i = 1 To 7
                        For s = 1 To 3
                            itt = xZzoneBuf(block - 1).xtag(i).intv(s).vonZeitHH
                            itt2 = xZzoneBuf(block - 1).xtag(i).intv(s).vonZeitMM
                            k = xZzoneBuf(block - 1).xtag(i).intv(s).bisZeitHH
                            l = xZzoneBuf(block - 1).xtag(i).intv(s).bisZeitMM
                            ' An interval whose four fields are all zero is set to 255 in every
                            ' field before packing. Packed, that becomes the bytes 15, 255, 255.
                            If Not (itt <> 0 Or itt2 <> 0 Or k <> 0 Or l <> 0) Then
                                itt = 255
                                itt2 = 255
                                k = 255
                                l = 255
                            End If
                            ' kodieren
                            sendbuf(pos) = ((itt2 And 3) * 4) + ((itt And 48) \ 16)
                            pos += 1
                            sendbuf(pos) = ((k And 30) \ 2) + ((itt And 15) * 16)
                            pos += 1
                            sendbuf(pos) = (l And 127) + ((k And 1) * 128)
                            pos += 1
                        Next
                    Next
                    ' Second part of the ACM3 payload: four holiday kinds with three intervals
                    ' each, packed like the weekdays.
                    For i = 1 To 4
                        For s = 1 To 3
                            itt = xZzoneBuf(block - 1).ftag(i).intv(s).vonZeitHH
                            itt2 = xZzoneBuf(block - 1).ftag(i).intv(s).vonZeitMM
                            k = xZzoneBuf(block - 1).ftag(i).intv(s).bisZeitHH
                            l = xZzoneBuf(block - 1).ftag(i).intv(s).bisZeitMM
                            If Not (itt <> 0 Or itt2 <> 0 Or k <> 0 Or l <> 0) Then
                                itt = 255
                                itt2 = 255
                                k = 255
                                l = 255
                            End If
                            ' kodieren
                            sendbuf(pos) = ((itt2 And 3) * 4) + ((itt And 48) \ 16)
                            pos += 1
                            sendbuf(pos) = ((k And 30) \ 2) + ((itt And 15) * 16)
                            pos += 1
                            sendbuf(pos) = (l And 127) + ((k And 1) * 128)
                            pos += 1
                        Next
                    Next
                ElseIf IsOemDevice Or IsAcmDevice Then
                    ' OEM/ACM devices other than ACM3 get unpacked intervals of four bytes each
                    ' (start hour, start minute, end hour, end minute) for the seven days only,
                    ' after the zone number. That is 1 + 84 bytes from byte 9.
                    dLen2 = BI_CMD_WRITE_IDG_TYP
                    sendbuf(0) = 10 + dLen2
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen2
                    sendbuf(9) = xZzoneBuf(block - 1).zznr
                    pos = 10
                    For i = 1 To 7
                        For s = 1 To 3
                            itt = xZzoneBuf(block - 1).xtag(i).intv(s).vonZeitHH
                            itt2 = xZzoneBuf(block - 1).xtag(i).intv(s).vonZeitMM
                            k = xZzoneBuf(block - 1).xtag(i).intv(s).bisZeitHH
                            l = xZzoneBuf(block - 1).xtag(i).intv(s).bisZeitMM
                            If Not (itt <> 0 Or itt2 <> 0 Or k <> 0 Or l <> 0) Then
                                itt = 255
                                itt2 = 255
                                k = 255
                                l = 255
                            End If
                            ' keine kodierung
                            sendbuf(pos) = itt
                            pos += 1
                            sendbuf(pos) = itt2
                            pos += 1
                            sendbuf(pos) = k
                            pos += 1
                            sendbuf(pos) = l
                            pos += 1
                        Next
                    Next
                Else
                    ' Other devices: zone number + 7 days x 3 intervals x 3 packed bytes = 64
                    ' bytes. No holiday intervals are sent.
                    dLen2 = 64
                    sendbuf(0) = 10 + dLen2
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen2
                    sendbuf(9) = xZzoneBuf(block - 1).zznr
                    pos = 10
                    For i = 1 To 7
                        For s = 1 To 3
                            itt = xZzoneBuf(block - 1).xtag(i).intv(s).vonZeitHH
                            itt2 = xZzoneBuf(block - 1).xtag(i).intv(s).vonZeitMM
                            k = xZzoneBuf(block - 1).xtag(i).intv(s).bisZeitHH
                            l = xZzoneBuf(block - 1).xtag(i).intv(s).bisZeitMM
                            If Not (itt <> 0 Or itt2 <> 0 Or k <> 0 Or l <> 0) Then
                                itt = 255
                                itt2 = 255
                                k = 255
                                l = 255
                            End If
                            ' kodieren
                            sendbuf(pos) = ((itt2 And 3) * 4) + ((itt And 48) \ 16)
                            pos += 1
                            sendbuf(pos) = ((k And 30) \ 2) + ((itt And 15) * 16)
                            pos += 1
                            sendbuf(pos) = (l And 127) + ((k And 1) * 128)
                            pos += 1
                        Next
                    Next
                End If

            Case "M"       ' Einlesen der Ereignishistory
                ' Only these five device types send Eprom_dBuf with the history request. All
                ' others get an empty request.
                If DeviceTyp = 52 Or DeviceTyp = 54 Or _
                    DeviceTyp = 60 Or DeviceTyp = 62 Or _
                    DeviceTyp = 63 Then
                    sendbuf(0) = 10 + Eprom_dLen
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
                Else
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                End If

            Case "N"        ' Bannerseiten
                ' Banner pages always take the handheld branch of Crypto. The header carries type
                ' 255 and serial -1 instead of the target's identity.
                Crypto_Handheld = True
                sendbuf(0) = 10
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = 255
                Insert_DeviceSNr(-1, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0

            Case "O"        ' Eprom Handheld
                ' "O" is the only command that assigns Crypto_Handheld from IsHandheld, so this is
                ' the one branch that can set it to False.
                Crypto_Handheld = IsHandheld
                sendbuf(0) = 10 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case "P"        ' Zuordnungsliste XID -> ID-Geber
                sendbuf(0) = 10 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case "S"        ' Eprom Bezeichnungsliste
                ' ACM devices send one byte that selects the description entry. Block 0 becomes
                ' &HFF, and any other block is sent one lower, so block 1 becomes 0.
                If IsAcmDevice Then
                    sendbuf(0) = TYP_ISDN_TA
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 1
                    If block = 0 Then
                        block = &HFF
                    Else
                        block -= 1
                    End If
                    sendbuf(9) = block
                Else
                    ' Other devices send a whole description record from xDescBuf(block): type at
                    ' 9, serial at 10-13, then Text1 and Text2 placed by Insert_DeviceString at
                    ' fixed offsets. The payload is 45 bytes, so the checksum sits at 54 and the
                    ' CR at 55.
                    sendbuf(0) = 55
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 45              ' puffer startet hier
                    sendbuf(9) = xDescBuf(block).xTyp
                    Insert_DeviceSNr(xDescBuf(block).xSNr, 10, sendbuf)
                    Insert_DeviceString(xDescBuf(block).Text1, TYP_BUTLER_READER, sendbuf)
                    Insert_DeviceString(xDescBuf(block).Text2, TYP_BSL_PRO_22, sendbuf)
                    ' For OEM handhelds the length index and the length byte written above are
                    ' overwritten so that xdata1 fits. Handhelds reporting HandheldVer2 of 44 or
                    ' more also receive xdata2 at offset 74, with the length byte set to 75.
                    If IsOemDevice And IsHandheld Then
                        ' Zusatzdaten senden wegen Handheldupdate
                        sendbuf(0) = 75
                        sendbuf(8) = BI_CMD_TESTMODE_STG_OFF
                        Insert_DeviceString(xDescBuf(block).xdata1, TYP_STG_ACM3, sendbuf)
                        If HandheldVer2 >= 44 Then ' neue Version
                            sendbuf(0) = BI_CMD_WRITE_IDG_TYP
                            sendbuf(8) = 75
                            Insert_DeviceString(xDescBuf(block).xdata2, 74, sendbuf)
                        End If
                    End If
                End If

            Case "T"        ' Status lesen
                ' Same four layouts as "I"/"J": block as two bytes for OEM/ACM, one byte
                ' otherwise, each with a handheld form that carries the 5-byte target prefix.
                If IsOemDevice OrElse IsAcmDevice Then
                    If IsHandheld Then
                        Crypto_Handheld = True
                        sendbuf(0) = TYP_ZYLINDER
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = HandheldTyp
                        Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 7
                        sendbuf(9) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                        sendbuf(14) = block Mod 256
                        sendbuf(15) = block \ 256
                    Else
                        sendbuf(0) = 12
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 2
                        sendbuf(9) = block Mod 256
                        sendbuf(10) = block \ 256
                    End If
                Else
                    If IsHandheld Then
                        Crypto_Handheld = True
                        sendbuf(0) = 16
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = HandheldTyp
                        Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 6
                        sendbuf(9) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                        sendbuf(14) = block
                    Else
                        sendbuf(0) = TYP_ISDN_TA
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 1
                        sendbuf(9) = block
                    End If
                End If

            Case "X"        ' Relais 2 dauer ON
                ' Empty-payload command; the checksum lands at 9 and the CR at 10.
                sendbuf(0) = 10
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0

            Case "Y"        ' Relais1 OFF
                ' One payload byte carries block.
                sendbuf(0) = TYP_ISDN_TA
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 1
                sendbuf(9) = block

            Case "Z"        ' Zentralspeicher
                ' ACM devices: block at 9 followed by Eprom_dLen data bytes from 10, so the
                ' payload length is 1 + Eprom_dLen. Other devices send an empty request.
                If IsAcmDevice Then
                    sendbuf(0) = TYP_ISDN_TA + Eprom_dLen
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 1 + Eprom_dLen
                    sendbuf(9) = block
                    Insert_BufArray(10, Eprom_dLen, Eprom_dBuf, sendbuf)
                Else
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                End If

            Case Chr(193)   ' Status Neu
                ' ACM3: list of key indices for this block (counted from 1), up to 20 entries of 5
                ' bytes (type and number). Other devices send block as a 16-bit little-endian
                ' value.
                If IsAcm3Device Then
                    dLen2 = 20
                    l = xDevKeyCntBuf(xdev) - ((block - 1) * dLen2)
                    If l > dLen2 Then l = dLen2
                    Cmd_DataLen = l * 5
                    sendbuf(0) = 10 + Cmd_DataLen
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Cmd_DataLen
                    pos = 9
                    ' Same paging as the key lists: with 30 keys, block 2 covers k = 21-30 and
                    ' gives Cmd_DataLen = 50.
                    For k = ((block - 1) * dLen2) + 1 To ((block - 1) * dLen2) + dLen2
                        If k > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(pos) = xKeyBuf(xdev, k).tTyp
                        pos += 1
                        Insert_DeviceSNr(xKeyBuf(xdev, k).tNum, pos, sendbuf)
                        pos += 4
                    Next
                Else
                    sendbuf(0) = 12
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 2
                    sendbuf(9) = block Mod 256
                    sendbuf(10) = block \ 256
                End If

            Case Chr(194)   ' Status Lesen Neu
                ' Same ACM3 index list as Chr(193). Other devices get block as a single byte.
                If IsAcm3Device Then
                    dLen2 = 20
                    l = xDevKeyCntBuf(xdev) - ((block - 1) * dLen2)
                    If l > dLen2 Then l = dLen2
                    Cmd_DataLen = l * 5
                    sendbuf(0) = 10 + Cmd_DataLen
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Cmd_DataLen
                    pos = 9
                    For k = ((block - 1) * dLen2) + 1 To ((block - 1) * dLen2) + dLen2
                        If k > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(pos) = xKeyBuf(xdev, k).tTyp
                        pos += 1
                        Insert_DeviceSNr(xKeyBuf(xdev, k).tNum, pos, sendbuf)
                        pos += 4
                    Next
                Else
                    sendbuf(0) = TYP_ISDN_TA
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 1
                    sendbuf(9) = block
                End If

            Case Chr(195)   ' Valid lesen
                ' ACM3 sends an empty request; other devices send Eprom_dBuf as a plain data
                ' frame.
                If IsAcm3Device Then
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                Else
                    sendbuf(0) = 10 + Eprom_dLen
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
                End If

            Case Chr(196)   ' Status Alles lesen
                ' ACM3 asks for 20 records starting at record offset block * 20. The payload is
                ' the count followed by the offset as 16-bit little endian: block 3 gives 20, 60,
                ' 0, and block 0 starts at offset 0.
                If IsAcm3Device Then
                    sendbuf(0) = 13
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 3
                    j = block * 20
                    sendbuf(9) = 20
                    sendbuf(10) = j Mod 256
                    sendbuf(11) = j \ 256
                Else
                    ' Other devices always use the handheld form here, whatever IsHandheld says.
                    ' Each block holds up to 20 records of 9 bytes (type, number, zone, status
                    ' bytes 2-4) after the 5-byte target prefix, so 20 keys give Cmd_DataLen =
                    ' 185.
                    dLen2 = 20
                    l = xDevKeyCntBuf(xdev) - ((block - 1) * dLen2)
                    If l > dLen2 Then l = dLen2
                    Cmd_DataLen = l * 9
                    Crypto_Handheld = True
                    Cmd_DataLen += 5
                    sendbuf(0) = 10 + Cmd_DataLen
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = HandheldTyp
                    Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Cmd_DataLen
                    sendbuf(9) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                    pos = TYP_BUTLER_READER
                    For k = ((block - 1) * dLen2) + 1 To ((block - 1) * dLen2) + dLen2
                        If k > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(pos) = xKeyBuf(xdev, k).tTyp
                        pos += 1
                        Insert_DeviceSNr(xKeyBuf(xdev, k).tNum, pos, sendbuf)
                        pos += 4
                        sendbuf(pos) = xKeyBuf(xdev, k).zzone
                        pos += 1
                        sendbuf(pos) = xKeyBuf(xdev, k).sByte2
                        pos += 1
                        sendbuf(pos) = xKeyBuf(xdev, k).sByte3
                        pos += 1
                        sendbuf(pos) = xKeyBuf(xdev, k).sByte4
                        pos += 1
                    Next
                End If

            Case Chr(197)    ' Status Ändern Neu
                If IsAcm3Device Then
                    ' ACM3: up to TYP_STG_ACM1 key numbers per block, two bytes each, written by
                    ' Insert_IndexNr2. Its last argument is true only for TYP_PTG_ACM3C devices.
                    ' Other devices send block as two bytes.
                    dLen2 = TYP_STG_ACM1
                    l = xDevKeyCntBuf(xdev) - ((block - 1) * dLen2)
                    If l > dLen2 Then l = dLen2
                    Cmd_DataLen = l * 2
                    Cmd_CalcCRC = (DeviceTyp = TYP_PTG_ACM3C)        ' 2 Byte-Index
                    sendbuf(0) = 10 + Cmd_DataLen
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Cmd_DataLen
                    pos = 9
                    For k = ((block - 1) * dLen2) + 1 To ((block - 1) * dLen2) + dLen2
                        If k > xDevKeyCntBuf(xdev) Then Exit For
                        Insert_IndexNr2(xKeyBuf(xdev, k).tNum, pos, sendbuf, Cmd_CalcCRC)
                        pos += 2
                    Next
                Else
                    sendbuf(0) = 12
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 2
                    sendbuf(9) = block Mod 256
                    sendbuf(10) = block \ 256
                End If

            Case Chr(198)       '  Schreiben Eprom 
                ' OEM/ACM handheld form: SPS_ConfigNr at 9, the count at 10, a 2-byte address at
                ' 11-12 and data from 13. The payload length 4 + Eprom_dLen covers those four
                ' header bytes. This form keeps DeviceTyp in byte 2 and leaves Crypto_Handheld
                ' unchanged.
                If IsOemDevice OrElse IsAcmDevice Then
                    If IsHandheld Then
                        sendbuf(0) = TYP_BUTLER_READER + Eprom_dLen
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 4 + Eprom_dLen
                        sendbuf(9) = SPS_ConfigNr
                        sendbuf(10) = Eprom_dLen
                        Insert_EpromAdr2(11, sendbuf)
                        Insert_BufArray(13, Eprom_dLen, Eprom_dBuf, sendbuf)
                    Else
                        sendbuf(0) = 13 + Eprom_dLen
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                        sendbuf(2) = DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                        sendbuf(7) = Asc(cmd)
                        sendbuf(8) = 3 + Eprom_dLen
                        sendbuf(9) = Eprom_dLen
                        Insert_EpromAdr2(10, sendbuf)
                        Insert_BufArray(12, Eprom_dLen, Eprom_dBuf, sendbuf)
                    End If
                Else
                    ' Other devices get the plain data frame, with no count or address bytes.
                    sendbuf(0) = 10 + Eprom_dLen
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
                End If

            Case Chr(199)       '  Lesen Eprom 
                ' ACM3 sends an empty request. OEM handhelds send the 5-byte target prefix at 9-13
                ' followed by the data from 14, with length index 15 + Eprom_dLen. All others send
                ' a plain data frame.
                If IsAcm3Device Then
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                ElseIf IsOemDevice And IsHandheld Then
                    Crypto_Handheld = True
                    sendbuf(0) = 15 + Eprom_dLen
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = HandheldTyp
                    Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 5 + Eprom_dLen
                    sendbuf(9) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                    Insert_BufArray(14, Eprom_dLen, Eprom_dBuf, sendbuf)
                Else
                    sendbuf(0) = 10 + Eprom_dLen
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
                End If

            Case Chr(200)       ' HE Programm schreiben
                ' Plain data frame: Eprom_dBuf follows the header directly.
                sendbuf(0) = 10 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case Chr(201)       ' HE Programm lesen
                ' Empty request frame.
                sendbuf(0) = 10
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0

            Case Chr(202)     ' Relaiscommand
                ' ACM3 copies just one byte of Eprom_dBuf as the payload, whatever Eprom_dLen is.
                ' Other devices use the counted, 2-byte-addressed layout of "B".
                If IsAcm3Device Then
                    sendbuf(0) = TYP_ISDN_TA
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 1
                    Insert_BufArray(9, 1, Eprom_dBuf, sendbuf)
                Else
                    sendbuf(0) = 13 + Eprom_dLen
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 3 + Eprom_dLen
                    sendbuf(9) = Eprom_dLen
                    Insert_EpromAdr2(10, sendbuf)
                    Insert_BufArray(12, Eprom_dLen, Eprom_dBuf, sendbuf)
                End If


            Case Chr(203)      ' Eprom Ext extern schreiben
                ' ACM3 sends an empty request. Other devices send count and 2-byte address without
                ' data, like the non-OEM "C" read.
                If IsAcm3Device Then
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                Else
                    sendbuf(0) = 13
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 3
                    sendbuf(9) = Eprom_dLen
                    Insert_EpromAdr2(10, sendbuf)
                End If

            Case Chr(204)      ' Relaiscommand
                ' One payload byte carries block.
                sendbuf(0) = TYP_ISDN_TA
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 1
                sendbuf(9) = block

            Case Chr(205)      ' Zylinderparam lesen +aktive Indizes
                ' ACM3 sends Eprom_dBuf as the payload. Other devices send the index list of type
                ' plus 4-byte number, up to 20 entries per block counted from 1.
                If IsAcm3Device Then
                    dLen2 = Eprom_dLen
                    sendbuf(0) = 10 + dLen2
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen2
                    Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)
                Else
                    idxCnt = 20
                    l = xDevKeyCntBuf(xdev) - ((block - 1) * idxCnt)
                    If l > idxCnt Then l = idxCnt
                    dLen2 = l * 5
                    sendbuf(0) = 10 + dLen2
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen2
                    pos = 9
                    For k = ((block - 1) * idxCnt) + 1 To ((block - 1) * idxCnt) + idxCnt
                        If k > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(pos) = xKeyBuf(xdev, k).tTyp
                        pos += 1
                        Insert_DeviceSNr(xKeyBuf(xdev, k).tNum, pos, sendbuf)
                        pos += 4
                    Next
                End If

            Case Chr(206)      ' anl.-, zyl.intbern schreiben
                ' Empty request frame.
                sendbuf(0) = 10
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 0

            ' The command code comes from the numeric constant TYP_THEKLA_F via Chr. ACM3 records
            ' are 5 bytes: a 2-byte index from Insert_IndexNr2, status bytes 1 and 4, and the
            ' zone. Up to 20 keys fit in one block, counted from 1.
            Case Chr(TYP_THEKLA_F)      ' Zml. Zyl.busy flag lesen
                If IsAcm3Device Then
                    Cmd_CalcCRC = (DeviceTyp = TYP_PTG_ACM3C)        ' 2 Byte-Index
                    dLen2 = 20
                    l = xDevKeyCntBuf(xdev) - ((block - 1) * dLen2)
                    If l > dLen2 Then l = dLen2
                    Cmd_DataLen = l * 5
                    sendbuf(0) = 10 + Cmd_DataLen
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Cmd_DataLen
                    pos = 9
                    For k = ((block - 1) * dLen2) + 1 To ((block - 1) * dLen2) + dLen2
                        If k > xDevKeyCntBuf(xdev) Then Exit For
                        Insert_IndexNr2(xKeyBuf(xdev, k).tNum, pos, sendbuf, Cmd_CalcCRC)
                        pos += 2
                        sendbuf(pos) = xKeyBuf(xdev, k).sByte1    ' STG_ACM3_KEY_OFFLINE
                        pos += 1
                        sendbuf(pos) = xKeyBuf(xdev, k).sByte4    ' STG_ACM3_KEY_ONLINE
                        pos += 1
                        sendbuf(pos) = xKeyBuf(xdev, k).zzone
                        pos += 1
                    Next
                Else
                    ' Devices other than ACM3 get only block as a single byte.
                    sendbuf(0) = TYP_ISDN_TA
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 1
                    sendbuf(9) = block
                End If

            Case Chr(208)        ' Feiertagsliste ohne Zylnr. schr.
                ' Device types 4 and 5 get only block. All others get up to 30 holiday entries,
                ' and the clamp again writes back to xFTagCnt.
                If DeviceTyp = 4 OrElse DeviceTyp = 5 Then
                    sendbuf(0) = TYP_ISDN_TA
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 1
                    sendbuf(9) = block
                Else
                    z = 30                  ' max items gesamt
                    If xFTagCnt > z Then xFTagCnt = z
                    If IsAcm3Device Then
                        ' ACM3 entries are three bytes (day, month, year) with no century; other
                        ' devices add the century for four bytes. Ten ACM3 entries give dLen2 =
                        ' 30.
                        dLen2 = xFTagCnt * 3
                    Else
                        dLen2 = xFTagCnt * 4
                    End If
                    sendbuf(0) = 10 + dLen2
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen2
                    pos = 9
                    For k = 1 To z
                        If k > xFTagCnt Then Exit For
                        sendbuf(pos) = xFTagBuf(k).xtag
                        pos += 1
                        sendbuf(pos) = xFTagBuf(k).monat
                        pos += 1
                        If IsAcm3Device Then
                        Else
                            sendbuf(pos) = xFTagBuf(k).jhdrt
                            pos += 1
                        End If
                        sendbuf(pos) = xFTagBuf(k).jahr
                        pos += 1
                    Next
                End If

            Case Chr(209)       ' Bannerseiten Handheld
                ' Plain data frame carrying Eprom_dBuf.
                sendbuf(0) = 10 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case Chr(210)       ' Eprom Clear (nur ACM3)
                ' One payload byte carries block.
                sendbuf(0) = TYP_ISDN_TA
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 1
                sendbuf(9) = block

            Case Chr(211)     ' Anlage ankuendigen
                ' Handheld form with a 10-byte payload: target type and serial at 9-13, then
                ' AnlagenTyp at 14 and AnlagenSNr at 15-18. Length index 20 puts the checksum at
                ' 19 and the CR at 20. Crypto_Handheld for this command is set after the Select.
                If IsHandheld Then
                    sendbuf(0) = 15 + 5
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = HandheldTyp
                    Insert_DeviceSNr(HandheldSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 5 + 5
                    sendbuf(9) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 10, sendbuf)
                    sendbuf(14) = AnlagenTyp
                    Insert_DeviceSNr(AnlagenSNr, 15, sendbuf)
                Else
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                End If

            Case Chr(212)     ' Schluesselliste Fremdschliesser lesen ohne Kombiberechtigung/ND (nur ACM3)
                ' Plain data frame carrying Eprom_dBuf.
                sendbuf(0) = 10 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case Chr(213)       ' Eprom Programm schreiben (nur ACM3)
                sendbuf(0) = 10 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case Chr(214)      ' Relaiscommand (nur ACM3)
                ' One payload byte carries block.
                sendbuf(0) = TYP_ISDN_TA
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 1
                sendbuf(9) = block

            Case Chr(215)       ' Zyl.Param lesen (nur ACM3)
                ' Plain data frame with dLen2 = Eprom_dLen.
                dLen2 = Eprom_dLen
                sendbuf(0) = 10 + dLen2
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = dLen2
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case Chr(216)      ' Clear Eprom (nur ACM3)
                ' Payload is block at 9 followed by Eprom_dLen data bytes from 10.
                sendbuf(0) = TYP_ISDN_TA + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 1 + Eprom_dLen
                sendbuf(9) = block
                Insert_BufArray(10, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case Chr(217)   ' Ereignis lesen Neu
                ' Asks for 28 event records starting at record offset block * 28, sent as count
                ' and 16-bit little-endian offset. Block 10 gives 28, 24, 1.
                sendbuf(0) = 13
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 3
                j = block * 28
                sendbuf(9) = 28
                sendbuf(10) = j Mod 256
                sendbuf(11) = j \ 256

            Case Chr(218)      ' Zyl.Param senden (nur ACM3)
                ' Same layout as Chr(216): block, then the data bytes.
                sendbuf(0) = TYP_ISDN_TA + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 1 + Eprom_dLen
                sendbuf(9) = block
                Insert_BufArray(10, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case Else
                ' Unknown command codes are reported through RaiseError with code 100 and the code
                ' text.
                RaiseError(100, "DALBEVIO.Build_Command() - Command: '" + cmd + "' not found")

        End Select    ' Build_Command

        ' IR-dongle wrapping for OEM/ACM devices when not on TCP. Bytes 7 through sendbuf(0) move
        ' up by 5, copying from the top down so that no byte is overwritten before it has been
        ' moved. Bytes 7-11 then receive the dongle address (type at 7, serial at 8-11). Example:
        ' length index 10 moves bytes 7-10 to 12-15.
        If (IsOemDevice Or IsAcmDevice) And UseIRDongle And Not IsTCP Then   ' Verpacken in Dongle
            For i = sendbuf(0) To 7 Step -1
                sendbuf(i + 5) = sendbuf(i)
            Next
            ' Choice of address: a handheld announcement Chr(211) uses AnlagenTyp with serial -1
            ' and switches Crypto to the handheld. Other handheld frames use
            ' AnlagenTyp/AnlagenSNr. A banner request "N" with HandheldSNr -1 uses the handheld
            ' identity. Everything else uses type 8 with AnlagenSNr.
            If IsHandheld And cmd = Chr(211) Then   ' Anlage Ankuendigung
                sendbuf(7) = AnlagenTyp
                Insert_DeviceSNr(-1, 8, sendbuf)
                Crypto_Handheld = True
            ElseIf IsHandheld Then
                sendbuf(7) = AnlagenTyp
                Insert_DeviceSNr(AnlagenSNr, 8, sendbuf)
            ElseIf HandheldSNr = -1 AndAlso cmd = "N" Then
                sendbuf(7) = HandheldTyp
                Insert_DeviceSNr(HandheldSNr, 8, sendbuf)
            Else
                sendbuf(7) = 8
                Insert_DeviceSNr(AnlagenSNr, 8, sendbuf)
            End If
            ' The length index grows by the 5 inserted bytes before the checksum and terminator
            ' are placed, so both land after the moved payload.
            sendbuf(0) += 5
            LuCryptStart = TYP_ISDN_TA      ' Crypto beginnt ab Pos. ISDN
        Else
            ' Without the dongle block, Chr(211) from a handheld still switches Crypto to the
            ' handheld's identity.
            If IsHandheld And cmd = Chr(211) Then   ' Anlage Ankuendigung
                Crypto_Handheld = True
            End If
            LuCryptStart = 6     ' handheld crypto beginnt ab Pos. 6
        End If

        ' Checksum: the low byte of the sum of bytes 2 through sendbuf(0) - 2, i.e. from the type
        ' byte to the last payload byte. Byte 0, byte 1 and the checksum slot are excluded. For an
        ' empty-payload frame with index 10 it sums bytes 2-8 and stores the result at 9.
        Dim sum As Integer = 0              ' Checksum berechnen 
        For i = 2 To sendbuf(0) - 2
            sum += sendbuf(i)
        Next
        ' And &HFF keeps the low 8 bits, so a sum of 700 stores 188.
        sendbuf(sendbuf(0) - 1) = sum And &HFF

        ' The frame ends with a carriage return (13) at the index held in byte 0.
        sendbuf(sendbuf(0)) = 13
        ' Crypto reads sendbuf and fills sendbufX from offset LuCryptStart. It uses the handheld's
        ' type and serial when Crypto_Handheld is set, and the target's otherwise. Only "O" can
        ' set the flag to False here, so in other branches its value from before the call decides
        ' which identity is used.
        If Crypto_Handheld Then
            Crypto(HandheldTyp, HandheldSNr, sendbuf, sendbufX, LuCryptStart)
        Else
            Crypto(DeviceTyp, DeviceSNr, sendbuf, sendbufX, LuCryptStart)
        End If

    End Sub ' Build_Command

End Class
