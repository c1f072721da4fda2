' Lets the user tick groups in a checked list and then assign those groups to, or remove them
' from, every record selected in a list view. It also grants or removes the access rights on each
' device that belongs to a group. Shown fills the list and enables the buttons. The OK click then
' runs cmdOk_lv2, which does all database work as one transaction and ends with a commit or a
' rollback. Results go back through Tag properties: Me.Tag holds "ok" or "cancel", cmdOk.Tag the
' number of changed device rights, and cmdEsc.Tag the number of skipped records.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.math
Imports skctrl4.ctrl
Imports skctrl4.skTimer
Friend Class grantgroupF
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Records why the form closes; FormClosing reads a value of ulUser as a close by the user and
	''' marks the dialog as cancelled.
	''' </summary>
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	Private FormMousePtr As Integer
    Private FormLoaded As Boolean
    ''' <summary>
    ''' Sets ulUnload before closing so FormClosing leaves Me.Tag alone, and clears cmdOk.Tag, which
    ''' carries the result count.
    ''' </summary>
    Public Sub Unload()
        If Not FormLoaded Then Exit Sub

        lstGroups.Items.Clear()

        cmdOk.Tag = ""

        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()

    End Sub
    ''' <summary>
    ''' Maps the VB6 pointer codes 0, 11 and 13 to cursors and raises error 5 for any other code;
    ''' the click handlers treat a nonzero value as "busy".
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0 'Default
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11 'Wait
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 'AppStarting
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Inside this method ok = True means an error: every failure jumps to CleanUp, which rolls
    ''' back the whole transaction.
    ''' </summary>
    Private Sub cmdOk_lv2(ByVal lv2 As skctrl4.ctrl_lv, ByVal KeyOffset As Integer, ByVal RefreshStamm As Boolean)
        Dim ok, ok0, ok1, Delete_ok As Boolean
        Dim MandantNr, StammNr, GruppenNr As Integer
        Dim OkCount, DeleteCount, Ok0Count As Integer

        Dim i, i0 As Integer
        Dim TrCount As Integer
        Dim ZeitzonenNr As Integer

        Dim keyStr As String
        Dim TrNr As Integer
        Dim OkGrp0, OkGrp1 As Boolean
        Dim CurrentKey As String
        ' Number of record/group pairs, used as the divisor for the percent shown; for example 3
        ' selected records × 4 checked groups = 12.
        Dim Total As Integer = lv2.SelectCount * lstGroups.CheckedIndices.Count
        Dim CurrentTotal, iTotal As Integer
        Dim NotOk As Boolean
        Dim StrField, StrTable, StrTable0, StrField0, StrWhere As String
        Dim saKeys(,) As String
        Dim GrpKeyEmpty, ok2 As Boolean
        Dim DeleteOk As Boolean
        ' Option 0 grants groups; otherwise the checked groups are removed.
        Dim InsertMode As Boolean = opt1(0).Checked
        Dim GruppenNrLw As Integer
        Dim StammAenderung As Boolean
        Dim TrMax As Integer
        Dim DeviceCount As Integer
        Dim Trp_Zu_Err_Count As Integer

        StrTable0 = "quadalin.Gruppen_Zuordnung"
        StrField0 = "StammNr"

        If BEREICHGRUPPEN Then
            StrTable = "quadalin.VDevice_BE_GpZuordnung" 'nrDeviceBeGp
        Else
            StrTable = "quadalin.VDevice_GpZuordnung" 'nrDeviceGp
        End If

        StrField = "DeviceNr,ZeitzonenNr,Device_MandantNr"

        ' Number of columns read per device; it matches the three fields in StrField.
        TrMax = 3

        TrCount = Get_Count("quadalin.Devices", "", 0, ok)
        If ok Then Exit Sub
        ' CurrentTotal is still 0 here, so the label starts at 0 %.
        lblInfo.Text = using1I("( # % )", CurrentTotal)
        lblInfo.Refresh()

        With lv2
            For i0 = 0 To .SelectCount - 1 'start with selected stammsatz

                ' Items whose name has "FF" at positions 3–4 are not processed when granting and
                ' are only counted in Ok0Count.
                keyStr = Mid(.SelectedItems(i0).Name, 3, 2)

                If keyStr = "FF" And InsertMode Then
                    incrI(Ok0Count, 1)
                Else

                    ' The record number is taken from the item name starting at KeyOffset: 6 for
                    ' the main list, 15 for the card list.
                    StammNr = valI(Mid(.SelectedItems(i0).Name, KeyOffset))

                    GrpKeyEmpty = False
                    StammAenderung = False

                    ok2 = Check_Stamm_Gueltig(StammNr, ok)

                    If ok Then
                        GoTo CleanUp
                    End If

                    With lstGroups
                        For GruppenNrLw = 0 To .Items.Count - 1
                            If .GetItemChecked(GruppenNrLw) Then
                                GruppenNr = VB6.GetItemData((lstGroups), GruppenNrLw)

                                'checken ob aktuelle Gruppe vorhanden ist

                                StrWhere = "where StammNr=" & StammNr & " and GruppenNr=" & GruppenNr
                                ' The lookup returns the record number only when this record
                                ' already has this group.
                                CurrentKey = Get_Field(StrTable0, StrField0, StrWhere, ok, False)

                                If ok Then
                                    GoTo CleanUp
                                End If

                                ok1 = (CurrentKey = CStr(StammNr))

                                ' Acts as an exclusive or: granting goes ahead only when the group
                                ' is not yet assigned, removing only when it is.
                                OkGrp0 = InsertMode And Not ok1 Or ok1 And Not InsertMode

                                If OkGrp0 Then
                                    ' When granting, DeleteOk stays True unless some device fails
                                    ' Check_MaxTransponder; only then is the group assignment
                                    ' itself inserted.
                                    DeleteOk = InsertMode

                                    If Not InsertMode Then
                                        ' When removing, the group assignment is deleted before
                                        ' the rights on its devices.
                                        If Not Delete_Gruppen_Zuordnung(StammNr, GruppenNr, False) Then
                                            ok = True
                                            GoTo CleanUp
                                        End If
                                    End If

                                    StrWhere = "where GruppenNr=" & GruppenNr
                                    ' The array is sized to the total device count; rows
                                    ' 1..DeviceCount hold DeviceNr, ZeitzonenNr and
                                    ' Device_MandantNr in columns 1–3.
                                    ReDim saKeys(TrCount, TrMax)

                                    If Not ReadXRowsXFields(StrTable, StrField, StrWhere, "", TrMax, TrCount, saKeys, 100, DeviceCount, NotOk, 0, 0) Then
                                        ok = True
                                        GoTo CleanUp
                                    End If

                                    Trp_Zu_Err_Count = 0

                                    For i = 1 To DeviceCount
                                        TrNr = valI(saKeys(i, 1))
                                        ZeitzonenNr = valI(saKeys(i, 2))
                                        MandantNr = valI(saKeys(i, 3))

                                        If InsertMode Then
                                            If Not Check_MaxTransponder(TrNr, StammNr, GrpKeyEmpty) Then
                                                DeleteOk = False
                                            Else
                                                If Not Insert_Device_Rechte(StammNr, TrNr, ZeitzonenNr, Bediener, MandantNr, False, False, ok2, False, ok0, OkGrp1) Then
                                                    ok = True
                                                    GoTo CleanUp
                                                End If

                                                ' A device counts as changed when the insert call
                                                ' reports either flag; otherwise a set
                                                ' TrspDeviceZuoErr counts it as a failed device.
                                                If ok0 Or OkGrp1 Then
                                                    incrI(OkCount, 1)
                                                    StammAenderung = True
                                                ElseIf TrspDeviceZuoErr Then
                                                    Trp_Zu_Err_Count += 1
                                                End If
                                            End If
                                        Else
                                            OkGrp0 = GroupDeviceDeleteOk(TrNr, StammNr, ok)

                                            If ok Then GoTo CleanUp

                                            If OkGrp0 Then
                                                If Not Delete_Device_Rechte(StammNr, TrNr, Bediener, MandantNr, False, ok2, False, False, Delete_ok) Then
                                                    ok = True
                                                    GoTo CleanUp
                                                End If

                                                If Delete_ok Then
                                                    incrI(OkCount, 1)
                                                    StammAenderung = True
                                                End If
                                            End If
                                        End If
                                    Next

                                    If InsertMode Then
                                        If DeleteOk Then
                                            ' Compares the count with zero and assigns the result;
                                            ' with no devices at all, the group is still assigned.
                                            OkGrp0 = Trp_Zu_Err_Count = 0

                                            ' With failures, the group is still assigned if any
                                            ' device succeeded: 4 devices with 1 failure gives 3 >
                                            ' 0, while 2 devices with 2 failures gives 0.
                                            If Not OkGrp0 Then OkGrp0 = (DeviceCount - Trp_Zu_Err_Count) > 0

                                            If OkGrp0 Then
                                                If Not Insert_Gruppen_Zuordnung(StammNr, GruppenNr, Bediener, False) Then
                                                    ok = True
                                                    GoTo CleanUp
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' Counts every checked pair, whether or not it needed work, so the
                                ' progress keeps moving.
                                incrI(DeleteCount, 1)
                                ' Integer division, for example 5 * 100 \ 12 = 41; the label is
                                ' redrawn only when this whole percent changes.
                                iTotal = DeleteCount * 100 \ Total

                                If iTotal <> CurrentTotal Then
                                    CurrentTotal = iTotal
                                    lblInfo.Text = using1I("( # % )", CurrentTotal)
                                    lblInfo.Refresh()
                                    pause(30)
                                Else
                                    ' Keeps the UI responsive between percent steps.
                                    DoEvents(False)
                                End If

                            End If
                        Next GruppenNrLw
                    End With
                    ' The change stamp and the row refresh happen once per record, after all its
                    ' groups, and only if some device right changed.
                    If StammAenderung Then
                        Update_StammAenderung(StammNr, Bediener, False)

                        If RefreshStamm Then
                            Refresh_Stamm_lv12(Nothing, lv2.SelectedItems(i0), StammNr, False)
                        End If
                    End If
                End If

            Next i0
        End With
' On error, rolls back and reports "cancel"; otherwise commits. A failed commit also rolls back
' and turns the "ok" into "cancel".
CleanUp:
        If ok Then
            Rollback()
            Me.Tag = "cancel"
            Exit Sub
        End If
        Me.Tag = "ok" 'show success

        If Not Commit() Then
            Rollback()
            Me.Tag = "cancel"
            Exit Sub
        End If
        ' Overwrites the "Key_Stamms" selector with the result count for the caller.
        cmdOk.Tag = CStr(OkCount)
        cmdEsc.Tag = CStr(Ok0Count)

    End Sub
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		' While busy, DialogResult None keeps the dialog open.
		If Not MousePointer = 0 Then
			Me.DialogResult = System.Windows.Forms.DialogResult.None
			Exit Sub
		End If
		Me.Tag = "cancel"
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub


	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		If Not MousePointer = 0 Then Exit Sub 'Waiting
		MousePointer = 11
		cmdOk.Enabled = False
		cmdEsc.Enabled = False


        ' The caller selects the source list through cmdOk.Tag: "Key_Stamms" means the main record
        ' list, which also gets its rows refreshed; anything else means the card list, with no
        ' refresh.
        If CStr(cmdOk.Tag) = "Key_Stamms" Then
            cmdOk_lv2(els4F.lv2, 6, True)
        Else

            cmdOk_lv2(cardshowF.lvCardShow, 15, False)

        End If

        MousePointer = 0 'Default
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
	
	Private Sub cmdSetAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSetAll.Click
		Dim i As Integer
		With lstGroups
			
			
			If .Items.Count > 0 Then
				For i = 0 To .Items.Count - 1
					If Not .GetItemChecked(i) Then
						.SetItemChecked(i, True)
					End If
				Next 
				
				.SelectedIndex = -1
				' After the loop i equals Items.Count, so i - 1 is the last item, which is
				' scrolled to and selected.
				.TopIndex = i - 1
				.SelectedIndex = i - 1
			End If
		End With
	End Sub
	
	Private Sub cmdUnSetAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUnSetAll.Click
		Dim i As Integer
		With lstGroups
			
			
			If .Items.Count > 0 Then
				For i = 0 To .Items.Count - 1
					If .GetItemChecked(i) Then
						.SetItemChecked(i, False)
					End If
				Next 
				
				' Clearing the selection first makes the later assignment a real change; the list
				' then scrolls to the first item.
				.SelectedIndex = -1
				.TopIndex = 0
				.SelectedIndex = 0
			End If
		End With
	End Sub
	
	Private Sub lstGroups_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstGroups.GotFocus
		' The background color shows whether the list has focus: Window when focused, Ivory when
		' not.
		lstGroups.BackColor = System.Drawing.SystemColors.Window
	End Sub
	
	Private Sub lstGroups_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstGroups.LostFocus
		lstGroups.BackColor = System.Drawing.Color.Ivory
	End Sub
	
	Private Sub grantgroupF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		' F1 opens help only when no modifier key is held.
		If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
		
		Select Case eventArgs.KeyCode
			Case System.Windows.Forms.Keys.F1
				
				Call els4F.ShowHelpContextID(0)
		End Select
		
	End Sub
    Private Sub grantgroupF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        MousePointer = 11
        Me.Refresh()
        ' Me.Tag enters as a numeric parameter for loading the groups; it is later replaced by
        ' "ok" or "cancel".
        Call Get_Gruppen_lst(lstGroups, CStr(lstGroups.Tag), valI(CStr(Me.Tag)))

        ' The buttons stay disabled from Load until the list is filled.
        cmdOk.Enabled = True
        cmdEsc.Enabled = True

        MousePointer = 0 'Default
        ' From here on, any close that is not through a button counts as a user cancel.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub grantgroupF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' FormLoaded stops the setup from running twice; Disposed resets it so the form can be
        ' loaded again.
        If FormLoaded Then Exit Sub
        FormLoaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        Me.CenterToParent()

        Me.Text = LG(927)
        lblGroups.Text = LG(907)
        lblInfo.Text = LG(933)
        opt1(0).Text = LG(929)
        opt1(1).Text = LG(930)

        cmdUnSetAll.Text = LG(7) ' "All Un-Set"
        cmdSetAll.Text = LG(8) ' "All Set"
        cmdOk.Text = LG(9) ' Ok
        cmdEsc.Text = LG(10) ' ESC
        cmdOk.Enabled = False
        cmdEsc.Enabled = False
    End Sub

    Private Sub grantgroupF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing from the title bar or with the keyboard, without a button, reports "cancel".
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then Me.Tag = "cancel"
    End Sub

    Private Sub grantgroupF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub
End Class
