' Saves the master record edited in this form, either as an update of an existing row or as a new
' row, and then saves everything attached to it. Input is checked first: the name field, the
' validity period, a duplicate card number and the client choice. Every change is found by
' comparing the controls with the original values held in ar(). The record row is written, then
' access rights, group assignments, the client link, the picture and the come/go entry, all before
' a single Commit. Every failure jumps to machsofort_raus, and failures after the first write also
' call Rollback. After a successful commit the lists in els4F are refreshed, history is written
' and the form closes with DialogResult OK.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Partial Friend Class stammF
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Handles the OK action. Tag selects the mode: "update" changes the existing row for StammNr,
    ''' and any other value inserts a new row under a freshly drawn StammNr. Nothing is written
    ''' before all validation has passed.
    ''' </summary>
    Private Sub cmdOkX_Click()
        ' One flag per compared field or option, indices 1 to 17; index 0 is never used. The array
        ' is filled only in the update branch, so in insert mode every entry stays False, and the
        ' later date check for the "ZU" command never fires.
        Dim Changes(17) As Boolean '2013.02.26
        Dim WithChangeTransponder As Boolean 'T
        Dim WithChangeLogFile As Boolean

        Dim ok As Boolean
        Dim no_error As Boolean
        Dim Gueltig_von As String = ""
        Dim Gueltig_bis As String = ""
        Dim Gueltig_von_alt As String
        Dim Gueltig_bis_alt As String
        Dim GueltigOk As Boolean 'InsertGruppenDefRecht
        Dim BlacklistHistory As Boolean
        Dim GueltigDName As Boolean
        Dim AdmitExpiresA As Boolean
        Dim BlacklistReset As Boolean

        Dim X As Integer
        Dim cb As System.Windows.Forms.ListViewItem = Nothing
        Dim cx As System.Windows.Forms.ListViewItem = Nothing
        Dim lKey As String
        Dim WithChangedRechte As Boolean
        Dim WithChangedGruppen As Boolean
        Dim find As Boolean
        Dim message As String
        Dim msg As String
        Dim MsgInfo As String
        Dim t0 As Short
        Dim t1 As Short

        Dim mandant_nr As Integer
        Dim hex_string As String
        Dim DADZ As Integer 'V036m new #
        Dim KartenNrInt As Integer

        Dim StammTypNrTransp As String
        Dim SqlStr As String
        Dim lvText As String
        Dim msgjournal As String
        Dim test0 As String
        Dim test1 As String

        Dim SetTsBlnoAuto As Boolean
        Dim StammMandantChanged As Boolean
        Dim SqlExec As Boolean
        Dim Kart2 As String
        Dim gruppenname As String = ""
        Dim gruppenname0 As String
        Dim StammStatus0 As Boolean
        Dim StammStatus1 As Boolean
        Dim StammStatusAuto As Boolean

        Dim KartenChanged As Boolean
        Dim ChangedKomgeh As Boolean
        Dim grnr As Integer
        Dim einschraenk As String

        Dim StammIndexNr As Integer
        Dim IndexNrSql As String
        Dim TrsModeJournal As Boolean
        Dim result As MsgBoxResult

        Dim StammParTrue As Boolean
        Dim ChangedDADZ As Boolean

        Dim TransponderTyp As Integer

        Dim LvSelStammKey As String = ""
        Dim lvSelStamm As String

        Dim KeySelect As Boolean
        Dim RechteDeleted As Boolean
        Dim MaxOk As Boolean
        Dim FehlendeOeffnungszeiten As Boolean
        Dim DadzDefault As Boolean
        Dim has_mandantenstamm As Boolean
        Dim TransponderNr As Integer
        Dim MandantNr As Integer
        Dim Recht_Alt As Integer
        Dim Recht_Neu As Integer
        Dim GruppenNr As Integer


        cb = Nothing
        cx = Nothing
        ' Busy cursor for the whole save; machsofort_raus and the success path both set it back to
        ' 0.
        MousePointer = 11
        ' Text boxes 1 to 11 are trimmed and passed through DATABASE.CheckSql, and the result is
        ' written back into the box. Both the change comparisons and the SQL built below therefore
        ' use the returned text, not what was typed.
        For t1 = 1 To 11
            test1 = DATABASE.CheckSql(Trim(txtEdit(t1).Text), True)
            txtEdit(t1).Text = test1
        Next
        ' Only box 1 (the name) is required. An empty name beeps, puts the focus back there and
        ' aborts before anything is written.
        For t1 = 1 To 1
            test1 = txtEdit(t1).Text
            If test1 = "" Then
                BeepZ()
                txtEdit(t1).Focus()
                GoTo machsofort_raus
            End If
        Next t1

        ' Gueltig_von and Gueltig_bis go in empty; the later comparisons and SQL use whatever they
        ' hold after this call. A False result aborts the save.
        ok = GueltigCheck(Gueltig_von, Gueltig_bis, True)
        If Not ok Then
            GoTo machsofort_raus
            'V2033
        Else
            ' When the period is not valid and gueltigX is also off, an unlocked record is locked
            ' automatically after an information message. GueltigDName records this automatic lock
            ' so the blacklist prompt further down can be skipped when the dates themselves did
            ' not change.
            If Not gueltig Then
                If Not gueltigX Then
                    If chkGesperrt.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                        test1 = ELS_4.LG(505) & vbNewLine
                        test1 = test1 & ELS_4.LG(506)
                        MsgBox1(test1, MsgBoxStyle.Information, "")
                        chkGesperrt.CheckState = System.Windows.Forms.CheckState.Checked
                        GueltigDName = True
                    End If
                End If
            End If
        End If

        ' Box 6 holds the card number. With EXTERN_KOMGEH a non-empty value is normalised through
        ' valI and back to text, so leading zeros do not count as a change; for example "00123"
        ' compares as "123", given that valI reads it as that integer.
        test1 = txtEdit(6).Text 'Kartennr
        If EXTERN_KOMGEH Then 'V070
            If test1 <> "" Then
                KartenNrInt = valI(test1)
                test1 = CStr(KartenNrInt)
            End If
        End If
        txtEdit(6).Text = test1
        ' ar(7) holds the card number as loaded, so KartenChanged is True only when the text
        ' really differs.
        KartenChanged = (test1 <> ar(7))
        ' The duplicate lookup runs only for a non-empty number, and only when the number changed
        ' or a new record is inserted with IsPtgTrsp set. A no_error of True means the lookup
        ' itself failed, and that aborts the save.
        If (KartenChanged Or (IsPtgTrsp And CStr(Me.Tag) = "insert")) AndAlso test1 <> "" Then
            Kart2 = Get_Field(xtable, "KartenNr", "where KartenNr='" & test1 & "'", no_error, False)
            If no_error Then GoTo machsofort_raus
            ' Another row already uses this number. The first tab is shown, the user is told, and
            ' the save stops with the focus on the card box.
            If Kart2 = test1 Then
                test1 = ELS_4.LG(226) & ": " & Kart2
                TabStamm.SelectedTab = _TabStamm_TabPage0 'V037h
                msg = using1S(ELS_4.LG(178), test1)
                MsgBox1(msg, MsgBoxStyle.Information, "")
                ' A card box showing this particular colour is read-only; it is switched to the
                ' other colour and made editable so the duplicate can be corrected.
                If ColorTranslator.ToOle(txtEdit.Item(6).BackColor) = 12648447 Then
                    txtEdit.Item(6).BackColor = ColorTranslator.FromOle(15794175)
                    txtEdit.Item(6).ReadOnly = False
                End If
                xSetFocus(txtEdit(6), False)
                GoTo machsofort_raus
            End If
        End If

        ' Taken after the possible automatic lock above, so StammStatus0 already includes it.
        StammStatus0 = (chkGesperrt.CheckState = System.Windows.Forms.CheckState.Checked)

        ' Each rights row keeps its original right in Tag and the current one in SubItems(3). Any
        ' difference marks both rights and groups as changed, because later steps remove group
        ' assignments tied to rights.
        If SelectRightOk Then
            With lvRechte
                For X = 1 To .ListItems.Count
                    itmDx = .ListItems(X - 1)
                    If CStr(itmDx.Tag) <> itmDx.SubItems(3).Text Then
                        WithChangedRechte = True
                        WithChangedGruppen = True
                        Exit For
                    End If
                Next X
            End With
            ' Each group list item carries in Tag the index of the list it started in. An item
            ' whose Tag differs from the list it is now in has been moved; for example, Tag "0"
            ' found in lvGroup(1) was newly assigned.
            If Not WithChangedGruppen Then
                For t0 = 0 To 1
                    With lvGroup(t0)
                        For X = 1 To .Items.Count
                            itmGr = .Items(X - 1)
                            If CStr(itmGr.Tag) <> CStr(t0) Then
                                WithChangedGruppen = True
                                Exit For
                            End If
                        Next X
                    End With
                Next t0
            End If
        End If

        ' A non-empty picUser.Tag means a picture is waiting to be saved; Insert_PicUser near the
        ' end stores it.
        StammParTrue = (CStr(picUser.Tag) <> "")

        ' When clients are shown, a client must be chosen. Otherwise the drop-down is opened with
        ' Alt+Down and the save stops. A record type with a fixed client (StammTypMandant not 0)
        ' accepts only that client.
        If ShowMandant Then
            If cbMandant.ListIndex = -1 Then
                BeepZ()
                TabStamm.SelectedTab = _TabStamm_TabPage4 'V037h
                xSetFocus(cbMandant, False)
                SendKeys.SendWait("%{Down}") 'expand cb
                GoTo machsofort_raus
            End If
            mandant_nr = cbMandant.ItemData(cbMandant.ListIndex)
            If StammTypMandant(SelStammTypNr) <> 0 Then
                If StammTypMandant(SelStammTypNr) <> mandant_nr Then
                    BeepZ()
                    TabStamm.SelectedTab = _TabStamm_TabPage4 'V037h
                    xSetFocus(cbMandant, False)
                    MsgBox1(using1S(ELS_4.LG(507), (Trim(cbMandant.Text))), MsgBoxStyle.Information, "")
                    GoTo machsofort_raus
                End If
            End If
            StammMandantChanged = (mandant_nr <> StammMandant)
        Else
            ' Without the client selector the record always takes the current client's number.
            mandant_nr = mandant.MandantNr
        End If

        'V037u --------
        hex_string = IntStringToHex8(ar(28))

        ' ChangedDADZ compares the stored digit with the combo box. For example, a stored "8" with
        ' index 2 selected is a change.
        Select Case Microsoft.VisualBasic.Left(hex_string, 1)
            Case "8"
                ChangedDADZ = (cbDADZ.ListIndex <> 1)
            Case "4"
                ChangedDADZ = (cbDADZ.ListIndex <> 2)
            Case Else
                ChangedDADZ = (cbDADZ.ListIndex <> 0)
        End Select

        ' Only the first hex digit is replaced, so the rest of the stored value is kept. For
        ' example, "8000001F" with index 2 becomes "4000001F". Indices 3 and 4 store "0", exactly
        ' like index 0, and reset the combo box to 0.
        Select Case cbDADZ.ListIndex           'Ganze DADZ
            Case 0
                Mid(hex_string, 1, 1) = "0"    '0..
            Case 1
                Mid(hex_string, 1, 1) = "8"    'Default 8..
            Case 2
                Mid(hex_string, 1, 1) = "4"    '4..
            Case 3
                Mid(hex_string, 1, 1) = "0"    'V0638 0..
                cbDADZ.ListIndex = 0
            Case 4
                Mid(hex_string, 1, 1) = "0"    'V0638 0..
                cbDADZ.ListIndex = 0
        End Select

        ' DADZ is the rebuilt value. It is written as ST_I1 on update and as a column value on
        ' insert.
        DADZ = valHexStrI(hex_string)
        'V037u --------

        If KOMGEH Then
            ' Only evaluated with KOMGEH; otherwise ChangedKomgeh stays False and the come/go flag
            ' is never written on update.
            ChangedKomgeh = (chkZEBuc.CheckState <> CCheckBoxState(valI(ar(25))))
        End If
        '2012.04.05
        If ar(27) = "" Then
            ' An empty ar(27) becomes -2, which keeps it apart from -1, the value the blacklist
            ' branch tests for.
            StammIndexNr = -2 'V038p
        Else
            StammIndexNr = valI(ar(27))
        End If

        ' Transponder type plus serial as loaded. This is the key passed to the blacklist and
        ' history writers.
        einschraenk = ar(4) & ar(5) 'TrnspTyp und SnrKompr
        Gueltig_von_alt = ar(32)
        Gueltig_bis_alt = ar(33)

        ' "update" changes the existing row; every other Tag value takes the insert path.
        Select Case CStr(Tag)
            Case "update"
                'V0641 --------------
                Changes(1) = (txtEdit.Item(1).Text <> ar(8)) 'Name
                Changes(2) = (txtEdit.Item(2).Text <> ar(9)) 'Vorname
                Changes(3) = (txtEdit.Item(3).Text <> ar(10)) 'Feld1
                Changes(4) = (txtEdit.Item(4).Text <> ar(11)) 'Feld2
                Changes(5) = (txtEdit.Item(5).Text <> ar(12)) 'Feld3
                ' Compares the lock checkbox state with the stored lock value from ar(21).
                Changes(6) = (chkGesperrt.CheckState <> valI(ar(21)))
                ' Only the first 16 characters of the dates are compared, so a difference after
                ' that point is not treated as a change.
                Changes(7) = (Microsoft.VisualBasic.Left(Gueltig_von, 16) <> Microsoft.VisualBasic.Left(ar(22), 16))
                Changes(8) = (Microsoft.VisualBasic.Left(Gueltig_bis, 16) <> Microsoft.VisualBasic.Left(ar(23), 16))
                ' The remark box is not covered by the loop at the top, so it is passed through
                ' CheckSql here before the comparison.
                txtBemerk.Text = DATABASE.CheckSql(txtBemerk.Text, True)
                Changes(9) = (txtBemerk.Text <> ar(36))
                Changes(10) = WithChangedRechte
                Changes(11) = StammParTrue
                Changes(12) = StammMandantChanged
                Changes(13) = KartenChanged
                Changes(14) = ChangedKomgeh
                Changes(15) = WithChangedGruppen
                ' Resetting to type FF counts only when the option is enabled and ticked. Its
                ' confirmation defaults to No, and No aborts with the focus on the checkbox.
                Changes(16) = (SetToFFEnabled And chkSetToFF.CheckState = System.Windows.Forms.CheckState.Checked) 'V0732
                If Changes(16) Then
                    Select Case MsgBox1(LG(944), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "")  'V0631
                        Case MsgBoxResult.No
                            xSetFocus(chkSetToFF, False)
                            GoTo machsofort_raus 'V0721
                        Case MsgBoxResult.Yes
                            'V0631 nichts
                    End Select

                End If

                Changes(17) = ChangedDADZ

                ' With no change at all, the form behaves as if Esc were pressed and nothing is
                ' written.
                For X = 1 To 17
                    If Changes(X) Then
                        WithChangeTransponder = True
                        Exit For
                    End If
                Next
                ' Changing the name, the first name or the FF reset later clears this record's
                ' rows in aTable and sends the "SN" command.
                WithChangeLogFile = Changes(1) Or Changes(2) Or Changes(16) '2020.05.15
                If Not WithChangeTransponder Then
                    cmdEsc_Click(cmdEsc, New System.EventArgs)
                    GoTo machsofort_raus 'V037v
                End If
                '2012.04.05
                If PRO_TRSMODE_INTELLIGENT Or PRO_TRSMODE_INDIZIERT Then
                    If ar(4) = "0C" Then
                        If Gueltig_bis_alt <> "" Then
                            If Changes(7) Or Changes(8) Then
                                If Not GueltigCheck_TrsMode(ar(22), Gueltig_bis_alt, Gueltig_von, Gueltig_bis) Then
                                    GoTo machsofort_raus
                                End If
                            End If
                        End If
                    End If
                End If
                'V0645 vvvvvv
                If PRO_TRSMODE_INTELLIGENT Then
                    If ar(4) = "0C" Then
                        If StammIndexNr = -1 Then
                            If Gueltig_bis_alt <> "" Then
                                'V0682 vvv
                                If Changes(6) And Not (picBlacklist0.Visible Or picBlacklist1.Visible) Then 'V0671
                                    If chkGesperrt.CheckState = System.Windows.Forms.CheckState.Checked Then
                                        ' The first branch is deliberately empty: an automatic
                                        ' lock without date changes asks nothing. Otherwise the
                                        ' prompt appears only while the old end date is still in
                                        ' the future.
                                        If GueltigDName And Not (Changes(7) Or Changes(8)) Then
                                        ElseIf DateTimeDBIsFutureDate(Gueltig_bis_alt) Then 'V071wmod
                                            test0 = LG(1414) & vbNewLine
                                            test0 = Format2(test0, LG(1415))

                                            ' OkCancel (1) OR AbortRetryIgnore (2) gives 3, the
                                            ' Yes/No/Cancel button set, which is why the result is
                                            ' tested for Cancel and Yes.
                                            result = MsgBox1(test0, MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, "") '2014.09.19

                                            'V058z
                                            Select Case result
                                                Case MsgBoxResult.Cancel
                                                    GoTo machsofort_raus

                                                ' Yes writes the blacklist entry for the old values.
                                                ' BlacklistReset is passed to the "ZU" command below
                                                ' and is True when AdmitExpiresA comes back False.
                                                Case MsgBoxResult.Yes
                                                    If Not Write_StammBlacklisted(einschraenk, StammIndexNr, 0, NameVorname(ar(8), ar(9)), Gueltig_von_alt, Gueltig_bis_alt, True, AdmitExpiresA, ELS_4.Bediener, StammMandant, False) Then
                                                        GoTo machsofort_raus
                                                    End If
                                                    BlacklistReset = Not AdmitExpiresA
                                            End Select 'V058z
                                            ' Set for Yes and No alike, so a journal note of the
                                            ' choice is written after the update.
                                            BlacklistHistory = True

                                        End If
                                    End If
                                    'V0682 eee

                                ElseIf Changes(6) And (picBlacklist0.Visible Or picBlacklist1.Visible) Then
                                    If chkGesperrt.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                                        test0 = LG(1417)
                                        MsgBox1(test0, MsgBoxStyle.Information, "")
                                        WithChangeLogFile = True '2014.10.03
                                    End If

                                End If
                            End If

                        End If
                    End If
                End If

                ' The update is built as "update <xtable> set ... where stammnr=<StammNr>".
                ' msgjournal collects the SET items, and message collects readable "old -> new"
                ' text for the journal.
                test1 = using1S("update # ", xtable)

                msgjournal = ""
                message = STAMM1.KartenName20(StammNr, ar(7), NameVorname(ar(8), ar(9))) & " : "

                If Changes(17) Then 'V037u
                    msgjournal = msgjournal & using1I("ST_I1=#,", DADZ)
                    message = AddByComma(message, cbDADZ.List(cbDADZ.ListIndex))
                End If

                ' The FF reset sets the type to 'FF' and the serial to box 0 formatted by str0S to
                ' 8 places. In the transponder modes it also nulls ST_S2, ST_T1 and ST_T2.
                If Changes(16) Then '2012.04.05
                    If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then
                        msgjournal = msgjournal & "ST_S2=null,"
                        msgjournal = msgjournal & "ST_T1=null,"
                        msgjournal = msgjournal & "ST_T2=null,"
                    End If
                    msgjournal = msgjournal & using1S("TransponderTyp='#',", "FF")
                    msgjournal = msgjournal & using1S("TransponderSNr='#',", str0S(txtEdit(0).Text, 8))
                    message = AddByComma(message, ELS_4.LG(946)) 'V039ppvv
                End If

                ' Name is never written as null because it cannot be empty here. The optional
                ' fields below write null when cleared.
                If Changes(1) Then
                    msgjournal = msgjournal & "Name='" & txtEdit.Item(1).Text & "',"
                    lvText = using2S(" # -> #", ar(8), txtEdit.Item(1).Text)
                    message = AddByComma(message, ELS_4.LG(508) & lvText) 'Name : '
                End If
                If Changes(2) Then
                    If txtEdit.Item(2).Text = "" Then '2010.010.20
                        msgjournal = msgjournal & "Vorname=null,"
                    Else
                        msgjournal = msgjournal & "Vorname=" & AddHk(txtEdit.Item(2).Text) & ","
                    End If
                    lvText = using2S(" # -> #", ar(9), txtEdit.Item(2).Text)
                    message = AddByComma(message, ELS_4.LG(509) & lvText) 'Vorname : '
                End If
                If Changes(3) Then
                    If txtEdit.Item(3).Text = "" Then '2010.010.20
                        msgjournal = msgjournal & "Feld1=null,"
                    Else
                        msgjournal = msgjournal & "Feld1=" & AddHk(txtEdit.Item(3).Text) & ","
                    End If

                    lvText = using2S(" # -> #", ar(10), txtEdit.Item(3).Text)
                    message = AddByComma(message, xFeld(SelStammTypNr, 1) & lvText) 'feld1 : '
                End If
                If Changes(4) Then
                    If txtEdit.Item(4).Text = "" Then '2010.010.20
                        msgjournal = msgjournal & "Feld2=null,"
                    Else
                        msgjournal = msgjournal & "Feld2=" & AddHk(txtEdit.Item(4).Text) & ","
                    End If

                    lvText = using2S(" # -> #", ar(11), txtEdit.Item(4).Text)
                    message = AddByComma(message, xFeld(SelStammTypNr, 2) & lvText) 'feld2 : '
                    ' Feld2 and Feld3 changes close funktionF and abteilungF if they are loaded.
                    If funktionF_loaded = True Then funktionF.Unload()
                End If
                If Changes(5) Then
                    If txtEdit.Item(5).Text = "" Then '2010.010.20
                        msgjournal = msgjournal & "Feld3=null,"
                    Else
                        msgjournal = msgjournal & "Feld3=" & AddHk(txtEdit.Item(5).Text) & ","
                    End If

                    lvText = using2S(" # -> #", ar(12), txtEdit.Item(5).Text)
                    message = AddByComma(message, xFeld(SelStammTypNr, 3) & lvText) 'feld3 : '
                    If abteilungF_loaded = True Then abteilungF.Unload()
                End If
                '2013.06.14
                If Changes(6) Then 'Gesperrt
                    msgjournal = msgjournal & using1I("gesperrt=#,", chkGesperrt.CheckState)
                    message = AddByComma(message, using1I(ELS_4.LG(510), chkGesperrt.CheckState)) 'Gesperrt : '
                End If

                If Changes(7) Then '2011.05.05
                    test0 = DATABASE.Convert_DateTime(Gueltig_von)
                    msgjournal = msgjournal & "Gueltig_von=" & test0 & ","
                    ' gueltigX is stored as 0 or 1: CInt(True) is -1, and Math.Abs turns it into
                    ' 1.
                    msgjournal = msgjournal & "gu_von_aktivieren=" & CStr(Math.Abs(CInt(gueltigX))) & ","
                    message = AddByComma(message, using1S(ELS_4.LG(511), DATABASE.DateTimeDbToGr(Gueltig_von)))
                End If
                If Changes(8) Then
                    test0 = DATABASE.Convert_DateTime(Gueltig_bis)
                    msgjournal = msgjournal & "Gueltig_bis=" & test0 & ","
                    message = AddByComma(message, using1S(ELS_4.LG(512), DATABASE.DateTimeDbToGr(Gueltig_bis)))
                End If

                If Changes(9) Then
                    msgjournal = msgjournal & "Bemerkung='" & Me.txtBemerk.Text & "', "
                    message = AddByComma(message, using1S(ELS_4.LG(513), Me.txtBemerk.Text)) 'Bemerkung : '
                End If
                If Changes(12) Then
                    msgjournal = msgjournal & using1I("MandantNr=#, ", mandant_nr)
                    lvText = using2I(" # -> #", StammMandant, mandant_nr)
                    message = AddByComma(message, LG(211) & lvText)
                End If
                If Changes(13) Then 'V0689 KartenChanged
                    msgjournal = msgjournal & "KartenNr=" & DATABASE.EncloseOrNull(txtEdit(6).Text) & ", "
                    lvText = using2S(" # -> #", ar(7), txtEdit.Item(6).Text)
                    message = AddByComma(message, ELS_4.karte & lvText)
                End If
                If Changes(14) Then
                    msgjournal = msgjournal & using1I("ZE_Buchung_Ok=#, ", chkZEBuc.CheckState)
                    message = AddByComma(message, using1I(ELS_4.LG(514), chkZEBuc.CheckState))
                End If
                ' Every earlier item ends with a comma; these two always close the list, and the
                ' last one carries no comma, so the SET clause is well formed whatever subset
                ' changed.
                msgjournal = msgjournal & "letzteaenderung_am=now(*), "
                msgjournal = msgjournal & using1S("letzteaenderung_von='#'", ELS_4.Bediener)
                lvSelStamm = "set " & msgjournal & " where stammnr=" & CStr(StammNr)

                SqlStr = test1 & lvSelStamm
                ' Executed together with its journal text. A failure aborts here without a
                ' Rollback call, since nothing has been written yet in this branch.
                SqlExec = SQL_ExecUpdateStatement(ELS_4.TBL_STAMMSATZ, "", message, SqlStr, 0, KeySelect, ELS_4.Bediener, StammMandant, False)

                If Not SqlExec Then GoTo machsofort_raus       '2011.10.04

                ' The effective lock is "ticked or period not valid", compared with SperrStatus0.
                ' A new lock sends "ZU" with "1" at once; a new unlock is deferred until after the
                ' rights are saved.
                StammStatus1 = StammStatus0 Or Not gueltig
                If StammStatus1 <> SperrStatus0 Then
                    If StammStatus1 Then
                        Send_OnlineCmd("ZU", 0, StammNr, "1", False, 0, BlacklistReset)
                        StammStatusAuto = True
                    Else
                        SetTsBlnoAuto = True
                    End If
                End If

                'Blacklist history 2014.11.11 vvv
                If BlacklistHistory Then

                    If result = MsgBoxResult.Yes Then
                        test1 = using1S(LG(1419), LG(70))
                    Else
                        test1 = using1S(LG(1419), LG(1420))
                    End If

                    If AdmitExpiresA Then
                        test1 = Format2(test1, LG(1421) & "!")
                    End If
                    message = STAMM1.KartenName20(StammNr, ar(7), NameVorname(ar(8), ar(9))) & " : "
                    message = AddByComma(message, test1)

                    If Not Write_Journal("O", TBL_STAMMSATZ, "", message, ELS_4.Bediener, StammMandant, False) Then Rollback() : GoTo machsofort_raus 'V0694
                    '2014.11.11 Blacklist history ^^^
                End If

            Case Else
                ' A new record always gets the aTable clean-up and the "SN" command.
                WithChangeLogFile = True '2014.11.11
                StammNr = Get_NextFreeStammNr(False, no_error)
                ' A lookup error or a StammNr of 0 aborts before any row exists.
                If no_error Or StammNr = 0 Then GoTo machsofort_raus
                stamm.StammNr = StammNr
                ' For type FF the serial is the new StammNr formatted by str0 to 8 places.
                If stamm.TransponderTyp.Value = "FF" Then '2016.06.05
                    'Wenn das selektierte Standardmedium den Transpondertyp FF hat, dann soll die TransponderSNr. immer gleich der StammNr. sein
                    stamm.TransponderSNr.Value = str0(StammNr, 8)
                End If

                ' A "0C" record in the intelligent mode gets type 1 and index -1. In the indexed
                ' mode it gets type 1 and the next free index, where -1 means none is left and
                ' aborts with the 32000 limit text. Any other record gets 255 and a null index.
                If PRO_TRSMODE_INTELLIGENT AndAlso stamm.TransponderTyp.Value = "0C" Then
                    TransponderTyp = 1
                    IndexNrSql = CStr(-1)
                    TrsModeJournal = True
                ElseIf PRO_TRSMODE_INDIZIERT AndAlso stamm.TransponderTyp.Value = "0C" Then
                    TransponderTyp = 1 'V0641
                    StammIndexNr = Get_NextFreeStammIndexNr(True, no_error)
                    If no_error Then GoTo machsofort_raus 'V0631
                    If StammIndexNr = -1 Then
                        test1 = using1I(ELS_4.LG(1390), 32000)
                        MsgInfo = Format2(ELS_4.LG(1262), test1)
                        MsgBoxDbg(MsgInfo, MsgBoxStyle.Exclamation, "")
                        GoTo machsofort_raus 'V0631
                    End If
                    IndexNrSql = CStr(StammIndexNr)
                    TrsModeJournal = True
                Else
                    TransponderTyp = 255 'V0641
                    IndexNrSql = "null"
                End If

                '2011.05.05
                Gueltig_von = DATABASE.Convert_DateTime(Gueltig_von)
                Gueltig_bis = DATABASE.Convert_DateTime(Gueltig_bis)

                ' A positional VALUES list with no column list. Each value must stay in the
                ' table's column order, so adding or moving a column means editing this sequence
                ' in the same place.
                test1 = CStr(StammNr) & ",'"
                test1 = test1 & stamm.StammTyp.Value & "','"
                test1 = test1 & stamm.TransponderTyp.Value & "','"
                test1 = test1 & stamm.TransponderSNr.Value & "',"
                test1 = test1 & DATABASE.EncloseOrNull(Me.txtEdit(6).Text) & ",'"
                test1 = test1 & Me.txtEdit(1).Text & "','"
                test1 = test1 & Me.txtEdit(2).Text & "','"
                test1 = test1 & Me.txtEdit(3).Text & "','"
                test1 = test1 & Me.txtEdit(4).Text & "','"
                test1 = test1 & Me.txtEdit(5).Text & "',"
                test1 = test1 & "null," 'V069n
                test1 = test1 & "date(now(*))," 'V069n
                test1 = test1 & "null," 'V069n
                test1 = test1 & "null," 'V069n
                test1 = test1 & "null," 'V069n
                test1 = test1 & "null," 'V069n
                test1 = test1 & "null," 'V069n
                test1 = test1 & "null," 'V069n
                test1 = test1 & CStr(chkGesperrt.CheckState) & ","
                test1 = test1 & Gueltig_von & ","
                test1 = test1 & Gueltig_bis & ","
                test1 = test1 & CStr(Math.Abs(CInt(gueltigX))) & ","
                test1 = test1 & CStr(chkZEBuc.CheckState) & ","
                test1 = test1 & CStr(TransponderTyp) & "," 'V037u
                test1 = test1 & IndexNrSql & "," '2012.04.05
                test1 = test1 & CStr(DADZ) & ","
                test1 = test1 & "null,"
                test1 = test1 & "null,null,null,null,"
                test1 = test1 & "null,null,'"
                test1 = test1 & DATABASE.CheckSql(Me.txtBemerk.Text, True) & "',"
                test1 = test1 & "now(*),'" & ELS_4.Bediener & "',"
                test1 = test1 & CStr(mandant_nr)

                SqlStr = using2S("insert into # values(#)", xtable, test1) '2014.09.23
                '----------------
                message = STAMM1.KartenName20(StammNr, txtEdit.Item(6).Text, NameVorname(txtEdit.Item(1).Text, txtEdit.Item(2).Text)) 'V0679

                ' Journalled under the new record's client. A failure rolls back and aborts.
                If Not SQL_ExecInsertStatement(ELS_4.TBL_STAMMSATZ, "", message, SqlStr, 0,
                                               KeySelect, ELS_4.Bediener, mandant_nr, False) Then
                    Rollback()
                    GoTo machsofort_raus
                End If
                ' Records the transponder-mode assignment; the indexed mode shows StammIndexNr +
                ' 1, so index 0 appears as 1.
                If TrsModeJournal Then
                    message = message & " : " & LG(1376) '2012.04.05
                    If PRO_TRSMODE_INDIZIERT Then
                        message = Format2(message, using1I(ELS_4.LG(1374), StammIndexNr + 1)) '2012.04.05
                    End If
                    Write_Journal("U", TBL_STAMMSATZ, "", message, ELS_4.Bediener, mandant_nr, False)
                End If '2012.04.05   'V0641

                If txtEdit(4).Text <> "" Then
                    If funktionF_loaded = True Then funktionF.Unload()
                End If
                If txtEdit(5).Text <> "" Then
                    If abteilungF_loaded = True Then abteilungF.Unload()
                End If

        End Select
        '2012.01.31
        If WithChangeLogFile Then
            test1 = using1S("delete from # ", aTable)
            msgjournal = "where StammNr=" & CStr(StammNr)
            test1 = test1 & msgjournal

            SqlExec = SQL_ExecDeleteStatement(ELS_4.TBL_AUFENTHALT, "", "", test1, 100, KeySelect, "", -1, False)
            If Not SqlExec Then
                Rollback()
                GoTo machsofort_raus
            End If

            Send_OnlineCmd("SN", 0, StammNr, "null", False, 0, False)
        End If

        ' True only for a valid, unlocked record with no lock change pending. It is passed to the
        ' rights writers.
        GueltigOk = gueltig And (Not StammStatus0) And Not (StammStatusAuto Or SetTsBlnoAuto)
        ' Each changed row gives the device number (column 1), the old right (Tag) and the new one
        ' (column 3). A new right of 0 deletes the right. A right on a device with no previous
        ' right is inserted only when Check_MaxTransponder returns True; otherwise that row is
        ' skipped without aborting. A changed right is written again through Insert_Device_Rechte.
        If WithChangedRechte Then
            With lvRechte
                For X = 1 To .ListItems.Count
                    itmDx = .ListItems(X - 1)
                    If CStr(itmDx.Tag) <> itmDx.SubItems(3).Text Then
                        TransponderNr = valI(itmDx.SubItems(1).Text)
                        Recht_Alt = valI(itmDx.Tag)
                        Recht_Neu = valI(itmDx.SubItems(3).Text)
                        MandantNr = Get_Device_Mandant(TransponderNr, no_error)
                        If no_error Then
                            DATABASE.Rollback()
                            GoTo machsofort_raus
                        End If

                        'V34c vv
                        If Recht_Neu = 0 Then
                            If Not Delete_Device_Rechte(StammNr, TransponderNr, ELS_4.Bediener, MandantNr, False, GueltigOk, False, False, RechteDeleted) Then
                                Rollback()
                                GoTo machsofort_raus
                            End If
                        Else
                            If Recht_Alt = 0 Then
                                MaxOk = False
                                If Check_MaxTransponder(TransponderNr, StammNr, MaxOk) Then
                                    If Not STAMM1.Insert_Device_Rechte(StammNr, TransponderNr, Recht_Neu, ELS_4.Bediener, MandantNr, False, True, GueltigOk, False, FehlendeOeffnungszeiten, DadzDefault) Then
                                        Rollback()
                                        GoTo machsofort_raus
                                    End If
                                End If
                            ElseIf Not STAMM1.Insert_Device_Rechte(StammNr, TransponderNr, Recht_Neu, ELS_4.Bediener, MandantNr, False, True, GueltigOk, False, FehlendeOeffnungszeiten, DadzDefault) Then 'V0645
                                Rollback()
                                GoTo machsofort_raus
                            End If
                        End If
                        'V34c   *end*
                    End If
                Next X
            End With
        End If
        'ENDE SPEICHERN Rechteliste
        If SetTsBlnoAuto Then 'V0653 'V058s
            Send_OnlineCmd("ZU", 0, StammNr, "0", False, 0, False) 'V0672
        ElseIf Not StammStatusAuto Then
            If Changes(7) Or Changes(8) Then '2011.05.05
                Send_OnlineCmd("ZU", 0, StammNr, "", False, 0, False)
            End If
        End If

        'vvvvv SpeicherGruppenZuordnung
        If WithChangedGruppen Then
            With _lvGroup_0
                For X = 1 To .Count
                    itmGr = .ListItems(X - 1)
                    If CStr(itmGr.Tag) = "1" Then
                        GruppenNr = valI(itmGr.SubItems(1).Text)
                        If Not Delete_Gruppen_Zuordnung(StammNr, GruppenNr, False) Then
                            Rollback()
                            GoTo machsofort_raus 'V0647
                        End If
                    End If
                Next X
            End With

            ' Every item in _lvGroup_1 is checked, not only moved ones. Names whose check does not
            ' set find are collected for the message after saving.
            With _lvGroup_1 'V0656
                For X = 1 To .Count
                    itmGr = .ListItems(X - 1)
                    GruppenNr = valI(itmGr.SubItems(1).Text) 'V065p
                    If Not Check_Gruppen_Rechte(stamm.TransponderTyp.Value, StammNr, GruppenNr, find, False) Then
                        Rollback()
                        GoTo machsofort_raus
                    End If
                    If Not find Then
                        gruppenname0 = Get_GruppenName20(GruppenNr, grnr, no_error)
                        If no_error Then
                            Rollback()
                            GoTo machsofort_raus
                        End If
                        If gruppenname = "" Then
                            gruppenname = AddHk(gruppenname0)
                        Else
                            gruppenname = gruppenname & ", " & AddHk(gruppenname0)
                        End If

                    End If

                    ' A newly added item (Tag "0") is inserted only when the check succeeds. An
                    ' item that was already assigned loses its assignment when it fails the check.
                    If CStr(itmGr.Tag) = "0" Then
                        If find Then 'V37l vv
                            If Not Insert_Gruppen_Zuordnung(StammNr, GruppenNr, ELS_4.Bediener, False) Then
                                Rollback()
                                GoTo machsofort_raus 'V0647
                            End If
                        End If

                    ElseIf Not find Then 'V37k vv
                        If Not Delete_Gruppen_Zuordnung(StammNr, GruppenNr, False) Then
                            Rollback()
                            GoTo machsofort_raus 'V0647
                        End If
                    End If
                Next X
            End With
        End If
        'vvvvv Bei der Zeitzonen-Gruppe = Null Recht löschen 'V037l
        If mandant.MandantSel Then
            If WithChangedRechte Then
                For X = 1 To lvRechte.ListItems.Count
                    itmDx = lvRechte.ListItems(X - 1)
                    If CStr(itmDx.Tag) <> itmDx.SubItems(3).Text Then
                        TransponderNr = valI(itmDx.SubItems(1).Text) 'V0513
                        Recht_Neu = valI(itmDx.SubItems(3).Text) 'V0513

                        If Recht_Neu = 0 Then
                            ' Each pass deletes one assignment, so the next call returns another
                            ' group or 0. A result of 0 leaves through next_GruppenNr; a failure
                            ' rolls back.
                            Do
                                GruppenNr = Check_Zeitzone0_GruppenNr(TransponderNr, StammNr, no_error)
                                If no_error Then
                                    Rollback()
                                    GoTo machsofort_raus
                                End If
                                If GruppenNr = 0 Then
                                    'keine Gruppennr. mit Zeitzone=0 gefunden
                                    GoTo next_GruppenNr
                                ElseIf Not Delete_Gruppen_Zuordnung(StammNr, GruppenNr, False) Then
                                    Rollback()
                                    GoTo machsofort_raus
                                End If
                            Loop
next_GruppenNr:
                        End If
                    End If
                Next X
            End If
        End If

        ' In the dealer version a changed client either inserts a client link (new client 0) or
        ' deletes the link, both keyed by the previous StammMandant.
        If StammMandantChanged And HAENDLER_VERSION Then 'V0651
            If mandant_nr = 0 Then 'V065n
                If Not MANDANT1.Insert_MandantenStamm(StammNr, StammMandant, False, has_mandantenstamm, False) Then
                    Rollback()
                    GoTo machsofort_raus 'V0647
                End If
            Else
                If Not MANDANT1.Delete_MandantenStamm(StammNr, StammMandant, False) Then
                    Rollback()
                    GoTo machsofort_raus 'V0647
                End If
            End If
        End If

        ' The picture is stored only when one is pending, under the record's client.
        If StammParTrue Then
            test1 = CStr(picUser.Tag)
            If Not Insert_PicUser(StammNr, test1, mandant_nr, False) Then
                Rollback()
                GoTo machsofort_raus 'V0647
            End If
        End If 'V0691

        ' With external come/go, a changed flag or card number writes an entry with the current
        ' date and time, card and quoted name, but only while the flag is ticked.
        If EXTERN_KOMGEH AndAlso (ChangedKomgeh Or KartenChanged) Then
            If chkZEBuc.CheckState = System.Windows.Forms.CheckState.Checked Then
                Write_KomGeh(DateToDB() & " " & TimeString, txtEdit(6).Text, "'" & NameVorname(txtEdit.Item(1).Text, txtEdit.Item(2).Text) & "'", "0", -1, True) 'V0689
                AppendLogZutritt() '2014.11.11
            End If
        End If

        ' A failed Commit rolls back and falls through to machsofort_raus with no message, leaving
        ' the form open.
        If Not Commit() Then
            Rollback()
        Else  'gespeichert
            If CStr(Me.Tag) = "update" Then
                ' The main list is refreshed only when lv2 shows one of these two keys. The saved
                ' row is located by StammNr in column 1, first as the selected row and otherwise
                ' by scanning and selecting it.
                Select Case CStr(els4F.lv2.Tag)
                    Case "Key_Stamms", "Key_SelStamms"
                        With els4F.lv2
                            If .SelectedItem IsNot Nothing Then
                                If valI(.SelectedItem.SubItems(1).Text) = StammNr Then
                                    cx = .SelectedItem
                                    LvSelStammKey = .SelectedItem.Name
                                Else
                                    els4F.lv2.UnSelectAll() 'V20131113
                                    For X = 1 To .ListItems.Count
                                        If valI(.ListItems(X - 1).SubItems(1).Text) = StammNr Then 'V20131128
                                            .ListItems(X - 1).EnsureVisible()
                                            .ListItems(X - 1).Selected = True
                                            cx = .ListItems(X - 1)
                                            LvSelStammKey = .ListItems(X - 1).Name 'V080aa
                                            Exit For
                                        End If
                                    Next X
                                End If
                            End If
                        End With
                        ' When the row is not listed, the key is built as "S-<type>-<StammNr>";
                        ' for example type "0C" and StammNr 42 give "S-0C-42".
                        If LvSelStammKey = "" Then
                            StammTypNrTransp = Get_TransponderTyp(StammNr, no_error)
                            ' These exits occur after Commit: the data is saved, but the form
                            ' stays open because Tag is not set to "ok".
                            If no_error Then
                                MousePointer = 0
                                Exit Sub
                            End If
                            LvSelStammKey = using2S("S-#-#", StammTypNrTransp, CStr(StammNr))
                        End If
                        lKey = tvlvStammKey(LvSelStammKey, no_error)
                        If no_error Then
                            MousePointer = 0
                            Exit Sub
                        End If

                        ' cb stays Nothing when lv1 has no matching item, and Refresh_Stamm_lv12
                        ' receives it that way.
                        If els4F.lv1.ItemExists(lKey) Then 'V20131011
                            cb = els4F.lv1.ListItems(lKey) 'V30b
                        End If
                        Refresh_Stamm_lv12(cb, cx, StammNr, True)
                        cb = Nothing
                        cx = Nothing
                End Select

            Else
                ' A new record is added to both lists.
                Insert_Stamm_lv12(els4F.lv1, els4F.lv2, StammNr)
            End If

            ' History is skipped for records whose stored type was already FF. An FF reset records
            ' the old type and serial with a fixed text, the name cut to 38 characters, and
            ' StammNr 0.
            If ar(4) <> "FF" Then 'ST.TrTyp
                'V058c vv
                If WithChangeLogFile Or KartenChanged Or ChangedKomgeh Then
                    If Changes(16) Then
                        Kart2 = ar(4) & "." & ar(5) & " " & AddHdLR(DATABASE.CheckSql(LG(1422), True))
                        test1 = "(" & StringMaxChars(NameVorname(txtEdit.Item(1).Text, txtEdit.Item(2).Text), 38) & ")"
                        Write_StammHistory(einschraenk, "", Kart2, test1, 0, stamm.StammTyp.Value, 0, ELS_4.Bediener, StammMandant, True) '2019.05.29
                    Else
                        Write_StammHistory(einschraenk, txtEdit(6).Text, txtEdit(1).Text, txtEdit(2).Text, StammNr, stamm.StammTyp.Value, chkZEBuc.CheckState, ELS_4.Bediener, StammMandant, True) '2019.05.29
                    End If
                End If
                ' A client change adds a second history entry under the new client number.
                If StammMandantChanged Then
                    Write_StammHistory(einschraenk, txtEdit(6).Text, txtEdit(1).Text, txtEdit(2).Text, StammNr, stamm.StammTyp.Value, chkZEBuc.CheckState, ELS_4.Bediener, mandant_nr, True) 'V081j mandant_nr
                End If
                'V058c ^

            End If

            ' Reports groups that failed Check_Gruppen_Rechte. Those were left unassigned, yet the
            ' save itself succeeded.
            If gruppenname <> "" Then
                test0 = LG(1360) & ": " & using1S(LG(1524), gruppenname)
                MsgBox1(test0, MsgBoxStyle.Information, "")
            End If
            MousePointer = 0
            ' Tag "ok", UnloadMode and DialogResult mark a successful save and close the modal
            ' dialog; Exit Sub skips machsofort_raus.
            Me.Tag = "ok"

            UnloadMode = CONSTS.UnloadModeEnum.ulOk
            DialogResult = System.Windows.Forms.DialogResult.OK '2013.08.07
            Exit Sub
        End If

' Every abort lands here. Only the cursor is reset, and the form stays open with the user's
' entries intact.
machsofort_raus:
        MousePointer = 0

    End Sub


End Class
