''' <summary>
''' Edits two groups of settings held in globals: three master-card checkboxes combined into a bit
''' mask, and nine device-family checkboxes, each tied to its own flag. Load fills the captions and
''' check states from the globals and stores each device box's starting state in its Tag. Shown then
''' asks the database which device types exist and locks the matching boxes. The change handlers
''' compare the current state with those Tags and with AutoDbMasterCard, so OK is enabled only while
''' something differs. OK copies changed boxes back to the flags, saves a packed device mask as
''' config "S5" and the master-card mask as "S3", and refreshes the globals.
''' </summary>
Friend Class properties1F
Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Records why the form is closing. The methods below set it to ulUnload, ulCancel, ulLoading
    ''' or ulUser.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser 'default for the property value

    ''' <summary>
    ''' Backing value for MousePointer, holding the last pointer code that was set.
    ''' </summary>
    Private FormMousePtr As Integer
    ''' <summary>
    ''' True when every device checkbox still matches the state stored in its Tag. cmdOk_Click saves
    ''' device flags only while this is False.
    ''' </summary>
    Private DevicesOk As Boolean
    ''' <summary>
    ''' Set while Load assigns check states, so the change handlers return early instead of
    ''' comparing against Tags that are not yet filled.
    ''' </summary>
    Private loading As Boolean
    ''' <summary>
    ''' Keeps Load from running twice on one instance. Disposed resets it.
    ''' </summary>
    Private FormLoaded As Boolean ' forminit not using Activate

    ''' <summary>
    ''' Marks the close as ulUnload before closing, so it can be told apart from a cancel.
    ''' </summary>
    Public Sub Unload()
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Close()
    End Sub

    ''' <summary>
    ''' Maps pointer codes to cursors: 0 gives the default cursor, 11 the wait cursor and 13 the
    ''' app-starting cursor. Any other code raises error 5. Callers set 11 before slow work and 0
    ''' afterwards.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the master-card mask from the three boxes and enables OK when it differs from
    ''' AutoDbMasterCard or a device change is pending. For example, boxes 0 and 2 checked give 1 Or
    ''' 4 = 5.
    ''' </summary>
    Private Sub chkAutoData_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoData.CheckStateChanged
        Dim Index As Short = chkAutoData.GetIndex(sender)
        Dim k As Integer
        If loading Then Exit Sub
        ' Uses box 0's CheckState directly as the value of bit 1, which relies on Checked being 1.
        k = chkAutoData(0).CheckState
        If chkAutoData(1).CheckState = System.Windows.Forms.CheckState.Checked Then
            k = k Or 2
        End If
        If chkAutoData(2).CheckState = System.Windows.Forms.CheckState.Checked Then
            k = k Or 4
        End If
        cmdOK.Enabled = (k <> AutoDbMasterCard) Or Not DevicesOk
    End Sub

    ''' <summary>
    ''' Recomputes DevicesOk by comparing each of the nine boxes with its Tag, using the same string
    ''' form. Once one differs, the rest are not compared.
    ''' </summary>
    Private Sub chkDevices_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDevices.CheckStateChanged
        Dim Index As Short = chkDevices.GetIndex(sender)
        Dim A As Short
        If loading Then Exit Sub
        DevicesOk = True
        For A = 0 To 8
            If DevicesOk Then DevicesOk = (CStr(chkDevices(A).Tag) = CStr(chkDevices(A).CheckState))
        Next
        ' Re-runs the master-card check so the OK button reflects both groups, not just the
        ' devices.
        chkAutoData_CheckStateChanged(chkAutoData(0), New System.EventArgs())
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Works in two phases: it saves device flags only when DevicesOk is False, then saves the
    ''' master-card mask only when it changed. A failed read or write jumps to MyEnd, which just
    ''' restores the cursor.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim TmpVarOk As Boolean
        MousePointer = 11
        Dim TmpVar As Boolean
        Dim k As Integer
        ' Copies each box whose state differs from its Tag into its global flag. Unchanged boxes
        ' leave their flags untouched.
        If DevicesOk = False Then
            For Cnt As Short = 0 To 8
                If CStr(chkDevices(Cnt).Tag) <> CStr(chkDevices(Cnt).CheckState) Then
                    If Cnt = 0 Then
                        If chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Unchecked Then
                            XXX_PG1_DEVICES = False
                        Else
                            XXX_PG1_DEVICES = True
                        End If
                    ElseIf Cnt = 1 Then
                        If chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Unchecked Then
                            XXX_PDA_DEVICES = False
                        Else
                            XXX_PDA_DEVICES = True
                        End If
                    ElseIf Cnt = 2 Then
                        If chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Unchecked Then
                            XXX_BUT_LESER = False
                        Else
                            XXX_BUT_LESER = True
                        End If
                    ElseIf Cnt = 3 Then
                        If chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Unchecked Then
                            XXX_ACM_LESER = False
                        Else
                            XXX_ACM_LESER = True
                        End If
                    ElseIf Cnt = 4 Then
                        If chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Unchecked Then
                            XXX_ELS_DEVICES = False
                        Else
                            XXX_ELS_DEVICES = True
                        End If
                    ElseIf Cnt = 5 Then
                        If chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Unchecked Then
                            XXX_OEM_DEVICES = False
                        Else
                            XXX_OEM_DEVICES = True
                        End If
                    ElseIf Cnt = 6 Then
                        If chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Unchecked Then
                            XXX_BUT_DEVICES = False
                        Else
                            XXX_BUT_DEVICES = True
                        End If
                    ElseIf Cnt = 7 Then
                        If chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Unchecked Then
                            XXX_ACM_DEVICES = False
                        Else
                            XXX_ACM_DEVICES = True
                        End If
                    ElseIf Cnt = 8 Then
                        If chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Unchecked Then
                            XXX_PRO_DEVICES = False
                        Else
                            XXX_PRO_DEVICES = True
                        End If
                    End If
                    ' Makes this state the new baseline, so chkDevices_CheckStateChanged no longer
                    ' counts the box as changed.
                    chkDevices(Cnt).Tag = CStr(chkDevices(Cnt).CheckState)
                End If
            Next

            ' Packs all nine flags into one mask. The PG1, PDA and ELS flags each set one of two
            ' bits, so both on and off are recorded; the others set a bit only when true. For
            ' example, PG1 on, PDA off, ELS on and PRO on with the rest off gives 256 Or 2048 Or 1
            ' Or 32 = 2337.
            k = 0
            If XXX_PG1_DEVICES Then
                k = k Or 256
            Else
                k = k Or 512
            End If
            If XXX_PDA_DEVICES Then
                k = k Or 1024
            Else
                k = k Or 2048
            End If
            If XXX_BUT_LESER Then k = k Or 4096
            If XXX_ACM_LESER Then k = k Or 8192
            If XXX_ELS_DEVICES Then
                k = k Or 1
            Else
                k = k Or 2
            End If
            If XXX_OEM_DEVICES Then k = k Or 4
            If XXX_BUT_DEVICES Then k = k Or 8
            If XXX_ACM_DEVICES Then k = k Or 16
            If XXX_PRO_DEVICES Then k = k Or 32

            ' Reads the stored "S5" value to learn whether the mask changed. When TmpVarOk comes
            ' back True, the code jumps to MyEnd before writing.
            Dim OldValue As Integer = valI(Read_VarConfig("S5", TmpVarOk))
            If TmpVarOk Then GoTo MyEnd
            ' True when the new mask differs from the stored one. The information message is shown
            ' only in that case, and only after a successful write.
            TmpVar = Not (k = OldValue)
            ' If this write fails, the flags and Tags are already updated but DevicesOk stays
            ' False, OK stays enabled, and the master-card save is skipped.
            If Not Write_VarConfig("S5", CStr(k), True) Then GoTo MyEnd
            If TmpVar Then MsgBox1(using1S(LG(788), AddHk("SOLTEDOR ELS4")), MsgBoxStyle.Information, "")
            DevicesOk = True
        End If

        ' Same mask rule as chkAutoData_CheckStateChanged: box 0 gives 1, box 1 gives 2, box 2
        ' gives 4.
        k = chkAutoData(0).CheckState
        If chkAutoData(1).CheckState = System.Windows.Forms.CheckState.Checked Then
            k = k Or 2
        End If
        If chkAutoData(2).CheckState = System.Windows.Forms.CheckState.Checked Then
            k = k Or 4
        End If

        ' Writes "S3" only on a change, then decodes the bits back into the three master-card
        ' globals. It stores the mask in AutoDbMasterCard so later comparisons use the saved
        ' value.
        If k <> AutoDbMasterCard Then
            If Not Write_VarConfig("S3", CStr(k), True) Then GoTo MyEnd
            MASTERCARD_INSERT_OK = (k And 1) = 1
            MASTERCARD_DELETE_1_OK = (k And 2) = 2
            MASTERCARD_DELETE_ALL_OK = (k And 4) = 4
            AutoDbMasterCard = k
            If ELSLINE_ONLINE2 Then MsgBox1(using1S(LG(788), AddHk("ELS4 LINE")), MsgBoxStyle.Information, "")
        End If
        ' Both groups now match what was saved, so OK stays disabled until the next change.
        cmdOK.Enabled = False
MyEnd:
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' F1 with no Shift, Ctrl or Alt opens help context 1220.
    ''' </summary>
    Private Sub properties1F_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.Shift Or e.Control Or e.Alt Then Exit Sub
        Dim KeyCode As System.Windows.Forms.Keys = e.KeyCode
        If KeyCode = System.Windows.Forms.Keys.F1 Then
            els4F.ShowHelpContextID(1220)
        End If
    End Sub

    ''' <summary>
    ''' Enter is turned into Tab so focus moves to the next control. Marking it handled stops
    ''' further processing of the Enter key.
    ''' </summary>
    Private Sub properties1F_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Select Case KeyAscii
            Case 13
                SendKeys.SendWait("{Tab}")
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Runs after Load with the wait cursor. For each still-enabled device box, it asks
    ''' DeviceTypExists about a list of quoted type codes. If any exist, the box is disabled, and if
    ''' its flag is off it is checked. Because loading is False by now, such a check differs from
    ''' the Tag and enables OK.
    ''' </summary>
    Private Sub properties1F_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim FctErr As Boolean
        MousePointer = 11
        ' Repaints so the form and wait cursor appear before the database queries.
        Me.Refresh()

        Dim Cnt As Short = 0
        If chkDevices(Cnt).Enabled Then
            chkDevices(Cnt).Enabled = Not DeviceTypExists("'04','05'", FctErr)
            ' If a query reports an error, the code jumps to MyEnd, which ends the dialog with
            ' Abort.
            If FctErr Then GoTo MyEnd
            If Not chkDevices(Cnt).Enabled And Not XXX_PG1_DEVICES Then chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        Cnt = 1
        If chkDevices(Cnt).Enabled Then
            chkDevices(Cnt).Enabled = Not DeviceTypExists("'08','09'", FctErr)
            If FctErr Then GoTo MyEnd
            If Not chkDevices(Cnt).Enabled And Not XXX_PDA_DEVICES Then chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        Cnt = 2
        If chkDevices(Cnt).Enabled Then
            chkDevices(Cnt).Enabled = Not DeviceTypExists(AddHk("0E"), FctErr)
            If FctErr Then GoTo MyEnd
            If Not chkDevices(Cnt).Enabled And Not XXX_BUT_LESER Then chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        Cnt = 3
        If chkDevices(Cnt).Enabled Then
            chkDevices(Cnt).Enabled = Not DeviceTypExists(AddHk("31") & "," & AddHk("33") & "," & AddHk("35") & "," & AddHk("3D"), FctErr)
            If FctErr Then GoTo MyEnd
            If Not chkDevices(Cnt).Enabled And Not XXX_ACM_LESER Then chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        Cnt = 4
        If chkDevices(Cnt).Enabled Then
            chkDevices(Cnt).Enabled = Not DeviceTypExists("'11','12','13'", FctErr)
            If FctErr Then GoTo MyEnd
            If Not chkDevices(Cnt).Enabled And Not XXX_ELS_DEVICES Then chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        Cnt = 5
        If chkDevices(Cnt).Enabled Then
            chkDevices(Cnt).Enabled = Not DeviceTypExists("'15'", FctErr)
            If FctErr Then GoTo MyEnd
            If Not chkDevices(Cnt).Enabled And Not XXX_OEM_DEVICES Then chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        Cnt = 6
        If chkDevices(Cnt).Enabled Then
            chkDevices(Cnt).Enabled = Not DeviceTypExists("'16'", FctErr)
            If FctErr Then GoTo MyEnd
            If Not chkDevices(Cnt).Enabled And Not XXX_BUT_DEVICES Then chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        Cnt = 7
        If chkDevices(Cnt).Enabled Then
            ' The code list is built in two pieces but passed the same way as the other lists.
            Dim RM As String = "'32','34',"
            RM = RM & "'36','3E','3F'"
            chkDevices(Cnt).Enabled = Not DeviceTypExists(RM, FctErr)
            If FctErr Then GoTo MyEnd
            If Not chkDevices(Cnt).Enabled And Not XXX_ACM_DEVICES Then chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        Cnt = 8
        If chkDevices(Cnt).Enabled Then
            chkDevices(Cnt).Enabled = Not DeviceTypExists("'20','21','22','40','41','42','49','4B','4D','4F'", FctErr)
            If FctErr Then GoTo MyEnd
            If Not chkDevices(Cnt).Enabled And Not XXX_PRO_DEVICES Then chkDevices(Cnt).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        MousePointer = 0
        ' Reached only when every query succeeded.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
        Exit Sub

MyEnd:
        ' Setting DialogResult on a modal dialog closes it, returning Abort to the caller.
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Abort
    End Sub

    Private Sub properties1F_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim A As Short
        Dim T2 As String
        Dim W(3) As String
        ' Any later Load event on this instance is ignored until Disposed clears the flag.
        If FormLoaded Then Exit Sub
        FormLoaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        loading = True

        With propertiesF
            ' Places the form 12 and 28 pixels from propertiesF. Width and height are ignored
            ' because only Location is specified.
            SetBounds(.Left + 12, .Top + 28, 0, 0, System.Windows.Forms.BoundsSpecified.Location)
        End With
        Text = ELS4_INFO & LG(84) & " (2)"
        ' These Enabled values can be overwritten further down: the three master-card boxes are
        ' set again from PRO_TRSMODE_INDIZIERT.
        If XXX_PTG_DEVICES Then
            frmMastercard.Enabled = Not PentagonOnly
            chkAutoData(0).Enabled = Not PentagonOnly
            chkAutoData(1).Enabled = Not PentagonOnly
            chkAutoData(2).Enabled = Not PentagonOnly
        End If
        frmMastercard.Text = " " & Format2(LG(99), LG(1234)) & " "
        chkAutoData(0).Text = using1S(LG(100), MASTER_CARD)
        chkAutoData(1).Text = using1S(LG(101), MASTER_CARD)
        chkAutoData(2).Text = using1S(LG(102), MASTER_CARD)

        chkAutoData(0).CheckState = CCheckBoxState(CBoolToAbsI(MASTERCARD_INSERT_OK))
        chkAutoData(1).CheckState = CCheckBoxState(CBoolToAbsI(MASTERCARD_DELETE_1_OK))
        chkAutoData(2).CheckState = CCheckBoxState(CBoolToAbsI(MASTERCARD_DELETE_ALL_OK))
        chkAutoData(0).Enabled = Not PRO_TRSMODE_INDIZIERT
        chkAutoData(1).Enabled = Not PRO_TRSMODE_INDIZIERT
        chkAutoData(2).Enabled = Not PRO_TRSMODE_INDIZIERT

        frmDevices.Text = " " & LG(1233) & " "
        T2 = "PG1"
        W(1) = Format2(LG(561), T2)
        chkDevices(0).Text = W(1)
        W(1) = LG(1176)
        chkDevices(1).Text = W(1)

        W(1) = Format2(xDeviceTypen(14), LG(242))
        chkDevices(2).Text = W(1)

        W(1) = Format2(xDeviceTypen(49), LG(242))
        chkDevices(3).Text = W(1)

        W(1) = xDeviceTypen(17)
        W(2) = xDeviceTypen(18)
        W(3) = xDeviceTypen(19)
        chkDevices(4).Text = W(1) & ", " & W(2) & ", " & W(3)

        W(1) = xDeviceTypen(21)
        chkDevices(5).Text = W(1)

        W(1) = xDeviceTypen(22)
        chkDevices(6).Text = W(1)

        W(1) = xDeviceTypen(54)
        W(2) = xDeviceTypen(53)
        chkDevices(7).Text = W(1) & ", " & W(2)

        W(1) = xDeviceTypen(73)
        W(2) = xDeviceTypen(33)
        chkDevices(8).Text = W(1) & ", " & W(2)

        chkDevices(0).CheckState = CCheckBoxState(CBoolToAbsI(XXX_PG1_DEVICES))
        chkDevices(1).CheckState = CCheckBoxState(CBoolToAbsI(XXX_PDA_DEVICES))
        chkDevices(2).CheckState = CCheckBoxState(CBoolToAbsI(XXX_BUT_LESER))
        chkDevices(3).CheckState = CCheckBoxState(CBoolToAbsI(XXX_ACM_LESER))
        chkDevices(4).CheckState = CCheckBoxState(CBoolToAbsI(XXX_ELS_DEVICES))
        chkDevices(5).CheckState = CCheckBoxState(CBoolToAbsI(XXX_OEM_DEVICES))
        chkDevices(6).CheckState = CCheckBoxState(CBoolToAbsI(XXX_BUT_DEVICES))
        chkDevices(7).CheckState = CCheckBoxState(CBoolToAbsI(XXX_ACM_DEVICES))
        chkDevices(8).CheckState = CCheckBoxState(CBoolToAbsI(XXX_PRO_DEVICES))

        ' Tag ist der Urzustand für die Zuweisung XXX_
        For A = 0 To 8
            ' Stored as the string of CheckState so it compares in the same form that
            ' chkDevices_CheckStateChanged and cmdOk_Click use.
            chkDevices(A).Tag = CStr(chkDevices(A).CheckState)
        Next

        ' Boxes 0 to 4 start enabled and 5 to 8 depend on the version flags. Shown may still
        ' disable any of them.
        chkDevices(0).Enabled = True
        chkDevices(1).Enabled = True
        chkDevices(2).Enabled = True
        chkDevices(3).Enabled = True
        chkDevices(4).Enabled = True

        chkDevices(5).Enabled = Not OEM_VERSION
        chkDevices(6).Enabled = Not BUT_VERSION
        chkDevices(7).Enabled = Not ACM_VERSION
        chkDevices(8).Enabled = Not PRO_VERSION

        ' The button appears only for a DBA user and only when the PRO flag is set at load time.
        cmdBattDepassiv.Visible = UserIsDBA AndAlso XXX_PRO_DEVICES
        ToolTip1.SetToolTip(cmdBattDepassiv, TTText(Format2(LG(1551), xDeviceTypen(73))))
        cmdOK.Text = LG(92)
        cmdEsc.Text = LG(103)

        System.Array.Clear(W, 0, W.Length)
        ' loading is cleared first so the handler actually runs. Right after Load every box
        ' matches its Tag, so DevicesOk becomes True and OK starts enabled only if the master-card
        ' mask differs from AutoDbMasterCard.
        loading = False
        chkDevices_CheckStateChanged(chkDevices(0), New System.EventArgs())
    End Sub

    Private Sub properties1F_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Clears the guard so Load runs again if this instance is loaded afresh.
        FormLoaded = False ' Init for reload Form
    End Sub

    Private Sub cmdBattDepassiv_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBattDepassiv.MouseEnter
        ' The tooltip is active only while the pointer is over the button.
        ToolTip1.Active = True
    End Sub

    Private Sub cmdBattDepassiv_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBattDepassiv.MouseLeave
        ToolTip1.Active = False
    End Sub

    ''' <summary>
    ''' Prepares the battery form with LoadForm under the wait cursor, pauses 200, then shows it
    ''' modally. It closes the form after the dialog returns.
    ''' </summary>
    Private Sub cmdBattDepassiv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBattDepassiv.Click
        Dim myForm As BatteryDepassivF
        MousePointer = 11
        myForm = New BatteryDepassivF
        myForm.LoadForm()
        pause(200)
        MousePointer = 0
        myForm.ShowDialog()
        myForm.Close()
        myForm = Nothing
    End Sub
End Class
