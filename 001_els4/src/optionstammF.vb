Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Friend Class optionstammF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Registry value name under "Settings" for AppTitle. Unload writes the current to-time into
	''' it, and Load reads it back into txtTimeBis, with "23:50" when nothing is stored yet.
	''' </summary>
	Const GU_BIS_ZEIT As String = "optionstammF_guBisZeit"
	'Zeit bis zur das Soll hochbuchen, wenn ein Urlaub durch Stamm austragen gebucht wird

	
	'UPGRADE_NOTE: UnloadMode wurde aktualisiert auf UnloadModeEnum.
	Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	
	''' <summary>
	''' Backing field for MousePointer. Any nonzero value marks the form as busy, and cmdEsc_Click,
	''' cmdOk_Click and FormClosing all refuse to act while it is nonzero.
	''' </summary>
	Private FormMousePtr As Integer 'mouse ptr property
	
	''' <summary>
	''' Set from Me.Tag in the Shown handler. It selects the xFeld captions for options 6 and 7 and
	''' is passed as a two-place str0 value to the lookup dialogs. The value -1 makes Shown disable
	''' options 6 and 7.
	''' </summary>
	Dim SelStammTypNr As Integer
	''' <summary>
	''' Makes Load run its setup only once and makes Unload a no-op before Load has run. The
	''' Disposed handler resets it.
	''' </summary>
	Dim FormLoaded As Boolean
	
	''' <summary>
	''' Clears MANDANT1.Mandant0_AllOk, stores the to-time typed by the user and closes the form
	''' with UnloadMode set to ulUnload.
	''' </summary>
	Public Sub Unload()
		
		If Not FormLoaded Then Exit Sub
		
		' The flag stays cleared until a later Load recomputes it (only when ShowMandant is set)
		' or a successful move to Mandant 0 sets it again in Option_Stamms_lv2.
		MANDANT1.Mandant0_AllOk = False
		
		' Saved as typed, so the next Load pre-fills txtTimeBis with the same text.
		SaveSetting(AppTitle, "Settings", GU_BIS_ZEIT, txtTimeBis.Text)
		
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Close()
	End Sub

    ''' <summary>
    ''' Emulates a numeric cursor code: 0 gives the default cursor, 11 the wait cursor and 13
    ''' AppStarting. The value is stored before the Select, so a rejected code that raises error 5
    ''' still remains in FormMousePtr.
    ''' </summary>
    Private Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal Value As Integer)
			
			FormMousePtr = Value
			
            Select Case (FormMousePtr)
                Case 0 'default cursor
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 'hourglass cursor
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 'arrow and hourglass cursor
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                ' The explicitly listed codes end the same way as Case Else; every code other than
                ' 0, 11 and 13 raises error 5.
                Case 1, 3, 4, 5, 6, 7, 8, 9, 10, 12
                    Err.Raise(5) 'invalid property value
                Case Else
                    Err.Raise(5) 'invalid property value
            End Select
		End Set
    End Property

    ''' <summary>
    ''' Writes one text column of one record, chosen by Index: 4 Name, 5 Vorname, 6 Feld2, 7 Feld3.
    ''' Any other Index returns False without touching the database. It returns True only when the
    ''' update succeeded and, for Index 4 or 5, the Aufenthalt delete and the history write also
    ''' succeeded. Commit and rollback are left to Option_Stamms_lv2. xxx is placed inside single
    ''' quotes; ExecuteOption passes it through DATABASE.CheckSql first.
    ''' </summary>
    Private Function ChangeStammData(ByVal lv2 As skctrl4.ctrl_lv, ByVal ItmLv2 As ListViewItem, ByVal StammNr As Integer, ByVal Index As Integer, ByVal xxx As String, ByVal MandantNr As Integer) As Boolean
        Dim ChangedX As Boolean

        Dim ch As Boolean
        Dim sql As String
        Dim txt As String
        Dim tbl As String

        tbl = "quadalin.Stamms"
        sql = "update " & tbl & " "
        ' Log text handed to SQL_ExecUpdateStatement: the card name, " : ", then one "label=value"
        ' entry added by AddByComma in the Select below.
        txt = STAMM1.Get_KartenName20(StammNr) & " : "

        Select Case Index
            Case 4
                '.   Namen aktualisieren
                sql = sql & "set Name='" & xxx & "',"
                txt = AddByComma(txt, using1S(LG(587), xxx))

            Case 5
                '.   Vorname aktualisieren
                sql = sql & "set Vorname='" & xxx & "',"
                txt = AddByComma(txt, using1S(LG(588), xxx))

            Case 6
                '.   Feld 2 aktualisieren
                sql = sql & "set Feld2='" & xxx & "',"
                ' For Index 6 and 7 the log label is the type-specific caption from xFeld for
                ' SelStammTypNr, not a fixed LG text.
                txt = AddByComma(txt, using2S("#=#", xFeld(SelStammTypNr, 2), xxx))

            Case 7
                '.   Feld 3 aktualisieren
                sql = sql & "set Feld3='" & xxx & "',"
                txt = AddByComma(txt, using2S("#=#", xFeld(SelStammTypNr, 3), xxx))
            ' The return value is still False at this point, so an unsupported Index reports
            ' failure.
            Case Else
                Exit Function
        End Select

        ' Each case left a trailing comma, so the change stamp follows directly. For Index 4, xxx
        ' "Meier" and StammNr 17 the statement is: update quadalin.Stamms set
        ' Name='Meier',LetzteAenderung_am=now(*),LetzteAenderung_von=<AddHk(bediener)> where
        ' StammNr=17.
        sql = sql & "LetzteAenderung_am=now(*),"
        sql = sql & "LetzteAenderung_von=" & AddHk(bediener)

        sql = sql & " where StammNr=" & StammNr

        ChangeStammData = False

        'stammsatz ändern
        ChangedX = SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", txt, sql, 0, ch, bediener, MandantNr, False)
        ' A failed update returns False, and ExecuteOption then shows its error message with
        ' OK/Cancel.
        If Not ChangedX Then
            Exit Function
        End If

        ' Only Name and Vorname changes remove the record's Aufenthalt rows and write a history
        ' entry; Feld2 and Feld3 changes skip both steps.
        If Index = 4 Or Index = 5 Then
            '.   Stamm wurde geändert -> Aufenthalt löschen
            sql = using1S("delete from #", "quadalin.Aufenthalt")
            sql = sql & " where StammNr=" & StammNr
            ' A failed delete returns False after the Stamms update has already run, leaving that
            ' update to the caller's Commit or Rollback.
            If Not SQL_ExecDeleteStatement(TBL_AUFENTHALT, "", "", sql, 100, ch, "", -1, False) Then
                Exit Function
            End If

            'history schreiben (wegen soll/ist oder anderen zeiten)
            If Not Write_StammHistory_X(StammNr, bediener, False) Then
                ' A failed history write also returns False, with the update and delete already
                ' done.
                Exit Function
            End If
        End If

        ' Redraws the list row from the updated data before the online command is sent.
        Refresh_Stamm_lv12(Nothing, ItmLv2, StammNr, False)

        Select Case Index
            ' The "SN" online command is sent only for Name and Vorname changes.
            Case 4, 5
                'stamm im online neu laden (Name)
                Send_OnlineCmd("SN", 0, StammNr, "null", False, 0, False)
            Case Else

        End Select

        ChangeStammData = True


    End Function

    ''' <summary>
    ''' Sets gesperrt to stat (1 locks, 0 unlocks) for one record. It returns True only when the
    ''' update ran without error and did not set ch; only then does it redraw the row and broadcast
    ''' "ZU" with the new state.
    ''' </summary>
    Private Function SetStammGesperrt(ByVal lv2 As skctrl4.ctrl_lv, ByVal ItmLv2 As ListViewItem, ByVal StammNr As Integer, ByVal stat As Integer, ByVal MandantNr As Integer) As Boolean

        Dim ok As Boolean
        Dim typ As String
        Dim F2 As String
        Dim F3 As String
        Dim ch As Boolean
        Dim sql As String
        Dim txt As String
        Dim tbl As String

        SetStammGesperrt = False

        ' The "FF" check on characters 3–4 of the item name blocks unlocking only; locking
        ' proceeds for any item.
        If stat = 0 Then
            F2 = Mid(ItmLv2.Name, 3, 2)
            If F2 = "FF" Then Exit Function
        End If

        tbl = "quadalin.Stamms"
        sql = "update " & tbl
        sql = sql & " set gesperrt=" & stat
        sql = sql & ",LetzteAenderung_am=now(*)"
        sql = sql & ",LetzteAenderung_von=" & AddHk(bediener)
        sql = sql & " where StammNr=" & StammNr
        ' When unlocking, the where clause also requires gueltig_bis to lie after now(*).
        If stat = 0 Then
            sql = sql & " and gueltig_bis > now(*)"
        End If

        'txt bereitstellen
        txt = STAMM1.Get_KartenName20(StammNr) & " : "
        ' The log entry records the new lock state as a number, for example 1 when locking.
        txt = AddByComma(txt, using1I(LG(589), stat))


        'stamm entsperren in db
        ok = SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", txt, sql, 100100, ch, bediener, MandantNr, False)
        ' On a failed update the function returns False, skipping the row refresh and the
        ' broadcast.
        If Not ok Then Exit Function

        ' A set ch flag also returns False, so ExecuteOption shows its error message even though
        ' no error was raised.
        If ch Then Exit Function

        Refresh_Stamm_lv12(Nothing, ItmLv2, StammNr, False)

        ' Entsperren bei allen online
        Send_OnlineCmd("ZU", 0, StammNr, CStr(stat), False, 0, False)

        ' Only reached after the refresh and the "ZU" broadcast carrying the new lock state.
        SetStammGesperrt = True

    End Function

    ''' <summary>
    ''' Clears the lock and writes Gueltig_bis and gu_von_aktivieren for one record. The where
    ''' clause only matches when the stored gueltig_von lies before the new guBis. In
    ''' PRO_TRSMODE_INTELLIGENT or PRO_TRSMODE_INDIZIERT mode, items of kind "0C" are additionally
    ''' checked against the ST_T2 date. It returns True only after the update, the row refresh and
    ''' the "ZU" broadcast.
    ''' </summary>
    Private Function SetStammGueltigBis(ByVal lv2 As skctrl4.ctrl_lv, ByVal ItmLv2 As ListViewItem, ByVal StammNr As Integer, ByVal gesperrt As Boolean, ByVal guVon_aktivieren As Boolean, ByVal guBis As String, ByVal MandantNr As Integer) As Boolean

        Dim ok As Boolean
        Dim mhdos, dosdb As Double
        Dim typ As String
        Dim F2 As String
        Dim F3 As String
        Dim tbl As String
        Dim ch As Boolean
        Dim sql As String
        Dim txt As String

        ' Characters 3–4 of the list item name. They decide both the "FF" refusal and the "0C"
        ' ST_T2 check below.
        F2 = Mid(ItmLv2.Name, 3, 2)

        ' "FF" items return False before any SQL is built or run.
        If F2 = "FF" Then Exit Function


        tbl = "quadalin.Stamms"
        sql = "update " & tbl
        sql = sql & " set gesperrt=0"
        sql = sql & ",Gueltig_bis=" & Convert_DateTime(guBis)
        sql = sql & ",gu_von_aktivieren=" & CBoolToAbsI(guVon_aktivieren)
        sql = sql & ",letzteaenderung_am=now(*)"
        sql = sql & ",letzteaenderung_von=" & AddHk(bediener)
        sql = sql & " where stammnr=" & StammNr

        ' Without this condition the update could store a to-date earlier than the existing
        ' from-date; with it, such a record simply matches no row.
        sql = sql & " and gueltig_von < " & Convert_DateTime(guBis)

        If PRO_TRSMODE_INTELLIGENT Or PRO_TRSMODE_INDIZIERT Then
            If F2 = "0C" Then
                typ = Get_Field(tbl, "ST_T2", WhereStammNr(StammNr), ok, False)
                ' A true ok from Get_Field ends the function with False before any update is sent.
                If ok Then Exit Function
                If typ <> "" Then
                    ' Both values are turned into numbers by DateTimeDbToDouble so they can be
                    ' compared. A stored ST_T2 later than the new guBis stops the update.
                    mhdos = DateTimeDbToDouble(typ) 'maximale historie
                    dosdb = DateTimeDbToDouble(guBis)
                    If mhdos > dosdb Then
                        '.       Datenbankdatum größer als Historiegrenze
                        Exit Function
                    End If
                End If
            End If
        End If


        'txt bereitstellen
        txt = STAMM1.Get_KartenName20(StammNr) & " : "
        ' The log text gets the new to-date and, when the record was locked, a lock=0 entry,
        ' because the update also clears gesperrt.
        txt = AddByComma(txt, using1S(LG(512), guBis))

        If gesperrt Then
            txt = AddByComma(txt, using1I(LG(589), 0))
        End If

        'guVon und gu Bis updaten in db
        ok = SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", txt, sql, 100100, ch, bediener, MandantNr, False)
        ' A failed update returns False with nothing refreshed or broadcast.
        If Not ok Then Exit Function

        If ch Then Exit Function

        ' The row is redrawn, then "ZU" is broadcast with an empty parameter; the lock path
        ' instead sends the state.
        Refresh_Stamm_lv12(Nothing, ItmLv2, StammNr, False)

        ' Neue Daten bei allen online Terminals laden
        Send_OnlineCmd("ZU", 0, StammNr, "", False, 0, False)

        SetStammGueltigBis = True
    End Function
	
    ''' <summary>
    ''' Same sequence as SetStammGueltigBis, but it also writes Gueltig_von from guVon. It has no
    ''' where clause comparing the dates, because Option_Stamms_lv2 has already rejected a to-date
    ''' earlier than the from-date. The ST_T2 limit is still checked against guBis.
    ''' </summary>
    Private Function SetStammGueltigVonBis(ByVal lv2 As skctrl4.ctrl_lv, ByVal ItmLv2 As ListViewItem, ByVal StammNr As Integer, ByVal gesperrt As Boolean, ByVal guVon_aktivieren As Boolean, ByVal guVon As String, ByVal guBis As String, ByVal MandantNr As Integer) As Boolean

        Dim ok As Boolean
        Dim mhdos, dosdb As Double
        Dim typ As String
        Dim F2 As String
        Dim F3 As String
        Dim tbl As String
        Dim ch As Boolean
        Dim sql As String
        Dim txt As String

        F2 = Mid(ItmLv2.Name, 3, 2)
        If F2 = "FF" Then Exit Function


        tbl = "quadalin.Stamms"
        sql = "update " & tbl
        sql = sql & " set gesperrt=0"
        sql = sql & ",Gueltig_von=" & Convert_DateTime(guVon)
        sql = sql & ",Gueltig_bis=" & Convert_DateTime(guBis)
        sql = sql & ",gu_von_aktivieren=" & CBoolToAbsI(guVon_aktivieren)
        sql = sql & ",letzteaenderung_am=now(*)"
        sql = sql & ",letzteaenderung_von=" & AddHk(bediener)
        sql = sql & " where stammnr=" & StammNr

        ' Same ST_T2 rule as in SetStammGueltigBis: with an intelligent or indexed terminal mode
        ' and an item of kind "0C", a stored ST_T2 later than guBis returns False before the
        ' update.
        If PRO_TRSMODE_INTELLIGENT Or PRO_TRSMODE_INDIZIERT Then
            If F2 = "0C" Then
                typ = Get_Field(tbl, "ST_T2", WhereStammNr(StammNr), ok, False)
                If ok Then Exit Function
                If typ <> "" Then
                    mhdos = DateTimeDbToDouble(typ) 'maximale historie
                    dosdb = DateTimeDbToDouble(guBis)
                    If mhdos > dosdb Then
                        '.       Datenbankdatum größer als Historiegrenze
                        Exit Function
                    End If
                End If
            End If
        End If


        'txt bereitstellen
        txt = STAMM1.Get_KartenName20(StammNr) & " : "
        ' Both dates are logged in the form they arrived, i.e. already converted to database text
        ' by ExecuteOption.
        txt = AddByComma(txt, using1S(LG(511), guVon))
        txt = AddByComma(txt, using1S(LG(512), guBis))

        If gesperrt Then
            txt = AddByComma(txt, using1I(LG(589), 0))
        End If

        'guVon und gu Bis updaten in db
        ok = SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", txt, sql, 100100, ch, bediener, MandantNr, False)
        If Not ok Then Exit Function

        If ch Then Exit Function

        Refresh_Stamm_lv12(Nothing, ItmLv2, StammNr, False)

        ' Neue Daten bei allen online Terminals laden
        Send_OnlineCmd("ZU", 0, StammNr, "", False, 0, False)

        SetStammGueltigVonBis = True
    End Function

    ''' <summary>
    ''' Moves one record to MandantNr 0, then calls Insert_MandantenStamm with the record's previous
    ''' MandantNr and writes a history entry. "FF" items and any failed step return False. Unlike
    ''' the other setters, it sends no online command.
    ''' </summary>
    Private Function SetStammMandant0(ByVal lv2 As skctrl4.ctrl_lv, ByVal ItmLv2 As ListViewItem, ByVal StammNr As Integer, ByVal MandantNr As Integer) As Boolean

        Dim ok As Boolean
        Dim ch As Boolean
        Dim F2 As String
        Dim ch2 As Boolean
        Dim sql As String
        Dim txt As String
        Dim tbl As String

        F2 = Mid(ItmLv2.Name, 3, 2)
        If F2 = "FF" Then Exit Function

        tbl = "quadalin.Stamms"
        sql = "update " & tbl
        sql = sql & " set MandantNr=0"
        sql = sql & ",LetzteAenderung_am=now(*)"
        sql = sql & ",LetzteAenderung_von=" & AddHk(bediener)
        sql = sql & " where StammNr=" & StammNr

        'txt bereitstellen
        txt = STAMM1.Get_KartenName20(StammNr) & " : "
        ' The log entry records the new Mandant as 0.
        txt = AddByComma(txt, using1I(LG(191), 0))


        'stamm in den Mandant 0 verschieben in DB
        ok = SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", txt, sql, 100100, ch2, bediener, MandantNr, False)
        If Not ok Then Exit Function

        ' A set ch2 flag stops the move before the MandantenStamm entry is written.
        If ch2 Then Exit Function


        'stamm in MandantenStamm eintragen
        If Not Insert_MandantenStamm(StammNr, MandantNr, False, ch, False) Then
            ' Failure here leaves the MandantNr=0 update pending in the caller's transaction.
            Exit Function
        End If

        'history schreiben (wegen soll/ist oder anderen zeiten)
        If Not Write_StammHistory_X(StammNr, bediener, False) Then
            Exit Function
        End If

        ' This refresh is the only one in the file that is qualified with STAMM1.
        STAMM1.Refresh_Stamm_lv12(Nothing, ItmLv2, StammNr, False)

        SetStammMandant0 = True

    End Function

    ''' <summary>
    ''' Handles one selected list item. It reads the record's current columns, compares them with
    ''' the dialog input so that unchanged values cause no write, then calls the matching setter. It
    ''' returns True only when a write succeeded, or for option 9 when the record is already in
    ''' Mandant 0. On failure it shows an OK/Cancel message and sets CancelDone when Cancel is
    ''' pressed, which ends the caller's loop. An unchanged value, or a lock that is already in the
    ''' requested state, returns False without touching CancelDone.
    ''' </summary>
    Private Function ExecuteOption( _
                                    ByVal lv2 As skctrl4.ctrl_lv, _
                                    ByVal xItem As ListViewItem, _
                                    ByVal Index As Short, _
                                    ByRef CancelDone As Boolean) As Boolean


		Dim ok As Boolean
		Dim txt As String
		Dim errtxt As String
		Dim StammNr, MandantNr As Integer
		Dim gesperrt As Boolean
		Dim xttx As String
		Dim rows, cols As Integer
        Dim rowsfound As Boolean
        Dim rowserr As Boolean
		Dim errcode, rowsread As Integer
        Dim tbl As String
        Dim datal As String
        Dim wherestr As String
        Dim groupstr As String
		
        Dim data(,) As String
		
		' The record number is taken from the sixth character of the item name onward. For
		' example, the name "ab0Cx42" gives 42, with "0C" at positions 3–4.
		StammNr = ValI(Mid(xItem.Name, 6))
		
		'Nur zuordnungen ohne Funktionsnummerbehandeln
        tbl = "quadalin.Stamms"
        ' The column order fixes the indexes read below: data(1,1) Name, (1,2) Vorname, (1,3)
        ' Feld2, (1,4) Feld3, (1,5) gesperrt, (1,6) Gueltig_von, (1,7) Gueltig_bis, (1,8)
        ' MandantNr.
        datal = "Name,Vorname,Feld2,Feld3,gesperrt,Gueltig_von,Gueltig_bis,MandantNr"
        wherestr = "where StammNr=" & StammNr
        groupstr = ""
        cols = 8
        rows = 1
        ReDim data(rows, cols)
        rowsfound = ReadXRowsXFields(tbl, datal, wherestr, groupstr, cols, rows, data, 100, rowsread, rowserr, 0, 0)
		
        ' A read error returns False silently and lets the loop go on. An empty result shows a
        ' message and sets CancelDone, so the whole run stops.
        If Not rowsfound Then
            'Error handle
            Erase data
            Exit Function
        ElseIf rowsread = 0 Then
            'Nothing found
            MsgBoxDbg(using1S(LG(136), wherestr), MsgBoxStyle.Exclamation, "")
            Erase data
            CancelDone = True
            Exit Function
        End If
		
        ' Suffix added to every failure message below: the record number plus NameVorname of the
        ' stored names.
        errtxt = vbCrLf & using2S(LG(590), CStr(StammNr), NameVorname(data(1, 1), data(1, 2)))
		
		MandantNr = ValI(data(1, 8))
        ' Only the exact text "1" counts as locked.
        gesperrt = data(1, 5) = "1"
		
        ' The trimmed text passes through DATABASE.CheckSql once per item and is used by cases
        ' 4–7.
        xttx = DATABASE.CheckSql(Trim(txtEdit.Text), True)
		
		Select Case Index
            ' Locking runs only for unlocked records, and case 3 unlocks only locked ones. The
            ' other records return False and count as not done in the caller.
            Case 2
                If Not gesperrt Then
                    ok = SetStammGesperrt(lv2, xItem, StammNr, 1, MandantNr)
                    If ok Then
                        ExecuteOption = True
                    Else
                        CancelDone = MsgBox1(LG(591) & errtxt, MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "") = MsgBoxResult.Cancel
                    End If
                End If
				
            Case 3
                If gesperrt Then
                    ok = SetStammGesperrt(lv2, xItem, StammNr, 0, MandantNr)
                    If ok Then
                        ExecuteOption = True
                    Else
                        CancelDone = MsgBox1(LG(592) & errtxt, MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "") = MsgBoxResult.Cancel
                    End If
                End If
				
            ' Cases 4–7 each compare the new text with their own stored column. An equal value
            ' skips ChangeStammData entirely.
            Case 4
                If data(1, 1) <> xttx Then
                    If (ChangeStammData(lv2, xItem, StammNr, Index, xttx, MandantNr)) Then
                        ExecuteOption = True
                    Else
                        CancelDone = MsgBox1(LG(593) & errtxt, MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "") = MsgBoxResult.Cancel
                    End If
                End If
				
            Case 5
                If data(1, 2) <> xttx Then
                    If ChangeStammData(lv2, xItem, StammNr, Index, xttx, MandantNr) Then
                        ExecuteOption = True
                    Else
                        CancelDone = MsgBox1(LG(594) & errtxt, MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "") = MsgBoxResult.Cancel
                    End If
                End If
				
            Case 6
                If data(1, 3) <> xttx Then
                    If ChangeStammData(lv2, xItem, StammNr, Index, xttx, MandantNr) Then
                        ExecuteOption = True
                    Else
                        CancelDone = MsgBox1(using1S(LG(595), AddHdLR(xFeld(SelStammTypNr, 2))) & errtxt, MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "") = MsgBoxResult.Cancel
                    End If
                End If
				
            Case 7
                If data(1, 4) <> xttx Then
                    If ChangeStammData(lv2, xItem, StammNr, Index, xttx, MandantNr) Then
                        ExecuteOption = True
                    Else
                        CancelDone = MsgBox1(using1S(LG(595), AddHdLR(xFeld(SelStammTypNr, 3))) & errtxt, MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "") = MsgBoxResult.Cancel
                    End If
                End If
				
                '.    'zusatzfunktion
            Case 8
                ' "Now" as one number: the date integer followed by the time padded by str0 to
                ' four places. For example, a time of 905 becomes "0905". The result is compared
                ' with DateTimeDbToDouble values.
                Dim dnowix As Double = Val(DateToInteger() & str0(TimeToInteger(), 4))
                Dim guBisDb, dosdb, guVonDb As String
                Dim steht_zeitraum_in_db As Boolean
                Dim mhdos As String 'maximale historie
                Dim guVon As String
                Dim gueltig_von16 As Double
                Dim datbis As Double
                Dim datvon As Double
                'angezeigte daten
                If txtDateVon.Text = "" And txtTimeVon.Text = "" Then
                    'Gueltig_von wurde auf NULL gesetzt
                    guBisDb = Date10ToDb(txtDateBis.Text) & " " & txtTimeBis.Text & ":59"
                    ' In this branch mhdos holds the stored Gueltig_von and dosdb the stored
                    ' Gueltig_bis, each cut to 19 characters for a direct text comparison.
                    mhdos = Mid(data(1, 6), 1, 19)
                    dosdb = Mid(data(1, 7), 1, 19)
                    ' guBisDb always ends in ":59", so a to-time of 23:50 compares as "23:50:59".
                    ' An unlocked record whose stored value matches exactly needs no write and
                    ' returns False.
                    If Not gesperrt And guBisDb = dosdb Then
                        'db-wert unverändert
                        Exit Function
                    End If
                    ' gu_von_aktivieren becomes 1 only when the stored Gueltig_von lies after now.
                    datvon = DateTimeDbToDouble(mhdos)
                    steht_zeitraum_in_db = (datvon > dnowix)
                    '. gueltig_bis in DB
                    If SetStammGueltigBis(lv2, xItem, StammNr, gesperrt, steht_zeitraum_in_db, guBisDb, MandantNr) Then
                        ExecuteOption = True
                    Else
                        CancelDone = MsgBox1(using1S(LG(595), AddHdLR(LG(1170))) & errtxt, MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "") = MsgBoxResult.Cancel
                    End If
                Else
                    ' The from-time gets ":00" seconds and the to-time ":59", so a range covers
                    ' its last minute in full.
                    guVon = Date10ToDb(txtDateVon.Text) & " " & txtTimeVon.Text & ":00"

                    ' 1. guVon
                    guBisDb = Date10ToDb(txtDateBis.Text) & " " & txtTimeBis.Text & ":59"
                    mhdos = Mid(data(1, 6), 1, 19)
                    dosdb = Mid(data(1, 7), 1, 19)
                    ' Nothing is written when the record is unlocked and both dates equal the
                    ' stored ones.
                    If Not gesperrt And guVon = mhdos And guBisDb = dosdb Then Exit Function
                    datvon = DateTimeDbToDouble(guVon)
                    ' Here the flag is derived from the newly entered from-date, not from the
                    ' stored one.
                    steht_zeitraum_in_db = (datvon > dnowix)


                    If SetStammGueltigVonBis(lv2, xItem, StammNr, gesperrt, steht_zeitraum_in_db, guVon, guBisDb, MandantNr) Then
                        ExecuteOption = True
                    Else
                        CancelDone = MsgBox1(using1S(LG(595), AddHdLR(LG(525) & "/" & LG(526))) & errtxt, MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "") = MsgBoxResult.Cancel
                    End If
                End If

            Case 9
                ' A record already in Mandant 0 counts as success without database access, so it
                ' sets Changed in the caller.
                If MandantNr = 0 Then
                    '.Stamm bereits im Mandant0
                    ExecuteOption = True
                Else
                    If SetStammMandant0(lv2, xItem, StammNr, MandantNr) Then
                        ExecuteOption = True
                    Else
                        CancelDone = MsgBox1(using1S(LG(595), AddHdLR(LG(211))) & errtxt, MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "") = MsgBoxResult.Cancel
                    End If
                End If
		End Select
		
        Erase data
	End Function
	
	''' <summary>
	''' Runs the option chosen by Index over all selected items of lv2. It validates the input for
	''' options 4 and 8, asks for confirmation, then calls ExecuteOption per item inside one
	''' transaction. If any item changed, it commits once; if the commit fails, it rolls back and
	''' reloads the tree. After a successful commit it does the follow-up work for the option.
	''' </summary>
	Private Sub Option_Stamms_lv2(ByVal lv2 As skctrl4.ctrl_lv, ByVal Index As Short)
		
		Dim Text As String
		Dim errtxt As String
		Dim cnt As Integer
        Dim iItem As Integer
		Dim daten16 As Double
        Dim dnowix As Double
		Dim daten10 As Double
		Dim i As Integer
		
		Dim IsSet, Changed, CancelDone, ok01, ok02 As Boolean
		
		errtxt = ""
        ' With zero or one selected item the method only beeps and returns.
        cnt = lv2.SelectCount
		Select Case cnt
			Case 0, 1
				BeepZ()
				Exit Sub
		End Select
		
		'Überprüft die Stammnummern. Entspricht die Stammnummer/Funktionsnummer nicht dem/der angezeigten, so wird das/die Element
		'aus/abgewählt.
		
		Dim strTmp As String = ""
		Dim strTmpTime As String = ""
		Select Case Index
			Case 4
                ' Only the Name option requires non-empty text; Vorname and both fields accept an
                ' empty value.
                If Trim(txtEdit.Text) = "" Then
                    BeepZ()
                    xSetFocus(txtEdit, False)
                    Exit Sub
                End If

            Case 8
                ' The from-date and from-time may both be left empty; then only the to-values are
                ' validated and only Gueltig_bis is written.
                If txtDateVon.Text = "" And txtTimeVon.Text = "" Then
                    'Gueltig_bis darf NULL sein
                Else

                    If Not DateCheck(txtDateVon.Text, strTmp) Then
                        BeepZ()
                        xSetFocus(txtDateVon, False)
                        Exit Sub
                    End If


                    If txtTimeVon.Text = "" Then
                        ' An empty from-time defaults to 00:00 and an empty to-time to 23:50. The
                        ' colour reset shows the filled-in value as normal text.
                        txtTimeVon.Text = "00:00"
                        txtTimeVon.ForeColor = System.Drawing.SystemColors.WindowText
                    End If
                    If Not TimeCheck(txtTimeVon.Text, strTmpTime) Then
                        BeepZ()
                        xSetFocus(txtTimeVon, False)
                        Exit Sub
                    End If

                End If

                If Not DateCheck(txtDateBis.Text, strTmp) Then
                    BeepZ()
                    xSetFocus(txtDateBis, False)
                    Exit Sub
                End If
                If txtTimeBis.Text = "" Then
                    txtTimeBis.Text = "23:50"
                    txtTimeBis.ForeColor = System.Drawing.SystemColors.WindowText
                End If
                If Not TimeCheck(txtTimeBis.Text, strTmpTime) Then
                    BeepZ()
                    xSetFocus(txtTimeBis, False)
                    Exit Sub
                End If


                ' Same number format as in ExecuteOption. A to-value before now is rejected with a
                ' message.
                dnowix = Val(DateToInteger() & str0(TimeToInteger(), 4))
                daten16 = Date16ToDouble(txtDateBis.Text & " " & txtTimeBis.Text)
                If daten16 < dnowix Then
                    'daten vergangenheit
                    xSetFocus(txtDateBis, False)
                    MsgBox1(using1S(LG(443), txtDateBis.Text & " " & txtTimeBis.Text), MsgBoxStyle.Exclamation, "")
                    Exit Sub
                End If

                ' A to-value earlier than the from-value is rejected; equal values pass.
                If txtDateVon.Text <> "" Or txtTimeVon.Text <> "" Then
                    daten10 = Date16ToDouble(txtDateVon.Text & " " & txtTimeVon.Text)
                    If daten16 < daten10 Then
                        'biszeitraum kleiner als vonzeitraum
                        BeepZ()
                        xSetFocus(txtDateBis, False)
                        MsgBox1(using2S(LG(1356), txtDateBis.Text, txtDateVon.Text), MsgBoxStyle.Exclamation, "")
                        Exit Sub
                    End If
                End If
        End Select

        Select Case Index

            ' Options 0 and 1 hand off to Execute_Accessdev and Execute_Groupdev without the
            ' confirmation prompt and without the transaction handling below.
            Case 0  'device
                Execute_Accessdev("")
                Exit Sub

            Case 1  'gruppe
                Execute_Groupdev("")
                Exit Sub
            Case 2  'locken
                Text = using1S(LG(596), els4F.lblTitle.Text)
            Case 3  'entoperren
                Text = using1S(LG(597), els4F.lblTitle.Text)
            Case 4  'Namen ändern
                Text = using1S(LG(598), els4F.lblTitle.Text)
            Case 5  'Vornamen ändern
                Text = using1S(LG(599), els4F.lblTitle.Text)
            Case 6  'Funktionsnummer zuordnen
                Text = using2S(LG(600), AddHdLR(xFeld(SelStammTypNr, 2)), els4F.lblTitle.Text)
            Case 7  'Abteilungsnummer zuordnen
                Text = using2S(LG(600), AddHdLR(xFeld(SelStammTypNr, 3)), els4F.lblTitle.Text)
            Case 8
                If txtDateVon.Text = "" And txtTimeVon.Text = "" Then
                    Text = using2S(LG(600), AddHdLR(LG(1170)), els4F.lblTitle.Text)
                Else
                    Text = using2S(LG(600), AddHdLR(LG(525) & "/" & LG(526)), els4F.lblTitle.Text)
                End If
                ' The option-8 prompt gets the caption of option 3 appended in brackets.
                Text = Text & vbCrLf & "(" & LG(604) & ")"
            Case 9
                Text = Format2(optStamm(9).Text, els4F.lblTitle.Text)
            Case Else
                ' An unknown index raises error 5 only in debug mode; otherwise the method simply
                ' returns.
                If DO_DEBUGMODE Then
                    Err.Raise(5) 'should never happen
                End If
                Exit Sub

        End Select
		
		'UPGRADE_WARNING: Die Konstante vbQuestion hat eine neue Verhaltensweise.
		If MsgBox1(Text, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then Exit Sub
		
		' Changed records whether any item was written; ok01 records whether any item returned
		' False, including skipped ones.
		ok01 = False
		Changed = False
		ok02 = False
        ' Items are processed in selection order. The loop bound is evaluated once, at the start
        ' of the loop.
        For iItem = 0 To lv2.SelectCount - 1
            ok02 = ExecuteOption(lv2, lv2.SelectedItems(iItem), Index, CancelDone)
            If ok02 Then Changed = True Else ok01 = True

            ' Cancel stops further items; writes already made remain in the transaction and are
            ' committed below if Changed is set.
            If CancelDone Then Exit For
        Next

		
		If Index > 1 Then
			If Changed Then
				
				' A single Commit covers every item. If it fails, all items are rolled back and
				' the tree is reloaded.
				If Not Commit Then
					Rollback()
					els4F.Refresh_tv1(False, True, False)
				Else
					Select Case Index
						Case 4, 5
                            els4F.lv2_RefreshTitle()
                        Case 6
                            ' After a field change, open funktionF or abteilungF windows are
                            ' unloaded after a short pause.
                            Pause(100)
                            If funktionF_loaded Then funktionF.Unload()
                        Case 7
                            Pause(100)
                            If abteilungF_loaded Then abteilungF.Unload()
                        ' The flag is set and options 0 and 1 are enabled only when ShowMandant is
                        ' on and no selected item returned False, so a single failed or skipped
                        ' item leaves them disabled.
                        Case 9 'Stamm nach Mandant0 verschoben
                            'Wenn Option erlaubt und
                            If ShowMandant = True And ok01 = False Then
                                'Aktuelle Stammnummer in "BereitsInMandant0" eintragen.
                                'Wenn in " BereitsInMandant0" vorhanden wird der Eintrag gelöscht
                                'und die Stammnummer wird in "NochNichtInMandant0"
                                'eingetragen. zur Markierung, dass der Stamm eingelesen werden muss
                                'In die neue Liste "BereitsInMandant0" eintragen
                                MANDANT1.Mandant0_AllOk = True
                                'entoperren aktivieren
                                optStamm(0).Enabled = True
                                'gruppen deoperieren aktivieren
                                optStamm(1).Enabled = XXX_GRUPPEN
                            End If
                        Case 8
                        Case Else

                    End Select
                End If
            End If
        End If
    End Sub
	
    ''' <summary>
    ''' While the form is busy, DialogResult None keeps the dialog open.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click

        If MousePointer <> 0 Then
            Me.DialogResult = System.Windows.Forms.DialogResult.None
            Exit Sub
        End If

        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim opt As Short
        Dim Index As Short

        ' A nonzero pointer means a run is in progress, so a second click is ignored.
        If MousePointer <> 0 Then Exit Sub

        MousePointer = 11 'hourglass cursor

        ' Takes the first checked option from 0 to 9. If none is checked, Index stays 0.
        Do
            If optStamm(opt).Checked Then
                Index = opt
                Exit Do
            End If
            opt += 1
        Loop Until opt > 9

        Option_Stamms_lv2(els4F.lv2, Index)

        MousePointer = 0 'default cursor
    End Sub

    ''' <summary>
    ''' Opens the lookup dialog for option 6 or 7, passing the current text through Tag. On OK, the
    ''' selected list entry is copied back into txtEdit.
    ''' </summary>
    Private Sub cmdXX_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdXX.Click

        Dim cancel As Boolean

        MousePointer = 11 'hourglass cursor

        If optStamm(6).Checked Then

            ' The shared stamm record is reset to number 0 and set to the selected type before
            ' either dialog opens.
            stamm.StammNr = 0
            stamm.StammTyp.Value = str0(SelStammTypNr, 2)
            funktionF.Tag = txtEdit.Text
            Dim erg As DialogResult = funktionF.ShowDialog
            DoEvents(False)
            If erg = System.Windows.Forms.DialogResult.OK Then
                With funktionF
                    txtEdit.Text = .lstFound.List(.lstFound.ListIndex)
                End With
            End If
            xSetFocus(txtEdit, False)

        ElseIf optStamm(7).Checked Then

            stamm.StammNr = 0
            stamm.StammTyp.Value = str0(SelStammTypNr, 2)
            abteilungF.Tag = txtEdit.Text
            Dim erg1 As DialogResult = abteilungF.ShowDialog
            DoEvents(False)
            If erg1 = System.Windows.Forms.DialogResult.OK Then
                With abteilungF
                    txtEdit.Text = .lstFound.List(.lstFound.ListIndex)
                End With
            End If

            xSetFocus(txtEdit, False)

        End If

        MousePointer = 0 'default cursor

    End Sub

    ''' <summary>
    ''' Returns True only when, for every selected item, Get_Field returns ok False and a MandantNr
    ''' of exactly "0". With an empty selection it also returns True.
    ''' </summary>
    Private Function CheckStammMandant0() As Boolean

        Dim ok, isMdt0 As Boolean
        Dim i As Integer
        Dim Mdt As String
        Dim fld As String
        Dim StammNr As Integer
        Dim tbl As String
        Dim where As String

        tbl = "quadalin.Stamms"
        fld = "MandantNr"

        With els4F.lv2

            For i = 0 To .SelectCount - 1
                ' Uses the same item-name parsing as ExecuteOption.
                StammNr = ValI(Mid(.SelectedItems(i).Name, 6))
                where = "where StammNr=" & StammNr
                Mdt = Get_Field(tbl, fld, where, ok, False)
                If ok Or Mdt <> "0" Then
                    'Stamm in anderen Mandant als 0; nicht abgearbeiteter Stamm
                    Exit Function
                End If
            Next

        End With

        CheckStammMandant0 = True

    End Function

    ''' <summary>
    ''' F1 without Shift, Ctrl or Alt opens help context 0; all other keys are ignored.
    ''' </summary>
    Private Sub optionstammF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then
            Exit Sub
        End If

        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1  'Help
                els4F.ShowHelpContextID(0)
            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Reads the type from Tag, enables the options, picks a default option and checks whether the
    ''' type may be updated. If the check fails, every option and cmdOk are disabled.
    ''' </summary>
    Private Sub optionstammF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        Dim frmerror As Boolean

        SelStammTypNr = ValI(Me.Tag)

        ' Options 0 and 1 are blocked when ShowMandant is on unless all selected records are in
        ' Mandant 0. Option 1 also needs XXX_GRUPPEN when ShowMandant is off.
        optStamm(0).Enabled = Mandant0_AllOk Or Not ShowMandant
        optStamm(1).Enabled = Mandant0_AllOk Or (Not ShowMandant And XXX_GRUPPEN)
        'opt(2) ohne intelligente terminals
        optStamm(2).Enabled = Not PRO_TRSMODE_INTELLIGENT


        ' Default selection order is option 0, then 2, then 4.
        If optStamm(0).Enabled Then
            optStamm(0).Checked = True
        ElseIf optStamm(2).Enabled Then
            optStamm(2).Checked = True
        Else
            optStamm(4).Checked = True
        End If


        ' Without a single record type, the form counts as faulty when StammtypenSelectX and
        ' StammtypenUpdateX differ or StammtypenUpdateX is 0. Options 6 and 7 get placeholder
        ' captions and are disabled.
        If SelStammTypNr = -1 Then
            'Stammtyp per einzelstammsatz nicht abholbar
            frmerror = (StammtypenSelectX <> StammtypenUpdateX)
            If Not frmerror Then
                frmerror = (StammtypenUpdateX = 0)
            End If
            optStamm(6).Text = ".........."
            optStamm(7).Text = ".........."
            optStamm(6).Enabled = False
            optStamm(7).Enabled = False
        Else
            'Stammtyp per einzelstammsatz abholbar
            frmerror = Not StammTypUpdOk(SelStammTypNr)
            ' Captions for options 6 and 7 come from xFeld columns 2 and 3 of the selected type.
            optStamm(6).Text = using1S(LG(601), AddHdLR(xFeld(SelStammTypNr, 2)))
            optStamm(7).Text = using1S(LG(601), AddHdLR(xFeld(SelStammTypNr, 3)))
            optStamm(6).Enabled = True
            optStamm(7).Enabled = True
        End If

        ' All ten options are unchecked and disabled, and so is cmdOk.
        If frmerror Then
            Dim i As Short
            For i = 0 To 9
                optStamm(i).Enabled = False
                optStamm(i).Checked = False
            Next
            cmdOk.Enabled = False
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulUser

    End Sub

    ''' <summary>
    ''' One-time setup: captions, the date and time boxes placed on the txtEdit row with length
    ''' limits and key checks, the to-date pre-set to today and the to-time restored from the
    ''' registry.
    ''' </summary>
    Private Sub optionstammF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        If FormLoaded Then Exit Sub
        FormLoaded = True

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading


        CenterToParent()

        Text = ELS4_INFO & LG(517) 'Option
        frmOption.Text = LG(602)
        optStamm(0).Text = LG(1080)

        optStamm(1).Text = LG(926)
        optStamm(2).Text = LG(603)
        optStamm(3).Text = LG(604)
        optStamm(4).Text = LG(605)
        optStamm(5).Text = LG(606)
        optStamm(6).Text = ""
        optStamm(7).Text = ""
        optStamm(8).Text = using1S(LG(601), AddHdLR(LG(525) & "/" & LG(526)))
        txtEdit.Text = ""

        lblEdit.Text = ""

        ' Initialisiert den dialog (Positionen etc.)
        txtDateVon.Top = txtEdit.Top
        txtDateVon.MaxLength = 10
        txtDateVon.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KeyCheck_Date
        txtDateVon.Text = ""

        txtTimeVon.Top = txtEdit.Top
        txtTimeVon.MaxLength = 5
        txtTimeVon.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KeyCheck_Time
        txtTimeVon.Text = ""

        lblTR3.Top = txtEdit.Top

        txtDateBis.Top = txtEdit.Top
        txtDateBis.MaxLength = 10
        txtDateBis.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KeyCheck_Date
        ' The to-date starts at today's date in display form.
        txtDateBis.Text = DateDbToGr(DateToDB)

        txtTimeBis.Top = txtEdit.Top
        txtTimeBis.MaxLength = 5
        txtTimeBis.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KeyCheck_Time
        txtTimeBis.Text = GetSetting(AppTitle, "Settings", GU_BIS_ZEIT, "23:50")

        'hidden FNR
        optStamm(9).Visible = False
        If MANDANTEN_VERSION And UserIsDBA Then
            ' Option 9 appears only with MANDANTEN_VERSION, a DBA user, and Shift+Ctrl held while
            ' the form loads. The form then grows by 36 and the buttons move down to make room.
            If SpecialKeyPressed(vbKeyShift) And SpecialKeyPressed(vbKeyControl) Then
                'show hidden option
                Me.Height = Me.Height + 36
                Me.Top = Me.Top - 18
                frmOption.Height = frmOption.Height + 36
                cmdOk.Top = cmdOk.Top + 36
                cmdEsc.Top = cmdEsc.Top + 36
                optStamm(9).Top = frmOption.Height - 36
                optStamm(9).Left = optStamm(8).Left
                optStamm(9).Visible = True
                optStamm(9).Text = using2S("# --> #", RemoveShortCut(LG(870)), using1S(LG(874), "0"))
            End If
        End If
        ' Computed here so that the Shown handler can use it when enabling options 0 and 1.
        If ShowMandant Then
            Mandant0_AllOk = CheckStammMandant0()
        End If

        cmdOk.Text = LG(276) ' OK
        cmdEsc.Text = LG(277)
    End Sub

    Private Sub optionstammF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is cancelled while the form is busy.
        If MousePointer <> 0 Then eventArgs.Cancel = True : Exit Sub
    End Sub

    Private Sub optionstammF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub

    ''' <summary>
    ''' Reacts only to the option becoming checked. txtEdit is editable for options 4–7 and hidden
    ''' for 8, where the date and time boxes appear instead. The lookup button appears only for 6
    ''' and 7.
    ''' </summary>
    Private Sub optStamm_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optStamm.CheckedChanged
        Dim Index As Short = optStamm.GetIndex(eventSender)
        Dim Value As Boolean = CBool(optStamm(Index).Checked)

        If Value Then
            txtEdit.Enabled = Index > 3 And Index < 8
            txtEdit.Visible = Not Index = 8
            txtDateVon.Visible = (Index = 8)
            txtTimeVon.Visible = (Index = 8)
            lblTR3.Visible = (Index = 8)
            txtDateBis.Visible = (Index = 8)
            txtTimeBis.Visible = (Index = 8)
            If txtEdit.Enabled Then
                txtEdit.BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
                txtEdit.TabStop = True
            Else
                txtEdit.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                txtEdit.TabStop = False
            End If
            cmdXX.Visible = False
            lblEdit.TextAlign = ContentAlignment.TopLeft
            Select Case Index
                Case 4
                    lblEdit.Text = LG(508) & " :"
                Case 5
                    lblEdit.Text = LG(509) & " :"
                Case 6
                    lblEdit.Text = xFeld(SelStammTypNr, 2) & " :"
                    ' The button caption is "&", the first character of the label text, and "?". A
                    ' label starting with "X" gives "&X?", which makes that letter an access key.
                    cmdXX.Text = "&" & Mid(lblEdit.Text, 1, 1) & "?"
                    cmdXX.Visible = True
                Case 7
                    lblEdit.Text = xFeld(SelStammTypNr, 3) & " :"
                    cmdXX.Text = "&" & Mid(lblEdit.Text, 1, 1) & "?"
                    cmdXX.Visible = True
                Case 8
                    lblEdit.Text = "(" & LG(525) & ") --- " & LG(1170) & " :"
                    lblEdit.TextAlign = ContentAlignment.TopCenter
                ' All other options clear both the label and the edit text.
                Case Else
                    lblEdit.Text = ""
                    txtEdit.Text = ""
            End Select
        End If
    End Sub
End Class
