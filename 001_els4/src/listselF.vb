' Lets the user tick entries in a checked list box, with buttons to tick or clear all and to
' confirm or cancel, and a label counting ticked entries against the total. UnloadMode records why
' the form closes, so FormClosing can turn a close not made by a button or Unload into a cancel;
' the outcome is left in Tag as "ok" or "cancel". ShiftPressed makes moving through the list with
' Shift held tick each entry reached.
Imports System.Windows.Forms

Friend Class listselF

    Dim ShiftPressed As Boolean
    Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    Private FormHelpContextID As Integer
    Private FormLoaded As Boolean

    Public Property HelpContextID() As Integer
        Get
            HelpContextID = FormHelpContextID
        End Get
        Set(ByVal value As Integer)
            FormHelpContextID = value
        End Set
    End Property

    ''' <summary>
    ''' Closes the form from code; setting ulUnload first keeps FormClosing from recording the close
    ''' as a user cancel. Does nothing if the form is not loaded.
    ''' </summary>
    Public Sub Unload() ' loadinfoF

        If Not FormLoaded Then Exit Sub

        UnloadMode = CONSTS.UnloadModeEnum.ulUnload

        Me.Close()

    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click

        ' Tag and UnloadMode are set before DialogResult, because assigning DialogResult closes a
        ' modal dialog and FormClosing then reads UnloadMode.
        Me.Tag = "cancel"
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        Me.Tag = "ok"
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub cmdSetAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetAll.Click

        'alle Eintraege markieren

        With lstSelect
            Dim i, SelectedIndex, TopIndex As Integer
            TopIndex = .TopIndex
            SelectedIndex = .SelectedIndex
            ' The count handler writes only while the list is visible, so the loop does not
            ' rewrite the label per item; each newly ticked item also becomes the selection. The
            ' old scroll position and selection are restored afterwards.
            .Visible = False 'verhindert lstSelect_Click...
            For i = 0 To .Items.Count - 1
                If .GetItemChecked(i) = False Then
                    .SelectedIndex = i
                    .SetItemChecked(i, True)
                End If
            Next i
            .SelectedIndex = -1
            .TopIndex = TopIndex
            .Visible = True
            .SelectedIndex = SelectedIndex
            ' This call updates the count once even when restoring the selection raised no change
            ' event, for example when nothing was selected before.
            lstSelect_SelectedIndexChanged(lstSelect, New System.EventArgs())
        End With

    End Sub

    Private Sub cmdUnSetAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUnSetAll.Click

        ' Alle Eintraege demarkieren

        With lstSelect
            Dim i, TopIndex As Integer

            TopIndex = .TopIndex

            .Visible = False 'verhindert lstSelect_Click... 

            For i = 0 To .Items.Count - 1
                If .GetItemChecked(i) Then .SetItemChecked(i, False)
            Next i

            .TopIndex = TopIndex
            .Visible = True
            lstSelect_SelectedIndexChanged(lstSelect, New System.EventArgs())
        End With


    End Sub

    Private Sub listselF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.Shift Or e.Control Or e.Alt Then Exit Sub
        Select Case e.KeyCode
            Case Keys.F1 : els4F.ShowHelpContextID(HelpContextID)
        End Select

    End Sub

    Private Sub listselF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' A caller that hides lblCount gets no count; otherwise the label is filled now, since the
        ' handler writes only while the form is visible.
        If lblCount.Visible Then _
        lstSelect_SelectedIndexChanged(lstSelect, New System.EventArgs())

        UnloadMode = CONSTS.UnloadModeEnum.ulUser

    End Sub

    Private Sub listselF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If FormLoaded Then Exit Sub
        FormLoaded = True

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        CenterToScreen()

        lblCount.Text = "" ' späteres lblCount.Visible = false verhindert lstSelect_Click...


        cmdUnSetAll.Text = LG(7) ' "Entmarkieren"
        cmdSetAll.Text = LG(8) ' "Alle markieren"
        cmdOk.Text = LG(9) ' "OK"
        cmdEsc.Text = LG(10) ' "Abbruch"

    End Sub

    Private Sub listselF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' A close not set up by a button or Unload still has ulUser here, so it is recorded as a
        ' cancel.
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            Me.Tag = "cancel"
            UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        End If

        Me.lblCount.Text = ""
        ' The help context is cleared on every close, so it must be set again before each showing.
        Me.HelpContextID = 0

    End Sub

    Private Sub listselF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub

    Private Sub lstSelect_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSelect.SelectedIndexChanged

        If Visible AndAlso lstSelect.Visible Then lblCount.Text = using2I("# / #", lstSelect.CheckedIndices.Count, lstSelect.Items.Count)
        ' While Shift is held, each entry the selection moves to is ticked.
        If ShiftPressed Then lstSelect.SetItemChecked(lstSelect.SelectedIndex, True)

    End Sub

    Private Sub lstSelect_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstSelect.KeyDown

        ShiftPressed = e.Shift

    End Sub


    Private Sub lstSelect_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstSelect.KeyUp

        ShiftPressed = e.Shift

    End Sub

    Private Sub lstSelect_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSelect.Leave

        ' Reset on leaving the list so a Shift release outside it cannot leave ticking switched
        ' on.
        ShiftPressed = False

    End Sub

End Class
