Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Dialog for entering a device's serial number and subtype. The result is read from Tag ("ok",
''' "cancel" or "") and DialogResult, and the number is written straight to device.
''' </summary>
Friend Class geraetenrF
    Inherits System.Windows.Forms.Form

    'UPGRADE_WARNING: Event cbDeviceTyp.ClickX may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
    Dim DeviceTyp As String 'saveSetting speichert als text, Debugger zeigt als variant kodiert an

    ''' <summary>
    ''' The close path that was taken: ulLoading during Load, ulUser once Shown is done, then ulOk,
    ''' ulCancel or ulUnload.
    ''' </summary>
    Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    ''' <summary>
    ''' Closes from code. Tag is left empty, so this is neither "ok" nor "cancel".
    ''' </summary>
    Public Sub Unload()
        Tag = ""
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Close()
    End Sub

    ''' <summary>
    ''' Resets the list, picture and texts so the next Shown starts from an empty dialog.
    ''' </summary>
    Private Sub geraetenrF_Clear_Fields()
        cbDeviceTyp.Items.Clear()
        cbDeviceTyp.Enabled = False
        cbDeviceTyp.Visible = False
        pic.Image = Nothing 'Bild aus dem Feld pic entfernen
        txtDeviceNr.Text = ""
        lblInfo.Text = ""
        lblDeviceNr.Text = ""
    End Sub

    ''' <summary>
    ''' Tag and UnloadMode are set before DialogResult, because setting DialogResult closes the
    ''' modal form.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Tag = "cancel"
        geraetenrF_Clear_Fields()
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Nothing is written to device unless a subtype is chosen and the number checks out. A
    ''' rejected number keeps the dialog open with focus on the text box.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim DeviceNrStr As String
        Dim DeviceNrInt As Integer

        ' For type "18" the list is hidden, but it still holds the single "18." entry selected in
        ' Shown, so this check passes.
        If cbDeviceTyp.SelectedIndex < 0 Then BeepZ() : Exit Sub

        ' Items look like "33.", so the first two characters give the type code, e.g. "33".
        DeviceTyp = Microsoft.VisualBasic.Left(VB6.GetItemString(cbDeviceTyp, cbDeviceTyp.SelectedIndex), 2)
        DeviceNrStr = Trim(txtDeviceNr.Text)
        ' Type "18" takes a decimal address from 1 to 254. Odd addresses get "1A" and even ones
        ' "1B", followed by hex0 of the address with 2 digits. For example, 201 gets "1A" and 200
        ' gets "1B".
        If DeviceTyp = "18" Then
            DeviceNrInt = valI(DeviceNrStr)
            If DeviceNrInt < 1 Or DeviceNrInt > 254 Then
                DeviceNrInt = -1 'invalid
            Else
                If DeviceNrInt Mod 2 = 1 Then
                    DeviceNrStr = PTG_CUSTOM_DATA & "1A" & hex0(DeviceNrInt, 2)
                Else
                    DeviceNrStr = PTG_CUSTOM_DATA & "1B" & hex0(DeviceNrInt, 2)
                End If
            End If
        Else
            ' All other types take the number as hex. A result of 0 counts as invalid, so serial 0
            ' cannot be entered.
            DeviceNrInt = valHexStrI(DeviceNrStr)
            If DeviceNrInt = 0 Then DeviceNrInt = -1 'invalid
        End If
        ' -1 is the only invalid marker for both the decimal and the hex path.
        If DeviceNrInt = -1 Then 'invalid
            MsgBox1(LG(405), MsgBoxStyle.Exclamation, "") : txtDeviceNr.Focus() : Exit Sub
        End If
        ' Tag is set before device is updated, and the fields are cleared only after the setting
        ' is saved.
        Tag = "ok"
        device.DeviceTyp.Value = DeviceTyp
        device.DeviceSNr.Value = str0S(DeviceNrStr, 8) 'als Text: führende Nullen werden gezeigt
        'Einstellungen registrieren
        Select Case DeviceTyp
            Case "20", "21", "22"
                SaveSetting(AppTitle, "Settings", "geraetenrF_PRO_Bsl", DeviceTyp)
            Case "31", "33", "35"
                SaveSetting(AppTitle, "Settings", "geraetenrF_ACM_Les", DeviceTyp)
            Case "32", "34", "36"
                SaveSetting(AppTitle, "Settings", "geraetenrF_ACM_Stg", DeviceTyp)
            Case "40", "41", "42", "49", "4B", "4D", "4F"
                SaveSetting(AppTitle, "Settings", "geraetenrF_PRO_Zyl", DeviceTyp)
        End Select
        geraetenrF_Clear_Fields()
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' KeyPreview is on, so F1 reaches the form from any control. It is ignored when a modifier key
    ''' is held.
    ''' </summary>
    Private Sub geraetenrF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub

        Select Case eventArgs.KeyCode
            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(0)
        End Select
    End Sub

    ''' <summary>
    ''' Enter tabs off the focused control and waits 100 ms, then runs the same checks as the OK
    ''' button. Handled keeps the Enter key from reaching the control.
    ''' </summary>
    Private Sub geraetenrF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
        Select Case KeyAscii
            Case 13 'cr
                SendKeys.SendWait("{Tab}")
                pause(100)
                cmdOk_Click(cmdOK, New System.EventArgs())
                eventArgs.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' The field controls are set up here rather than in Load, because they depend on device. Load
    ''' only runs once per form instance.
    ''' </summary>
    Private Sub geraetenrF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        DeviceTyp = device.DeviceTyp.Value
        Text = Format2(LG(155), device.DeviceTypDesc)
        Call SetDevicePicture(pic, DeviceTyp)
        ' The input rules must match cmdOk_Click: up to 3 decimal digits for "18", and 8 hex
        ' digits for all other types.
        If DeviceTyp = "18" Then
            txtDeviceNr.MaxLength = 3
            txtDeviceNr.HexLength = 0
            txtDeviceNr.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KeyCheckDec
        Else
            txtDeviceNr.MaxLength = 8
            txtDeviceNr.HexLength = 8
            txtDeviceNr.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KeyCheckHex
        End If

        Dim val As String, DeviceTypen As Integer, I As Integer, KeinOriginalLoeschen As Boolean

        Select Case DeviceTyp
            Case "0A", "0B"
                lblInfo.Text = LG(813)
                lblDeviceNr.Text = lblDeviceNr.Tag
                cbDeviceTyp.Visible = True
            Case "18"
                lblInfo.Text = LG(202)
                lblDeviceNr.Text = LG(13) & " :"
                cbDeviceTyp.Visible = False
            Case Else
                lblInfo.Text = lblInfo.Tag
                lblDeviceNr.Text = lblDeviceNr.Tag
                cbDeviceTyp.Visible = True
        End Select
        cbDeviceTyp.Items.Clear()
        ' The default list holds only the current type. The Case Else below selects it, and for
        ' "18" it is the hidden entry that OK reads.
        cbDeviceTyp.Items.Add(DeviceTyp & ".")

        Select Case DeviceTyp
            ' OnlineStatus 0 offers "21." and "22.". Any other status offers only "22.".
            Case "21"
                If device.OnlineStatus = 0 Then
                    'beim manuallen Anwählen sowohl 21. als auch 22. offerieren
                    Call cbDeviceTyp.Clear()
                    'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    cbDeviceTyp.Items.Insert(0, "21.")
                    'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    cbDeviceTyp.Items.Insert(1, "22.")
                Else
                    'beim programmieren eines aufgetauchten 21er oder 22er nur 22. offerieren
                    Call cbDeviceTyp.Clear()
                    'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    cbDeviceTyp.Items.Insert(0, "22.")
                End If
                ' A saved choice is honoured only when OnlineStatus is 0. Otherwise index 0 is
                ' "22.".
                val = GetSetting(AppTitle, "Settings", "geraetenrF_PRO_Bsl", "")
                If device.OnlineStatus = 0 Then
                    Select Case val
                            'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        Case "22" : cbDeviceTyp.SelectedIndex = 1
                            'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        Case Else : cbDeviceTyp.SelectedIndex = 0
                    End Select
                Else
                    'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    cbDeviceTyp.SelectedIndex = 0
                End If
                'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                cbDeviceTyp.Enabled = True
            ' The list becomes "31.", "33.", "35.". A missing or unknown saved value selects index
            ' 2, which is "35.".
            Case "31"
                'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                cbDeviceTyp.Items.Insert(1, "33.")
                'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                cbDeviceTyp.Items.Insert(2, "35.")
                val = GetSetting(AppTitle, "Settings", "geraetenrF_ACM_Les", "")
                Select Case val
                        'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    Case "31" : cbDeviceTyp.SelectedIndex = 0
                        'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    Case "33" : cbDeviceTyp.SelectedIndex = 1
                        'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    Case Else : cbDeviceTyp.SelectedIndex = 2
                End Select
                'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                cbDeviceTyp.Enabled = True
            ' "36." is left out for modem device lists. The fallback index is MinI(2, ListCount -
            ' 1). For example, with two entries it gives index 1, which is "34.", even when "36"
            ' was saved.
            Case "32"
                'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                cbDeviceTyp.Items.Insert(1, "34.")
                'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If IsModemDeviceList = False Then cbDeviceTyp.Items.Insert(2, "36.") 'nicht modemtauglich
                val = GetSetting(AppTitle, "Settings", "geraetenrF_ACM_Stg", "")
                Select Case val
                        'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    Case "32" : cbDeviceTyp.SelectedIndex = 0
                        'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    Case "34" : cbDeviceTyp.SelectedIndex = 1
                        'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    Case Else : DeviceTypen = cbDeviceTyp.ListCount - 1 : cbDeviceTyp.SelectedIndex = MinI(2, DeviceTypen)
                End Select
                'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                cbDeviceTyp.Enabled = True
            Case "49"
                KeinOriginalLoeschen = Not (xDeviceTypen(&H42) = "")
                I = CBoolToAbsI(KeinOriginalLoeschen)
                If device.OnlineStatus = 0 Then
                    'beim manuallen Anwählen 40, 41, #42' , 49, 4B und 4F offerieren
                    Call cbDeviceTyp.Clear()
                    'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    cbDeviceTyp.Items.Insert(0, "40.")
                    'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    cbDeviceTyp.Items.Insert(1, "41.")
                    'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    cbDeviceTyp.Items.Insert(2, "49.")
                    'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    cbDeviceTyp.Items.Insert(3, "4B.")
                    'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    cbDeviceTyp.Items.Insert(4, "4D.")
                    'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    cbDeviceTyp.Items.Insert(5, "4F.")
                    ' "42." is inserted only after "49." to "4F." are already in place, which is
                    ' why the fixed indexes above are written as though "42." were absent.
                    If KeinOriginalLoeschen Then
                        'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        cbDeviceTyp.Items.Insert(2, "42.")
                    End If
                Else
                    'beim programmieren eines aufgetauchten 49. nur 'neu' offerieren
                    Call cbDeviceTyp.Clear()
                    'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    cbDeviceTyp.Items.Insert(0, "4B.")
                    'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    cbDeviceTyp.Items.Insert(1, "4F.")
                End If
                ' A saved "42" selects index 2, which is "49." whenever "42." was not offered.
                val = GetSetting(AppTitle, "Settings", "geraetenrF_PRO_Zyl", "")
                If device.OnlineStatus = 0 Then
                    Select Case val
                            'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        Case "40" : cbDeviceTyp.SelectedIndex = 0
                            'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        Case "41" : cbDeviceTyp.SelectedIndex = 1
                            'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        Case "42" : cbDeviceTyp.SelectedIndex = 2
                            'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        Case "4B" : cbDeviceTyp.SelectedIndex = 3 + I
                            'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        Case "4D" : cbDeviceTyp.SelectedIndex = 4 + I
                            'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        Case "4F" : cbDeviceTyp.SelectedIndex = 5 + I
                        Case Else : cbDeviceTyp.SelectedIndex = 2 + I
                    End Select
                Else
                    ' With OnlineStatus other than 0 the list is only "4B.", "4F.", so only a
                    ' saved "4F" moves the selection off index 0.
                    Select Case val
                            'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        Case "4F" : cbDeviceTyp.SelectedIndex = 1 ' neu
                            'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        Case Else : cbDeviceTyp.SelectedIndex = 0 ' neu
                    End Select
                End If
                'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                cbDeviceTyp.Enabled = True
            ' The list holds only the current type here, so index 0 always exists.
            Case Else
                'UPGRADE_WARNING: Couldn't resolve default property of object cbDeviceTyp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                cbDeviceTyp.SelectedIndex = 0
        End Select
        xSetFocus(txtDeviceNr, False)
        ' Setup is done. Closing from now on counts as the user's unless a button or Unload sets
        ' another mode.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub geraetenrF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Load runs only once while the form is alive. The flag is cleared again in Disposed.
        If geraetenrF_loaded = True Then Exit Sub 'prüft ob Form geladen -> aufrufende FctProc_old bleibt gesperrt bis Disposed
        geraetenrF_loaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        CenterToParent()
        Text = LG(155) '"Gerätenummer eingeben"
        Frame1.BackColor = System.Drawing.SystemColors.Control
        Frame1.Text = ""
        ' The Tags keep the default texts that Shown copies back for the types that use them.
        lblInfo.Tag = LG(156) '"Nummer als Hexadezimalzahl in der linken Spalte eingeben!"
        lblDeviceNr.Tag = LG(157) & " :" '"Gerätenummer"
        cbDeviceTyp.Enabled = False
        cbDeviceTyp.Visible = False
        txtDeviceNr.Text = ""
        lblDeviceDesc.BackColor = System.Drawing.SystemColors.Control
        lblDeviceDesc.Text = ""
        cmdOK.Text = LG(9)
        cmdEsc.Text = LG(10)
    End Sub

    Private Sub geraetenrF_Disposed(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
        geraetenrF_loaded = False 'erlaubt das wiederholte Laden
    End Sub


    ''' <summary>
    ''' Hex digits are upper-cased as they are typed, so the serial is stored in upper case.
    ''' </summary>
    Private Sub txtDeviceNr_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtDeviceNr.KeyPress
        Select Case eventArgs.KeyChar
            Case "a" To "f"
                eventArgs.KeyChar = UCase(eventArgs.KeyChar)
        End Select
    End Sub

    ''' <summary>
    ''' FixedLengthString(2) keeps only the code part of the item, so "4B." becomes "4B". valHexStrI
    ''' then turns it into the index into xDeviceTypen, e.g. "4B" gives 75.
    ''' </summary>
    Private Sub cbDeviceTyp_ClickX() Handles cbDeviceTyp.ClickX
        ' This local variable hides the form's DeviceTyp field, so a click here does not change
        ' what OK saves.
        Dim DeviceTyp As New VB6.FixedLengthString(2)
        DeviceTyp.Value = cbDeviceTyp.List(cbDeviceTyp.ListIndex)
        Select Case DeviceTyp.Value
            Case "31", "33", "35"
                lblDeviceDesc.Text = Format2(LG(1549), xDeviceTypen(valHexStrI(DeviceTyp.Value)))
            Case Else
                lblDeviceDesc.Text = xDeviceTypen(valHexStrI(DeviceTyp.Value))
        End Select
    End Sub
End Class
