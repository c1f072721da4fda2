' Looks up and allocates master records (the quadalin.Stamms rows) for transponders, and fills the
' program's list views with them. The lookup functions read current rows from quadalin.Stamms and,
' where a timestamp is given, fall back to quadalin.Stamm_History rows dated no later than the end
' of that minute. The allocators take the highest number in the live table and in a counter table,
' add one, and write the result back to the counter table. The list-view builders fill the shared
' template els4F.lvCol with column headers, copy them into the target view, then add subitems in
' that same column order.
Option Strict Off
Option Explicit On

Imports skctrl4

Partial Module STAMM1

    ''' <summary>
    ''' Returns the TransponderTyp column of the row whose StammNr matches; DbError reports a failed
    ''' read.
    ''' </summary>
    Public Function Get_TransponderTyp(ByVal StammNr As Integer, ByRef DbError As Boolean) As String
        Dim SqlFld As String = "TransponderTyp"
        Dim SqlWhr As String = WhereStammNr(StammNr)
        Get_TransponderTyp = Get_Field("quadalin.Stamms", SqlFld, SqlWhr, DbError, False)
    End Function
    Public Function Get_TransponderSNr(ByVal StammNr As Integer, ByRef DbError As Boolean) As String
        Dim SqlFld As String = "TransponderSNr"
        Dim SqlWhr As String = WhereStammNr(StammNr)
        Get_TransponderSNr = Get_Field("quadalin.Stamms", SqlFld, SqlWhr, DbError, False)
    End Function

    Public Function Get_StammDesc(ByVal StammNr As Integer, ByRef DbError As Boolean) As String
        ' Reads Name, a literal ", " and Vorname as one tab-separated expression, so a record with
        ' an empty Vorname yields "Name, ".
        Dim StammName As String = Get_Field("quadalin.Stamms", "Name" & vbTab & AddHk(", ") & vbTab & "Vorname", "where StammNr=" & StammNr, DbError, False)
        ' Only the trailing ", " is removed, so "X, " becomes "X".
        If Right(StammName, 2) = ", " Then
            Get_StammDesc = Left(StammName, Len(StammName) - 2)
        Else
            Get_StammDesc = StammName
        End If
    End Function
    Public Function Get_StammTypDesc(ByVal StammTyp As String, ByRef DbError As Boolean) As String
        Dim xBeschreibung As String = Get_Field("quadalin.Stamm_Typen", "Beschreibung", "where StammTyp=" & AddHk(StammTyp), DbError, False)
        ' RemoveShortCut is applied to the stored Beschreibung before it is returned.
        Get_StammTypDesc = RemoveShortCut(xBeschreibung)
    End Function

    ''' <summary>
    ''' Resolves the transponder type for an 8-character serial: first from the current table, then
    ''' from the history as of erDatum, and if both are empty it returns TTYP_DEISTER_0X. A read
    ''' failure sets DbError and returns "".
    ''' </summary>
    Public Function Get_PtgTrspndrTyp(ByVal erDatum As String, ByVal tSNr8 As String, ByRef DbError As Boolean) As String
        Dim FieldCount As Integer = 1

        Dim RecCnt As Integer = 1
        Dim IsEOF As Boolean
        Dim RecLen As Integer
        Dim DataFields(RecCnt, FieldCount) As String
        ' The LIKE bracket restricts the match to types made of "0" plus one character of the set,
        ' such as "02" or "03". Quotes in the serial are doubled before they are put into the SQL.
        If Not ReadXRowsXFields("quadalin.Stamms", "TransponderTyp", "where TransponderSNr='" & Replace(tSNr8, "'", "''") & "' and TransponderTyp like '0[2,3]'", "", FieldCount, RecCnt, DataFields, 100, RecLen, IsEOF, 0, 0) Then
            DataFields = Nothing
            DbError = True
            Return ""
        End If
        If RecLen > 0 Then
            Get_PtgTrspndrTyp = DataFields(1, 1)
            DataFields = Nothing
        Else
            Dim SDatum As String
            RecCnt = 1
            FieldCount = 1
            ' The buffer is reallocated so the history read starts with an empty array.
            ReDim DataFields(RecCnt, FieldCount)
            ' Keeps the first 16 characters of erDatum and appends ":59", so every history change
            ' made within that minute still counts as on or before the cutoff.
            SDatum = DATABASE.Convert_DateTime(Mid(erDatum, 1, 16) & ":59")
            ' History stores type and serial as one string, for example "03" followed by the 8
            ' serial characters, so the pattern puts the type pattern in front of the serial.
            Dim sqlWhere As String = "where TransponderTypSNr like '0[2,3]" & Replace(tSNr8, "'", "''") & "'"
            sqlWhere = sqlWhere & " and LetzteAenderung_am <= " & SDatum
            ' Sorting newest first puts the most recent change up to the cutoff into DataFields(1,
            ' 1).
            If Not ReadXRowsXFields("quadalin.Stamm_History", "TransponderTypSNr", sqlWhere, "order by LetzteAenderung_am desc", FieldCount, RecCnt, DataFields, 100, RecLen, IsEOF, 0, 0) Then
                DataFields = Nothing
                DbError = True
                Return ""
            End If
            If RecLen > 0 Then
                ' The first two characters of TransponderTypSNr are the type part.
                Get_PtgTrspndrTyp = Mid(DataFields(1, 1), 1, 2)
            Else
                Get_PtgTrspndrTyp = TTYP_DEISTER_0X
            End If
            DataFields = Nothing
        End If
    End Function
    ''' <summary>
    ''' Finds the master record for a transponder given as quoted type and serial values. The ByRef
    ''' outputs are reset on entry and filled on success. It returns True only when a record was
    ''' found and, for a dated lookup, when that record still exists in the current table.
    ''' </summary>
    Function Get_StammInfo(ByVal erDatum As String, ByVal tTyp2Hk As String, ByVal tSNr8Hk As String,
                           ByRef StammNr As Integer, ByRef StammTyp As String, ByRef KartenNr As String,
                           ByRef xName As String, ByRef ZEBuc_Ok As Boolean, ByRef StammMndt As Integer) As Boolean

        StammNr = 0 : StammTyp = "00" : KartenNr = "" : ZEBuc_Ok = False : StammMndt = 0

        ' A "null" type or serial leaves the function with its default False and only xName set.
        If tTyp2Hk = "null" Or tSNr8Hk = "null" Then
            xName = LG(719)
            Exit Function
        End If

        ' Mid starts at position 2, which drops the leading delimiter of the quoted inputs. For
        ' example "'03'" and "'0000ABCD'" give "03.0000ABCD " followed by LG(296). This text stays
        ' as xName whenever no name is read later.
        xName = Mid(tTyp2Hk, 2, 2) & "." & Mid(tSNr8Hk, 2, 8) & " "
        xName = xName & LG(296)

        Dim isAnUpdate As Boolean
        Dim DbError As Boolean
        ' A non-empty erDatum selects the history lookup as of that time. With no erDatum, the
        ' current table is searched.
        If erDatum <> "" Then isAnUpdate = True

        Dim HistoryUsing As Boolean
        Dim FieldCount As Integer = 7
        Dim RecCnt As Integer = 1
        Dim RecLen As Integer
        Dim IsEOF As Boolean
        Dim DataFields(RecCnt, FieldCount) As String
        Dim FieldList As String = "StammNr,StammTyp,Name,Vorname,KartenNr,ZE_Buchung_Ok,MandantNr"

        Dim SqlFrom As String
        Dim xTSNr8 As String, uDatum As String
        Dim SqlWhere As String, SqlOrder As String

08:     If isAnUpdate Then
            SqlFrom = "quadalin.Stamm_History"
            ' The history key is the plain type and serial joined without delimiters, matching the
            ' TransponderTypSNr format.
            xTSNr8 = Mid(tTyp2Hk, 2, 2) & Mid(tSNr8Hk, 2, 8)
            uDatum = DATABASE.Convert_DateTime(Mid(erDatum, 1, 16) & ":59")
            SqlWhere = using2S("where TransponderTypSNr='#' and LetzteAenderung_am <= #", xTSNr8, uDatum)
            SqlOrder = "order by LetzteAenderung_am desc"
        Else
            SqlFrom = "quadalin.Stamms"
            SqlWhere = using2S("where TransponderTyp=# and TransponderSNr=#", tTyp2Hk, tSNr8Hk)
            SqlOrder = ""
        End If

        ' The last argument of this call is 1, whereas every other ReadXRowsXFields call here
        ' passes 0.
        If Not ReadXRowsXFields(SqlFrom, FieldList, SqlWhere, SqlOrder, FieldCount, RecCnt, DataFields, 100, RecLen, IsEOF, 0, 1) Then
            DataFields = Nothing : Return False
        End If

        If RecLen > 0 Then
            StammNr = valI(DataFields(1, 1))
            If isAnUpdate Then
                ' A history row can refer to a record that has since been removed. The current
                ' table is checked so that a removed StammNr is not reported as found.
                Dim xStammNr As String = Get_Field("quadalin.Stamms", "StammNr", WhereStammNr(StammNr), DbError, False)
                If DbError Then StammNr = 0 : DataFields = Nothing : Return False
                ' For a removed record, StammNr is reset to 0 but the historic name and card
                ' number are handed back, and the function returns False.
                If xStammNr = "" Then StammNr = 0 : xName = NameVorname(DataFields(1, 3), DataFields(1, 4)) : KartenNr = DataFields(1, 5) : DataFields = Nothing : Return False
            End If
            StammTyp = DataFields(1, 2)
            ' HistoryUsing is only True on the second pass after a history miss. On that pass the
            ' preset "type.serial" text stays in xName, and card number and booking flag are left
            ' empty.
            If HistoryUsing Then
                KartenNr = "" : ZEBuc_Ok = False
            Else
                xName = NameVorname(DataFields(1, 3), DataFields(1, 4))
                KartenNr = DataFields(1, 5)
                ' Only the stored value "1" counts as booking allowed. Any other value, including
                ' empty, gives False.
                ZEBuc_Ok = (DataFields(1, 6) = "1")
            End If
            StammMndt = StringToInt(DataFields(1, 7), 0, 0, 0)

        ElseIf isAnUpdate Then
            ' When no history row matches, the search is repeated on the current table. Clearing
            ' isAnUpdate makes the second pass take the Else branch, which ends the loop after one
            ' retry.
            HistoryUsing = True : isAnUpdate = False
            GoTo 08
        Else

            Get_StammInfo = False : Exit Function
        End If

        DataFields = Nothing
        Get_StammInfo = True

    End Function

    ''' <summary>
    ''' Fills lv2 with one row per master type in slots 0 to 4. A slot is shown only if the user has
    ''' the access right for it and the type exists in the database. Any database error returns
    ''' False at once, which can leave a partly filled list.
    ''' </summary>
    Public Function Get_StammTypen_lv2(ByVal lv2 As ctrl_lv) As Boolean

        Dim StammTyp As String
        Dim lvItem As ListViewItem
        Dim soft_key As String
        Dim TypenName As String
        Dim tRec As Boolean
        Dim xStammIconIndex As Integer
        Dim xCnt As Integer, xCount As Integer
        Dim DbError As Boolean
        Dim tName As String = "quadalin.Stamm_Typen"
        els4F.lv2_ClearTitle(True)
        lv2.Tag = "Key_StammTypen"
        els4F.lblTitle.Text = using1S(LG(545), LG(1008))
        Last_Edit = UCase(LG(1008))
        Last_EditTitle = els4F.lblTitle.Text
        els4F.sb2.Items.Item(0).Text = Last_Edit
        els4F.HelpContextID = 5000

        ' The seven headers set here must match the name plus six subitems that are added for each
        ' row below.
        With els4F.lvCol
            .Clear(True)
            .Width = lv2.Width
            .ColumnHeaders.Add(LG(1008), CPixelsX(2100))
            .ColumnHeaders.Add(LG(1108), CPixelsX(1000), HorizontalAlignment.Right)
            .ColumnHeaders.Add(LG(87), CPixelsX(1500))
            .ColumnHeaders.Add(LG(88), CPixelsX(1500))
            .ColumnHeaders.Add(LG(89), CPixelsX(1500))
            .ColumnHeaders.Add(LG(150), CPixelsX(1545))
            .ColumnHeaders.Add(LG(151), CPixelsX(1695))
            .FitColumnWidth1(1, 2100)
        End With
        CopyColumnHeaders(els4F.lvCol, lv2)

        With lv2
            For xCnt = 0 To 4
                ' Rights for the types are checked at consecutive indices starting at
                ' N_TTYP_BUTLER, so the slot number xCnt is the offset.
                If ZUGRIFFSRECHT(N_TTYP_BUTLER + xCnt) <> 0 Then
                    ' The slot number becomes a two-character type code, for example 3 gives "03".
                    StammTyp = str0(xCnt, 2)

                    tRec = clsTrspndr.StammTyp_Exists(StammTyp, DbError)
                    If DbError Then Return False

                    If tRec Then
                        soft_key = "STYP-" & StammTyp

                        TypenName = xFeld(xCnt, 4)

                        xStammIconIndex = Select_Trsp_Icon("", False)

                        lvItem = .ListItems.Add(soft_key, TypenName, xStammIconIndex)
                        ' The first row is explicitly left unselected.
                        If xCnt = 0 Then lvItem.Selected = False

                        xCount = clsTrspndr.Get_StammTypCount(StammTyp, DbError)
                        If DbError Then Return False

                        ' The record count is padded to width 5, which keeps the right-aligned
                        ' count column tidy.
                        lvItem.SubItems.Add(strSpace(xCount, 5))

                        lvItem.SubItems.Add(xFeld(xCnt, 1))
                        lvItem.SubItems.Add(xFeld(xCnt, 2))
                        lvItem.SubItems.Add(xFeld(xCnt, 3))

                        Dim WhereClause As String = "where StammTyp=" & AddHk(StammTyp)
                        ' Last-change time and user are read with two separate queries on the same
                        ' WHERE clause. The time is converted to a sortable form.
                        lvItem.SubItems.Add(DATABASE.DateTimeDbToSort(Get_Field(tName, "LetzteAenderung_am", WhereClause, DbError, False)))
                        If DbError Then Return False
                        lvItem.SubItems.Add(Get_Field(tName, "LetzteAenderung_von", WhereClause, DbError, False))
                        If DbError Then Return False
                    End If
                End If
            Next xCnt
        End With

        Get_StammTypen_lv2 = True

    End Function

    ''' <summary>
    ''' Allocates the next free index number. It is the larger of max(ST_S2) in Stamms and the value
    ''' in StammIndexNrX, plus one. For example 41 and 45 give 46, which is written back to
    ''' StammIndexNrX. A read error or failed update returns 0 with DbError set; reaching the limit
    ''' returns -1.
    ''' </summary>
    Public Function Get_NextFreeStammIndexNr(ByVal DoCommit As Boolean, ByRef DbError As Boolean) As Integer
        Dim modus As Boolean
        Dim StammNrTab As Integer
        Dim StammNrX As Integer
        Dim nextIndexNr As Integer

        Dim maxStammTabNr As String = Get_Field("quadalin.Stamms", "max(ST_S2)", "", DbError, False)
        If DbError Then Exit Function

        ' An empty result (no rows or all NULL) is taken as -1, so that on its own it would yield
        ' 0 after the +1.
        If maxStammTabNr = "" Then
            StammNrTab = -1
        Else
            StammNrTab = valI(maxStammTabNr)
        End If

        StammNrX = Get_Result("quadalin.StammIndexNrX", "max(IndexNr)", "", DbError)
        If DbError Then Exit Function

        nextIndexNr = MaxI(StammNrTab, StammNrX) + 1

        ' At 32000 or more, nothing is written and -1 is returned, so callers must check for a
        ' negative result before using it.
        If nextIndexNr >= 32000 Then
            Return -1

        Else
            Dim SqlUpdate As String = "update quadalin.StammIndexNrX set IndexNr=" & nextIndexNr
            ' DoCommit is passed through, so the caller decides whether this update is committed
            ' now or kept in its own transaction.
            If SQL_ExecUpdateStatement("StammIndexNrX", "", "", SqlUpdate, 0, modus, "", -1, DoCommit) Then

                Get_NextFreeStammIndexNr = nextIndexNr

            Else

                DbError = True
            End If

        End If

    End Function
    ''' <summary>
    ''' Same scheme as Get_NextFreeStammIndexNr, but with no upper limit: the next StammNr is one
    ''' above the larger of max(StammNr) in Stamms and in StammNrX. The new value is stored in
    ''' StammNrX and returned. A read error or failed update returns 0.
    ''' </summary>
    Public Function Get_NextFreeStammNr(ByVal DoCommit As Boolean, ByRef DbError As Boolean) As Integer
        Dim modus As Boolean
        Dim StammNrTab As Integer
        Dim StammNrX As Integer
        Dim nextStammNr As Integer

        StammNrTab = Get_Result("quadalin.Stamms", "max(StammNr)", "", DbError)
        If DbError Then Exit Function
        StammNrX = Get_Result("quadalin.StammNrX", "max(StammNr)", "", DbError)
        If DbError Then Exit Function

        nextStammNr = MaxI(StammNrTab, StammNrX) + 1


        Dim SqlUpdate As String = "update quadalin.StammNrX set StammNr=" & nextStammNr
        If SQL_ExecUpdateStatement("StammNrX", "", "", SqlUpdate, 0, modus, "", -1, DoCommit) Then

            Get_NextFreeStammNr = nextStammNr

        Else

            DbError = True
        End If

    End Function
    ''' <summary>
    ''' Proposes a free hexadecimal serial for TTYP_BUTLER transponders, based on the current table
    ''' and the history.
    ''' </summary>
    Public Function Get_NextFreeButlerTSNr(ByRef DbError As Boolean) As String
        Dim xStammNr As Integer
        Dim dTSNr As String, tTSNr As String
        Dim tNr As Integer, dNr As Integer, nNr As Integer
        tTSNr = Get_Field("quadalin.Stamms", "max(TransponderSNr)", using1S("where TransponderTyp='#'", TTYP_BUTLER), DbError, False)
        If DbError Then Return ""
        dTSNr = Get_Field("quadalin.Stamm_History", "max(TransponderTypSNr)", using1S("where LEFT(TransponderTypSNr,2) ='#'", TTYP_BUTLER), DbError, False)
        If DbError Then Return ""
        ' The current maximum is raised to at least 4096, so when no serial exists yet the first
        ' proposal is 4097, written as "00001001".
        tNr = MaxI(4096, valHexStrI(tTSNr))
        ' History keys start with the 2-character type. Mid from position 3 parses only the serial
        ' part.
        dNr = valHexStrI(Mid(dTSNr, 3))
        nNr = MaxI(tNr, dNr) + 1
        ' In the normal case, the next number after both maxima is returned as 8 hex digits. For
        ' example 0x1005 gives "00001006".
        If nNr < 31991 Then
            dTSNr = hex0(nNr, 8)
        Else
            ' At or above the limit, the code scans downward from 31990 and returns the first
            ' serial that no current record uses. If none is free down to 0, it shows a message
            ' and returns "".
            nNr = 31991
08:         decrI(nNr, 1)
            dTSNr = hex0(nNr, 8)
            xStammNr = Get_TrspndrStammNr(TTYP_BUTLER, dTSNr, DbError)
            If DbError Then Return ""
            If xStammNr = 0 Then
                Get_NextFreeButlerTSNr = dTSNr : Exit Function
            Else
                If nNr < 1 Then
                    MsgBoxDbg("No free transponder serial number found.!", MsgBoxStyle.Exclamation, "")
                    Return ""
                Else : GoTo 08
                End If
            End If
        End If
        Get_NextFreeButlerTSNr = dTSNr
    End Function

    ''' <summary>
    ''' Fills lv1 and lv2 with the records whose StammNr is in xStammNr, a comma list or subquery.
    ''' StammAnz = -1 selects every record, and otherwise sizes the read buffer. It also sets the
    ''' title, ticks the type menu and records the shown type in shared globals. Column headers are
    ''' built first, and the subitems added per row follow exactly that column order.
    ''' </summary>
    Function Get_Selected_Stamms_lv12(ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, _
                                         ByVal StammAnz As Integer, _
                                         ByVal xStammNr As String) As Boolean
        Dim DbError As Boolean, UseWhr As Boolean = False
        Dim UseAllStamms As Boolean = StammAnz = -1

        Dim Anz As Integer
        Dim SollDatum As Double, vonDatum As Double, bisDatum As Double
        Dim d_Ok_, OutP_OK As Boolean
        Dim iconIndex As Integer
        Dim itmX1 As ListViewItem, itmX2 As ListViewItem
        Dim key11 As String
        Dim SnrTsnr8 As String
        Dim SflTsnr8 As String
        Dim name1 As String
        Dim IND_NR As Integer

        els4F.lv2_ClearTitle(True)
        lv2.Tag = "Key_SelStamms"

        Dim xStammTyp As String
        Dim xl As Integer
        Dim UB As Integer

        If UseAllStamms Then
            StammAnz = Get_Count("quadalin.Stamms", "", 1, DbError)
            If DbError Then Return False
            ' For "all records", the IN list becomes a subquery over the whole table, and the
            ' count sets the buffer size.
            xStammNr = using1S("select StammNr from #", "quadalin.Stamms")
        End If


        ' MSSQL and Firebird get the distinct types through Get_FieldList, while other databases
        ' use the list() aggregate. Both paths are expected to return two-character codes joined
        ' by one separator character.
        If USE_MSSQL Or USE_FBSQL Then

            xStammTyp = Get_FieldList("quadalin.Stamms", "distinct StammTyp", "where StammNr in (" & xStammNr & ")", DbError, UseWhr)
        Else

            xStammTyp = Get_Field("quadalin.Stamms", "list(distinct StammTyp)", "where StammNr in (" & xStammNr & ")", DbError, UseWhr)

        End If
        If DbError Then Return False
        Dim len3 As Integer = Len(xStammTyp)

        ' A result of exactly two characters means all selected records share one type. In that
        ' case the type's own field captions are shown and lv1 gets a type-specific key.
        If len3 = 2 Then
            xUsedStammTypNr = StringToInt(xStammTyp, 0, 0, 4)
            xUsedStammTyp = xFeld(xUsedStammTypNr, 4)
            els4F.lblTitle.Text = using1S(LG(548), xUsedStammTyp)
            lv1.lKey = "tvlv-trspndr_" & xStammTyp
            xStammTyp = xUsedStammTyp
            If StammtypenSelectX > 1 Then els4F.mStamm_Typen(xUsedStammTypNr).Checked = True
        Else

            ' With several types, each code is read as 2 characters every 3 positions. For example
            ' "01,03" ticks menu entries 1 and 3. No type-specific columns are shown, and
            ' xUsedStammTypNr is set to -1.
            For xl = 1 To len3 Step 3
                UB = StringToInt(Mid(xStammTyp, xl, 2), 0, 0, 4)
                els4F.mStamm_Typen(UB).Checked = True
            Next xl
            xUsedStammTypNr = -1
            xStammTyp = LG(1008)
            els4F.lblTitle.Text = using1S(LG(548), xStammTyp)
            lv1.lKey = "tvlv-" & "seltrspndr"
        End If
        Last_EditTitle = els4F.lblTitle.Text
        Last_Edit = UCase(xStammTyp)
        els4F.sb2.Items.Item(0).Text = Last_Edit
        els4F.HelpContextID = 5110


        ' KartenNrLen sizes the card column, which gets about 105 units per character but at least
        ' 1200, and it pads card numbers in the rows.
        KartenNrLen = Get_KartenLen(DbError)
        If DbError Then Exit Function


        With els4F.lvCol
            .Clear(True)
            .Width = lv1.Width
            .ColumnHeaders.Add(LG(337), CPixelsX(1885))
            .SetColumnTag("desc")
            If ShowMandant Then
                .ColumnHeaders.Add(LG(291), CPixelsX(685), HorizontalAlignment.Center)
                .SetColumnTag("mndt")
            End If
            .ColumnHeaders.Add(karte, CPixelsX(MaxI(1200, KartenNrLen * 105)), HorizontalAlignment.Center)
            .SetColumnTag("kart")
            ' The three caption columns are added only for a single-type selection, and the rows
            ' below repeat the same check.
            If lv1.lKey <> "tvlv-" & "seltrspndr" Then
                .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 1), CPixelsX(1285), HorizontalAlignment.Left)
                .SetColumnTag("fld1")
                .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 2), CPixelsX(1285), HorizontalAlignment.Left)
                .SetColumnTag("fld2")
                .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 3), CPixelsX(1285), HorizontalAlignment.Left)
                .SetColumnTag("fld3")
            End If

            .FitColumnWidth1(1, 1885)
        End With
        CopyColumnHeaders(els4F.lvCol, lv1)

        With els4F.lvCol
            .Clear(True)
            .Width = lv2.Width
            .ColumnHeaders.Add(LG(337), CPixelsX(1885))
            .SetColumnTag("desc")
            .ColumnHeaders.Add(LG(359), CPixelsX(840), HorizontalAlignment.Center)
            .SetColumnTag("s_id")
            If UserIsDBA Then
                .ColumnHeaders.Add(LG(523), CPixelsX(1285), HorizontalAlignment.Center)
                .SetColumnTag("trsp")
            End If
            .ColumnHeaders.Add(LG(206), 70)
            .SetColumnTag("stat")
            .ColumnHeaders.Add(LG(1170), 103)
            .SetColumnTag("gbis")
            If PRO_TRSMODE_INDIZIERT Then
                .ColumnHeaders.Add(LG(1525), CPixelsX(840), HorizontalAlignment.Right)
                .SetColumnTag("i_nr")
            End If
            If PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT Then
                If PRO_TRSMODE_INTELLIGENT Then
                    .ColumnHeaders.Add(Format2(LG(1170), LG(1373)), CPixelsX(1545))
                Else
                    .ColumnHeaders.Add(Format2(LG(1170), LG(1372)), CPixelsX(1545))
                End If
                .SetColumnTag("gu_b")
            End If
            If ShowMandant Then
                .ColumnHeaders.Add(LG(291), CPixelsX(685), HorizontalAlignment.Center)
                .SetColumnTag("mndt")
            End If
            .ColumnHeaders.Add(karte, CPixelsX(MaxI(1200, KartenNrLen * 105)), HorizontalAlignment.Center)
            .SetColumnTag("kart")
            If lv1.lKey <> "tvlv-" & "seltrspndr" Then
                .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 1), CPixelsX(1285), HorizontalAlignment.Left)
                .SetColumnTag("fld1")
                .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 2), CPixelsX(1285), HorizontalAlignment.Left)
                .SetColumnTag("fld2")
                .ColumnHeaders.Add(xFeld(xUsedStammTypNr, 3), CPixelsX(1285), HorizontalAlignment.Left)
                .SetColumnTag("fld3")
            End If

            .ColumnHeaders.Add(LG(150), CPixelsX(1545))
            .SetColumnTag("g_am")
            .ColumnHeaders.Add(LG(151), CPixelsX(1695))
            .SetColumnTag("gvon")
            .FitColumnWidth1(1, 1885)
        End With
        CopyColumnHeaders(els4F.lvCol, lv2)

        ' LastStammTypNr keeps the shown type number, or -1 for a mixed selection.
        LastStammTypNr = xUsedStammTypNr


        Dim tName As String = "quadalin.VStamms"
        Dim StammFieldList As String = "StammNr,StammTyp,Name,Vorname,TransponderTyp,TransponderSNr,KartenNr,gesperrt,Feld1,Feld2,Feld3,LetzteAenderung_am,LetzteAenderung_von,Gueltig_von,Gueltig_bis,MandantNr,ST_S2,ST_T2"
        Dim SqlWhere As String = "where StammNr in (" & xStammNr & ")", SqlOrder As String
        SqlOrder = "order by Name,Vorname,KartenNr,StammNr"

        Dim Fld1 As String, Fld2 As String
        Dim FieldCount As Integer = 18
        ' The buffer holds at least one row, even when the count is zero.
        Dim RecCnt As Integer = MaxI(StammAnz, 1)
        Dim RecLen As Integer
        Dim IsEOF As Boolean
        Dim DataFields(RecCnt, FieldCount) As String


        If Not ReadXRowsXFields(tName, StammFieldList, SqlWhere, SqlOrder, FieldCount, RecCnt, DataFields, 100, RecLen, IsEOF, 0, 0) Then DataFields = Nothing : Return False
        ' The current date and a 4-digit time are joined into one number, so it can be compared
        ' with validity values converted by DateTimeDbToDouble.
        SollDatum = Val(DATE_CHK.DateToInteger & str0(DATE_CHK.TimeToInteger, 4))

        For Anz = 1 To RecLen
            ' Type and serial are zero-filled to 2 and 8 characters when their stored length
            ' differs.
            If Len(DataFields(Anz, 5)) <> 2 Then
                Fld1 = str0S(DataFields(Anz, 5), 2)
            Else : Fld1 = DataFields(Anz, 5)
            End If
            If Len(DataFields(Anz, 6)) <> 8 Then
                Fld2 = str0S(DataFields(Anz, 6), 8)
            Else : Fld2 = DataFields(Anz, 6)
            End If
            ' lv1 keys include both type and StammNr, while lv2 keys use "S-type-StammNr". Both
            ' stay unique because StammNr is part of each key.
            key11 = "tvlv-trspndr_" & DataFields(Anz, 2) & "_" & DataFields(Anz, 1)
            SnrTsnr8 = using2S("S-#-#", Fld1, DataFields(Anz, 1))
            SflTsnr8 = using2S("#.#", Fld1, Fld2)
            d_Ok_ = False
            OutP_OK = True
            ' gesperrt "1" marks the row blocked and shows the LG(538) status. Otherwise a record
            ' outside its Gueltig_von to Gueltig_bis range gets the alternate icon and the LG(677)
            ' status, and a valid one gets ".....".
            Select Case DataFields(Anz, 8)
                Case "1"
                    iconIndex = N_TTYP_BUTLER
                    d_Ok_ = True
                Case Else
                    vonDatum = DATE_CHK.DateTimeDbToDouble(DataFields(Anz, 14))
                    bisDatum = DATE_CHK.DateTimeDbToDouble(DataFields(Anz, 15))
                    If vonDatum <= SollDatum And bisDatum >= SollDatum Then
                        iconIndex = Select_Trsp_Icon(Fld1, False)
                    Else
                        iconIndex = Select_Trsp_Icon(Fld1, True)
                        OutP_OK = False
                    End If
            End Select
            name1 = NameVorname(DataFields(Anz, 3), DataFields(Anz, 4))

            itmX1 = lv1.ListItems.Add(key11, name1, iconIndex)
            ' Rows with MandantNr "0" are coloured with QBColor(1) in both lists.
            If DataFields(Anz, 16) = "0" Then
                itmX1.ForeColor = System.Drawing.ColorTranslator.FromOle(QBColor(1))
            End If
            If ShowMandant Then itmX1.SubItems.Add(DataFields(Anz, 16))
            itmX1.SubItems.Add(strSpaceS(DataFields(Anz, 7), KartenNrLen))
            If lv1.lKey <> "tvlv-" & "seltrspndr" Then
                itmX1.SubItems.Add(DataFields(Anz, 9))
                itmX1.SubItems.Add(DataFields(Anz, N_TTYP_BUTLER))
                itmX1.SubItems.Add(DataFields(Anz, 11))
            End If

            itmX2 = lv2.ListItems.Add(SnrTsnr8, name1, iconIndex)
            ' Only the first row of lv2 is selected, so a later selection handler has a record to
            ' start from.
            If Anz = 1 Then itmX2.Selected = True
            If DataFields(Anz, 16) = "0" Then
                itmX2.ForeColor = System.Drawing.ColorTranslator.FromOle(QBColor(1))
            End If
            itmX2.SubItems.Add(strSpaceS(DataFields(Anz, 1), 6))
            If UserIsDBA Then
                ' For an undefined transponder type, placeholder dots are shown instead of the
                ' type.serial text.
                If Fld1 = TTYP_UNDEFINIERT Then
                    itmX2.SubItems.Add("..........")
                Else
                    itmX2.SubItems.Add(SflTsnr8)
                End If
            End If
            If d_Ok_ Then
                itmX2.SubItems.Add(LG(538))
            Else
                If Not OutP_OK Then
                    itmX2.SubItems.Add(LG(677))
                Else
                    itmX2.SubItems.Add(".....")
                End If
            End If

            itmX2.SubItems.Add(DATABASE.DateTimeDbToSort(DataFields(Anz, 15)))
            If PRO_TRSMODE_INDIZIERT Then

                ' An empty or negative ST_S2 is shown as dots. Otherwise the stored value is shown
                ' plus one, so 0 is shown as 1.
                If DataFields(Anz, 17) = "" Then
                    IND_NR = 0
                Else
                    IND_NR = valI(DataFields(Anz, 17))
                    If IND_NR < 0 Then
                        IND_NR = 0
                    Else
                        IND_NR += 1
                    End If
                End If
                If IND_NR = 0 Then
                    itmX2.SubItems.Add("..........")
                Else
                    itmX2.SubItems.Add(IND_NR)
                End If
            End If
            If (PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT) Then
                ' An empty ST_T2 is shown as dots, and any other value as a sortable date.
                If DataFields(Anz, 18) = "" Then
                    itmX2.SubItems.Add("..........")
                Else
                    itmX2.SubItems.Add(DATABASE.DateTimeDbToSort(DataFields(Anz, 18)))
                End If
            End If
            If ShowMandant Then itmX2.SubItems.Add(DataFields(Anz, 16))
            itmX2.SubItems.Add(strSpaceS(DataFields(Anz, 7), KartenNrLen))
            If lv1.lKey <> "tvlv-" & "seltrspndr" Then
                itmX2.SubItems.Add(DataFields(Anz, 9))
                itmX2.SubItems.Add(DataFields(Anz, N_TTYP_BUTLER))
                itmX2.SubItems.Add(DataFields(Anz, 11))
            End If

            itmX2.SubItems.Add(DATABASE.DateTimeDbToSort(DataFields(Anz, N_TTYP_HITAG_S)))
            itmX2.SubItems.Add(DataFields(Anz, 13))
        Next Anz

        DataFields = Nothing
        Get_Selected_Stamms_lv12 = True
    End Function

End Module
