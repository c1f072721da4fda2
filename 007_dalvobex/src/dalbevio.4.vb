' Builds the outgoing frame for one device command. Build_BI_Command maps a one-character code to
' a command byte, returned through BI_Cmd, and fills the shared buffer sendbufX from index 1 with
' sendbufXLen bytes. Most memory commands use 4-byte records: address low byte, address high byte,
' data byte, zero pad. The address is stepped through IncrLoHi between records. Input comes from
' the parameters and from shared fields (Eprom_dBuf/Eprom_dLen, key, holiday and time-zone
' buffers), so callers must set those fields before the call. Callers must also read sendbufX and
' sendbufXLen before the next call clears them.
Option Compare Text
Option Explicit On 

Partial Public Class dalbevio


    ''' <summary>
    ''' cmd selects the layout, and DeviceSNr is used only by "M". block means something different
    ''' per case: a selector ("1", "2"), a byte copied into the frame ("4", "9"), a 1-based page or
    ''' zone index ("F", "G", "L"), a force flag ("I") or an offset ("T").
    ''' </summary>
    Private Sub Build_BI_Command(ByVal cmd As String, ByVal DeviceSNr As Integer, ByVal block As Integer, ByRef BI_Cmd As Byte)
        Dim i As Integer
        Dim p As Integer, s As Integer, z As Integer, j As Integer, k As Integer, m As Integer
        Dim d As Integer, mo As Integer, yr As Integer, a2 As Integer, b2 As Integer, c2 As Integer
        Dim o1 As Byte, o2 As Byte, o3 As Byte, f1 As Byte, fh1 As Byte, fh2 As Byte
        Dim mon As Byte, fm1 As Byte, fm2 As Byte
        Dim n As Integer, n1 As Integer, n2 As Integer
        Dim stag As Byte, stunde As String, tmp_date As String

        ' BI_Cmd stays &HFF for "Q", which never sets it, and for the unknown-code path if
        ' RaiseError returns.
        BI_Cmd = &HFF
        sendbufXLen = 0
        ' Every case writes only the bytes it needs, so the rest stay zero. "0", "R" and "U" send
        ' only zeros, and "N" relies on this for its data bytes.
        System.Array.Clear(sendbufX, 0, sendbufX.Length)

        ' Option Compare Text makes this match ignore case, so "b" selects the same layout as "B".
        Select Case cmd

            Case "0"                             'IDG/IBG: TESTMODE CLOSE ON
                BI_Cmd = &H15
                ' Four zero payload bytes, with only the command byte set.
                sendbufXLen = 4

            Case "1"                             'IDG/IBG: TESTMODE CLOSE OFF
                sendbufXLen = 4
                ' Any block value other than BI_CMD_TESTMODE_STG_OFF falls through to the reader
                ' variant.
                If block = BI_CMD_TESTMODE_STG_OFF Then
                    BI_Cmd = BI_CMD_TESTMODE_STG_OFF
                Else
                    BI_Cmd = BI_CMD_TESTMODE_RDR_OFF
                End If

            Case "2"                             'IDG/IBG: TESTMODE CLOSE PERMANENT ON
                sendbufXLen = 4
                ' Only an exact &H40 selects the first fixed 4-byte code; every other block value
                ' gets the reader code.
                If block = &H40 Then
                    BI_Cmd = &H40
                    sendbufX(1) = &HBA
                    sendbufX(2) = &H24
                    sendbufX(3) = &H4D
                    sendbufX(4) = &H58
                Else
                    BI_Cmd = BI_CMD_TESTMODE_RDR_ON
                    sendbufX(1) = &H42
                    sendbufX(2) = &H42
                    sendbufX(3) = &HAB
                    sendbufX(4) = &HCD
                End If

            Case "3"                             'IDG: Produkt-Code LESEN
                BI_Cmd = BI_CMD_READ_IDG_PRODDATA
                ' Two 4-byte records tagged 1 and 2 in their first byte, with all other bytes
                ' zero.
                sendbufXLen = 8
                sendbufX(1) = &H1
                sendbufX(5) = &H2

            Case "4"                             'IDG: OBJECT ID schreiben
                BI_Cmd = BI_CMD_WRITE_OBJECT_ID
                sendbufXLen = 8
                ' sendbuf is filled from Eprom_dBuf through Insert_BufArray. Its five bytes are
                ' split across two records: sendbuf(5), (4), (3) after the first block byte, then
                ' sendbuf(2), (1) after the second. Byte 8 stays zero.
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                ' block is stored into a Byte, so it must be 0..255 or the implicit conversion
                ' overflows.
                sendbufX(1) = block
                sendbufX(2) = sendbuf(5)   'Warum ist das nicht in umgekehrter Reihenfolge?
                sendbufX(3) = sendbuf(4)
                sendbufX(4) = sendbuf(3)
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                sendbufX(5) = block
                sendbufX(6) = sendbuf(2)
                sendbufX(7) = sendbuf(1)

            Case "5"                             'IDG/IBG: Typen-Code schreiben
                BI_Cmd = BI_CMD_WRITE_IDG_TYP
                sendbufXLen = 4
                ' The first data byte of Eprom_dBuf (via sendbuf) is repeated in bytes 2 and 3,
                ' and byte 4 stays zero.
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                sendbufX(1) = BI_CMD_TESTMODE_RDR_ON
                sendbufX(2) = sendbuf(1)
                sendbufX(3) = sendbuf(1)

            Case "6"                             'IDG: Produktcode schreiben
                BI_Cmd = BI_CMD_WRITE_IDG_PRODDATA
                sendbufXLen = 8
                ' Same tag layout as "3", but with sendbuf(1..3) in the first record and
                ' sendbuf(4..5) in the second, in ascending order.
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                sendbufX(1) = &H1
                sendbufX(2) = sendbuf(1)
                sendbufX(3) = sendbuf(2)
                sendbufX(4) = sendbuf(3)
                sendbufX(5) = &H2
                sendbufX(6) = sendbuf(4)
                sendbufX(7) = sendbuf(5)

            Case "9"                             '1 EEPROM-Zeile schreiben
                ' block becomes the command byte itself, so it must fit in a byte. Exactly four
                ' bytes are sent whatever Eprom_dLen is.
                BI_Cmd = block
                sendbufXLen = 4
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbufX)

            Case "B"                             'beliebig großen Bereich direkt hinter'einander in EEPROM schreiben
                BI_Cmd = 9
                ' Insert_EpromAdr2 supplies the start address in sendbuf(1) (low) and sendbuf(2)
                ' (high). They are saved in o2/o3 before sendbuf is overwritten with the data.
                Insert_EpromAdr2(1, sendbuf)
                o2 = sendbuf(1)
                o3 = sendbuf(2)
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                ' CByte raises an overflow once Eprom_dLen * 4 exceeds 255, so at most 63 data
                ' bytes fit in one frame.
                sendbufXLen = CByte(Eprom_dLen * 4)
                j = 1
                ' One record per data byte. For example, Eprom_dLen = 3 gives 12 bytes, with
                ' records starting at 1, 5 and 9 holding data bytes 1, 2 and 3 at successive
                ' addresses.
                For i = 1 To sendbufXLen Step 4
                    sendbufX(i + 0) = o2
                    sendbufX(i + 1) = o3
                    sendbufX(i + 2) = sendbuf(j)
                    sendbufX(i + 3) = &H0
                    j = j + 1
                    IncrLoHi(o2, o3, 1)
                Next

            Case "C"                             'beliebig großen Bereich direkt hinter'einander im EEPROM löschen
                BI_Cmd = 8
                Insert_EpromAdr2(1, sendbuf)
                o2 = sendbuf(1)
                o3 = sendbuf(2)
                ' Same address records as "B" with zero data. There is no CByte here, and
                ' Eprom_dLen = 0 gives an empty frame because the loop never runs.
                sendbufXLen = Eprom_dLen * 4
                For i = 1 To sendbufXLen Step 4
                    sendbufX(i + 0) = o2
                    sendbufX(i + 1) = o3
                    sendbufX(i + 2) = &H0
                    sendbufX(i + 3) = &H0
                    IncrLoHi(o2, o3, 1)
                Next

            Case "D"                             'Datum/Zeit setzen                       'ACM3: Datum/Zeit setzen
                BI_Cmd = 9
                p = TYP_ACM3_READER_3D
                sendbufXLen = 28
                ' DateString is MM-dd-yyyy and TimeString is HH:mm:ss. The Mid offsets below pick
                ' month (1), day (4), two-digit year (9), hour (1), minute (4) and second (7).
                tmp_date = DateString
                stunde = TimeString
                ' The loop walks the buffer backwards while p counts up. Seconds go to address
                ' TYP_ACM3_READER_3D at the end of the frame; minutes, hours, weekday, day and
                ' month follow at +1 to +5, and the year sits at +6 in the first record.
                For i = sendbufXLen To 1 Step -4
                    sendbufX(i - 3) = p
                    sendbufX(i - 2) = &H0   'Alte Generationen = 0
                    Select Case i
                        Case sendbufXLen - 0
                            ' Prefixing "&H" reads the decimal digits as hex, giving BCD: second
                            ' "37" becomes &H37.
                            sendbufX(i - 1) = Val("&H" & Mid(stunde, 7, 2))         'Sekunde
                        Case (sendbufXLen - 4)
                            sendbufX(i - 1) = Val("&H" & Mid(stunde, 4, 2))         'Minuten
                        Case (sendbufXLen - 8)
                            sendbufX(i - 1) = Val("&H" & Mid(stunde, 1, 2))         'Stunden
                        Case (sendbufXLen - 12)
                            ' With Sunday as the first day, subtracting 1 yields Sunday = 0
                            ' through Saturday = 6.
                            sendbufX(i - 1) = Weekday(Now, FirstDayOfWeek.Sunday) - 1 'Wochentag
                        Case (sendbufXLen - 16)
                            sendbufX(i - 1) = Val("&H" & Mid(tmp_date, 4, 2))       'Tag
                        Case (sendbufXLen - 20)
                            sendbufX(i - 1) = Val("&H" & Mid(tmp_date, 1, 2))       'Monat
                        Case (sendbufXLen - 24)
                            sendbufX(i - 1) = Val("&H" & Mid(tmp_date, 9, 2))       'Jahr
                    End Select
                    sendbufX(i - 0) = &H0
                    p = p + 1
                Next

            Case "E"                             'ACM7/ACM3: Datum/Zeit löschen
                BI_Cmd = 8
                ' Clears the same seven addresses that "D" writes, in ascending order, with zero
                ' data.
                p = TYP_ACM3_READER_3D
                sendbufXLen = 28
                For i = 1 To sendbufXLen Step 4
                    sendbufX(i + 0) = p
                    sendbufX(i + 1) = &H0   'Alte Generationen = 0
                    sendbufX(i + 2) = &H0
                    sendbufX(i + 3) = &H0
                    p = p + 1
                Next

            Case "F", "G"                        'ACM3
                BI_Cmd = 9
                k = 10   'Wieviel Schlüssel gleichzeitig in einen Vorgang?
                ' Keys are sent in pages of k = 10, and block is the 1-based page. With 23 keys,
                ' block 1 gives m = 10 (40 bytes) and block 3 gives m = 3 (12 bytes). The loop
                ' stops at the last key.
                m = xDevKeyCntBuf(xdev) - (block - 1) * k
                If m > k Then m = k
                sendbufXLen = m * 4
                p = 1
                For i = (block - 1) * k + 1 To (block - 1) * k + k
                    If i > xDevKeyCntBuf(xdev) Then Exit For
                    ' Each key's address is its tNum offset by 768. tNum = 5 gives z = &H305, so
                    ' o2 = &H05 and o3 = &H03.
                    z = xKeyBuf(xdev, i).tNum + 768
                    If z > 32767 Then RaiseError(100, "DALBEVIO.Build_BI_Command() - Overflow (0x" & Hex(z) & ") in command: '" & cmd & "'")
                    o2 = z Mod &H100
                    o3 = z \ &H100
                    ' "G" writes the same addresses with data 0; only "F" derives a value.
                    If cmd = "G" Then
                        d = 0
                    Else
                        d = xKeyBuf(xdev, i).zzone
                        If d > 0 Then
                            ' Zone number × 8 fills the upper five bits, and the low three bits
                            ' come from sByte1 in priority order: bit 7 → 2, bit 6 → 3, bit 5 → 4,
                            ' otherwise 1. Zone 3 with sByte1 = &H40 gives 24 Or 3 = &H1B. Zone 0
                            ' gives 0, and zone 32 wraps to 0 before the flag is added.
                            d = (d * 8) Mod &H100
                            If (xKeyBuf(xdev, i).sByte1 And &H80) = &H80 Then
                                d = d Or &H2
                            ElseIf (xKeyBuf(xdev, i).sByte1 And &H40) = &H40 Then
                                d = d Or &H3
                            ElseIf (xKeyBuf(xdev, i).sByte1 And &H20) = &H20 Then
                                d = d Or &H4
                            Else
                                d = d Or &H1
                            End If
                        End If
                    End If
                    sendbufX(p) = o2 : p = p + 1
                    sendbufX(p) = o3 : p = p + 1
                    sendbufX(p) = d : p = p + 1
                    sendbufX(p) = &H0 : p = p + 1
                Next

            Case "H"                             'IDG/IBG: Openmodus: LOCK-MODE
                BI_Cmd = &H18
                sendbufXLen = 4
                sendbufX(1) = &H2A
                sendbufX(2) = &HDB
                sendbufX(3) = &HF7
                sendbufX(4) = &H58

            Case "I"                             'IAG: Journal auslesen
                ' The first four data bytes are two low/high pointers: s is where reading starts,
                ' and p is where it must stop.
                BI_Cmd = &HA
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                o2 = sendbuf(1)
                o3 = sendbuf(2)
                s = 256 * o3 + o2
                d = sendbuf(3)
                mo = sendbuf(4)
                p = 256 * mo + d
                ' With block = 0, equal pointers do not stop the read, and up to ten records are
                ' requested.
                If block > 0 AndAlso s = p Then
                    'wenn Zeiger_neu = Zeiger_alt: nur neueste Vorgänge auswerten
                    sendbufXLen = 0   'nichts mehr tun, alle Vorgänge sind bekannt
                Else
                    sendbufXLen = 40
                    c2 = 28000   'feste Größe des Eprom: 0 ... 27930
                    For i = 1 To sendbufXLen Step 4
                        sendbufX(i + 0) = o2
                        ' Setting &H80 on the high byte is safe because the wrap at 28000 (&H6D60)
                        ' keeps o3 at most &H6D, so the sum stays within a byte.
                        sendbufX(i + 1) = &H80 + o3
                        sendbufX(i + 2) = &H0
                        sendbufX(i + 3) = &H0
                        IncrLoHi(o2, o3, 8)
                        s = 256 * o3 + o2
                        ' The wrap is checked before the comparison, so a stop pointer of 0 is
                        ' reached after wrapping. A stop pointer not on the 8-byte grid from s is
                        ' never matched, and then all 40 bytes are sent.
                        If s >= c2 Then
                            s = 0
                            o2 = 0
                            o3 = 0
                        End If
                        If s = p Then
                            ' Length ends after the current record. For example, s = 100 and p =
                            ' 124 give records at 100, 108 and 116, and sendbufXLen = 12.
                            sendbufXLen = i + 3
                            Exit For
                        End If
                    Next
                End If

            Case "K"                             'IDG/IBG: Kalender
                BI_Cmd = 9
                ' 21 holidays, each with three records (day, month, year) at consecutive addresses
                ' from 608 (&H260): 63 records, 252 bytes.
                z = 21
                p = z * 3
                sendbufXLen = p * 4
                j = 1
                n = 608 'Feste Adresse im EEPROM für Kalender - Per IDG/IBG
                o2 = n Mod &H100
                o3 = n \ &H100
                For i = 1 To z
                    ' Slots past xFTagCnt are padded with &HFF, and holidays beyond the 21st are
                    ' not sent.
                    If i <= xFTagCnt Then
                        ' The stored strings are read as hex, so a day "25" is sent as BCD &H25.
                        stag = Val("&H" & xFTagBuf(i).xtag)
                        mo = Val("&H" & xFTagBuf(i).monat)
                        yr = Val("&H" & xFTagBuf(i).jahr)
                    Else
                        stag = &HFF
                        mo = &HFF
                        yr = &HFF
                    End If
                    sendbufX(j) = o2 : j = j + 1
                    sendbufX(j) = o3 : j = j + 1
                    sendbufX(j) = stag : j = j + 1
                    sendbufX(j) = &H0 : j = j + 1
                    IncrLoHi(o2, o3, 1)
                    sendbufX(j) = o2 : j = j + 1
                    sendbufX(j) = o3 : j = j + 1
                    sendbufX(j) = mo : j = j + 1
                    sendbufX(j) = &H0 : j = j + 1
                    IncrLoHi(o2, o3, 1)
                    sendbufX(j) = o2 : j = j + 1
                    sendbufX(j) = o3 : j = j + 1
                    sendbufX(j) = yr : j = j + 1
                    sendbufX(j) = &H0 : j = j + 1
                    IncrLoHi(o2, o3, 1)
                Next

            Case "L"                             'IDG/IBG: Zeitzonen
                BI_Cmd = 9
                k = 84
                sendbufXLen = k * 4
                ' block is 1-based while xZzoneBuf is 0-based. k is reused here for the zone
                ' number, after the frame length (84 records = 7 days × 3 intervals × 4 records)
                ' has already been set.
                k = xZzoneBuf(block - 1).zznr
                z = (k - 1) * 84 + &HED60    'IDG/IBG: 60768 .. 63288
                ' The limit allows zone numbers 1 to 31. Zone 2 gives z = 60852 = &HEDB4, so o2 =
                ' &HB4 and o3 = &HED.
                If z > 63288 Then RaiseError(100, "DALBEVIO.Build_BI_Command() - Overflow (0x" & Hex(z) & ") in command: '" & cmd & "'")
                o2 = z Mod &H100
                o3 = z \ &H100
                j = 1
                ' Day 7 is written first, at the zone's base address; days 1 to 6 follow in the
                ' second loop.
                stag = 7
                For i = 1 To 3
                    o1 = xZzoneBuf(block - 1).xtag(stag).intv(i).vonZeitHH
                    f1 = xZzoneBuf(block - 1).xtag(stag).intv(i).vonZeitMM
                    fh1 = xZzoneBuf(block - 1).xtag(stag).intv(i).bisZeitHH
                    fm1 = xZzoneBuf(block - 1).xtag(stag).intv(i).bisZeitMM
                    ' An all-zero interval is treated as unused, and an hour above 23 or minute
                    ' above 59 is rejected. Both are sent as &HFF in all four fields.
                    If (o1 = 0) And (f1 = 0) And (fh1 = 0) And (fm1 = 0) Then
                        o1 = &HFF
                        f1 = &HFF
                        fh1 = &HFF
                        fm1 = &HFF
                    ElseIf (o1 > &H17) Or (f1 > &H3B) Or (fh1 > &H17) Or (fm1 > &H3B) Then
                        o1 = &HFF
                        f1 = &HFF
                        fh1 = &HFF
                        fm1 = &HFF
                    Else
                        ' The Byte is turned into its decimal text and read back as hex, so 8:30
                        ' becomes hour &H08 and minute &H30.
                        o1 = Val("&H" & o1)
                        f1 = Val("&H" & f1)
                        fh1 = Val("&H" & fh1)
                        fm1 = Val("&H" & fm1)
                    End If
                    ' Each interval takes four consecutive addresses in this order: from-minute,
                    ' from-hour, to-minute, to-hour.
                    sendbufX(j) = o2 : j = j + 1
                    sendbufX(j) = o3 : j = j + 1
                    sendbufX(j) = f1 : j = j + 1
                    sendbufX(j) = &H0 : j = j + 1
                    IncrLoHi(o2, o3, 1)

                    sendbufX(j) = o2 : j = j + 1
                    sendbufX(j) = o3 : j = j + 1
                    sendbufX(j) = o1 : j = j + 1
                    sendbufX(j) = &H0 : j = j + 1
                    IncrLoHi(o2, o3, 1)

                    sendbufX(j) = o2 : j = j + 1
                    sendbufX(j) = o3 : j = j + 1
                    sendbufX(j) = fm1 : j = j + 1
                    sendbufX(j) = &H0 : j = j + 1
                    IncrLoHi(o2, o3, 1)

                    sendbufX(j) = o2 : j = j + 1
                    sendbufX(j) = o3 : j = j + 1
                    sendbufX(j) = fh1 : j = j + 1
                    sendbufX(j) = &H0 : j = j + 1
                    IncrLoHi(o2, o3, 1)
                Next
                ' Same interval encoding as day 7 above. stag is reused as the loop variable, and
                ' the address keeps rising from where day 7 ended.
                For stag = 1 To 6 Step 1
                    For i = 1 To 3
                        o1 = xZzoneBuf(block - 1).xtag(stag).intv(i).vonZeitHH
                        f1 = xZzoneBuf(block - 1).xtag(stag).intv(i).vonZeitMM
                        fh1 = xZzoneBuf(block - 1).xtag(stag).intv(i).bisZeitHH
                        fm1 = xZzoneBuf(block - 1).xtag(stag).intv(i).bisZeitMM
                        If (o1 = 0) And (f1 = 0) And (fh1 = 0) And (fm1 = 0) Then
                            o1 = &HFF
                            f1 = &HFF
                            fh1 = &HFF
                            fm1 = &HFF
                        ElseIf (o1 > &H17) Or (f1 > &H3B) Or (fh1 > &H17) Or (fm1 > &H3B) Then
                            o1 = &HFF
                            f1 = &HFF
                            fh1 = &HFF
                            fm1 = &HFF
                        Else
                            o1 = Val("&H" & o1)
                            f1 = Val("&H" & f1)
                            fh1 = Val("&H" & fh1)
                            fm1 = Val("&H" & fm1)
                        End If
                        sendbufX(j) = o2 : j = j + 1
                        sendbufX(j) = o3 : j = j + 1
                        sendbufX(j) = f1 : j = j + 1
                        sendbufX(j) = &H0 : j = j + 1
                        IncrLoHi(o2, o3, 1)

                        sendbufX(j) = o2 : j = j + 1
                        sendbufX(j) = o3 : j = j + 1
                        sendbufX(j) = o1 : j = j + 1
                        sendbufX(j) = &H0 : j = j + 1
                        IncrLoHi(o2, o3, 1)

                        sendbufX(j) = o2 : j = j + 1
                        sendbufX(j) = o3 : j = j + 1
                        sendbufX(j) = fm1 : j = j + 1
                        sendbufX(j) = &H0 : j = j + 1
                        IncrLoHi(o2, o3, 1)

                        sendbufX(j) = o2 : j = j + 1
                        sendbufX(j) = o3 : j = j + 1
                        sendbufX(j) = fh1 : j = j + 1
                        sendbufX(j) = &H0 : j = j + 1
                        IncrLoHi(o2, o3, 1)
                    Next
                Next

            Case "M"                             'IDG: Keygen aus OpenModus löschen
                BI_Cmd = &H14
                sendbufXLen = 16
                ' The encoded serial number is placed from byte 1, and the four open codes follow
                ' in bytes 5 to 8. Bytes 9 to 16 stay zero.
                Insert_DeviceSNr(BI_EncodeSerialNr(DeviceSNr), 1, sendbufX)
                sendbufX(5) = BI_CMD_TESTMODE_RDR_ON   'opencode1
                sendbufX(6) = BI_CMD_TESTMODE_RDR_ON   'opencode2
                sendbufX(7) = &HAB   'opencode3
                sendbufX(8) = &HCD   'opencode4
                sendbufX(9) = &H0

            Case "N"                             'IDG/IBG: Türstatus löschen, INITODN                       'ACM3: Türstatus löschen
                BI_Cmd = 8
                ' Four records at consecutive addresses from BI_CMD_SET_DOORSTATE_AC with high
                ' byte 0. Their data bytes are zero only because of the earlier Array.Clear.
                o2 = BI_CMD_SET_DOORSTATE_AC
                o3 = &H0
                sendbufXLen = 16
                For i = 1 To sendbufXLen Step 4
                    sendbufX(i + 0) = o2
                    sendbufX(i + 1) = o3
                    IncrLoHi(o2, o3, 1)
                Next

            Case "Q"                             '24c04: .. nur im Butler anwenden
                ' BI_Cmd is not assigned here and goes out as the &HFF default.
                sendbufXLen = 12
                sendbufX(1) = &HF
                sendbufX(5) = TYP_BUTLER_READER

            Case "R"                             'Bootzeiger löschen
                BI_Cmd = &H17
                ' Eight zero payload bytes.
                sendbufXLen = 8

            Case "T"                             'IAG komplette Eventqueue initialisieren
                BI_Cmd = &HA
                ' The start address is an offset from 768 scaled by block. At 32768 or more there
                ' is nothing left to request.
                s = 768 + block * BI_CMD_WRITE_IDG_PRODDATA
                z = s Mod &H100
                o2 = z
                z = s \ &H100
                o3 = z
                p = 32768 'Feste Größe des Eeprom: 0 ... 32767
                ' Unlike "I" and "W", there is no &H80 flag and no wrap; the read simply stops at
                ' the end of the 32768-byte space.
                If s >= p Then
                    sendbufXLen = 0   'nichts mehr tun, alle Historyvorgänge sind bekannt
                Else
                    sendbufXLen = 40
                    For i = 1 To sendbufXLen Step 4
                        sendbufX(i + 0) = o2
                        sendbufX(i + 1) = o3
                        sendbufX(i + 2) = &H0
                        sendbufX(i + 3) = &H0
                        IncrLoHi(o2, o3, 8)
                        s = 256 * o3 + o2
                        If s >= p Then
                            ' For example, s = 32752 gives records at 32752 and 32760. The next
                            ' address reaches 32768, so sendbufXLen = 8.
                            sendbufXLen = i + 3
                            Exit For
                        End If
                    Next
                End If

            Case "U"                             'IDG: Typen-Code lesen
                BI_Cmd = BI_CMD_READ_IDG_TYP
                ' Eighty-four zero payload bytes.
                sendbufXLen = 84

            Case "V"                             'BSL: Eingangstags löschen
                BI_Cmd = 8
                p = &H4C
                ' The constant TYP_BSL_PRO_20 serves as the byte count, so the record count is
                ' that value divided by 4, rounded up.
                sendbufXLen = TYP_BSL_PRO_20
                For i = 1 To sendbufXLen Step 4
                    sendbufX(i + 0) = p
                    sendbufX(i + 1) = &H0   'Alte Generationen = 0
                    sendbufX(i + 2) = &H0
                    sendbufX(i + 3) = &H0
                    p = p + 1
                    ' After the second record p is forced to &H28. The addresses run &H4C, &H4D,
                    ' then &H28, &H29 and onward.
                    If i = 5 Then p = &H28
                Next

            Case "W"                             'IAG: Journalinhalt löschen, Journalpointer setzen
                BI_Cmd = &HA
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                o2 = sendbuf(1)
                o3 = sendbuf(2)
                s = 256 * o3 + o2
                d = sendbuf(3)
                mo = sendbuf(4)
                p = 256 * mo + d
                ' Unlike "I", equal pointers always produce an empty frame; there is no block
                ' override.
                If s = p Then
                    sendbufXLen = 0   'nichts mehr tun, alle Vorgänge sind bekannt
                Else
                    sendbufXLen = 40
                    c2 = 28000  'Feste Größe des Eeprom: 0 ... 27930
                    For i = 1 To sendbufXLen Step 4
                        sendbufX(i + 0) = o2
                        sendbufX(i + 1) = &H80 + o3
                        sendbufX(i + 2) = &H0
                        sendbufX(i + 3) = &H0
                        IncrLoHi(o2, o3, 8)
                        s = 256 * o3 + o2
                        If s >= c2 Then
                            s = 0
                            o2 = 0
                            o3 = 0
                        End If
                        If s = p Then
                            sendbufXLen = i + 3
                            Exit For
                        End If
                    Next
                End If

            Case Chr(&HD0)                       'BSL: Kalender
                BI_Cmd = 9
                ' Same three-record holiday layout as "K", but with TYP_BSL_PRO_20 entries, so the
                ' frame length is that value × 12.
                n2 = TYP_BSL_PRO_20 'unbedingt max. Speicherplatz belegen!
                p = n2 * 3
                sendbufXLen = p * 4
                j = 1
                ' The base address here is &H2A0 (672), not the 608 used by "K".
                n = &H2A0   'Feste Adresse im EEPROM für Kalender - Per IDG/IBG
                o2 = n Mod &H100
                o3 = n \ &H100
                For i = 1 To n2
                    If i <= xFTagCnt Then
                        stag = Val("&H" & xFTagBuf(i).xtag)    'Mit Buchstabe ?
                        mo = Val("&H" & xFTagBuf(i).monat)
                        yr = Val("&H" & xFTagBuf(i).jahr)
                    Else
                        stag = &HFF
                        mo = &HFF
                        yr = &HFF
                    End If
                    sendbufX(j) = o2 : j = j + 1
                    sendbufX(j) = o3 : j = j + 1
                    sendbufX(j) = stag : j = j + 1
                    sendbufX(j) = &H0 : j = j + 1
                    IncrLoHi(o2, o3, 1)
                    sendbufX(j) = o2 : j = j + 1
                    sendbufX(j) = o3 : j = j + 1
                    sendbufX(j) = mo : j = j + 1
                    sendbufX(j) = &H0 : j = j + 1
                    IncrLoHi(o2, o3, 1)
                    sendbufX(j) = o2 : j = j + 1
                    sendbufX(j) = o3 : j = j + 1
                    sendbufX(j) = yr : j = j + 1
                    sendbufX(j) = &H0 : j = j + 1
                    IncrLoHi(o2, o3, 1)
                Next

            Case Chr(&HD1)                       'IDG/IBG: Prodcode löschen
                ' With no data, 16 records from address BI_CMD_WRITE_IDG_PRODDATA are zeroed. With
                ' data, each byte is written to the same address range instead.
                If Eprom_dLen = 0 Then
                    BI_Cmd = 8
                    o2 = BI_CMD_WRITE_IDG_PRODDATA
                    o3 = &H0
                    sendbufXLen = 64
                    For i = 1 To sendbufXLen Step 4
                        sendbufX(i + 0) = o2
                        sendbufX(i + 1) = o3
                        sendbufX(i + 2) = &H0
                        sendbufX(i + 3) = &H0
                        IncrLoHi(o2, o3, 1)
                    Next
                Else
                    BI_Cmd = 9
                    o2 = BI_CMD_WRITE_IDG_PRODDATA
                    o3 = &H0
                    ' The clamp changes the shared Eprom_dLen itself, so later readers of that
                    ' field also see at most 16.
                    If Eprom_dLen > 16 Then Eprom_dLen = 16
                    Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                    sendbufXLen = Eprom_dLen * 4
                    j = 1
                    For i = 1 To sendbufXLen Step 4
                        sendbufX(i + 0) = o2
                        sendbufX(i + 1) = o3
                        sendbufX(i + 2) = sendbuf(j)
                        sendbufX(i + 3) = &H0
                        j = j + 1
                        IncrLoHi(o2, o3, 1)
                    Next
                End If
            Case Else
                ' Unknown codes leave sendbufXLen at 0 and BI_Cmd at &HFF if RaiseError returns.
                RaiseError(100, "DALBEVIO.Build_BI_Command() - Command: '" & cmd & "' not found")

        End Select

    End Sub

End Class
