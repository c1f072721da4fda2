' Stand-in for skctrl4.ctrl_tv, the TreeView of the maker's control library skctrl4 (not to be
' had): a WinForms TreeView with node lookup by key (FindNode, NodeExists), selecting without
' a click (NodeSelect, DisableNextSelectClick), sorted children per node, a popup menu, the find
' keys (Ctrl+F, F3) and drop targets, with the VB6-style events the forms handle.

Public Class ctrl_tv
    Inherits TreeView

    Public Event ClickX()
    Public Event DblClick()
    Public Event xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean)
    Public Event xDragOver(ByVal xNode As TreeNode, ByVal xData As DataObject, ByRef Effect As DragDropEffects, ByRef DoHighLight As Boolean)
    Public Event xDragDrop(ByVal xNode As TreeNode, ByVal xData As DataObject, ByRef Effect As DragDropEffects)

    Private mNoSelectClick As Boolean
    Private mSelAtDown As TreeNode
    Private mDropNode As TreeNode
    Private mInKey As Boolean
    Private mToolTipText As String = ""
    Private mToolTip As ToolTip

    ''' <summary>The node with key (Name) Key anywhere in the tree, or Nothing.</summary>
    Public Function FindNode(ByVal Key As String) As TreeNode
        Dim found() As TreeNode = Nodes.Find(Key, True)
        If found.Length = 0 Then Return Nothing
        Return found(0)
    End Function

    Public Function NodeExists(ByVal Key As String) As Boolean
        Return FindNode(Key) IsNot Nothing
    End Function

    ''' <summary>Selects Node and scrolls it into view without raising ClickX.</summary>
    Public Sub NodeSelect(ByVal Node As TreeNode)
        If Node Is Nothing Then Return
        If SelectedNode IsNot Node Then
            mNoSelectClick = True
            SelectedNode = Node
            mNoSelectClick = False
        End If
        Node.EnsureVisible()
    End Sub

    ''' <summary>The next change of the selection raises no ClickX, even one by the user.</summary>
    Public Sub DisableNextSelectClick()
        mNoSelectClick = True
    End Sub

    Public Sub DoClick()
        RaiseEvent ClickX()
    End Sub

    ''' <summary>Redraws the tree after the marker child of a node was removed and nothing took its place.</summary>
    Public Sub ClearExpand()
        Invalidate()
    End Sub

    ''' <summary>Setting True sorts the children of Node by their text in Order.</summary>
    Public WriteOnly Property NodeSorted(ByVal Node As TreeNode, ByVal Order As SortOrder) As Boolean
        Set(ByVal value As Boolean)
            If Not value OrElse Node Is Nothing OrElse Order = SortOrder.None Then Return
            Dim children(Node.Nodes.Count - 1) As TreeNode
            Node.Nodes.CopyTo(children, 0)
            Array.Sort(children, Function(a As TreeNode, b As TreeNode) String.Compare(a.Text, b.Text, StringComparison.CurrentCultureIgnoreCase))
            If Order = SortOrder.Descending Then Array.Reverse(children)
            Dim sel As TreeNode = SelectedNode
            BeginUpdate()
            Node.Nodes.Clear()
            Node.Nodes.AddRange(children)
            EndUpdate()
            If sel IsNot Nothing AndAlso sel.TreeView Is Me AndAlso SelectedNode IsNot sel Then NodeSelect(sel)
        End Set
    End Property

    Public Property PopupMenu() As ContextMenuStrip
        Get
            Return ContextMenuStrip
        End Get
        Set(ByVal value As ContextMenuStrip)
            ContextMenuStrip = value
        End Set
    End Property

    Public Property SmallIcons() As ImageList
        Get
            Return ImageList
        End Get
        Set(ByVal value As ImageList)
            ImageList = value
        End Set
    End Property

    Public ReadOnly Property PageCount() As Integer
        Get
            Return VisibleCount
        End Get
    End Property

    Public Property BackColorDefault As Color

    Public Property EditBackColor As Color

    Public Property DisableBackColorAutoSet As Boolean

    Public Property AutoFocus As Boolean

    Public Property ToolTipText() As String
        Get
            Return mToolTipText
        End Get
        Set(ByVal value As String)
            mToolTipText = value
            ShowToolTip(Me, mToolTip, value)
        End Set
    End Property

    ''' <summary>A selection by mouse or key raises ClickX (VB6 NodeClick); one made by code does not.</summary>
    Protected Overrides Sub OnAfterSelect(ByVal e As TreeViewEventArgs)
        MyBase.OnAfterSelect(e)
        If mNoSelectClick Then
            mNoSelectClick = False
            Return
        End If
        If mInKey OrElse e.Action = TreeViewAction.ByMouse OrElse e.Action = TreeViewAction.ByKeyboard Then RaiseEvent ClickX()
    End Sub

    ''' <summary>As VB6 NodeClick, a click on the node already selected raises ClickX too (AfterSelect doesn't come).</summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        mSelAtDown = SelectedNode
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnNodeMouseClick(ByVal e As TreeNodeMouseClickEventArgs)
        MyBase.OnNodeMouseClick(e)
        If e.Button = MouseButtons.Left AndAlso e.Clicks = 1 AndAlso e.Node Is mSelAtDown AndAlso e.Node Is SelectedNode AndAlso
           (HitTest(e.Location).Location And (TreeViewHitTestLocations.Label Or TreeViewHitTestLocations.Image)) <> 0 Then RaiseEvent ClickX()
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        MyBase.OnDoubleClick(e)
        RaiseEvent DblClick()
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        If (e.Control AndAlso e.KeyCode = Keys.F) OrElse e.KeyCode = Keys.F3 Then
            e.Handled = True
            Dim loaded As Boolean
            RaiseEvent xStartFind(e.KeyCode = Keys.F3, loaded)
            Return
        End If
        mInKey = True
        Try
            MyBase.OnKeyDown(e)
        Finally
            mInKey = False
        End Try
    End Sub

    Private Function DropNode(ByVal e As DragEventArgs) As TreeNode
        Return GetNodeAt(PointToClient(New Point(e.X, e.Y)))
    End Function

    Private Shared Function DropData(ByVal e As DragEventArgs) As DataObject
        If TypeOf e.Data Is DataObject Then Return CType(e.Data, DataObject)
        Return New DataObject(e.Data)
    End Function

    ''' <summary>The form decides by xDragOver whether the node under the mouse takes the drop, and
    ''' whether that node is marked as the drop target.</summary>
    Protected Overrides Sub OnDragOver(ByVal e As DragEventArgs)
        MyBase.OnDragOver(e)
        Dim xNode As TreeNode = DropNode(e)
        Dim Effect As DragDropEffects = DragDropEffects.None
        Dim DoHighLight As Boolean = False
        If xNode IsNot Nothing Then RaiseEvent xDragOver(xNode, DropData(e), Effect, DoHighLight)
        e.Effect = Effect And e.AllowedEffect
        If DoHighLight Then DropHighlight(xNode) Else DropHighlight(Nothing)
    End Sub

    ''' <summary>Marks the drop target in the selection colours (VB6 DropHighlight), leaving the selection as it is.</summary>
    Private Sub DropHighlight(ByVal Node As TreeNode)
        If mDropNode Is Node Then Return
        If mDropNode IsNot Nothing Then
            mDropNode.BackColor = Color.Empty
            mDropNode.ForeColor = Color.Empty
        End If
        mDropNode = Node
        If Node IsNot Nothing Then
            Node.BackColor = SystemColors.Highlight
            Node.ForeColor = SystemColors.HighlightText
        End If
    End Sub

    Protected Overrides Sub OnDragLeave(ByVal e As EventArgs)
        DropHighlight(Nothing)
        MyBase.OnDragLeave(e)
    End Sub

    Protected Overrides Sub OnDragDrop(ByVal e As DragEventArgs)
        DropHighlight(Nothing)
        MyBase.OnDragDrop(e)
        Dim xNode As TreeNode = DropNode(e)
        If xNode Is Nothing Then Return
        Dim Effect As DragDropEffects = e.Effect
        RaiseEvent xDragDrop(xNode, DropData(e), Effect)
        e.Effect = Effect
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)
        If Not DisableBackColorAutoSet Then UseBackColor(Me, EditBackColor)
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        MyBase.OnLeave(e)
        If Not DisableBackColorAutoSet Then UseBackColor(Me, BackColorDefault)
    End Sub
End Class
