Option Strict Off
Option Explicit On

' The deviceF members its other files call and none held: the device flags read by their short
' names (kept in deviceX), the assignment lists, the SPS and I/O configuration pages, the
' transponder-type byte DX_S1 and the version query.
Partial Friend Class deviceF

    ' set while chkX_CheckStateChanged clears the partner boxes itself
    Private ai As Boolean

    ' Buttons_Enable compares the number field with the stored number
    Private Const DLG_TYP_IDX As Integer = 0
    Private Const DX0_IDX As Integer = DXNR_IDX
    Private Const XG0_NR_IDX As Integer = 0
    Private Const DX1_IDX As Integer = DXNR_IDX

    Private ReadOnly Property IsZuoDevice() As Boolean
        Get
            Return deviceX.IsZuoDevice
        End Get
    End Property

    Private ReadOnly Property IsModemDevice() As Boolean
        Get
            Return deviceX.IsModemDevice
        End Get
    End Property

    Private ReadOnly Property IsProgramer() As Boolean
        Get
            Return deviceX.IsProgramer
        End Get
    End Property

    ''' <summary>
    ''' The mandant chosen in cbMandant, or the device's own when FromDevice is set.
    ''' </summary>
    Private Function Selected_MandantNr(ByVal FromDevice As Boolean) As Integer
        If FromDevice Or cbMandant.SelectedIndex < 0 Then Return DeviceMandant
        Return Compatibility.VB6.GetItemData(cbMandant, cbMandant.SelectedIndex)
    End Function

    ''' <summary>
    ''' Lists in lstDevice the devices assigned to this programmer, modem or area.
    ''' </summary>
    Private Sub Get_Zugeordnete_Geraete(ByVal FromDevice As Boolean)
        HANDHELD1.Get_Zuo_Devices_lstM(Selected_MandantNr(FromDevice), ELS_4.device.DeviceNr, lstDevice)
    End Sub

    ''' <summary>
    ''' Reads the programmer, modem or area this device is assigned to (ZuoDev) and offers them
    ''' all in cbHandheld.
    ''' </summary>
    Private Sub Get_ZuoDevices()
        Dim DbError As Boolean
        Dim TypeSelect As String
        HANDHELD1.Get_Device_Zuordnung(ELS_4.device.DeviceNr, ZuoDev, DbError)
        If DbError Then Exit Sub
        If ELS_4.USE_AREA_ZUO Then
            TypeSelect = "'04','05','06','07','08','09','0A','0B','0E','31','FF'"
        Else
            TypeSelect = "'04','05','06','07','08','09','0A','0B','0E','31'"
        End If
        HANDHELD1.Get_ZuoDevs_cb(Selected_MandantNr(False), DeviceMandant, ZuoDev.DeviceNr, TypeSelect, cbHandheld)
    End Sub

    ''' <summary>
    ''' The stored SPS configurations of this device type in cbSPSConfig, this device's selected
    ''' and its page loaded; with none selected the page is cleared (configuration 0).
    ''' </summary>
    Private Sub Get_SPS_Config()
        Dim DbError As Boolean
        SPS_ConfigNr = SPS1.Get_SPS_ConfigNr(ELS_4.device.DeviceTyp.Value, ELS_4.device.DeviceNr, DbError)
        If DbError Then Exit Sub
        SPS1.Get_SPS_Config_cb(ELS_4.device.DeviceTyp.Value, SPS_ConfigNr, cbSPSConfig)
        SPS1.Get_SPS_Config_deviceF(ELS_4.device.DeviceTyp.Value, If(cbSPSConfig.SelectedIndex >= 0, Compatibility.VB6.GetItemData(cbSPSConfig, cbSPSConfig.SelectedIndex), 0), SPS_ConfigNr, ELS_4.device.DeviceNr)
    End Sub

    ''' <summary>
    ''' Saves a changed SPS selection or parameter (MFS, OEM, ACM); PTG and PRO keep their I/O
    ''' configuration in the device record. SPS_changed tells whether anything was written. With no
    ''' configuration chosen in cbSPSConfig (none loaded yet) there is nothing to check.
    ''' </summary>
    Private Function Check_SPS_Config(ByRef SPS_changed As Boolean) As Boolean
        Dim zx(4) As Integer
        SPS_changed = False
        If Not (IsMfsDevice Or IsOemDevice Or IsAcmDevice) Or cbSPSConfig.SelectedIndex < 0 Then Return True
        Check_SPS_Config = SPS1.Check_SPS_Config_deviceF(ELS_4.device.DeviceTyp.Value, SPS_ConfigNr, zx, SPS_changed)
    End Function

    ''' <summary>
    ''' The PTG page; cbSPSConfig (hidden) gets the one entry Steuerung konfigurieren asks for.
    ''' </summary>
    Private Sub Get_PTG_IO_Config()
        SPS1.Get_PTG_IO_Config_deviceF(ar(DXC1_IDX))
        cbSPSConfig.Items.Clear()
        cbSPSConfig.Items.Add(ELS_4.LG(494))
        cbSPSConfig.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The Pro page with the fields Check_PRO_IO_Config8_deviceF reads back, each Tag the value
    ''' loaded: cbSPSConfig the alarm relay mode (DX_I4's first byte; a BSL keeps modes 3 and 4,
    ''' office time, at places 2 and 3), chkLPMode its last byte (2), a BSL's office time zone
    ''' (DXOD_S2), the others' battery parameter set (DXOD_S1 0-3 as #1-#4, else ---).
    ''' </summary>
    Private Sub Get_PRO_IO_Config()
        Dim x8 As String = hex0(valI(ar(DXI4_IDX)), 8)
        Dim m As Integer = valHexStrI(Mid(x8, 1, 2))
        Dim s As String = ""
        ' DX_S4 and DX_I4 are numbers; the page reads their hex digits, as Config_PRO_IO sends them.
        SPS1.Get_PRO_IO_Config_deviceF(IsProBSDevice, hex0(valI(ar(DXS4_IDX)), 4), x8)
        cbSPSConfig.Items.Clear()
        For Each t As String In If(IsBslDevice, {"0", "1", "3", "4"}, {"0", "1", "2", "3"})
            cbSPSConfig.Items.Add(t)
        Next
        cbSPSConfig.SelectedIndex = cbSPSConfig.Items.IndexOf(CStr(m))
        CType(cbSPSConfig, Control).Tag = CStr(cbSPSConfig.SelectedIndex)
        lblEdit(FTKL_IDX).Text = ELS_4.LG(1172) & " :"
        lblEdit(FTKL_IDX).Visible = True
        cbSPSConfig.Visible = True
        chkLPMode.Checked = (Mid(x8, 7, 2) = "02")
        chkLPMode.Tag = CStr(ELS4_FCT.CBoolToAbsI(chkLPMode.Checked) * 2)
        chkLPMode.Visible = True
        If IsBslDevice Then
            If Not DEVICE1.Get_DeviceOtherData(ELS_4.device.DeviceNr, 200, "DXOD_S2", s, "32") Then Exit Sub
            txtOfficeZE.Text = s
            CType(txtOfficeZE, Control).Tag = s
            lblOfficeZE.Visible = (m = 3 Or m = 4)
            txtOfficeZE.Visible = (m = 3 Or m = 4)
        Else
            If Not DEVICE1.Get_DeviceOtherData(ELS_4.device.DeviceNr, 200, "DXOD_S1", s, "0") Then Exit Sub
            m = valI(s)
            cbBattDepassiv.SelectedIndex = If(m >= 0 And m <= 3, m + 1, 0)
            CType(cbBattDepassiv, Control).Tag = CStr(cbBattDepassiv.SelectedIndex)
            lblBattDepassiv.Visible = True
            cbBattDepassiv.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' DX_S1 from the card-read boxes (bits 1, 4, 16, 64, as deviceF.10 shows them) and, for
    ''' type 16, the short reading range (&amp;H80).
    ''' </summary>
    Private Function Build_tTyp2() As Integer
        Dim T, r As Integer
        For T = 1 To 4
            If chkOnlineCardread(T - 1).CheckState = CheckState.Checked Then r = r Or (xBit(T - 1) * xBit(T - 1))
        Next T
        If ELS_4.device.DeviceTyp.Value = "16" AndAlso chkShortDistance.CheckState = CheckState.Checked Then r = r Or &H80
        Build_tTyp2 = r
    End Function

    ''' <summary>
    ''' The settings of a DX_S1 value as text: the captions of its boxes.
    ''' </summary>
    Private Function Build_tTyp2Einst(ByVal tTyp2 As Integer) As String
        Dim T As Integer
        Dim s As String = ""
        For T = 1 To 4
            If (tTyp2 And (xBit(T - 1) * xBit(T - 1))) > 0 Then s = AddByComma(s, chkOnlineCardread(T - 1).Text)
        Next T
        If (tTyp2 And &H80) = &H80 Then s = AddByComma(s, chkShortDistance.Text)
        If s = "" Then s = "-"
        Build_tTyp2Einst = s
    End Function

    ''' <summary>
    ''' Asks the device for its version ("Q") and shows the answer in the Firmware-Version field.
    ''' With the line (which takes no "Q" from here) a Pro RF device shows the battery state the
    ''' line server keeps, as its button ("... / Batterie ?") offers.
    ''' </summary>
    Private Sub Get_Version()
        Dim gx2 As String = ""
        txtEdit(3).Text = ""
        If Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), "Q", -1, 0, deviceX.IsProgramer, gx2) Then
            txtEdit(3).Text = " " & gx2
        End If
        If ELS_4.ELSLINE_ONLINE2 AndAlso IsProOnline Then DisplayBatteryStatus("")
    End Sub

End Class
