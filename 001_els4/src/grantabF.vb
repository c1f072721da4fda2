''' <summary>
''' Dialog that sets two output bits of the device in xdevice(1) for every item selected in
''' cardshowF.lvCardShow. Load adds two check boxes and labels and leaves the buttons disabled.
''' Shown then fills the captions and reads each selected item's sBytes value from
''' quadalin.Device_Rechte, merging them into sBitArray. On OK, boxes that differ from sBitArray are
''' copied into sBitUpdate, and Set_SBits_Update writes new flags per item in one transaction,
''' leaving the updated count in cmdOk.Tag. While MousePointer is nonzero the form is busy, and OK,
''' Cancel and user closing are blocked.
''' </summary>
Friend Class grantabF
    Inherits System.Windows.Forms.Form

    Private lv1 As skctrl4.ctrl_lv
    ''' <summary>
    ''' Merged state per output at indices 1 and 2: -1 before any item is read, 0 or 1 while all
    ''' selected items agree, and 2 once they differ.
    ''' </summary>
    Private sBitArray(2) As Integer
    ''' <summary>
    ''' Requested change per output: -1 leaves each item's bit as it is; any other value is the
    ''' check state chosen in the dialog.
    ''' </summary>
    Private sBitUpdate(2) As Integer

    ''' <summary>
    ''' Records why the form is closing; FormClosing applies its busy check and cancel tag only
    ''' while this is still ulUser.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Public Sub Unload()
        If Not FormLoaded Then Exit Sub
        On Error Resume Next ' Ignore errors if unload twice.

        Dim i As Short
        ' Removes the control-array elements added in Load, highest index first; element 0 is not
        ' loaded there and stays.
        For i = 2 To 1 Step -1
            ' Unload the rest of the controls.
            Me.chkSBits.Unload(i)
            Me.lblSBits.Unload(i)
        Next
        On Error GoTo 0

        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    Dim FormMousePtr As Integer
    ''' <summary>
    ''' Maps pointer codes onto cursors (0 default, 11 wait, 13 app starting); any other value
    ''' raises a run-time error. The stored value also serves as the busy flag checked by the
    ''' buttons and FormClosing.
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
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Replaces the LG default captions with per-output descriptions from
    ''' quadalin.IO_Device_OutputDesc, keyed by DeviceNr and output 1 or 2. An empty description
    ''' keeps the default, and a True found flag ends the loop before that output's caption is set.
    ''' </summary>
    Private Sub Get_OutputDescAll()

        Dim found As Boolean
        Dim ausgang As Short
        Dim ausgangDesc As String

        Dim Fieldname As String = "Beschreibung"
        Dim Where As String
        Dim Whereall As String = "where DeviceNr=" & xdevice(1).DeviceNr & " and Ausgang="
        For ausgang = 1 To 2
            Where = Whereall & ausgang
            ausgangDesc = ELS_4.Get_Field("quadalin.IO_Device_OutputDesc", Fieldname, Where, found, False)
            If found Then Exit For
            If ausgangDesc <> "" Then Me.chkSBits(ausgang).Text = ausgangDesc
        Next
    End Sub
    ''' <summary>
    ''' Folds one item's flags into sBitArray, with bit 0 for output 1 and bit 1 for output 2.
    ''' Example: items with 1 and then 3 leave output 1 at 1 (set both times), while output 2 goes 0
    ''' and then 2 (clear, then set).
    ''' </summary>
    Private Sub Set_SBytesDevice(ByVal sBytesDevice As Integer)
        Dim ausgang As Integer
        Dim j As Integer = sBytesDevice
        For ausgang = 1 To 2
            If (j And 1) = 1 Then
                If sBitArray(ausgang) = -1 Then
                    sBitArray(ausgang) = 1
                Else
                    If sBitArray(ausgang) <> 1 Then sBitArray(ausgang) = 2
                End If
            Else
                If sBitArray(ausgang) = -1 Then
                    sBitArray(ausgang) = 0
                Else
                    If sBitArray(ausgang) <> 0 Then sBitArray(ausgang) = 2
                End If
            End If
            ' Shifts the next output's bit down into bit 0.
            j = j \ 2
        Next
    End Sub
    ''' <summary>
    ''' Walks the selected items of cardshowF.lvCardShow, taking StammNr from the item name from
    ''' character 15 onward. Each item's sBytes is merged into sBitArray, and then the check boxes
    ''' are set. lv1 is held only during the call.
    ''' </summary>
    Private Sub Get_SBits_Array()
        lv1 = cardshowF.lvCardShow

        Dim found As Boolean

        Dim item As System.Windows.Forms.ListViewItem
        Dim ausgang As Short
        Dim sBytesDevice As Integer

        Dim Fieldname As String = "sBytes"
        Dim DeviceNr As Integer = xdevice(1).DeviceNr

        Dim stammNr As Integer
        Dim Where As String
        Dim NextItemNr As Integer
        Dim sBytesDeviceStr As String
        Do
            item = lv1.Get_NextSelected(NextItemNr)
            If item Is Nothing Then Exit Do
            stammNr = valI(Mid$(item.Name, 15))
            Where = "where StammNr=" & stammNr & " and DeviceNr=" & DeviceNr
            sBytesDeviceStr = ELS_4.Get_Field("quadalin.Device_Rechte", Fieldname, Where, found, False)
            If found Then Exit Do
            sBytesDevice = valHexStrI(sBytesDeviceStr)
            ' Any stored value other than 1 or 2, including 0, counts as both outputs set (3);
            ' Set_SBits_Update writes 0 for that case.
            Select Case sBytesDevice
                Case 1, 2
                Case Else
                    sBytesDevice = 3
            End Select
            Set_SBytesDevice(sBytesDevice)
        Loop

        For ausgang = 1 To 2
            Me.chkSBits(ausgang).CheckState = CCheckBoxState(sBitArray(ausgang))
        Next

        lv1 = Nothing
    End Sub
    ''' <summary>
    ''' Writes new sBytes flags for each selected item for which Get_Device_Rechte returns True.
    ''' Returns the number of rows updated, or 0 when the work was rolled back.
    ''' </summary>
    Private Function Set_SBits_Update() As Integer

        lv1 = cardshowF.lvCardShow

        Dim found As Boolean
        Dim item As System.Windows.Forms.ListViewItem
        Dim sBytesDevice As Integer
        Dim mndtnr As Integer
        Dim ausgang As Integer
        Dim Fieldname As String
        Dim DeviceNr As Integer
        Dim stammNr As Integer
        Dim Where As String
        Dim sBytesDeviceStr As String
        Dim updateCount, changeFlags, rechte, j As Integer
        Fieldname = "sBytes"
        DeviceNr = xdevice(1).DeviceNr
        mndtnr = xdevice(1).DeviceMndt
        Dim NextItemNr As Integer
        Do
            item = lv1.Get_NextSelected(NextItemNr)
            If item Is Nothing Then Exit Do

            stammNr = valI(Mid(item.Name, 15))
            If Get_Device_Rechte(stammNr, DeviceNr, rechte) Then
                Where = "where StammNr=" & stammNr & " and DeviceNr=" & DeviceNr
                sBytesDeviceStr = ELS_4.Get_Field("quadalin.Device_Rechte", Fieldname, Where, found, False)
                If found Then Exit Do
                sBytesDevice = valHexStrI(sBytesDeviceStr)
                Select Case sBytesDevice
                    Case 1, 2
                    Case Else
                        sBytesDevice = 3
                End Select
                ' Starts from the current flags and applies only the outputs the user changed: a
                ' requested 0 clears the bit (Or, then Xor), and any other value sets it. Example:
                ' current 3, sBitUpdate(1)=0 and sBitUpdate(2)=-1 give 3 Or 1 = 3, then Xor 1 = 2.
                changeFlags = sBytesDevice
                j = 1
                For ausgang = 1 To 2
                    If sBitUpdate(ausgang) <> -1 Then
                        changeFlags = changeFlags Or j
                        If sBitUpdate(ausgang) = 0 Then changeFlags = changeFlags Xor j
                    End If
                    j = j * 2
                Next
                If changeFlags <> sBytesDevice Then
                    ' Both outputs (3) are stored as 0, matching the read side that turns 0 into
                    ' 3; items whose flags did not change are not written.
                    If changeFlags > 2 Then changeFlags = 0
                    If Not Update_Device_Rechte_OEM(stammNr, DeviceNr, 0, 0, 0, 0, 0, 0, 0, changeFlags, 0, bediener, mndtnr, False, True, False) Then found = True : Exit Do
                    updateCount = updateCount + 1
                End If
            End If
        Loop
        ' All updates share one transaction: a failed update or a failed Commit rolls everything
        ' back, and the returned count drops to 0.
        If updateCount > 0 Then
            If found Then
                Rollback() : updateCount = 0
            ElseIf Not Commit() Then
                Rollback() : updateCount = 0
            End If
        End If

        lv1 = Nothing
        Return updateCount
    End Function

    Private Sub cmdEsc_Click(sender As System.Object, e As System.EventArgs) Handles cmdEsc.Click
        ' While busy, DialogResult None keeps the dialog open; otherwise the tag and unload mode
        ' are set so that FormClosing leaves them alone.
        If MousePointer <> 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.None
        Else
            Me.Tag = "cancel"
            UnloadMode = CONSTS.UnloadModeEnum.ulCancel
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub cmdOk_Click(sender As System.Object, e As System.EventArgs) Handles cmdOk.Click
        ' In mouse transitions
        If MousePointer <> 0 Then Exit Sub

        MousePointer = 11

        cmdOk.Enabled = False
        cmdEsc.Enabled = False

        Dim ausgang As Short

        For ausgang = 1 To 2
            ' Only outputs whose box differs from the merged starting state are marked for update.
            ' This comparison relies on the CheckState values 0, 1 and 2 matching the sBitArray
            ' codes.
            If Me.chkSBits(ausgang).CheckState <> sBitArray(ausgang) Then
                sBitUpdate(ausgang) = Me.chkSBits(ausgang).CheckState
            End If
        Next

        Dim count As Integer = Set_SBits_Update()

        ' The number of updated rows is handed back as text in cmdOk.Tag.
        Me.cmdOk.Tag = CStr(count)

        Me.Tag = "ok"

        MousePointer = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub grantabF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only a plain F1, without modifier keys, opens help.
        If e.Shift Or e.Control Or e.Alt Then Exit Sub

        Select Case e.KeyCode
                Case Windows.Forms.Keys.F1    ' F1 = 112

                    els4F.ShowHelpContextID(0)
        End Select
    End Sub

    Private Sub grantabF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Refresh paints the form before the database reads below run under the wait cursor.
        MousePointer = 11
        Me.Refresh()

        ' Get the captions.
        Me.chkSBits(1).Text = LG(1452)
        Me.chkSBits(2).Text = LG(1453)

        ' Must run after the LG captions are set so that non-empty descriptions override them.
        Get_OutputDescAll()

        Get_SBits_Array()


        ' Reenable all disabled controls.
        Me.cmdOk.Enabled = True
        Me.cmdEsc.Enabled = True

        MousePointer = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulUser

    End Sub

    Dim FormLoaded As Boolean

    Private Sub grantabF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If FormLoaded Then Exit Sub ' Quit loading (e.g. error in Form_Load).

        FormLoaded = True

        ' Anything that cancels load should occur before this line!
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        Dim toppos As Integer
        ' Grows the form and frame and moves both buttons down by 18, the same step used between
        ' the added rows below.
        toppos = 18

        Me.Height = Me.Height + toppos
        Me.frmAB.Height = Me.frmAB.Height + toppos
        Me.cmdOk.Top = Me.cmdOk.Top + toppos
        Me.cmdEsc.Top = Me.cmdEsc.Top + toppos

        ' Center the form on its parent.

        Me.CenterToParent()

        ' Set up form according to language
        Me.Text = Format2(LG(380), LG(1452) & " - " & LG(1453))
        Me.frmAB.Text = " " & Format2(LG(1172), xdevice(1).DeviceDesc) & " "

        Dim ausgang As Short
        toppos = Me.chkSBits(0).Top

        ' The sBitUpdate value set here is replaced by -1 in the next loop, so every output starts
        ' as "no change".
        For ausgang = 1 To 2
            sBitArray(ausgang) = -1  ' -1 =selected val
            sBitUpdate(ausgang) = 0   'init value for notselected devices
        Next

        ' Load additional lable/entry.
        ' Move the labels/textboxes into position.
        For ausgang = 1 To 2
            sBitUpdate(ausgang) = -1
            ' Elements 1 and 2 are added at runtime, starting at element 0's top and spaced 18
            ' apart, with labels [A] and [B].
            Me.lblSBits.Load(ausgang) ' load additional lable/entry
            Me.lblSBits(ausgang).Top = toppos
            Me.lblSBits(ausgang).Text = "[" & Chr(64 + ausgang) & "]"
            Me.lblSBits(ausgang).Visible = True
            Me.chkSBits.Load(ausgang) ' load additional lable/entry
            Me.chkSBits(ausgang).Top = toppos
            Me.chkSBits(ausgang).Text = ".........."
            Me.chkSBits(ausgang).Visible = True
            toppos = toppos + 18
        Next ausgang

        Me.cmdOk.Text = LG(9)
        Me.cmdEsc.Text = LG(10)

        'Enable Set Ture aftr form is loaded comepletely,
        'to avoid Exception raise by printform of MDIchilderen
        Me.cmdOk.Enabled = False
        Me.cmdEsc.Enabled = False
    End Sub

    Private Sub grantabF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only closes started by the user are checked here; OK, Cancel and Unload change
        ' UnloadMode first.
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            ' In mouse transitions, do not close
            If MousePointer <> 0 Then
                e.Cancel = True
            Else
                Me.Tag = "cancel"
            End If
        End If
    End Sub

    Private Sub grantabF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clears the flag that Load and Unload check.
        FormLoaded = False
    End Sub

    ''' <summary>
    ''' Keeps at least one output checked: unchecking one box while the other is Unchecked checks
    ''' the other, since a stored 0 already means both. Only Unchecked triggers this, so an
    ''' Indeterminate partner is left alone.
    ''' </summary>
    Private Sub chkSBits_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSBits.CheckStateChanged ' Eventsender auslesen
        Dim Index As Short = Me.chkSBits.GetIndex(sender)

        If Me.chkSBits(Index).CheckState = System.Windows.Forms.CheckState.Unchecked Then
            If Index = 1 Then
                If Me.chkSBits(2).CheckState = System.Windows.Forms.CheckState.Unchecked Then

                    Me.chkSBits(2).CheckState = System.Windows.Forms.CheckState.Checked
                End If
            Else
                If Me.chkSBits(1).CheckState = System.Windows.Forms.CheckState.Unchecked Then

                    Me.chkSBits(1).CheckState = System.Windows.Forms.CheckState.Checked
                End If
            End If

        End If
    End Sub

End Class
