' Handles the IP-configuration button on the device form. It resolves the host text, refuses to go
' on while any IP box or the device selection differs from the values stored in ar, and, for
' program flags 4 and 3, compares addresses with another device's DX_I1/DX_I2 fields in
' quadalin.Devices. It then opens directconnectF or conf_ipF modally and copies the shared device
' object's results back into the boxes and ar. MousePointer acts as a busy flag: it is set at the
' start and reset to 0 at InvisibleControl, which every later exit, errors included, reaches.
Partial Friend Class deviceF

  Inherits System.Windows.Forms.Form


  Private Const MTRA_IDX As Integer = 10
  Private Const FTKL_IDX As Integer = 11
  Private Const DXS3_IDX As Integer = 15
  Private Const DXI1_IDX As Integer = 17
  Private Const DXI2_IDX As Integer = 18
  Private Const DXI4_IDX As Integer = 20
  Private Const DXC1_IDX As Integer = 25
  Private Const DXC3_IDX As Integer = 27
  Private Const SP_L_IDX As Integer = 32

  Private Sub cmdConfigIPDevice_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdConfigIPDevice.Click
    Dim TmpString As String
    Dim SDummy As String
    Dim oldThekla As String
    Dim ok_txt As String
    Dim IsOKHostName As Boolean
    Dim IsOKHostIP As Boolean

    Dim thisDev As Integer
    Dim DeviceNr As String
    Dim IsBUTDev As Boolean
    Dim BApIP As String
    Dim ip As IP_FCT = Nothing

    ' A nonzero pointer means an earlier click is still running, so a repeated click only beeps.
    If Me.MousePointer > 0 Then
      BeepZ()
      Exit Sub
    End If

' Any runtime error goes to Error_Renamed, which resumes at InvisibleControl so the pointer is
' still reset.
On Error GoTo Error_Renamed

    Me.MousePointer = FTKL_IDX

    TmpString = Trim(txtEdit(5).Text)
    If TmpString = "" Then
      xSetFocus(txtEdit(5), False)
      BeepZ()
      GoTo InvisibleControl
    End If

    ip = New IP_FCT
    ' An empty result is treated as an unresolvable host name: the error message is shown and the
    ' host box is re-enabled for correction.
    ok_txt = ip.Get_RemoteIP(TmpString, 0)
    oldThekla = txtEdit(5).Text
    If ok_txt = "" Then
      Display_HostnameErrorMsg(TmpString, True)
      txtEdit(5).Enabled = True
      xSetFocus(txtEdit(5), False)
      GoTo InvisibleControl
    End If

    ' Box-to-array pairs are 5 with ar(6), 6 with ar(7), 15 with ar(17) and 16 with ar(18); the
    ' selection is compared with the index kept in the list's Tag. Any mismatch stops with message
    ' LG(843).
    IsOKHostName = (CStr(Me.cbIPDevice.Tag) <> CStr(Me.cbIPDevice.SelectedIndex))
    IsOKHostIP = (txtEdit(5).Text <> ar(6))
    Dim IsOKMask As Boolean = (txtEdit(6).Text <> ar(7))
    Dim IsOKIPx1 As Boolean = (txtEdit(DXS3_IDX).Text <> ar(DXI1_IDX))
    Dim IsOKIPx2 As Boolean = (txtEdit(16).Text <> ar(DXI2_IDX))

    If (IsOKHostName Or IsOKHostIP Or IsOKMask Or IsOKIPx1 Or IsOKIPx2) Then
      MsgBox1(LG(843) + Space(MTRA_IDX), MsgBoxStyle.Information, "")
      GoTo InvisibleControl
    End If

    device.IP_Adresse = ok_txt

    ' device is shared with the dialogs opened below; TheklaPara comes from ar(27) and the key
    ' from ar(25), and both are read back after the dialog.
    device.TheklaPara = ar(DXC3_IDX)
    device.ProgFlag = cbIPDeviceItemData()
    device.ProAESKey32 = ""
    If device.ProgFlag = 4 Then
      ' The key is taken only when its length equals SP_L_IDX (32); otherwise it stays "".
      If Len(ar(DXC1_IDX)) = SP_L_IDX Then device.ProAESKey32 = ar(DXC1_IDX)
      ' When TheklaPara already has length 46, the address check is skipped.
      If Len(device.TheklaPara) <> 46 Then
SearchNextHost:
        ' False ends the check: with IsBUTDev set the click is abandoned, otherwise input
        ' continues. On True, thisDev and TmpString are read as describing the other device.
        If CheckForDoubleIPxAddress(4, ok_txt, oldThekla, device.DeviceNr, thisDev, TmpString, IsBUTDev) = False Then
          If IsBUTDev Then
            GoTo InvisibleControl
          Else
            GoTo ReadRESTOfInputData
          End If
        End If

        If Len(TmpString) = 46 Then
          'Schauen, ob es ein M-Bus device ist
          DeviceNr = WhereDeviceNr(thisDev)

          SDummy = "DX_I1"
          TmpString = Get_Field("quadalin.Devices", SDummy, DeviceNr, IsBUTDev, False)
          If IsBUTDev = True Then GoTo InvisibleControl

          ' The stored field is read as a number and turned into dotted form by LongToIP. A
          ' mismatch with ar(17) focuses box 15 and shows LG(405) with the expected address.
          BApIP = ip.LongToIP(valI(TmpString))

          If ar(DXI1_IDX) <> BApIP Then
            txtEdit(DXS3_IDX).Enabled = True
            xSetFocus(txtEdit(DXS3_IDX), False)
            TmpString = Format2(LG(405), "ok = " & BApIP)
            MsgBox1(TmpString, MsgBoxStyle.Exclamation, "")
            GoTo InvisibleControl
          End If

          SDummy = "DX_I2"
          TmpString = Get_Field("quadalin.Devices", SDummy, DeviceNr, IsBUTDev, False)
          If IsBUTDev = True Then GoTo InvisibleControl

          BApIP = ip.LongToIP(valI(TmpString))

          If ar(DXI2_IDX) <> BApIP Then
            txtEdit(16).Enabled = True
            xSetFocus(txtEdit(16), False)
            TmpString = Format2(LG(405), "ok = " & BApIP)
            MsgBox1(TmpString, MsgBoxStyle.Exclamation, "")
            GoTo InvisibleControl
          End If
        End If
      End If
    End If
ReadRESTOfInputData:
    ' Same check for program flag 3, done only while IsButDevice is False; it then continues at
    ' ReadRESTOfInputData2.
    If device.ProgFlag = 3 And IsButDevice = False Then
      If Len(device.TheklaPara) <> 46 Then
SearchNextHost2:
        If CheckForDoubleIPxAddress(3, ok_txt, oldThekla, device.DeviceNr, thisDev, TmpString, IsBUTDev) = False Then
          If IsBUTDev Then
            GoTo InvisibleControl
          Else
            GoTo ReadRESTOfInputData2
          End If
        End If

        If Len(TmpString) = 46 Then
          'Schauen, ob es ein M-Bus device ist
          DeviceNr = WhereDeviceNr(thisDev)

          SDummy = "DX_I1"
          TmpString = Get_Field("quadalin.Devices", SDummy, DeviceNr, IsBUTDev, False)
          If IsBUTDev = True Then GoTo InvisibleControl

          BApIP = ip.LongToIP(valI(TmpString))

          If ar(DXI1_IDX) <> BApIP Then
            txtEdit(DXS3_IDX).Enabled = True
            xSetFocus(txtEdit(DXS3_IDX), False)
            TmpString = Format2(LG(405), "ok = " & BApIP)
            MsgBox1(TmpString, MsgBoxStyle.Exclamation, "")
            GoTo InvisibleControl
          End If

          SDummy = "DX_I2"
          TmpString = Get_Field("quadalin.Devices", SDummy, DeviceNr, IsBUTDev, False)
          If IsBUTDev = True Then GoTo InvisibleControl

          BApIP = ip.LongToIP(valI(TmpString))

          If ar(DXI2_IDX) <> BApIP Then
            txtEdit(16).Enabled = True
            xSetFocus(txtEdit(16), False)
            TmpString = Format2(LG(405), "ok = " & BApIP)
            MsgBox1(TmpString, MsgBoxStyle.Exclamation, "")
            GoTo InvisibleControl
          End If
        End If
      End If
    End If
ReadRESTOfInputData2:
    PRO_SetAES128Key("  ", Space(8), False)

    ' IsRS232IPConfig is True only while directconnectF is open, with the device number in its
    ' Tag. Otherwise conf_ipF opens offset from this form by DXI4_IDX (20) and 36.
    If Me.chkRS232IPConfig.CheckState = System.Windows.Forms.CheckState.Checked Then
      IsRS232IPConfig = True
      directconnectF.Tag = device.DeviceNr
      directconnectF.ShowDialog()
      DoEvents(False)
      directconnectF.Unload()
      IsRS232IPConfig = False

    Else
      conf_ipF.Tag = ""
      conf_ipF.Left = Me.Left + DXI4_IDX
      conf_ipF.Top = Me.Top + 36
      conf_ipF.Height = 385
      conf_ipF.ShowDialog()
      DoEvents(False)
      conf_ipF.Unload()
    End If
    ' The mask and gateway the module answered (or those the dialog started with).
    txtEdit(DXS3_IDX).Text = device.IP_SubnetMask
    txtEdit(16).Text = device.IP_Gateway

    ' A TheklaPara of length 46 after the dialog locks the four IP boxes. cbAK is enabled only if
    ' it was disabled, and for flag 4 only if a key came back.
    If Len(device.TheklaPara) = 46 Then
      txtEdit(5).Enabled = False
      txtEdit(6).Enabled = False
      txtEdit(DXS3_IDX).Enabled = False
      txtEdit(16).Enabled = False

      If cbAK.Enabled = False Then
        If device.ProgFlag = 4 Then
          If device.ProAESKey32 <> "" Then
            cbAK.Enabled = True
          End If
        Else
          cbAK.Enabled = True
        End If

        If cbAK.Enabled = True Then
          cbAK.BackColor = System.Drawing.SystemColors.Window
        End If
      End If
    End If

    ' Results move from device into ar, and the temporary TheklaPara and key are cleared so they
    ' do not carry into the next click. Because ar now equals the boxes, the next click passes the
    ' change check unless the user edits again.
    ar(DXC3_IDX) = device.TheklaPara
    device.TheklaPara = ""
    If device.ProgFlag = 4 Then
      If device.ProAESKey32 <> ar(DXC1_IDX) Then
        ar(DXC1_IDX) = device.ProAESKey32
      End If
      device.ProAESKey32 = ""
    End If
    device.IP_Adresse = txtEdit(5).Text
    ar(6) = txtEdit(5).Text
    ar(7) = txtEdit(6).Text
    ar(DXI1_IDX) = txtEdit(DXS3_IDX).Text
    ar(DXI2_IDX) = txtEdit(16).Text

InvisibleControl:
    If ip IsNot Nothing Then ip = Nothing
    Me.MousePointer = 0
    Exit Sub

Error_Renamed:
    ' The error is reported with the form name and handler name before cleanup.
    Display_ErrMsg(Err, Me.Name, "cmdConfigIPDevice_Click", "", False)
    Resume InvisibleControl
  End Sub

End Class
