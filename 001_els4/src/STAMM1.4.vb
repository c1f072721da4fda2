' Loads the card-holder records of one chosen holder type from quadalin.Stamms into two list views
' on the main form, and writes single-field and timestamp changes back to that table through
' SQL_ExecUpdateStatement. Get_Stamms_lv12 first builds the headers of both lists, then counts the
' records of the type. When the count exceeds MaxListTrspndr + 99, it calls Fill_VonBis_cb to
' build a range combobox and reads only the page chosen there. The module shares state such as
' xUsedStammTypNr, KartenNrLen and cbVonBisInfo, and sets CheckMandant to True before every
' ReadXRowsXFields call. Get_STyp_Select builds the WHERE clause that hides holder types the user
' may not see.
Option Strict Off
Option Explicit On

Imports skwcomm4
Imports System.Windows.Forms
Imports System.Drawing
Imports skctrl4
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Module STAMM1

    ''' <summary>
    ''' Fills cb1 with one "from - to" entry per page of MaxListTrspndr names, and stores each
    ''' page's first row number as the item data. Tag records the type, so Get_Stamms_lv12 rebuilds
    ''' only when the type changes or a refresh is asked for. Example with MaxListTrspndr = 500 and
    ''' 1050 records: i2 = 1001, and the remainder of 50 lowers it to 1000, giving pages 1-500 and
    ''' 501-1050. With 1200 records the remainder of 200 keeps i2 = 1001, giving 1-500, 501-1000 and
    ''' 1001-1200.
    ''' </summary>
    Private Sub Fill_VonBis_cb(ByVal cb1 As ComboBox, ByVal sTyp As String, ByVal StammTypCnt As Integer)
        Dim i As Integer, i1 As Integer, i2 As Integer, r_cnt As Integer
        Dim index As Integer, L As Integer, hd1 As Boolean, rdCnt As Integer, fillpercent As Integer, StammNr As Integer
        Dim von8 As String, bis8 As String, u20 As String
        Dim xFeld(,) As String
        cb1.Items.Clear()
        cb1.Tag = sTyp
        ReDim xFeld(StammTypCnt, 1)
        CheckMandant = True
        ' Only the Name column is read, in the same sort order as the page read in
        ' Get_Stamms_lv12, so row i here matches row i there.
        hd1 = ReadXRowsXFields("quadalin.Stamms", "Name", "where StammTyp=" & AddHk(sTyp), "order by Name,Vorname,KartenNr,StammNr", 1, StammTypCnt, xFeld, 100, rdCnt, False, 0, 0)
        If Not hd1 Then xFeld = Nothing : Exit Sub
        i2 = (StammTypCnt \ MaxListTrspndr) * MaxListTrspndr + 1
        If (StammTypCnt Mod MaxListTrspndr) <= 99 Then Call decrI(i2, 1) 'zweite unpassende Gruppe der unteren Liste zusammenlegen mit den letzten
        ' An entry is the last one when i1 reaches i2 or the next step would pass it; its end
        ' label then uses the final record rather than a full page.
        For i1 = 1 To i2 Step MaxListTrspndr
            ' Each label is the name cut or padded to 8 characters, followed by "...".
            von8 = Left(xFeld(i1, 1) & Space(8), 8) & "..."
            If i1 = i2 Or i1 + MaxListTrspndr > i2 Then
                bis8 = Left(xFeld(StammTypCnt, 1) & Space(8), 8) & "..."
            Else
                bis8 = Left(xFeld(i1 + (MaxListTrspndr - 1), 1) & Space(8), 8) & "..."
            End If
            index = cb1.Items.Add(von8 & " - " & bis8)
            Support.SetItemData(cb1, index, i1)
        Next
        xFeld = Nothing
    End Sub

    ''' <summary>
    ''' Shows the holders of type SelStammTypNr. lv1 gets a short list (name, client, card, three
    ''' fields), and lv2 gets a detailed list with status, validity, transponder data and change
    ''' info. Returns True when the lists were built, and also when the type has no records. Returns
    ''' False on SelStammTypNr = -1, on a database error or on a failed read.
    ''' </summary>
    Public Function Get_Stamms_lv12(ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, ByVal SelStammTypNr As Integer, ByVal IsRefresh As Boolean) As Boolean
        Dim key1a As ListViewItem = Nothing, key2a As ListViewItem = Nothing
        Dim i As Integer, ikey As Integer, s_t As String, t_id As String, u20 As String
        Dim DbError As Boolean

        Dim StammNr As Integer, xFeld(,) As String, rdCnt As Integer, hd1 As Boolean, kz As Boolean, vbkz As Boolean
        Dim i1 As Integer, i2 As Integer, r_cnt As Integer, index As Integer, L As Integer
        Dim L1 As Integer, L2 As Integer, LKey1 As String, nam1 As String, LastKey1 As String, hEvent As IntPtr, pid As Integer
        Dim fillpercent As Integer, gText As Integer, dsa As Integer, dse As Integer
        Dim datefrom As String, dateto As String
        Dim DateNow As Double, DateVon As Double, DateBis As Double
        Dim StammTypCnt As Integer
        Dim SNr8 As String
        Dim lok2 As Boolean
        Dim tTyp As String
        Dim idx As Integer

        ' Handle_Refresh_lv2 is called in three stages: 1 before the rows are built, 2 after each
        ' lv2 row is added, 3 after the last row.
        Call Handle_Refresh_lv2(1, lv2, key2a, IsRefresh)
        My.Forms.els4F.lv2_ClearTitle(False)
        lv2.Tag = "Key_Stamms"

        If SelStammTypNr = -1 Then
            Call BeepZ() : Exit Function
        End If
        If xUsedStammTypNr <> SelStammTypNr Then
            xUsedStammTypNr = SelStammTypNr
        End If

        s_t = ELS_4.xFeld(xUsedStammTypNr, 4)
        My.Forms.els4F.lblTitle.Text = Using1S(LG(1009), s_t)
        Last_EditTitle = My.Forms.els4F.lblTitle.Text
        Last_Edit = UCase(s_t) : My.Forms.els4F.sb2.Items(0).Text = Last_Edit
        My.Forms.els4F.HelpContextID = 5110

        KartenNrLen = Get_KartenLen(DbError)
        If DbError Then Exit Function

        ' lvCol serves only as a scratch header list: it is built for lv1, copied, then cleared
        ' and rebuilt for lv2. The column tags set here must follow the order in which SubItems
        ' are added further down.
        With My.Forms.els4F.lvCol
            .Clear(True) : .Width = lv1.Width
            .ColumnHeaders.Add(LG(337), CPixelsX(1885)) : .SetColumnTag("desc")
            If ShowMandant Then
                .ColumnHeaders.Add(LG(291), CPixelsX(685), HorizontalAlignment.Center) : .SetColumnTag("mndt") 'MandantNr
            End If
            ' The card column grows with the longest stored card number, with a floor of 1200: for
            ' KartenNrLen = 16 it is 16 * 105 = 1680.
            .ColumnHeaders.Add(karte, CPixelsX(MaxI(1200, KartenNrLen * 105)), HorizontalAlignment.Center) : .SetColumnTag("kart")
            .ColumnHeaders.Add(ELS_4.xFeld(xUsedStammTypNr, 1), CPixelsX(1285), HorizontalAlignment.Left) : .SetColumnTag("fld1")
            .ColumnHeaders.Add(ELS_4.xFeld(xUsedStammTypNr, 2), CPixelsX(1285), HorizontalAlignment.Left) : .SetColumnTag("fld2")
            .ColumnHeaders.Add(ELS_4.xFeld(xUsedStammTypNr, 3), CPixelsX(1285), HorizontalAlignment.Left) : .SetColumnTag("fld3")
            .FitColumnWidth1(1, 1885)
        End With
        Call CopyColumnHeaders(My.Forms.els4F.lvCol, lv1)

        With My.Forms.els4F.lvCol
            .Clear(True) : .Width = lv2.Width
            .ColumnHeaders.Add(LG(337), CPixelsX(1885)) : .SetColumnTag("desc")
            .ColumnHeaders.Add(LG(359), CPixelsX(840), HorizontalAlignment.Center) : .SetColumnTag("s_id")
            If UserIsDBA Then
                .ColumnHeaders.Add(LG(523), CPixelsX(1285), HorizontalAlignment.Center) : .SetColumnTag("trsp")
            End If
            .ColumnHeaders.Add(LG(206), 70) : .SetColumnTag("stat") 'gesperrt
            .ColumnHeaders.Add(LG(1170), 103) : .SetColumnTag("gbis") 'GültigBis
            If PRO_TRSMODE_INDIZIERT Then
                .ColumnHeaders.Add(LG(1525), CPixelsX(840), HorizontalAlignment.Right) : .SetColumnTag("i_nr") 'Indizierungs-Nr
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
                .ColumnHeaders.Add(LG(291), CPixelsX(685), HorizontalAlignment.Center) : .SetColumnTag("mndt") 'MandantNr
            End If
            .ColumnHeaders.Add(karte, CPixelsX(MaxI(1200, KartenNrLen * 105)), HorizontalAlignment.Center) : .SetColumnTag("kart")
            .ColumnHeaders.Add(ELS_4.xFeld(xUsedStammTypNr, 1), CPixelsX(1285), HorizontalAlignment.Left) : .SetColumnTag("fld1")
            .ColumnHeaders.Add(ELS_4.xFeld(xUsedStammTypNr, 2), CPixelsX(1285), HorizontalAlignment.Left) : .SetColumnTag("fld2")
            .ColumnHeaders.Add(ELS_4.xFeld(xUsedStammTypNr, 3), CPixelsX(1285), HorizontalAlignment.Left) : .SetColumnTag("fld3")
            .ColumnHeaders.Add(LG(150), CPixelsX(1545)) : .SetColumnTag("g_am")
            .ColumnHeaders.Add(LG(151), CPixelsX(1695)) : .SetColumnTag("gvon")
            .FitColumnWidth1(1, 1885)
        End With
        Call CopyColumnHeaders(My.Forms.els4F.lvCol, lv2)

        LastStammTypNr = xUsedStammTypNr
        s_t = str0(xUsedStammTypNr, 2)
        StammTypCnt = clsTrspndr.Get_StammTypCount(s_t, DbError)
        If DbError Then Exit Function

        If StammTypCnt = 0 Then
            My.Forms.els4F.cbVonBis.Visible = False
            GoTo Get_Stamms_OK
        End If

        ' Paging starts only above MaxListTrspndr + 99 records, because a remainder of up to 99
        ' rows is merged into the last page.
        If StammTypCnt > MaxListTrspndr + 99 Then
            With My.Forms.els4F.cbVonBis
                ' The combobox is rebuilt when it is empty, when it was built for another type, or
                ' on a refresh; otherwise the user's page choice is kept.
                If .Items.Count = 0 Or CStr(.Tag) <> s_t Or IsRefresh Then
                    Call Fill_VonBis_cb(My.Forms.els4F.cbVonBis, s_t, StammTypCnt)
                    If .Items.Count = 0 Then Exit Function
                    .SelectedIndex = 0
                End If
                .Visible = True
                My.Forms.els4F.tbToolBar.Refresh()
                dsa = Support.GetItemData(My.Forms.els4F.cbVonBis, .SelectedIndex)
                ' The last page can hold up to MaxListTrspndr + 99 rows (a full page plus the
                ' merged remainder), so the read size is enlarged for it.
                If .SelectedIndex = .Items.Count - 1 Then
                    dse = StammTypCnt : r_cnt = MaxListTrspndr + 99
                Else
                    dse = dsa + (MaxListTrspndr - 1) : r_cnt = MaxListTrspndr
                End If
                ' Range text such as "501-1050 / 1050".
                cbVonBisInfo = dsa & "-" & dse & " / " & StammTypCnt
            End With
        Else
            My.Forms.els4F.cbVonBis.Visible = False
            My.Forms.els4F.tbToolBar.Refresh()
            ' Without paging, every record of the type is read from the start.
            dsa = 0 : r_cnt = StammTypCnt : cbVonBisInfo = ""
        End If

        Const fCnt1 As Integer = 17

        ReDim xFeld(r_cnt, fCnt1)
        CheckMandant = True
        ' The 1-based columns of xFeld are: 1 StammNr, 2 Name, 3 Vorname, 4 TransponderTyp, 5
        ' TransponderSNr, 6 KartenNr, 7 gesperrt, 8-10 Feld1-3, 11-12 last change at/by, 13
        ' MandantNr, 14-15 Gueltig_von/bis, 16 ST_S2, 17 ST_T2.
        hd1 = ReadXRowsXFields("quadalin.Stamms", "StammNr,Name,Vorname,TransponderTyp,TransponderSNr,KartenNr,gesperrt,Feld1,Feld2,Feld3,LetzteAenderung_am,LetzteAenderung_von,MandantNr,Gueltig_von,Gueltig_bis,ST_S2,ST_T2", "where StammTyp=" & AddHk(s_t), "order by Name,Vorname,KartenNr,StammNr", fCnt1, r_cnt, xFeld, 100, rdCnt, False, dsa, 0)
        If Not hd1 Then xFeld = Nothing : Exit Function

        ' Joins the current date digits with the time padded to four digits into one number, which
        ' is compared below with the converted validity dates.
        DateNow = Val(DateToInteger & str0(TimeToInteger, 4))

        'TRANSPONDER
        For i = 1 To rdCnt
            ' lv1 keys carry the holder type and StammNr, while lv2 keys carry the transponder
            ' type and StammNr; tvlvStammKey later maps an lv2 key back to its lv1 key.
            LKey1 = "tvlv-trspndr_" & str0(xUsedStammTypNr, 2) & "_" & xFeld(i, 1)
            LastKey1 = "S-" & xFeld(i, 4) & "-" & xFeld(i, 1)
            vbkz = False : hd1 = True
            ' A locked record (gesperrt = "1") gets the N_TTYP_BUTLER icon and skips the validity
            ' check. hd1 is reused from here on as a "currently valid" flag.
            Select Case xFeld(i, 7)
                Case "1"
                    L = N_TTYP_BUTLER : vbkz = True
                Case Else
                    DateVon = DateTimeDbToDouble(xFeld(i, 14))
                    DateBis = DateTimeDbToDouble(xFeld(i, 15))
                    ' A record is valid when now lies inside Gueltig_von to Gueltig_bis, both ends
                    ' included; otherwise it gets the expired icon variant.
                    If DateVon <= DateNow And DateBis >= DateNow Then
                        L = Select_Trsp_Icon(xFeld(i, 4), False)
                    Else
                        L = Select_Trsp_Icon(xFeld(i, 4), True) : hd1 = False
                    End If
            End Select
            nam1 = NameVorname(xFeld(i, 2), xFeld(i, 3))
            key1a = lv1.ListItems.Add(LKey1, nam1, L)
            key2a = lv2.ListItems.Add(LastKey1, nam1, L)
            Call Handle_Refresh_lv2(2, lv2, key2a, IsRefresh)

            ' Records with MandantNr "0" are shown in QBColor(1) in both lists.
            If xFeld(i, 13) = "0" Then
                key1a.ForeColor = System.Drawing.ColorTranslator.FromOle(QBColor(1))
                key2a.ForeColor = System.Drawing.ColorTranslator.FromOle(QBColor(1))
            End If

            ' From here on, the lv2 SubItems must be added in exactly the order of the lv2
            ' headers, including the same optional DBA, mode and client columns; otherwise values
            ' land under the wrong heading.
            key2a.SubItems.Add(strSpaceS(xFeld(i, 1), 6))

            If UserIsDBA Then
                If xFeld(i, 4) = TTYP_UNDEFINIERT Then
                    key2a.SubItems.Add("..........")
                Else
                    key2a.SubItems.Add(xFeld(i, 4) & "." & xFeld(i, 5))
                End If
            End If
            If vbkz Then
                key2a.SubItems.Add(LG(538)) 'Benutzerkarte
            Else
                If Not hd1 Then
                    key2a.SubItems.Add(LG(677)) 'abgelaufen
                Else
                    key2a.SubItems.Add(".....")
                End If
            End If
            key2a.SubItems.Add(DateTimeDbToSort(xFeld(i, 15)))

            ' ST_S2 is displayed one higher than stored: "4" shows as 5. An empty or negative
            ' value shows as dots.
            If PRO_TRSMODE_INDIZIERT Then
                If xFeld(i, 16) = "" Then
                    ikey = 0
                Else
                    ikey = valI(xFeld(i, 16))
                    If ikey < 0 Then ikey = 0 Else ikey += 1
                End If
                If ikey = 0 Then
                    key2a.SubItems.Add("..........")
                Else
                    key2a.SubItems.Add(ikey)
                End If
            End If
            If PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT Then
                If xFeld(i, 17) = "" Then
                    key2a.SubItems.Add("..........")
                Else
                    key2a.SubItems.Add(DateTimeDbToSort(xFeld(i, 17)))
                End If
            End If

            If ShowMandant Then
                key1a.SubItems.Add(xFeld(i, 13))
                key2a.SubItems.Add(xFeld(i, 13))
            End If
            key1a.SubItems.Add(strSpaceS(xFeld(i, 6), KartenNrLen))
            key2a.SubItems.Add(strSpaceS(xFeld(i, 6), KartenNrLen))

            key1a.SubItems.Add(xFeld(i, 8))
            key2a.SubItems.Add(xFeld(i, 8))
            key1a.SubItems.Add(xFeld(i, 9))
            key2a.SubItems.Add(xFeld(i, 9))
            key1a.SubItems.Add(xFeld(i, 10))
            key2a.SubItems.Add(xFeld(i, 10))
            key2a.SubItems.Add(DateTimeDbToSort(xFeld(i, 11))) 'geaendert
            key2a.SubItems.Add(xFeld(i, 12)) 'geaendert von
        Next
        xFeld = Nothing

        ' On refresh, the row selected in lv2 is looked up again in lv1 so that both lists point
        ' at the same holder.
        Call Handle_Refresh_lv2(3, lv2, key2a, IsRefresh)
        If IsRefresh Then
            key2a = lv2.SelectedItem
            If key2a IsNot Nothing Then
                LKey1 = tvlvStammKey(key2a.Name, DbError)
                If DbError Then Exit Function
                lv1.SelectKeyItem(LKey1, False, False, True)
                lv1.SelectKeyItem(LKey1, True, False, True)
            End If
        End If
        ' In list view the first column is half the width minus 40, kept between 100 and 200: a
        ' width of 500 gives 250 - 40 = 210, capped to 200.
        If lv1.View = View.List Then lv1.Columns(0).Width = MinI(MaxI(140, lv1.Width \ 2) - 40, 200)
Get_Stamms_OK:
        Get_Stamms_lv12 = True
    End Function

    ''' <summary>
    ''' Assigns a new transponder type and serial to a holder and clears its lock, stamping the
    ''' change with the current operator. tTyp2Hk and tSNr8Hk go into the SQL text unchanged, so
    ''' they must already be in SQL literal form.
    ''' </summary>
    Public Function Update_FFTyp_TransponderSNr(ByVal StammNr As Integer, ByVal tTyp2Hk As String, ByVal tSNr8Hk As String, ByVal StammMndt As Integer) As Boolean
        Dim SQLstring As String, Msg As String, DbError As Boolean
        Dim tmp1 As String

        Msg = "quadalin.Stamms"
        tmp1 = "TransponderTyp=" & tTyp2Hk & ","
        tmp1 = tmp1 & "TransponderSNr=" & tSNr8Hk & ","
        tmp1 = tmp1 & "gesperrt=0,"
        tmp1 = tmp1 & "LetzteAenderung_am=now(*),"
        tmp1 = tmp1 & "LetzteAenderung_von=" & AddHk(bediener)
        SQLstring = Using2S("update # set # ", Msg, tmp1)
        SQLstring = SQLstring & "where StammNr=" & StammNr

        Msg = Get_KartenName20(StammNr) & " : "
        ' The journal text skips the first character of each passed value and takes 2 and 8
        ' characters, e.g. type and serial shown as TT.SSSSSSSS. The # stays in the text as it is.
        Msg = Msg & LG(550) & ": # -> " & Mid(tTyp2Hk, 2, 2) & "." & Mid(tSNr8Hk, 2, 8)
        If Not SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", Msg, SQLstring, 0, DbError, bediener, StammMndt, True) Then Exit Function

        Update_FFTyp_TransponderSNr = True
    End Function

    ''' <summary>
    ''' Sets one column of one holder, writes a journal line (card name plus journal), and on
    ''' success returns True. xfield goes into the statement as a column name exactly as passed.
    ''' </summary>
    Public Function Update_StammFeldX(ByVal StammNr As Integer, ByVal xfield As String, ByVal xset As String, _
                                      ByVal journal As String, ByVal uid As String, ByVal DoCommit As Boolean) As Boolean
        Dim SQLstring As String, Msg As String, tmp1 As String, DbError As Boolean

        Msg = "quadalin.Stamms"
        ' The text "null" stores SQL NULL; any other value is quoted through AddHk.
        If xset = "null" Then
            tmp1 = Using1S("#=null", xfield)
        Else
            tmp1 = Using2S("#=#", xfield, AddHk(xset))
        End If

        SQLstring = Using2S("update # set # ", Msg, tmp1)
        SQLstring = SQLstring & "where StammNr=" & StammNr

        Msg = Get_KartenName20(StammNr) & " : "

        If Not SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", Msg & journal, SQLstring, 0, DbError, uid, mandant.MandantNr, DoCommit) Then Exit Function
        ' A change of the lock column is also passed on as an online "ZU" command, but only after
        ' the update succeeded.
        If StrEqual(xfield, "gesperrt") Then Call Send_OnlineCmd("ZU", 0, StammNr, xset, False, 0, False)
        Update_StammFeldX = True
    End Function

    ''' <summary>
    ''' Sets one column only if its stored value differs, with no journal entry. UpdateDone is set
    ''' only when an update really ran, so the caller must initialise it. Returns True both for "no
    ''' change needed" and for a successful update.
    ''' </summary>
    Public Function UpdateX_StammFeldX(ByVal StammNr As Integer, ByVal xfield As String, ByVal xset As String, ByRef UpdateDone As Boolean, _
                                       ByVal DoCommit As Boolean) As Boolean
        Dim ValCheck As Boolean, DbError As Boolean, DoDateTime As Boolean
        Dim SQLstring As String, Msg As String, tmp1 As String, WhereStatement As String, OldXset As String

        Msg = "quadalin.Stamms"
        WhereStatement = WhereStammNr(StammNr)
        ' A failed read returns False without touching the table.
        OldXset = Get_Field(Msg, xfield, WhereStatement, DbError, False)
        If DbError Then Exit Function
        If OldXset = xset Then UpdateX_StammFeldX = True : Exit Function

        Select Case xfield
            Case "Gueltig_von", "Gueltig_bis"
                If Mid(OldXset, 1, 16) = Mid(xset, 1, 16) Then UpdateX_StammFeldX = True : Exit Function 'Sekunden abziehen sonst Fehler
                ' For the two validity fields, any text that is not a date, including "null" and
                ' "now(*)", is replaced by the GU_VON or GU_BIS default before it is written.
                If Not IsDate(xset) Then
                    If DO_DEBUGMODE Then MsgBoxDbg("Date/Time Error: " & xset, MsgBoxStyle.Exclamation, "")
                    If xfield = "Gueltig_von" Then
                        xset = GU_VON()
                    Else
                        xset = GU_BIS()
                    End If
                End If
                DoDateTime = True
        End Select

        ' "null" becomes SQL NULL, "now(*)" goes in unquoted as an expression, validity dates go
        ' through Convert_DateTime, and other values are quoted.
        If xset = "null" Then
            tmp1 = Using1S("#=null", xfield)
        ElseIf xset = "now(*)" Then
            tmp1 = Using2S("#=#", xfield, xset)
        ElseIf DoDateTime Then
            tmp1 = Using2S("#=#", xfield, Convert_DateTime(xset))
        Else
            tmp1 = Using2S("#=#", xfield, AddHk(xset))
        End If

        SQLstring = Using2S("update # set # ", Msg, tmp1)
        SQLstring = SQLstring & WhereStatement

        ' ValCheck receives the database error flag of the update; the result itself decides the
        ' return value.
        If Not SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", "", SQLstring, 0, ValCheck, "", -1, DoCommit) Then Exit Function
        UpdateDone = True
        UpdateX_StammFeldX = True
    End Function

    Public Function Update_Stamm_T1T2(ByVal StammNr As Integer, ByVal STT1 As String, ByVal STT2 As String, ByVal DoCommit As Boolean) As Boolean
        ' Without indexed or intelligent transponder mode, there is nothing to store and the call
        ' counts as successful.
        If Not (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT) Then Update_Stamm_T1T2 = True : Exit Function
        Dim ValCheck As Boolean
        Dim SQLstring As String, Msg As String, tmp1 As String, WhereStatement As String, ST_datetime As String

        Msg = "quadalin.Stamms"
        WhereStatement = WhereStammNr(StammNr)

        ' "now(*)" (the programming time the Hitag-S programming passes) goes in unquoted as an
        ' expression, as in UpdateX_StammFeldX; a quoted one stored the text now(*).
        If STT1 = "now(*)" Then ST_datetime = STT1 Else ST_datetime = Convert_DateTime(STT1)
        tmp1 = "ST_T1=" & ST_datetime & ","
        ' ST_T2 is always converted as a date/time; unlike ST_T1, it has no "now(*)" case.
        ST_datetime = Convert_DateTime(STT2)
        tmp1 = tmp1 & "ST_T2=" & ST_datetime
        ' Only the change time is updated here, not LetzteAenderung_von.
        tmp1 = tmp1 & ",LetzteAenderung_am=now(*)"
        SQLstring = Using2S("update # set # ", Msg, tmp1) & WhereStatement

        Update_Stamm_T1T2 = SQL_ExecUpdateStatement(Msg, "", "", SQLstring, 0, ValCheck, "", -1, DoCommit)
    End Function

    ''' <summary>
    ''' Stamps a holder as changed now by uid, which is cut to its first 20 characters.
    ''' </summary>
    Public Function Update_StammAenderung(ByVal StammNr As Integer, ByVal uid As String, ByVal DoCommit As Boolean) As Boolean
        Dim DbError As Boolean
        Dim SQLstring As String, Msg As String, tmp1 As String

        Msg = "quadalin.Stamms"
        tmp1 = "LetzteAenderung_am=now(*),"
        tmp1 = tmp1 & "LetzteAenderung_von=" & AddHk(Mid(uid, 1, 20))
        SQLstring = Using2S("update # set # ", Msg, tmp1)
        SQLstring = SQLstring & "where StammNr=" & StammNr

        If Not SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", "", SQLstring, 0, DbError, "", -1, DoCommit) Then Exit Function
        Update_StammAenderung = True
    End Function

    ''' <summary>
    ''' Returns the longest stored card number length, using the length function of the active SQL
    ''' dialect (MS-SQL, Firebird, otherwise MySQL). Rows without a card number are ignored.
    ''' </summary>
    Public Function Get_KartenLen(ByRef DbError As Boolean) As Integer
        If USE_MSSQL Then 'MS-SQL
            Get_KartenLen = Get_Result("quadalin.Stamms", "max(len(KartenNr))", "where KartenNr is not null", DbError)
        ElseIf USE_FBSQL Then 'FireBird-SQL
            Get_KartenLen = Get_Result("quadalin.Stamms", "max(strlen(KartenNr))", "where KartenNr is not null", DbError)
        Else 'MySQL
            Get_KartenLen = Get_Result("quadalin.Stamms", "max(length(KartenNr))", "where KartenNr is not null", DbError)
        End If
    End Function

    ''' <summary>
    ''' Builds a WHERE clause that hides the holder types 0 to 4 whose menu entry is disabled or
    ''' whose access right is 0, e.g. "where StammTyp not in ('&lt;a&gt;','&lt;b&gt;')". It returns
    ''' an empty text when nothing is hidden and no narrowing is chosen.
    ''' </summary>
    Public Function Get_STyp_Select() As String
        Dim SelStammTyp As String, sti As Short

        SelStammTyp = ""
        For sti = 0 To 4
            With My.Forms.els4F
                ' The access right of type sti is read at N_TTYP_BUTLER + sti, so the type numbers
                ' and these right slots run in parallel.
                If Not .mStamm_Typen(sti).Enabled Or ZUGRIFFSRECHT(N_TTYP_BUTLER + sti) = 0 Then
                    If SelStammTyp = "" Then
                        SelStammTyp = Using1S("where StammTyp not in ('#'", str0(sti, 2))
                    Else
                        SelStammTyp = SelStammTyp & Using1S(",'#'", str0(sti, 2))
                    End If
                End If
            End With
        Next
        If SelStammTyp <> "" Then SelStammTyp = SelStammTyp & ")"
        ' While lv2 shows a holder list of a chosen type, the user is asked whether to limit the
        ' selection to that type alone.
        If StammtypenSelectX > 1 AndAlso _
           CStr(My.Forms.els4F.lv2.Tag) = "Key_Stamms" AndAlso xUsedStammTypNr >= 0 Then
            ' On Yes, the exclusion list is replaced by the single type. StammtypenSelectX is set
            ' to 1, so later calls skip this question until it is raised again.
            If MsgBox1(LG(852), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then SelStammTyp = Using1S("where (StammTyp = '#')", str0(xUsedStammTypNr, 2)) : StammtypenSelectX = 1
        End If

        Get_STyp_Select = SelStammTyp
    End Function

End Module
