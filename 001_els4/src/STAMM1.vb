' Defines the code tables for master-record types and transponder types, and works on master
' records in the Stamms table: it keeps a record's transponder mode in step, maps a transponder
' type code to a fixed number, lets the user pick a record type, maintains validity windows and
' removes device access rights. The three validity checks follow one pattern: count the matching
' rows, read their StammNr and MandantNr, update each row with an audit entry and an online
' command, roll back on the first failure, and commit once at the end. Check_StammGueltigX
' unblocks records and sets gu_von_aktivieren=1, which is the flag that Check_StammGueltigVon
' later looks for, sends "G+" for and clears.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module STAMM1

    ''' <summary>
    ''' Record-type codes are two-digit strings "00" to "04"; StammTypUpdOk(4) has indices 0 to 4,
    ''' so it holds one flag for each of these five codes.
    ''' </summary>
    Public Const STAMMTYP_00 As String = "00" 'Mitarbeiter
    Public Const STAMMTYP_01 As String = "01" 'Kunden
    Public Const STAMMTYP_02 As String = "02" 'Transponder
    Public Const STAMMTYP_03 As String = "03" 'KFZ
    Public Const STAMMTYP_04 As String = "04" 'Firmen

    ''' <summary>
    ''' Transponder type codes are the two-digit hex form of the matching N_TTYP_ numbers below,
    ''' e.g. "0A" is 10, "0C" is 12, "2A" is 42 and "FF" is 255; TTYP_DEISTER_0X has no numeric
    ''' counterpart.
    ''' </summary>
    Public Const TTYP_HITAG_2 As String = "00" 'Hitag2  ELS1/ELS2
    Public Const TTYP_HITAG_1 As String = "01" 'Hitag1 ELS1/ELS2
    Public Const TTYP_DEISTER_ALT As String = "02" 'Deister Alt/ELS2
    Public Const TTYP_DEISTER_NEU As String = "03" ' Deister Neu /ELS2
    Public Const TTYP_DEISTER_0X As String = "0X" ' nur als Info
    Public Const TTYP_BUTLER As String = "0A" ' Transponder BUTLER
    Public Const TTYP_HITAG_S As String = "0C" ' Transponder HITAG S
    Public Const TTYP_EM_1 As String = "2A"
    Public Const TTYP_EM_2 As String = "2B"
    Public Const TTYP_UNDEFINIERT As String = "FF" 'Transponder undefiniert

    Public Const N_TTYP_HITAG_2 As Integer = 0 'Hitag2 ELS1/ELS2
    Public Const N_TTYP_HITAG_1 As Integer = 1 'Hitag1 ELS1/ELS2
    Public Const N_TTYP_DEISTER_ALT As Integer = 2 'Deister Alt/ELS2
    Public Const N_TTYP_DEISTER_NEU As Integer = 3 ' Deister Neu /ELS2
    Public Const N_TTYP_BUTLER As Integer = 10 ' Transponder BUTLER
    Public Const N_TTYP_HITAG_S As Integer = 12 ' Transponder Hitag-S
    Public Const N_TTYP_EM_1 As Integer = 42 ' Transponder EM
    Public Const N_TTYP_EM_2 As Integer = 43 ' Transponder EM
    Public Const N_TTYP_UNDEFINIERT As Integer = 255 'Transponder undefiniert

    ''' <summary>
    ''' Array bounds: xTransponderDesc(MAX_TRANSPONDERTYP_ALL) holds 10 entries, indices 0 to 9.
    ''' </summary>
    Public Const MAX_TRANSPONDERTYP_ELS1 As Short = 4
    Public Const MAX_TRANSPONDERTYP_ALL As Short = 9

    Private Const MAX_CARDREAD_ITEMS As Integer = 3000


    Public xTransponderDesc(MAX_TRANSPONDERTYP_ALL) As String
    Public StammTypUpdOk(4) As Boolean
    Public arX() As String
    Public grX() As Integer
    Public zuX(,) As Integer

    Public StammtypenSelect As String 'für Form selectF: z.B. "00,01,02,03"
    Public xUsedStammTyp As String
    Public cbVonBisInfo As String
    Public KartenNrLen As Integer
    Public lstItemCount As Integer
    Public lstItemIndex As Integer
    Public StammtypenSelectX As Integer
    Public StammtypenUpdateX As Integer
    Public xUsedStammTypNr As Integer
    Public StammtypenUpdateAllOk As Boolean
    Public TrspDeviceZuoErr As Boolean
    Private lstItemStammNr() As Integer
    Private LastStammTypNr As Integer


    ''' <summary>
    ''' Builds the where-clause used by the single-record updates, e.g. StammNr 42 gives "where
    ''' StammNr=42"; the caller appends it straight after the set part, so no leading space is
    ''' added.
    ''' </summary>
    Public Function WhereStammNr(ByVal StammNr As Integer) As String
        WhereStammNr = "where StammNr=" & StammNr
    End Function

    Public Function CheckAndUpdateTrspMode(ByVal StammNr As Integer, ByVal tTyp2 As String, ByVal tMode As Integer) As Boolean
        Dim DbError As Boolean
        Dim uflg As Boolean
        Dim tOldMode As String
        Dim sSet As String
        Dim xTable As String
        Dim xField As String
        Dim sWhere As String
        Dim MsgLine As String
        Dim MandantNr As Integer

        ' Only 0, 1 and 255 are accepted; any other mode is logged and reported as True, so the
        ' caller treats it as handled and nothing is written.
        Select Case tMode
            Case 0, 1, N_TTYP_UNDEFINIERT
            Case Else
                MsgLine = using1I("Ungültiger tMode=# in CheckAndUpdateTrspMode()", tMode)
                DebugInfo(MsgLine)
                CheckAndUpdateTrspMode = True
                Exit Function
        End Select

        xTable = "quadalin.Stamms"
        xField = "ST_S1"
        sWhere = WhereStammNr(StammNr)
        ' ST_S1 holds the stored mode as text, and it is compared with tMode.ToString, e.g. stored
        ' "1" against tMode 0 gives "0" <> "1" and an update follows. A read error leaves the
        ' function result at its default False.
        tOldMode = Get_Field(xTable, xField, sWhere, DbError, False)
        If DbError Then Exit Function
        'Aktuelle Einstellung...
        If tMode.ToString <> tOldMode Then
            'triggerType nicht richtig gesetzt in Stammtabelle!!! Update hier...
            'tTyp2-look-up kann jedes mal passieren, nur nicht mit Cache-Memory
            'Dort wir diese Abfrage nie zustande kommen
            If PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT Then
                ' z.B.
                ' Stammeinstellung ist PUBLIC-MODE
                ' Transponder (TTYP_HITAG_S) im Indiziert Modus ---> Fehlerquelle in COM_GU-Kommanofolge,
                ' es wird somit immer AuthModeTrsp zugeordnet
                ' Denkbar ist auch PUBLIC-MODE als mode0-Wert
                If tTyp2 = TTYP_HITAG_S AndAlso tMode = 0 Then
                    ' MandantNr stays -1 and the log text stays empty unless the stored mode was
                    ' "1". In that case the change from auth mode to public mode is journalled
                    ' against the current mandant, and under PRO_TRSMODE_INDIZIERT extra text is
                    ' added.
                    MandantNr = -1
                    MsgLine = ""
                    If tOldMode = "1" Then
                        MsgLine = Get_KartenName20(StammNr) & " : " & "Auth.-Mode -> Public-Mode"
                        If PRO_TRSMODE_INDIZIERT Then
                            MsgLine = Format2(MsgLine, using1I(LG(1374), 0))
                        End If
                        MandantNr = mandant.MandantNr
                    End If
                    ' This branch also clears ST_S2, unlike the general update below, and returns
                    ' at once. A failed update returns False.
                    sSet = using2S("update # set ST_S1=#,ST_S2=null ", xTable, CStr(tMode))
                    sSet = sSet + sWhere
                    uflg = SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", MsgLine, sSet, 0, DbError, bediener, MandantNr, True)
                    If Not uflg Then
                        Exit Function
                    End If
                    CheckAndUpdateTrspMode = True
                    Exit Function
                End If
            End If
            ' In every other mismatch only ST_S1 is rewritten, with an empty table name, empty log
            ' text and mandant -1, so no journal entry is passed. If the stored value already
            ' equals tMode, nothing is written and the result is True.
            sSet = using2S("update # set ST_S1=# ", xTable, CStr(tMode))
            sSet = sSet + sWhere
            uflg = SQL_ExecUpdateStatement("", "", "", sSet, 0, DbError, "", -1, True)
            If Not uflg Then
                Exit Function
            End If
        End If
        CheckAndUpdateTrspMode = True
    End Function

    ''' <summary>
    ''' Returns a fixed number for each transponder type code. UseZE0Icon chooses the second number
    ''' of each pair. An empty code depends on BUT_VERSION and then gives the same pair as
    ''' TTYP_BUTLER (47/32); otherwise it gives the same pair as an unknown code (22/11). HITAG_2,
    ''' HITAG_1, HITAG_S and unknown codes all share 22 when UseZE0Icon is set.
    ''' </summary>
    Public Function Select_Trsp_Icon(Optional ByVal TrspTyp As String = "", Optional ByVal UseZE0Icon As Boolean = False) As Integer
        If TrspTyp = "" Then

            If BUT_VERSION Then
                If UseZE0Icon Then
                    Select_Trsp_Icon = 47
                Else
                    Select_Trsp_Icon = 32
                End If
            Else
                If UseZE0Icon Then
                    Select_Trsp_Icon = 22
                Else
                    Select_Trsp_Icon = 11
                End If
            End If

        ElseIf TrspTyp = TTYP_HITAG_2 Then

            If UseZE0Icon Then
                Select_Trsp_Icon = 22
            Else
                Select_Trsp_Icon = 54
            End If

        ElseIf TrspTyp = TTYP_HITAG_1 Then

            If UseZE0Icon Then
                Select_Trsp_Icon = 22
            Else
                Select_Trsp_Icon = 55
            End If

        ElseIf TrspTyp = TTYP_DEISTER_ALT Then

            If UseZE0Icon Then
                Select_Trsp_Icon = 51
            Else
                Select_Trsp_Icon = 50
            End If

        ElseIf TrspTyp = TTYP_DEISTER_NEU Then

            If UseZE0Icon Then
                Select_Trsp_Icon = 53
            Else
                Select_Trsp_Icon = 52
            End If

        ElseIf TrspTyp = TTYP_BUTLER Then

            If UseZE0Icon Then
                Select_Trsp_Icon = 47
            Else
                Select_Trsp_Icon = 32
            End If

        ElseIf TrspTyp = TTYP_HITAG_S Then

            If UseZE0Icon Then
                Select_Trsp_Icon = 22
            Else
                Select_Trsp_Icon = 56
            End If

        ElseIf TrspTyp = TTYP_EM_1 Then

            If UseZE0Icon Then
                Select_Trsp_Icon = 60
            Else
                Select_Trsp_Icon = 59
            End If

        ElseIf TrspTyp = TTYP_EM_2 Then

            If UseZE0Icon Then
                Select_Trsp_Icon = 62
            Else
                Select_Trsp_Icon = 61
            End If

        Else
            If UseZE0Icon Then
                Select_Trsp_Icon = 22
            Else
                Select_Trsp_Icon = 11
            End If
        End If

    End Function

    ''' <summary>
    ''' Both arguments are ByRef outputs. On entry StammTypX is only used in the dialog title. If
    ''' the dialog is cancelled, both keep their incoming values.
    ''' </summary>
    Private Sub Select_StammTyp(ByRef StammTypNrX As Integer, ByRef StammTypX As String)
        Dim dlgResult As System.Windows.Forms.DialogResult
        Dim ix As Integer
        Dim nImage As Integer
        Dim xItem As System.Windows.Forms.ListViewItem
        Dim i As Short
        Dim TtypKey As String

        ' When StammtypenSelectX is 1 there is no dialog: the transponder record type and its text
        ' from column 4 of xFeld are returned directly.
        If StammtypenSelectX = 1 Then
            'el.Transponder
            StammTypNrX = N_Transponder
            StammTypX = xFeld(N_Transponder, 4)
            Exit Sub
        End If
        With selectF
            .Text = using1S(LG(554), StammTypX)
            .lblSelect.Text = LG(1005) 'Stammdaten-Typen
            .lvSelect.Clear(True)
            .lvSelect.ColumnHeaders.Add(LG(1006))
            .lvSelect.ColumnHeaders.Add(LG(1007), CPixelsX(1725))
            .lvSelect.MultiSelect = False
            ' Two columns: the menu text of the type, and its index as a two-digit string that is
            ' read back after the dialog.
            .lvSelect.FitColumnWidth1(1, 1200)
        End With

        If BUT_VERSION Then
            nImage = 20
        Else
            nImage = 5
        End If
        ' Only entries of els4F.mStamm_Typen that exist and are enabled are listed, so what is
        ' offered follows the menu state. The key "styp-#" makes each row unique by its index.
        For i = 0 To MAX_STAMMTYP
            With els4F
                'entspricht! jeweilige laenderkennung im subitem keine Pruefung erforderlich

                If .mStamm_Typen(i) IsNot Nothing Then
                    If .mStamm_Typen(i).Enabled Then
                        TtypKey = using1I("styp-#", i)
                        xItem = selectF.lvSelect.ListItems.Add(TtypKey, RemoveShortCut(els4F.mStamm_Typen(i).Text), nImage)
                        ' The index is stored zero-padded, e.g. index 3 becomes "03". Reading it
                        ' back with valI at the end turns it into 3 again.
                        xItem.SubItems.Add(str0(i, 2))
                    End If
                End If
            End With
        Next i
        selectF.HelpContextID = 5000
        dlgResult = selectF.ShowDialog()

        DoEvents(False)
        If dlgResult <> System.Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If

        ' transpondernrF.Tag is cleared only when the dialog ends with OK.
        transpondernrF.Tag = ""
        With selectF.lvSelect
            ' MultiSelect is off, so at most one row is selected. The first selected row found
            ' sets both outputs; if none is selected, the outputs stay unchanged even after OK.
            For ix = 0 To .ListItems.Count - 1
                If .ListItems.Item(ix).Selected Then
                    StammTypX = .ListItems.Item(ix).Text
                    StammTypNrX = valI(.ListItems.Item(ix).SubItems(1).Text)
                    Exit For
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Builds a "valid from" timestamp from the current system date and time. VB.DateString has the
    ''' form MM-dd-yyyy and VB.TimeString the form HH:mm:ss.
    ''' </summary>
    Public Function GU_VON() As String
        Dim Timecodes(4) As Byte
        Dim sysdate As String
        Dim sysTime As String
        Dim Timecode As Double
        Dim jj As String
        Dim mm As String
        Dim tt As String
        Dim hh As String
        Dim mi As String

        sysdate = VB.DateString
        sysTime = VB.TimeString()
        ' The result starts with the first two digits of the four-digit year; jj keeps the last
        ' two.
        GU_VON = Mid(sysdate, 7, 2)
        jj = Mid(sysdate, 9, 2)
        mm = VB.Left(sysdate, 2)
        tt = Mid(sysdate, 4, 2)
        hh = VB.Left(sysTime, 2)
        mi = Mid(sysTime, 4, 2)
        ' The pieces are joined as day, month, two-digit year, hour and minute into one number,
        ' which PRO_Insert_Gueltig turns into the five-byte Timecodes array.
        Timecode = valD(tt & mm & jj & hh & mi)
        DC.dalbevio.PRO_Insert_Gueltig(Timecode, False, 0, Timecodes)

        ' Timecodes elements 2, 1 and 0 are joined by dashes after the century digits, and
        ' elements 3 and 4 are joined by a colon with ":00" seconds, which gives a CCyy-mm-dd
        ' hh:mi:00 layout.
        GU_VON = GU_VON & str0(Timecodes(2), 2) & "-"
        GU_VON = GU_VON & str0(Timecodes(1), 2) & "-"
        GU_VON = GU_VON & str0(Timecodes(0), 2) & " "
        GU_VON = GU_VON & str0(Timecodes(3), 2) & ":"
        GU_VON = GU_VON & str0(Timecodes(4), 2) & ":00"
    End Function

    ''' <summary>
    ''' Builds a "valid until" value: 31 December, 25 years after the current year, at 23:50:59.
    ''' </summary>
    Public Function GU_BIS() As String
        Dim YY As Integer

        ' Characters 7 to 10 of DateString are the four-digit year. Any current year above 2074
        ' would pass 2099 after adding 25, so it is capped to 2099.
        YY = valI(VB.Mid(VB.DateString, 7, 4)) + 25
        If YY > 2099 Then YY = 2099
        GU_BIS = CStr(YY) & "-12-31 23:50:59"
    End Function


    ''' <summary>
    ''' True only when the record exists, is not blocked (gesperrt=0), and now lies strictly between
    ''' gueltig_von and gueltig_bis. The check compares the returned StammNr text with the requested
    ''' number, so a missing row gives False. DbError is passed back to the caller.
    ''' </summary>
    Public Function Check_Stamm_Gueltig(ByVal StammNr As Integer, ByRef DbError As Boolean) As Boolean
        Dim LvKey As String
        Dim sWhere As String
        Dim xTable As String

        xTable = "quadalin.Stamms"
        LvKey = "StammNr"
        sWhere = "where StammNr=" & StammNr & " and gesperrt=0"
        sWhere = sWhere & " and gueltig_von < now(*)"
        sWhere = sWhere & " and gueltig_bis > now(*)"

        Check_Stamm_Gueltig = (Get_Field(xTable, LvKey, sWhere, DbError, False) = CStr(StammNr))

    End Function


    ''' <summary>
    ''' Handles records whose start date has passed and that still carry gu_von_aktivieren=1.
    ''' Records with a current window are cleared one by one and announced online with "G+". Every
    ''' flagged record whose start has passed, including ones already expired, is then cleared in
    ''' one bulk update. Everything is committed together at the end.
    ''' </summary>
    Public Sub Check_StammGueltigVon()
        Dim dbError As Boolean
        Dim CountValid As Integer
        Dim sErgStr As String
        Dim sWhere As String
        Dim sTmp As String
        Dim sTable As String
        Dim sField As String
        Dim sSet As String
        Dim uflg As Boolean
        Dim StammNr As Integer
        Dim MandantNr As Integer
        Dim StammOk As Boolean
        Dim Count As Integer
        Dim StammWhereArray(,) As String
        Dim AuthOk As Boolean
        Dim sOrder As String
        Dim loopMax As Integer
        Dim ix As Integer

        sTable = "quadalin.Stamms"
        sField = "count(*)"
        sWhere = "where gesperrt=0"
        sWhere = sWhere & " and gu_von_aktivieren=1"
        sWhere = sWhere & " and gueltig_von < now(*)"
        sTmp = " and gueltig_bis > now(*)"
        ' sTmp, the end-date condition, is kept apart so that sWhere alone still matches flagged
        ' records whose window has already ended.
        CountValid = Get_Result(sTable, sField, sWhere & sTmp, dbError)
        If dbError Then Exit Sub

        If CountValid = 0 Then
            'es werden später welche auf GU- NICHT aktivieren gesetzt
            'aber vorher muessen kommando an AE und MBP gesendet werden !
            CountValid = Get_Result(sTable, sField, sWhere, dbError)
            If dbError Or (CountValid = 0) Then
                Exit Sub
            End If
        Else
            loopMax = 2  'StammNr und MandantNr
            ' The array is sized to the count and filled from index 1, column 1 holding StammNr
            ' and column 2 MandantNr. Count returns how many rows were actually read, which can
            ' differ from CountValid if rows changed in between.
            ReDim StammWhereArray(CountValid, loopMax)
            sField = "StammNr,MandantNr"
            sOrder = "order by StammNr"
            StammOk = ReadXRowsXFields(sTable, sField, sWhere & sTmp, sOrder, loopMax, CountValid, StammWhereArray, 100, Count, AuthOk, 0, 0)
            If Not StammOk Then
                StammWhereArray = Nothing
                Exit Sub
            Else
                If Count = 0 Then
                    StammWhereArray = Nothing
                    Exit Sub
                End If
                ' Each record is cleared and stamped with VALID_CHECK as last editor, so the audit
                ' trail shows the automatic check instead of a user.
                sField = "gu_von_aktivieren=0, LetzteAenderung_am=now(*), LetzteAenderung_von='" & VALID_CHECK & "' "
                For ix = 1 To Count
                    StammNr = valI(StammWhereArray(ix, 1))
                    MandantNr = valI(StammWhereArray(ix, 2))
                    sTmp = "where StammNr=" & StammWhereArray(ix, 1)
                    sSet = "update " & sTable & " set " & sField & sTmp
                    sErgStr = Get_KartenName20(StammNr) & " :  " & LG(541)  '"Gültigkeit VON aktiviert."
                    ' The journal entry is written under the record's own mandant; any failed
                    ' update rolls back all earlier rows of this run.
                    uflg = SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", sErgStr, sSet, 0, dbError, VALID_CHECK, MandantNr, False)
                    If Not uflg Then
                        StammWhereArray = Nothing
                        Rollback()
                        Exit Sub
                    End If
                    'nach aktivierung gültigkeit ans online senden!
                    If Not Send_OnlineCmd("GU", 0, StammNr, "G+", False, 0, False) Then
                        StammWhereArray = Nothing
                        Rollback()
                        Exit Sub
                    End If
                Next
                StammWhereArray = Nothing
                StammOk = True
            End If
        End If
        ' The bulk update uses sWhere without the end-date condition, so it also clears flagged
        ' records whose window ended before they were activated. It does this without sending
        ' commands for them.
        sField = "gu_von_aktivieren=0 "
        sSet = "update " & sTable & " set " & sField & sWhere

        uflg = SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", "", sSet, 100100, dbError, "", -1, False)

        If Not uflg Then
            Rollback()
            Exit Sub
        End If
        ' In the path without a loop StammOk is still False, and it becomes True only if the bulk
        ' update reported no DB error. After the loop it is already True.
        If Not StammOk Then StammOk = Not dbError
        If StammOk AndAlso Not Commit() Then
            Rollback()
        End If

    End Sub

    ''' <summary>
    ''' Blocks every unblocked record whose gueltig_bis has passed. For each one, it sets gesperrt=1
    ''' with a VALID_CHECK audit stamp and sends "G-" online. The first failure rolls back the whole
    ''' batch, and a single commit follows the loop.
    ''' </summary>
    Public Sub Check_StammGueltigBis()
        Dim dbError As Boolean
        Dim CountInvalid As Integer
        Dim sCount As String
        Dim sCheck As String
        Dim sTable As String
        Dim sField As String
        Dim sOrder As String
        Dim sSet As String
        Dim StammNr As Integer
        Dim MandantNr As Integer
        Dim uflg As Boolean
        Dim StammOk As Boolean
        Dim Count As Integer
        Dim StammWhereArray(,) As String
        Dim loopMax As Integer
        Dim ix As Integer
        Dim xToStr As String


        sTable = "quadalin.Stamms"
        sField = "count(*)"
        sCount = "where gesperrt=0 and gueltig_bis < now(*)"
        CountInvalid = Get_Result(sTable, sField, sCount, dbError)
        If dbError Or (CountInvalid = 0) Then Exit Sub

        loopMax = 2
        ReDim StammWhereArray(CountInvalid, loopMax)
        sField = "StammNr,MandantNr"
        sOrder = "order by StammNr"
        ' Rows are read into columns 1 (StammNr) and 2 (MandantNr) from index 1. Count is the
        ' number of rows actually read, and uflg receives the extra output flag only to be
        ' overwritten later.
        StammOk = ReadXRowsXFields(sTable, sField, sCount, sOrder, loopMax, CountInvalid, StammWhereArray, 100, Count, uflg, 0, 0)
        If Not StammOk Then
            StammWhereArray = Nothing
            Exit Sub
        Else
            ' If no rows come back, the routine returns without commit or rollback, because
            ' nothing has been written yet.
            If Count = 0 Then
                StammWhereArray = Nothing
                Exit Sub
            End If
            sField = "gesperrt=1, LetzteAenderung_am=now(*), LetzteAenderung_von='" & VALID_CHECK & "' "
            For ix = 1 To Count
                StammNr = valI(StammWhereArray(ix, 1))
                MandantNr = valI(StammWhereArray(ix, 2))
                sCheck = "where StammNr=" & StammWhereArray(ix, 1)
                sSet = "update " & sTable & " set " & sField & sCheck
                xToStr = Get_KartenName20(StammNr) & " :  " & LG(542)  '"Gültigkeit BIS abgelaufen."
                uflg = SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", xToStr, sSet, 0, dbError, VALID_CHECK, MandantNr, False)
                If Not uflg Then
                    StammWhereArray = Nothing

                    Rollback()
                    Exit Sub
                End If
                If Not Send_OnlineCmd("GU", 0, StammNr, "G-", False, 0, False) Then
                    StammWhereArray = Nothing

                    Rollback()
                    Exit Sub
                End If
            Next
        End If
        StammWhereArray = Nothing

        If Not Commit() Then Rollback()
    End Sub

    ''' <summary>
    ''' Runs only in the FENVOLIO build. It looks at blocked records whose own window has ended and
    ''' that have an extra window in Stamm_GueltigX that is still open. For each record it takes the
    ''' earliest such window, if it starts within two months, and copies it into the record. The
    ''' record is unblocked and sent online. Extra windows that have ended are then deleted.
    ''' </summary>
    Public Sub Check_StammGueltigX()
        Dim dbError As Boolean
        Dim uflg As Boolean
        Dim sCheck As String
        Dim xToStr As String
        Dim sTmp As String
        Dim StammOk As Boolean
        Dim CountInvalid As Integer
        Dim ix As Integer
        Dim xx As Integer
        Dim mix As Integer
        Dim DoubleStamm As Boolean
        Dim sTable As String
        Dim StammSerie(,) As String 'gleichartige Viewdaten
        Dim StammSerieMax As Integer
        Dim StammSerieZeiger() As Integer 'gleichartige Viewdaten
        Dim MandantNr As Integer
        Dim AuthOk As Boolean
        Dim StammNr As Integer
        Dim sOrder As String
        Dim loopMax As Integer
        Dim Gueltig_Dat As Date
        Dim VonX As String
        Dim BisX As String
        Dim sSelect As String
        Dim sCount As String
        Dim sField As String
        Dim sSet As String
        Dim whereX As String

        If Not FENVOLIO_VERSION Then Exit Sub

        sTable = "quadalin.Stamm_GueltigX"

        sCount = "quadalin.VStamms_GueltigX"
        sField = "count(StammNr)"
        ' Transponder type 'FF' is TTYP_UNDEFINIERT, so records without a defined transponder are
        ' never reactivated.
        sCheck = "where gesperrt=1 and StammGueltigBis < now(*) and GueltigXBis > now(*) and not (TransponderTyp='FF')"

        CountInvalid = Get_Result(sCount, sField, sCheck, dbError)
        If dbError Then Exit Sub

        ' With nothing to reactivate, the routine still goes on to delete expired extra windows,
        ' but only if there are any.
        If CountInvalid = 0 Then
            sTmp = "where Gueltig_bis < now(*)"
            CountInvalid = Get_Result(sTable, sField, sTmp, dbError)
            If dbError Or (CountInvalid = 0) Then
                Exit Sub
            End If
        Else

            loopMax = 4
            ReDim StammSerie(CountInvalid, loopMax)

            sField = "StammNr,GueltigXVon,GueltigXBis,MandantNr"
            ' Sorting by StammNr and then GueltigXVon puts the earliest window of each record
            ' first. Only that first row per record is used by the loop.
            sOrder = "order by StammNr,GueltigXVon"
            StammOk = ReadXRowsXFields(sCount, sField, sCheck, sOrder, loopMax, CountInvalid, StammSerie, 100, StammSerieMax, AuthOk, 0, 0)
            If Not StammOk OrElse (StammSerieMax = 0) Then
                StammSerie = Nothing
                Exit Sub
            End If


            'Max. neue Stammsätze abchecken!
            '------------------------------
            ReDim StammSerieZeiger(StammSerieMax)
            ' StammSerieZeiger(ix) stores the StammNr of the first row of each record, and xx is
            ' the index of the last such row. Because the rows are sorted, a repeat can only match
            ' from xx onward. For rows 42, 42, 57: row 1 is used (xx=1), row 2 finds 42 at index 1
            ' and is skipped, and row 3 is used.
            xx = 1
            sTable = "quadalin.Stamms"
            ' The two # placeholders are filled in order with the window start and end. Setting
            ' gu_von_aktivieren=1 makes Check_StammGueltigVon pick the record up once its start
            ' has passed.
            sSelect = "gesperrt=0, Gueltig_von='#', Gueltig_bis='#',gu_von_aktivieren=1,"
            sSelect = sSelect & "LetzteAenderung_am=now(*), LetzteAenderung_von='" & VALID_CHECK & "' "
            For ix = 1 To StammSerieMax
                StammNr = valI(StammSerie(ix, 1))
                DoubleStamm = False
                If ix > 1 Then

                    For mix = xx To StammSerieMax
                        If StammSerieZeiger(mix) = StammNr Then
                            DoubleStamm = True
                            Exit For
                        End If

                    Next

                End If

                If Not DoubleStamm Then
                    StammSerieZeiger(ix) = StammNr
                    xx = ix
                    ' N_TTYP_BUTLER is 10, so Left keeps the first 10 characters, the date part of
                    ' a yyyy-mm-dd hh:mm:ss value, before CDate parses it.
                    Gueltig_Dat = CDate(Left(StammSerie(ix, 2), N_TTYP_BUTLER))
                    ' DateDiff counts month boundaries crossed from now to the window start.
                    ' Starts in the past give negative values and pass; a start two or more
                    ' calendar months ahead is left for a later run.
                    If DateDiff(Microsoft.VisualBasic.DateInterval.Month, Now, Gueltig_Dat) < 2 Then
                        ' The first 19 characters keep date and time to the second and drop any
                        ' fractional part.
                        BisX = Left(StammSerie(ix, 3), 19)
                        VonX = Left(StammSerie(ix, 2), 19)
                        MandantNr = valI(StammSerie(ix, 4))
                        whereX = WhereStammNr(valI(StammSerie(ix, 1)))
                        sSet = "update " & sTable & " set " & using2S(sSelect, VonX, BisX) & whereX
                        xToStr = Get_KartenName20(StammNr) & " :  " & LG(1353)   '"Gültigkeit GU-X aktiviert."
                        xToStr = AddByComma(xToStr, using1S(LG(511), DateTimeDbToGr(VonX))) '"Gültigkeit GU-X VON= "
                        xToStr = AddByComma(xToStr, using1S(LG(512), DateTimeDbToGr(BisX))) '"Gültigkeit GU-X BIS= "
                        uflg = SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", xToStr, sSet, 0, dbError, VALID_CHECK, MandantNr, False)
                        If Not uflg Then
                            StammSerieZeiger = Nothing
                            StammSerie = Nothing
                            Rollback()
                            Exit Sub
                        End If
                        'nach aktivierung gültigkeit ans online senden!
                        If Not Send_OnlineCmd("GU", 0, StammNr, "GU", False, 0, False) Then
                            StammSerieZeiger = Nothing
                            StammSerie = Nothing
                            Rollback()
                            Exit Sub
                        End If
                    End If
                End If
            Next
            StammSerieZeiger = Nothing
            StammSerie = Nothing
            StammOk = True
        End If


        'bereits abgelaufene löschen
        sTable = "quadalin.Stamm_GueltigX"
        ' Extra windows that have ended are deleted in every run that reaches here, whether or not
        ' any record was reactivated.
        sTmp = " where Gueltig_bis < now(*)"
        sSet = "delete from " & sTable & sTmp

        uflg = SQL_ExecDeleteStatement(TBL_STAMMSATZ, "", "", sSet, 100100, dbError, "", -1, False)
        If Not uflg Then
            Rollback()
            Exit Sub
        End If
        ' StammOk is False only in the path that skipped the loop; there the commit depends only
        ' on the delete reporting no DB error.
        If Not StammOk Then StammOk = Not dbError

        'uebernehmen....
        If StammOk AndAlso Not Commit() Then Rollback()
    End Sub

    ''' <summary>
    ''' On Error Resume Next makes any clipboard access error return False.
    ''' </summary>
    Public Function PictureOnClipboard() As Boolean
        On Error Resume Next
        PictureOnClipboard = My.Computer.Clipboard.ContainsImage
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Removes the access rights of one record at one device, or of all records at that device when
    ''' StammNr is -1. On request it also removes the group assignments that link them. With
    ''' DoCommit it commits or rolls back itself; without DoCommit it leaves the transaction open to
    ''' the caller. Returns True when no step failed.
    ''' </summary>
    Public Function Delete_Device_Rechte(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal uid As String, ByVal DeviceMndt As Integer, ByVal UpdateStamm As Boolean, ByVal SendZUCmd As Boolean, ByVal CheckGruppenZuo As Boolean, ByVal DoCommit As Boolean, ByRef DeleteDone As Boolean) As Boolean
        Dim Err As Boolean
        Dim sErgStr As String
        Dim sTable As String
        Dim sField As String
        Dim sWhere As String
        Dim sWhereGp As String
        Dim sTmp As String
        Dim uflg As Boolean
        Dim G_Zuordnung As String 'GruppenNr's die noch zugeordnet sind (1,2,x,y,z)
        Dim sDeleteZuoDone As Boolean
        Dim sZUCmdAllowed As Boolean

        ' If the caller did not ask for the ZU command, SendZUCmd falls back to ELSLINE_ONLINE2,
        ' so the online command may still go out. Write_ProgFlag, however, runs only when the
        ' caller asked for the command.
        If SendZUCmd Then
            sZUCmdAllowed = True
        Else
            sZUCmdAllowed = False
            SendZUCmd = ELSLINE_ONLINE2
        End If

        'Rechte für Stamm und Device rausschmeissen! (Eintrag ausdrücken in Device_Rechte)
        sTable = "quadalin.Device_Rechte"
        If StammNr = -1 Then
            sWhere = "where DeviceNr=" & DeviceNr  'alle Stammdaten...
            sErgStr = DEVICE1.Get_LeserName20(DeviceNr) & " " & LG(286) '...Löschung Rechte

        Else
            sWhere = "where StammNr=" & StammNr & " and DeviceNr=" & DeviceNr
            sErgStr = Get_KartenName20(StammNr) & " - " & DEVICE1.Get_LeserName20(DeviceNr)
        End If
        sWhereGp = using2S("DELETE FROM # #", sTable, sWhere)
        ' The ByRef flag returned by the delete call is stored inverted in DeleteDone. The
        ' follow-up steps run when DeleteDone is True, and always in the all-records case.
        uflg = SQL_ExecDeleteStatement(TBL_ZUTRITTSRECHT, "", sErgStr, sWhereGp, 100100, sDeleteZuoDone, uid, DeviceMndt, False)
        If Not uflg Then
            Err = True
        Else
            DeleteDone = Not sDeleteZuoDone

            If DeleteDone Or StammNr = -1 Then
                ' The change stamp is updated only for a real record number, never for the -1
                ' all-records case.
                If StammNr > 0 Then
                    If UpdateStamm Then
                        Update_StammAenderung(StammNr, uid, False)
                    End If
                End If

                If SendZUCmd Then
                    ' The result of the ZU command is ignored, while a failed Write_ProgFlag
                    ' counts as an error and skips the group step.
                    Send_OnlineCmd("ZU", DeviceNr, StammNr, "0", False, 0, False)
                    If sZUCmdAllowed Then
                        If Not Write_ProgFlag(StammNr, CStr(DeviceNr), False) Then
                            Err = True : GoTo Delete_Device_Rechte_End
                        End If
                    End If
                End If
            End If

            If CheckGruppenZuo Then
                ' zum beheben der div. Aufrufbedingungen, NEU: immer Gruppen zuo ab löschen

                If StammNr = -1 Then
                    If BEREICHGRUPPEN Then
                        sTable = "quadalin.VDevice_BE_GpZuordnung"
                    Else
                        sTable = "quadalin.VDevice_GpZuordnung"
                    End If
                Else
                    If BEREICHGRUPPEN Then
                        sTable = "quadalin.VStamms_BE_GpZuordnung"
                    Else
                        sTable = "quadalin.VStamms_GpZuordnung"
                    End If
                End If

                ' The groups are found through a view filtered with the same where-clause as the
                ' rights delete: by device only, or by record and device. BEREICHGRUPPEN chooses
                ' the area-based view.
                sTmp = "select GruppenNr from " & sTable & " " & sWhere
                sWhere = "where GruppenNr in (" & sTmp & ")"

                sTable = "quadalin.Gruppen_Zuordnung"
                ' MSSQL and Firebird return the distinct group numbers through Get_FieldList.
                ' Other databases use the list() aggregate. In both cases G_Zuordnung ends up as a
                ' comma-separated list that can go straight into an "in (...)" clause.
                If USE_MSSQL Or USE_FBSQL Then
                    sField = "distinct GruppenNr"
                    G_Zuordnung = Get_FieldList(sTable, sField, sWhere, Err, False)
                Else
                    sField = "list(distinct GruppenNr)"
                    G_Zuordnung = Get_Field(sTable, sField, sWhere, Err, False)
                End If

                If Err Then GoTo Delete_Device_Rechte_End
                If G_Zuordnung <> "" Then
                    ' In the all-records case every assignment of those groups is deleted under
                    ' mandant -1, and the log text stays the device text from the first delete.
                    ' For a single record, only its own assignments are removed, and the group
                    ' list is logged.
                    If StammNr = -1 Then
                        sWhere = "where GruppenNr in (" & G_Zuordnung & ")"
                        DeviceMndt = -1
                    Else
                        sWhere = "where StammNr=" & StammNr & " and GruppenNr in (" & G_Zuordnung & ")"
                        sErgStr = Get_KartenName20(StammNr) & " - " & LG(904) & ": " & G_Zuordnung 'Gueltigkeit wurde beendet
                    End If

                    sWhereGp = using2S("DELETE FROM # #", sTable, sWhere)
                    uflg = SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", sErgStr, sWhereGp, 100, sDeleteZuoDone, uid, DeviceMndt, False)
                    If Not uflg Then
                        Err = True
                        GoTo Delete_Device_Rechte_End
                    End If
                End If
            End If
        End If

Delete_Device_Rechte_End:
        ' On error the routine rolls back only when it owns the transaction, and the result stays
        ' False. A failed commit is also rolled back and returns False.
        If Err Then
            If DoCommit Then Rollback()

        ElseIf DoCommit Then
            If Commit() = False Then
                Rollback()
            Else
                Delete_Device_Rechte = True 'kein Err
            End If
        Else
            Delete_Device_Rechte = True 'kein Err
        End If
    End Function

End Module
