' Stand-in for skctrl4.ctrl_lv, the ListView of the maker's control library skctrl4 (not to be
' had): a WinForms ListView with the VB6 ListView names (ListItems, ColumnHeaders, SelectedItem,
' SortKey ...), column tags, sub-item texts by item and column index, click-to-sort, the find keys
' (Ctrl+F, F3) and dragging of the selected items, with the VB6-style events the forms handle.

Public Class ctrl_lv
    Inherits ListView

    ''' <summary>xSubItems(item, column): the text of column column (0 = the item text) of item
    ''' item; writing creates the missing sub-items.</summary>
    Public Class SubItemTexts
        Private ReadOnly lv As ctrl_lv
        Friend Sub New(ByVal owner As ctrl_lv)
            lv = owner
        End Sub
        Default Public Property Item(ByVal ItemIndex As Integer, ByVal ColIndex As Integer) As String
            Get
                Dim itm As ListViewItem = lv.Items(ItemIndex)
                If ColIndex < itm.SubItems.Count Then Return itm.SubItems(ColIndex).Text
                Return ""
            End Get
            Set(ByVal value As String)
                Dim itm As ListViewItem = lv.Items(ItemIndex)
                Do While itm.SubItems.Count <= ColIndex
                    itm.SubItems.Add("")
                Loop
                itm.SubItems(ColIndex).Text = value
            End Set
        End Property
    End Class

    Public Event ClickX()
    Public Event DblClick()
    Public Event KeyDownX(ByVal KeyCode As Integer, ByVal Shift As Integer)
    Public Event KeyPressX(ByRef KeyAscii As Integer)
    Public Event MouseDownX(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    Public Event ColumnClickX(ByRef SortOk As Boolean)
    Public Event xStartDrag(ByRef DragIsOk As Boolean)
    Public Event xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean)

    Private mSubItems As SubItemTexts
    Private mKey As String
    Private mSortKey As Integer = -1
    Private mSortOrder As SortOrder = SortOrder.Ascending
    Private mAllowDrag As Boolean
    Private mDisplayFind As Boolean
    Private mToolTipText As String = ""
    Private mToolTip As ToolTip
    Private mShiftSelected As Boolean
    Private mContextClick As Boolean
    Private mFitCol As Integer = -1
    Private mFitMinWidth As Integer
    Private mCurrent As ListViewItem

    Public Sub New()
        MyBase.New()
        mSubItems = New SubItemTexts(Me)
    End Sub

    '---------------------------------------------------------------- VB6 names
    Public ReadOnly Property ListItems() As ListView.ListViewItemCollection
        Get
            Return Items
        End Get
    End Property

    Public ReadOnly Property ColumnHeaders() As ListView.ColumnHeaderCollection
        Get
            Return Columns
        End Get
    End Property

    Public ReadOnly Property xSubItems() As SubItemTexts
        Get
            Return mSubItems
        End Get
    End Property

    Public Sub set_xSubItems(ByVal ItemIndex As Integer, ByVal ColIndex As Integer, ByVal Value As String)
        mSubItems(ItemIndex, ColIndex) = Value
    End Sub

    ''' <summary>The focused item when it is selected, else the first selected item. With none
    ''' selected, the VB6 list's current item: the item under the last mouse click (none after a
    ''' click beside the items) or moved to by key, while it is still in the list (a Ctrl+click or
    ''' Ctrl+Space may have unselected it); else Nothing.</summary>
    Public ReadOnly Property SelectedItem() As ListViewItem
        Get
            If Selection.Count = 0 Then Return If(mCurrent IsNot Nothing AndAlso mCurrent.ListView Is Me, mCurrent, Nothing)
            If FocusedItem IsNot Nothing AndAlso FocusedItem.Selected Then Return FocusedItem
            Return SelectedItems(0)
        End Get
    End Property

    Public Property lKey() As String
        Get
            Return mKey
        End Get
        Set(ByVal value As String)
            mKey = value
        End Set
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return Items.Count
        End Get
    End Property

    ''' <summary>SelectedItems; a list with no window yet (a hidden one) gets its window first: Mono
    ''' counts no selected item without one, where .NET answers from the items' Selected state.</summary>
    Private Function Selection() As ListView.SelectedListViewItemCollection
        If Not IsHandleCreated AndAlso Not IsDisposed Then CreateHandle()
        Return SelectedItems
    End Function

    Public ReadOnly Property SelectCount() As Integer
        Get
            Return Selection.Count
        End Get
    End Property

    Public ReadOnly Property CheckCount() As Integer
        Get
            Return CheckedItems.Count
        End Get
    End Property

    Public Property SmallIcons() As ImageList
        Get
            Return SmallImageList
        End Get
        Set(ByVal value As ImageList)
            SmallImageList = value
        End Set
    End Property

    Public Property Icons() As ImageList
        Get
            Return LargeImageList
        End Get
        Set(ByVal value As ImageList)
            LargeImageList = value
        End Set
    End Property

    ''' <summary>Column of the last sort by header click; -1 = unsorted.</summary>
    Public Property SortKey() As Integer
        Get
            Return mSortKey
        End Get
        Set(ByVal value As Integer)
            mSortKey = value
        End Set
    End Property

    ''' <summary>Number of whole items that fit on one page of the list.</summary>
    Public ReadOnly Property PageCount() As Integer
        Get
            If Items.Count = 0 Then Return 0
            Dim h As Integer = GetItemRect(0).Height
            If h <= 0 Then Return 0
            Return ClientSize.Height \ h
        End Get
    End Property

    Public ReadOnly Property GetFirstVisible() As ListViewItem
        Get
            If Items.Count = 0 Then Return Nothing
            If TopItem IsNot Nothing Then Return TopItem
            Return Items(0)
        End Get
    End Property

    ''' <summary>True when the last selection by mouse or key was made with Shift held.</summary>
    Public ReadOnly Property ShiftSelected() As Boolean
        Get
            Return mShiftSelected
        End Get
    End Property

    '---------------------------------------------------------------- colours, focus, tooltip
    Public Property BackColorDefault As Color

    Public Property EditBackColor As Color

    Public Property DisableBackColorAutoSet As Boolean

    Public Property AutoFocus As Boolean

    Public Property AllowDrag() As Boolean
        Get
            Return mAllowDrag
        End Get
        Set(ByVal value As Boolean)
            mAllowDrag = value
        End Set
    End Property

    ''' <summary>Ctrl+F and F3 raise xStartFind.</summary>
    Public Property DisplayFind() As Boolean
        Get
            Return mDisplayFind
        End Get
        Set(ByVal value As Boolean)
            mDisplayFind = value
        End Set
    End Property

    Public Property ToolTipText() As String
        Get
            Return mToolTipText
        End Get
        Set(ByVal value As String)
            mToolTipText = value
            ShowToolTip(Me, mToolTip, value)
        End Set
    End Property

    '---------------------------------------------------------------- columns
    ''' <summary>Tags the column added last.</summary>
    Public Sub SetColumnTag(ByVal ColTag As String)
        If Columns.Count > 0 Then Columns(Columns.Count - 1).Tag = ColTag
    End Sub

    Public Function GetColumnTag(ByVal ColIndex As Integer) As String
        If ColIndex < 0 OrElse ColIndex >= Columns.Count Then Return ""
        Return CStr(Columns(ColIndex).Tag)
    End Function

    ''' <summary>Index of the column tagged ColTag; False when no column has that tag.</summary>
    Public Function GetColumnTagIndex(ByVal ColTag As String, ByRef ColIndex As Integer) As Boolean
        For i As Integer = 0 To Columns.Count - 1
            If CStr(Columns(i).Tag) = ColTag Then
                ColIndex = i
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>Column ColIndex takes the client width the other columns leave, at least MinWidth pixels.</summary>
    Public Sub FitColumnWidth0(ByVal ColIndex As Integer, ByVal MinWidth As Integer)
        mFitCol = ColIndex
        mFitMinWidth = MinWidth
        FitColumn()
    End Sub

    ''' <summary>As FitColumnWidth0, with the least width in twips.</summary>
    Public Sub FitColumnWidth1(ByVal ColIndex As Integer, ByVal MinWidthTwips As Integer)
        FitColumnWidth0(ColIndex, MinWidthTwips \ 15)
    End Sub

    Private Sub FitColumn()
        If mFitCol < 0 OrElse mFitCol >= Columns.Count Then Return
        Dim rest As Integer = ClientSize.Width
        For i As Integer = 0 To Columns.Count - 1
            If i <> mFitCol Then rest -= Columns(i).Width
        Next
        Columns(mFitCol).Width = Math.Max(mFitMinWidth, rest)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        FitColumn()
    End Sub

    '---------------------------------------------------------------- items
    ''' <summary>Removes the items, with ClearColumns True the columns as well.</summary>
    Public Overloads Sub Clear(ByVal ClearColumns As Boolean)
        If ClearColumns Then
            Clear()
        Else
            Items.Clear()
        End If
    End Sub

    Public Function ItemExists(ByVal Key As String) As Boolean
        Return Items.IndexOfKey(Key) >= 0
    End Function

    ''' <summary>First item whose Tag is ItemTag, or Nothing.</summary>
    Public Function FindItemTag(ByVal ItemTag As String) As ListViewItem
        For Each itm As ListViewItem In Items
            If itm.Tag IsNot Nothing AndAlso CStr(itm.Tag) = ItemTag Then Return itm
        Next
        Return Nothing
    End Function

    ''' <summary>The next selected item at or after item index Index (then moved past it); Nothing at the end.</summary>
    Public Function Get_NextSelected(ByRef Index As Integer) As ListViewItem
        If Index < 0 Then Index = 0
        Do While Index < Items.Count
            Dim itm As ListViewItem = Items(Index)
            Index += 1
            If itm.Selected Then Return itm
        Loop
        Return Nothing
    End Function

    ''' <summary>Texts of column ColIndex of all selected items, joined by Separator.</summary>
    Public Function SelectedItemsString(ByVal ColIndex As Integer, ByVal Separator As String) As String
        Dim s As String = ""
        For Each itm As ListViewItem In Selection()
            Dim t As String = ""
            If ColIndex < itm.SubItems.Count Then t = itm.SubItems(ColIndex).Text
            If s = "" Then s = t Else s = s & Separator & t
        Next
        Return s
    End Function

    ''' <summary>Selects (or with UnSelect deselects) the item with key Key; KeepSelected keeps the
    ''' other selections, MakeCurrent focuses the item and scrolls it into view.</summary>
    Public Sub SelectKeyItem(ByVal Key As String, ByVal UnSelect As Boolean, ByVal KeepSelected As Boolean, ByVal MakeCurrent As Boolean)
        If Not KeepSelected Then UnSelectAll()
        Dim i As Integer = Items.IndexOfKey(Key)
        If i < 0 Then Return
        Dim itm As ListViewItem = Items(i)
        itm.Selected = Not UnSelect
        If MakeCurrent Then
            itm.Focused = True
            itm.EnsureVisible()
        End If
    End Sub

    Public Sub SelectAll()
        BeginUpdate()
        For Each itm As ListViewItem In Items
            itm.Selected = True
        Next
        EndUpdate()
    End Sub

    Public Sub UnSelectAll()
        For Each itm As ListViewItem In Selection.Cast(Of ListViewItem).ToArray()
            itm.Selected = False
        Next
    End Sub

    Public Sub RemoveSelectedItems()
        BeginUpdate()
        For Each itm As ListViewItem In Selection.Cast(Of ListViewItem).ToArray()
            Items.Remove(itm)
        Next
        EndUpdate()
    End Sub

    '---------------------------------------------------------------- events
    ''' <summary>Raises ClickX as a click on the list does.</summary>
    Public Sub DoClick(Optional ByVal Force As Boolean = False)
        RaiseEvent ClickX()
    End Sub

    ''' <summary>Raises xStartFind: FindNext False opens the search, True searches on.</summary>
    Public Sub ShowFindWindow(ByVal FindNext As Boolean)
        Dim loaded As Boolean
        RaiseEvent xStartFind(FindNext, loaded)
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        If mContextClick Then mContextClick = False Else RaiseEvent ClickX()
    End Sub

    ''' <summary>Mono asks for the context menu of a right click on an item (WM_CONTEXTMENU) before
    ''' the click, Windows after it: ClickX goes first, so the menu its handler sets is shown.</summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = &H7B Then
            Dim p As Point = PointToClient(New Point(m.LParam.ToInt32() And &HFFFF, m.LParam.ToInt32() >> 16))
            If GetItemAt(p.X, p.Y) IsNot Nothing Then mContextClick = True : RaiseEvent ClickX()
        End If
        MyBase.WndProc(m)
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        MyBase.OnDoubleClick(e)
        RaiseEvent DblClick()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        mShiftSelected = (ModifierKeys And Keys.Shift) = Keys.Shift
        mContextClick = False
        mCurrent = GetItemAt(e.X, e.Y)
        MyBase.OnMouseDown(e)
        RaiseEvent MouseDownX(VB6Button(e.Button), VB6Shift(ModifierKeys), e.X, e.Y)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        mShiftSelected = e.Shift
        If mDisplayFind AndAlso ((e.Control AndAlso e.KeyCode = Keys.F) OrElse e.KeyCode = Keys.F3) Then
            e.Handled = True
            ShowFindWindow(e.KeyCode = Keys.F3)
            Return
        End If
        MyBase.OnKeyDown(e)
        RaiseEvent KeyDownX(CInt(e.KeyCode), VB6Shift(e.Modifiers))
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        Select Case e.KeyCode
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End, Keys.Space
                mCurrent = FocusedItem
                RaiseEvent ClickX()
        End Select
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        Dim KeyAscii As Integer = AscW(e.KeyChar)
        RaiseEvent KeyPressX(KeyAscii)
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.KeyChar = ChrW(KeyAscii)
        End If
        MyBase.OnKeyPress(e)
    End Sub

    ''' <summary>A header click asks the form by ColumnClickX; unless it refuses, the list is sorted
    ''' by that column, a second click on the same column turning the order.</summary>
    Protected Overrides Sub OnColumnClick(ByVal e As ColumnClickEventArgs)
        MyBase.OnColumnClick(e)
        Dim SortOk As Boolean = True
        RaiseEvent ColumnClickX(SortOk)
        If Not SortOk Then Return
        If mSortKey = e.Column AndAlso mSortOrder = SortOrder.Ascending Then
            mSortOrder = SortOrder.Descending
        Else
            mSortOrder = SortOrder.Ascending
        End If
        mSortKey = e.Column
        ListViewItemSorter = New ColumnComparer(mSortKey, mSortOrder)
        Sort()
        ListViewItemSorter = Nothing
    End Sub

    Private Class ColumnComparer
        Implements IComparer
        Private ReadOnly col As Integer
        Private ReadOnly order As SortOrder
        Public Sub New(ByVal column As Integer, ByVal sortOrder As SortOrder)
            col = column
            order = sortOrder
        End Sub
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim r As Integer = String.Compare(ColText(CType(x, ListViewItem)), ColText(CType(y, ListViewItem)), StringComparison.CurrentCultureIgnoreCase)
            If order = SortOrder.Descending Then r = -r
            Return r
        End Function
        Private Function ColText(ByVal itm As ListViewItem) As String
            If col < itm.SubItems.Count Then Return itm.SubItems(col).Text
            Return ""
        End Function
    End Class

    ''' <summary>With AllowDrag the form is asked by xStartDrag; if it agrees, the keys (Name) of the
    ''' selected items are dragged as a file drop list.</summary>
    Protected Overrides Sub OnItemDrag(ByVal e As ItemDragEventArgs)
        MyBase.OnItemDrag(e)
        If Not mAllowDrag OrElse SelectedItems.Count = 0 Then Return
        Dim DragIsOk As Boolean = False
        RaiseEvent xStartDrag(DragIsOk)
        If Not DragIsOk Then Return
        Dim keys As New System.Collections.Specialized.StringCollection
        For Each itm As ListViewItem In SelectedItems
            keys.Add(itm.Name)
        Next
        Dim data As New DataObject
        data.SetFileDropList(keys)
        DoDragDrop(data, DragDropEffects.Move Or DragDropEffects.Copy)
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
