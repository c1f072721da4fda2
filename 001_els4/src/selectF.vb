''' <summary>
''' Lets the user pick one entry from lvSelect and returns it through Tag and DialogResult: OK puts
''' the first selected item's Name in Tag, while Esc or a plain window close puts "cancel" there.
''' UnloadMode records how the dialog ended, and FormClosing uses it to treat an unmarked close as a
''' cancel. Load's one-time setup runs only while the shared selectF_loaded flag is False, and
''' Disposed clears that flag again. FormClosing restores the recorded size and resets list view
''' settings and the help context for the next use.
''' </summary>
Friend Class selectF

    '----------------------------------------------------------------------------
    '
    '  project     : els4
    '  File        : selectF.frm
    '  Description : el4 select form 
    '
    '----------------------------------------------------------------------------
    '
    '----0.1.001----------16.08.2010---bei Programmstart immer oben-links-----
    '                                   und Zentriert zu seinem Parent platzieren
    '----0.1.000----------08.08.2010---abgleiten von selectF.frm------------------------

    Private f1 As findlvF
    ''' <summary>
    ''' Load sets ulLoading, Shown resets it to ulUser, and OK, Esc and Unload each overwrite it
    ''' before closing, so FormClosing can tell their closes apart from any other close.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    Private fWidth As Integer
    Private fHeight As Integer


    ''' <summary>
    ''' Empties both lists, unloads the find form held in f1 and marks ulUnload before Close, so
    ''' FormClosing does not rewrite Tag as a cancel.
    ''' </summary>
    Public Sub Unload()
        lstSort.Items.Clear()
        lvSelect.Clear(True)
        UnloadNewFindLvF(f1)
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
        Return

    End Sub

    ' variable für expandierte funktion helpcontext
    Private FormHelpContextID As Integer
    ' property erstellen (zum festlegen der helpcontext id) === darf nur einmal vorkommen!
    Public Property HelpContextID() As Integer
        Get
            Return FormHelpContextID
        End Get
        Set(ByVal value As Integer)
            FormHelpContextID = value
        End Set

    End Property

    Private Sub cmdEsc_Click(sender As Object, e As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        ' When the form is shown with ShowDialog, setting DialogResult closes it.
        Me.DialogResult = DialogResult.Cancel
        Return

    End Sub

    Private Sub cmdOk_Click(sender As Object, e As System.EventArgs) Handles cmdOK.Click

        Dim I As Integer
        Dim singleselected As Boolean

        ' Only the first selected item in list order counts: with items 2 and 5 selected, Tag gets
        ' item 2's Name.
        For I = 0 To lvSelect.ListItems.Count - 1
            If lvSelect.ListItems(I).Selected Then
                Me.Tag = lvSelect.ListItems(I).Name
                singleselected = True
                Exit For
            End If
        Next
        ' With no selection the dialog stays open, shows a message built with the first column's
        ' header text and returns focus to the list.
        If Not singleselected Then
            MsgBox1(using1S(ELS_4.LG(77), lvSelect.ColumnHeaders(0).Text), MsgBoxStyle.Information, "")
            lvSelect.Focus()
            Return
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = DialogResult.OK
        Return

    End Sub

    Private Sub selectF_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F1 opens help only when no modifier key is held.
        If e.Shift Or e.Control Or e.Alt Then Return
        Select Case e.KeyCode
            Case Keys.F1 'Help
                els4F.ShowHelpContextID(Me.HelpContextID)
                Return
        End Select

    End Sub

    Private Sub selectF_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown

        lvSelect.FitColumnWidth0(0, lvSelect.ColumnHeaders(0).Width)

        Me.SetTopLevel(True)
        Me.Refresh()
        ' Tag is cleared on each showing, so a result from an earlier use is not read back.
        Me.Tag = ""
        With lvSelect
            .Focus()
            If .ListItems.Count > 0 Then
                Dim i As Integer, singleselected As Boolean
                For i = 0 To .ListItems.Count - 1
                    If .ListItems(i).Selected Then
                        .ListItems(i).EnsureVisible()
                        .ListItems(i).Focused = True
                        singleselected = True
                        Exit For
                    End If
                Next
                ' If no item was preselected, the first visible item is selected so that OK has
                ' something to return.
                If Not singleselected Then
                    .GetFirstVisible().Selected = True
                End If
            End If
        End With

        UnloadMode = CONSTS.UnloadModeEnum.ulUser
        Return

    End Sub

    Private Sub selectF_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ' On a repeat load only the position is redone: the form is centered on the active form
        ' when it has no parent, and on its parent otherwise.
        If selectF_loaded Then

            If Me.Parent Is Nothing Then
                CenterForm(Me, Form.ActiveForm)
            Else
                Me.CenterToParent()
            End If
            Return
        End If
        selectF_loaded = True

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        'default fenstergroesse aufzeichnen
        fWidth = Me.Width
        fHeight = Me.Height

        '  SmallIcons der LVs in der selectLst setzen
        lvSelect.SmallIcons = imgTreeIcons

        CenterForm(Me, Form.ActiveForm)

        cmdOK.Text = LG(9) 'ok
        cmdEsc.Text = LG(10) 'esc

        Return

    End Sub

    Private Sub selectF_FormClosing(Sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' A close that no button and no Unload marked, such as the window's close box, counts as a
        ' cancel.
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            Me.Tag = "cancel"
            UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        End If
        If Me.Width <> fWidth Then
            Me.Width = fWidth
        End If
        If Me.Height <> fHeight Then
            Me.Height = fHeight
        End If
        ' Clears any sort key so that it does not carry over to the next use.
        lvSelect.SortKey = -1
        lvSelect.FullRowSelect = True    ' falls zwischendurch als treeview verwendet

        HelpContextID = 0

        Return

    End Sub

    Private Sub selectF_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        selectF_loaded = False
        Return

    End Sub

    Private Sub lvSelect_DblClick() Handles lvSelect.DblClick
        ' A double click goes through the same selection check as OK.
        Call cmdOk_Click(cmdOK, New System.EventArgs)
        Return

    End Sub

    Private Sub lvSelect_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvSelect.xStartFind
        Find_lv(Me, f1, lvSelect, FindNext)
        findlvF_loaded = True
        Return

    End Sub

End Class
