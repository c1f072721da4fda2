' Runs one of four actions on the devices selected in the main form's list els4F.lv2, using the
' option buttons set up in the load handler. On load, CheckItems_lv2 tallies the selected items by
' a two-character code in their names, and the result decides which buttons are enabled. OK turns
' the checked button into an index from 1 to 4 and passes it to Option_Devices_lv2, which asks for
' confirmation, calls ExecuteOption for each device and then sends follow-up commands.
' MousePointer doubles as a busy flag that the OK, Escape and closing handlers all check.
' RefreshNeeded is set by the actions and read by Escape to decide whether to refresh the main
' tree.
Option Strict Off
Option Explicit On


Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports skctrl4.ctrl_lv
Friend Class optiondeviceF
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Load sets this to ulLoading and Shown sets it back to ulUser. Unload sets ulUnload and
    ''' Escape sets ulCancel, each just before the form closes.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    ''' <summary>
    ''' Runs only after a successful load. It removes the buttons that were added at run time, from
    ''' the highest index down to 1. Button 0 is left in place because the load code never adds it.
    ''' </summary>
    Public Sub Unload()
        If FormLoaded = False Then Exit Sub
        Dim Index2 As Short
        For Index2 = 3 To 1 Step -1
            optDevice.Unload(Index2)
        Next Index2

        ' Set before Close so that the closing path can see this was a programmatic unload.
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub
    Private FormMousePtr As Integer
    ''' <summary>
    ''' A value other than 0 marks the form as busy: OK, Escape and FormClosing all refuse to act
    ''' while it is non-zero. Only 0, 11 and 13 map to cursors, and any other value raises error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0 '0 - Standard
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 '11 - Sanduhr
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 '13 - Pfeil und Sanduhr
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    VB.Err.Raise(5) 'Ungültiger Prozeduraufruf oder ungültiges Argument

            End Select
        End Set
    End Property
    Private RefreshNeeded As Boolean
    ''' <summary>
    ''' Counts the items selected in els4F.lv2 by characters 3 to 4 of each item's Name, then works
    ''' out which options are allowed. ok0 allows the first option, ok1 feeds the second and ok3
    ''' allows the fourth. If an AES check reports an abort through x, the sub exits early and the
    ''' ByRef flags keep the values the caller passed in.
    ''' </summary>
    Private Sub CheckItems_lv2(ByRef ok0 As Boolean, ByRef ok1 As Boolean, ByRef ok3 As Boolean)
        Dim Cnt, Cnt1, Cnt2, Cnt3 As Integer
        Dim Cnt4, Cnt5, Cnt6, Cnt7 As Integer
        Dim Cnt23, Cnt24 As Integer
        Dim x As Boolean
        Dim SearchKopf As Boolean
        Dim Online_Frei As Boolean
        Dim Index As Integer
        Dim szItem As ListViewItem
        Dim Zentrale As String
        Dim Ok_geraet_HX As Boolean
        Dim Ok_geraet_MX As Boolean

        Index = 0
        ' Index is always 0, so this loops over every selected item.
        For Cnt1 = Index To els4F.lv2.SelectCount - 1
            szItem = els4F.lv2.SelectedItems(Cnt1)
            Zentrale = Mid(szItem.Name, 3, 2)
            Select Case Zentrale
                ' Items with these codes are counted only in Cnt5 and jump past the online AES
                ' check. Any Cnt5 item blocks ok0 and, through it, ok3.
                Case "04", "05", "06", "07", "08", "09"
                    incrI(Cnt5, 1)
                    GoTo NextCnt
                Case "0A", "0B"
                    incrI(Cnt2, 1)
                Case "0E", "31", "33", "35", "3D"
                    incrI(Cnt4, 1)
                Case "14"
                    incrI(Cnt6, 1)
                    incrI(Cnt, 1)
                Case "15"
                    incrI(Cnt7, 1)
                    incrI(Cnt, 1)
                Case "16"
                    incrI(Cnt3, 1)
                    incrI(Cnt, 1)
                Case "32", "34", "36", "3C", "3E", "3F"
                    incrI(Cnt23, 1)
                    incrI(Cnt, 1)
                Case "20", "21", "40", "41", "42", "49", "4D"
                    ' Online_Frei becomes True for these codes whenever ELSLINE_ONLINE2 is True.
                    ' Once it is True, the later AES checks are skipped for the remaining items.
                    Online_Frei = ELSLINE_ONLINE2
                    incrI(Cnt24, 1)
                    incrI(Cnt, 1)
                Case "22", "4B", "4F"
                    ' For these codes, a failed NetManager PRO check on the network key (the Name
                    ' from character 6 on) marks the selection as Online_Frei.
                    If ELSLINE_ONLINE2 = True Then
                        If Online_Frei = False Then
                            Dim fromnetkey As Integer
                            fromnetkey = valI(Mid(szItem.Name, 6))
                            Dim aes_ok As Boolean
                            aes_ok = AES_NetManager_PRO_OK(fromnetkey, x)
                            If x = True Then Exit Sub
                            If aes_ok = False Then Online_Frei = True
                        End If
                    End If
                    incrI(Cnt24, 1)
                    incrI(Cnt, 1)
                Case Else
                    incrI(Cnt, 1)
            End Select
            ' For the listed codes, Online_Frei is set only when the AES check fails and also
            ' reports SearchKopf. Some codes, such as "15" and "32", are counted above and can
            ' also pass through this check.
            If ELSLINE_ONLINE2 AndAlso Not Online_Frei Then
                Select Case Zentrale
                    Case "11", "12", "13", "15", "16", "18", "3F", "32", "34", "36", "3C", "3E"
                        Dim aes_ok As Boolean
                        Dim fromnetkey As Integer
                        fromnetkey = valI(Mid(szItem.Name, 6))
                        aes_ok = AES_NetManager_OK(fromnetkey, SearchKopf, x)
                        If x = True Then Exit Sub
                        If aes_ok = False Then
                            If SearchKopf = True Then Online_Frei = True
                        End If
                End Select
            End If
NextCnt:
        Next

        Dim SelStr As String
        ' The tree node name is tested by prefix; InStr returning 1 means it starts with the given
        ' text.
        SelStr = els4F.tv1.SelectedNode.Name
        Ok_geraet_HX = InStr(1, SelStr, "tvlv-geraet_HX_") = 1
        Ok_geraet_MX = InStr(1, SelStr, "tvlv-geraet_MX_") = 1
        ' ok0 needs at least one item counted in Cnt, no items in Cnt2, Cnt4 or Cnt5, a tree node
        ' that is neither HX nor MX, and no Online_Frei. Example: offline, two items coded "14"
        ' and "11" under a plain node gives Cnt=2, so ok0 and ok1 are True. Cnt6=1 then makes ok3
        ' False.
        ok0 = Cnt > 0
        If ok0 Then ok0 = Cnt2 = 0 And Cnt4 = 0 And Cnt5 = 0
        If ok0 Then ok0 = Not (Ok_geraet_HX Or Ok_geraet_MX Or Online_Frei)

        ok1 = Not (Ok_geraet_HX Or Ok_geraet_MX Or Online_Frei)

        ' ok3 also excludes any "14" item. If any item is counted in Cnt7, Cnt3, Cnt23 or Cnt24,
        ' ok3 further requires IRDongle2 to be 0.
        ok3 = ok0 And Cnt6 = 0
        If ok3 Then
            If (Cnt7 > 0 Or Cnt3 > 0 Or Cnt23 > 0 Or Cnt24 > 0) Then ok3 = IRDongle2 = 0
        End If
    End Sub
    ''' <summary>
    ''' Runs the action Index on one device, whose number is taken from the item Name from character
    ''' 6 on. It returns True only if the code reaches the end of the single-pass Do block; every
    ''' Exit Do path returns False. CancelDone is set when the user cancels the line selection, and
    ''' the caller uses it to stop its loop.
    ''' </summary>
    Private Function ExecuteOption(ByVal xItem As ListViewItem, ByVal Index As Short, ByVal CheckAk As Boolean, ByRef CancelDone As Boolean) As Boolean
        Dim xLineNr, xHauptLine, xReader As Integer
        Dim OnlineFreigegeben As Boolean
        Dim OrtString As String

        'Geräte-Aktion ausführen
        Dim DeviceRows(,) As String
        Dim xKey, InpStr, selstr, selstr1, xSelect, Selstr2 As String
        Dim devicenr, cond, maxflds, NrOfRows As Integer
        Dim rdOK, w1 As Boolean
        Dim ErrFound As Boolean
        Dim devicetyp As New CONSTS.ZuoDeviceType
        Dim IsOnlineDevice As Boolean
        devicetyp.Initialize()

        InpStr = ""
        devicenr = valI(Mid(xItem.Name, 6))

        selstr = "quadalin.VDevices"
        selstr1 = "DeviceTyp,DeviceSerienNr,LeserNr,TCP_HostAdresse,TCP_HostPort,Beschreibung,Status,MandantNr"
        Selstr2 = "where DeviceNr=" & devicenr
        xSelect = "" 'v3.0.880
        maxflds = 1
        cond = 8
        ' Room for one row of 8 fields. The code reads row 1 by column; column 7 is compared with
        ' "1" and "0" as a status.
        ReDim DeviceRows(maxflds, cond)
        rdOK = ReadXRowsXFields(selstr, selstr1, Selstr2, xSelect, cond, maxflds, DeviceRows, 100, NrOfRows, w1, 0, 0)
        ' The Do...Loop runs only once and serves as a block that Exit Do can leave early, so
        ' Erase below always runs.
        Do
            If Not rdOK Then
                Exit Do
            End If
            If NrOfRows = 0 Then
                MsgBoxDbg(using1S(LG(136), Selstr2), MsgBoxStyle.Exclamation, "") ' "Leseergebnis 0 für: " & Selstr2
                Exit Do
            End If
            ' When CheckAk is True, a device whose column 7 is not "1" is skipped and counts as a
            ' failure.
            If CheckAk Then
                If DeviceRows(1, 7) <> "1" Then
                    Exit Do
                End If
            End If
            'DeviceRows werden weiter unten geprüft
            If DeviceRows(1, 3) = "" Then
                OrtString = LG(169) & ": " & devicenr '"Netzwerk"
            Else
                OrtString = DeviceRows(1, 3)
            End If
            Dim szMsg As String
            szMsg = vbCrLf & using2S(LG(259), DeviceRows(1, 6), OrtString) 'v3.0.880
            'Is Online-Device ? (SQL-Online), (Modem-Online NICHT)

            '20200622 u3.06.050
            xReader = valI(DeviceRows(1, 8))
            Get_Device_Zuordnung(devicenr, devicetyp, ErrFound)
            If ErrFound Then Exit Do
            ' A modem or programmer device is not sent the online "TU" or "SZ" commands, even when
            ' the online line is up. It goes through the direct calls below instead.
            IsOnlineDevice = devicetyp.IsModem Or devicetyp.IsProgramer


            Select Case Index
                ' Option 1: if the status is "0", the device is first switched to status 1 on a
                ' line. The line is the stored one, or one the user picks when none is stored. A
                ' device with DeviceNr above 0 that is not an area is refused. Then R1 with "1" is
                ' sent.
                Case 1
                    'Eine Option lösen
                    'SQL ?
                    If DeviceRows(1, 7) = "0" Then
                        'bei Modem oder Programmer geht SQL nicht
                        If (devicetyp.DeviceNr > 0 And Not devicetyp.IsArea) Then
                            'Modem, Programmer, Area können nicht SQL-frei geschaltet werden ('20100706
                            If devicetyp.IsModem Then
                                '20200622 u3.06.050
                                MsgBox1(LG(814) + szMsg, MsgBoxStyle.Exclamation, "") 'LG(814=> "Modem, Programmer oder Area kann nicht SQL-frei geschaltet werden")
                                Exit Do
                            End If
                            MsgBox1(LG(260) + szMsg, MsgBoxStyle.Exclamation, "") 'LG(260=> "Modem/Programmer kann nicht SQL-frei geschaltet werden")
                            Exit Do
                        End If
                        xLineNr = Get_LineNr(devicenr, ErrFound) : If ErrFound Then Exit Do
                        If (xLineNr = 0) Then
                            'Line für SQL-Freischaltung auswählen
                            xLineNr = Select_LineNr(devicenr, "", "", ErrFound, CancelDone) : If (ErrFound Or CancelDone) Then Exit Do
                        End If

                        If Not SetDeviceStatus(xItem, devicenr, 1, xLineNr, bediener, xReader, False, False, OnlineFreigegeben) Then
                            MsgBox1(LG(261) + szMsg, MsgBoxStyle.Exclamation, "") 'LG(261=> "SQL-frei schalten nicht möglich")
                            Exit Do
                        End If
                        ' Without an online release, the function returns False and R1 is not
                        ' sent.
                        If OnlineFreigegeben = False Then Exit Do
                    End If
                    Send_OnlineCmd("R1", devicenr, 0, "1", True, 0, False)
                ' Option 2 sets status 0 with line -1 and sends R1 with "0" for the main line. The
                ' command is sent before the release check, so it goes out even when the function
                ' then returns False.
                Case 2
                    'SQL ?
                    xHauptLine = Get_LineNr(devicenr, ErrFound)
                    xLineNr = -1
                    'die ANDEREN löschen
                    If Not SetDeviceStatus(xItem, devicenr, 0, xLineNr, bediener, xReader, False, False, OnlineFreigegeben) Then
                        MsgBox1(LG(262) + szMsg, MsgBoxStyle.Exclamation, "") 'LG(262=> "SQL-Freigabe nicht löschen")
                        Exit Do
                    End If
                    Send_OnlineCmd("R1", devicenr, 0, "0", True, xHauptLine, False)
                    If OnlineFreigegeben = False Then Exit Do
                ' Option 3 opens the device, either with the online "TU" command or with a direct
                ' call to the device's host and port.
                Case 3
                    xKey = "M"
                    If ELSLINE_ONLINE2 And Not IsOnlineDevice Then
                        Send_OnlineCmd("TU", devicenr, 0, "null", True, 0, False)
                    Else
                        rdOK = OpenDoorOnline1(DeviceRows(1, 4), DeviceRows(1, 5), DeviceRows(1, 1), DeviceRows(1, 2), DeviceRows(1, 6))
                        If Not rdOK Then
                            MsgBox1(LG(192) + szMsg, MsgBoxStyle.Exclamation, "") 'Tür öffnen
                            Exit Do
                        End If
                    End If
                ' Any other index locks the device, either with the online "SZ" command or with a
                ' direct call using key "D".
                Case Else
                    xKey = "D" 'sperren/zurückstellen/deaktivieren
                    If ELSLINE_ONLINE2 And Not IsOnlineDevice Then
                        Send_OnlineCmd("SZ", devicenr, 0, "null", True, 0, False)
                    Else
                        If Not Send_DalbeVio(DeviceRows(1, 4), DeviceRows(1, 5), DeviceRows(1, 1), DeviceRows(1, 2), DeviceRows(1, 6), xKey, -1, 0, False, InpStr) Then
                            MsgBox1(LG(193) + szMsg, MsgBoxStyle.Exclamation, "") 'LG(193=> "Gerät nicht sperren/zurückstellen/aktivieren")
                            Exit Do
                        End If
                    End If
            End Select
            ExecuteOption = True
            Exit Do
        Loop
        Erase DeviceRows
    End Function
    ''' <summary>
    ''' Needs at least two selected items; with 0 or 1, it only beeps. AnywayDelete is passed as
    ''' CheckAk and is False only for option 1, so options 2 to 4 act only on devices whose status
    ''' column is "1".
    ''' </summary>
    Private Sub Option_Devices_lv2(ByVal lv2 As skctrl4.ctrl_lv, ByVal Index As Short)

        Dim szMsg As String
        Dim Cnt, xNr As Integer
        Dim GeheZuHauptmenue, AnywayDelete, HandyClosed, CancelDone As Boolean


        Select Case lv2.SelectCount
            Case 0, 1
                BeepZ()
                Exit Sub
            Case Else
                AnywayDelete = True
                Select Case Index
                    Case 1 'eintragen
                        szMsg = using1S(LG(263), els4F.lblTitle.Text)
                        AnywayDelete = False 'v3.0.877 "Uebernehmen_Next" not possible
                    Case 2 'löschen
                        szMsg = using1S(LG(264), els4F.lblTitle.Text)
                    Case 3 'öffnen
                        szMsg = using1S(LG(265), els4F.lblTitle.Text)
                    ' Index 0, which OK passes when no button is checked, also arrives here and
                    ' follows the lock path. That includes Prepare_Sommerzeit, whose failure ends
                    ' the sub before anything is asked.
                    Case Else 'sperren
                        'sommerzeit aktuallisieren: 
                        If Not Prepare_Sommerzeit() Then Exit Sub
                        szMsg = using1S(LG(266), els4F.lblTitle.Text)
                End Select

                ' DefaultButton2 makes No the default answer, so pressing Enter cancels.
                If MsgBox1(szMsg, MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then
                    Exit Sub
                End If

                ' HandyClosed records that at least one device succeeded, and GeheZuHauptmenue
                ' that at least one failed. A cancelled line selection stops the loop.
                For Cnt = 0 To lv2.SelectCount - 1
                    If ExecuteOption(lv2.SelectedItems(Cnt), Index, AnywayDelete, CancelDone) Then
                        HandyClosed = True
                    Else
                        GeheZuHauptmenue = True
                    End If
                    If CancelDone Then Exit For
                Next Cnt

                Select Case Index
                    Case 1, 2
                        ' After options 1 and 2, R1 is sent with device 0. With more than one
                        ' line, R3 is then sent for each selected device.
                        Send_OnlineCmd("R1", 0, 0, "null", True, 0, False)
                        If MultiLine And xLineCount > 1 Then '20190628
                            For Cnt = 0 To lv2.SelectCount - 1
                                xNr = valI(Mid(lv2.SelectedItems(Cnt).Name, 6))
                                Send_OnlineCmd("R3", xNr, 0, "null", True, 0, False)
                            Next Cnt
                        End If
                        ' A successful change marks the tree for refresh on Escape, except under
                        ' the HX and MX lists or an area device list.
                        If HandyClosed Then
                            Select Case els4F.lv1.lKey
                                Case "tvlv-geraet_HX"
                                Case "tvlv-geraet_MX"
                                Case Else
                                    If Not IsAreaDeviceList Then RefreshNeeded = True
                            End Select
                        End If
                    Case Else
                        ' The open and lock actions wait one second.
                        pause(1000)
                End Select


                ' Options 2 to 4 show a message for a mixed result (LG 267/268) and another when
                ' no device succeeded (LG 269/270). Nothing is shown when every device succeeded.
                If AnywayDelete Then 'v3.0.877
                    If HandyClosed Then
                        If GeheZuHauptmenue Then
                            szMsg = LG(267) & vbCrLf 'v3.0.875
                            szMsg = szMsg & LG(268) 'v3.0.868 Dialog 7
                            MsgBox1(szMsg, MsgBoxStyle.Information, "")
                        End If
                    Else
                        szMsg = LG(269) & vbCrLf 'v3.0.875
                        szMsg = szMsg & LG(270) 'v3.0.868 Dialog 7
                        MsgBox1(szMsg, MsgBoxStyle.Information, "")
                    End If
                End If
        End Select

    End Sub
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        ' While busy, DialogResult None keeps the form open.
        If MousePointer <> 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        ' Refreshes the main tree only if an action changed a device status during this session.
        If RefreshNeeded Then els4F.Refresh_tv1(False, True, False)
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
	
	''' <summary>
	''' The wait cursor also works as a re-entry guard for the whole run and is reset to 0 only
	''' after Option_Devices_lv2 returns.
	''' </summary>
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim Opt, SelOpt As Short
        If MousePointer <> 0 Then Exit Sub
        MousePointer = 11

        'UPGRADE_WARNING: Untergrenze des ersten For...Next-Schleifenindex 'Opt' wurde von 1 auf 0 geändert. Klicken Sie hier für weitere Informationen.
        For Opt = 0 To 3
            ' If no button is checked, SelOpt keeps 0. Option_Devices_lv2 counts the buttons from 1.
            If optDevice.Item(Opt).Checked = True Then
                ' Buttons 0 to 3 map to option indexes 1 to 4.
                SelOpt = Opt + 1
                Exit For
            End If
        Next Opt
        Option_Devices_lv2(els4F.lv2, SelOpt)
        MousePointer = 0

    End Sub
	
	Private Sub optiondeviceF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Only an unmodified F1 opens help, with context 0.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
        Select Case eventArgs.KeyCode
            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(0)
        End Select
	End Sub
    Private Sub optiondeviceF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    ''' <summary>
    ''' Makes the load code run once per instance and lets Unload act only on a loaded form.
    ''' Disposed clears it.
    ''' </summary>
    Private FormLoaded As Boolean

    ''' <summary>
    ''' Adds buttons 1 to 3, each placed 24 below the one before. It then sets their texts, enables
    ''' them from CheckItems_lv2 and checks the first enabled one.
    ''' </summary>
    Private Sub optiondeviceF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim Opt As Short
        'Optionen eintragen
        If FormLoaded Then Exit Sub
        FormLoaded = True

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        Me.CenterToParent()
        Me.Text = ELS4_INFO & LG(203) 'Geräte-Optionen
        frmOption.Text = LG(271) 'optionen

        For Opt = 1 To 3
            optDevice.Load(Opt)
            optDevice.Item(Index:=Opt).Top = optDevice.Item(Index:=Opt - 1).Top + 24
            optDevice.Item(Index:=Opt).Visible = True
        Next Opt

        optDevice.Item(Index:=0).Text = LG(272) 'freischalten
        optDevice.Item(Index:=1).Text = LG(273) 'löschen
        optDevice.Item(Index:=2).Text = LG(274) 'geräte öffnen
        optDevice.Item(Index:=3).Text = LG(275) '6 Stunden sperren

        Dim ok0, ok1, ok3 As Boolean
        CheckItems_lv2(ok0, ok1, ok3) 'v3.0.894
        optDevice.Item(Index:=0).Enabled = ok0
        optDevice.Item(Index:=1).Enabled = ELSDB_ONLINE1 And ok1
        ' The third option is always enabled, so the loop below always checks some button.
        optDevice.Item(Index:=2).Enabled = True
        optDevice.Item(Index:=3).Enabled = ok3

        'UPGRADE_WARNING: Untergrenze des ersten For...Next-Schleifenindex 'Opt' wurde von 1 auf 0 geändert. Klicken Sie hier für weitere Informationen.
        For Opt = 0 To 3
            If optDevice.Item(Index:=Opt).Enabled = True Then
                optDevice.Item(Index:=Opt).Checked = True
                Exit For
            End If
        Next Opt

        cmdOk.Text = LG(276) 'v3.0.875 "Uebernehmen"
        cmdEsc.Text = LG(277) 'v3.0.875 "Zurueck"
        ' Each load starts with no pending refresh.
        RefreshNeeded = False
    End Sub

    Private Sub optiondeviceF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Refuses to close while a run is busy, whatever the close request.
        If MousePointer <> 0 Then eventArgs.Cancel = True : Exit Sub
    End Sub

    Private Sub optiondeviceF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub
End Class
