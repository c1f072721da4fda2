' Keeps the card master table quadalin.Stamms and the two card list views in step.
' CheckIfEqualCardNr finds a card number that is not yet in use. Insert_Stamm_Dummy uses it while
' it builds and inserts a new master row. Insert_Stamm_lv12 and Refresh_Stamm_lv12 each read one
' row of quadalin.VStamms by StammNr and write its name, icon, colour and column texts into a pair
' of list items, one in each list. KartenName and its variants build the bracketed display names
' used in messages and journal texts, and Load_Picture loads an image into two picture boxes.
Partial Module STAMM1
    '*****************************************************************************************
    '
    '-------------inserted 111002-------------------------------------------
    '
    '
    '-----------------------------------------------------------------------
    '
    '****************************************************************************
    Public Function CheckIfEqualCardNr(ByVal KartenNr As String, _
                                       ByRef DbError As Boolean) As String
        '
        Dim Dummy As String
        ' Returns a card number that no row of quadalin.Stamms holds yet, starting from KartenNr.
        ' It returns "" when the input is rejected, when no free variant exists or when the lookup
        ' fails; DbError tells the last case apart from the others.
        Dim n As String
        '
        DbError = False '** initialize **
        '** first reduce length to max 20 chars
        If Len(KartenNr) > 20 Then
            ' The input is cut to 20 characters first, so the EXTERN_KOMGEH length check below is
            ' applied to the cut value.
            n = Left(KartenNr, 20)
        Else
            n = KartenNr
        End If
        '
        '*11/17** added
        '
        If EXTERN_KOMGEH Then
            '------------------------------------------
            ' KartenNummer  muß folgende Bedingungen
            '   erfüllen, sonst wird sie als ungültig
            '   zurückgesetzt und kbzr="" zurückgegeben.
            '       - numerisch
            '       - Länge <=6
            '       - >0 (anhand des Integerwertes geprüft)
            '------------------------------------------
            If Len(n) > 6 Then Return ""
            If Not IsNumeric(n) Then Return ""
            '
            Dim d As Integer
            ' valI turns the text into an integer, so leading zeros disappear: "0042" becomes 42
            ' and is stored back as "42", while "000" gives 0 and is rejected.
            d = valI(n)
            If d = 0 Then
                Return ""
            Else
                n = CStr(d)
            End If
        End If
        '
        '** and then search the first available nr starting from there
        Do
            ' The loop ends as soon as the looked-up value differs from n, which is taken to mean
            ' that n is free.
            Dummy = Get_Field("quadalin.Stamms", "KartenNr", "where KartenNr=" & AddHk(n), DbError, False)
            If DbError Then Return ""
            ' When n is taken, an "x" is appended and the lookup repeats. For example, if "123"
            ' and "123x" both exist, the result is "123xx". In EXTERN_KOMGEH mode a taken number
            ' is never varied and gives "".
            If Dummy <> n Then Exit Do
            '
            If EXTERN_KOMGEH Then Return ""
            '
            n = n & "x"
            ' A 20-character limit bounds the loop. For example, an 18-character number that is
            ' already taken, with its "x" form also taken, reaches 20 characters on the next try
            ' and fails on the one after that.
            If Len(n) > 20 Then Return ""
        Loop
        '
        Return n
        '
    End Function
    '
    '********************************************************************************************
    Public Function Get_TrspndrStammNr(ByVal tTyp As String, ByVal tSNr As String, _
                                       ByRef DbError As Boolean) As Integer
        ' Returns the StammNr of the row whose TransponderTyp and TransponderSNr match.
        ' Insert_Stamm_Dummy uses it to recover the number of an existing row after the insert
        ' reports one.
        Dim Dummy As Integer
        Dim Field As String
        Dim Where As String
        '
        Field = "StammNr"
        '
        Where = using2S("where TransponderTyp=# and TransponderSNr=#", AddHk(tTyp), AddHk(tSNr))
        '
        Dummy = Get_Result("quadalin.Stamms", Field, Where, DbError)
        Return Dummy
    End Function
    '********************************************************************************************
    Public Function Insert_Stamm_Dummy(tMode As Integer, sTyp As String, tTyp As String, ByRef tSNr As String, _
                                       xName As String, Vorname As String, _
                                       f1 As String, f2 As String, f3 As String, ByRef kbzr As String, _
                                       uid As String, DeviceMndt As Integer, _
                                       ByRef StammNr As Integer, DoCommit As Boolean) As Boolean
        '
        Dim DbError As Boolean
        ' Inserts a new master row for a card and returns True on success. StammNr, tSNr and kbzr
        ' are passed ByRef and are rewritten with the values actually stored. Any failure goes to
        ' Error_Exit, so the function returns its default False.
        Dim Dummy As String
        Dim tSNr1S As String
        Dim cbIndex1S As String
        Dim w1 As Boolean = Nothing
        Dim crdinit As String
        Dim loggedon As String
        Dim E As Integer
        '
        '*6.1.0 added
        '*
        Dim w2 As Boolean
        Dim cbDum1S As String
        '
        Dim flgindex As Boolean
        Dim indexNr As Integer
        '
        Dim BVorname As String
        Dim BXName As String
        Dim cardTyp As String
        '
        cbVonBisInfo = "" '* 01
        '
        StammNr = Get_NextFreeStammNr(DoCommit, DbError)
        ' A StammNr of 0 is treated as a failure in the same way as a database error.
        If DbError Or StammNr = 0 Then Return False
        '
        '** for dummy accounts even for tmode=1 the
        '** immediate insert mode will be used
        '
        cardTyp = Mid(AddHk(tTyp), 2, 2)
        ' AddHk is applied before Mid. Both substrings start at the second character of AddHk's
        ' result: two characters give the card type and eight give the serial.
        tSNr1S = Mid(AddHk(tSNr), 2, 8)
        ' An undefined card type has no real serial. The serial is replaced by the new StammNr
        ' formatted to 8 characters, and the dummy flag column gets "1".
        w1 = cardTyp = TTYP_UNDEFINIERT
        If w1 Then
            cbDum1S = "1,"
            tSNr1S = str0(StammNr, 8)
        Else
            cbDum1S = "0,"
        End If
        '
        tSNr = AddHk(tSNr1S)
        '
        BXName = CheckSql(xName, True)
        ' Without a name, the row is named after its transponder, as "<cardTyp>.<serial>".
        If BXName = "" Then BXName = cardTyp & "." & tSNr1S
        '
        BVorname = CheckSql(Vorname, True)
        If kbzr <> "" Then
            ' kbzr is replaced by a free card number. It can come back as "", in which case
            ' EncloseOrNull at the KartenNr position decides what is stored.
            kbzr = CheckIfEqualCardNr(kbzr, DbError)
            If DbError Then GoTo Error_Exit
        End If
        '
        crdinit = CheckSql(uid, True)
        ' crdinit is also written directly between quotes in the value list, so it goes through
        ' CheckSql here first.
        If crdinit = "" Then crdinit = "<?>"
        '
        If StrEqual(crdinit, bediener) Then
            ' The "logged on as" text is stored only when the given user differs from the operator
            ' who is logged on.
            loggedon = ""
        Else
            loggedon = CheckSql(using1S(LG(576), crdinit), True)
        End If
        '
        If PRO_TRSMODE_INTELLIGENT AndAlso cardTyp = TTYP_HITAG_S AndAlso tMode = 1 Then
            '** HITAG-S: check if it is an indexed card
            cbIndex1S = CStr(-1)
            ' In intelligent mode a HITAG-S card gets index -1. It still counts as indexed, so a
            ' journal entry is written after the insert.
            flgindex = True
        ElseIf PRO_TRSMODE_INDIZIERT AndAlso cardTyp = TTYP_HITAG_S AndAlso tMode = 1 Then
            '*7-07 added
            indexNr = Get_NextFreeStammIndexNr(True, DbError)
            If DbError Then GoTo Error_Exit
            ' Get_NextFreeStammIndexNr reports that no index is left by returning -1. The message
            ' shows 32000 as the limit, and nothing is inserted.
            If indexNr = -1 Then
                '** problem: overflow of indexNr - get out of here
                Dummy = using1I(LG(1390), 32000)
                Dummy = Format2(LG(1262), Dummy)
                MsgBoxDbg(Dummy, MsgBoxStyle.Exclamation, "")
                '*7-08 added
                GoTo Error_Exit
            Else
                '
                cbIndex1S = CStr(indexNr)
                flgindex = True
            End If
            '
        ElseIf cardTyp = TTYP_BUTLER Then
            ' A butler card's serial is read as hexadecimal and must lie between 1 and 31990. For
            ' example, "00000010" gives 16 and is accepted, while "00000000" gives 0 and is
            ' refused with a message.
            E = valHexStrI(tSNr1S)
            If E < 1 OrElse E > 31990 Then
                '** invalid SNr for a butler card
                Dummy = LG(1323) & "! - " & LG(550) & ": " & cardTyp & "." & tSNr1S
                Dummy = Format2(LG(1262), Dummy)
                MsgBoxDbg(Dummy, MsgBoxStyle.Exclamation, "")
                GoTo Error_Exit
            End If
            '
            tMode = N_TTYP_UNDEFINIERT '** avoid inserting the constant value TTYP_UNDEFINIERT in field ST_T2
            ' Butler cards and the fallback branch below store "null" as the index, so flgindex
            ' stays False and no journal entry is written for them.
            cbIndex1S = "null"
        Else
            Select Case cardTyp
                Case "00", "01", TTYP_HITAG_S
                    ' For types "00", "01" and HITAG-S, only the value -1 is replaced. Any other
                    ' tMode, such as 1, is stored unchanged.
                    If tMode = -1 Then
                        tMode = N_TTYP_UNDEFINIERT '** avoid inserting the constant value TTYP_UNDEFINIERT in field ST_T2
                    End If
                Case Else
                    tMode = N_TTYP_UNDEFINIERT '** avoid inserting the constant value TTYP_UNDEFINIERT in field ST_T2
            End Select
            cbIndex1S = "null"
        End If
        '
        Dummy = StammNr & ","
        '
        Dummy = Dummy & AddHk(sTyp) & ","
        Dummy = Dummy & AddHk(cardTyp) & ","
        Dummy = Dummy & AddHk(tSNr1S) & ","
        Dummy = Dummy & EncloseOrNull(kbzr) & ","
        Dummy = Dummy & AddHk(BXName) & ","
        Dummy = Dummy & AddHk(BVorname) & ","
        Dummy = Dummy & EncloseOrNull(f1) & ","
        Dummy = Dummy & EncloseOrNull(f2) & ","
        Dummy = Dummy & EncloseOrNull(f3) & ","
        Dummy = Dummy & "null,"
        Dummy = Dummy & "date(now(*)),"
        Dummy = Dummy & "null,"
        Dummy = Dummy & "null,"
        Dummy = Dummy & "null,"
        Dummy = Dummy & "null,"
        Dummy = Dummy & "null,"
        Dummy = Dummy & "null,"
        ' cbDum1S already ends with its comma, so none is added here.
        Dummy = Dummy & cbDum1S
        Dummy = Dummy & Convert_DateTime(GU_VON) & ","
        Dummy = Dummy & Convert_DateTime(GU_BIS) & ","
        Dummy = Dummy & "0,"
        Dummy = Dummy & "0,"
        '
        Dummy = Dummy & tMode & "," '** ST_S2= tpSpecial/tpTimed
        Dummy = Dummy & cbIndex1S & "," '** ST_T2= Gültigkeit in Tagen
        Dummy = Dummy & "0,"
        Dummy = Dummy & "null,"
        Dummy = Dummy & "null,null,null,null,"
        Dummy = Dummy & "null,null,"
        Dummy = Dummy & EncloseOrNull(loggedon) & "," '** fr when logged on crdinit ..."
        Dummy = Dummy & "now(*),'" & crdinit & "',"
        '
        Dummy = Dummy & DeviceMndt
        '
        Dim table As String
        table = "quadalin.Stamms"
        '
        Dim e1 As String
        ' The insert has no column list, so the values above must follow the column order of
        ' quadalin.Stamms exactly. Adding, removing or reordering a value shifts every later
        ' column.
        e1 = using2S("insert into # values(#)", table, Dummy)
        '
        '*6.1.0 added
        '
        Dim crp As String
        ' crp labels the insert for SQL_ExecInsertStatement. It names the card by StammNr, because
        ' no card number is passed.
        crp = KartenName(StammNr, "", BXName)
        '
        If Not SQL_ExecInsertStatement( _
            TBL_STAMMSATZ, "", _
            crp, _
            e1, -196, w2, crdinit, DeviceMndt, DoCommit) Then GoTo Error_Exit
        '
        If w2 Then
            ' w2 is set by SQL_ExecInsertStatement. When it is True, StammNr is re-read by
            ' transponder type and serial, so the caller receives the number of that row rather
            ' than the number reserved above.
            StammNr = Get_TrspndrStammNr(cardTyp, tSNr1S, DbError)
            If DbError Then GoTo Error_Exit
        Else
            '** only write a stammhistory entry if the card is not already
            '** in StammHistory - even if it is zipped / if it has not been
            '** restored from StammHistoryX, the transponder once in StammHistory
            '** has to be reused!
            If Not w1 Then Write_StammHistory_X(StammNr, crdinit, DoCommit)
        End If
        '
        If flgindex Then
            ' The journal text is the card name, limited to 20 characters, followed by LG(1376).
            crp = NameVorname(BXName, BVorname)
            '
            crp = KartenName20(StammNr, kbzr, crp) & " : " & LG(1376)
            '
            If PRO_TRSMODE_INDIZIERT Then
                ' The index is shown one-based here, so indexNr 0 appears as 1. Insert_Stamm_lv12
                ' uses the same +1 offset.
                crp = Format2(crp, using1I(LG(1374), indexNr + 1))
            End If
            Write_Journal("U", TBL_STAMMSATZ, "", crp, _
                          crdinit, DeviceMndt, DoCommit)
        End If
        '
        Insert_Stamm_Dummy = True
        ' Only this path sets the result to True.
        Exit Function
        '
Error_Exit:
        ' Error_Exit returns False without undoing any of the steps that ran before the jump.
        Exit Function
        '
    End Function
    '*7-08 added
    '*********************************************************************
    Public Function Insert_Stamm_lv12(lv1 As skctrl4.ctrl_lv, lv2 As skctrl4.ctrl_lv, ByVal StammNr As Integer) As Boolean
        '********************************************************************************
        '* Nötige Felder aus Datenbank:
        '* StammNr, Kartennr, gesperrt, desc: Name, Name2: Vorname
        '
        '*****************************************************************************
        Dim kToday As Double
        ' Reads one row of quadalin.VStamms by StammNr and adds or updates its item in lv2 and,
        ' depending on lv1.lKey, in lv1. It returns False if the read fails, if the row count is
        ' not exactly one, or if tvlvStammKey reports an error. Refresh_Stamm_lv12 fills the same
        ' columns for existing items.
        Dim kAber As Double
        Dim kAbis As Double
        '
        Dim icobisready As Boolean
        '
        Dim c As Integer
        '
        Dim lvnN1 As ListViewItem = Nothing
        Dim lvnN2 As ListViewItem = Nothing
        '
        Dim hasErr As Boolean
        Dim xr As Boolean
        '
        lv1.SortKey = -1
        lv2.SortKey = -1
        '
        '*1.5
        cbVonBisInfo = ""
        '
        '*7-09 added
        Dim nFields As Integer
        Dim nRows As Integer
        Dim fd(,) As String
        '
        '*11-04
        Dim nFound As Integer
        Dim noMore As Boolean
        '
        Dim Sql As String
        Dim Kriterien As String
        Dim Sortierung As String
        '
        Dim Key As String
        Dim tSNr8S As String
        Dim tTypS As String
        Dim s_id As String
        Dim gesp As Boolean
        Dim ReadFields As String
        Dim rawStamm As String
        Dim ok As Boolean
        ' Inside this function the local KartenName hides the module function of the same name. It
        ' holds the NameVorname text.
        Dim KartenName As String
        '**
        Sql = "quadalin.VStamms"
        ReadFields = "StammNr," & _
        "Name," & _
        "Vorname," & _
        "TransponderTyp," & _
        "TransponderSNr," & _
        "KartenNr," & _
        "gesperrt," & _
        "Feld1," & _
        "Feld2," & _
        "Feld3," & _
        "LetzteAenderung_am," & _
        "LetzteAenderung_von," & _
        "MandantNr," & _
        "Gueltig_von," & _
        "Gueltig_bis," & _
        "ST_S2," & _
        "ST_T2" '* ST_S2=type of st_special
        '
        Kriterien = "where StammNr=" & StammNr
        Sortierung = ""
        '
        '** create unused fields index
        '
        nRows = 1
        nFields = 17
        ' fd is used one-based: fd(1, k) is the k-th field of ReadFields. For example, fd(1, 7) is
        ' gesperrt and fd(1, 15) is Gueltig_bis.
        ReDim fd(nRows, nFields)
        '
        ok = ReadXRowsXFields( _
                Sql, _
                ReadFields, _
                Kriterien, _
                Sortierung, _
                nFields, _
                nRows, _
                fd, _
                100, _
                nFound, _
                noMore, _
                0, _
                0)
        ' The single matching row must be found exactly once; otherwise the function returns False
        ' without touching either list.
        If Not ok Or nFound <> 1 Then
            fd = Nothing
            Exit Function
        End If
        '
        If Len(fd(1, 4)) <> 2 Then
            ' Type and serial are normalised to 2 and 8 characters by str0S, so keys built from
            ' them have a fixed width.
            tTypS = str0S(fd(1, 4), 2)
        Else
            tTypS = fd(1, 4)
        End If
        If Len(fd(1, 5)) <> 8 Then
            tSNr8S = str0S(fd(1, 5), 8)
        Else
            tSNr8S = fd(1, 5)
        End If
        ' s_id keys the lv2 item. For example, type "05" with StammNr 123 gives "S-05-123". Key,
        ' "type.serial", is the transponder text shown to DBAs.
        s_id = using2S("S-#-#", tTypS, fd(1, 1))
        Key = using2S("#.#", tTypS, tSNr8S)
        gesp = False
        icobisready = True
        Dim cbFlagA As Integer
        Dim cstamm As String = fd(1, 7)
        Select Case cstamm
            Case "1" ' Sperre
                ' A blocked card uses the image index given by the value of N_TTYP_BUTLER.
                cbFlagA = N_TTYP_BUTLER '*4-10
                gesp = True
            Case Else
                '*7-04 added
                kToday = Val(CStr(DateToInteger) & str0(TimeToInteger, 4))
                kAber = DateTimeDbToDouble(fd(1, 14))
                kAbis = DateTimeDbToDouble(fd(1, 15))
                ' Both bounds are inclusive. Outside the window the card gets the alternate icon
                ' from Select_Trsp_Icon, and the status column shows LG(677).
                If kAber <= kToday And kAbis >= kToday Then
                    cbFlagA = Select_Trsp_Icon(fd(1, 4), False)
                Else
                    '*6.0.1 modified
                    cbFlagA = Select_Trsp_Icon(fd(1, 4), True)
                    icobisready = False
                End If
                '
        End Select
        '
        rawStamm = TVLV_FCT.tvlvStammKey(s_id, hasErr)
        ' rawStamm is the lv1 key derived from s_id.
        If hasErr Then
            fd = Nothing
            Exit Function
        End If
        '
        '** treat Vorname
        '
        KartenName = NameVorname(fd(1, 2), fd(1, 3))
        '
        '** suche den richtigen Eintrag bzgl. aktuelle Konzern
        '*8-01 added
        '**
        Dim extCall As String
        extCall = lv1.lKey
        ' With lKey "tvlv-trspndr", lv1 is left alone and only lv2 is handled, so lvnN1 stays
        ' Nothing.
        If extCall = "tvlv-trspndr" Then
            '** der Aufruf kommt von nfGrpBUTL, also hier nicht erstellen
            GoTo SetLv2Only
        End If
        '
        If lv1.ItemExists(rawStamm) Then
            lvnN1 = lv1.ListItems.Item(rawStamm)
            lv12_SetColumnText("desc", KartenName, lv1, lv2, lvnN1, lvnN2)
        Else
            ' A missing lv1 item is added only when lKey is "tvlv-seltrspndr" or when rawStamm
            ' begins with lKey (case-insensitive). Otherwise lv1 is not changed, and xr keeps the
            ' new lv2 item from being focused.
            If extCall = "tvlv-seltrspndr" Or (InStr(1, rawStamm, extCall, CompareMethod.Text) = 1) Then
                lvnN1 = lv1.ListItems.Add(rawStamm, KartenName, cbFlagA)
            Else
                xr = True
                GoTo SetLv2Only
            End If
        End If
        '
SetLv2Only:
        ' lvnN1 may be Nothing from here on. The lv12_ helpers receive both items.
        If lv2.ItemExists(s_id) Then
            lvnN2 = lv2.ListItems.Item(s_id)
            lv12_SetColumnText("desc", KartenName, lv1, lv2, lvnN1, lvnN2)
        Else
            lvnN2 = lv2.ListItems.Add(s_id, KartenName, cbFlagA)
        End If
        '*7-08
        If fd(1, 13) = "0" Then
            ' MandantNr "0" is shown in QBColor(1). Other values leave the colour unchanged here,
            ' whereas Refresh_Stamm_lv12 resets it to QBColor(0).
            lv12_SetItemForeColor(QBColor(1), lvnN1, lvnN2)
        End If
        '
        lv12_SetColumnText("s_id", strSpaceS(fd(1, 1), 6), lv1, lv2, lvnN1, lvnN2)
        '
        If UserIsDBA Then
            ' The transponder column is filled only for DBAs. Undefined types show dots, because
            ' their serial is just the padded StammNr.
            If tTypS = TTYP_UNDEFINIERT Then
                lv12_SetColumnText("trsp", "..........", lv1, lv2, lvnN1, lvnN2) '* tr
            Else
                lv12_SetColumnText("trsp", Key, lv1, lv2, lvnN1, lvnN2) '* tr
            End If
        End If
        '
        If gesp Then
            ' Status and valid-until are written only to the lv2 item of the form els4F, not to
            ' the lv2 passed in, and never to lv1.
            lv12_SetColumnText("stat", LG(538), Nothing, els4F.lv2, Nothing, lvnN2) '* expired
        Else
            If Not icobisready Then
                lv12_SetColumnText("stat", LG(677), Nothing, els4F.lv2, Nothing, lvnN2) '* t invld
            Else
                lv12_SetColumnText("stat", ".....", Nothing, els4F.lv2, Nothing, lvnN2) '* .....
            End If
        End If
        lv12_SetColumnText("gbis", DateTimeDbToSort(fd(1, 15)), Nothing, els4F.lv2, Nothing, lvnN2) '* .....
        '*6.1.0 added
        If PRO_TRSMODE_INDIZIERT Then
            If fd(1, 16) = "" Then
                c = 0
            Else
                ' A stored index is shown one-based; an empty or negative value shows dots. For
                ' example, "4" is shown as "5", and "-1" as "..........".
                c = valI(fd(1, 16))
                '*7-03 added
                If c < 0 Then
                    c = 0
                Else
                    c = c + 1
                End If
            End If
            If c = 0 Then
                lv12_SetColumnText("i_nr", "..........", els4F.lv1, els4F.lv2, lvnN1, lvnN2)
            Else
                lv12_SetColumnText("i_nr", CStr(c), els4F.lv1, els4F.lv2, lvnN1, lvnN2)
            End If

        End If
        '
        '*1-09 added
        '
        If PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT Then
            ' fd(1, 17) is ST_T2. It is shown as a sortable date, or as dots when empty.
            If fd(1, 17) = "" Then
                lv12_SetColumnText("gu_b", "..........", els4F.lv1, els4F.lv2, lvnN1, lvnN2)
            Else
                lv12_SetColumnText("gu_b", DateTimeDbToSort(fd(1, 17)), lv1, lv2, lvnN1, lvnN2)
            End If
            '
        End If
        '
        '*1-09 added
        If ShowMandant Then lv12_SetColumnText("mndt", fd(1, 13), lv1, lv2, lvnN1, lvnN2)
        '
        '*6.1.0 changed
        lv12_SetColumnText("kart", strSpaceS(fd(1, 6), KartenNrLen), lv1, lv2, lvnN1, lvnN2)
        '
        lv12_SetColumnText("fld1", fd(1, 8), lv1, lv2, lvnN1, lvnN2) '* Feld1
        lv12_SetColumnText("fld2", fd(1, 9), lv1, lv2, lvnN1, lvnN2) '* Feld2
        ' The field index comes from the value of N_TTYP_BUTLER. Feld3 is field 10 of ReadFields,
        ' so this column shows Feld3 only while that constant equals 10.
        lv12_SetColumnText("fld3", fd(1, N_TTYP_BUTLER), lv1, lv2, lvnN1, lvnN2) '*4-10 ' Feld3
        lv12_SetColumnText("g_am", DateTimeDbToSort(fd(1, 11)), lv1, lv2, lvnN1, lvnN2) '* ... geändert am
        ' Similarly, "geändert von" is field 12, so this index relies on N_TTYP_HITAG_S equalling
        ' 12.
        lv12_SetColumnText("gvon", fd(1, N_TTYP_HITAG_S), lv1, lv2, lvnN1, lvnN2) '*4-10
        lv1.UnSelectAll()
        '** wenn oben die anweisung lv1.UnSelectAll() fehlt, denn wird immer ein select gesetzt auf die Stamm Karte
        '** damit = ListItem.Selected=true

        If lvnN1 IsNot Nothing Then xSetFocused(lvnN1, True)
        lv2.UnSelectAll()
        ' After both selections are cleared, the lv1 item always gets focus. The lv2 item gets
        ' focus only when it was not refused for lv1 above.
        If lvnN2 IsNot Nothing Then xSetFocused(lvnN2, Not xr)
        els4F.lv2_RefreshTitle()
        '
        Erase fd
        ' fd is released before returning True. Every early exit returns False.
        Insert_Stamm_lv12 = True
        '
        '*****************************************************************************************
    End Function
    '**************************************************************************************************
    Public Function KartenName(ByVal StammNr As Integer, ByVal KartenNr As String, ByVal StammDesc As String) As String
        ' Builds "[<label>: <number>]" and puts StammDesc in front of it when StammDesc is given.
        ' The card number is used when present, the StammNr otherwise. For example, StammNr 42
        ' with no card number and description "Meier Hans" gives "Meier Hans [<LG(359)>: 42]".
        Dim cName As String
        '
        If KartenNr = "" Then
            cName = "[" & LG(359) & ": " & StammNr & "]"
        Else
            cName = "[" & karte & ": " & KartenNr & "]"
        End If
        '
        If StammDesc = "" Then
            KartenName = cName
        Else
            KartenName = StammDesc & " " & cName
        End If
    End Function
    '**************************************************************************************************
    Public Function KartenName20(ByVal StammNr As Integer, ByVal KartenNr As String, ByVal StammDesc As String) As String
        Dim cName As String
        '
        cName = fmStrL(StammDesc, MinI(Len(StammDesc), 20))
        KartenName20 = KartenName(StammNr, KartenNr, cName)
    End Function
    '*4-10
    '**************************************************************************************************
    Public Function Get_KartenName20(ByVal StammNr As Integer) As String
        ' Looks up KartenNr, Name and Vorname for StammNr and formats them with KartenName20. If
        ' the read fails or finds nothing, the plain StammNr text is returned, without brackets.
        Dim rtable As String
        Dim rfields As String
        Dim rwhere As String
        Dim rsort As String
        Dim rnfields As Integer
        Dim rnrows As Integer
        Dim rfval(,) As String
        Dim rnfound As Integer
        Dim rnomore As Boolean
        Dim ok As Boolean
        '
        rnfields = 3
        rnrows = 1
        ' rfval is one-based, like fd: rfval(1, 1) is KartenNr, and rfval(1, 2) and rfval(1, 3)
        ' are Name and Vorname.
        ReDim rfval(rnrows, rnfields)
        rtable = "quadalin.Stamms"
        rfields = "KartenNr,Name,Vorname"
        rwhere = WhereStammNr(StammNr)
        rsort = ""
        '
        ok = ReadXRowsXFields(rtable, rfields, rwhere, rsort, rnfields, rnrows, _
                              rfval, 100, rnfound, rnomore, 0, 0)
        '
        If Not ok Or rnfound = 0 Then
            Erase rfval
            Get_KartenName20 = CStr(StammNr)
        Else
            Get_KartenName20 = KartenName20(StammNr, rfval(1, 1), NameVorname(rfval(1, 2), rfval(1, 3)))
            Erase rfval
        End If
    End Function
    '*4-10
    '**************************************************************************************************
    Public Function Get_KartenName(ByVal StammNr As Integer) As String
        ' Same as Get_KartenName20, but the description is not limited to 20 characters.
        Dim rtable As String
        Dim rfields As String
        Dim rwhere As String
        Dim rsort As String
        Dim rnfields As Integer
        Dim rnrows As Integer
        Dim rfval(,) As String
        Dim rnfound As Integer
        Dim rnomore As Boolean
        Dim ok As Boolean
        '
        rnfields = 3
        rnrows = 1
        ReDim rfval(rnrows, rnfields)
        rtable = "quadalin.Stamms"
        rfields = "KartenNr,Name,Vorname"
        rwhere = WhereStammNr(StammNr)
        rsort = ""
        '
        ok = ReadXRowsXFields(rtable, rfields, rwhere, rsort, rnfields, rnrows, _
                              rfval, 100, rnfound, rnomore, 0, 0)
        '
        If Not ok Or rnfound = 0 Then
            Erase rfval
            Get_KartenName = CStr(StammNr)
        Else
            Get_KartenName = KartenName(StammNr, rfval(1, 1), NameVorname(rfval(1, 2), rfval(1, 3)))
            Erase rfval
        End If
    End Function
    '*4-10
    '********************************************************************
    Public Function Load_Picture(pic1 As PictureBox, pic2 As PictureBox, filename As String, UseClipboard As Boolean) As Boolean
        '1.0.2.4 created
        '********************************************************************
        '
        Dim c As Bitmap
        ' Shows an image in pic1 and pic2 and returns True, or shows a message and returns False.
        ' With UseClipboard set or an empty filename, pic2 only takes over pic1's current image
        ' and nothing is loaded.
        Dim lnr As Integer
        Dim lds As String
        '
        If UseClipboard Or filename = "" Then
            On Error Resume Next
            ' pic2 receives the same Image object as pic1, not a copy. Any error is caught and
            ' reported through Err.
            pic2.Image = pic1.Image
            lnr = Err.Number
            lds = "<" & Err.Description & ">"
            On Error GoTo 0
            If lnr <> 0 Then
                Call MsgBox1(LG(500) & vbNewLine & lds, vbExclamation, "")
                Exit Function
            End If
            '
            Load_Picture = True
            Exit Function
            '
        End If
        '
        On Error Resume Next
        ' The file is opened by Image.FromFile. A failure shows LG(500) with the error text and
        ' leaves both boxes unchanged.
        c = Image.FromFile(Replace(filename, "\", "/"))   ' GDI+ (libgdiplus) takes no "\" path
        lnr = Err.Number
        lds = "<" & Err.Description & ">"
        On Error GoTo 0
        If lnr <> 0 Then
            Call MsgBox1(LG(500) & vbNewLine & lds, vbExclamation, "")
            Exit Function
        End If
        '
        '** datei ist lesbar - den pictureBox unterschieben:
        '
        pic1.Image = New Bitmap(c)
        '
        c.Dispose()

        ' pic1 gets a new Bitmap copied from c, so c can be disposed and the file is released,
        ' since Image.FromFile keeps its file open until disposal. pic2 then shares pic1's copy.
        pic2.Image = pic1.Image
        Load_Picture = True
        Exit Function
        '
    End Function
    '*6.1.3 end added
    '********************************************************************************
    Public Function Refresh_Stamm_lv12(itmLv1X As ListViewItem, ItmLv2 As ListViewItem, ByVal StammNr As Integer, RefreshTitle As Boolean) As Boolean
        '********************************************************************************
        '* wenn itmlv1x=nothing, dann das ItmLv1 von itmlv2.name ableiten
        '* ansonsten exklusiv das vorhandene verwenden
        '
        Dim kToday As Double
        ' Re-reads the row for StammNr and rewrites the text, icon, colour and columns of existing
        ' list items without adding any. The lv1 item is either passed in or looked up from
        ' ItmLv2.Name. With ItmLv2 Nothing, the function returns True without reading anything. It
        ' returns False when the read does not yield exactly one row.
        Dim kAber As Double
        Dim kAbis As Double
        '
        Dim cbFlagA As Integer
        Dim icordy As Boolean
        '
        Dim c As Integer
        '
        Dim lvnN1 As ListViewItem = Nothing
        '
        Dim hasErr As Boolean
        '
        Dim nFields As Integer
        Dim nRows As Integer
        Dim fd(,) As String
        '
        Dim nFound As Integer
        Dim noMore As Boolean
        '
        Dim Sql As String
        Dim Kriterien As String
        Dim Sortierung As String
        '
        Dim Key As String
        Dim tSNr8S As String
        Dim tTypS As String
        Dim s_id As String
        Dim gesp As Boolean
        Dim ReadFields As String
        Dim rawStamm As String
        Dim ok As Boolean
        Dim KartenName As String
        '
        If ItmLv2 Is Nothing Then
            Refresh_Stamm_lv12 = True
            Exit Function
        End If
        '
        If itmLv1X IsNot Nothing Then
            lvnN1 = itmLv1X
        Else
            ' When itmLv1X is Nothing, the lv1 item is found through the key derived from the lv2
            ' item's name. If no such item exists, only lv2 is updated.
            rawStamm = TVLV_FCT.tvlvStammKey(ItmLv2.Name, hasErr)
            If els4F.lv1.ItemExists(rawStamm) Then
                lvnN1 = els4F.lv1.ListItems.Item(rawStamm)
            End If
        End If
        '**
        Sql = "quadalin.VStamms"
        ReadFields = "StammNr," & _
        "Name," & _
        "Vorname," & _
        "TransponderTyp," & _
        "TransponderSNr," & _
        "KartenNr," & _
        "gesperrt," & _
        "Feld1," & _
        "Feld2," & _
        "Feld3," & _
        "LetzteAenderung_am," & _
        "LetzteAenderung_von," & _
        "MandantNr," & _
        "Gueltig_von," & _
        "Gueltig_bis," & _
        "ST_S2," & _
        "ST_T2" '* ST_S2=type of st_special
        '
        Kriterien = "where StammNr=" & StammNr
        Sortierung = ""
        '
        '** create unused fields index
        '
        nRows = 1
        nFields = 17
        ReDim fd(nRows, nFields)
        '
        ok = ReadXRowsXFields( _
                Sql, _
                ReadFields, _
                Kriterien, _
                Sortierung, _
                nFields, _
                nRows, _
                fd, _
                100, _
                nFound, _
                noMore, _
                0, _
                0)
        If Not ok Or nFound <> 1 Then
            fd = Nothing
            Exit Function
        End If
        '
        If Len(fd(1, 4)) <> 2 Then
            tTypS = str0S(fd(1, 4), 2)
        Else
            tTypS = fd(1, 4)
        End If
        If Len(fd(1, 5)) <> 8 Then
            tSNr8S = str0S(fd(1, 5), 8)
        Else
            tSNr8S = fd(1, 5)
        End If
        s_id = using2S("S-#-#", tTypS, fd(1, 1))
        Key = using2S("#.#", tTypS, tSNr8S)
        gesp = False
        icordy = True
        '
        ' if raw name has not the last layout any more replace it !
        If ItmLv2.Name <> s_id Then
            On Error Resume Next
            ' An lv2 item whose name no longer matches the current "S-type-StammNr" layout is
            ' renamed in place. Errors from the rename are ignored.
            ItmLv2.Name = s_id
            On Error GoTo 0
        End If
        '
        Dim cstamm As String = fd(1, 7)
        Select Case cstamm
            Case "1" ' Sperre
                cbFlagA = N_TTYP_BUTLER '*4-10
                gesp = True
            Case Else
                '*7-04 added
                kToday = Val(CStr(DateToInteger) & str0(TimeToInteger, 4))
                kAber = DateTimeDbToDouble(fd(1, 14))
                kAbis = DateTimeDbToDouble(fd(1, 15))
                If kAber <= kToday And kAbis >= kToday Then
                    cbFlagA = Select_Trsp_Icon(fd(1, 4), False)
                Else
                    '*6.0.1 modified
                    cbFlagA = Select_Trsp_Icon(fd(1, 4), True)
                    icordy = False
                End If
                '
        End Select
        '
        KartenName = NameVorname(fd(1, 2), fd(1, 3))
        '
        '** refresh Title of parent
        '
        If RefreshTitle Then els4F.lblTitle.Text = KartenName
        '
        '** change Text and Icon
        '
        If Not lvnN1 Is Nothing Then
            '** set also the text of the equivalent itmLv1 node
            lvnN1.Text = KartenName
            ' The lv1 item gets the same text and icon as the lv2 item, so the two lists stay
            ' consistent.
            lvnN1.ImageIndex = cbFlagA
            '
        End If
        '
        ItmLv2.Text = KartenName
        ItmLv2.ImageIndex = cbFlagA '*4-10
        '
        If fd(1, 13) = "0" Then
            ' Unlike Insert_Stamm_lv12, both colours are set here, so an item whose MandantNr
            ' changes away from "0" returns to QBColor(0).
            lv12_SetItemForeColor(QBColor(1), lvnN1, ItmLv2)
        Else
            lv12_SetItemForeColor(QBColor(0), lvnN1, ItmLv2)
        End If
        '
        lv12_SetColumnText("s_id", strSpaceS(fd(1, 1), 6), els4F.lv1, els4F.lv2, lvnN1, ItmLv2)
        '
        If UserIsDBA Then
            If tTypS = TTYP_UNDEFINIERT Then
                lv12_SetColumnText("trsp", "..........", els4F.lv1, els4F.lv2, lvnN1, ItmLv2)
            Else
                lv12_SetColumnText("trsp", Key, els4F.lv1, els4F.lv2, lvnN1, ItmLv2) ' tr
            End If
        End If
        '
        If gesp Then
            ' As in Insert_Stamm_lv12, the status and valid-until columns exist only in the lv2
            ' list.
            lv12_SetColumnText("stat", LG(538), Nothing, els4F.lv2, Nothing, ItmLv2) ' expired
        Else
            If Not icordy Then
                lv12_SetColumnText("stat", LG(677), Nothing, els4F.lv2, Nothing, ItmLv2) ' t invld
            Else
                lv12_SetColumnText("stat", ".....", Nothing, els4F.lv2, Nothing, ItmLv2) ' .....
            End If
        End If
        lv12_SetColumnText("gbis", DateTimeDbToSort(fd(1, 15)), Nothing, els4F.lv2, Nothing, ItmLv2)
        '
        '*6.1.0 added
        If PRO_TRSMODE_INDIZIERT Then
            If fd(1, 16) = "" Then
                c = 0
            Else
                c = valI(fd(1, 16))
                If c < 0 Then
                    c = 0
                Else
                    c = c + 1
                End If
            End If
            If c = 0 Then
                lv12_SetColumnText("i_nr", "..........", els4F.lv1, els4F.lv2, lvnN1, ItmLv2)
            Else
                lv12_SetColumnText("i_nr", CStr(c), els4F.lv1, els4F.lv2, lvnN1, ItmLv2)
            End If
        End If
        '
        If PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT Then
            If fd(1, 17) = "" Then
                lv12_SetColumnText("gu_b", "..........", els4F.lv1, els4F.lv2, lvnN1, ItmLv2)
            Else
                lv12_SetColumnText("gu_b", DateTimeDbToSort(fd(1, 17)), els4F.lv1, els4F.lv2, lvnN1, ItmLv2)
            End If

        End If
        '
        '*1-09 added
        If ShowMandant Then lv12_SetColumnText("mndt", fd(1, 13), els4F.lv1, els4F.lv2, lvnN1, ItmLv2)
        '
        '*6.1.0 changed
        lv12_SetColumnText("kart", strSpaceS(fd(1, 6), KartenNrLen), els4F.lv1, els4F.lv2, lvnN1, ItmLv2)

        '
        lv12_SetColumnText("fld1", fd(1, 8), els4F.lv1, els4F.lv2, lvnN1, ItmLv2) ' Feld1
        lv12_SetColumnText("fld2", fd(1, 9), els4F.lv1, els4F.lv2, lvnN1, ItmLv2) ' Feld2
        lv12_SetColumnText("fld3", fd(1, N_TTYP_BUTLER), els4F.lv1, els4F.lv2, lvnN1, ItmLv2) ' Feld3
        lv12_SetColumnText("g_am", DateTimeDbToSort(fd(1, 11)), els4F.lv1, els4F.lv2, lvnN1, ItmLv2) ' ... geändert am
        ' As in Insert_Stamm_lv12, the constant indexes N_TTYP_BUTLER and N_TTYP_HITAG_S read
        ' Feld3 and "geändert von" only while they equal 10 and 12.
        lv12_SetColumnText("gvon", fd(1, N_TTYP_HITAG_S), els4F.lv1, els4F.lv2, lvnN1, ItmLv2) ' ... geändert von
        '
        Erase fd
        Refresh_Stamm_lv12 = True
        '
        '*****************************************************************************************
    End Function
End Module
