' Prepares the record dialog each time it is shown. In "update" mode (the form's Tag) it reads one
' row for StammNr into ar(1..39); in "insert" mode it fills ar with defaults taken from stamm and
' STAMM1. The rest of the handler reads ar together with global switches and the rights entry
' ZUGRIFFSRECHT(10 + SelStammTypNr) to fill controls, remove tab pages, and enable or disable
' buttons. Each tab page is removed at most once, because every removal is guarded and then clears
' its TabStammTabVisible flag. Activating stays True while the handler runs and is cleared at
' every exit.
Option Strict Off
Option Explicit On

Imports System.Drawing.Color
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel

Partial Friend Class stammF
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' The order of steps matters: ar must be filled before any control reads it, and the list
	''' colors must be set before BackColorDefault records them.
	''' </summary>
	Private Sub stammF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
		els4F.MousePointer = 0
		Activating = True

		Me.MousePointer = 11

		' If page 2 is already the selected tab, its SelectedIndexChanged handler is called
		' directly, because no selection change takes place. DoEvents then lets pending messages
		' run before the fields are filled.
		If TabStamm.SelectedTab.Equals((_TabStamm_TabPage2)) Then
			TabStamm_SelectedIndexChanged(Me, New System.EventArgs())
			Application.DoEvents()
		End If

        ' The caption and the three labels are rebuilt only when the type differs from
        ' LastStammTyp. Reopening the dialog for the same type keeps the existing texts.
        If stamm.StammTyp.Value <> LastStammTyp Then
            SelStammTypNr = valI(stamm.StammTyp.Value)

            ' xFeld column 4 supplies the caption text, and columns 1 to 3 supply lblEdit(2) to
            ' lblEdit(4).
            Dim stammtyptx As String = "<<< " & xFeld(SelStammTypNr, 4) & " >>>"
            Me.Text = ELS4_INFO & LG(517) & " - " & stammtyptx

            lblEdit(2).Text = xFeld(SelStammTypNr, 1) & " :" 'set Label values
            lblEdit(3).Text = xFeld(SelStammTypNr, 2) & " :" 'set Label values
            lblEdit(4).Text = xFeld(SelStammTypNr, 3) & " :" 'set Label values

            LastStammTyp = stamm.StammTyp.Value
        End If

        ' History starts as the DBA flag. The type "FF" branch below clears it again.
        StammHistoryOk = UserIsDBA

        Dim i, nF, nR As Integer
        Dim n As Short
		Dim flg1, flg2 As Boolean
		Dim xs1, xs2, xs4 As String
		Dim luptmp As String
		Dim nRead As Integer
		Dim valid_flg As Boolean

		If (CStr(Me.Tag) = "update") Then
			StammNr = stamm.StammNr
			txtEdit(0).Text = CStr(StammNr)

			' Select rights depend on bit value 4 of the rights entry. Example: an entry of 5
			' gives 5 And 4 = 4, so the result is True; an entry of 3 gives 0, so the result is
			' False.
			SelectRightOk = (ZUGRIFFSRECHT(10 + SelStammTypNr) And 4) > 0

			' in der V10 gibt es nur noch den Mandanten 1
			If V10_VERSION Then
				If TabStammTabVisible(3) Then
					TabStamm.TabPages.Remove(_TabStamm_TabPage3)
					TabStammTabVisible(3) = False
				End If
			End If

			' A is dimensioned (1, 39) so that row 1 holds fields 1 to 39. ReadXRowsXFields fills
			' it and reports the number of rows it found in nRead.
			nR = 1
			nF = 39

			Dim A(nR, nF) As String
			Dim LeseSpalten As String = "*"
			Dim HaeFelder As String = STAMM1.WhereStammNr(StammNr)
			Dim HaeSortierung As String = ""

			flg1 = ReadXRowsXFields(xview, LeseSpalten, HaeFelder, HaeSortierung, nF, nR, A, 100, nRead, flg2, 0, 0)
			' Both failure paths, a failed read or zero rows, release A, reset the cursor, and set
			' ulCancel with DialogResult.Abort. They also clear Activating before leaving.
			If Not flg1 Then
				A = Nothing
				Me.MousePointer = 0
				UnloadMode = UnloadModeEnum.ulCancel : Me.DialogResult = DialogResult.Abort
				Activating = False
				Exit Sub
			End If

			If nRead = 0 Then
				MsgBoxDbg(xview & "." & using1I(LG(518), StammNr), MsgBoxStyle.Exclamation, "")
				A = Nothing
				Me.MousePointer = 0
				UnloadMode = UnloadModeEnum.ulCancel : Me.DialogResult = DialogResult.Abort
				Activating = False
				Exit Sub
			End If

			' Copies row 1 into ar. Indices used later include 4 and 5 (type and serial), 6 (type
			' description), 7 (card number), 21 (locked), 25, 26 (mode), 27, 28, 32/33 (dates), 36
			' (remark), 37/38 (last change) and 39 (mandant).
			ReDim ar(39)
			For i = 1 To 39
				ar(i) = A(1, i)
			Next
			A = Nothing
			xs2 = NameVorname(ar(8), ar(9))
			' A rights entry of 0 or 1 selects the LG(519) text, and any higher entry selects
			' LG(520).
			If (ZUGRIFFSRECHT(10 + SelStammTypNr) <= 1) Then
				lblAction.Text = using1S(LG(519), xs2)
			Else
				lblAction.Text = using1S(LG(520), xs2)
			End If
			lblLastChanged.Text = DateTimeDbToGr(ar(37)) & vbNewLine & ar(38)
			StammMandant = valI(ar(39))
			stamm.TransponderTyp.Value = ar(4)
		Else
			StammNr = stamm.StammNr
			StammMandant = mandant.MandantNr
			SelectRightOk = True

			' Insert mode always opens on page 0 and drops page 3.
			TabStamm.SelectedTab = _TabStamm_TabPage0
			If TabStammTabVisible(3) Then
				TabStamm.TabPages.Remove(_TabStamm_TabPage3)
				TabStammTabVisible(3) = False
			End If

            ' The insert defaults copy type and transponder data from stamm, validity from STAMM1,
            ' and the mandant from the current mandant. All other fields are empty except ar(26)
            ' "255" and ar(28) "0".
            ReDim ar(39)
			ar(1) = ""
            ar(2) = stamm.StammTyp.Value
            ar(3) = stamm.StammTypDesc
            ar(4) = stamm.TransponderTyp.Value
            ar(5) = stamm.TransponderSNr.Value
            ar(6) = stamm.TransponderTypDesc
            ar(7) = stamm.KartenNr
			ar(8) = ""
			ar(9) = ""
			ar(10) = ""
			ar(11) = ""
			ar(12) = ""
			ar(13) = ""
			ar(14) = ""
			ar(15) = ""
			ar(16) = ""
			ar(17) = ""
			ar(18) = ""
			ar(19) = ""
			ar(20) = ""
			ar(21) = ""
			ar(22) = STAMM1.GU_VON()
			ar(23) = STAMM1.GU_BIS()
			ar(24) = ""
			ar(25) = ""
			ar(26) = "255" ' 255 as dummy for GUEnabled after setting TrsTyp="FF"
			ar(27) = ""
			ar(28) = "0"
			ar(29) = ""
			ar(30) = ""
			ar(31) = ""
			ar(32) = ""
			ar(33) = ""
			ar(34) = ""
			ar(35) = ""
			ar(36) = ""
			ar(37) = ""
			ar(38) = ""
			ar(39) = CStr(StammMandant)

			lblAction.Text = LG(521)
			' Placeholder of two lines of 25 dots, because a new record has no change history.
			lblLastChanged.Text = _
					StringS(".", 25) & vbNewLine & _
					StringS(".", 25)

            txtEdit(0).Text = ar(1)

        End If

		' cmdGUX needs any of the low four rights bits and update mode. Unless FENVOLIO_VERSION is
		' set, it also needs a transponder type other than "FF". Its Tag keeps the resulting mode.
		cmdGUX.Enabled = ((ZUGRIFFSRECHT(10 + SelStammTypNr) And 15) > 0)
		If cmdGUX.Enabled Then
			cmdGUX.Enabled = (CStr(Me.Tag) = "update")
		End If
        If (cmdGUX.Enabled) AndAlso (Not FENVOLIO_VERSION) Then 'check TrsTyp="FF" first
            cmdGUX.Enabled = Not (ar(4) = "FF")
        End If

        If cmdGUX.Enabled Then
            cmdGUX.Tag = "1" 'Mode=Enable
        Else
            cmdGUX.Tag = "0" 'Mode=Disable
        End If

        ' Selects the cbMandant entry whose ItemData equals StammMandant. If no entry matches,
        ' ListIndex is left unchanged.
        If ShowMandant Then
            With cbMandant
                For i = 0 To .ListCount - 1
                    If .ItemData(i) = StammMandant Then .ListIndex = i : Exit For
                Next
            End With
            If CStr(Me.Tag) = "insert" Then
                TabStamm.SelectedTab = _TabStamm_TabPage4
            End If
        End If

        txtEdit(1).Text = ar(8)
        txtEdit(2).Text = ar(9)
        txtEdit(3).Text = ar(10)
        txtEdit(4).Text = ar(11)
        txtEdit(5).Text = ar(12)

        ' With EXTERN_KOMGEH, field 6 accepts at most 6 digits and a non-numeric ar(7) is shown as
        ' blank. Otherwise it accepts up to 20 characters of any kind.
        If EXTERN_KOMGEH Then 'enable input only when ExtKomgeh exists
            txtEdit(6).MaxLength = 6
            CType(txtEdit(6), skctrl4.ctrl_txt).KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KC_Digit
            If IsNumeric(ar(7)) Then txtEdit(6).Text = ar(7) Else txtEdit(6).Text = "" ' Convert Missing-Field to "", otherwise VB generates IntFormatError
        Else 'disable all KeyChecks
            txtEdit(6).MaxLength = 20
            CType(txtEdit(6), skctrl4.ctrl_txt).KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KC_None
            txtEdit(6).Text = ar(7)
        End If

        'Only disabled on existing Ptg16-transponder, which comply with TrsSerNr
		IsPtgTrsp = XXX_PTG_DEVICES And (stamm.TransponderTyp.Value = "02" Or stamm.TransponderTyp.Value = "03")

        ' flg1 is True when the card number text equals the value valHexStrI gives for ar(5) from
        ' its fifth character onward.
        flg1 = txtEdit(6).Text = CStr(valHexStrI(Mid$(ar(5), 5)))

		'New field on the fly, should be editable in any case
        If ar(7) = "" OrElse Not (IsPtgTrsp And flg1) Then

            txtEdit(6).ReadOnly = False
            txtEdit(6).BackColor = ColorTranslator.FromOle(&HF0FFFF)
        Else

            txtEdit(6).ReadOnly = True
            txtEdit(6).BackColor = ColorTranslator.FromOle(&HC0FFFF)
        End If

        lblEdit(18).Visible = False 'only used for ProDevices
		lblEdit(18).Text = ""

        lblTrsProgGU.Visible = False
        picBlacklist0.Visible = False
        picBlacklist1.Visible = False
        lblBLDatum.Visible = False

        ' The programming-state label is shown only in update mode, with one of the two PRO modes,
        ' and for transponder type "0C".
        If (CStr(Me.Tag) = "update") AndAlso (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT) Then ' in InsertMode not allowed
            If stamm.TransponderTyp.Value = "0C" Then
                lblEdit(18).Visible = True
                If ar(27) = "" Then
                    lblEdit(18).Text = ".........."
                ElseIf PRO_TRSMODE_INDIZIERT Then
                    ' In indexed mode, "-2" shows "[@]". Any other value is shown plus one, so "3"
                    ' appears as 4, together with the validity date from ar(33).
                    If ar(27) = CStr(-2) Then 'SGU-Download OK
                        lblEdit(18).Text = "[@]"
                    Else
                        lblEdit(18).Text = "(" & using1I(LG(1374), valI(ar(27)) + 1) & ")"

                        lblTrsProgGU.Visible = True
                        lblTrsProgGU.Text = Format2(LG(1170), LG(1372)) & " : " & DateTimeDbToGr(ar(33))
                    End If
                Else 'PrgMode=Intell; Query on blacklist
                    ' Reads two columns from Stamm_Blacklist for the key type plus serial. The
                    ' code treats the first character of the result as a flag "0" or "1" and the
                    ' rest as a database date. Any other flag shows nothing.
                    xs1 = "DeInitialisiert" & vbTab & "LetzteAenderung_am"
                    xs2 = "where TransponderTypSNr=" & AddHk(ar(4) & ar(5))
                    xs4 = Get_Field("quadalin.Stamm_Blacklist", xs1, xs2, valid_flg, False)

                    If xs4 <> "" Then
                        Dim blcklst_typ As String = Mid$(xs4, 1, 1)
                        If blcklst_typ = "0" OrElse blcklst_typ = "1" Then
                            lblBLDatum.Visible = True
                            lblBLDatum.Text = DateTimeDbToGr(Mid$(xs4, 2))
                            If Mid$(xs4, 1, 1) = "0" Then
                                picBlacklist0.Visible = True
                                ToolTip1.SetToolTip(picBlacklist0, TTText(LG(1418) & ": " & lblBLDatum.Text))
                            ElseIf Mid$(xs4, 1, 1) = "1" Then
                                picBlacklist1.Top = picBlacklist0.Top
                                picBlacklist1.Visible = True
                                ToolTip1.SetToolTip(picBlacklist1, TTText(Format2(LG(1418), LG(1377)) & ": " & lblBLDatum.Text))
                            End If

                            'Determine GU-Update-Field
                            If ar(32) = "" Then
                                xs1 = "Programmiert_am"
                                ar(32) = Get_Field("quadalin.Stamm_Blacklist", xs1, xs2, valid_flg, False)
                                xs1 = "Prog_Gueltig_bis"
                                ar(33) = Get_Field("quadalin.Stamm_Blacklist", xs1, xs2, valid_flg, False)

                                If ar(32) <> "" Then
                                    STAMM1.Update_Stamm_T1T2(StammNr, ar(32), ar(33), True) 'commit in any case
                                End If
                            End If
                        End If
                    End If

                    ' An empty ar(32) shows a bare "[@]". Otherwise the label shows the
                    ' programming date and the validity date.
                    If ar(32) = "" Then
                        lblEdit(18).Text = "[@]"
                    Else
                        lblEdit(18).Text = "[@] : " & DateTimeDbToGr(ar(32))

                        lblTrsProgGU.Visible = True
                        lblTrsProgGU.Text = Format2(LG(1170), LG(1373)) & " : " & DateTimeDbToGr(ar(33))
                    End If
                End If
            End If
        End If

        ' cbDADZ is shown for these device switches but is always disabled and left out of the tab
        ' order, so it only displays ar(28).
        flg2 = XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES
		lblEdit(17).Visible = flg2
		cbDADZ.Visible = flg2
		cbDADZ.Enabled = False
        cbDADZ.TabStop = False

        ' Only the first hex digit counts. "8", "4", "2" and "1" map to indices 1 to 4, and
        ' anything else, for example "C", maps to 0.
        luptmp = IntStringToHex8(ar(28))
		Select Case Microsoft.VisualBasic.Left(luptmp, 1)
			Case "8"
				cbDADZ.ListIndex = 1
            Case "4"
                cbDADZ.ListIndex = 2
            Case "2"
                cbDADZ.ListIndex = 3
            Case "1"
                cbDADZ.ListIndex = 4
            Case Else
                cbDADZ.ListIndex = 0
        End Select


        ' Checked only when KOMGEH is set and ar(25) is "1".
        If (KOMGEH And (ar(25) = "1")) Then
            chkZEBuc.CheckState = CheckState.Checked
        Else
            chkZEBuc.CheckState = CheckState.Unchecked
        End If

        ' Type "FF" removes pages 3, 2 and 1, turns history off, and forces the locked box to
        ' checked and disabled.
        If ar(4) = "FF" Then '--------- Trs=FF ----------------------------------------------
            txtEdit(7).Text = ar(6)
            If TabStammTabVisible(3) Then
                TabStamm.TabPages.Remove(_TabStamm_TabPage3)
                TabStammTabVisible(3) = False
            End If
            If TabStammTabVisible(2) Then
                TabStamm.TabPages.Remove(_TabStamm_TabPage2)
                TabStammTabVisible(2) = False
            End If
            If TabStammTabVisible(1) Then
                TabStamm.TabPages.Remove(_TabStamm_TabPage1)
                TabStammTabVisible(1) = False
            End If
            StammHistoryOk = False
            chkGesperrt.CheckState = CheckState.Checked
            chkGesperrt.Enabled = False
        Else '--------- Trs<>FF ----------------------------------------------

            ' A DBA sees the type and serial appended by using2S. For types "00", "01" and "0C" a
            ' mode name chosen by ar(26) is added, and an unknown ar(26) passes an empty string to
            ' Format2.
            If UserIsDBA Then '--------- User=Admin => Art.Nr. ----------------------------------------------
                txtEdit(7).Text = ar(6) & using2S(" (#.#)", ar(4), ar(5))

                Select Case ar(4)
                    Case "00"
                        If (ar(26) = "0") Then
                            xs1 = "Passw.-Mode"
                        ElseIf (ar(26) = "1") Then
                            xs1 = "Crypt.-Mode"
                        Else
                            xs1 = ""
                        End If
                        txtEdit(7).Text = Format2(txtEdit(7).Text, xs1)
                    Case "01"
                        If (ar(26) = "0") Then
                            xs1 = "Auth.-Mode"
                        Else
                            xs1 = ""
                        End If
                        txtEdit(7).Text = Format2(txtEdit(7).Text, xs1)
                    Case "0C"
                        If (ar(26) = "0") Then
                            xs1 = "Public-Mode"
                        ElseIf (ar(26) = "1") Then
                            xs1 = "Auth.-Mode"
                        Else
                            xs1 = ""
                        End If
                        txtEdit(7).Text = Format2(txtEdit(7).Text, xs1)
                End Select
            Else '--------- User<>Admin ----------------------------------------------
                txtEdit(7).Text = ar(6)
            End If

            If ar(21) = "1" Then
                chkGesperrt.CheckState = CheckState.Checked
            Else
                chkGesperrt.CheckState = CheckState.Unchecked
            End If

            ' An active directconnectF also removes pages 1 to 3, exactly as type "FF" does.
            If directconnectF_active Then
                If TabStammTabVisible(3) Then
                    TabStamm.TabPages.Remove(_TabStamm_TabPage3)
                    TabStammTabVisible(3) = False
                End If
                If TabStammTabVisible(2) Then
                    TabStamm.TabPages.Remove(_TabStamm_TabPage2)
                    TabStammTabVisible(2) = False
                End If
                If TabStammTabVisible(1) Then
                    TabStamm.TabPages.Remove(_TabStamm_TabPage1)
                    TabStammTabVisible(1) = False
                End If
            End If
        End If

        Call SetGueltigFields() 'SetUp FromDatum textboxes
		txtBemerk.Text = ar(36)

        ' Without select rights, the lists and the mandant combo use the other background color,
        ' their edit color equals their background, and the mandant combo is disabled.
        If (Not SelectRightOk) Then
            lvGroup(0).BackColor = ColorTranslator.FromOle(&HC0FFFF)
            lvGroup(1).BackColor = ColorTranslator.FromOle(&HC0FFFF)

            lvRechte.BackColor = ColorTranslator.FromOle(&HC0FFFF)
            lvZzone.BackColor = ColorTranslator.FromOle(&HC0FFFF)
            _lvGroup_0.EditBackColor = _lvGroup_0.BackColor
            _lvGroup_1.EditBackColor = _lvGroup_1.BackColor
            lvRechte.EditBackColor = lvRechte.BackColor
            lvZzone.EditBackColor = lvZzone.BackColor

            cbMandant.BackColor = ColorTranslator.FromOle(&HC0FFFF)
            cbMandant.Enabled = False
        Else
            lvGroup(0).BackColor = ColorTranslator.FromOle(&HF0FFFF)
            lvGroup(1).BackColor = ColorTranslator.FromOle(&HF0FFFF)
            lvRechte.BackColor = ColorTranslator.FromOle(&HF0FFFF)
            lvZzone.BackColor = ColorTranslator.FromOle(&HF0FFFF)
            _lvGroup_0.EditBackColor = System.Drawing.SystemColors.Window
            _lvGroup_1.EditBackColor = System.Drawing.SystemColors.Window
            lvRechte.EditBackColor = System.Drawing.SystemColors.Window
            lvZzone.EditBackColor = System.Drawing.SystemColors.Window
            cbMandant.BackColor = ColorTranslator.FromOle(&HF0FFFF)
            cbMandant.Enabled = True
        End If

        ' BackColorDefault stores whichever color the branch above chose, so these lines must come
        ' after it.
        _lvGroup_0.BackColorDefault = _lvGroup_0.BackColor '  memory defaultColor
        _lvGroup_1.BackColorDefault = _lvGroup_1.BackColor '  memory defaultColor
        lvZzone.BackColorDefault = lvZzone.BackColor
        lvRechte.BackColorDefault = lvRechte.BackColor

        cmdGrpZuo(0).Enabled = SelectRightOk
		cmdGrpZuo(1).Enabled = SelectRightOk
		cmdZzoneZuo.Enabled = SelectRightOk
		cmdSBitsZuo.Enabled = SelectRightOk
		cmdABZuo.Enabled = SelectRightOk

        ' The groups page is kept only when XXX_GRUPPEN is set.
        If TabStammTabVisible(1) AndAlso Not XXX_GRUPPEN Then
            TabStamm.TabPages.Remove(_TabStamm_TabPage1)
            TabStammTabVisible(1) = False
        End If

        ' When a device is assigned, the rights page opens if it is still attached. Otherwise
        ' update mode restores the saved tab position.
        If stamm.ZuoDeviceNr > 0 Then
            If TabStammTabVisible(2) Then
                TabStamm.SelectedTab = _TabStamm_TabPage2
            End If
        ElseIf (CStr(Me.Tag) = "update") Then
            If TabStamm.SelectedIndex <> LastTabIndex Then
                ' LastTabIndex is the tab position saved at closing, so it is checked against the
                ' attached pages, not against the page numbers of TabStammTabVisible.
                If LastTabIndex < TabStamm.TabPages.Count Then
                    TabStamm.SelectedIndex = LastTabIndex
                End If
            End If

        End If

        ' Repaints the form before the three list loads below.
        Me.Refresh()

        ' The mandant check below runs after these loads and reads _lvGroup_1.Count and
        ' ZutrittsRechteCount.
        Get_Gruppen_Rechte_All(StammNr)
        Get_Device_Rechte_All(StammNr)
        STAMM1.Get_Aufenthalt_lv1(StammNr, lvAufenthalt)

        If MANDANTEN_VERSION Then
            If cbMandant.Enabled Then
                ' The mandant can change only while both counts are zero.
                cbMandant.Enabled = ((_lvGroup_1.Count = 0) And (ZutrittsRechteCount = 0)) 'prevent access to cbMandant
            End If
        End If

        ' Update mode applies the same bit-4 test as SelectRightOk, and insert mode is always
        ' allowed. Without the right, fields 1 to 11 and the edit buttons are disabled.
        If (CStr(Me.Tag) = "update") Then
            flg2 = (ZUGRIFFSRECHT(10 + SelStammTypNr) And 4) > 0
        Else
            flg2 = True
        End If

        If flg2 Then
            cmdCopy.Enabled = (CStr(Me.Tag) = "update")
            ' Paste is offered only when UBoundS(STAMM1.arX) returns 16.
            cmdPaste.Enabled = UBoundS(STAMM1.arX) = 16
        Else
            For n = 1 To 11
                txtEdit(n).Enabled = False
                txtEdit(n).BackColor = ColorTranslator.FromOle(&HC0FFFF)
            Next
            txtBemerk.Enabled = False
            cmdOk.Enabled = False
            cmdCopy.Enabled = False
            cmdPaste.Enabled = False
            cmdFkt.Enabled = False
            cmdAbt.Enabled = False
            chkZEBuc.Enabled = False
            chkGesperrt.Enabled = False

        End If

        ' Set-to-FF is never offered for type "FF". Otherwise it needs no groups, no rights, a DBA
        ' user, and neither demo nor insert mode. The checkbox is shown only when neither PRO mode
        ' is active.
        If ar(4) = "FF" Then 'ActivationThrough StammdatenUpdate
            SetToFFEnabled = False
        Else
            SetToFFEnabled = True
            If SetToFFEnabled Then
                SetToFFEnabled = (_lvGroup_1.Count = 0) And (ZutrittsRechteCount = 0)
            End If

            If SetToFFEnabled Then
                SetToFFEnabled = UserIsDBA And Not (DEMO_VERSION Or CStr(Me.Tag) = "insert")
                If SetToFFEnabled Then
                    chkSetToFF.Visible = Not (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT)
                End If
            End If
        End If

        ' The label color signals whether history is available.
        If StammHistoryOk Then
            lblEdit(5).ForeColor = ColorTranslator.FromOle(&H800000)
        Else
            lblEdit(5).ForeColor = ColorTranslator.FromOle(-2147483630)
        End If

        ' Focus goes to the rights list only when a device is assigned and that page and list are
        ' usable. Every other case focuses field 1.
        If stamm.ZuoDeviceNr > 0 Then
            If TabStammTabVisible(2) And lvRechte.Enabled Then
                xSetFocus(lvRechte, False)
            Else
                xSetFocus(txtEdit(1), False)
            End If
        Else
            xSetFocus(txtEdit(1), False)
        End If

        ' The badge button appears only for a programming-device caller in update mode.
        cmdBadge.Visible = stamm.CallerIsProgDevice AndAlso (CStr(Me.Tag) = "update")
        cmdBadge.Enabled = SelectRightOk

        cmdForm01.Enabled = (CStr(Me.Tag) = "update") AndAlso SelectRightOk
        ' Shown only in intelligent mode, for type "0C" with ar(26) "1". Its enabled state follows
        ' cmdForm01.
        cmdHTSPrgChk.Visible = PRO_TRSMODE_INTELLIGENT AndAlso stamm.TransponderTyp.Value = "0C" AndAlso ar(26) = "1"
        cmdHTSPrgChk.Enabled = cmdForm01.Enabled

        ' Tooltips name the column 2 and column 3 texts of xFeld for the current type.
        luptmp = TTText(using1S(LG(585), xFeld(SelStammTypNr, 2)))
        ToolTip1.SetToolTip(cmdFkt, luptmp)
        luptmp = TTText(using1S(LG(585), xFeld(SelStammTypNr, 3)))
        ToolTip1.SetToolTip(cmdAbt, luptmp)

        HelpContextID = 5110
        Me.MousePointer = 0
		picUser.Tag = ""
		' Activating is cleared before Timer1 starts with a 1 ms interval, and UnloadMode becomes
		' ulUser for a normal close.
		Activating = False

        Timer1.Interval = 1
		Timer1.Enabled = True
        UnloadMode = UnloadModeEnum.ulUser
    End Sub

    ''' <summary>
    ''' Runs the form's Load handler directly, so callers can prepare the form without showing it.
    ''' </summary>
    Public Sub LoadForm()
        stammF_Load(Me, New System.EventArgs())
    End Sub
End Class
