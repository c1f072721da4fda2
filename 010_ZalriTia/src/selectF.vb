''' <summary>
''' A dialog that lets the user pick one row of lvSelect. On Load it takes its captions from LG and
''' records its size, and on Shown it clears Tag and makes sure some row is selected. OK or a
''' double-click stores the chosen row's Name in Tag and sets DialogResult to OK, while Esc sets
''' Cancel. FormClosing puts back the recorded size and two list view settings, and Unload clears
''' the lists before closing.
''' </summary>
Friend Class selectF
    Inherits System.Windows.Forms.Form

    ' settings

    Private fWidth As Integer
    Private fHeight As Integer

    Public Sub Unload()
        With Me
            lstSort.Items.Clear()
            lvSelect.Clear(True)
            .Close()
        End With
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim i As Integer
        Dim ndx As Integer

        ndx = -1
        ' The first selected item wins, and ndx only records whether one was found.
        For i = 0 To lvSelect.ListItems.Count - 1
            With lvSelect.ListItems(i)
                If .Selected = True Then
                    Me.Tag = .Name
                    ndx = i
                    Exit For
                End If
            End With
        Next i

        ' With no selection the dialog stays open, shows LG(37) filled with the first column's
        ' header, and returns focus to the list.
        If ndx = -1 Then
            'nothing selected
            Call MsgBox1(using1S(LG(37), lvSelect.ColumnHeaders(0).Text), vbInformation, "")
            lvSelect.Focus()
            Exit Sub
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

    End Sub

    Private Sub selectF_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        With lvSelect
            ' init list selection
            .FitColumnWidth0(0, lvSelect.ColumnHeaders(0).Width)
            Me.SetTopLevel(True)
            Me.Refresh()
            ' Cleared on every show so that a cancelled pick leaves "" rather than an earlier
            ' choice.
            Me.Tag = ""
            '
            .Focus()
            Dim Selected As Boolean = False
            Dim i As Integer
            If .ListItems.Count > 0 Then
                For i = 0 To .ListItems.Count - 1
                    If .ListItems(i).Selected Then
                        .ListItems(i).EnsureVisible()
                        .ListItems(i).Focused = True
                        Selected = True
                        Exit For
                    End If
                Next
                ' Without an existing selection, the first visible row is selected so that OK
                ' succeeds without a click.
                If Selected = False Then
                    .GetFirstVisible.Selected = True
                End If
            End If
        End With
    End Sub

    Private Sub selectF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        fWidth = Me.Width
        fHeight = Me.Height

        lvSelect.SmallIcons = imgTreeIcons

        ' LoadLanguage must already have filled LG, or these captions are empty.
        cmdOK.Text = LG(21)
        cmdEsc.Text = LG(31)

    End Sub

    Private Sub selectF_FormClosing(ByVal Sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If Me.Width <> fWidth Then Me.Width = fWidth
        If Me.Height <> fHeight Then Me.Height = fHeight

        lvSelect.SortKey = -1
        lvSelect.FullRowSelect = True

    End Sub

    Private Sub selectF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed


    End Sub

    Private Sub lvSelect_DblClick() Handles lvSelect.DblClick
        ' A double-click goes through the same selection check as the OK button.
        Call cmdOk_Click(cmdOK, New System.EventArgs())
    End Sub

End Class
