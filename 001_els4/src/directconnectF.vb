' Shows one tagged device's data and its COM and IR port choice, and offers up to four actions on
' it: device edit, programming, event reading and card reading. In RS232/IP configuration mode it
' offers only a COM port choice followed by an IP configuration dialog. Load builds the fixed UI
' and extra buttons once. Shown fetches the device through Get_XDevData, saves the current DC port
' values and fills the controls. Combo changes write straight into DC, and Unload persists the
' choices, restores the saved DC values and closes. UnloadMode and the busy cursor decide whether
' a close request goes through or is rerouted through a 40 ms timer.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class directconnectF
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Device record for this form: reset in Load, filled by Get_XDevData, replaced by a freshly
	''' initialized record in Unload.
	''' </summary>
	Private xdev As CONSTS.DeviceType
	
	Private WithEvents UnloadTimer As New Timer
	
	''' <summary>
	''' Set to ulLoading during Load, ulUser once Shown finishes, and ulUnload or ulCancel when the
	''' form closes itself; FormClosing intercepts only in ulUser.
	''' </summary>
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	
	''' <summary>
	''' Together with xxCOM2X, holds the DC values captured in Shown so Unload can put them back
	''' after the combo handlers changed them.
	''' </summary>
	Private IRDongle2X As Integer
	Private xxCOM2X As Integer
	
	''' <summary>
	''' Stops Load from running twice and makes Unload do nothing before Load or after Dispose.
	''' </summary>
	Private FormLoaded As Boolean
	
	''' <summary>
	''' Defers Unload by one timer tick so the close runs outside the current event handler;
	''' ulUnload lets the later Close pass FormClosing.
	''' </summary>
	Private Sub StartUnloadTimer()
		UnloadTimer.Interval = 40
		UnloadTimer.Enabled = True
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
	End Sub
	
	Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles UnloadTimer.Tick
		' Disabled first so the tick calls Unload only once.
		UnloadTimer.Enabled = False
		Unload()
	End Sub
	
	Public Sub Unload()
		Dim xxdev As New CONSTS.DeviceType
		
		xxdev.Initialize()
		
		If Not DO_DEBUGMODE Then On Error Resume Next
		
		If Not FormLoaded Then Exit Sub
		
		' Ports are saved only for serial devices or in configuration mode, which is where Shown
		' reads them back; the COM index is stored 1-based, so index 0 is saved as "1".
		If xdev.IP_Adresse = "" Then
			SaveSetting(AppTitle, "Settings", "directconnectF_ComPort", CStr(cbCOM.SelectedIndex + 1))
			If IsOemDevice Or IsButDevice Or IsAcmDevice Then
				SaveSetting(AppTitle, "Settings", "directconnectF_IRDongle", CStr(cbIR.SelectedIndex))
			End If
		ElseIf DEVICE1.IsRS232IPConfig Then 
			SaveSetting(AppTitle, "Settings", "directconnectF_ComPort", CStr(cbCOM.SelectedIndex + 1))
		End If
		
		pic(1).Image = Nothing
		pic(0).Image = Nothing
		cbFtagKalender.Items.Clear()
		
		Dim i As Short
		' Removes the four buttons created in Load, in reverse order; button 0 belongs to the
		' designed form and stays.
		For i = 4 To 1 Step -1
			cmdAction.Unload(i)
		Next 
		
		xdev = xxdev
		
		xxdev = Nothing
		
		' Restore previous parameters

		DC.xxCOM(2) = xxCOM2X
		' Undoes any combo selection made in this session on the shared DC values; the selection
		' itself was persisted above.
		DC.IRDongle2 = IRDongle2X
		
		' Clearing the flag lets the next Shown run its setup again.
		directconnectF_active = False
		
		' Only in normal mode are stammF and deviceF closed and the main window's visibility
		' restored.
		If Not DEVICE1.IsRS232IPConfig Then
			If stammF_loaded Then stammF.Unload()
			If deviceF_loaded Then deviceF.Unload()
			els4F.Visible = Not ELS_NoVisible
		End If
		
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	''' <summary>
	''' Maps pointer codes to cursors: 0 default, 11 wait, 13 app-starting; any other value raises
	''' error 5. A nonzero value means busy to cmdAction, cmdEsc and FormClosing.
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
				Case 1, 3 To 10, 12
					Err.Raise(5) ' Invalid procedure call.
				Case Else
					Err.Raise(5) ' Invalid procedure call.
			End Select
		End Set
	End Property
	
	Dim FormMousePtr As Integer
	
	Property HelpContextID() As Integer
		Get
			HelpContextID = FormHelpContextID
		End Get
		Set(ByVal Value As Integer)
			FormHelpContextID = Value
		End Set
	End Property
	
	Dim FormHelpContextID As Integer
	
	Dim IsOemDevice As Boolean
	Dim IsButDevice As Boolean
	Dim IsPtgDevice As Boolean
	Dim IsAcmDevice As Boolean
	Dim IsProDevice As Boolean
	
	''' <summary>
	''' Shows the text of the calendar item whose item data equals xdev.FTagKalenderNr, or the
	''' dotted placeholder when none matches, including an empty list.
	''' </summary>
	Private Sub SelectFTagKalender()
		Dim i As Integer
		
		
		With cbFtagKalender
			For i = 0 To .Items.Count - 1
				If VB6.GetItemData(cbFtagKalender, i) = xdev.FTagKalenderNr Then
					lblFTagKalender(1).Text = VB.Trim(VB6.GetItemString(cbFtagKalender, i))
					Exit Sub
				End If
			Next 
		End With
		lblFTagKalender(1).Text = ".........."
	End Sub
	
	''' <summary>
	''' Returns True and copies xdevice(1) into xdev only when DEVICE1 leaves the error flag ddum
	''' False; otherwise it returns False and xdev is unchanged.
	''' </summary>
	Private Function Get_XDevData() As Boolean
		Dim ddum As Boolean

		Dim xdev_cnt As Integer = 1
		Dim err1, err2 As Boolean

		DEVICE1.Get_TaggedDevices(Me.Tag, xdev_cnt, err1, err2, ddum, False)

		If ddum Then
       
		Else
			xdev = xdevice(1)
			Get_XDevData = True
		End If

 End Function

	''' <summary>
	''' xMode is the clicked cmdAction index: 1 edits, 2 programs, 3 reads events and 4 reads cards;
	''' any other value only beeps.
	''' </summary>
	Private Sub ProgMode(ByVal xMode As Short)
		Dim progModeOnly, progModeLess, progModeFull As Integer
		Dim progModeCards As Integer
		Dim progModeEdit, progModeTest As Integer
		
		If xMode = 1 Then
			If ELS_4.stammF_loaded Then
				stammF.Unload()
			End If
			If ELS_4.deviceF_loaded Then
				deviceF.Unload()
			End If
			
			' ELSLINE_ONLINE2 is False while deviceF edits the device chosen by number, type and
			' line. xdev is then reloaded because the dialog may have changed the description,
			' reader number or calendar.
			ELS_4.ELSLINE_ONLINE2 = False
			deviceF.Tag = "update"
			device.DeviceNr = xdev.DeviceNr
			device.DeviceTyp.Value = xdev.DeviceTyp.Value
			device.LineNr = xdev.LineNr
			deviceF.ShowDialog()
			DoEvents(False)
			
			ELS_4.ELSLINE_ONLINE2 = True
			If Not Get_XDevData() Then Exit Sub
			lblDesc(1).Text = xdev.DeviceDesc
			lblLeser(1).Text = xdev.LeserNr
			SelectFTagKalender()
			
		ElseIf xMode = 2 Then 
			Dim epassOK As Boolean
			
			With progselF
				.Text = LG(322)
				.frmSelect.Text = LG(325)
				.frmSelect.Text = .frmSelect.Text & " <" & xdev.DeviceDesc & ">"
			End With
			' Each flag is 0 or 1, and test and cards share one argument. Example: type "3C" gives
			' third argument 1 with epassOK True; "12" sets only edit with epassOK False; unlisted
			' types set only progModeOnly with epassOK False.
			epassOK = True
			Select Case xdev.DeviceTyp.Value
				Case "12"
					epassOK = False
					progModeEdit = 1
				Case "15"
					progModeTest = 1
				Case "16"
					progModeFull = 1
				Case "20", "21", "22"
					progModeLess = 1
				Case "32", "34", "36", "3C", "3E", "3F"
					progModeCards = 1
				Case "40", "41", "42", "49", "4B", "4D", "4F"
					progModeLess = 1
				Case Else
					epassOK = False
					progModeOnly = 1
			End Select
			
			progselF.SelectProgOptions(progModeOnly, progModeEdit, progModeTest + progModeCards, progModeFull, progModeLess, epassOK)
			
			DEVICE1.Execute_ProgdevX(xdev.DeviceNr)
		ElseIf xMode = 3 Then 
			DEVICE1.Read_Events(xdev.DeviceNr)
		ElseIf xMode = 4 Then 
			DEVICE1.Execute_CarddevX(xdev.DeviceNr)
			' The pause gives the card read time to open cardreadF, which is shown only when
			' loaded and tagged "ok".
			pause(100)
			If cardreadF_loaded Then
				If CStr(cardreadF.Tag) = "ok" Then
					cardreadF.Show()
				End If
			End If
		Else
			BeepZ()
			Exit Sub
		End If
	End Sub
	
	Private Sub cbCOM_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbCOM.SelectedIndexChanged
		' Takes effect for the following actions at once; index 0 means COM 1.
		DC.xxCOM(2) = cbCOM.SelectedIndex + 1
	End Sub
	
	Private Sub cbIR_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbIR.SelectedIndexChanged
		DC.IRDongle2 = cbIR.SelectedIndex
	End Sub
	
	Private Sub cmdAction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAction.Click
		Dim Index As Short = cmdAction.GetIndex(sender)
		
		
		' A click while busy only beeps, so actions never nest; the wait cursor spans the whole
		' ProgMode call.
		If MousePointer <> 0 Then
			BeepZ()
			Exit Sub
		Else
			MousePointer = 11
		End If
		
		ProgMode(Index)
		
		MousePointer = 0
	End Sub
	
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		' While busy, result None keeps a modal form open. A non-modal form closes through the
		' timer, and a modal one gets ulCancel so FormClosing lets it close.
		If MousePointer <> 0 Then
			Me.DialogResult = System.Windows.Forms.DialogResult.None
			Exit Sub
		ElseIf Not Me.Modal Then 
			Me.DialogResult = System.Windows.Forms.DialogResult.None
			StartUnloadTimer()
		Else 
			UnloadMode = CONSTS.UnloadModeEnum.ulCancel
			Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		End If
	End Sub
	
	Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
		On Error GoTo err_cmdOk
		
		conf_ipF.Tag = "" ' just to be save
		conf_ipF.Left = deviceF.Left + 20
		conf_ipF.Top = deviceF.Top + 36
		conf_ipF.Height = 385
		
		' The form is hidden while conf_ipF runs modally near deviceF, and the OK result then ends
		' this form's own modal loop.
		Me.Hide()
		
		conf_ipF.ShowDialog()
		
		DoEvents(False)
		
		conf_ipF.Unload()
		' Ends this hidden dialog: Mono gives the owner (deviceF) back only to a modal dialog closed, not hidden.
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
		
exit_cmdOk: 
		Exit Sub
err_cmdOk: 
		Display_ErrMsg(Err, Name, "cmdOk_Click", "", False)
		Resume exit_cmdOk
	End Sub
	
	Private Sub directconnectF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		' Only F1 without modifiers opens help, using the context ID set in Load.
		If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
		
		Select Case eventArgs.KeyCode
			Case System.Windows.Forms.Keys.F1
				els4F.ShowHelpContextID(Me.HelpContextID)
		End Select
	End Sub
	
	Private Sub directconnectF_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
		Dim dum As Boolean
        Dim _fccur, iorgmode As Integer
		Dim crs As Short
		
		Call SetForegroundWindow(Me.Handle.ToInt32)

		' The shared flag makes the setup below run once per session until Unload clears it.
		If directconnectF_active Then Exit Sub
		directconnectF_active = True
		
        Me.Refresh()

		MousePointer = 11
		
		' Captured before any combo selection below fires the handlers that overwrite DC.
		xxCOM2X = DC.xxCOM(2)
		IRDongle2X = DC.IRDongle2
		
		If Not Get_XDevData() Then GoTo UnloadNow
		
		' "get device image"
		_fccur = IconIdx_Device(xdev.DeviceTyp.Value)
		
		pic(1).Image = els4F.imgLargeIcons.Images(_fccur)
		
		IsOemDevice = False
		IsButDevice = False
		IsPtgDevice = False
		IsAcmDevice = False
		IsProDevice = False
		' Type "3C" sets both PTG and ACM; types not listed leave all five flags False.
		Select Case xdev.DeviceTyp.Value
			Case "15"
				IsOemDevice = True
			Case "16"
				IsButDevice = True
			Case "18"
				IsPtgDevice = True
			Case "20", "21", "22"
				IsProDevice = True
			Case "32", "34", "36", "3E", "3F"
				IsAcmDevice = True
			Case "3C"
				IsPtgDevice = True
				IsAcmDevice = True
			Case "40", "41", "42", "49", "4B", "4D", "4F"
				IsProDevice = True
		End Select
		
		If DEVICE1.IsRS232IPConfig Then 'Not directconnect possible - configuration only
			cbIR.Visible = False
			lblIP(1).Text = xdev.IP_Adresse
			lblPort(1).Text = xdev.IP_Port
			' Only saved values 1 to 8 select a port, matching the eight combo entries: saved "3"
			' selects index 2. Other values leave no selection.
			iorgmode = valI(GetSetting(AppTitle, "Settings", "directconnectF_ComPort", CStr(DC.xxCOM(1))))
			Select Case iorgmode
				Case 1 To 8
					cbCOM.SelectedIndex = iorgmode - 1
			End Select
			xSetFocus(cbCOM, False)
		Else
			If xdev.IP_Adresse <> "" Then 
				' Network devices show IP and port; port combos are disabled.
				cbCOM.Enabled = False
				cbIR.Enabled = False
				lblIP(1).Text = xdev.IP_Adresse
				lblPort(1).Text = xdev.IP_Port
			Else
				' restore port settings from previous session
				iorgmode = valI(GetSetting(AppTitle, "Settings", "directconnectF_ComPort", CStr(DC.xxCOM(1))))
				Select Case iorgmode
					Case 1 To 8
						cbCOM.SelectedIndex = iorgmode - 1
				End Select
				' OEM, BUT and ACM types restore a saved IR choice of 0 or 1. PRO types are fixed
				' to index 1 and all others to index 0, both disabled.
				If IsOemDevice Or IsButDevice Or IsAcmDevice Then
					iorgmode = valI(GetSetting(AppTitle, "Settings", "directconnectF_IRDongle", CStr(0)))
					Select Case iorgmode
						Case 0, 1
							cbIR.SelectedIndex = iorgmode
						Case Else
					End Select
				Else
					If IsProDevice Then
						cbIR.SelectedIndex = 1
						cbIR.Enabled = False
					Else
						cbIR.SelectedIndex = 0
						cbIR.Enabled = False
					End If
				End If
				
				For crs = 0 To 1
					lblIP(crs).Enabled = False
					lblPort(crs).Enabled = False
				Next 
			End If
			lblDesc(1).Text = xdev.DeviceDesc
			lblTyp(1).Text = DEVICE1.Get_DeviceTypDesc(xdev.DeviceTyp.Value, dum)
			' dum marks an unknown type description, and the form closes.
			If dum Then GoTo UnloadNow
			lblLeser(1).Text = xdev.LeserNr
			SelectFTagKalender()
			' The card-read button is hidden for PTG types.
			cmdAction(4).Visible = Not IsPtgDevice
		End If
		
		MousePointer = 0
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
		Exit Sub
		
UnloadNow: 
		' A modal form ends with result Abort; a non-modal one closes through the unload timer.
		If Modal Then
			UnloadMode = CONSTS.UnloadModeEnum.ulCancel
			Me.DialogResult = System.Windows.Forms.DialogResult.Abort
		Else
			StartUnloadTimer()
		End If
	End Sub
	
	Private Sub directconnectF_Load(ByVal eventSender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim iLeft, iTop As Integer
		Dim i As Short
		Dim _bitmap As System.Drawing.Bitmap
		
		If FormLoaded Then Exit Sub
		FormLoaded = True
		
		UnloadMode = CONSTS.UnloadModeEnum.ulLoading
		
		CenterToScreen()
		
		xdev = Nothing
		xdev.Initialize()
        _bitmap = DirectCast(els4F.imgSmallIcons.Images(33), System.Drawing.Bitmap)
        Me.Icon = IconOfBitmap(_bitmap)

		Text = ELS4_INFO & LG(1281)
		HelpContextID = 10016
		
		pic(0).Image = els4F.imgLargeIcons.Images(33)
		
		
		frmSettings.Text = LG(681)
		frmSettings.BackColor = System.Drawing.SystemColors.Control
		
		' Eight COM entries whose item data is the port number 1 to 8.
		For i = 0 To 7
			cbCOM.Items.Add((LG(1121) & CStr(i + 1)))
			VB6.SetItemData(cbCOM, i, i + 1)
		Next 
		
		cbIR.Items.Add((LG(1178))) 'IR-Dongle
		cbIR.Items.Add(("ACT-IR 220L+"))
		
		lblIP(0).Text = LG(209) & " :"
		lblIP(1).Text = ".........."
		lblPort(0).Text = LG(210) & " :"
		lblPort(1).Text = ".........."
		
		frmXDev.Text = LG(720)
		frmXDev.BackColor = System.Drawing.SystemColors.Control
		lblDesc(0).Text = LG(120) & " :"
		lblDesc(1).Text = ""
		lblTyp(0).Text = LG(256) & " :"
		lblTyp(1).Text = ""
		lblLeser(0).Text = Format2(ELS_4.leser, LG(226)) & " :" ' "Leser-Nr." - Text received dyn.
		lblLeser(1).Text = ""
		lblFTagKalender(0).Text = LG(1190) & " :"
		lblFTagKalender(1).Text = ""
		
		FEIERTAG1.Get_FTagKalender_cb(cbFtagKalender)
		
		frmAction.Text = LG(325)
		frmAction.BackColor = System.Drawing.SystemColors.Control
		
		' With button 0 at top T and left L: button 1 lands at (T, L), 2 at (T, L+W+8), 3 at
		' (T+24, L) and 4 at (T+24, L+W+8).
		iTop = cmdAction(0).Top - 24
		iLeft = cmdAction(0).Left
		For i = 1 To 4
			Me.cmdAction.Load(i)
			If i Mod 2 = 1 Then
				iTop = iTop + 24
				iLeft = cmdAction(0).Left
			Else
				iLeft = cmdAction(0).Left + cmdAction(0).Width + 8
			End If
			cmdAction(i).Top = iTop
			cmdAction(i).Left = iLeft
			cmdAction(i).Visible = True
		Next i
		cmdAction(1).Text = LG(416)
		cmdAction(2).Text = RemoveShortCut(LG(44))
		cmdAction(3).Text = LG(309)
		cmdAction(4).Text = RemoveShortCut(LG(1169))
		' Buttons 2 to 4 are enabled only when their access right equals 15; button 1 stays
		' enabled.
		cmdAction(2).Enabled = ZUGRIFFSRECHT(20) = 15
		cmdAction(3).Enabled = ZUGRIFFSRECHT(21) = 15
		cmdAction(4).Enabled = ZUGRIFFSRECHT(23) = 15
		
		cmdEsc.Text = RemoveShortCut(LG(6))
		
		' Configuration mode hides both frames, shrinks the form by their heights plus 7, moves
		' Esc up and puts OK at Esc's top.
		If DEVICE1.IsRS232IPConfig Then
			frmXDev.Visible = False
			frmAction.Visible = False
			Me.Height = Me.Height - (frmXDev.Height + frmAction.Height + 7)
			cmdEsc.Top = cmdEsc.Top - (frmXDev.Height + frmAction.Height + 7)
			cmdOK.Text = LG(9)
			cmdOK.Top = cmdEsc.Top
			cmdOK.Visible = True
			Me.BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
			Me.CenterToScreen()
		Else
			cmdOK.Visible = False
		End If
		
	End Sub
	
	Private Sub directconnectF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		' Only user closes are intercepted: cancelled while busy, and on a non-modal form rerouted
		' through the timer so Unload saves settings and restores DC.
		If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
			If MousePointer <> 0 Then
				eventArgs.Cancel = True
				Exit Sub
			ElseIf Not Me.Modal Then 
				StartUnloadTimer()
				eventArgs.Cancel = True
				Exit Sub
			End If
		End If
	End Sub
	
	Private Sub directconnectF_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
		' Makes a later Unload call on this instance exit at once.
		FormLoaded = False
	End Sub
End Class
