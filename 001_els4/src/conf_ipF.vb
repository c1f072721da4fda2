Option Strict Off
Option Explicit On

''' <summary>
''' IP settings of a network module (the device in ELS_4.device, chosen in deviceF or
''' directconnectF) through sknetconf4: address (the device's as saved, shown read-only: the device
''' row keeps it), subnet mask and gateway are handed to NETCONF,
''' which configures the NetManager to send to the line's port server; its answer (TheklaPara,
''' PRO AES key, mask and gateway) is stored in the device row and goes back into ELS_4.device
''' for deviceF.
''' </summary>
Friend Class conf_ipF

    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    Public Sub Unload()
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    Private Sub conf_ipF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ipLG, maskLG, gateLG, LabelNrLG As String
        ipLG = "" : maskLG = "" : gateLG = "" : LabelNrLG = ""
        LINE1.Translate1IP(ipLG, maskLG, gateLG, LabelNrLG)
        Me.Text = LG(1303)
        lblIP.Text = ipLG & " :"
        lblMask.Text = maskLG & " :"
        lblGate.Text = gateLG & " :"
        lblDevice.Text = DEVICE1.Get_LeserName20(device.DeviceNr)
        txtIP.Text = device.IP_Adresse
        txtMask.Text = device.IP_SubnetMask
        txtGate.Text = device.IP_Gateway
        If txtMask.Text = "" Then txtMask.Text = "255.255.255.0"
        lblStatus.Text = ""
        cmdOk.Text = LG(1304)
        cmdEsc.Text = LG(10)
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim nc As New sknetconf4.NETCONF
        Dim ErrorCode, LabelNrI, AliveStatus, OnlineStatus As Integer
        Dim ip, mask, gate, TheklaPara, ProAESKey32, LabelNr As String
        Dim PSrvIP As String = "", PSrvPort As Integer, DbError As Boolean
        Dim ipFct As New IP_FCT

        If device.LineNr > 0 Then OnlineStatus = 2 Else OnlineStatus = 0
        Me.Cursor = Cursors.WaitCursor
        lblStatus.Text = LG(1305) & " ..."
        lblStatus.Refresh()
        If nc.Set_DeviceData(device.DeviceTyp.Value, device.DeviceSNr.Value, Trim(txtIP.Text), Trim(txtMask.Text), Trim(txtGate.Text), device.TheklaPara, device.ProAESKey32, device.ProgFlag, device.LineNr, OnlineStatus, ErrorCode) _
           AndAlso (Not LINE1.Get_LineIPData(device.LineNr, device.ProgFlag, PSrvIP, PSrvPort, DbError) OrElse nc.Set_PSrvData(PSrvIP, PSrvPort, ErrorCode)) _
           AndAlso nc.NetManagerConfig(ErrorCode) Then
            ip = "" : mask = "" : gate = "" : TheklaPara = "" : ProAESKey32 = "" : LabelNr = ""
            If nc.Get_DeviceData(device.DeviceTyp.Value, device.DeviceSNr.Value, ip, mask, gate, TheklaPara, ProAESKey32, LabelNr, LabelNrI, AliveStatus, ErrorCode) Then
                device.TheklaPara = TheklaPara
                device.ProAESKey32 = ProAESKey32
                device.IP_SubnetMask = mask
                device.IP_Gateway = gate
                ' The row keeps what the module answered: the next configuration logs in with its key
                ' and offers its mask and gateway, the IP page shows its label number (DX_I3; a run
                ' with the stored key reads none and keeps the stored one).
                If Update_DeviceFeldX(device.DeviceTyp.Value, device.DeviceNr, "DX_C3", TheklaPara, LG(1303), bediener, True) _
                   AndAlso (device.ProgFlag <> 4 OrElse Update_DeviceFeldX(device.DeviceTyp.Value, device.DeviceNr, "DX_C1", ProAESKey32, LG(1303), bediener, True)) _
                   AndAlso Update_DeviceFeldX(device.DeviceTyp.Value, device.DeviceNr, "DX_I1", CStr(ipFct.IpToLong(mask)), LG(1303), bediener, True) _
                   AndAlso Update_DeviceFeldX(device.DeviceTyp.Value, device.DeviceNr, "DX_I2", CStr(ipFct.IpToLong(gate)), LG(1303), bediener, True) _
                   AndAlso (LabelNrI = 0 OrElse Update_DeviceFeldX(device.DeviceTyp.Value, device.DeviceNr, "DX_I3", CStr(LabelNrI), LG(1303), bediener, True)) _
                   AndAlso Update_DeviceAenderung(device.DeviceTyp.Value, CStr(device.DeviceNr), "", bediener, -1, True) Then
                    Me.Cursor = Cursors.Default
                    UnloadMode = CONSTS.UnloadModeEnum.ulOk
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    Exit Sub
                End If
            End If
        End If
        Me.Cursor = Cursors.Default
        lblStatus.Text = using1I(LG(1306), ErrorCode)
        BeepZ()
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

End Class
