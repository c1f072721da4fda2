' Form that connects to one modem, lists the devices reachable through it and runs actions on the
' selected devices. Load builds the list columns and six action buttons and shows the small
' connect panel. Shown reads the modem number from Tag and calls ConnectModem. On success it
' switches to the device panel and fills the list; on failure it closes the form through
' UnloadTimer. While connected, the buttons call ProgMode or OnlineMode, and FormClosing hangs up
' and restores the comm settings. The forms share xModem, the connected and CancelRequest flags,
' and MousePointer, which also serves as the busy flag.
Option Strict Off
Option Explicit On
Friend Class modemconnectF
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' When True, connect and disconnect replace Send_DalbeVio with a 500 ms pause.
	''' </summary>
	Const DO_DUMMYCONNECT As Boolean = False
	''' <summary>
	''' One-shot timer used to close the form after the current event handler has returned, rather
	''' than from inside it.
	''' </summary>
	Private WithEvents UnloadTimer As New Timer
    Dim f As findlvF
    Dim xModem As ModemType
	''' <summary>
	''' Decides in FormClosing whether a close is allowed. ulUser means the user started it;
	''' ulUnload means the code started it.
	''' </summary>
	Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser

    Private Sub StartUnloadTimer()
		' A 40 ms delay is enough to let the caller's handler finish before Unload runs.
		UnloadTimer.Interval = 40
		UnloadTimer.Enabled = True
		UnloadMode = UnloadModeEnum.ulUnload
	End Sub
	
	Public Sub Unload()
		' The FormLoaded guard makes a call on a form that was never loaded, or is already
		' disposed, do nothing.
		If Not FormLoaded Then Exit Sub
		' Set before Close so FormClosing does not cancel the close when no connection is open.
		UnloadMode = UnloadModeEnum.ulUnload
		Close()
	End Sub
	Private FormMousePtr As Integer
	Private FormHelpContextID As Integer
    Private ModemNr As Integer
    Private CancelRequest As Boolean
    Private connected As Boolean
    Private FormLoaded As Boolean
    Private DummyConnect As Boolean


    ''' <summary>
    ''' Besides setting the cursor, a nonzero value marks the form as busy; cmdAction_Click beeps
    ''' and refuses work while it is not 0.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            If FormMousePtr = 11 Then
                Cursor = System.Windows.Forms.Cursors.WaitCursor
            ElseIf FormMousePtr = 13 Then
                Cursor = System.Windows.Forms.Cursors.AppStarting
            ElseIf FormMousePtr = 0 Then
                Cursor = System.Windows.Forms.Cursors.Default
            Else
                ' Only 0, 11 and 13 are accepted; any other value raises VB error 5.
                Err.Raise(5)
            End If
        End Set
    End Property

	Public Property HelpContextID() As Integer
		Get
			HelpContextID = FormHelpContextID
		End Get
		Set(ByVal Value As Integer)
			FormHelpContextID = Value
		End Set
    End Property


    ''' <summary>
    ''' Hands the IP address and port of the prepared modem back to the caller through the ByRef
    ''' arguments.
    ''' </summary>
    Public Sub Get_Modem_IP_Data(ByRef IP_Adresse As String, ByRef TCP_Port As String)
        IP_Adresse = xModem.xIP
        TCP_Port = xModem.xPort

    End Sub

    ''' <summary>
    ''' Counts the selected devices by the type code in characters 3 to 4 of each item name and
    ''' joins their tag masks. Mode 1 then programs the devices and mode 2 reads their events.
    ''' </summary>
    Private Sub ProgMode(ByVal xMode As Short)
        Dim nachDoorphase As Boolean
        Dim xOnlineProg As Integer

        MousePointer = 11

        Dim ActTagMaskX As String
        ActTagMaskX = "" ' xTagmask

        Dim zz, DevStatNr As Integer
        Dim ltyp As String
        Dim anz_Door As Integer
        Dim anz_DoorXP As Integer
        Dim anz_DoorfVP As Integer
        Dim anz_DoorfVX As Integer
        Dim anz_AccessMan As Integer

        For zz = 0 To lvDevices.SelectCount - 1
            Dim lvItem As ListViewItem = lvDevices.SelectedItems(zz)
            ' For a name such as "K014_ABC", Mid(…,3,2) gives "14" and Mid(…,6) gives "ABC".
            ltyp = Mid(lvItem.Name, 3, 2)
            ' DevStatNr counts every selected item, whatever its type.
            incrI(DevStatNr, 1)

            Select Case ltyp
                Case "12"
                    'Hier auch Typ 12 (Churchill) dazugenommen.
                    incrI(anz_Door, 1)

                Case "14"
                    incrI(anz_DoorXP, 1)

                Case "15"
                    nachDoorphase = True
                    incrI(anz_DoorfVP, 1)

                Case "16"
                    nachDoorphase = True
                    incrI(anz_DoorfVX, 1)

                Case "32", "34"
                    nachDoorphase = True
                    incrI(anz_AccessMan, 1)

            End Select

            'keine Typenprüfung mehr 18.6.04- da egal ob gleiche Typen 
            If ActTagMaskX = "" Then 'xTagmask 
                ActTagMaskX = Mid$(lvItem.Name, 6) 'Tagmaske 
            Else
                ' Masks are comma-joined in selection order, e.g. "ABC,DEF" for two items.
                ActTagMaskX = ActTagMaskX & "," & Mid$(lvItem.Name, 6) 'Tagmaske 
            End If

        Next

        If xMode = 1 Then

            With progselF
                .Text = LG(322) ' " Programmieren "
                .frmSelect.Text = LG(325) ' "Programmierung der selektierten Geräte" : 
                .frmSelect.Text = .frmSelect.Text & " <" & lvDevices.SelectedItemsString(2, ",") & ">"

                xOnlineProg = 0
                ' Leaves only the selected items that are not of types 12, 15, 16, 32 or 34; type
                ' 14 stays in. Example: items of types 12, 15 and 14 give 3 − (1+1+0+0) = 1.
                decrI(DevStatNr, anz_Door + anz_DoorfVP + anz_AccessMan + anz_DoorfVX)

                .SelectProgOptions(DevStatNr, anz_Door, anz_DoorfVP + anz_AccessMan, anz_DoorfVX, xOnlineProg, nachDoorphase)

            End With

            Execute_ProgdevX(ActTagMaskX) 'xTagmask

        ElseIf xMode = 2 Then

            Dim meldungstext, gerät As String

            ' Online reading is refused when a type 14, 15, 16 or 32/34 device is selected
            ' together with any device of another type. Example: one "14" and one "15" give
            ' DevStatNr 2 > anz_DoorXP 1, so the message shows and no read happens.
            If anz_DoorXP > 0 Then
                If DevStatNr > anz_DoorXP Then
                    gerät = "ELS-V"
                    meldungstext = Using1S(LG(1062), gerät) ' "Online lesen des/der selektierten Gerätes/Geräte (!1!) ist nicht möglich." 
                    meldungstext = meldungstext & vbCrLf & LG(315)
                    MsgBox1(meldungstext, vbExclamation, "")
                    GoTo ausSB
                End If
            End If
            If anz_DoorfVP > 0 Then
                If DevStatNr > anz_DoorfVP Then
                    gerät = "ELS-P"
                    meldungstext = Using1S(LG(1062), gerät) ' "Online lesen des/der selektierten Gerätes/Geräte (!1!) ist nicht möglich." 
                    meldungstext = meldungstext & vbCrLf & LG(315)
                    MsgBox1(meldungstext, vbExclamation, "")
                    GoTo ausSB
                End If
            End If
            If anz_DoorfVX > 0 Then
                If DevStatNr > anz_DoorfVX Then
                    gerät = "DOM butler"
                    meldungstext = Using1S(LG(1062), gerät) ' "Online lesen des/der selektierten Gerätes/Geräte (!1!) ist nicht möglich." 
                    meldungstext = meldungstext & vbCrLf & LG(315)
                    MsgBox1(meldungstext, vbExclamation, "")
                    GoTo ausSB
                End If
                ' Reading more than one type 16 device at once is also refused, even when nothing
                ' else is selected.
                If anz_DoorfVX > 1 Then
                    gerät = "DOM butler"
                    meldungstext = Using1S(LG(1061), gerät)
                    meldungstext = meldungstext & vbCrLf & LG(315)
                    MsgBox1(meldungstext, vbExclamation, "")
                    GoTo ausSB
                End If
            End If

            If anz_AccessMan > 0 Then
                If DevStatNr > anz_AccessMan Then
                    gerät = "DOM AccessManager"
                    meldungstext = Using1S(LG(1062), gerät) ' "Online lesen des/der selektierten Gerätes/Geräte (!1!) ist nicht möglich." 
                    meldungstext = meldungstext & vbCrLf & LG(315)
                    MsgBox1(meldungstext, vbExclamation, "")
                    GoTo ausSB
                End If
            End If

            Read_Events(ActTagMaskX) 'xTagmask 

        Else
            BeepZ()

        End If

' Every path, including the refusals above, comes here so the busy cursor is always cleared.
ausSB:
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Modes 3, 4 and 5 map to the online command letters "M", "Q" and "R". Each selected item is
    ''' handled one at a time through its own tag mask.
    ''' </summary>
    Private Sub OnlineMode(ByVal xMode As Integer)

        Dim xOnlinemode As String
        Dim GerTyp As String
        Dim DevNr, ITEMINDEX, x, Found As Integer
        Dim ScanAllWasOK As Boolean

        Dim SingleDevice, OnlineOK, ExpWriteOK As Boolean

        Dim xDevMeldung, ActTagMaskX As String
        xDevMeldung = ""

        If xMode = 3 Then
            xOnlinemode = "M"
        ElseIf xMode = 4 Then
            xOnlinemode = "Q"
        ElseIf xMode = 5 Then
            xOnlinemode = "R"
        Else
            BeepZ()
            Exit Sub
        End If

        MousePointer = 11

        ' Result columns are found from the column count, so they shift along when Load adds the
        ' DBA-only column.
        Dim iSubItems As Integer = lvDevices.ColumnHeaders.Count - 2

        For x = 0 To lvDevices.SelectCount - 1

            Dim lvItem As ListViewItem = lvDevices.SelectedItems(x)
            ITEMINDEX = lvItem.Index
            GerTyp = Mid(lvItem.Name, 3, 2)
            ActTagMaskX = Mid$(lvItem.Name, 6)

            ' Found is reset to 1 before each call; Get_TaggedDevices can lower it to 0, and then
            ' the item is skipped.
            Found = 1
            Get_TaggedDevices(ActTagMaskX, Found, SingleDevice, ScanAllWasOK, ExpWriteOK, False)
            ' An ExpWriteOK result stops the loop, and the remaining selected items are not
            ' processed.
            If ExpWriteOK Then Exit For

            If Found > 0 Then
                ' Each item is resolved on its own, so its device is read from the first xdevice
                ' entry.
                DevNr = 1

                If xOnlinemode = "Q" Then
                    ' The dots mark the cells as pending until the reply replaces them.
                    lvDevices.xSubItems(ITEMINDEX, iSubItems - 1) = ".........."
                ElseIf xOnlinemode = "R" Then
                    lvDevices.xSubItems(ITEMINDEX, iSubItems) = ".........."
                    lvDevices.xSubItems(ITEMINDEX, iSubItems + 1) = ".........."
                End If

                ' A type 14 device cannot be closed online here; the user only gets an information
                ' message.
                If xOnlinemode = "M" And GerTyp = "14" Then
                    xDevMeldung = Format2(lvItem.SubItems(1).Text, lvItem.Text) & vbCrLf
                    xDevMeldung = xDevMeldung & LG(269) & vbCrLf & LG(351)
                    MsgBox1(xDevMeldung, vbInformation, "")
                ElseIf xOnlinemode = "M" Then
                    OnlineOK = OpenDoorOnline1(xModem.xIP, xModem.xPort, xdevice(DevNr).DeviceTyp.Value, xdevice(DevNr).DeviceSNr.Value, xdevice(DevNr).DeviceDesc)
                Else
                    OnlineOK = Send_DalbeVio(xModem.xIP, xModem.xPort, xdevice(DevNr).DeviceTyp.Value, xdevice(DevNr).DeviceSNr.Value, xdevice(DevNr).DeviceDesc, xOnlinemode, -1, 0, SingleDevice, xDevMeldung)
                    If xOnlinemode = "R" Then
                        Set_DevStat(xdevice(DevNr).DeviceTyp.Value, xDevMeldung, lvItem, iSubItems)
                    ElseIf xOnlinemode = "Q" Then
                        ' On a failed "Q" query the dots stay in the cell.
                        If OnlineOK Then lvDevices.xSubItems(ITEMINDEX, iSubItems - 1) = xDevMeldung
                    End If
                End If
            End If
        Next

        MousePointer = 0

    End Sub

    ''' <summary>
    ''' Returns True only when the dial succeeded and no cancel was requested during the settle
    ''' wait. When it returns True the comm settings stay changed until FormClosing restores them.
    ''' </summary>
    Private Function ConnectModem() As Boolean
        Dim DialOK As Boolean
        Dim ScanStatus As String
        Dim DisplayOnScreen As String

        CancelRequest = False
        DisplayOnScreen = ""
        ConnectModem = False
        If Not Prepare_Modem(xModem, ModemNr, True) Then GoTo ausSB

        ' An empty IP means a serial connection, so the COM port is shown instead of the address
        ' and port.
        If xModem.xIP = "" Then
            ScanStatus = LG(1121) & " " & CStr(DC.xxCOM(3))
        Else
            ScanStatus = LG(209) & ": " & xModem.xIP & " / " & LG(210) & ": " & xModem.xPort
        End If

        Text = Format2(Text, ScanStatus)
        lblConnectInfo.Text = vbCrLf & Using1S(LG(832), xModem.DeviceDesc) & "..." & vbCrLf & xModem.DialNumber
        lblConnectInfo.Refresh()
        pbConnect.Value = 0
        ' With 1000 ms ticks and a maximum of 60, the bar fills in about one minute; Timer1_Tick
        ' stops it there.
        pbConnect.Maximum = 60
        Timer1.Interval = 1000
        Timer1.Enabled = True
        ' Lets the label and bar paint, and lets a cmdEsc click be handled, before Send_DalbeVio
        ' runs.
        System.Windows.Forms.Application.DoEvents()

        'mit Dummy-Wartezeit
        If DummyConnect Then
            pause(500)
            ' In dummy mode the dial counts as failed; Shown then forces connected to True itself.
            DialOK = False
        Else
            DialOK = Send_DalbeVio(xModem.xIP, xModem.xPort, xModem.DeviceTyp, xModem.DeviceSNumber, xModem.DeviceDesc, "&", 0, 0, False, DisplayOnScreen)
        End If

        If Not DialOK Then
            Timer1.Enabled = False
            GoTo ausSB
        End If

        ' If Esc was pressed while dialling, the connection may already be open, so control falls
        ' through to the hang-up below.
        If CancelRequest Then
            Timer1.Enabled = False
        Else
            lblConnectInfo.Text = DisplayOnScreen
            lblConnectInfo.Refresh()

            ' The settle wait is 1000 ms for device type "0B" and 2000 ms for all others. cmdEsc
            ' can cut it short through dalbevio.Cancel_Request.
            If xModem.DeviceTyp = "0B" Then
                dalbevio.WaitCancel((1000))
            Else
                dalbevio.WaitCancel((2000))
            End If

            Timer1.Enabled = False

            If Not CancelRequest Then
                ConnectModem = True
                Exit Function
            End If
        End If

        ' Reached only after a cancel. The open line is hung up before the comm settings are
        ' restored.
        Text = ELS4_INFO + LG(1147)
        DisconnectModem()

ausSB:
        RedoCommSettings()

    End Function

    ''' <summary>
    ''' Sends the "%" command to hang up, showing progress as in ConnectModem. The form is kept
    ''' disabled until the end so no action can start meanwhile.
    ''' </summary>
    Private Sub DisconnectModem()
        Dim Dial0KX As Boolean
        Dim DisplayOnScreen As String

        DisplayOnScreen = ""

        lblConnectInfo.Text = vbCrLf & Using1S(LG(834), xModem.DeviceDesc) & "..."
        lblConnectInfo.Refresh()
        pbConnect.Value = 0
        pbConnect.Maximum = 60
        Timer1.Interval = 1000
        Timer1.Enabled = True
        System.Windows.Forms.Application.DoEvents()

        Enabled = False
        ' The button is hidden instead of disabled while the form itself is disabled.
        cmdEsc.Visible = False ' Command will nicht disabled sein deaktivieren
        System.Windows.Forms.Application.DoEvents()

        If DummyConnect Then
            pause(500)
            Dial0KX = False
        Else
            Dial0KX = Send_DalbeVio(xModem.xIP, xModem.xPort, xModem.DeviceTyp, xModem.DeviceSNumber, xModem.DeviceDesc, "%", 0, 0, False, DisplayOnScreen)
        End If

        If Not Dial0KX Then
            GoTo ausSB
        End If

        lblConnectInfo.Text = vbCrLf & RemoveDblCrLf(DisplayOnScreen)
        lblConnectInfo.Refresh()

        ' Cleared first, so an Esc press that led here does not carry over into this wait.
        dalbevio.Cancel_Request = False

        dalbevio.WaitCancel((1000))

' Reached on success and on failure, so the form is always re-enabled and Esc shown again.
ausSB:
		Timer1.Enabled = False

		cmdEsc.Visible = True
		Enabled = True

	End Sub
	
    ''' <summary>
    ''' Redo_Comm runs only when the modem entry asks for it through RedoComm.
    ''' </summary>
    Private Sub RedoCommSettings()
        lblConnectInfo.Text = vbCrLf & ".........."
        lblConnectInfo.Refresh()

        If xModem.RedoComm Then Redo_Comm(xModem)

        pbConnect.Value = 0
    End Sub

    ''' <summary>
    ''' Modes 1 and 3 show the small connect panel; any other mode shows the device panel and lays
    ''' out the list and buttons.
    ''' </summary>
    Private Sub FormMode(ByVal xMode As Short)

        If xMode = 1 Or xMode = 3 Then


            frmConnected.Visible = False
            Width = 433
            Height = 189
            frmConnect.Visible = True
            CenterToScreen()
            Refresh()

        Else

            frmConnect.Visible = False
            ' The width follows the screen but is capped at 800, with 40 pixels kept free on
            ' narrow screens.
            Width = MinI(ScreenWidth() - 40, 800)
            Height = 290
            CenterToScreen()

            With frmConnected
                .Top = frmConnect.Top
                .Width = ClientRectangle.Width - (6 * 2)
                .Height = ClientRectangle.Height - (6 * 2)

                lvDevices.Width = .Width - (12)
                lvDevices.Height = .Height - 58

                Dim cmdx As Short
                cmdAction(1).Left = lvDevices.Left
                cmdAction(1).Top = .Height - 40
                ' The six buttons share the list width. For example, a list 760 wide gives 760 \ 6
                ' = 126 per button, and the buttons span 756.
                cmdAction(1).Width = lvDevices.Width \ 6

                For cmdx = 2 To 6
                    cmdAction(cmdx).Left = cmdAction(cmdx - 1).Left + cmdAction(cmdx - 1).Width
                    cmdAction(cmdx).Top = cmdAction(cmdx - 1).Top
                    cmdAction(cmdx).Width = cmdAction(cmdx - 1).Width
                Next

                ' Only buttons 1 to 3 depend on access rights; buttons 4 to 6 stay enabled.
                cmdAction(1).Enabled = ZUGRIFFSRECHT(20) = 15
                cmdAction(2).Enabled = ZUGRIFFSRECHT(21) = 15
                cmdAction(3).Enabled = ZUGRIFFSRECHT(2) > 1


                .Visible = True
            End With

            Refresh()

        End If

    End Sub

    Private Sub cmdAction_Click(ByVal sender As Object, ByVal eventArgs As System.EventArgs) Handles cmdAction.Click
        Dim Index As Short = cmdAction.GetIndex(sender)
        Dim meldungEx As String

        ' A busy cursor means an action or a cancel is still in progress, so the click is refused.
        If MousePointer <> 0 Then BeepZ() : Exit Sub

        ' Close needs no selection, so it is handled before the selection check.
        If Index = 6 Then StartUnloadTimer() : Exit Sub

        If lvDevices.SelectCount = 0 Then
            MsgBox1(LG(893), vbInformation, "") ' Keine Geräte selektiert
            Exit Sub
        End If

        If Index = 1 Then
            'allg. Programmieren
            ProgMode(1)

        ElseIf Index = 2 Then
            ' allg. Online Lesen
            ProgMode(2)

        ElseIf Index = 3 Then
            'allg. Online Schliessen
            meldungEx = Using1S(LG(265), lvDevices.SelectedItemsString(3, ",")) '"Wollen Sie die selektierte(n) Tür: (!1!) Online Schliessen?"
            If MsgBox1(meldungEx, MsgBoxStyle.YesNo + vbQuestion, "") = MsgBoxResult.Yes Then OnlineMode(3)

        Else
            'ausgewaehlte DoorListen lesen und 
            'allg. Online Abfrage Status und anzeigen
            OnlineMode(Index)

        End If


    End Sub

    ''' <summary>
    ''' Sets the global, form and dalbevio cancel flags together so any running wait or transfer can
    ''' notice the cancel. The busy cursor also blocks the action buttons.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal sender As Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        DC_CancelRequest = True
        CancelRequest = True

        MousePointer = 11

        If Not dalbevio.Cancel_Request Then dalbevio.Cancel_Request = True

    End Sub

    Private Sub modemconnectF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F1 opens help only when no modifier key is held.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub

        Select Case eventArgs.KeyCode
            Case System.Windows.Forms.Keys.F1 : els4F.ShowHelpContextID(HelpContextID)
        End Select

    End Sub

    Private Sub modemconnectF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        SetForegroundWindow(Handle.ToInt32)

        ' The global flag makes sure the connect sequence runs once, even if Shown fires again;
        ' Disposed clears it.
        If modemconnectF_active Then Exit Sub

        modemconnectF_active = True

        lblConnectInfo.Text = vbCrLf & ".........."
        lblConnectInfo.Refresh()
        Refresh()
        If MousePointer <> 0 Then MousePointer = 13

        'neu - 7.3.06
        ModemNr = valI(Tag)

        connected = ConnectModem()
        ' Dummy mode treats the connection as open, so the device panel can be used without
        ' dialling.
        If DummyConnect Then connected = True
        If connected Then
            MousePointer = 11

            Text = LG(1072) & ": " & els4F.lblTitle.Text
            FormMode(2)
            Get_ModemDevices_lvX(ModemNr, lvDevices)


            ModemProgIsActive = True

            MousePointer = 0

        Else
            ' On failure the form closes after this handler returns. FormClosing then allows it,
            ' because StartUnloadTimer set ulUnload.
            StartUnloadTimer()
        End If

    End Sub

    Private Sub modemconnectF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load

        ' Guards against running the setup twice for the same form instance.
        If FormLoaded Then Exit Sub
        FormLoaded = True

        UnloadMode = UnloadModeEnum.ulLoading


        frmConnect.Text = "" ' "frmConnect"
        frmConnect.BackColor = System.Drawing.SystemColors.Control
        frmConnected.Text = "" 'frmConnecred"
        frmConnected.BackColor = System.Drawing.SystemColors.Control
        lblConnectInfo.Text = "" ' "ConnectInfo"

        cmdEsc.Text = LG(10) ' "Abbruch"
        lvDevices.SmallIcons = els4F.imgSmallIcons

        With lvDevices.ColumnHeaders
            .Add(LG(255), 140) ' "Bezeichnung"
            .Add(LG(256), 120) ' "Typ"
            .Add(LG(169), 50, HorizontalAlignment.Center) '"Status"
            ' The optional column makes the column count differ by one, which OnlineMode takes
            ' into account.
            If UserIsDBA Then .Add(LG(290), 81) '"Fehlercode"
            .Add(leser, MaxI(80, (LeserNrLen * 7)), HorizontalAlignment.Center) '"Leser"
            .Add(LG(207), 86, HorizontalAlignment.Center) '"Seriennummer"
            .Add(LG(293), 73, HorizontalAlignment.Center) '"Schrittzahl Vollzug" 11
            .Add(LG(294), 73, HorizontalAlignment.Center) '"Schrittzahl Sperrzeit" 12
        End With

        Dim i As Short
        For i = 1 To 6 'NeuXP
            cmdAction.Load(i)
            cmdAction(i).Visible = True
        Next i

        cmdAction(1).Text = RemoveShortCut(LG(44)) 'Programmieren
        cmdAction(2).Text = LG(309) ' Lesen
        cmdAction(3).Text = RemoveShortCut(LG(238)) ' "Online schliessen"
        cmdAction(4).Text = RemoveShortCut(LG(239)) ' Online Q-Lesen
        cmdAction(5).Text = LG(293) & " / " & LG(294) '"Status R"
        cmdAction(6).Text = LG(1147) ' "&Schliessen"

        Text = ELS4_INFO + LG(1146)

        DummyConnect = DO_DUMMYCONNECT

        HelpContextID = 4241
        ' Resets the whole modem structure before Initialize, so no data from an earlier use
        ' remains.
        xModem = Nothing
        xModem.Initialize()

        ' Only now does a close count as user-started; during setup UnloadMode was ulLoading.
        UnloadMode = UnloadModeEnum.ulUser

        FormMode(1)

    End Sub

    ''' <summary>
    ''' With a connection open, the close always proceeds after hanging up. Without one, a
    ''' user-started close is cancelled, so only Unload can close the form.
    ''' </summary>
    Private Sub modemconnectF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If connected Then
            ' Cleared before the hang-up so a second closing event does not disconnect again.
            connected = False

            If MousePointer <> 0 Then MousePointer = 13

            Text = ELS4_INFO + LG(1147)
            FormMode(3)
            DisconnectModem()
            RedoCommSettings()

        ElseIf UnloadMode = UnloadModeEnum.ulUser Then
            eventArgs.Cancel = True
            Exit Sub
        End If

        MousePointer = 0

    End Sub

    ''' <summary>
    ''' Releases the dynamically loaded buttons in reverse order, clears the list and resets the
    ''' modem state. It then shows the main window again.
    ''' </summary>
    Private Sub modemconnectF_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        If Not DO_DEBUGMODE Then On Error Resume Next

        Dim Index As Short
        For Index = 6 To 1 Step -1
            cmdAction.Unload(Index) 'NeuXP
        Next Index

        lvDevices.Clear(True)
        ' Also releases the find form that lvDevices_xStartFind1 may have opened through f.
        UnloadNewFindLvF(f)

        xModem = Nothing

        'neu - nicht getestet
        ModemNr = 0
        CancelRequest = False
        connected = False
        ModemProgIsActive = False
        els4F.Visible = True
    End Sub

    Private Sub modemconnectF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clearing both guards lets the form be loaded and connected again later.
        modemconnectF_active = False
        FormLoaded = False

    End Sub

    Private Sub lvDevices_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvDevices.xStartFind
        ' Find_lv receives the shared field f, so repeated searches reuse the same find form.
        Find_lv(Me, f, lvDevices, FindNext)
        findlvF_loaded = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Ticks already queued after the timer was disabled are ignored.
        If Not Timer1.Enabled Then Exit Sub

        If pbConnect.Value < pbConnect.Maximum Then
            pbConnect.Value = pbConnect.Value + 1
        Else
            Timer1.Enabled = False
        End If
    End Sub

    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
        ' Disabled first so the close runs only once, even if another tick arrives.
        UnloadTimer.Enabled = False
        Unload()
    End Sub
End Class
