' The line server's find dialog for its list views (areaconfigF, aufenthaltF through
' DEVICE2.Find_lv): the members Find_lv and UnloadFindForm call.
Friend Class findlvF
    Inherits System.Windows.Forms.Form

    Friend WithEvents cbFind As New ComboBox
    Friend WithEvents cmdSearch As New Button
    Friend WithEvents cmdEsc As New Button

    Dim lvX As skctrl4.ctrl_lv

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.Manual
        Me.ClientSize = New Size(330, 40)
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        cbFind.SetBounds(8, 10, 150, 21)
        cmdSearch.SetBounds(166, 8, 75, 25)
        cmdSearch.Text = "Suchen"
        cmdEsc.SetBounds(247, 8, 75, 25)
        cmdEsc.Text = "Abbrechen"
        cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Controls.AddRange(New Control() {cbFind, cmdSearch, cmdEsc})
        Me.AcceptButton = cmdSearch
        Me.CancelButton = cmdEsc
    End Sub

    Public Sub Unload()
        Me.Close()
        Me.Dispose()
    End Sub

    Public Sub Set_ListView(ByVal lv1 As skctrl4.ctrl_lv)
        lvX = lv1
    End Sub

    Public Sub Set_ParentData(ByVal xLeft As Integer, ByVal xTop As Integer, ByVal xxCaption As String)
        Me.Text = xxCaption
        Me.SetBounds(xLeft - cbFind.Left, xTop, 0, 0, BoundsSpecified.Location)
    End Sub

    ''' <summary>
    ''' Selects the next item after the selected one whose text or sub-item text holds the
    ''' search text (case-insensitive), wrapping round to the top.
    ''' </summary>
    Public Sub cmdSearchX()
        Dim xS As String = cbFind.Text
        If xS = "" Or lvX Is Nothing Then Beep() : Exit Sub
        If Not cbFind.Items.Contains(xS) Then cbFind.Items.Insert(0, xS)
        Dim n As Integer = lvX.Items.Count
        Dim start As Integer = 0
        If lvX.SelectedIndices.Count > 0 Then start = lvX.SelectedIndices(0) + 1
        For k As Integer = 0 To n - 1
            Dim item As ListViewItem = lvX.Items((start + k) Mod n)
            For Each si As ListViewItem.ListViewSubItem In item.SubItems
                If InStr(1, si.Text, xS, CompareMethod.Text) > 0 Then
                    lvX.SelectedItems.Clear()
                    item.Selected = True
                    item.Focused = True
                    item.EnsureVisible()
                    Exit Sub
                End If
            Next
        Next
        Beep()
    End Sub

    Private Sub cmdSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSearch.Click
        cmdSearchX()
    End Sub
End Class
