' Imports one block of card records read from a device into the database and lists each record in
' the cardreadF list view; callers send consecutive blocks, flagging the first and last. The first
' call resets module-level running totals and prepares the form. Every call cuts the card string
' into fixed-size records by device type. For each record it finds or creates the master record,
' reconciles the device rights (zone number) and the extended properties, and adds a list row. It
' commits once per block when anything was written. The last call shows the summary and sets
' cardreadF.Tag to "ok" only if the user confirms.
Option Strict Off
Option Explicit On

Partial Module STAMM1
    ''' <summary>
    ''' Returns True only when the block finished, including the summary on the last block. Every
    ''' early Exit Function leaves the default False: a load error, a size mismatch, a refused error
    ''' prompt, a refused duplicate prompt or a failed commit. xdev is only read here.
    ''' </summary>
    Public Function Insert_CardBlock(ByRef xdev As CONSTS.DeviceType, ByVal IsPdaHheld As Boolean, ByVal card As String, ByVal uid As String, ByVal IsFirstBlock As Boolean, ByVal IsLastBlock As Boolean, Optional ByVal lblPercent As Windows.Forms.Label = Nothing) As Boolean
        Dim n As Integer
        Dim row As Integer
        Dim mess As String
        Dim iBlock(,) As Byte
        Dim NrOfBlocks As Integer
        Dim blockl As Integer
        Dim percentOn As Boolean
        Dim lvItem As Windows.Forms.ListViewItem
        Dim kreadD As Boolean
        Dim zz As Integer
        Dim col As Integer

        Dim istr As String
        Dim istr1 As String
        Dim fehler As Boolean
        Dim AnzAdded As Integer
        Dim i As Integer
        Dim itemKey As String
        Dim j As Integer
        Dim trspIdx As Integer
        Dim SChl As Double
        Dim pinr As Double
        Dim SChlDb As Double
        Dim pinrDb As Double
        Dim changed As Boolean
        Dim deleted As Boolean
        Dim changed1 As Boolean
        Dim S1 As String
        Dim S2 As String
        Dim s1o As String
        Dim trspNr As String
        Dim userLevel As Integer
        Dim cb As Boolean
        Dim cx As Boolean
        Dim by As Boolean
        Dim dd As Boolean
        Dim db As Boolean
        Dim internKey As Integer
        Dim desc As String = ""
        Dim AnzUpdated As Integer
        Dim changed_kr As Boolean
        Dim changed_rr As Boolean
        Dim changedStamm As Boolean
        Dim anzPersU As Integer
        Dim AnzPersMax As Integer
        Dim AnzPers As Integer
        Dim key As String = ""
        Dim btnr_00 As Integer
        Dim btnrAlt As Integer
        Dim si1_00 As Integer
        Dim si2_00 As Integer
        Dim si1Db As Integer
        Dim si2Db As Integer
        Dim userLevelTrsp As Integer
        Dim mandantTrsp As Integer
        Dim ausweisNr As String = ""
        Dim bez As String = ""
        Dim stammBez As String = ""
        Dim bez1 As String
        Dim xDummy As String
        Dim xslNr As Integer
        Dim kreadDa As Boolean
        Dim keyTrsp As String
        Dim sourceDesc As String = ""
        Dim sourceLevel As Integer
        Dim devDummy1 As Integer
        Dim devDummy2 As Integer
        Dim dataDa As Boolean
        Dim flag As Boolean
        Dim trspDa As Boolean
        Dim dataD As Boolean
        Dim tsize As Integer
        Dim lenMax As Integer
        Dim imgNr As Integer
        Dim stext As String
        Dim key_rr As String = ""
        Dim tcol As Integer
        Dim nextCol As Integer

        ' A minimal array is allocated so iBlock exists even for an empty card string. NrOfBlocks
        ' then stays 0 and the record loop does not run.
        ReDim iBlock(1, 1)

        ' kreadD is not changed again in this function, so the later tests of Not kreadD depend
        ' only on IsInsertFromExcel.
        kreadD = True

        ' The Sum fields and keyTrspAdded are module-level and accumulate across calls until the
        ' last block reports them. Skipping IsFirstBlock on a new import would carry totals over
        ' from the previous one.
        If IsFirstBlock Then
            AnzAddedSum = 0
            AnzPersUSum = 0
            AnzUpdatedSum = 0
            NrOfBlocksAdded = 0
            keyTrspAdded = False

            ' The zone table must be loaded before any record is handled, because ZzoneDa is
            ' consulted per record below. On failure the transaction is rolled back and False is
            ' returned.
            If Not ZEITZONE1.Get_Zeitzonen_XX() Then
                DATABASE.Rollback()
                Exit Function
            End If

            ' c. kreadF aufbauen
            If Not cardreadF_loaded Then
                cardreadF.LoadForm()
            Else
                ' A reused form is hidden and its list and status text are cleared. The ItemExists
                ' duplicate checks below only see rows of the current import.
                With cardreadF
                    .Visible = False
                    .lvCardread.Clear(False)
                    .sb2.Items(0).Text = ""
                End With
            End If

            ' Tag stays "cancel" unless the user confirms the final summary, so the caller can
            ' read the outcome from the form.
            cardreadF.Tag = "cancel"
        End If

        ' The device type code picks the record layout flag. Codes are compared as text, for
        ' example "3C". Excel imports and unlisted codes set no flag, so they use the 6-byte
        ' layout unless IsPdaHheld is set.
        If IsInsertFromExcel = False Then
            Select Case xdev.DeviceTyp.Value
                Case "15"
                    db = True
                Case "16"
                    cx = True
                Case "20", "21", "22"
                    dd = True
                Case "32", "34", "36", "3C", "3E", "3F"
                    by = True
                Case "40", "41", "42", "49", "4B", "4D", "4F"
                    dd = True
            End Select
        End If

        ' Each character of card holds one byte value, read back with Asc below.
        lenMax = Len(card)

        ' Transponder auf Cyber-Butler Standard umbasteln
        If cx And lenMax = 32000 Then
            ' A cx card of exactly 32000 characters switches to cb mode. There each character is
            ' one record, and the record's zero-based position is the transponder number.
            cx = False
            cb = True

            ' xslNr is the next index already present in the database: the last four hex digits of
            ' what Get_NextOrEqualTrspSNr returns for start index 0. An empty result gives 32001,
            ' which is above every index 0..31999 of the block. A value of 32000 or more aborts
            ' with False.
            istr = Get_NextOrEqualTrspSNr(TTYP_BUTLER, hex0(0, 8), fehler)
            If fehler Then
                Exit Function
            End If

            If istr = "" Then
                xslNr = 32001
            Else
                xslNr = valHexStrI(Right(istr, 4))
                If xslNr >= 32000 Then
                    MsgBoxDbg("INDEX-OVERFLOW.!" & vbCrLf & desc & ": 0A." & hex0(xslNr, 8), MsgBoxStyle.Exclamation, "")
                    Exit Function
                End If
            End If

            ' In cb mode records carry no type byte, so the type key, description and image are
            ' fixed for every record.
            key_rr = TTYP_BUTLER
            key = AddHk(key_rr)

            desc = xTransponderDesc(5)
            imgNr = 11
            tsize = 1
            tcol = 1
        Else
            ' Layouts: 21 bytes with the zone at byte 17 for PDA, db, cx and by; 19 bytes with the
            ' zone at byte 19 for dd; otherwise 6 bytes with the zone at byte 6. A dd device with
            ' IsPdaHheld gets the 21-byte layout because this branch is tested first.
            If IsPdaHheld Or db Or cx Or by Then
                tsize = 21
                tcol = 17

            Else

                If dd Then
                    tsize = 19
                    tcol = 19
                Else
                    tsize = 6
                    tcol = 6
                End If

            End If
        End If

        ' Block-Aufteilung
        If lenMax > 0 Then

            ' Modulo-Test
            If lenMax Mod tsize Then
                ' The length must be an exact multiple of the record size. For example, 42
                ' characters with tsize 21 pass and 43 do not; a mismatch returns False.
                MsgBoxDbg("GET_TRANSPONDER: MOD-ERROR", MsgBoxStyle.Critical, "")
                Exit Function
            End If

            ' iBlock is used 1-based in both dimensions, leaving row 0 and column 0 unused. With
            ' lenMax 42 and tsize 21, character 22 lands in iBlock(2, 1).
            NrOfBlocks = lenMax \ tsize
            ReDim iBlock(NrOfBlocks, tsize)

            i = 0
            ' Here row walks character offsets 1, 1+tsize, and so on, while i counts the record
            ' number.
            For row = 1 To lenMax Step tsize
                i = i + 1
                For j = 0 To tsize - 1
                    iBlock(i, j + 1) = Asc(Mid(card, row + j, 1))
                Next j
            Next row
        End If

        ' The progress label is used only when there are records and a label was passed.
        If NrOfBlocks > 0 Then
            If Not lblPercent Is Nothing Then
                percentOn = True
                lblPercent.Text = using1I("( # % )", 0)
                lblPercent.Visible = True
                lblPercent.Refresh()
                ELS4_FCT.DoEvents(False)
            End If
        End If

        ' From here on row is the record number, 1..NrOfBlocks.
        For row = 1 To NrOfBlocks

            ' DoEvents keeps the UI responsive during long imports.
            ELS4_FCT.DoEvents(False)

            kreadDa = True

            If percentOn Then
                ' The label changes only when the whole-number percentage changes. With 7 records,
                ' row 1 gives 14, row 2 gives 28 and row 7 gives 100. At 100 the code calls
                ' pause(200) instead of DoEvents.
                zz = (row * 100) \ NrOfBlocks

                If zz <> blockl Then
                    blockl = zz
                    lblPercent.Text = using1I("( # % )", zz)
                    lblPercent.Refresh()

                    If zz = 100 Then
                        pause(200)
                    Else
                        ELS4_FCT.DoEvents(False)
                    End If
                End If
            End If

            If cb Then
                ' The transponder number is the zero-based record index as 8 hex digits, so record
                ' 1 becomes index 0. A byte equal to N_TTYP_UNDEFINIERT skips the record entirely.
                trspIdx = row - 1
                trspNr = hex0(trspIdx, 8)
                keyTrsp = AddHk(trspNr)
                If iBlock(row, 1) = N_TTYP_UNDEFINIERT Then Continue For

                ' The byte is split into zone number (value \ 8) and mode (low 3 bits). For
                ' example, 26 gives zone 3 and mode 2, so si2_00 becomes &H80000000. Modes 1..4
                ' with zone 0 use zone 32.
                btnr_00 = iBlock(row, 1) \ 8
                si2_00 = 0

                Select Case iBlock(row, 1) And 7
                    Case 1
                        If btnr_00 = 0 Then btnr_00 = 32
                    Case 2
                        If btnr_00 = 0 Then btnr_00 = 32
                        si2_00 = &H80000000
                    Case 3
                        If btnr_00 = 0 Then btnr_00 = 32
                        si2_00 = &H40000000
                    Case 4
                        If btnr_00 = 0 Then btnr_00 = 32
                        si2_00 = &H20000000
                    Case Else
                        ' In modes 0 and 5..7 the zone always ends up 0. A nonzero zone is
                        ' cleared. With zone 0, the record is handled only when a database
                        ' transponder exists at exactly this index: xslNr is re-queried once
                        ' trspIdx passes it, and lower indices are skipped. The overflow here only
                        ' shows a message, and since every index stays below xslNr, all later
                        ' records are skipped.
                        If btnr_00 = 0 Then
                            If trspIdx > xslNr Then
                                istr = Get_NextOrEqualTrspSNr(TTYP_BUTLER, hex0(trspIdx, 8), fehler)
                                If fehler Then
                                    Exit Function
                                End If

                                If istr = "" Then
                                    xslNr = 32001
                                Else
                                    xslNr = valHexStrI(Right(istr, 4))
                                    If xslNr >= 32000 Then
                                        MsgBoxDbg("INDEX-OVERFLOW.!" & vbCrLf & desc & ": 0A." & hex0(xslNr, 8), MsgBoxStyle.Exclamation, "")
                                    End If
                                End If
                            End If
                            If trspIdx < xslNr Then
                                Continue For
                            End If
                        Else
                            btnr_00 = 0
                        End If
                End Select
            Else

                ' The first byte, as two hex digits, is the type key that selects the description
                ' and image. STAMMTYP_04, "05" and unknown types clear kreadDa, so they are only
                ' listed and never written.
                key_rr = hex0(iBlock(row, 1), 2)
                key = AddHk(key_rr)
                Select Case key_rr
                    Case "00"
                        desc = xTransponderDesc(1)
                        imgNr = 7
                    Case "01"
                        desc = xTransponderDesc(2)
                        imgNr = 8
                    Case "02"
                        desc = xTransponderDesc(3)
                        imgNr = 9
                    Case "03"
                        desc = xTransponderDesc(4)
                        imgNr = N_TTYP_BUTLER
                    Case STAMMTYP_04, "05"
                        desc = LG(561)
                        imgNr = 6
                        kreadDa = False
                    Case TTYP_BUTLER
                        desc = xTransponderDesc(5)
                        imgNr = 11
                    Case TTYP_HITAG_S
                        desc = xTransponderDesc(6)
                        imgNr = N_TTYP_HITAG_S
                    Case TTYP_EM_1
                        desc = xTransponderDesc(7)
                        imgNr = 13
                    Case TTYP_EM_2
                        desc = xTransponderDesc(8)
                        imgNr = 14
                    Case Else
                        desc = LG(562)
                        imgNr = 4
                        kreadDa = False
                End Select
                trspNr = ""
                ' Bytes 2..5 form the 8-hex-digit transponder number; for example 0x12, 0x34,
                ' 0x00, 0xFF give "123400FF".
                For j = 2 To 5
                    trspNr = trspNr & hex0(iBlock(row, j), 2)
                Next j
                keyTrsp = AddHk(trspNr)

                If IsPdaHheld Or db Or cx Or by Or dd Then

                    ' Extended layouts carry the user level in byte 6. Bytes 7..11 give pinr, and
                    ' bytes from index N_TTYP_HITAG_S through 16 give SChl. Each byte becomes two
                    ' decimal digits, so bytes 1,2,3,4,5 give "0102030405".
                    userLevel = iBlock(row, 6)
                    S1 = ""
                    For j = 7 To 11
                        If iBlock(row, j) = N_TTYP_UNDEFINIERT Then
                            S1 = S1 & N_TTYP_UNDEFINIERT
                        Else
                            S1 = S1 & str0(iBlock(row, j), 2)
                        End If
                    Next j
                    ' An all-undefined text counts as 0, and a zero pinr is replaced by the fixed
                    ' default below.
                    If S1 = "255255255255255" Then S1 = "0"
                    pinr = CDbl(S1)
                    If pinr = 0 Then pinr = CDbl("0101030000")

                    S1 = ""
                    For j = N_TTYP_HITAG_S To 16
                        If iBlock(row, j) = N_TTYP_UNDEFINIERT Then
                            S1 = S1 & N_TTYP_UNDEFINIERT
                        Else
                            S1 = S1 & str0(iBlock(row, j), 2)
                        End If
                    Next j
                    ' Same rule as for pinr: an all-undefined or zero SChl falls back to its fixed
                    ' default.
                    If S1 = "255255255255255" Then S1 = "0"
                    SChl = CDbl(S1)

                    If SChl = 0 Then SChl = CDbl("3112992350")

                    ' dd devices without PDA build the 8-digit hex status from byte 17, four zeros
                    ' and byte 18. The other extended layouts take bytes 18..21.
                    If dd And Not IsPdaHheld Then
                        S1 = hex0(iBlock(row, 17), 2) & StringS("0", 4) & hex0(iBlock(row, 18), 2)
                    Else

                        S1 = ""
                        For j = 18 To 21
                            S1 = S1 & hex0(iBlock(row, j), 2)
                        Next j
                    End If

                    ' si1_00 keeps everything but the first two hex digits, and si2_00 keeps only
                    ' those two. For example, "80123456" gives si1_00 from "00123456" and si2_00
                    ' from "80000000".
                    s1o = S1
                    S2 = S1
                    For j = 1 To 2
                        Mid(s1o, j, 1) = "0"
                    Next j
                    si1_00 = valHexStrI(s1o)

                    For j = 3 To 8
                        Mid(S2, j, 1) = "0"
                    Next j
                    si2_00 = valHexStrI(S2)
                    ' With USE_FBSQL, &H80000000 is replaced by &H81000000 before it is compared
                    ' with or written to the database.
                    If DATABASE.USE_FBSQL AndAlso si2_00 = &H80000000 Then
                        si2_00 = &H81000000
                    End If
                End If
                ' The zone number sits at column tcol of the record.
                btnr_00 = iBlock(row, tcol)
            End If

            ' Zone values above 32 become 0. Below, 0 means existing rights for this device are
            ' removed and no new rights are created.
            If btnr_00 > 32 Then btnr_00 = 0
            Select Case btnr_00

                Case 0
                Case 1 To 32

                    ' A missing zone 1..32 gets a placeholder zone inserted and is marked in
                    ' ZzoneDa, so later records do not insert it again. keyTrspAdded forces the
                    ' commit even when no person changed. Failure rolls back and returns False.
                    If Not ZEITZONE1.ZzoneDa(btnr_00) Then
                        If ZEITZONE1.Insert_Zeitzone_Dummy(btnr_00, uid, False) Then
                            ZEITZONE1.ZzoneDa(btnr_00) = True
                            keyTrspAdded = True
                        Else
                            DATABASE.Rollback()
                            Exit Function
                        End If
                    End If

                Case Else
                    kreadDa = False
            End Select

            ' Per-record reset. trspDa marks an error. AnzPers records the outcome: 1 unchanged, 2
            ' rights changed, 3 newly added, 4 only properties updated. btnrAlt of -1 means no
            ' existing rights.
            trspDa = False
            AnzPers = 1
            btnrAlt = -1
            If kreadDa Then
                ' K. suchen
                If Get_StammInfo("", key, keyTrsp, internKey, ausweisNr, bez, stammBez, changedStamm, mandantTrsp) Then
                    'Stamm Transponder

                    flag = Check_Stamm_Gueltig(internKey, fehler)
                    ' A lookup error from the validity check marks the record as failed. flag is
                    ' passed on to the rights calls.
                    If fehler Then
                        trspDa = True
                    End If
                    If Get_Device_Rechte(internKey, xdev.DeviceNr, btnrAlt) Then

                        ' Existing rights are touched only when the zone differs. Zone 0 deletes
                        ' them only for Excel imports or when flag is True; otherwise the record
                        ' stays unchanged.
                        If btnrAlt <> btnr_00 Then

                            deleted = False
                            changed = False
                            changed1 = False

                            If btnr_00 = 0 Then
                                dataDa = IsInsertFromExcel Or flag
                                If dataDa Then
                                    dataDa = Delete_Device_Rechte(internKey, xdev.DeviceNr, uid, xdev.DeviceMndt, False, flag, True, False, deleted)
                                    If Not dataDa Then
                                        trspDa = True
                                    End If

                                End If

                            Else
                                dataDa = Insert_Device_Rechte(internKey, xdev.DeviceNr, btnr_00, uid, xdev.DeviceMndt, False, True, flag, False, changed, changed1)
                                If Not dataDa Then
                                    trspDa = True
                                End If
                            End If
                            ' Only reported changes count: the master record is stamped as changed
                            ' and anzPersU is raised once.
                            If dataDa And (deleted Or changed Or changed1) Then
                                Update_StammAenderung(internKey, uid, False)
                                anzPersU = anzPersU + 1
                                AnzPers = 2
                            End If
                        End If

                    Else

                        ' Without existing rights, only a nonzero zone inserts rights; zone 0
                        ' leaves the record unchanged.
                        If btnr_00 > 0 Then ' Neu
                            dataDa = Insert_Device_Rechte(internKey, xdev.DeviceNr, btnr_00, uid, xdev.DeviceMndt, False, True, flag, False, changed, changed1)
                            If Not dataDa Then
                                trspDa = True
                            End If
                            If dataDa And (changed Or changed1) Then
                                Update_StammAenderung(internKey, uid, False)
                                anzPersU = anzPersU + 1
                                AnzPers = 2
                            End If
                        End If
                    End If

                Else
                    ' Unknown transponder: the master count is taken before inserting. A count
                    ' equal to MAX_PERSON still passes and leads to MAX_PERSON+1 entries; a larger
                    ' count shows the limit message and marks an error.
                    AnzPersMax = Get_Count("domtronic.Stamms", "", 0, fehler)
                    If fehler Then
                        trspDa = True

                    ElseIf AnzPersMax > MAX_PERSON Then
                        mess = LG(14) & vbCrLf
                        mess = mess & using1I(LG(15), AnzPersMax) & vbCrLf
                        mess = mess & using1I(LG(16), MAX_PERSON)
                        MsgBoxDbg(mess, MsgBoxStyle.Exclamation, "")
                        trspDa = True

                    End If

                    If Not trspDa Then
                        ' userLevel is whatever the layout decoding set. The 6-byte layout never
                        ' assigns it in this call, so it is 0 there.
                        If Insert_Stamm_Dummy(userLevel, "00", key, keyTrsp, "", "", "", "", "", "", uid, xdev.DeviceMndt, internKey, False) Then
                            ' The new record is read back to obtain internKey and the display
                            ' name. Rights for a new entry use flag True.
                            If Get_StammInfo("", key, keyTrsp, internKey, ausweisNr, bez, stammBez, changedStamm, mandantTrsp) Then
                                If btnr_00 > 0 Then
                                    flag = True

                                    dataDa = Insert_Device_Rechte(internKey, xdev.DeviceNr, btnr_00, uid, xdev.DeviceMndt, True, True, flag, False, changed, changed1)
                                    If Not dataDa Then
                                        trspDa = True
                                    End If

                                    ' The insert result is replaced by its change flags. A new
                                    ' entry counts as added only if rights were changed, or if the
                                    ' zone is 0.
                                    dataDa = changed Or changed1
                                Else
                                    dataDa = True
                                End If
                                If dataDa Then
                                    AnzAdded = AnzAdded + 1
                                    AnzPers = 3
                                End If
                            End If
                        Else
                            trspDa = True
                        End If
                    End If

                End If

                If Not trspDa Then
                    ' Transponder-Eigenschaften auf Anordnung zu PDA abgleichen

                    If IsPdaHheld Or db Or cx Or by Or dd Or cb Then
                        ' Defaults apply when no property row exists. Outside cb mode a full kr
                        ' update is then written with changed_rr False; in cb mode nothing is
                        ' written.
                        dataD = False
                        changed_kr = True
                        changed_rr = True

                        If Get_Device_Rechte_OEM(internKey, xdev.DeviceNr, userLevelTrsp, pinrDb, SChlDb, si1Db, si2Db) Then
                            ' cb records carry no property bytes, so the stored values are copied
                            ' in. Only si2_00, taken from the record's low three bits, can then
                            ' differ.
                            If cb Then
                                userLevel = userLevelTrsp
                                pinr = pinrDb
                                SChl = SChlDb
                                si1_00 = si1Db
                            End If

                            ' An undefined user level byte keeps the stored level: level 1 for
                            ' types "00" and TTYP_HITAG_S, level 0 for type "01". Other
                            ' combinations keep the undefined value, which then differs and
                            ' triggers an update.
                            If userLevelTrsp = 1 And userLevel = N_TTYP_UNDEFINIERT Then
                                Select Case key_rr
                                    Case "00", TTYP_HITAG_S
                                        userLevel = 1
                                End Select
                            End If
                            If userLevelTrsp = 0 And userLevel = N_TTYP_UNDEFINIERT Then
                                Select Case key_rr
                                    Case "01"
                                        userLevel = 0
                                End Select
                            End If

                            ' For by devices si1 always comes from the database, so changed_rr is
                            ' False for them.
                            If by Then
                                si1_00 = si1Db
                            End If

                            changed_kr = Not (userLevelTrsp = userLevel And pinrDb = pinr And SChlDb = SChl And si2Db = si2_00)
                            changed_rr = Not (si1Db = si1_00)
                            ' dataD True means nothing differs and the update is skipped.
                            dataD = Not (changed_kr Or changed_rr)

                        Else
                            changed_rr = False
                            If cb Then
                                dataD = True
                            End If

                        End If
                        If Not dataD Then
                            ' Both the old and new values are passed, with flags telling which
                            ' group changed.
                            dataDa = Update_Device_Rechte_OEM(internKey, xdev.DeviceNr, userLevelTrsp, pinrDb, SChlDb, si2Db, userLevel, pinr, SChl, si1_00, si2_00, uid, xdev.DeviceMndt, changed_kr, changed_rr, False)
                            If Not dataDa Then
                                trspDa = True
                            End If

                            If dataDa Then
                                ' The record counts as updated only if nothing else happened to
                                ' it, so it is not counted twice.
                                If AnzPers = 1 Then
                                    Update_StammAenderung(internKey, uid, False)
                                    AnzUpdated = AnzUpdated + 1
                                    AnzPers = 4
                                End If
                            End If

                        End If

                    End If
                End If


                ' Any per-record error asks whether to continue, with No as the default. No rolls
                ' back the whole block and returns False; Yes goes on, and the record may still be
                ' listed.
                If trspDa Then
                    mess = LG(563) & vbCrLf
                    mess = mess & LG(564)
                    If MsgBoxDbg(mess, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                        DATABASE.Rollback()
                        Exit Function
                    End If
                End If

                ' Row visibility: Excel imports list only changed records. Otherwise, with a
                ' client selection, the device and transponder must belong to the selected client
                ' or pass Check_MandantenStamm. Then either a nonzero zone or a change is
                ' required, so an unchanged record with zone 0 is hidden.
                If IsInsertFromExcel Then
                    dataDa = AnzPers <> 1
                Else
                    If mandant.MandantSel Then
                        dataDa = xdev.DeviceMndt = mandant.MandantNr And mandantTrsp = mandant.MandantNr
                        If Not dataDa Then
                            If MANDANT1.Check_MandantenStamm(internKey, mandantTrsp, mandant.MandantNr, fehler) Then dataDa = Not fehler
                        End If
                    Else
                        dataDa = True
                    End If
                    If dataDa Then
                        dataDa = kreadD Or AnzPers <> 1
                    End If
                    If dataDa Then
                        dataDa = btnr_00 > 0
                        If Not dataDa Then dataDa = AnzPers <> 1
                    End If
                End If

                If dataDa Then
                    ' Once the list holds MAX_CARDREAD_ITEMS rows, further records are still
                    ' written to the database but not listed. The final summary then switches to
                    ' the information-only message.
                    dataDa = cardreadF.lvCardread.ListItems.Count < MAX_CARDREAD_ITEMS
                End If
                If dataDa Then

                    ' The key combines type key, transponder number and device number, so one
                    ' transponder read by two devices gives two rows. For a duplicate key, No
                    ' returns False at once and Yes skips this record. The text is fixed German or
                    ' English, chosen by xLG_PG.
                    itemKey = using2S("T-#.#", key_rr, trspNr) & "." & xdev.DeviceNr
                    If cardreadF.lvCardread.ItemExists(itemKey) Then

                        istr = using2S(LG(573), key_rr, trspNr) & vbCrLf
                        Select Case xLG_PG
                            Case 1
                                istr1 = "Schlüssel ist in Auflistung nicht eindeutig"
                            Case Else
                                istr1 = "Key is not unique in collection"
                        End Select

                        istr = istr & using2S(LG(574), 35602, istr1) & vbCrLf & vbCrLf
                        istr = istr & LG(575)
                        If MsgBoxDbg(istr, MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                            Exit Function
                        Else
                            Continue For
                        End If
                    End If


                    lvItem = cardreadF.lvCardread.ListItems.Add(itemKey, stammBez, imgNr)

                    ' The item index is used as the row number for xSubItems.
                    col = lvItem.Index

                    ' Columns 1..3 hold the device description, device number and reader number.
                    ' Column 4 shows "old / new" zone, so btnrAlt -1 with zone 5 shows "--" before
                    ' the slash. Tag keeps the new zone as text.
                    cardreadF.lvCardread.xSubItems(col, 1) = xdev.DeviceDesc
                    cardreadF.lvCardread.xSubItems(col, 2) = CStr(xdev.DeviceNr)
                    cardreadF.lvCardread.xSubItems(col, 3) = xdev.LeserNr

                    If btnr_00 = 0 Then
                        xDummy = "--"
                    Else
                        xDummy = strSpace(btnr_00, 2)
                    End If

                    If btnrAlt = -1 Then
                        bez1 = "--"
                    Else
                        bez1 = strSpace(btnrAlt, 2)
                    End If
                    cardreadF.lvCardread.xSubItems(col, 4) = using2S("# / #", bez1, xDummy)
                    lvItem.Tag = CStr(btnr_00)

                    ' DBA users see the raw key and description in column 5, and the client number
                    ' in column 6 under MANDANTEN_VERSION. The four property columns are filled
                    ' only when the header count is exactly nextCol + 4.
                    If UserIsDBA Then
                        cardreadF.lvCardread.xSubItems(col, 5) = key_rr & "." & trspNr & " (" & desc & ")"

                        If MANDANTEN_VERSION Then
                            cardreadF.lvCardread.xSubItems(col, 6) = CStr(mandantTrsp)
                            nextCol = 7
                        Else
                            nextCol = 6
                        End If

                        If cardreadF.lvCardread.ColumnHeaders.Count = nextCol + 4 Then
                            If Not (IsPdaHheld Or db Or cx Or by Or dd Or cb) Then
                                For j = 1 To 4
                                    cardreadF.lvCardread.xSubItems(col, nextCol) = ".........."
                                    nextCol = nextCol + 1
                                Next j

                            Else

                                ' The mode text depends on type and user level. "!" around the
                                ' text marks a level that differs from the stored one.
                                Select Case key_rr
                                    Case "00"
                                        If userLevel = 0 Then
                                            S1 = LG(1165)
                                            S1 = "Passw.-Mode"
                                        ElseIf userLevel = 1 Then
                                            S1 = LG(1166)
                                            S1 = "Crypt.-Mode"
                                        Else
                                            S1 = ".........."
                                        End If
                                        If userLevelTrsp <> userLevel Then
                                            istr = "!" & S1 & "!"
                                        Else
                                            istr = S1
                                        End If

                                    Case "01"
                                        If userLevel = 0 Then
                                            S1 = "Auth.-Mode"
                                        Else
                                            S1 = ".........."
                                        End If
                                        If userLevelTrsp <> userLevel Then
                                            istr = "!" & S1 & "!"
                                        Else
                                            istr = S1
                                        End If

                                    Case TTYP_HITAG_S
                                        If userLevel = 0 Then
                                            S1 = "Public-Mode"
                                        ElseIf userLevel = 1 Then
                                            S1 = "Auth.-Mode"

                                        Else
                                            S1 = ".........."
                                        End If
                                        If userLevelTrsp <> userLevel Then
                                            istr = "!" & S1 & "!"
                                        Else
                                            istr = S1
                                        End If

                                    Case Else
                                        istr = ".........."
                                End Select
                                cardreadF.lvCardread.xSubItems(col, nextCol) = istr
                                nextCol = nextCol + 1
                                ' cb rows show two placeholder columns and then the status text.
                                ' "!" marks a difference in either status value.
                                If cb Then
                                    For j = 1 To 2
                                        cardreadF.lvCardread.xSubItems(col, nextCol) = ".........."
                                        nextCol = nextCol + 1
                                    Next j

                                    stext = SB_ZM_RD.Build_SBytes(si2_00, si1_00, "..........", False)
                                    If si1Db <> si1_00 Or si2Db <> si2_00 Then
                                        istr = "!" & stext & "!"
                                    Else
                                        istr = stext
                                    End If
                                    cardreadF.lvCardread.xSubItems(col, nextCol) = istr
                                Else

                                    ' pinr and SChl are formatted through ShortDateTimeDblToDb and
                                    ' then DateTimeDbToGr. "!" marks a value that differs from the
                                    ' stored one.
                                    istr = DATE_CHK.ShortDateTimeDblToDb(pinr)
                                    istr1 = DATABASE.DateTimeDbToGr(istr)
                                    If pinrDb <> pinr Then
                                        istr = "!" & istr1 & "!"
                                    Else
                                        istr = istr1
                                    End If
                                    cardreadF.lvCardread.xSubItems(col, nextCol) = istr
                                    nextCol = nextCol + 1

                                    istr = DATE_CHK.ShortDateTimeDblToDb(SChl)
                                    istr1 = DATABASE.DateTimeDbToGr(istr)
                                    If SChlDb <> SChl Then
                                        istr = "!" & istr1 & "!"
                                    Else
                                        istr = istr1
                                    End If
                                    cardreadF.lvCardread.xSubItems(col, nextCol) = istr
                                    nextCol = nextCol + 1

                                    istr1 = SB_ZM_RD.Build_SBytes(si2_00, si1_00, "..........", False)
                                    If si1Db <> si1_00 Or si2Db <> si2_00 Then
                                        istr = "!" & istr1 & "!"
                                    Else
                                        istr = istr1
                                    End If
                                    cardreadF.lvCardread.xSubItems(col, nextCol) = istr
                                End If

                            End If
                        End If

                    End If

                End If

            Else
                ' Records of unknown or non-readable types are only listed, still subject to the
                ' row limit. Nothing is written to the database.
                dataDa = cardreadF.lvCardread.ListItems.Count < MAX_CARDREAD_ITEMS
                If dataDa Then

                    ' Types STAMMTYP_04 and "05" take their name and level from the device lookup,
                    ' falling back to the LG(565) text. Other types show their type description as
                    ' the name.
                    If key_rr = STAMMTYP_04 Or key_rr = "05" Then
                        If Not DEVICE1.Get_DeviceInfo("", key, keyTrsp, sourceLevel, sourceDesc, stammBez, devDummy1, devDummy2) Then
                            stammBez = using2S(LG(565), key_rr, trspNr)
                        End If
                    Else
                        stammBez = desc
                    End If

                    itemKey = using2S("T-#.#", key_rr, trspNr) & "." & xdev.DeviceNr
                    If cardreadF.lvCardread.ItemExists(itemKey) Then
                        istr = using2S(LG(573), key_rr, trspNr) & vbCrLf
                        Select Case xLG_PG
                            Case 1
                                istr1 = "Schlüssel ist in Auflistung nicht eindeutig"
                            Case Else
                                istr1 = "Key is not unique in collection"
                        End Select

                        istr = istr & using2S(LG(574), 35602, istr1) & vbCrLf & vbCrLf
                        istr = istr & LG(575)
                        If MsgBoxDbg(istr, MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                            Exit Function
                        Else
                            Continue For
                        End If
                    End If


                    ' These rows always use image 1, whatever imgNr was set to.
                    lvItem = cardreadF.lvCardread.ListItems.Add(itemKey, stammBez, 1)

                    col = lvItem.Index

                    If key_rr = STAMMTYP_04 Or key_rr = "05" Then
                        ' A nonzero source level is shown instead of the device description;
                        ' otherwise the description gets a "( ? )" suffix.
                        If sourceLevel <> 0 Then
                            cardreadF.lvCardread.xSubItems(col, 1) = LG(169) & ": " & sourceLevel
                        Else
                            cardreadF.lvCardread.xSubItems(col, 1) = xdev.DeviceDesc & " ( ? )"
                        End If
                        cardreadF.lvCardread.xSubItems(col, 2) = CStr(xdev.DeviceNr)
                        cardreadF.lvCardread.xSubItems(col, 3) = xdev.LeserNr
                        cardreadF.lvCardread.xSubItems(col, 4) = using1I("-- / --", btnr_00)
                    Else

                        cardreadF.lvCardread.xSubItems(col, 1) = xdev.DeviceDesc
                        cardreadF.lvCardread.xSubItems(col, 2) = CStr(xdev.DeviceNr)
                        cardreadF.lvCardread.xSubItems(col, 3) = xdev.LeserNr
                        cardreadF.lvCardread.xSubItems(col, 4) = using1I("?? / ##", btnr_00)

                    End If

                    If UserIsDBA Then
                        cardreadF.lvCardread.xSubItems(col, 5) = key_rr & "." & trspNr & " (" & desc & ")"
                    End If

                End If
            End If

        Next row


        ' The commit runs only when this block wrote something. A failed commit rolls back, skips
        ' the totals and returns False. A block with no writes neither commits nor rolls back.
        If (anzPersU > 0 Or AnzAdded > 0 Or AnzUpdated > 0 Or keyTrspAdded) AndAlso Not DATABASE.Commit() Then
            DATABASE.Rollback()
        Else
            ' The block's counts are added to the running totals. NrOfBlocksAdded sums record
            ' counts, so blocks of 3 and 4 records give 7.
            AnzPersUSum = AnzPersUSum + anzPersU
            AnzAddedSum = AnzAddedSum + AnzAdded
            AnzUpdatedSum = AnzUpdatedSum + AnzUpdated
            NrOfBlocksAdded = NrOfBlocksAdded + NrOfBlocks


            ' Intermediate blocks return True so the caller can send the next one.
            If Not IsLastBlock Then


                Insert_CardBlock = True
            Else
                ' Reaching MAX_CARDREAD_ITEMS sets n to -1 and jumps straight to the
                ' information-only statistic. Tag then stays "cancel".
                n = cardreadF.lvCardread.ListItems.Count
                dataDa = n < MAX_CARDREAD_ITEMS

                If dataDa Then
                    ' Lesestatistik
                    cardreadF.sb2.Items(0).Text = using1I(LG(76), n)
                Else
                    n = -1
                    GoTo Statistic
                End If

                ' An empty list shows only an information message. The function still returns True
                ' with Tag "cancel".
                If n = 0 Then
                    If IsInsertFromExcel Or Not kreadD Then
                        istr = LG(863)

                        MsgBox1(istr, MsgBoxStyle.Information, "")
                        GoTo goOut
                    Else
                        istr = LG(566)
                        MsgBox1(istr, MsgBoxStyle.Information, "")
                        GoTo goOut
                    End If
                End If

                ' Excel imports report the listed count and totals and ask for confirmation; Yes
                ' sets Tag to "ok".
                If IsInsertFromExcel Or Not kreadD Then


                    If n = 1 Then
                        istr = LG(864) & vbCrLf

                    Else

                        istr = using1I(LG(865), n) & vbCrLf

                    End If


                    istr = istr & using1I(LG(569), AnzPersUSum) & vbCrLf

                    If AnzAddedSum > 0 Then
                        istr = istr & using1I(LG(570), AnzAddedSum) & vbCrLf
                    End If


                    istr = istr & vbCrLf
                    If n = 1 Then
                        istr = istr & LG(866)
                    Else
                        istr = istr & LG(867)
                    End If
                    If MsgBox1(istr, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then
                        GoTo goOut

                    End If
                    cardreadF.Tag = "ok"
                    GoTo goOut
                End If

Statistic:
                ' The statistic reports the total records read, persons changed, and updated and
                ' added entries when above zero.
                If NrOfBlocksAdded = 1 Then
                    istr = LG(567) & vbCrLf

                Else

                    istr = using1I(LG(568), NrOfBlocksAdded) & vbCrLf
                End If

                istr = istr & using1I(LG(569), AnzPersUSum)
                If AnzUpdatedSum > 0 Then
                    istr = istr & vbCrLf & using1I(LG(1168), AnzUpdatedSum)
                End If
                If AnzAddedSum > 0 Then
                    istr = istr & vbCrLf & using1I(LG(570), AnzAddedSum)
                End If

                ' With the row limit reached, the message is only informational. Otherwise the
                ' user is asked, and Yes sets Tag to "ok".
                If n = -1 Then
                    MsgBox1(istr, MsgBoxStyle.Information, "")
                    GoTo goOut
                Else
                    istr = istr & vbCrLf & vbCrLf

                    If n = 1 Then
                        istr = istr & LG(571)
                    Else
                        istr = istr & LG(572)
                    End If

                    If MsgBox1(istr, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then
                        cardreadF.Tag = "ok"
                    End If
                End If
goOut:
                ' True is returned whatever the user answered. The answer is visible only through
                ' cardreadF.Tag.
                Insert_CardBlock = True
            End If


        End If


    End Function

End Module
