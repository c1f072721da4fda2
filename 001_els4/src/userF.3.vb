Imports VB = Microsoft.VisualBasic

Partial Friend Class userF
    Inherits System.Windows.Forms.Form

    'UPGRADE_NOTE: MousePointer wurde aktualisiert. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'

    Private Sub userF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The flag is set below and cleared only when the form is disposed. While it is set, Load
        ' does nothing.
        If userF_loaded Then Exit Sub
        Dim i As Short
        Dim xText As String

        With Me

            userF_loaded = True

            ' FormClosing starts the unload timer only for ulUser, so a close while this mode is
            ' still in effect does not start it.
            UnloadMode = CONSTS.UnloadModeEnum.ulLoading

            CenterToParent()

            CHECK_INPUT = LG(405) 'Angaben überprüfen

            .Text = ELS4_INFO & LG(406) 'Bestellung ändern

            Frame1.Text = Chr(0) 'muß sein, wegen START-Edit - Button
            Frame2.Text = Chr(0) 'muß sein, wegen sortieren

            lblAction.Text = ""

            ' The label has two lines, each ending in " :".
            lblChanged.Text = LG(117) & " :" & vbCrLf & LG(118) & " :"
            lblLastChanged.Text = ""


            lblEdit(0).Text = LG(407) & " :"
            lblEdit(1).Text = LG(408) & " :"
            lblEdit(2).Text = LG(409) & " :"
            lblEdit(3).Text = LG(4) & " :"
            lblEdit(4).Text = LG(410) & " :"
            lblEdit(5).Text = LG(411) & " :"

            For i = 0 To 4
                txtEdit(i).Text = ""
            Next i

            ' Field 1 also follows the character rules in txtEdit_KeyPress.
            txtEdit(1).MaxLength = 20

            'UPGRADE_WARNING: Die Eigenschaft V10_VERSION hat eine benutzerdefinierte Standardeinstellung und hat ein neues Verhalten. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
            If (V10_VERSION = True) And (XXX_TRANSPONDER = False) Then
                TabX.TabPages(0).Text = RemoveShortCut(LG(34)) 'ausw. Person
            Else
                TabX.TabPages(0).Text = RemoveShortCut(LG(412)) 'Person/Zugang
            End If
            TabX.TabPages(1).Text = RemoveShortCut(LG(43)) 'Dialog:	Pause
            TabX.TabPages(2).Text = RemoveShortCut(LG(49)) 'Dialog:	Spesen...
            TabX.TabPages(3).Text = RemoveShortCut(LG(51)) 'Spesen/Kommen/Gehen...
            TabX.TabPages(3).Visible = KOMGEH
            TabX.TabPages(4).Text = RemoveShortCut(LG(232)) 'Mandant
            'UPGRADE_WARNING: Die Eigenschaft ShowMandant hat eine benutzerdefinierte Standardeinstellung und hat ein neues Verhalten. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
            TabX.TabPages(4).Visible = ShowMandant

            ' The tenant combo and list are filled only when ShowMandant is set. Otherwise the
            ' tenant tab is removed below.
            If ShowMandant Then
                'UPGRADE_WARNING: Die Eigenschaft ShowMandant hat eine benutzerdefinierte Standardeinstellung und hat ein neues Verhalten. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                MANDANT1.Get_Mandanten_cb(-1, 0, cbMandant)
                Get_Mandanten_lv()
            End If

            ' Index 4 is removed before index 3 on purpose. Removing 3 first would shift the
            ' tenant tab down to index 3, and the second RemoveAt would then drop the wrong page
            ' or fail. Setting Visible on a TabPage does not take its tab out of the strip; only
            ' these removals do.
            If Not ShowMandant Then TabX.TabPages.RemoveAt(4)
            If Not KOMGEH Then TabX.TabPages.RemoveAt(3)

            With els4F
                ' These checkbox captions reuse the text of els4F menu items passed through
                ' RemoveShortCut, so they follow those menu texts.
                chkDevice(0).Text = RemoveShortCut(.mDalbeVio_WriteData.Text) 'Gerät lesen/schreiben
                chkDevice(1).Text = RemoveShortCut(.mDalbeVio_ReadEvents.Text) 'Gerät lesen/schreiben
                chkDevice(2).Text = RemoveShortCut(.mDalbeVio_History.Text) 'Historie
                chkDevice(3).Text = RemoveShortCut(.mDalbeVio_ReadCards.Text) 'PTG einlesen
                chkDevice(4).Text = RemoveShortCut(.mDalbeVio_ShowCards.Text) 'PTG vom Gerät
                chkDevice(5).Text = RemoveShortCut(.mDalbeVio_SetPort.Text) 'Port verändern

                chkDevice(6).Text = LG(234) 'Datum POOL

                chkOther(0).Text = RemoveShortCut(.mJournal_Anzeigen.Text) 'Journal anzeigen
                chkOther(1).Text = RemoveShortCut(.mZeitausw_Anzeigen.Text) 'Zeitauswertung
            End With

            xtable = "quadalin.Users"
            xview = "quadalin.VUsers"

            cmdSetAll.Text = LG(413) 'alles aufmachen/schließen

            cmdOk.Text = LG(97)
            cmdEsc.Text = LG(10)

            lb0.Text = LG(334) & " :"
            ' The same "# | #" pattern takes the two texts in swapped order depending on
            ' XXX_GRUPPEN.
            xText = "# | #"
            If XXX_GRUPPEN Then
                lb1.Text = Using2S(xText, LG(67), LG(901)) & " :" 'User Gruppe
            Else
                lb1.Text = Using2S(xText, LG(1042), LG(67)) & " :" 'Betriebs ~ User Gruppe
            End If
            lb2.Text = LG(425) & " :" 'PC User Name
            lb3.Text = LG(335) & " :" 'Feiertage
            lb4.Text = LG(460) & " :" 'ELS/PTG Product
            lb5.Text = xFeld(0, 4) & " :" 'xFeld1
            lb6.Text = xFeld(1, 4) & " :" 'xFeld2
            lb7.Text = xFeld(2, 4) & " :" 'xFeld3
            lb8.Text = xFeld(3, 4) & " :" 'xFeld4
            lb9.Text = xFeld(4, 4) & " :" 'xFeld5

            For i = 0 To 9
                ' Every i from 0 to 9 needs a Case that assigns tbX, because the lines after the
                ' Select use it. A missing case would leave tbX unset or still pointing at the
                ' previous toolbar.
                Dim tbX As ToolStrip
                Select Case i
                    Case 0
                        tbX = tb0
                        ' Toolbar tags 1 to 5 and 10 to 14 are stored as strings, and the click
                        ' handler compares tags as strings.
                        tbX.Tag = CStr(1) 'PROG_MODES.SetupCard
                    Case 1
                        tbX = tb1
                        tbX.Tag = CStr(2) 'PROG_MODES.SetupRoom
                    Case 2
                        tbX = tb2
                        tbX.Tag = CStr(3) 'PROG_MODES.SetupBk
                    Case 3
                        tbX = tb3
                        tbX.Tag = CStr(4) 'PROG_MODES.SetupHoliday
                        ' Without XXX_FEIERTAGE the holiday toolbar and its label are hidden, but
                        ' the toolbar still gets its tag, images and tooltips below.
                        If Not XXX_FEIERTAGE Then
                            lb3.Visible = False
                            tbX.Visible = False
                        End If
                    Case 4
                        tbX = tb4
                        tbX.Tag = CStr(5) 'PROG_MODES.SetupDevice
                        ' The device toolbar stays visible when either XXX_ELS_DEVICES or
                        ' XXX_PTG_DEVICES is set.
                        If Not (XXX_ELS_DEVICES Or XXX_PTG_DEVICES) Then
                            lb4.Visible = False
                            tbX.Visible = False
                        End If
                    Case 5
                        tbX = tb5
                        tbX.Tag = CStr(10) 'PROG_MODES.SetupExt_BK_1 'xFeld1
                        Dim xMain As els4F = els4F
                        Dim FOUND As Boolean = xMain(xMain.mStamm_Typen(0))
                        ' Toolbar and label share the FOUND result. The V10_VERSION check below
                        ' overrides it, so it must stay after these lines.
                        tbX.Visible = FOUND
                        lb5.Visible = FOUND
                        'UPGRADE_WARNING: Die Eigenschaft V10_VERSION hat eine benutzerdefinierte Standardeinstellung und hat ein neues Verhalten. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                        If (V10_VERSION = True) And (XXX_TRANSPONDER = False) Then
                            lb5.Visible = False
                            tbX.Visible = False
                        End If

                    Case 6
                        tbX = tb6
                        tbX.Tag = CStr(11) 'PROG_MODES.SetupExt_BK_2 'xFeld2
                        Dim xMain As els4F = els4F
                        ' Same pattern as case 5, using mStamm_Typen(1).
                        Dim FOUND As Boolean = xMain(xMain.mStamm_Typen(1))
                        tbX.Visible = FOUND
                        lb6.Visible = FOUND
                        'UPGRADE_WARNING: Die Eigenschaft V10_VERSION hat eine benutzerdefinierte Standardeinstellung und hat ein neues Verhalten. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                        If (V10_VERSION = True) And (XXX_TRANSPONDER = False) Then
                            lb6.Visible = False
                            tbX.Visible = False
                        End If
                    Case 7
                        tbX = tb7
                        tbX.Tag = CStr(12) 'PROG_MODES.SetupExt_BK_3 'xFeld3
                        Dim xMain As els4F = els4F
                        Dim FOUND As Boolean = xMain(xMain.mStamm_Typen(2))
                        tbX.Visible = FOUND
                        lb7.Visible = FOUND
                        'UPGRADE_WARNING: Die Eigenschaft V10_VERSION hat eine benutzerdefinierte Standardeinstellung und hat ein neues Verhalten. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                        If (V10_VERSION = True) And (XXX_TRANSPONDER = False) Then
                            lb7.Visible = False
                            tbX.Visible = False
                        End If
                    Case 8
                        tbX = tb8
                        tbX.Tag = CStr(13) 'PROG_MODES.SetupExt_BK_4 'xFeld4
                        Dim xMain As els4F = els4F
                        Dim FOUND As Boolean = xMain(xMain.mStamm_Typen(3))
                        tbX.Visible = FOUND
                        lb8.Visible = FOUND
                        'UPGRADE_WARNING: Die Eigenschaft V10_VERSION hat eine benutzerdefinierte Standardeinstellung und hat ein neues Verhalten. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                        If (V10_VERSION = True) And (XXX_TRANSPONDER = False) Then
                            lb8.Visible = False
                            tbX.Visible = False
                        End If
                    Case 9
                        tbX = tb9
                        tbX.Tag = CStr(14) 'PROG_MODES.SetupExt_BK_5 'xFeld5
                        Dim xMain As els4F = els4F
                        Dim FOUND As Boolean = xMain(xMain.mStamm_Typen(4))
                        tbX.Visible = FOUND
                        lb9.Visible = FOUND
                        'UPGRADE_WARNING: Die Eigenschaft V10_VERSION hat eine benutzerdefinierte Standardeinstellung und hat ein neues Verhalten. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                        If (V10_VERSION = True) And (XXX_TRANSPONDER = False) Then
                            lb9.Visible = False
                            tbX.Visible = False
                        End If
                End Select

                ' Items(1) is skipped here and in the tooltips, so each toolbar needs at least
                ' five items. Image 0 is the unchecked look that the click handler also uses.
                tbX.Items(0).ImageIndex = 0 '.ButtonMember(0).Image = 0
                tbX.Items(2).ImageIndex = 0 '.ButtonMember(2).Image = 0
                tbX.Items(3).ImageIndex = 0 '.ButtonMember(3).Image = 0
                tbX.Items(4).ImageIndex = 0 '.ButtonMember(4).Image = 0

                tbX.Items(0).ToolTipText = TTText(LG(414)) ''Toolbar
                tbX.Items(2).ToolTipText = TTText(LG(415)) ''Telefon
                tbX.Items(3).ToolTipText = TTText(Format2(LG(416), LG(679))) ''EMail senden ... - LG(679) = Text1
                tbX.Items(4).ToolTipText = TTText(LG(417)) ''Lupe

            Next

            ' Device checkbox tags run from 20 to 26 and the other checkboxes use 30 and 31, apart
            ' from the toolbar tags.
            chkDevice(0).Tag = CStr(20) 'PROG_MODES.DalbeVio_WriteData
            chkDevice(1).Tag = CStr(21) 'PROG_MODES.DalbeVio_ReadEvents
            chkDevice(2).Tag = CStr(22) 'PROG_MODES.DalbeVio_History
            chkDevice(3).Tag = CStr(23) 'PTG einlesen
            chkDevice(4).Tag = CStr(24) 'PTG vom Gerät
            chkDevice(5).Tag = CStr(25) 'Port verändern
            chkDevice(6).Tag = CStr(26) ' Datum Pool setzen

            'UPGRADE_WARNING: Die Eigenschaft V10_VERSION hat eine benutzerdefinierte Standardeinstellung und hat ein neues Verhalten. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
            If V10_VERSION Then chkDevice(3).Visible = False

            chkOther(0).Tag = CStr(30) 'PROG_MODES.Journal_Anzeigen
            chkOther(1).Tag = CStr(31) 'Zeitauswertung

        End With
    End Sub
    Private Sub userF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Any non-zero MousePointer cancels the close with a beep, so ReleaseForm is not reached.
        If MousePointer Then
            BeepZ()
            eventArgs.Cancel = True
            Exit Sub
        End If

        ' ReleaseForm runs on every close that is not cancelled. The timer is started afterwards
        ' only when the close came from the user.
        ReleaseForm()

        'UPGRADE_WARNING: Die Unload-Methode wurde auf die Disposed-Ereignisprozedur übertragen. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="E9B44B9D-ED40-476F-A864-752179462DF0"'
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then StartUnloadTimer()

    End Sub

    Private Sub userF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        ' Clearing the flag lets the next Load of userF run its setup again.
        userF_loaded = False
    End Sub


    Private Sub tbX_ButtonClick(ByVal xButton As System.Windows.Forms.ToolStripButton)
        ' While MousePointer is 11 the click is refused with a beep and no right changes.
        If (MousePointer = 11) Then
            BeepZ() 'in requester
            Exit Sub
        End If

        Dim iType As Integer
        Dim Stamm_Button As System.Windows.Forms.ToolStripButton

        ' Only button tags "1" to "4" are handled. Any other tag beeps and leaves the images and
        ' the other buttons of the strip unchanged.
        Select Case CStr(xButton.Tag)
            Case "1" 'PROG_MODES.SetupCard
                iType = 1
            Case "2" 'PROG_MODES.SetupRoom
                iType = 2
            Case "3" 'PROG_MODES.SetupBk 'Terminal
                iType = 3

            Case "4" 'PROG_MODES.SetupHoliday
                iType = 4
            Case Else
                BeepZ() : Exit Sub
        End Select
        ' Items(0) is always taken from the strip that currently holds the clicked button, so
        ' every toolbar must keep its base-right button first.
        Stamm_Button = xButton.GetCurrentParent.Items(0)
        Select Case iType
            Case 2, 3, 4

                If xButton.Checked Then
                    Stamm_Button = xButton.GetCurrentParent.Items(0)
                    Stamm_Button.Checked = True
                    Stamm_Button.ImageIndex = 1
                    xButton.ImageIndex = iType
                Else
                    xButton.ImageIndex = 0
                End If
        End Select

        ' Rule per toolbar: Items(0) is the base right. Checking a type 2 to 4 button also checks
        ' Items(0) in the block above. Unchecking a type 1 button clears Items(2) to Items(4). A
        ' checked button shows the image whose index equals its type, and an unchecked one shows
        ' image 0.
        If Not xButton.Checked Then
            xButton.ImageIndex = 0
            If iType = 1 Then
                Stamm_Button = xButton.GetCurrentParent.Items(2)
                Stamm_Button.Checked = False
                Stamm_Button.ImageIndex = 0
                Stamm_Button = xButton.GetCurrentParent.Items(3)
                Stamm_Button.Checked = False
                Stamm_Button.ImageIndex = 0
                Stamm_Button = xButton.GetCurrentParent.Items(4)
                Stamm_Button.Checked = False
                Stamm_Button.ImageIndex = 0
            End If
        Else
            xButton.ImageIndex = iType
        End If

    End Sub
    ''' <summary>
    ''' ToolStripButton1 shares this handler, so its Tag is judged by the same "1" to "4" rule as
    ''' the other buttons.
    ''' </summary>
    Private Sub tb0_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsb0_Button1.Click, tsb0_Button2.Click, tsb0_Button3.Click, tsb0_Button4.Click, ToolStripButton1.Click
        Dim button As Windows.Forms.ToolStripButton = sender
        tbX_ButtonClick(button)
    End Sub
    Private Sub tb1_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsb1_Button1.Click, tsb1_Button2.Click, tsb1_Button3.Click, tsb1_Button4.Click
        Dim button As Windows.Forms.ToolStripButton = sender
        tbX_ButtonClick(button)
    End Sub
    Private Sub tb2_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsb2_Button1.Click, tsb2_Button2.Click, tsb2_Button3.Click, tsb2_Button4.Click
        Dim button As Windows.Forms.ToolStripButton = sender
        tbX_ButtonClick(button)
    End Sub
    Private Sub tb3_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsb3_Button1.Click, tsb3_Button2.Click, tsb3_Button3.Click, tsb3_Button4.Click
        Dim button As Windows.Forms.ToolStripButton = sender
        tbX_ButtonClick(button)
    End Sub

    Private Sub tb4_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsb4_Button1.Click, tsb4_Button2.Click, tsb4_Button3.Click, tsb4_Button4.Click
        Dim button As Windows.Forms.ToolStripButton = sender
        tbX_ButtonClick(button)
    End Sub

    Private Sub tb5_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsb5_Button1.Click, tsb5_Button2.Click, tsb5_Button3.Click, tsb5_Button4.Click
        Dim button As Windows.Forms.ToolStripButton = sender
        tbX_ButtonClick(button)
    End Sub

    Private Sub tb6_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsb6_Button1.Click, tsb6_Button2.Click, tsb6_Button3.Click, tsb6_Button4.Click
        Dim button As Windows.Forms.ToolStripButton = sender
        tbX_ButtonClick(button)
    End Sub

    Private Sub tb7_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsb7_Button1.Click, tsb7_Button2.Click, tsb7_Button3.Click, tsb7_Button4.Click
        Dim button As Windows.Forms.ToolStripButton = sender
        tbX_ButtonClick(button)
    End Sub

    Private Sub tb8_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsb8_Button1.Click, tsb8_Button2.Click, tsb8_Button3.Click, tsb8_Button4.Click
        Dim button As Windows.Forms.ToolStripButton = sender
        tbX_ButtonClick(button)
    End Sub

    Private Sub tb9_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsb9_Button1.Click, tsb9_Button2.Click, tsb9_Button3.Click, tsb9_Button4.Click
        Dim button As Windows.Forms.ToolStripButton = sender
        tbX_ButtonClick(button)
    End Sub

    Private Sub txtEdit_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEdit.Enter
        Dim Index As Short = txtEdit.GetIndex(eventSender)

        Select Case Index

            Case 0

                ' Field 0 never keeps focus. Entering it passes focus to the first enabled of
                ' fields 1, 2 and 3, or to cmdEsc when none is enabled.
                If txtEdit(1).Enabled Then
                    xSetFocus(_txtEdit_1, False)
                ElseIf txtEdit(2).Enabled Then
                    xSetFocus(_txtEdit_2, False)
                ElseIf txtEdit(3).Enabled Then
                    xSetFocus(_txtEdit_3, False)
                Else
                    xSetFocus(cmdEsc, False)
                End If

                Exit Sub

        End Select

    End Sub
    Private Sub txtEdit_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtEdit.KeyPress
        Dim Index As Short = txtEdit.GetIndex(eventSender)

        Select Case Index
            ' Fields 0 and 2 are not filtered and take any character.
            Case 1, 3, 4
                ' UCase lets lower-case letters and ä, ö, ü pass the same checks as capitals, but
                ' the typed character itself is kept. Backspace passes. Every other control
                ' character is rejected with a beep.
                Select Case UCase(eventArgs.KeyChar)
                    Case Chr(8)
                    ' Space is accepted in fields 3 and 4, and in field 1 only when USE_MSSQL is
                    ' off.
                    Case Chr(32)
                        'UPGRADE_WARNING: Die Eigenschaft USE_MSSQL hat eine benutzerdefinierte Standardeinstellung und hat ein neues Verhalten. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                        If Index = 1 And USE_MSSQL Then BeepZ() : eventArgs.Handled = True

                    Case "0" To "9", "A" To "Z", "-", "Ä", "Ö", "Ü", "ß"
                    Case Else : BeepZ() : eventArgs.Handled = True

                End Select
        End Select
    End Sub
    Private Sub cbMandant_ClickX() Handles cbMandant.ClickX

        'UPGRADE_WARNING: With-Bereich wurde neu definiert. Weitere Informationen finden Sie unter 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AC18-4341-8937-8DC69FAD890A"'

        If Not cbMandantClickOk Then Exit Sub

        Dim i, xListIndex As Integer

        ' Nothing happens while the drop-down is open, so the list changes only once the choice is
        ' made.
        If cbMandant.DroppedDown() Then Exit Sub

        With lvMndtZuo
            ' With exactly two combo entries the single tenant is checked and the method ends
            ' here, without hiding the combo or moving focus to the list. The list must then hold
            ' at least one item.
            If cbMandant.ListCount = 2 Then 'nur 1 Mandant
                .Items(0).Checked = True
                Exit Sub
            End If


            xListIndex = cbMandant.ListIndex

            Dim xListIndex_Found As Integer = -1
            ' Combo index 0 checks every tenant. Any other index checks only the matching tenant
            ' and unchecks the rest, so a pick from the combo replaces the assignment instead of
            ' adding to it.
            If xListIndex = 0 Then
                For i = 0 To .Count - 1
                    .Items(i).Checked = True
                Next
                xListIndex_Found = 0
            Else
                For i = 0 To .Count - 1
                    ' Each list item's Tag holds its tenant's number (Get_Mandanten_lv), the
                    ' ItemData of the combo entry. Only the first matching item is remembered
                    ' for scrolling and focus.
                    .Items(i).Checked = (CInt(.Items(i).Tag) = cbMandant.ItemData(xListIndex))
                    If xListIndex_Found = -1 Then
                        If .Items(i).Checked Then xListIndex_Found = i
                    End If
                Next
            End If
            'UPGRADE_WARNING: Die Eigenschaft IDE_ACTIVE hat eine benutzerdefinierte Standardeinstellung und hat ein neues Verhalten. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
            cbMandant.Visible = IDE_ACTIVE
            cbMandant.Left = 280
            ' Pending messages are processed before scrolling, so the new combo visibility and
            ' position are applied first.
            DoEvents(False)
            If xListIndex_Found >= 0 Then
                CenterListItemIndex(lvMndtZuo, xListIndex_Found)
                .Items(xListIndex_Found).Focused = True
                ' The item is selected only for a single tenant. After index 0 all items are
                ' checked and the first one only gets focus.
                .Items(xListIndex_Found).Selected = (xListIndex > 0)
            End If


        End With

        xSetFocus(lvMndtZuo, True)
    End Sub
    Private Sub UnloadTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UnloadTimer.Tick
        ' The timer is stopped before Unload, so one start leads to a single Unload call.
        UnloadTimer.Enabled = False
        Unload()
    End Sub
End Class
