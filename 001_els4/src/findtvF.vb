' Find dialog for a tree view. Set_TreeView flattens the nodes below the first root into NodeArray
' in pre-order, and each search click walks that array from the node after the current selection,
' wrapping around, to select and click the next node whose text contains the typed pattern. The
' pattern is split at "*" into up to eight pieces that must appear in order. State between clicks
' lives in Static locals of cmdSearchX and in Me.Tag, where "insert" forces the pattern to be
' parsed again; until Set_TreeView has run, NodesCount is 0 and a search does nothing.
Option Strict Off
Option Explicit On

Friend Class findtvF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Pre-order list of the nodes below the first root, leaving out the children of any node whose
    ''' only child has text "-"; indexes run from 0 to NodesCount - 1.
    ''' </summary>
    Dim NodeArray() As TreeNode
    Dim tvX As skctrl4.ctrl_tv
    Dim tvCaption As String

    ' used for Form_Unload --> UnloadMode
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    ''' <summary>
    ''' Number of used entries in NodeArray; the search treats positions as 1-based, so position x
    ''' is NodeArray(x - 1).
    ''' </summary>
    Dim NodesCount As Integer
    ''' <summary>
    ''' True while a search runs, so FormClosing cancels any close, Unload included, until
    ''' cmdSearch_Click finishes.
    ''' </summary>
    Dim CancelClosing As Boolean
    Dim FormLoaded As Boolean

    Public Sub Unload()
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    Private Sub BuildNodesArray(ByVal ParentNode As TreeNode)
        Dim iCount As Integer
        For iCount = 0 To ParentNode.Nodes.Count - 1
            NodesCount = NodesCount + 1
            NodeArray(NodesCount) = ParentNode.Nodes(iCount)
            ' GetNodeCount(False) counts only direct children.
            If ParentNode.Nodes(iCount).GetNodeCount(False) > 0 Then                '0 for direct descendants only
                ' If currnode=dummy node, avoid double search of this branch

                If ParentNode.Nodes(iCount).Nodes.Count = 1 _
                            And (ParentNode.Nodes(iCount).Nodes(0).Text = "-") Then
                Else
                    ' A node whose single child has text "-" is stored itself, but nothing below
                    ' it is stored or searched.
                    BuildNodesArray(ParentNode.Nodes(iCount))
                End If
            End If
        Next
    End Sub

    Public Sub Set_TreeView(ByVal tv1 As skctrl4.ctrl_tv)
        tvX = tv1
        ' GetNodeCount(True) counts every node; minus 2 leaves room for all but the first root,
        ' e.g. 10 nodes give NodeArray(0 To 8), nine entries.
        ReDim NodeArray(tvX.GetNodeCount(True) - 2)      'first obj is not extracted
        ' Starts at -1 because BuildNodesArray increments before storing; adding 1 afterwards
        ' turns the last index into a count.
        NodesCount = -1
        Call BuildNodesArray(tvX.Nodes(0))
        NodesCount = NodesCount + 1
    End Sub

    Public Sub Set_ParentData(ByVal xLeft As Integer, ByVal xTop As Integer, ByVal xxCaption As String)
        Me.tvCaption = xxCaption
        ' Only X and Y are applied; the form is shifted left by cbFind.Left so the combo box lines
        ' up with xLeft.
        Me.SetBounds(xLeft - Me.cbFind.Left, xTop, 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)
        TVLV_FCT.ValidateVisible(Me)
    End Sub

    Sub cmdSearchX()
        ' These Static locals keep the pattern pieces (indexes 1 to 8), the pattern, the piece
        ' count, the first hit, the start position and the last hit between clicks.
        Static SearchNodeTextArr(8) As String
        Static Suchtext As String = ""
        Static NodesX As Integer
        Static ActArrayNumber As Integer
        Static StartNode As Integer
        Static PrevNode As Integer
        Dim TmpEsc As String
        Dim ComboText As String
        Dim x As Integer
        Dim n As Integer
        Dim p1 As Integer
        Dim NDX As Integer
        Dim MAX As Integer
        Dim Nd As skctrl4.ctrl_tv

        TmpEsc = cbFind.Text
        If TmpEsc = "" Then
            If Me.Visible Then
                ELS4_FCT.BeepZ()
                cbFind.Focus()
                Exit Sub
            End If
        Else
            Nd = tvX
            ' A changed pattern, or a start position beyond the current node count, makes the code
            ' below parse the pattern again.
            If ((TmpEsc <> Suchtext) Or (StartNode > NodesCount)) Then
                Me.Tag = "insert"
            End If
            Suchtext = TmpEsc
            If NodesCount < 1 Then Exit Sub
            For x = 0 To NodesCount - 1
                If NodeArray(x).IsSelected Then Exit For
            Next x
            ' x is now the 1-based position of the selected node; with nothing selected it stays
            ' NodesCount, so the walk below wraps to position 1.
            If x <> NodesCount Then x = x + 1

            If CStr(Me.Tag) = "insert" Then
                ' The added "*" closes the last piece: "ab*cd" becomes "ab*cd*" and yields "ab"
                ' and "cd"; empty pieces, as from "**", are skipped.
                ComboText = Suchtext & "*"
                NodesX = 0
                p1 = 1
                Do
                    n = InStr(p1, ComboText, "*", CompareMethod.Text)
                    If n = 0 Then Exit Do
                    If n - p1 > 0 Then
                        TmpEsc = Mid$(ComboText, p1, n - p1)
                        NodesX = NodesX + 1
                        SearchNodeTextArr(NodesX) = TmpEsc
                        If NodesX = 8 Then Exit Do
                    End If
                    p1 = n + 1
                Loop
                ' A pattern of only "*" gives one empty piece; InStr finds an empty string at the
                ' start position, so every node matches.
                If NodesX = 0 Then NodesX = 1 : SearchNodeTextArr(1) = ""
                With cbFind
                    For NDX = 0 To .ListCount - 1
                        If .List(NDX) = Suchtext Then Exit For
                    Next
                    If .ListCount = 0 Or NDX = .ListCount Then
                        .AddItem(Suchtext, 0)
                    End If
                End With
                ActArrayNumber = -1
                PrevNode = -1
                StartNode = x
                Me.Tag = "Key_nothing"

            ElseIf CStr(Me.Tag) = "update" AndAlso x <> PrevNode Then
                ' With Tag "update" and a selection that moved since the last hit, the round
                ' restarts from the new selection.
                ActArrayNumber = -1
                PrevNode = -1

                StartNode = x
            End If

            Do
                ' The walk tests the node after x first and wraps from the last position to 1, so
                ' the start node is tested last.
                x = x + 1
                If x > NodesCount Then x = 1

                TmpEsc = LCase$(NodeArray(x - 1).Text)
                p1 = 1
                MAX = 1
                n = InStr(p1, TmpEsc, SearchNodeTextArr(MAX), CompareMethod.Text)
                ' Each piece is searched from one character after the previous piece's start, so
                ' pieces must appear in that order and may overlap; n > 0 afterwards means every
                ' piece was found.
                Do While (n > 0) And (NodesX > 1) And (MAX < NodesX)
                    MAX = MAX + 1
                    p1 = n + 1
                    n = InStr(p1, TmpEsc, SearchNodeTextArr(MAX), CompareMethod.Text)
                Loop
                If n > 0 Then
                    ' Reaching the first hit of this round again ends the walk as not found, so
                    ' cycling through all matches ends with the message.
                    If x <> ActArrayNumber Then
                        Nd.SelectedNode = NodeArray(x - 1)
                        NodeArray(x - 1).EnsureVisible()
                        Nd.DoClick()
                        If ActArrayNumber = -1 Then ActArrayNumber = x
                        PrevNode = x
                        Exit Sub
                    End If
                    Exit Do
                ElseIf x = StartNode Then
                    Exit Do
                End If
            Loop
            ' String not found
            Dim hasBeenSet As Boolean
            ' Back colour auto-setting is switched off while the message box shows and restored
            ' only if this code switched it off.
            If Not tvX.DisableBackColorAutoSet Then
                tvX.DisableBackColorAutoSet = True
                hasBeenSet = True
            End If
            ELS4_FCT.MsgBox1(els4.ELS_4.LG(936) & "...", MsgBoxStyle.Information, tvCaption)
            If hasBeenSet Then
                tvX.DisableBackColorAutoSet = False
            End If

            Nd = Nothing
            ' Clearing the pattern makes the next click parse it again and start a new round.
            Suchtext = ""
        End If
    End Sub

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        ' Setting DialogResult closes the form when it is shown modally; Tag "cancel" and ulCancel
        ' record why it closed.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click
        Dim iTmp As Integer
        Dim TmpESC As String
        CancelClosing = True
        cmdSearch.Enabled = False
        cmdEsc.Enabled = False
        iTmp = ELS4_FCT.ScreenMousePointer
        ' The previous pointer is restored afterwards; DoEvents lets the disabled buttons and the
        ' pointer repaint before the search runs.
        ELS4_FCT.ScreenMousePointer = 13
        System.Windows.Forms.Application.DoEvents()
        cmdSearchX()
        ' Selecting all the text lets the next typed pattern replace it.
        cbFind.SelectionStart = 0
        TmpESC = cbFind.Text
        cbFind.SelectionLength = Len(TmpESC)
        ELS4_FCT.ScreenMousePointer = iTmp
        cmdEsc.Enabled = True
        cmdSearch.Enabled = True
        CancelClosing = False
    End Sub

    Private Sub findtvF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
        Dim Index As System.Windows.Forms.Keys = eventArgs.KeyCode
        Select Case Index
            Case System.Windows.Forms.Keys.F1 : els4.els4F.ShowHelpContextID(0)
        End Select
    End Sub

    Private Sub findtvF_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ELS4_FCT.xSetFocus((cbFind), False)
        ' Loading ends once the form is shown; later closes count as user closes unless Unload or
        ' Cancel set another mode.
        Me.UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub findtvF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' FormLoaded, reset in Disposed, keeps the captions from being set twice on one instance.
        If FormLoaded Then Exit Sub
        FormLoaded = True
        Me.UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        Me.Text = ELS_4.LG(583)
        lblFind.Text = ELS_4.LG(937)
        cmdSearch.Text = ELS_4.LG(934)
        cmdEsc.Text = ELS_4.LG(10)
    End Sub

    Private Sub findtvF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.CancelClosing Then
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    Private Sub findtvF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Me.FormLoaded = False
    End Sub
End Class
