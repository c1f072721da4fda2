Partial Friend Class deviceF
    Inherits System.Windows.Forms.Form
#Region "loaddevice"
    Private Sub deviceF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If deviceF_loaded Then Exit Sub
        deviceF_loaded = True
        UnloadMode = UnloadModeEnum.ulLoading

        Call CenterToParent()

        Text = ELS4_INFO & LG(203)
        IPF = New IP_FCT()
        ZuoDev = Nothing
        ZuoDev.Initialize()
        deviceX = Nothing
        If directconnectF_active Then
            Text = Format2(Text, LG(1281))
        End If

        Frame1.Text = ""
        Frame2.Text = ""
        lblAction.Text = ""
        lblChanged.Text = LG(117) & " :" & vbNewLine & LG(118) & " :"
        lblLastChanged.Text = ""

        lblEdit(0).Text = LG(204) & " :"
        lblEdit(1).Text = LG(120) & " :"
        lblEdit(2).Text = LG(205) & " :"
        lblEdit(2).Tag = lblEdit(2).Text
        lblEdit(3).Text = LG(206) & " :"
        lblEdit(3).Tag = lblEdit(3).Text
        lblEdit(4).Text = ""
        lblEdit(5).Text = ""
        lblEdit(6).Text = ""
        lblEdit(7).Text = ""
        lblEdit(8).Text = LG(209) & " :"  '"Gobuschnr:"
        lblEdit(9).Text = LG(210) & " :"   '"Aufzüge:"

        lblEdit(MTRA_IDX).Text = LG(211) & " :"   '"MTR-A-Nr.:"
        lblEdit(FTKL_IDX).Text = LG(212) & " :"  '"Feiertagskl.:"
        lblEdit(DXS0_IDX).Text = LG(213) & " :"  '"Zugang"
        lblEdit(DXS1_IDX).Text = LG(214) & " :"  '"Ausgang"
        lblEdit(14).Text = LG(215) & " :"
        lblEdit(DXS3_IDX).Text = LG(216) & " :"   '"Freigabe-Kl.5 :"
        lblEdit(DXS3_IDX).Tag = lblEdit(DXS3_IDX).Text
        lblEdit(16).Text = LG(217) & " :"
        lblEdit(DXI1_IDX).Text = LG(218) & " :"
        lblEdit(DXI2_IDX).Text = LG(219) & " :"
        lblEdit(DXI3_IDX).Text = LG(220) & " :"
        lblEdit(DXI3_IDX).Tag = lblEdit(DXI3_IDX).Text
        lblEdit(DXI4_IDX).Text = LG(221) & " :"
        lblEdit(DXD1_IDX).Text = LG(222) & " :"
        lblEdit(DXD2_IDX).Text = LG(223) & " :"
        lblEdit(DXT1_IDX).Text = LG(224) & " :"
        lblEdit(DXT2_IDX).Text = LG(119) & " :"
        lblEdit(DXC1_IDX).Text = SekPkt
        lblEdit(DXC2_IDX).Text = SekPkt
        lblEdit(DXC3_IDX).Text = SekPkt
        lblEdit(DXC4_IDX).Text = SekPkt

        lblEdit(STAT_IDX).Text = Format2(leser, LG(226)) & " :"
        lblEdit(STAT_IDX).Tag = lblEdit(STAT_IDX).Text
        lblEdit(ZE_B_IDX).Text = LG(227) & " :"
        Dim i As Short
        For i = 0 To 4
            txtEdit(8 + i).Enabled = False
            txtEdit(8 + i).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
        Next i
        lblEdit(Z_BD_IDX).Text = LG(981) & " :" '"ZE/BD"
        ToolTip1.SetToolTip(txtEdit(DXS1_IDX), " " & LG(982) & " ") '" ZE/BD: Zeitbauds. 2:400 - 9600 / 3:2400 - 115200 Baud "
        lblEdit(SP_L_IDX).Text = LG(983) '"Spurlänge:"
        ToolTip1.SetToolTip(cbALen, " " & LG(984) & " ") '"Länge des Ausgangsfeldes linke Spur für Leserdaten in der Navision Schnittstelle"
        ToolTip1.SetToolTip(cbILen, " " & LG(985) & " ") '"Anzahl der max Zeichen (Anwesenheit) vom Ausgabebereich Ausweisnr Linke Spur Navision"

        cbALen.Items.Add(CStr(DXC3_IDX))
        cbILen.Items.Add(CStr(MTRA_IDX))
        cbILen.Items.Add(CStr(DXS0_IDX))
        cbILen.Items.Add(CStr(DXS3_IDX))
        cbILen.Items.Add(CStr(DXI1_IDX))
        cbILen.Items.Add(CStr(DXI4_IDX))
        cbILen.Items.Add(CStr(DXD2_IDX))
        cbILen.Items.Add(CStr(DXC1_IDX))
        cbILen.Items.Add(CStr(DXC3_IDX))
        For i = ZE_B_IDX To 170 Step 5
            cbALen.Items.Add(CStr(i))
            cbILen.Items.Add(CStr(i))
        Next i
        lblEdit(SP_E_IDX).Tag = LG(1190)  '"Sprachdatei:"
        lblEdit(SP_E_IDX).Text = CStr(lblEdit(SP_E_IDX).Tag) & " :"
        Call FEIERTAG1.Get_FTagKalender_cb(cbFTagKalender)
        Height += DXT2_IDX
        TabX.Top = TabX.Top + DXT2_IDX

        lblEdit(SP_E_IDX).Left = lblEdit(Z_BD_IDX).Left
        lblEdit(SP_E_IDX).Top = lblEdit(Z_BD_IDX).Top + DXT2_IDX
        lblEdit(SP_E_IDX).Width = lblEdit(Z_BD_IDX).Width
        lblEdit(SP_E_IDX).Height = ZE_B_IDX
        cbFTagKalender.Left = txtEdit(DXS1_IDX).Left
        cbFTagKalender.Top = txtEdit(DXS1_IDX).Top + DXT2_IDX
        cbFTagKalender.Width = txtEdit(2).Width
        txtEdit(14).Left = cbFTagKalender.Left
        txtEdit(14).Top = cbFTagKalender.Top
        txtEdit(14).Width = txtEdit(2).Width
        txtEdit(14).Visible = False
        lblEdit(AEAM_IDX).Text = LG(1246) & " :"
        lblEdit(AEVO_IDX).Text = LG(1247) & " :" & vbNewLine & "(" & using1I(LG(1248), 1) & ")" & Space(MTRA_IDX)
        For i = 1 To DXC1_IDX
            cbGoTime.Items.Add(i & " " & SekPkt)
            cbOutOfField.Items.Add(i & " " & SekPkt)
        Next i

        lblEdit(36).Tag = LG(1300)
        lblEdit(37).Tag = LG(1301)
        lblEdit(38).Tag = LG(1302)
        lblEdit(39).Tag = ""
        lblEdit(36).Text = CStr(lblEdit(36).Tag) & " :"
        lblEdit(37).Text = CStr(lblEdit(37).Tag) & " :"
        lblEdit(38).Text = CStr(lblEdit(38).Tag) & " :"
        lblEdit(39).Text = CStr(lblEdit(39).Tag)

        cmdConfigIPDevice.Text = LG(494) & " - " & LG(1299)
        chkRS232IPConfig.Tag = LG(494) '"Offline"
        chkRS232IPConfig.Text = CStr(chkRS232IPConfig.Tag) & " >>> RS232"


        _TabX_Prop.Text = RemoveShortCut(LG(228)) '"Prop."
        _TabX_Hheld.Text = ""
        _TabX_Other.Text = ""
        _TabX_Switch.Text = RemoveShortCut(LG(229)) '"Steuerungen"
        _TabX_EreigSP.Text = RemoveShortCut(LG(230)) '"Ereigniss.-Steuer."
        _TabX_IP.Text = ""
        _TabX_Mndt.Text = RemoveShortCut(LG(232)) '"Mandant"
        TabX.TabPages.Remove(_TabX_Mndt)
        TabX.TabPages.Remove(_TabX_IP)
        TabX.TabPages.Remove(_TabX_EreigSP)
        TabX.TabPages.Remove(_TabX_Switch)
        TabX.TabPages.Remove(_TabX_Other)
        TabX.TabPages.Remove(_TabX_Hheld)


        lblOnlineCardread.Text = LG(792)
        lblOnlineCardread.Tag = lblOnlineCardread.Text
        For i = 1 To 4
            chkOnlineCardread(i - 1).Text = xTransponderDesc(i)
            chkOnlineCardread(i - 1).Tag = chkOnlineCardread(i - 1).Text
        Next i

        chkLPMode.Text = LG(1449) & " :"
        chkLPMode.Left = lblEdit(DXT2_IDX).Left
        chkLPMode.Top = lblEdit(DXT2_IDX).Top + DXI4_IDX
        lblOfficeZE.Text = Format2(LG(1556), LG(119)) & " :"
        lblOfficeZE.Top = txtOfficeZE.Top + 3
        lblBattDepassiv.Text = ""
        lblBattDepassiv.Left = lblEdit(DXT1_IDX).Left
        lblBattDepassiv.Top = lblEdit(DXT1_IDX).Top
        ToolTip1.SetToolTip(lblBattDepassiv, TTText(LG(1551)))
        cbBattDepassiv.Left = txtEdit(FTKL_IDX).Left
        cbBattDepassiv.Top = txtEdit(FTKL_IDX).Top + 2
        cbBattDepassiv.Items.Add("---")
        cbBattDepassiv.Items.Add("#1")
        cbBattDepassiv.Items.Add("#2")
        cbBattDepassiv.Items.Add("#3")
        cbBattDepassiv.Items.Add("#4")


        chkEventGroup(0).Text = LG(233) '"Notruf"
        chkEventGroup(1).Text = LG(234) '"Frei-/Sperrzeit"
        chkEventGroup(2).Text = LG(235) '"Verschlüsselung"
        chkEventGroup(3).Text = LG(236) '"Wartung"
        chkEventGroup(4).Text = LG(237) '"Zutrittskontrolle"

        If ShowMandant Then Call MANDANT1.Get_Mandanten_cb(-1, 0, cbMandant)

        For i = 0 To 14
            txtEdit(i).Text = ""
        Next i

        lstDevice.Width = cbHandheld.Width

        tsmZuo_Insert.Text = RemoveShortCut(LG(DXD2_IDX)) ' "hinzufügen"
        tsmZuo_Delete.Text = RemoveShortCut(LG(DXC3_IDX)) '"entfernen"

        xtable = "quadalin.Devices"
        xview = "quadalin.VDevices"
        DisplayIPSettings = (SearchIniString(ELS4_Inifile, "Settings", Display_IPSettings, "@") = "1")

        Dim s As String


        Dim b As Button = Me.cmdTrsProg
        b.Left = Me.cmdGetCard.Left
        b.Width = Me.cmdGetCard.Width
        b.Visible = False
        If PRO_TRSMODE_INTELLIGENT Then
            b.Top = Me.cmdGetCard.Top - 42
            b.Height = Me.cmdGetCard.Height + 14

            s = LG(1383) & " ..." & vbNewLine
            s &= LG(1381) & " ..."
            b.Text = s
            s = TTText(LG(1384))
            ToolTip1.SetToolTip(Me.cmdTrsProg, s)
        Else
            b.Top = Me.cmdGetCard.Top - DXC4_IDX
            b.Height = Me.cmdGetCard.Height
            b.Text = LG(1382) & " ..."
            ToolTip1.SetToolTip(Me.cmdTrsProg, TTText(LG(1385)))
        End If
        b = Nothing

        cmdGetCard.Text = LG(242) & " ..."
        cmdGetCard.Tag = cmdGetCard.Text
        cmdOpenDoor.Text = LG(238)
        cmdOpenDoor.Tag = cmdOpenDoor.Text
        cmdGetVersion.Text = ""
        cmdGetDateTime.Text = LG(240) '"Geräte-Datum/Uhrzeit lesen"
        cmdSetDateTime.Text = LG(241) '"Geräte-Datum/Uhrzeit einstellen"
        cmdConfZMLE.Text = ".........."
        cmdSetHhNull.Text = LG(243) & " ..."   '"Handheld auf Null setzen"
        cmdGetDevices.Text = LG(244) & " ..." '"Geräte aus der Datenbank auslesen"
        cmdLoadSPS.Text = LG(245) '"Lade Softwaremodul"
        cmdConfigSPS.Text = LG(246)
        cmdConfigTTyp2.Text = LG(793) '"Transpondertyp Konfiguration ändern"
        cmdConfigTTyp2.Tag = cmdConfigTTyp2.Text
        cmdOk.Text = LG(97)
        cmdEsc.Text = LG(MTRA_IDX)
        cbAK.Items.Add(LG(248))
        cbAK.Items.Add(LG(249))


        cbHandheld.Visible = False
        lstDevice.Visible = False
        DisplayIPSettings = (SearchIniString(ELS4_Inifile, "Settings", Display_IPSettings, "@") = "1")
        If Not DisplayIPSettings Then DisplayIPSettings = ELSLINE_ONLINE2

        DeviceKomGeh = (SearchIniString(ELS4_Inifile, "Settings", "Device_KomGeh", "@") = "1")
        If KOMGEH Or DeviceKomGeh Then Call DEVICE1.Get_KomGeh_cb(cbKomGeh, DeviceKomGeh)

        ButShortDistanceOk = (SearchIniString(ELS4_Inifile, "Settings", Butler_ShortDistance, "@") = "1")

        RFIOImage = cmdRFIO.Image
        cmdRFIO.Text = ".........."
        cmdOk.Tag = "ok"

        HelpContextID = 4210

    End Sub
    Private Sub deviceF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If Not DO_DEBUGMODE Then On Error Resume Next
        If MousePointer = FTKL_IDX Then
            e.Cancel = True
            Exit Sub
        End If
        Deactivating = True : pic.Image = Nothing : lblAction.Text = ""
        lblLastChanged.Text = ""
        Dim i As Short
        If System.Drawing.ColorTranslator.ToOle(txtEdit(1).BackColor) = 12648447 Then
            txtEdit(1).Enabled = True
            txtEdit(7).Enabled = True
            txtEdit(5).Enabled = True

            txtEdit(6).Enabled = True
            txtEdit(DXS3_IDX).Enabled = True
            txtEdit(16).Enabled = True
            txtEdit(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            txtEdit(7).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            txtEdit(5).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)

            txtEdit(6).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            txtEdit(DXS3_IDX).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            txtEdit(16).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)


            txtEdit(DXS1_IDX).Enabled = True
            cbALen.Enabled = False
            cbILen.Enabled = False
            txtEdit(DXS1_IDX).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            cbALen.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            cbILen.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            cbFTagKalender.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            lstDevice.BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)

            chkLPMode.Enabled = True

            cbSPSConfig.Enabled = True
            cbSPSConfig.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)

            For i = 1 To 4
                chkOnlineCardread(i - 1).Enabled = True
                chkOnlineCardread(i - 1).BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            Next i

            cbGoTime.Enabled = True
            cbOutOfField.Enabled = True

            chkShortDistance.Enabled = True
            chkShortDistance.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

            For i = 0 To 4
                chkEventGroup(i).Enabled = True
                chkEventGroup(i).BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            Next i

            lstSpEreig.Enabled = True
            lstSpEreig.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)

            cmdConfigIPDevice.Enabled = True
            chkRS232IPConfig.Enabled = True
            cbIPDevice.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            cbIPDevice.Enabled = True

            cmdOk.Enabled = True
            cmdOk.Tag = "ok"
        End If
        For i = 0 To 14
            txtEdit(i).Text = ""
        Next i
        cbALen.SelectedIndex = -1
        cbILen.SelectedIndex = -1


        lblEdit(SP_E_IDX).Visible = False
        cbFTagKalender.Enabled = True
        cbFTagKalender.SelectedIndex = -1
        cbFTagKalender.Visible = False
        txtEdit(14).Visible = False

        lstDevice.ToolTipText = ""
        ToolTip1.SetToolTip(lstDevice, "")
        lstDevice.ContextMenuStrip = Nothing

        cbAK.SelectedIndex = -1
        lblEdit(6).Text = ""
        lblEdit(7).Text = ""
        cbHandheld.Visible = False
        lstDevice.Visible = False

        cbMandant.SelectedIndex = -1
        cbHandheld.SelectedIndex = -1
        Call lstDevice.Clear()

        cmdOpenDoor.Visible = False
        cmdSetHhNull.Visible = False
        cmdTrsProg.Visible = False
        cmdGetCard.Visible = False
        GetCardVisible = False
        cmdGetDevices.Visible = False
        cmdConfZMLE.Visible = False
        cmdLoadSPS.Visible = False
        For i = 1 To 4
            chkOnlineCardread(i - 1).CheckState = System.Windows.Forms.CheckState.Unchecked
        Next i
        lblEdit(AEAM_IDX).Visible = False
        lblEdit(AEVO_IDX).Visible = False
        cbGoTime.Visible = False
        cbOutOfField.Visible = False
        cbGoTime.SelectedIndex = -1
        cbOutOfField.SelectedIndex = -1
        cbBattDepassiv.SelectedIndex = -1
        For i = 1 To 5
            chkEventGroup(i - 1).CheckState = System.Windows.Forms.CheckState.Unchecked
        Next i
        Call lstSpEreig.Items.Clear()

        cbMandant.Enabled = True
        'removing tabs
        Do While TabX.TabPages.Count > 1
            TabX.TabPages.RemoveAt(1)
        Loop
        If EditSerialNrEnabled Then
            lblEdit(2).Text = CStr(lblEdit(2).Tag)
            txtEdit(2).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtEdit(2).ReadOnly = True
            txtEdit(2).TabStop = False
            txtEdit(2).MaxLength = 0
            CType(txtEdit(2), skctrl4.ctrl_txt).HexLength = 0
            CType(txtEdit(2), skctrl4.ctrl_txt).KeyCheck = 0
        End If
        Erase ar
        OemReadTrsMsgDone = False
        cmdConfZMLE.Text = ".........."
        chkLPMode.Visible = False
        cmdRFIO.Visible = False
        picSF.Visible = False
        lblOfficeZE.Visible = False
        txtOfficeZE.Visible = False
        txtOfficeZE.Text = ""
        lblBattDepassiv.Visible = False
        cbBattDepassiv.Visible = False
        cbBattDepassiv.SelectedIndex = -1

        Deactivating = False
        If UnloadMode = UnloadModeEnum.ulUser Then Call StartUnloadTimer()
    End Sub
    Private Sub deviceF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        deviceF_loaded = False
    End Sub
#End Region
    Private Sub lblEdit_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblEdit.DoubleClick
        Dim no_rights As Boolean
        Dim Index As Short = lblEdit.GetIndex(sender)

        If Index = 2 Then 'Seriennummer
            If DeviceHistoryOk Then
                device.DeviceTyp.Value = ar(2)
                device.DeviceSNr.Value = ar(4)
                Dim xdeviceID As String = ar(2) & "." & ar(4)
                Dim devtypdesc As String = Get_DeviceTypDesc(device.DeviceTyp.Value, no_rights)
                If no_rights Then Exit Sub

                xxxhistoryF.Activate()
                xxxhistoryF.lblInfo.Tag = using2S(LG(1018), devtypdesc, Format2(xdeviceID, ar(5)))
                xxxhistoryF.Tag = "2" 'Type device

                xxxhistoryF.ShowDialog()
                Call DoEvents(False)
                xxxhistoryF.Unload()
            End If
        End If
    End Sub
    Private Sub lstDevice_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDevice.Enter
        If Not (TabX.TabPages(TabX.SelectedIndex).Name = _TabX_Hheld.Name) Then System.Windows.Forms.SendKeys.SendWait("{Tab}")
    End Sub
    Private Sub lstDevice_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstDevice.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Insert Then
            If Not (lstDevice.ToolTipText = "") Then
                menuSEL.Value = "1"
                Call tsmZuo_Insert_Click(tsmZuo_Insert, New System.EventArgs)
            End If
        ElseIf e.KeyCode = System.Windows.Forms.Keys.Delete Then
            If Not (lstDevice.ToolTipText = "") Then
                If lstDevice.SelectedItems.Count > 0 Then
                    menuSEL.Value = "1"
                    Call tsmZuo_Delete_Click(tsmZuo_Delete, New System.EventArgs)
                Else
                    Call BeepZ()
                End If
            End If
        End If
    End Sub
    Private Sub lstDevice_MouseDownX(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer) Handles lstDevice.MouseDownX
        If Button = 2 And Shift = 0 Then 'right button

            tsmZuo_Insert.Visible = True
            tsmZuo_Insert.Enabled = (ZUGRIFFSRECHT(2) And 4) > 0
            tsmZuo_Delete.Enabled = device.DeviceNr > 0 And lstDevice.SelectedItems.Count > 0 And (ZUGRIFFSRECHT(2) And 8) > 0
            menuSEL.Value = "1"

        End If
    End Sub

End Class
