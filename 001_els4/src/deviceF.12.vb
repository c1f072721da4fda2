' Handles the menu, tab, timer and keyboard events of a device editing form: it deletes and
' inserts device assignments, deletes SPS configurations, adjusts controls when tabs change, runs
' deferred actions from one-shot timers and applies per-field focus and key rules to the indexed
' txtEdit array. The delete and insert handlers branch on menuSEL.Value, which the menu opener
' must set beforehand. Both change assignments through DEVICE1, commit or roll back through
' DATABASE, reload the assigned list with Get_Zugeordnete_Geraete and report rights changes
' through GRUPPE1. Both also keep the main window's els4F.lv1 and lv2 lists in step. A nonzero
' MousePointer acts as a busy flag, and handlers refuse to start while it is set.
Option Strict Off
Option Explicit On 

Imports Microsoft.VisualBasic.Compatibility
Imports System.Drawing
Imports System.Windows.Forms

Partial Friend Class deviceF
    Inherits System.Windows.Forms.Form

#Region "Windows-Form-Designer-Code"
#End Region

    Public Sub tsmZuo_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmZuo_Delete.Click 'logische Devices löschen

        Dim b_error, sps_changed As Boolean
        Dim nz_new, DevNr As Integer
        Dim DevSchl, DevSchl2, DevTyp, nr3 As String

        ' A busy pointer means another operation is running, so it only beeps; the exit label
        ' still clears menuSEL.
        If MousePointer <> 0 Then
            BeepZ()
            GoTo lstDevice_Delete12_Exit
        End If

        ' "1" deletes the selected assignments in lstDevice, "2" deletes the selected SPS
        ' configuration, and any other value only beeps.
        Select Case menuSEL.Value
            Case "1"
                With lstDevice
                    Select Case (.SelectedItems.Count)
                        Case 0
                            BeepZ()
                        ' With a single selection the confirmation names the device.
                        ' Delete_Device_Zuordnung gets True here, while the multi-selection branch
                        ' passes False and then commits itself.
                        Case 1
                            For i As Integer = 0 To lstDevice.Items.Count - 1
                                If .GetSelected(i) Then
                                    nr3 = Trim(lstDevice.List(i))
                                    If MsgBox1(using1S(LG(251), nr3), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then GoTo lstDevice_Delete12_Exit
                                    MousePointer = FTKL_IDX
                                    DevNr = CInt(lstDevice.ItemData(i))
                                    DevTyp = DEVICE1.Get_DeviceTyp(CStr(DevNr), b_error)
                                    If b_error Then GoTo lstDevice_Delete12_Error
                                    ' The lv2 key is built from the "D-#-#" pattern with the
                                    ' device type and number; the lv1 key is derived from it by
                                    ' tvlvDeviceKey, so the two lists use different keys.
                                    DevSchl = using2S("D-#-#", DevTyp, CStr(DevNr))
                                    DevSchl2 = TVLV_FCT.tvlvDeviceKey(DevSchl, els4F.lv1.lKey, b_error)
                                    If b_error Then GoTo lstDevice_Delete12_Error

                                    ' Any failure jumps to the error label, which rolls back and
                                    ' refreshes the main window's tree.
                                    If Not DEVICE1.Delete_Device_Zuordnung(DevNr, bediener, DeviceMandant, True, nz_new) Then GoTo lstDevice_Delete12_Error

                                    ' Area assignments are only removed from lv2 when USE_AREA_ZUO
                                    ' is set. The ItemExists checks avoid removing a key that is
                                    ' not in the list.
                                    If USE_AREA_ZUO Then 'Bereichszuordnung aufheben
                                        If els4F.lv2.ItemExists(DevSchl) Then
                                            els4F.lv2.ListItems(DevSchl).Remove()
                                        End If
                                    End If

                                    If els4F.lv1.ItemExists(DevSchl2) Then
                                        els4F.lv1.ListItems(DevSchl2).Remove()
                                    End If

                                    ' nz_new goes in as the second argument here; the insert
                                    ' handler passes it first.
                                    Get_Zugeordnete_Geraete(True)
                                    Call GRUPPE1.RechteAenderungenAnzeigen(0, nz_new, 0)
                                    MousePointer = 0
                                    Exit For
                                End If
                            Next
                        ' With several devices selected, one confirmation covers all of them, and
                        ' a single commit follows the loop.
                        Case Else
                            If MsgBox1(LG(252), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then GoTo lstDevice_Delete12_Exit
                            MousePointer = FTKL_IDX
                            For i As Integer = 0 To lstDevice.Items.Count - 1
                                If .GetSelected(i) Then
                                    DevNr = CInt(lstDevice.ItemData(i))
                                    DevTyp = DEVICE1.Get_DeviceTyp(CStr(DevNr), b_error)
                                    If b_error Then GoTo lstDevice_Delete12_Error
                                    DevSchl = using2S("D-#-#", DevTyp, CStr(DevNr))
                                    DevSchl2 = TVLV_FCT.tvlvDeviceKey(DevSchl, els4F.lv1.lKey, b_error)
                                    If b_error Then GoTo lstDevice_Delete12_Error
                                    If Not DEVICE1.Delete_Device_Zuordnung(DevNr, bediener, DeviceMandant, False, nz_new) Then GoTo lstDevice_Delete12_Error

                                    If USE_AREA_ZUO Then 'Bereichszuordnung aufheben
                                        If els4F.lv2.ItemExists(DevSchl) Then
                                            els4F.lv2.ListItems(DevSchl).Remove()
                                        End If
                                    End If

                                    If els4F.lv1.ItemExists(DevSchl2) Then
                                        els4F.lv1.ListItems(DevSchl2).Remove()
                                    End If
                                End If
                            Next
                            ' A failed commit zeroes nz_new, so no rights change is reported, and
                            ' the batch is rolled back.
                            If Not DATABASE.Commit Then
                                nz_new = 0
                                DATABASE.Rollback()
                            End If
                            Get_Zugeordnete_Geraete(True)
                            xSetFocus(lstDevice, False)
                            Call GRUPPE1.RechteAenderungenAnzeigen(0, nz_new, 0)
                            MousePointer = 0
                    End Select
                End With
                ' The mandant combo stays enabled only while no devices are assigned. Nothing in
                ' this handler enables it again.
                If cbMandant.Enabled Then
                    cbMandant.Enabled = (lstDevice.ListCount = 0)
                End If
            Case "2"
                With cbSPSConfig
                    If .SelectedIndex = -1 Then GoTo lstDevice_Delete12_Exit
                    MousePointer = FTKL_IDX
                    ' The call receives the device type, the item data, the item count and the
                    ' trimmed text of the selected configuration. On success the configuration
                    ' list is reloaded.
                    If SPS1.Delete_SPS_Config(device.DeviceTyp.Value, VB6.GetItemData(cbSPSConfig, .SelectedIndex), .Items.Count, Trim(VB6.GetItemString(cbSPSConfig, .SelectedIndex)), sps_changed) Then
                        Call Get_SPS_Config()
                        ' The notice joins LG(840), then LG(841) only when ELSLINE_ONLINE2 is set,
                        ' then LG(842).
                        If sps_changed Then
                            nr3 = LG(840) & ": "
                            If ELSLINE_ONLINE2 Then
                                nr3 = nr3 & LG(841) & " "
                            End If
                            nr3 &= LG(842)
                            MsgBox1(nr3, MsgBoxStyle.Information, "")
                        End If
                    End If
                    MousePointer = 0
                End With
                If cbMandant.Enabled Then
                    cbMandant.Enabled = (lstDevice.ListCount = 0)
                End If
            Case Else
                BeepZ()
        End Select

        ' The normal path skips the rollback block.
        GoTo lstDevice_Delete12_Exit

' This is reached only through GoTo after a failed lookup or deletion. It undoes the open
' transaction and rebuilds the tree so the lists match the database.
lstDevice_Delete12_Error:

        DATABASE.Rollback()
        els4F.Refresh_tv1(False, True, False)

' Every path of this handler ends here. It clears the busy pointer and menuSEL, so the next menu
' action must set menuSEL again.
lstDevice_Delete12_Exit:

        MousePointer = 0
        menuSEL.Value = ""

    End Sub

    Public Sub tsmZuo_Insert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmZuo_Insert.Click 'neu in einer Gruppe, logischen Device anlegen

        Dim is_one_del_ask, one_del As Boolean
        Dim DevNr, nz_old, nz_new, nz_other, i, sel_count, MandantNr As Integer
        Dim res As DialogResult

        ' This is the same busy-flag guard as in the delete handler.
        If MousePointer <> 0 Then BeepZ() : Exit Sub

        Select Case menuSEL.Value
            Case "1" 'Slave-Geräte dem Device zuordnen
                ' Insertion is refused while Tag is "insert" or MandantChangedCB is set, with the
                ' LG(843)/LG(844) notice shown before the busy pointer is set.
                If CStr(Me.Tag) = "insert" Or MandantChangedCB Then
                    MsgBox1(LG(843) & vbNewLine & LG(844), MsgBoxStyle.Information, "")
                    Exit Sub
                End If

                MousePointer = FTKL_IDX

                ' This prepares the shared selectF dialog with four columns. The reader column is
                ' 80 wide or 7 per digit of LeserNrLen, whichever is larger, so length 14 gives
                ' 98.
                With selectF
                    .Text = LG(253)
                    .lblSelect.Text = LG(254)
                    .lvSelect.Clear(True)
                    .lvSelect.ColumnHeaders.Add(LG(255), 125) 'Nr.
                    .lvSelect.ColumnHeaders.Add(LG(256), 103) 'Bezeichnung
                    .lvSelect.ColumnHeaders.Add(LG(169), 50, HorizontalAlignment.Center) 'Mandant
                    .lvSelect.ColumnHeaders.Add(leser, MaxI(80, DEVICE1.LeserNrLen * 7), HorizontalAlignment.Center) 'Leser, evtl. verlängert
                    .lvSelect.MultiSelect = True 'skctrl
                End With

                MandantNr = MANDANT1.Get_MandantNr_cb(cbMandant)

                ' The list is filled with the free devices for this device and mandant. On failure
                ' the handler leaves without showing the dialog.
                If Not HANDHELD1.Get_Free_Devices_lv1(device.DeviceNr, device.DeviceTyp.Value, MandantNr, DeviceMandant, selectF.lvSelect) Then
                    MousePointer = 0
                    Exit Sub
                End If

                selectF.HelpContextID = 4210

                res = selectF.ShowDialog()
                DoEvents(False)

                If res <> Windows.Forms.DialogResult.OK Then
                    MousePointer = 0
                    Exit Sub 'Abbruch
                End If

                ' The selected rows are counted first because the kind of confirmation depends on
                ' how many there are.
                With selectF.lvSelect
                    sel_count = 0
                    For i = 0 To .ListItems.Count - 1
                        If .ListItems(i).Selected Then
                            sel_count += 1
                        End If
                    Next

                    is_one_del_ask = True
                    If sel_count > 1 Then
                        ' The style bits OR to 3, the YesNoCancel value, so Yes, No and Cancel are
                        ' offered. Yes skips the per-item questions, No keeps them, and anything
                        ' else cancels before any change is made.
                        i = CInt(MsgBox1(LG(257), MsgBoxStyle.Question Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.OkCancel, ""))
                        Select Case i
                            Case vbYes
                                is_one_del_ask = False
                            Case vbNo
                            Case Else
                                MousePointer = 0
                                Exit Sub
                        End Select
                    End If

                    For i = 0 To .ListItems.Count - 1
                        If .ListItems(i).Selected Then
                            If is_one_del_ask Then
                                one_del = (MsgBox1(using1S(LG(258), Trim(.ListItems(i).Text)), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes)
                            Else
                                one_del = True
                            End If
                            If one_del Then
                                ' The device number is read from the item Name starting at its
                                ' sixth character. For example, a five-character prefix followed
                                ' by "42" gives 42.
                                DevNr = valI(Mid(.ListItems(i).Name, 6))
                                ' Any existing assignment of the slave device is removed first,
                                ' using an empty operator and mandant -1. If that removal fails,
                                ' the device is skipped without a message.
                                If DEVICE1.Delete_Device_Zuordnung(DevNr, "", -1, False, nz_old) Then
                                    ' A failed insert rolls back everything done in this loop and
                                    ' exits without committing.
                                    If DEVICE1.Insert_Device_Zuordnung(device.DeviceNr, DevNr, bediener, MandantNr, False, nz_new, nz_other) Then
                                        ' The main window's lists are only updated when none of
                                        ' the hand-held, area or modem list modes is active.
                                        If IsHheldList = False And IsAreaList = False And IsModemList = False Then DEVICE1.Insert_Device_lv12(els4F.lv1, els4F.lv2, DevNr, False)
                                    Else
                                        DATABASE.Rollback()
                                        MousePointer = 0
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                End With

                ' All changes are committed once. On failure the counters are zeroed so no rights
                ' change is reported, and the tree is rebuilt after the rollback.
                If Not DATABASE.Commit() Then
                    nz_old = 0
                    nz_new = 0
                    nz_other = 0
                    DATABASE.Rollback()
                    els4F.Refresh_tv1(False, True, False)
                End If

                Get_Zugeordnete_Geraete(True)
                xSetFocus(lstDevice, False)
                GRUPPE1.RechteAenderungenAnzeigen(nz_new, nz_old, nz_other)
                If cbMandant.Enabled Then
                    cbMandant.Enabled = (lstDevice.ListCount = 0)
                End If
                MousePointer = 0

        End Select

    End Sub

    Private Sub TabX_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabX.SelectedIndexChanged

        ' SelectedIndex is -1 when no tab is selected.
        If TabX.SelectedIndex < 0 Then Exit Sub

        If TabX.TabPages(TabX.SelectedIndex).Name = _TabX_Other.Name Then

            ' The short-distance query runs only while ButShortDistance is False. Once it returns
            ' True, later visits to the tab no longer query it.
            If IsButDevice AndAlso ButShortDistance = False Then
                ButShortDistance = DEVICE2.IsButV21(CStr(device.DeviceNr))
                chkShortDistance.Visible = ButShortDistance
            End If

        ElseIf TabX.TabPages(TabX.SelectedIndex).Name = _TabX_Switch.Name Then

            ' ACM3E and ACM3F devices show the RFIO button with the picGU image at top 56 and
            ' height 38, unless the form is select-only. Other devices use RFIOImage at top 42 and
            ' height 42, and also need IsProOnline.
            If IsAcm3EDevice OrElse IsAcm3FDevice Then
                cmdRFIO.Image = picGU.Image
                cmdRFIO.Top = 56
                cmdRFIO.Height = 38
                cmdRFIO.Visible = Not SelectOnly
            Else
                cmdRFIO.Image = RFIOImage
                cmdRFIO.Top = 42
                cmdRFIO.Height = 42
                cmdRFIO.Visible = IsProOnline AndAlso Not SelectOnly
            End If

        End If

    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer is one-shot: it disables itself, then opens cmsZuo just below cbSPSConfig,
        ' with y equal to the combo's height.
        Timer1.Enabled = False
        cmsZuo.Show(cbSPSConfig, 0, cbSPSConfig.Height)
    End Sub

    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' This acts on the key stored in Form_Keycode once, after the timer fires. It does nothing
        ' while either the form or the screen pointer is busy.
        Timer2.Enabled = False

        If MousePointer <> 0 Then Exit Sub
        If ScreenMousePointer <> 0 Then Exit Sub

        Select Case Form_Keycode
            Case System.Windows.Forms.Keys.F8 'Menübouton: F8 für ELS-Line Online COM Port
                DisplayComPorts()
            Case System.Windows.Forms.Keys.F9 'Menübutton: F9 für Zutrittsmodus
                ' F9 acts as if lblEdit(2) had been double-clicked.
                lblEdit_DoubleClick(lblEdit.Item(2), New System.EventArgs())
        End Select

    End Sub

    Private Sub txtEdit_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEdit.Enter
        Dim Index As Short = txtEdit.GetIndex(CType(sender, TextBox))
        ' Focus moves are suppressed while the form is activating or deactivating.
        If Activating Or Deactivating Then Exit Sub

        Select Case Index
            ' Field 0 never keeps focus; focus goes on to field 1 if enabled, otherwise to cmdEsc.
            ' Fields 3 and 4 always pass focus to cmdEsc.
            Case 0
                If txtEdit.Item(1).Enabled Then
                    xSetFocus(txtEdit.Item(1), False)
                Else
                    xSetFocus(cmdEsc, False)
                End If
            Case 1
                If Not txtEdit(Index).Enabled Then
                    xSetFocus(cmdEsc, False)
                End If
            Case 2
                If Not EditSerialNrEnabled Then
                    xSetFocus(cmdEsc, False)
                End If
            Case 3, 4
                xSetFocus(cmdEsc, False)
            Case 13
                If Not txtEdit(Index).Enabled Then
                    SendKeys.SendWait("{Tab}")
                End If
            ' A field that is disabled or whose tab is not showing sends a Tab key, so focus moves
            ' on to the next control in tab order.
            Case 5, 6, 15, 16
                If Not (TabX.TabPages(TabX.SelectedIndex).Name = _TabX_IP.Name) Or Not txtEdit(Index).Enabled Then
                    SendKeys.SendWait("{Tab}")
                End If
            Case 8, 9, 10, 11, 12
                If Not (TabX.TabPages(TabX.SelectedIndex).Name = _TabX_Switch.Name) Or Not txtEdit(Index).Enabled Then
                    SendKeys.SendWait("{Tab}")
                End If
            Case 7
                If Not (TabX.TabPages(TabX.SelectedIndex).Name = _TabX_Prop.Name) Or Not txtEdit(Index).Enabled Then
                    SendKeys.SendWait("{Tab}")
                End If
        End Select
    End Sub

    Private Sub txtEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtEdit.KeyPress
        Dim Index As Integer = txtEdit.GetIndex(CType(sender, TextBox))
        Dim KeyAscii As Integer
        KeyAscii = Asc(e.KeyChar)
        Select Case Index
            Case 5
                ' Typing in fields 5 or 6 disables the buttons through Buttons_Enable when
                ' cmdOpenDoor is enabled.
                If cmdOpenDoor.Enabled Then Buttons_Enable(False, False, False) 'Bedienung musste gesperrt sein
            Case 6
                If cmdOpenDoor.Enabled Then Buttons_Enable(False, False, False) 'Bedienung musste gesperrt sein
            Case 15, 16
                ' Fields 15 and 16 accept only digits, backspace and '.' (46). Any other key beeps
                ' and is swallowed by setting Handled.
                Select Case KeyAscii
                    Case vbKeyBack, 46 '.
                    Case Else
                        If KeyAscii < Asc("0") OrElse KeyAscii > Asc("9") Then
                            BeepZ() : e.Handled = True
                        End If
                End Select
        End Select
    End Sub

    Private Sub txtEdit_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEdit.KeyUp
        Dim Index As Short = txtEdit.GetIndex(CType(sender, TextBox))

        Select Case Index
            Case 2 'Serien-Nummer
                ' Once the serial number differs from ar(4), cbAK and cmdConfZMLE are disabled and
                ' cbAK is recolored. Typing the old value back does not re-enable them here.
                If txtEdit.Item(Index).Text <> ar(4) Then
                    cbAK.Enabled = False
                    cbAK.BackColor = ColorTranslator.FromOle(&HC0FFFF)
                    cmdConfZMLE.Enabled = False
                End If
        End Select
    End Sub

    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
        ' The timer disables itself before Unload so the tick does not repeat during unloading.
        UnloadTimer.Enabled = False
        Unload()
    End Sub
End Class
