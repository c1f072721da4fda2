' Stand-in for the control arrays of Microsoft.VisualBasic.Compatibility.VB6 (LabelArray,
' TextBoxArray ...): a VB6 control array holds elements by index; the events of each element are
' raised by the array with the element as sender, so a handler finds its index with GetIndex.
Imports System.ComponentModel

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public MustInherit Class BaseControlArray(Of T As Component)
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly m_Items As New SortedDictionary(Of Integer, T)
        Private ReadOnly m_Indices As New Dictionary(Of T, Integer)
        Private m_Initializing As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal Container As IContainer)
            Container.Add(Me)
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As T
            Get
                Return m_Items(Index)
            End Get
        End Property

        Public Sub SetIndex(ByVal o As T, ByVal Index As Integer)
            m_Items(Index) = o
            m_Indices(o) = Index
            ' during the designer's BeginInit/EndInit the events are joined in EndInit
            If Not m_Initializing Then HookUpEvents(o)
        End Sub

        Public Function GetIndex(ByVal o As Object) As Short
            Dim Index As Integer
            If o IsNot Nothing AndAlso TypeOf o Is T AndAlso m_Indices.TryGetValue(DirectCast(o, T), Index) Then Return CShort(Index)
            Return -1
        End Function

        ' VB6 Load: a new element copied from the first one, hidden, beside it on the same parent.
        Public Sub Load(ByVal Index As Integer)
            Dim Template As Control = DirectCast(CObj(m_Items.Values.First()), Control)
            Dim NewCtl As Control = DirectCast(Activator.CreateInstance(Template.GetType()), Control)
            For Each pd As PropertyDescriptor In TypeDescriptor.GetProperties(Template)
                Select Case pd.Name
                    Case "Name", "Parent", "Visible", "TabIndex"
                    Case Else
                        If Not pd.IsReadOnly AndAlso pd.IsBrowsable AndAlso pd.ShouldSerializeValue(Template) Then
                            Try
                                pd.SetValue(NewCtl, pd.GetValue(Template))
                            Catch
                            End Try
                        End If
                End Select
            Next
            NewCtl.Visible = False
            If Template.Parent IsNot Nothing Then Template.Parent.Controls.Add(NewCtl)
            SetIndex(DirectCast(CObj(NewCtl), T), Index)
        End Sub

        ' VB6 Unload: removes a loaded element from its parent and from the array.
        Public Sub Unload(ByVal Index As Integer)
            Dim o As T = m_Items(Index)
            m_Items.Remove(Index)
            m_Indices.Remove(o)
            UnhookEvents(o)
            Dim ctl As Control = DirectCast(CObj(o), Control)
            If ctl.Parent IsNot Nothing Then ctl.Parent.Controls.Remove(ctl)
            ctl.Dispose()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_Initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_Initializing = False
            For Each o As T In m_Items.Values
                HookUpEvents(o)
            Next
        End Sub

        Protected Overridable Sub HookUpEvents(ByVal o As T)
        End Sub

        Protected Overridable Sub UnhookEvents(ByVal o As T)
        End Sub

    End Class

    Public Class LabelArray
        Inherits BaseControlArray(Of Label)

        Public Event DoubleClick As EventHandler

        Public Sub New()
        End Sub
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Protected Overrides Sub HookUpEvents(ByVal o As Label)
            AddHandler o.DoubleClick, AddressOf OnDoubleClick
        End Sub
        Protected Overrides Sub UnhookEvents(ByVal o As Label)
            RemoveHandler o.DoubleClick, AddressOf OnDoubleClick
        End Sub
        Private Sub OnDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent DoubleClick(sender, e)
        End Sub
    End Class

    Public Class TextBoxArray
        Inherits BaseControlArray(Of TextBox)

        Public Event Enter As EventHandler
        Public Event Leave As EventHandler
        Public Event TextChanged As EventHandler
        Public Event KeyDown As KeyEventHandler
        Public Event KeyUp As KeyEventHandler
        Public Event KeyPress As KeyPressEventHandler
        Public Event MouseDown As MouseEventHandler

        Public Sub New()
        End Sub
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Protected Overrides Sub HookUpEvents(ByVal o As TextBox)
            AddHandler o.Enter, AddressOf OnEnter
            AddHandler o.Leave, AddressOf OnLeave
            AddHandler o.TextChanged, AddressOf OnTextChanged
            AddHandler o.KeyDown, AddressOf OnKeyDown
            AddHandler o.KeyUp, AddressOf OnKeyUp
            AddHandler o.KeyPress, AddressOf OnKeyPress
            AddHandler o.MouseDown, AddressOf OnMouseDown
        End Sub
        Protected Overrides Sub UnhookEvents(ByVal o As TextBox)
            RemoveHandler o.Enter, AddressOf OnEnter
            RemoveHandler o.Leave, AddressOf OnLeave
            RemoveHandler o.TextChanged, AddressOf OnTextChanged
            RemoveHandler o.KeyDown, AddressOf OnKeyDown
            RemoveHandler o.KeyUp, AddressOf OnKeyUp
            RemoveHandler o.KeyPress, AddressOf OnKeyPress
            RemoveHandler o.MouseDown, AddressOf OnMouseDown
        End Sub
        Private Sub OnEnter(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Enter(sender, e)
        End Sub
        Private Sub OnLeave(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Leave(sender, e)
        End Sub
        Private Sub OnTextChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent TextChanged(sender, e)
        End Sub
        Private Sub OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            RaiseEvent KeyDown(sender, e)
        End Sub
        Private Sub OnKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            RaiseEvent KeyUp(sender, e)
        End Sub
        Private Sub OnKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            RaiseEvent KeyPress(sender, e)
        End Sub
        Private Sub OnMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            RaiseEvent MouseDown(sender, e)
        End Sub
    End Class

    Public Class CheckBoxArray
        Inherits BaseControlArray(Of CheckBox)

        Public Event CheckStateChanged As EventHandler

        Public Sub New()
        End Sub
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Protected Overrides Sub HookUpEvents(ByVal o As CheckBox)
            AddHandler o.CheckStateChanged, AddressOf OnCheckStateChanged
        End Sub
        Protected Overrides Sub UnhookEvents(ByVal o As CheckBox)
            RemoveHandler o.CheckStateChanged, AddressOf OnCheckStateChanged
        End Sub
        Private Sub OnCheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent CheckStateChanged(sender, e)
        End Sub
    End Class

    Public Class RadioButtonArray
        Inherits BaseControlArray(Of RadioButton)

        Public Event CheckedChanged As EventHandler

        Public Sub New()
        End Sub
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Protected Overrides Sub HookUpEvents(ByVal o As RadioButton)
            AddHandler o.CheckedChanged, AddressOf OnCheckedChanged
        End Sub
        Protected Overrides Sub UnhookEvents(ByVal o As RadioButton)
            RemoveHandler o.CheckedChanged, AddressOf OnCheckedChanged
        End Sub
        Private Sub OnCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent CheckedChanged(sender, e)
        End Sub
    End Class

    Public Class ButtonArray
        Inherits BaseControlArray(Of Button)

        Public Event Click As EventHandler
        Public Event KeyDown As KeyEventHandler

        Public Sub New()
        End Sub
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Protected Overrides Sub HookUpEvents(ByVal o As Button)
            AddHandler o.Click, AddressOf OnClick
            AddHandler o.KeyDown, AddressOf OnKeyDown
        End Sub
        Protected Overrides Sub UnhookEvents(ByVal o As Button)
            RemoveHandler o.Click, AddressOf OnClick
            RemoveHandler o.KeyDown, AddressOf OnKeyDown
        End Sub
        Private Sub OnClick(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Click(sender, e)
        End Sub
        Private Sub OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            RaiseEvent KeyDown(sender, e)
        End Sub
    End Class

    Public Class ToolStripMenuItemArray
        Inherits BaseControlArray(Of ToolStripMenuItem)

        Public Event Click As EventHandler

        Public Sub New()
        End Sub
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Protected Overrides Sub HookUpEvents(ByVal o As ToolStripMenuItem)
            AddHandler o.Click, AddressOf OnClick
        End Sub
        Protected Overrides Sub UnhookEvents(ByVal o As ToolStripMenuItem)
            RemoveHandler o.Click, AddressOf OnClick
        End Sub
        Private Sub OnClick(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Click(sender, e)
        End Sub
    End Class

    Public Class ComboBoxArray
        Inherits BaseControlArray(Of ComboBox)

        Public Event SelectedIndexChanged As EventHandler

        Public Sub New()
        End Sub
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Protected Overrides Sub HookUpEvents(ByVal o As ComboBox)
            AddHandler o.SelectedIndexChanged, AddressOf OnSelectedIndexChanged
        End Sub
        Protected Overrides Sub UnhookEvents(ByVal o As ComboBox)
            RemoveHandler o.SelectedIndexChanged, AddressOf OnSelectedIndexChanged
        End Sub
        Private Sub OnSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent SelectedIndexChanged(sender, e)
        End Sub
    End Class

    Public Class ListViewArray
        Inherits BaseControlArray(Of ListView)

        Public Event DoubleClick As EventHandler
        Public Event Enter As EventHandler

        Public Sub New()
        End Sub
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Protected Overrides Sub HookUpEvents(ByVal o As ListView)
            AddHandler o.DoubleClick, AddressOf OnDoubleClick
            AddHandler o.Enter, AddressOf OnEnter
        End Sub
        Protected Overrides Sub UnhookEvents(ByVal o As ListView)
            RemoveHandler o.DoubleClick, AddressOf OnDoubleClick
            RemoveHandler o.Enter, AddressOf OnEnter
        End Sub
        Private Sub OnDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent DoubleClick(sender, e)
        End Sub
        Private Sub OnEnter(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Enter(sender, e)
        End Sub
    End Class

    Public Class PictureBoxArray
        Inherits BaseControlArray(Of PictureBox)

        Public Sub New()
        End Sub
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub
    End Class

    Public Class GroupBoxArray
        Inherits BaseControlArray(Of GroupBox)

        Public Sub New()
        End Sub
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub
    End Class

    Public Class ProgressBarArray
        Inherits BaseControlArray(Of ProgressBar)

        Public Sub New()
        End Sub
        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub
    End Class

End Namespace
