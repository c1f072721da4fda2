Option Strict Off
Option Explicit On

Partial Friend Class stammF
    Inherits System.Windows.Forms.Form

    Private Sub cmdPicUser_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPicUser.Click
        ' Form_frmBild starten
        Handle_PicUser()
        ' Focus wieder setzen
        If txtEditIndex = 12 Then
            ELS4_FCT.xSetFocus(txtBemerk, False)
        Else
            ELS4_FCT.xSetFocus(txtEdit(txtEditIndex), False)
        End If
    End Sub

    Private Sub cmdSBitsZuo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSBitsZuo.Click
        ' A non-default mouse pointer marks the form as busy, so a second click while a dialog is
        ' open or another action runs is ignored.
        If Me.MousePointer <> 0 Then Exit Sub

        Me.MousePointer = 11

        ' The dialog receives the current action label through its Tag before it is shown.
        grantsbitsxxxF.Tag = lblAction.Text

        grantsbitsxxxF.Set_StammNr_MandantNr(StammNr, StammMandant)

        grantsbitsxxxF.ShowDialog()
        ' Pending messages are processed after the modal dialog closes and before it is unloaded.
        ELS4_FCT.DoEvents(False)
        grantsbitsxxxF.Unload()

        Me.MousePointer = 0
    End Sub
    Private Sub cmdABZuo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdABZuo.Click
        ' Same busy guard and dialog sequence as the blocking-bits button, here for the A/B rights
        ' dialog.
        If Me.MousePointer <> 0 Then Exit Sub

        Me.MousePointer = 11

        grantabxxF.Tag = lblAction.Text

        grantabxxF.Set_StammNr_MandantNr(StammNr, StammMandant)

        grantabxxF.ShowDialog()
        ELS4_FCT.DoEvents(False)
        grantabxxF.Unload()

        Me.MousePointer = 0
    End Sub
    Private Sub cmdZzoneZuo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdZzoneZuo.Click
        Dim index As Integer
        Dim i As Integer
        Dim ZzoneNr_new As Integer
        Dim LvItemZutrCount As Integer
        Dim ZutrittsRechtNr As Integer
        Dim FFErlaubt As Boolean = False
        Dim QualiOk As Boolean

        'Error-Flag reset
        ZuoErr = False

        ' Mausanzeige prüfen
        If ExecutingPaste = False Then
            If Me.MousePointer <> 0 Then
                BeepZ()
                Exit Sub
            End If
        End If

        LvItemZutrCount = lvRechte.SelectCount

        ' Prüfen, ob irgendwelche ZutrittsRechte ausgewählt sind
        If LvItemZutrCount = 0 Then
            ' Anzeige Stammdaten
            TabStamm.SelectedTab = _TabStamm_TabPage2
            MsgBox1(LG(515), MsgBoxStyle.Information, "")

            lvRechte.Focus()
            ZuoErr = True
            Exit Sub
        End If

        ' Prüfen, ob irgendwelche Zeitzonen ausgewählt sind
        If lvZzone.SelectCount = 0 Then
            ' Anzeige Stammdaten
            TabStamm.SelectedTab = _TabStamm_TabPage2
            MsgBox1(LG(516), MsgBoxStyle.Information, "")

            lvZzone.Focus()
            ZuoErr = True
            Exit Sub
        End If
        ' These buttons are disabled here and are not enabled again in this method.
        cmdCopy.Enabled = False
        cmdPaste.Enabled = False
        cmdForm01.Enabled = False
        cmdHTSPrgChk.Enabled = False

        ' Mausanzeige umstellen
        Me.MousePointer = 11

        ' Only the single selected time zone is used, and it is applied to every selected right. A
        ' zone number of 0 means a restriction and goes through the icon swap below.
        itmZz = lvZzone.SelectedItem 'Gewählten Wert als MAXIMAL-Wert für alle Rechte ermitteln
        ZzoneNr_new = valI(itmZz.SubItems(1).Text)

        ' ====== EIN Zutritt im ListView ausgewählt?
        If LvItemZutrCount = 1 Then
            ' Daten ermitteln
            itmDx = lvRechte.SelectedItem
            index = itmDx.Index
            ZutrittsRechtNr = valI(itmDx.SubItems(1).Text)

            '== keine Änderung ?
            If itmDx.SubItems(3).Text <> itmZz.SubItems(1).Text Then '<> Vorherige Zeitzone

                ' wenn selektierte Zeitzone eine Einschränkung, dann Prüfung auf Rechtevoraussetzung
                If ZzoneNr_new = 0 Then
                    ' Prüfen, ob die Zeitzone für mehrere Zutrittsrechte erlaubt ist... bzw. PZE-Berechtigung gesetzt ist
                    If GRUPPE1.Check_Zeitzone0_Ok(ZutrittsRechtNr, StammNr, FFErlaubt) = True Then

                        ' Restricting swaps each known icon to its restricted partner, for example
                        ' 3 to 14 or 38 to 39. Unknown icons fall back to 8, and both 50 and 65
                        ' become 51.
                        Select Case itmDx.ImageIndex
                            Case 3 : itmDx.ImageIndex = 14 ' Einschränkung anderes Transponderfeld
                            Case 6 : itmDx.ImageIndex = 15 ' Einschränkung zugeordneter Transponder
                            Case 20 : itmDx.ImageIndex = 21 ' Einschränkung freier anderer Transponder
                            Case 24 : itmDx.ImageIndex = 25 ' Einschränkung zugehöriger Transponder

                            Case 38 : itmDx.ImageIndex = 39 ' Travel
                                cmdSBitsZuo.Enabled = False 'Bei neuen Travelrechten keine Vergabe von SperrBits

                            Case 43 : itmDx.ImageIndex = 44 ' EK Freischaltcode
                            Case 48 : itmDx.ImageIndex = 49 ' Gästekarte 'NEU 26.05.99  -> INTL: EK Freischaltcode
                            Case 57 : itmDx.ImageIndex = 58 ' Gästekarte 'NEU 26.05.99  -> INTL: EK Gästekarte mit Freischaltung
                            Case 67 : itmDx.ImageIndex = 68 ' Gästekarte 'NEU 26.05.99  -> INTL: EK Checkin-Karte"

                            Case 63 : itmDx.ImageIndex = 64 ' ABG IntelliCode 'NEU 06.02.2002
                                cmdABZuo.Enabled = False 'Bei neuen A/B-Rechten keine Vergabe

                            Case 69 : itmDx.ImageIndex = 70 ' Dinkey

                            Case 50, 65 : itmDx.ImageIndex = 51 ' Hotelschloss rw
                            Case Else : itmDx.ImageIndex = 8 ' Alle anderen: Anwender
                        End Select
                        ' The new zone is written only when the check passed. Otherwise the row
                        ' keeps its old icon and zone.
                        lvRechte.xSubItems(index, 3) = itmZz.SubItems(1).Text
                    End If
                Else 'Wunsch: Keine Einschränkung
                    '"""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""
                    ' Modifikation für Handhelds (MC2-Editor + Transponder)
                    ' Ansonsten Rückzug wie gehabt: Keine Einschränkung im Normalfall

                    If CStr(itmDx.Tag) <> "---" Then 'Qualifikation vorhanden, nachträglich hinzugefügter Transponder
                        QualiOk = True
                    Else
                        QualiOk = HANDHELD1.Check_MaxTransponder(ZutrittsRechtNr, StammNr, FFErlaubt) 'MC2-Editor und max. Transponder ermitteln
                    End If
                    If QualiOk Then
                        ' Unlike the restricting branch, there is no Case Else here. Icons not
                        ' listed, such as 8 or 51, keep their image, while the zone text is still
                        ' updated.
                        Select Case itmDx.ImageIndex
                            Case 14 : itmDx.ImageIndex = 3 ' Einschränkung anderes Transponderfeld
                            Case 15 : itmDx.ImageIndex = 6 ' Einschränkung zugeordneter Transponder
                            Case 21 : itmDx.ImageIndex = 20 ' Einschränkung freier anderer Transponder
                            Case 25 : itmDx.ImageIndex = 24 ' Einschränkung zugehöriger Transponder

                            Case 39 : itmDx.ImageIndex = 38 ' Travel
                                ' Lifting the restriction disables the blocking-bits button only
                                ' for rows without a qualification.
                                If CStr(itmDx.Tag) = "---" Then cmdSBitsZuo.Enabled = False

                            Case 44 : itmDx.ImageIndex = 43 ' EK Freischaltcode
                            Case 49 : itmDx.ImageIndex = 48 ' Gästekarte 'NEU 26.05.99  -> INTL: EK Freischaltcode"
                            Case 58 : itmDx.ImageIndex = 57 ' Gästekarte 'NEU 04.03.03  -> INTL: EK Gästekarte mit Freischaltung
                            Case 68 : itmDx.ImageIndex = 67 ' Gästekarte 'NEU 20.09.99 -> INTL: EK Checkin-Karte

                            Case 64 : itmDx.ImageIndex = 63 ' ABG IntelliCode 'NEU 06.02.2002
                                If CStr(itmDx.Tag) = "---" Then cmdABZuo.Enabled = False

                            Case 70 : itmDx.ImageIndex = 69 ' Dinkey

                        End Select

                        lvRechte.xSubItems(index, 3) = itmZz.SubItems(1).Text
                    End If
                End If 'Auf welche Zeitzone soll eingeschränkt werden?
            End If
            'ENDE: EIN einzelner Zutritt ausgewählt
            ' ====== MEHRFACH-SELEKTION im ListView: Mehrere Zutritte ausgewählt
        Else
            ' Same per-row rules as the single selection, applied to each selected item in turn.
            With lvRechte
                For i = 0 To .SelectCount - 1
                    itmDx = .SelectedItems(i)
                    ' Daten ermitteln
                    index = itmDx.Index
                    ZutrittsRechtNr = valI(itmDx.SubItems(1).Text)

                    '== keine Änderung ?
                    If itmDx.SubItems(3).Text <> itmZz.SubItems(1).Text Then

                        ' wenn selektierte Zeitzone eine Einschränkung, dann Prüfung auf Rechtevoraussetzung
                        If ZzoneNr_new = 0 Then
                            ' Prüfen, ob die Zeitzone für mehrere Zutrittsrechte erlaubt ist...

                            If GRUPPE1.Check_Zeitzone0_Ok(ZutrittsRechtNr, StammNr, FFErlaubt) = True Then

                                Select Case itmDx.ImageIndex
                                    Case 3 : itmDx.ImageIndex = 14 ' Einschränkung anderes Transponderfeld
                                    Case 6 : itmDx.ImageIndex = 15 ' Einschränkung zugeordneter Transponder
                                    Case 20 : itmDx.ImageIndex = 21 ' Einschränkung freier anderer Transponder
                                    Case 24 : itmDx.ImageIndex = 25 ' Einschränkung zugehöriger Transponder

                                    Case 38 : itmDx.ImageIndex = 39 ' Travel
                                        cmdSBitsZuo.Enabled = False 'Bei neuen Travelrechten keine Vergabe von SperrBits

                                    Case 43 : itmDx.ImageIndex = 44 ' EK Freischaltcode
                                    Case 48 : itmDx.ImageIndex = 49 ' Gästekarte 'NEU 26.05.99  -> INTL: EK Freischaltcode
                                    Case 57 : itmDx.ImageIndex = 58 ' Gästekarte 'NEU 26.05.99  -> INTL: EK Gästekarte mit Freischaltung"
                                    Case 67 : itmDx.ImageIndex = 68 ' Gästekarte 'NEU 20.09.99 -> INTL: EK Checkin-Karte"

                                    Case 63 : itmDx.ImageIndex = 64 ' ABG IntelliCode 'NEU 06.02.2002
                                        cmdABZuo.Enabled = False 'Bei neuen A/B-Rechten keine Vergabe

                                    Case 69 : itmDx.ImageIndex = 70 ' Dinkey

                                    Case 50, 65 : itmDx.ImageIndex = 51 ' Hotelschloss rw
                                    Case Else : itmDx.ImageIndex = 8 ' Alle anderen: Anwender
                                End Select
                                lvRechte.xSubItems(index, 3) = itmZz.SubItems(1).Text
                            End If
                        Else 'Wunsch: Keine Einschränkung
                            ' Reset for each row before the handheld check, so the flag does not
                            ' carry over from a previous row.
                            FFErlaubt = False 'wird vom Fct. ''Check_MaxTransponder'' kontrolliert
                            If CStr(itmDx.Tag) <> "---" Then 'Qualifikation vorhanden
                                QualiOk = True
                            Else
                                QualiOk = HANDHELD1.Check_MaxTransponder(ZutrittsRechtNr, StammNr, FFErlaubt) 'MC2-Editor, max. Transponder ermitteln
                            End If
                            If QualiOk Then

                                Select Case itmDx.ImageIndex
                                    Case 14 : itmDx.ImageIndex = 3 ' Einschränkung anderes Transponderfeld
                                    Case 15 : itmDx.ImageIndex = 6 ' Einschränkung zugeordneter Transponder
                                    Case 21 : itmDx.ImageIndex = 20 ' Einschränkung freier anderer Transponder
                                    Case 25 : itmDx.ImageIndex = 24 ' Einschränkung zugehöriger Transponder

                                    Case 39 : itmDx.ImageIndex = 38 ' Travel
                                        If CStr(itmDx.Tag) = "---" Then cmdSBitsZuo.Enabled = False
                                    Case 44 : itmDx.ImageIndex = 43 ' EK Freischaltcode
                                    Case 49 : itmDx.ImageIndex = 48 ' Gästekarte 'NEU 26.05.99  -> INTL: EK Freischaltcode
                                    Case 58 : itmDx.ImageIndex = 57 ' Gästekarte 'NEU 04.03.03  -> INTL: EK Gästekarte mit Freischaltung
                                    Case 68 : itmDx.ImageIndex = 67 ' Gästekarte 'NEU 20.09.99 -> INTL: EK Checkin-Karte

                                    Case 64 : itmDx.ImageIndex = 63 ' ABG IntelliCode 'NEU 06.02.2002
                                        If CStr(itmDx.Tag) = "---" Then cmdABZuo.Enabled = False
                                    Case 70 : itmDx.ImageIndex = 69 ' Dinkey

                                End Select
                                lvRechte.xSubItems(index, 3) = itmZz.SubItems(1).Text
                            End If
                        End If 'Auf welche Zeitzone soll eingeschränkt werden?
                    End If 'keine Änderung???
                Next i 'Durch alle itmDx's durchgehen => (n) Rechte
            End With
            ' Ende der MEHRFACH-SELEKTION
        End If

        ' The count is refreshed only when setting to "FF" is allowed. Otherwise
        ' ZutrittsRechteCount keeps its earlier value. Example: 5 rows, 2 of them "---", gives 3.
        If SetToFFEnabled = True Then
            ZutrittsRechteCount = 0
            With lvRechte
                ' Anzahl ermitteln
                For i = 0 To .Count - 1
                    If .ListItems(i).SubItems(3).Text <> "---" Then
                        ZutrittsRechteCount = ZutrittsRechteCount + 1
                    End If
                Next i
            End With
        End If

        ' During a paste the pointer is left as it is and is not reset here.
        If ExecutingPaste = False Then
            Me.MousePointer = 0
        End If
    End Sub
    Private Sub cmdZzoneZuo_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cmdZzoneZuo.KeyDown
        ' Only keys without modifiers are passed on, so Shift is always sent as 0.
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            Dim KeyCode As Integer = eventArgs.KeyCode
            Dim Shift As Integer = 0
            lvRechte_KeyDownX(KeyCode, Shift)
        End If
    End Sub
    Private Sub stammF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode

        ' Keys with Shift, Control or Alt are ignored by this form handler.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub

        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                Call els4F.ShowHelpContextID(Me.HelpContextID)

            Case System.Windows.Forms.Keys.F7
                If cmdFkt.Enabled = True Then
                    ' Startet Menü (Untermenü ADMIN) und Rücksprung in diese Form guaranted!
                    Form_Keycode = System.Windows.Forms.Keys.F7
                    Timer2.Interval = 10
                    Timer2.Enabled = True
                End If

            Case System.Windows.Forms.Keys.F8
                If cmdAbt.Enabled = True Then
                    ' um Absturz zu vermeiden...kostet aber leider einige Zeit
                    Form_Keycode = System.Windows.Forms.Keys.F8
                    Timer2.Interval = 10
                    Timer2.Enabled = True
                End If

            ' Unlike F7 and F8, F9 does not depend on a button being enabled.
            Case System.Windows.Forms.Keys.F9
                Form_Keycode = System.Windows.Forms.Keys.F9
                Timer2.Interval = 10
                Timer2.Enabled = True

        End Select
    End Sub
End Class
