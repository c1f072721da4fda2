' Handles the device form's buttons and keys: opening the door, setting the device date and time,
' and deleting handheld data. Each command handler shows the wait cursor and disables buttons
' through Buttons_Enable, then restores both on success or failure. Device commands go either
' through Send_OnlineCmd or through Send_DalbeVio, both fed from the same ar entries. Key handlers
' open help, defer Ctrl+Shift+F8/F9 actions to Timer2, and turn Enter into Tab.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class deviceF
	Inherits System.Windows.Forms.Form

	Private Sub cmdOpenDoor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpenDoor.Click
		Dim ok As Boolean

		MousePointer = 11
		Buttons_Enable(False, True, True)
		' The online path is used only when ELSLINE_ONLINE2 is set and the device is not a Zuo
		' device; after "TU" is sent, success is assumed after a one-second pause.
		If (ELSLINE_ONLINE2 And Not deviceX.IsZuoDevice) Then
			If Send_OnlineCmd("TU", device.DeviceNr, 0, "null", True) Then
				pause(1000)
				ok = True
			End If
		Else
			ok = OpenDoorOnline1(ar(6), ar(7), ar(2), ar(4), ar(8))
		End If
		If Not ok Then
			MsgBox1(LG(192), MsgBoxStyle.Exclamation)
		End If
		Buttons_Enable(True, True, True)
		MousePointer = 0
		Exit Sub

	End Sub

	Private Sub cmdSetDateTime_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSetDateTime.Click
		Dim ok As Boolean
		Dim retMsg As String = ""

		MousePointer = 11
		Buttons_Enable(False, True, True)

		' The "D" command is sent only if Prepare_Sommerzeit succeeds.
		ok = Prepare_Sommerzeit()
		If ok Then
			ok = Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), "D", -1, 0, deviceX.IsProgramer, retMsg)
		End If

		If Not ok Then
			MsgBox1(LG(193), MsgBoxStyle.Exclamation)
		End If
		Buttons_Enable(True, True, True)
		MousePointer = 0

		Exit Sub
	End Sub

	Private Sub cmdSetHhNull_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSetHhNull.Click
		Dim retMsg As String = ""
		Dim ok As Boolean
		Dim DeleteData(3) As Boolean
		Dim i As Integer

		' Returning false here leaves the form unchanged; DeleteData(0) is never read.
		ok = ChooseDeleteHhData(device.DeviceTyp.Value, DeleteData)

		If Not ok Then Exit Sub

		MousePointer = 11
		Buttons_Enable(False, True, True)
		cmdSetHhNull.Enabled = False

		dalbevio.Set_EpromAddr(1, -1)
		' Each chosen kind sends its own "C8" command with a one-byte buffer; the first failure
		' ends the loop, so later kinds are skipped.
		For i = 1 To 3
			If DeleteData(i) Then
				Select Case i
					Case 1
						dalbevio.Set_EpromHexBuf("02")
					Case 2
						dalbevio.Set_EpromHexBuf("01")
					Case 3
						dalbevio.Set_EpromHexBuf("04")
				End Select
				ok = Send_DalbeVio(ar(6), ar(7), ar(2), ar(4), ar(8), "C8", -1, 0, deviceX.IsProgramer, retMsg)
				If Not ok Then Exit For
				' Kind 1 also removes the handheld's master data and its queued command rows, then
				' sends "YY" with the device number.
				If i = 1 Then
					ok = HANDHELD1.Delete_HandheldStamm(device.DeviceNr, 0, True, False)
					If ok Then
						ok = SQL_ExecDeleteStatement2(TBL_HANDHELD_CMD, using2S("DELETE FROM # #", TBL_HANDHELD_CMD, "where HandheldNr=" & CStr(device.DeviceNr)))
						If ok Then
							ok = Send_OnlineCmd("YY", 0, 0, CStr(device.DeviceNr), True)
						End If
					End If
				Else
					pause(1000)
				End If
			End If
		Next 

		If ok Then
			' Choosing only kind 3 does not set the deleted flag.
			If DeleteData(1) Or DeleteData(2) Then
				ok = HANDHELD1.SetHhDeletedFlag(device.DeviceNr, True, True)
			End If
			If ok Then
				MsgBox1(LG(194), MsgBoxStyle.Information)
			End If
		End If

		cmdSetHhNull.Enabled = True
		Buttons_Enable(True, True, True)

		MousePointer = 0
	End Sub

	Private Sub deviceF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		' Dividing by &H10000 moves the modifier bits down: Shift gives 1, Control 2 and Alt 4, so
		' Ctrl+Shift gives 3.
		Dim Shift As Short = eventArgs.KeyData \ &H10000

		If Shift = 0 Then
			Select Case KeyCode
				Case System.Windows.Forms.Keys.F1
					els4F.ShowHelpContextID(HelpContextID)
				Case Else
			End Select
		End If

		If (Shift And 3) = 3 Then
			Select Case KeyCode
				Case System.Windows.Forms.Keys.F8
					' 119 and 120 are the values of Keys.F8 and Keys.F9. A one-millisecond Timer2
					' runs the action after this handler returns.
					Form_Keycode = 119
					GoTo Start_timer2
				Case System.Windows.Forms.Keys.F9
					Form_Keycode = 120
					GoTo Start_timer2
			End Select
		End If

		Exit Sub

Start_timer2:
		Timer2.Interval = 1
		Timer2.Enabled = True
		Exit Sub
	End Sub

	Private Sub deviceF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)

		' Enter moves focus to the next control and is marked handled.
		If KeyAscii = 13 Then
			System.Windows.Forms.SendKeys.SendWait("{Tab}")
			eventArgs.Handled = True
		End If
	End Sub
End Class
