' Keeps a per-minute bitmap of weekly time zones loaded from quadalin.Zeitzonen and uses it, with
' holiday and vacation lookups, to switch the four relay outputs of I/O devices held in
' CONFIG.DeviceType records. Fill_ZZoneMinuten must have run before IsZZoneActive can report an
' active minute, and Get_KDS_IO_ZE_Zuordnung fills each device's ausgZZone table that
' Execute_IO_Action3 walks. Execute_IO_Action and Execute_IO_Action2 decode a device's raw status
' word into its eingang and ausgang flags. The first of them also compares the word with the
' previous one and, for each changed input, applies the linked actions from
' quadalin.IO_Device_Zuordnung. Every relay change goes through Set_Kds_Relais, which sends all
' four output states at once, and Get_IO_Description supplies the log labels.
Imports Microsoft.VisualBasic.Compatibility

Module KDS_MIO

    ''' <summary>
    ''' Minute bits are packed most significant first: minute offset 0 within a byte uses BIT_7, and
    ''' offset 7 uses BIT_0.
    ''' </summary>
    Private Const BIT_0 As Byte = &H1
    Private Const BIT_1 As Byte = &H2
    Private Const BIT_2 As Byte = &H4
    Private Const BIT_3 As Byte = &H8
    Private Const BIT_4 As Byte = &H10
    Private Const BIT_5 As Byte = &H20
    Private Const BIT_6 As Byte = &H40
    Private Const BIT_7 As Byte = &H80

    ''' <summary>
    ''' Indexed (zone, day, byte). Only zones 1..31, days 1..7 and bytes 1..180 are used. 180 bytes
    ''' * 8 bits = 1440 minutes, so minute 1439 lands in byte 180, bit BIT_0.
    ''' </summary>
    Private ZZoneMinuten(31, 7, 180) As Byte '-- max. = 32 Zeitzonen * 7 Tage * 24*60 Minuten / 8

    ''' <summary>
    ''' Fixed-length buffer that pads or cuts the device's DX_C3 text to 480 characters, the 8 slots
    ''' of 60 characters that Get_IO_Description cuts out.
    ''' </summary>
    Private s480 As New VB6.FixedLengthString(480)

    ''' <summary>
    ''' Returns True only when AnzahlEinträge is exactly 1 for this calendar and the date string
    ''' from DateToDB(). Any other count gives False, and so does a failed read, because the
    ''' function then exits without assigning a result.
    ''' </summary>
    Public Function IsFeiertagActive(ByVal FTagKalenderNr As Integer) As Boolean
        Dim bl As Boolean
        Dim IsActive As Boolean
        Dim err As Boolean
        Dim zFelder As Integer
        Dim xrows As Integer
        Dim AnzahlEinträge As Integer
        Dim Val(,) As String
        Dim Tabelle As String
        Dim felder As String
        Dim Bedingung As String
        Dim Sortierung As String

        Tabelle = "quadalin.Feiertage"
        zFelder = 1
        xrows = 1
        ReDim Val(xrows, zFelder)
        Dim dbdate As String = DateToDB()
        felder = "Datum"
        Bedingung = USINGX.using2S("where FTagKalenderNr=# and Datum = '#'", CStr(FTagKalenderNr), dbdate)
        Sortierung = ""
        bl = ReadXRowsXFields(Tabelle, felder, Bedingung, Sortierung, zFelder, xrows, Val, 100, IsActive, AnzahlEinträge, err, 0)
        If bl = False Then
            Val = Nothing
            Exit Function '--- Fehler beim Zugriff auf Datenbank ---
        End If
        '---IsActive Ja oder Nein abfragen---
        If AnzahlEinträge = 1 Then '--- Wenn Val() >0 == Ja
            IsFeiertagActive = True
        Else '--- Wenn Val() = 0 == Nein
            IsFeiertagActive = False
        End If

        Val = Nothing
    End Function

    ''' <summary>
    ''' Same pattern as IsFeiertagActive, but matches a vacation period whose DatumVon..DatumBis
    ''' range includes the DateToDB() date, with both ends inclusive; the database compares the
    ''' values as formatted by DateToDB().
    ''' </summary>
    Public Function IsFerienActive(ByVal FTagKalenderNr As Integer) As Boolean
        Dim bl As Boolean
        Dim IsActive As Boolean
        Dim err As Boolean
        Dim zFelder As Integer
        Dim xrows As Integer
        Dim AnzahlEinträge As Integer
        Dim Val(,) As String
        Dim Tabelle As String
        Dim felder As String
        Dim Bedingung As String
        Dim Sortierung As String

        Tabelle = "quadalin.Ferientage"
        zFelder = 2
        xrows = 1
        ReDim Val(xrows, zFelder)
        felder = "DatumVon,DatumBis"
        Dim dbdate As String = DateToDB()
        Bedingung = USINGX.using1I("where FTagKalenderNr=#", FTagKalenderNr)
        ' Both placeholders receive the same date, so a row must start on or before it and end on
        ' or after it.
        Bedingung += USINGX.using2S(" and ((DatumVon <= '#') and (DatumBis >= '#'))", dbdate, dbdate)
        Sortierung = ""
        bl = ReadXRowsXFields(Tabelle, felder, Bedingung, Sortierung, zFelder, xrows, Val, 100, IsActive, AnzahlEinträge, err, 0)
        If bl = False Then
            Val = Nothing
            Exit Function '--- Fehler beim Zugriff auf Datenbank ---
        End If
        '---IsActive Ja oder Nein abfragen---
        If AnzahlEinträge = 1 Then '--- Wenn Val() >0 == Ja
            IsFerienActive = True
        Else '--- Wenn Val() = 0 == Nein
            IsFerienActive = False
        End If

        Val = Nothing
    End Function

    ''' <summary>
    ''' Builds the minute bitmap for one zone (1..31) or, with -1, for all zones at once; any other
    ''' number, or a failed read, returns False. The affected part of ZZoneMinuten is cleared before
    ''' the database is read, so a failed load leaves those zones with no active minute rather than
    ''' their old content.
    ''' </summary>
    Public Function Fill_ZZoneMinuten(ByVal ZeitzonenNr As Integer) As Boolean
        Dim doWhere As String
        Dim xrows As Integer

        Fill_ZZoneMinuten = False '--- Loading failed ---
        If ZeitzonenNr = -1 Then
            Array.Clear(ZZoneMinuten, 0, ZZoneMinuten.Length)
            doWhere = "where ZeitzonenNr between 1 and 31"
            xrows = 31
        Else
            ' Zone 0 and numbers above 31 are rejected before anything is cleared.
            If ZeitzonenNr < 1 Or ZeitzonenNr > 31 Then Exit Function

            Dim Dk As Integer
            Dim Spte As Integer
            For Dk = 1 To 7
                For Spte = 1 To 180
                    ZZoneMinuten(ZeitzonenNr, Dk, Spte) = 0
                Next
            Next
            doWhere = "where ZeitzonenNr=" & ZeitzonenNr
            xrows = 1
        End If

        Dim Tabelle As String = "quadalin.Zeitzonen"
        Dim Felder As String = "ZeitzonenNr,ZeitenString"
        Dim Sortierung As String = "order by ZeitzonenNr"
        Dim zFelder As Integer = 2

        Dim Val(,) As String
        ReDim Val(xrows, zFelder)

        Dim xxx As Boolean
        Dim dbErr As Boolean
        Dim AnzahlEinträge As Integer
        ' Val is sized (xrows, zFelder): at most 31 rows, or 1 for a single zone. Column 1 is
        ' ZeitzonenNr and column 2 is ZeitenString.
        If ReadXRowsXFields(Tabelle, Felder, doWhere, Sortierung, zFelder, xrows, Val, 100, xxx, AnzahlEinträge, dbErr, 0) = False Then
            Val = Nothing
            Exit Function
        End If

        Dim i As Integer
        Dim zzNr As Integer
        Dim StrIO As String
        Dim Pos As Integer
        Dim TagIndex As Integer
        Dim Zone As Integer

        ' ZeitenString holds 7 days * 3 intervals of 8 characters (HHMMHHMM), 168 characters in
        ' all, read as day 1 interval 1..3, then day 2, up to day 7. Pos advances by 8 after every
        ' interval, used or not.
        For i = 1 To AnzahlEinträge
            zzNr = ONLINE1.valI(Val(i, 1))
            StrIO = Val(i, 2)
            Pos = 1
            For TagIndex = 1 To 7
                For Zone = 1 To 3
                    Dim xText As String = Mid(StrIO, Pos, 8)
                    ' A block equal to eight "0" characters built by FUNCTIONS.StringS marks an
                    ' unused interval and is skipped.
                    If xText <> FUNCTIONS.StringS("0", 8) Then
                        Dim hh1 As Integer = ONLINE1.valI(Mid(xText, 1, 2))
                        Dim mi1 As Integer = ONLINE1.valI(Mid(xText, 3, 2))
                        Dim hh2 As Integer = ONLINE1.valI(Mid(xText, 5, 2))
                        Dim mi2 As Integer = ONLINE1.valI(Mid(xText, 7, 2))
                        ' Start and end become minutes of the day; e.g. "07301215" gives 450 to
                        ' 735.
                        Dim spMin As Integer = hh1 * 60 + mi1
                        Dim bsMin As Integer = hh2 * 60 + mi2

                        Dim xSpte As Integer
                        Dim xBit As Integer
                        ' Both ends are inclusive, so 450..735 sets 286 bits. If the end lies
                        ' before the start, the loop does not run and the interval sets nothing.
                        For xMin As Integer = spMin To bsMin
                            ' Minute 450 gives byte 450\8+1 = 57 and offset 450 Mod 8 = 2, i.e.
                            ' BIT_5 of byte 57. Bits are only ORed in, so overlapping intervals
                            ' merge.
                            xSpte = xMin \ 8 + 1
                            xBit = xMin Mod 8
                            Select Case xBit
                                Case 0
                                    ZZoneMinuten(zzNr, TagIndex, xSpte) = ZZoneMinuten(zzNr, TagIndex, xSpte) Or BIT_7
                                Case 1
                                    ZZoneMinuten(zzNr, TagIndex, xSpte) = ZZoneMinuten(zzNr, TagIndex, xSpte) Or BIT_6
                                Case 2
                                    ZZoneMinuten(zzNr, TagIndex, xSpte) = ZZoneMinuten(zzNr, TagIndex, xSpte) Or BIT_5
                                Case 3
                                    ZZoneMinuten(zzNr, TagIndex, xSpte) = ZZoneMinuten(zzNr, TagIndex, xSpte) Or BIT_4
                                Case 4
                                    ZZoneMinuten(zzNr, TagIndex, xSpte) = ZZoneMinuten(zzNr, TagIndex, xSpte) Or BIT_3
                                Case 5
                                    ZZoneMinuten(zzNr, TagIndex, xSpte) = ZZoneMinuten(zzNr, TagIndex, xSpte) Or BIT_2
                                Case 6
                                    ZZoneMinuten(zzNr, TagIndex, xSpte) = ZZoneMinuten(zzNr, TagIndex, xSpte) Or BIT_1
                                Case 7
                                    ZZoneMinuten(zzNr, TagIndex, xSpte) = ZZoneMinuten(zzNr, TagIndex, xSpte) Or BIT_0
                            End Select
                        Next
                    End If
                    Pos = Pos + 8
                Next
            Next
        Next
        Val = Nothing
        Fill_ZZoneMinuten = True '--- Loading successful ---
    End Function

    ''' <summary>
    ''' Reads one bit for a zone, a day 1..7 (in Execute_IO_Action3, 7 also stands for holidays and
    ''' vacations) and a minute of the day 0..1439. The indices are not range-checked here, and a
    ''' zone that was never loaded reads as inactive.
    ''' </summary>
    Public Function IsZZoneActive(ByVal zzone As Integer, ByVal xTag As Integer, ByVal Minuten As Integer) As Boolean
        Dim xSpte As Integer
        Dim posBit As Integer
        Dim activ As Boolean

        ' Same byte/bit mapping as in Fill_ZZoneMinuten; e.g. minute 735 gives byte 92, offset 7,
        ' BIT_0.
        xSpte = Minuten \ 8 + 1
        posBit = Minuten Mod 8
        Select Case posBit
            Case 0
                activ = ((ZZoneMinuten(zzone, xTag, xSpte) And BIT_7) = BIT_7)
            Case 1
                activ = ((ZZoneMinuten(zzone, xTag, xSpte) And BIT_6) = BIT_6)
            Case 2
                activ = ((ZZoneMinuten(zzone, xTag, xSpte) And BIT_5) = BIT_5)
            Case 3
                activ = ((ZZoneMinuten(zzone, xTag, xSpte) And BIT_4) = BIT_4)
            Case 4
                activ = ((ZZoneMinuten(zzone, xTag, xSpte) And BIT_3) = BIT_3)
            Case 5
                activ = ((ZZoneMinuten(zzone, xTag, xSpte) And BIT_2) = BIT_2)
            Case 6
                activ = ((ZZoneMinuten(zzone, xTag, xSpte) And BIT_1) = BIT_1)
            Case 7
                activ = ((ZZoneMinuten(zzone, xTag, xSpte) And BIT_0) = BIT_0)
        End Select
        IsZZoneActive = activ
    End Function

    ''' <summary>
    ''' Fills io_xdev.ausgZZone(1..4) with the zone assigned to each output and resets statZZone to
    ''' 0, so Execute_IO_Action3 sends one command for each zone-driven output on its next
    ''' evaluation. Returns False only when the read fails, after both arrays were already cleared.
    ''' </summary>
    Public Function Get_KDS_IO_ZE_Zuordnung(ByRef io_xdev As CONFIG.DeviceType) As Boolean
        Array.Clear(io_xdev.ausgZZone, 0, io_xdev.ausgZZone.Length)    '--- Ausgänge ---
        Array.Clear(io_xdev.statZZone, 0, io_xdev.statZZone.Length)    '--- Ausgänge ---

        Dim Tabelle As String = "quadalin.IO_ZE_Device_Zuordnung"
        Dim Felder As String = "Ausgang,ZeitzonenNr"
        Dim Sortierung As String
        Dim doWhere As String
        ' Rows with ZeitzonenNr 0 are excluded, so an output without a zone keeps ausgZZone 0 and
        ' Execute_IO_Action3 ignores it.
        doWhere = "where O_DeviceNr=" & io_xdev.DeviceNr & " and ZeitzonenNr >0"
        Sortierung = "order by Ausgang"

        Dim zFelder As Integer = 2
        Dim xrows As Integer = 4
        Dim Val(,) As String
        ReDim Val(xrows, zFelder)

        Dim xxx As Boolean
        Dim dbErr As Boolean
        Dim AnzahlEinträge As Integer
        If ReadXRowsXFields(Tabelle, Felder, doWhere, Sortierung, zFelder, xrows, Val, 100, xxx, AnzahlEinträge, dbErr, 0) = False Then
            Val = Nothing
            Exit Function
        End If

        Dim i As Integer
        Dim akt As Integer
        Dim ze As Integer
        For i = 1 To AnzahlEinträge
            akt = ONLINE1.valI(Val(i, 1))
            ze = ONLINE1.valI(Val(i, 2))
            ' Output numbers outside 1..4 and zone numbers of 32 or more are dropped. If two rows
            ' name the same output, the later one in Ausgang order wins.
            If akt >= 1 And akt <= 4 AndAlso ze < 32 Then io_xdev.ausgZZone(akt) = ze
        Next
        Val = Nothing
        Get_KDS_IO_ZE_Zuordnung = True
    End Function

    ''' <summary>
    ''' Returns the label of one input (eingang &gt; 0 takes precedence) or one output. On first use
    ''' it loads the device's DX_C3 text from quadalin.Devices and keeps it in
    ''' io_xdev.IO_Description, so later calls on the same record skip the database.
    ''' </summary>
    Private Function Get_IO_Description(ByRef io_xdev As CONFIG.DeviceType, ByVal eingang As Integer, ByVal ausgang As Integer, ByRef DbError As Boolean) As String
        Dim selZ As String
        If io_xdev.IO_Description = "" Then
            Dim Felder As String = "DX_C3"
            Dim doWhere As String = "where DeviceNr=" & io_xdev.DeviceNr
            selZ = ONLINE1.Get_Field("quadalin.Devices", Felder, doWhere, DbError)
            ' Passing through s480 pads the text to 480 characters, so even an empty field leaves
            ' IO_Description non-empty and it is not read again.
            s480.Value = selZ
            io_xdev.IO_Description = s480.Value
        End If

        Dim po As Integer
        If eingang > 0 Then
            ' Inputs 1..4 start at characters 1, 61, 121 and 181; e.g. input 3 gives (3-1)*60+1 =
            ' 121.
            po = (eingang - 1) * 60 + 1 '--- Eingang ---
            selZ = Trim(Mid(io_xdev.IO_Description, po, 60))
            If selZ = "" Then
                ' An empty slot falls back to "E: n" when xLG_DB is 1 and to "I: n" otherwise;
                ' outputs use "A: n" or "O: n" the same way.
                If xLG_DB = 1 Then
                    selZ = "E: " & eingang
                Else
                    selZ = "I: " & eingang
                End If
            End If
            Get_IO_Description = selZ
        Else
            ' Outputs follow the inputs: output 1 gives (1+3)*60+1 = 241 and output 4 gives 421,
            ' so the last slot ends at character 480.
            po = (ausgang + 3) * 60 + 1 '--- Ausgang ---
            selZ = Trim(Mid(io_xdev.IO_Description, po, 60))
            If selZ = "" Then
                If xLG_DB = 1 Then
                    selZ = "A: " & ausgang
                Else
                    selZ = "O: " & ausgang
                End If
            End If
            Get_IO_Description = selZ
        End If
    End Function

    ''' <summary>
    ''' Sets or clears one output in o_xdev.ausgang and sends a telegram carrying all four output
    ''' states, so the other relays keep their current states. An ausgang outside 1..4 changes
    ''' nothing and resends the current pattern. The flag is updated even when the device is offline
    ''' and nothing is sent; the result is then False.
    ''' </summary>
    Private Function Set_Kds_Relais(ByRef o_xdev As CONFIG.DeviceType, ByVal ausgang As Integer, ByVal DoSetAction As Boolean) As Boolean
        Dim Msg As String = ""
        Dim setOK As Boolean

        '--- Aktionswert berechnen = Bit-Wert setzen aufgrund des Ausgangs auch INV (Invertierung) ---
        Dim RelNr As Integer
        Dim Flags As Integer

        ' Relay 1 maps to &H10 and each following relay doubles it: 2 is &H20, 3 is &H40, 4 is
        ' &H80. E.g. switching output 2 on while output 4 is on gives Flags = &H20 Or &H80 = &HA0.
        Dim iWert As Integer = &H10 '--- 00 01 00 00 ---
        For RelNr = 1 To 4
            If RelNr = ausgang Then
                If DoSetAction Then
                    Flags = Flags Or iWert
                    o_xdev.ausgang(RelNr) = True
                Else
                    o_xdev.ausgang(RelNr) = False
                End If
            Else
                If o_xdev.ausgang(RelNr) = True Then Flags = Flags Or iWert '--- Live-Status merken ---
            End If
            iWert = iWert * 2
        Next

        '--- DalbeVio-Telegramm senden ---
        If o_xdev.OnlineStatus = -1 Then
            ' Only an OnlineStatus of -1 leads to a send; any other value just logs the offline
            ' text from ONLINE1.lg(89).
            setOK = DC.Send_DalbeVio(o_xdev, "M", Flags, 2, Msg, False)
            '-- Set_KDS_Mio --
        Else
            Dim lName As String = LeserNameX(o_xdev)
            onlineF.AddToText(vbTab & USINGX.using1S(ONLINE1.lg(89), lName), 12, False, False)
            '-- Set_KDS_Mio: <Leser > ist OFFLINE --
        End If

        Set_Kds_Relais = setOK
    End Function

    ''' <summary>
    ''' Decodes the new status word stat1 against the previous word stat1x and updates
    ''' eingang/ausgang. For every input whose bit changed, it runs the actions linked to that
    ''' input. Unknown device types leave maxBitPos at 0, so no action is run.
    ''' </summary>
    Public Sub Execute_IO_Action(ByRef i_xdev As CONFIG.DeviceType, ByVal stat1 As Integer, ByVal stat1x As Integer)
        Dim bl As Boolean
        Dim e As Integer
        Dim err As Boolean
        Dim dbErr As Boolean
        Dim xxx As Boolean

        ' Equal words mean nothing changed, and the flags are not refreshed either.
        If stat1 = stat1x Then Exit Sub 'nichts verändert

        Dim i As Integer
        Dim iChanged(4) As Boolean
        Dim iCHanged_On(4) As Boolean
        Dim maxBitPos As Integer
        Dim Wert As Integer
        Dim nichts As Integer
        Dim xDeviceNummer As Integer
        Dim ioAusgang As Integer
        Dim a_Wert As Integer
        Dim lName As String
        Dim Msg As String
        Dim s As String
        Dim s240 As String
        Dim s22 As String

        Select Case i_xdev.DeviceTyp.Value
            ' Bits 0..3 are outputs 4..1 and bits 4..7 are inputs 4..1, both active high. E.g.
            ' stat1 = &H21 gives output 4 on and input 3 on.
            Case "12" 'io8v5
                For i = 4 To 1 Step -1
                    Wert = stat1 And &H1
                    i_xdev.ausgang(i) = (Wert = 1)
                    stat1 = stat1 \ 2
                Next
                ' stat1x is shifted past its four output bits so that its input bits line up with
                ' stat1 for the comparison.
                stat1x = stat1x \ 16
                For i = 4 To 1 Step -1
                    Wert = stat1 And &H1
                    Dim Wert_x As Integer = stat1x And &H1
                    If Wert <> Wert_x Then
                        iCHanged_On(i) = (Wert = 1)
                        iChanged(i) = True
                        ' This loop counts down from 4, so the first change found is the highest
                        ' changed input. The other types reach the same result by overwriting
                        ' maxBitPos while counting up.
                        If maxBitPos = 0 Then maxBitPos = i
                    End If
                    i_xdev.eingang(i) = (Wert = 1)
                    stat1 = stat1 \ 2
                    stat1x = stat1x \ 2
                Next
            ' A single input in bit 0, active low: a bit value of 0 means the input is on.
            Case "13" 'io1v5
                Wert = stat1 And &H1
                Dim Wert_x As Integer = stat1x And &H1
                If Wert <> Wert_x Then
                    iCHanged_On(1) = (Wert = 0)
                    iChanged(1) = True
                    maxBitPos = 1
                End If
                i_xdev.eingang(1) = (Wert = 0)
            Case "15" 'io4v5
                For i = 1 To 4
                    Wert = stat1 And &H1
                    Dim Wert_x As Integer = stat1x And &H1
                    If Wert <> Wert_x Then
                        iCHanged_On(i) = (Wert = 0)
                        iChanged(i) = True
                        maxBitPos = i
                    End If
                    i_xdev.eingang(i) = (Wert = 0)
                    stat1 = stat1 \ 2
                    stat1x = stat1x \ 2
                Next
            ' Bits 0..3 are inputs 1..4 (active low) and bits 4..7 are outputs 1..4 (active high).
            ' Only the inputs are compared with stat1x.
            Case "17" 'kds-mio
                For i = 1 To 4
                    Wert = stat1 And &H1
                    Dim Wert_x As Integer = stat1x And &H1
                    If Wert <> Wert_x Then
                        iCHanged_On(i) = (Wert = 0)
                        iChanged(i) = True
                        maxBitPos = i
                    End If
                    i_xdev.eingang(i) = (Wert = 0)
                    stat1 = stat1 \ 2
                    stat1x = stat1x \ 2
                Next
                For i = 1 To 4
                    Wert = stat1 And &H1
                    Dim Wert_x As Integer = stat1x And &H1
                    i_xdev.ausgang(i) = (Wert = 1)
                    stat1 = stat1 \ 2
                    stat1x = stat1x \ 2
                Next

        End Select
        If DebugOn Then
            Dim dbg As String = i_xdev.DeviceTyp.Value & "." & i_xdev.DeviceSNr.Value & " - Eingänge="
            For i = 1 To 4
                ' CInt(True) is -1 in Visual Basic, so Math.Abs turns each flag into 1 or 0,
                ' giving e.g. "Eingänge=1000".
                dbg &= Math.Abs(CInt(i_xdev.eingang(i)))
            Next
            dbg += " - Ausgänge="
            For i = 1 To 4
                dbg &= Math.Abs(CInt(i_xdev.ausgang(i)))
            Next
            onlineF.AddToText(dbg, 5, True, False)
        End If
        ' maxBitPos is the highest changed input, so the loop below never looks past it.
        If maxBitPos = 0 Then Exit Sub '--- kein sw.x-Input ---

        Dim Felder As String = "O_DeviceNr,Ausgang,Zeitdauer,Oeffner"
        Dim Sortierung As String = ""

        Dim j As Integer
        Dim zFelder As Integer = 4
        ' Room for four rows per active device. Val is reused for every changed input, and only
        ' rows 1..zrows of the current read are used.
        Dim xrows As Integer = MaxI(1, DEVICE1.ActiveDevices * 4)
        Dim Val(,) As String
        ReDim Val(xrows, zFelder)

        Dim Tabelle As String
        Dim zrows As Integer
        Dim doWhere As String
        Dim io_xdev_neu As CONFIG.DeviceType
        Dim io_xdev1 As CONFIG.DeviceType
        io_xdev_neu.Initialize()
        io_xdev1.Initialize()

        ' Each changed input is handled on its own; a failed read abandons all remaining inputs.
        For i = 1 To maxBitPos
            '-- SW.x==>IO-Geräte > NEU --
            If iChanged(i) = False Then Continue For '--- Input hat sich nicht verändert ---

            '-------------------------------------------------------------------------------------------------------------------------------------------
            Tabelle = "quadalin.IO_Device_Zuordnung"
            doWhere = "where I_DeviceNr=" & i_xdev.DeviceNr & " and Eingang=" & i
            '-------------------------------------------------------------------------------------------------------------------------------------------

            If ReadXRowsXFields(Tabelle, Felder, doWhere, Sortierung, zFelder, xrows, Val, 100, xxx, zrows, dbErr, 0) = False Then
                Val = Nothing
                Exit Sub ' Datenbankzugriff fehlgeschlagen
            End If

            For j = 1 To zrows
                xDeviceNummer = ONLINE1.valI(Val(j, 1))
                ioAusgang = ONLINE1.valI(Val(j, 2))
                a_Wert = ONLINE1.valI(Val(j, 3))
                Dim final As Boolean = (Val(j, 4) = "1")

                Dim Aktion As Integer = 0
                e = -1
                ' bl is True when the link should act as "on": an input turning on with Oeffner
                ' not "1", or an input turning off with Oeffner "1". Oeffner = "1" thus inverts
                ' the input.
                If iCHanged_On(i) Then
                    If final Then
                        bl = False
                    Else
                        bl = True
                    End If
                Else
                    If final Then
                        bl = True
                    Else
                        bl = False
                    End If
                End If

                ' When the target is the input device itself, e stays -1 and the result is written
                ' back to i_xdev; otherwise it goes to xDevice(e).
                If xDeviceNummer = i_xdev.DeviceNr Then
                    io_xdev_neu = i_xdev

                Else
                    e = Get_DeviceIndex(xDeviceNummer)
                    ' An index of 0 means the target is not among the active devices, so the
                    ' intended switch is only logged and the link is skipped. The logging uses a
                    ' freshly initialised record carrying just the DeviceNr, so Get_IO_Description
                    ' can load that device's labels.
                    If e = 0 Then
                        lName = DEVICE1.LeserNameX20(i_xdev)
                        s240 = Get_IO_Description(i_xdev, i, 0, err)
                        Msg = lName & " - " & s240

                        lName = DEVICE1.Get_LeserName(xDeviceNummer)

                        io_xdev_neu = io_xdev1
                        io_xdev_neu.DeviceNr = xDeviceNummer
                        If bl Then
                            s = " --> [+] --> "
                        Else
                            s = " --> [--] --> "
                        End If
                        s22 = Get_IO_Description(io_xdev_neu, 0, ioAusgang, err)
                        Msg = Msg & s & lName & " - " & s22
                        onlineF.AddToText(Msg, 9, False, False)
                        onlineF.AddToText(vbTab & USINGX.using1S(ONLINE1.lg(89), lName), 12, False, False)
                        '-- Sw.x == IO-Geräte: Empfänger <Leser > ist OFFLINE --
                        Continue For
                    Else
                        io_xdev_neu = xDevice(e)
                    End If
                End If

                ' Zeitdauer (a_Wert) selects the action: -3 off, -2 on, -1 toggle from the current
                ' output state, 0 on until the input goes back, and a positive value on for that
                ' many seconds, timed by Execute_IO_Action3.
                If bl Then
                    If a_Wert = -3 Then '--- Sofort Ausschalten ---
                        Aktion = -1
                    ElseIf a_Wert = -2 Then '--- Sofort Einschalten ---
                        Aktion = 1
                    ElseIf a_Wert = -1 Then '--- Toggeln ---
                        ' Toggling needs a valid output index to read the current state; otherwise
                        ' Aktion stays 0 and nothing is sent.
                        If ioAusgang >= 1 And ioAusgang <= 4 Then
                            If io_xdev_neu.ausgang(ioAusgang) Then
                                Aktion = -1
                            Else
                                Aktion = 1
                            End If
                        End If
                    ElseIf a_Wert = 0 Then '--- Dauerausgabe ---
                        Aktion = 1
                    Else
                        Aktion = 1
                        If ioAusgang >= 1 And ioAusgang <= 4 Then
                            io_xdev_neu.ausgZeit(ioAusgang) = a_Wert
                            ' The start time is stored with the duration; Execute_IO_Action3
                            ' switches the output off once the elapsed time reaches ausgZeit.
                            io_xdev_neu.TagesSek(ioAusgang) = ONLINE1.TimeToSeconds(nichts)
                        End If
                    End If
                Else
                    ' On the opposite edge only a permanent output (0) is switched off. The -3, -2
                    ' and -1 links are left alone, and timed outputs run out by themselves.
                    If a_Wert = -3 Then
                    ElseIf a_Wert = -2 Then
                    ElseIf a_Wert = -1 Then
                    ElseIf a_Wert = 0 Then '--- Dauerausgabe beenden ---
                        Aktion = -1
                    End If
                End If

                ' Aktion is 0 for no action, -1 for off and 1 for on; any non-zero Integer counts
                ' as True here.
                If Aktion Then
                    If Aktion = -1 Then
                        s = " --> [--] --> "
                    Else
                        s = " --> [+] --> "
                    End If
                    lName = DEVICE1.LeserNameX20(i_xdev)
                    s240 = Get_IO_Description(i_xdev, i, 0, err)
                    Msg = lName & " - " & s240
                    lName = DEVICE1.LeserNameX20(io_xdev_neu)
                    s22 = Get_IO_Description(io_xdev_neu, 0, ioAusgang, err)
                    Msg = Msg & s & lName & " - " & s22
                    onlineF.AddToText(Msg, 9, False, False)
                    Set_Kds_Relais(io_xdev_neu, ioAusgang, (Aktion = 1))

                    ' The relay state set by Set_Kds_Relais lives in io_xdev_neu. It is stored
                    ' back into its source record so that later toggles and timers see it.
                    If e = -1 Then '--- me ---
                        i_xdev = io_xdev_neu
                    Else
                        xDevice(e) = io_xdev_neu
                    End If
                    '-- Sw.x ==> IO-Geräte WAR --
                End If
            Next
        Next

        Val = Nothing
    End Sub

    ''' <summary>
    ''' Applies the same bit layouts as Execute_IO_Action, but has no previous word, so it detects
    ''' no change and triggers no linked action.
    ''' </summary>
    Public Sub Execute_IO_Action2(ByRef i_xdev As CONFIG.DeviceType, ByVal stat1 As Integer)
        Dim Wert As Integer
        Dim i As Integer

        Select Case i_xdev.DeviceTyp.Value
            Case "12" 'io8v5
                For i = 4 To 1 Step -1
                    Wert = stat1 And &H1
                    i_xdev.ausgang(i) = (Wert = 1)
                    stat1 = stat1 \ 2
                Next
                For i = 4 To 1 Step -1
                    Wert = stat1 And &H1
                    i_xdev.eingang(i) = (Wert = 1)
                    stat1 = stat1 \ 2
                Next
            Case "13" 'io1v5
                Wert = stat1 And &H1
                i_xdev.eingang(1) = (Wert = 0)
            Case "15" 'io4v5
                For i = 1 To 4
                    Wert = stat1 And &H1
                    i_xdev.eingang(i) = (Wert = 0)
                    stat1 = stat1 \ 2
                Next
            Case "17" 'kds-mio
                For i = 1 To 4
                    Wert = stat1 And &H1
                    i_xdev.eingang(i) = (Wert = 0)
                    stat1 = stat1 \ 2
                Next
                For i = 1 To 4
                    Wert = stat1 And &H1
                    i_xdev.ausgang(i) = (Wert = 1)
                    stat1 = stat1 \ 2
                Next
        End Select
        If DebugOn Then
            Dim dbg As String = i_xdev.DeviceTyp.Value & "." & i_xdev.DeviceSNr.Value & " - Eingänge="
            For i = 1 To 4
                dbg &= Math.Abs(CInt(i_xdev.eingang(i)))
            Next
            dbg += " - Ausgänge="
            For i = 1 To 4
                dbg &= Math.Abs(CInt(i_xdev.ausgang(i)))
            Next
            onlineF.AddToText(dbg, 5, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Runs per device to evaluate its time zones and output timers. Counter60kds marks every type
    ''' "17" device with DeviceVersion "?" so its zones are re-evaluated, and TagesWechselKds resets
    ''' their Wochentag to 0 so the day type is determined again. Both flags are cleared here, so
    ''' only the first call after a flag is raised applies it to all devices.
    ''' </summary>
    Public Sub Execute_IO_Action3(ByRef o_xdev As CONFIG.DeviceType)
        Dim passed As Boolean
        Dim i As Integer
        Dim s8 As String
        Dim s20 As String
        Dim s240 As String

        If Counter60kds = True Then
            Counter60kds = False

            For i = 1 To ActiveDevices
                If xDevice(i).DeviceTyp.Value = "17" Then xDevice(i).DeviceVersion = "?"
            Next

        End If

        If TagesWechselKds = True Then
            TagesWechselKds = False
            For i = 1 To ActiveDevices
                If xDevice(i).DeviceTyp.Value = "17" Then xDevice(i).Wochentag = 0
            Next
        End If

        Dim timeDiff As Integer
        Dim xxx As Integer
        Dim s4 As String

        Dim zeit As Integer = TimeToSeconds(xxx)
        ' Zone outputs are evaluated only while DeviceVersion is "?". Clearing it first makes this
        ' a one-time check until the mark is set again.
        If o_xdev.DeviceVersion = "?" Then
            o_xdev.DeviceVersion = ""
            For i = 1 To 4
                If o_xdev.ausgZZone(i) > 0 Then
                    ' Wochentag is computed once and kept for all outputs until it is reset.
                    ' Weekday gives Monday = 1 .. Sunday = 7; a vacation or holiday day of the
                    ' device's calendar gives 7, so such days use the zone's day-7 row. Vacations
                    ' are checked first, and without a calendar (0) no lookup is made.
                    If o_xdev.Wochentag = 0 Then
                        If o_xdev.FTagKalenderNr = 0 Then
                            o_xdev.Wochentag = Weekday(Now, FirstDayOfWeek.Monday)
                        ElseIf IsFerienActive(o_xdev.FTagKalenderNr) Then
                            o_xdev.Wochentag = 7 '-- Ferien-Wochentag --
                        ElseIf IsFeiertagActive(o_xdev.FTagKalenderNr) Then
                            o_xdev.Wochentag = 7 '-- Feiertag-Wochentag --
                        Else
                            o_xdev.Wochentag = Weekday(Now, FirstDayOfWeek.Monday)
                        End If
                    End If

                    ' xxx, as set by the TimeToSeconds call above, is passed as the minute index.
                    If IsZZoneActive(o_xdev.ausgZZone(i), o_xdev.Wochentag, xxx) Then
                        ' statZZone remembers the last state sent (1 on, -1 off, 0 after
                        ' Get_KDS_IO_ZE_Zuordnung). A command is therefore sent only when the zone
                        ' state differs, and the first evaluation after a reset always sends one.
                        If o_xdev.statZZone(i) <> 1 Then
                            o_xdev.statZZone(i) = 1
                            s8 = ONLINE1.lg(165) & ": " & o_xdev.ausgZZone(i)
                            s8 += " --> [+] --> "
                            s20 = LeserNameX20(o_xdev)
                            s240 = Get_IO_Description(o_xdev, 0, i, passed)
                            s4 = s8 & s20 & " - " & s240
                            onlineF.AddToText(s4, 9, False, False)
                            Set_Kds_Relais(o_xdev, i, True)
                        End If
                    Else
                        If o_xdev.statZZone(i) <> -1 Then
                            o_xdev.statZZone(i) = -1
                            s8 = ONLINE1.lg(165) & ": " & o_xdev.ausgZZone(i)
                            s8 += " --> [--] --> "
                            s20 = LeserNameX20(o_xdev)
                            s240 = Get_IO_Description(o_xdev, 0, i, passed)
                            s4 = s8 & s20 & " - " & s240
                            onlineF.AddToText(s4, 9, False, False)
                            Set_Kds_Relais(o_xdev, i, False)
                        End If
                    End If
                End If
            Next
        End If

        ' Output timers are checked on every call, independent of the "?" mark; an ausgZeit of 0
        ' means no timer is running.
        For i = 1 To 4
            If o_xdev.ausgZeit(i) <> 0 Then
                timeDiff = zeit - o_xdev.TagesSek(i)
                ' A start before midnight wraps. E.g. started at 86390 with ausgZeit 30, at zeit
                ' 20 the difference is 20 - 86390 + 86400 = 30, so the output switches off then.
                If timeDiff < 0 Then timeDiff += 86400 'UhrzeitSec kann nicht kleiner sein als TagesSk(i) --> wäre schon ausgeschaltet
                If timeDiff >= o_xdev.ausgZeit(i) Then
                    s8 = ONLINE1.lg(177) & ": " & o_xdev.ausgZeit(i) & " " & ONLINE1.lg(107)
                    s8 += " --> [--] --> "
                    s20 = LeserNameX20(o_xdev)
                    s240 = Get_IO_Description(o_xdev, 0, i, passed)
                    s4 = s8 & s20 & " - " & s240
                    onlineF.AddToText(s4, 9, False, False)
                    Set_Kds_Relais(o_xdev, i, False)
                    ' Clearing the duration stops the timer, so the off command is sent only once.
                    o_xdev.ausgZeit(i) = 0
                End If
            End If
        Next
    End Sub

End Module
