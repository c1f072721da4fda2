' Stand-in for skctrl4.ctrl_cb, the ComboBox of the maker's control library skctrl4 (not to be
' had): a WinForms ComboBox with the VB6 ComboBox names (ListIndex, AddItem, ItemData, List,
' ListCount, Clear) and ClickX, raised when an entry is chosen. An entry with ItemData is a
' VB6.ListBoxItem, as VB6.GetItemData/SetItemData of the compatibility library read and write it.

Imports Microsoft.VisualBasic.Compatibility

Public Class ctrl_cb
    Inherits ComboBox

    Public Event ClickX()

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

    ''' <summary>Adds Text at Index as VB6's AddItem does (-1 appends); returns the new entry's index.</summary>
    Public Function AddItem(ByVal Text As String, Optional ByVal Index As Integer = -1) As Integer
        If Index < 0 Then Return Items.Add(New VB6.ListBoxItem(Text, 0))
        Items.Insert(Index, New VB6.ListBoxItem(Text, 0))
        Return Index
    End Function

    Public Property ItemData(ByVal Index As Integer) As Integer
        Get
            Return VB6.GetItemData(Me, Index)
        End Get
        Set(ByVal value As Integer)
            VB6.SetItemData(Me, Index, value)
        End Set
    End Property

    ''' <summary>The entry's text; as in VB6, index -1 (no entry chosen) answers an empty string.</summary>
    Public Function List(ByVal Index As Integer) As String
        If Index = -1 Then Return ""
        Return GetItemText(Items(Index))
    End Function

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

    ''' <summary>As VB6 Click, ClickX follows every choice of an entry, by the user or by code.</summary>
    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
        MyBase.OnSelectedIndexChanged(e)
        If SelectedIndex >= 0 Then RaiseEvent ClickX()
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
