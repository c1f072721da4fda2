' Stand-in for skctrl4.ctrl_lst, the ListBox of the maker's control library skctrl4 (not to be
' had): a WinForms ListBox with the VB6 ListBox names (ListIndex, AddItem, ItemData, List,
' ListCount, Selected, SelCount, Clear) and the events ClickX, DblClick and MouseDownX. An entry
' with ItemData is a VB6.ListBoxItem, as for ctrl_cb.

Imports Microsoft.VisualBasic.Compatibility

Public Class ctrl_lst
    Inherits ListBox

    Public Event ClickX()
    Public Event DblClick()
    Public Event MouseDownX(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    Private mToolTipText As String = ""
    Private mToolTip As ToolTip

    Public Property ListIndex() As Integer
        Get
            Return SelectedIndex
        End Get
        Set(ByVal value As Integer)
            SelectedIndex = value
        End Set
    End Property

    Public ReadOnly Property ListCount() As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public ReadOnly Property SelCount() As Integer
        Get
            Return SelectedIndices.Count
        End Get
    End Property

    ''' <summary>Adds Text with the number ItemData; returns the new entry's index.</summary>
    Public Function AddItem(ByVal Text As String, Optional ByVal ItemData As Integer = 0) As Integer
        Return Items.Add(New VB6.ListBoxItem(Text, ItemData))
    End Function

    Public Property ItemData(ByVal Index As Integer) As Integer
        Get
            Return VB6.GetItemData(Me, Index)
        End Get
        Set(ByVal value As Integer)
            Dim sel As Boolean = GetSelected(Index)
            VB6.SetItemData(Me, Index, value)
            If sel Then SetSelected(Index, True)
        End Set
    End Property

    Public Function List(ByVal Index As Integer) As String
        Return GetItemText(Items(Index))
    End Function

    Public Property Selected(ByVal Index As Integer) As Boolean
        Get
            Return GetSelected(Index)
        End Get
        Set(ByVal value As Boolean)
            SetSelected(Index, value)
        End Set
    End Property

    Public Sub Clear()
        Items.Clear()
    End Sub

    Public Property BackColorDefault As Color

    Public Property EditBackColor As Color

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

    ''' <summary>As VB6 Click, ClickX follows every change of the selection, by the user or by code
    ''' (also one that leaves nothing selected), and a click that leaves nothing selected.</summary>
    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
        MyBase.OnSelectedIndexChanged(e)
        RaiseEvent ClickX()
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        If SelectedIndex < 0 Then RaiseEvent ClickX()
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        MyBase.OnDoubleClick(e)
        RaiseEvent DblClick()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        RaiseEvent MouseDownX(VB6Button(e.Button), VB6Shift(ModifierKeys), e.X, e.Y)
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)
        UseBackColor(Me, EditBackColor)
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        MyBase.OnLeave(e)
        UseBackColor(Me, BackColorDefault)
    End Sub
End Class
