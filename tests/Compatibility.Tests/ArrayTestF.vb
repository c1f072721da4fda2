Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

' A form built the way the designer builds stammF of 001_els4: control arrays created on the
' form's components, elements given their index with SetIndex between BeginInit and EndInit,
' and handlers joined with Handles that look the index up with GetIndex(eventSender).
Public Class ArrayTestF
    Inherits Form

    ' like skctrl4.ctrl_txt: the elements of a TextBoxArray may be TextBox subclasses
    Public Class SubTextBox
        Inherits TextBox
    End Class

    Private components As System.ComponentModel.IContainer
    Public WithEvents cmdGrpZuo As VB6.ButtonArray
    Public WithEvents lblEdit As VB6.LabelArray
    Public WithEvents txtEdit As VB6.TextBoxArray
    Public _cmdGrpZuo_0 As Button
    Public _cmdGrpZuo_1 As Button
    Public _lblEdit_0 As Label
    Public _lblEdit_5 As Label
    Public _txtEdit_0 As SubTextBox
    Public _txtEdit_1 As SubTextBox

    ' what the handlers saw: event name, index, sender
    Public Seen As New List(Of Object())

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me._txtEdit_1 = New SubTextBox()
        Me._txtEdit_0 = New SubTextBox()
        Me._lblEdit_5 = New Label()
        Me._lblEdit_0 = New Label()
        Me._cmdGrpZuo_1 = New Button()
        Me._cmdGrpZuo_0 = New Button()
        Me.cmdGrpZuo = New VB6.ButtonArray(Me.components)
        Me.lblEdit = New VB6.LabelArray(Me.components)
        Me.txtEdit = New VB6.TextBoxArray(Me.components)
        CType(Me.cmdGrpZuo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.txtEdit.SetIndex(Me._txtEdit_1, CType(1, Short))
        Me._txtEdit_1.Location = New Point(216, 70)
        Me._txtEdit_1.Text = "eins"
        Me.txtEdit.SetIndex(Me._txtEdit_0, CType(0, Short))
        Me._txtEdit_0.Location = New Point(216, 40)
        Me._txtEdit_0.Text = "null"
        Me.lblEdit.SetIndex(Me._lblEdit_5, CType(5, Short))
        Me._lblEdit_5.Location = New Point(8, 70)
        Me._lblEdit_5.Text = "Name"
        Me.lblEdit.SetIndex(Me._lblEdit_0, CType(0, Short))
        Me._lblEdit_0.Location = New Point(8, 40)
        Me.cmdGrpZuo.SetIndex(Me._cmdGrpZuo_1, CType(1, Short))
        Me._cmdGrpZuo_1.Location = New Point(280, 118)
        Me._cmdGrpZuo_1.Text = "GrpZuo"
        Me.cmdGrpZuo.SetIndex(Me._cmdGrpZuo_0, CType(0, Short))
        Me._cmdGrpZuo_0.Location = New Point(280, 58)
        Me.Controls.Add(Me._txtEdit_1)
        Me.Controls.Add(Me._txtEdit_0)
        Me.Controls.Add(Me._lblEdit_5)
        Me.Controls.Add(Me._lblEdit_0)
        Me.Controls.Add(Me._cmdGrpZuo_1)
        Me.Controls.Add(Me._cmdGrpZuo_0)
        CType(Me.cmdGrpZuo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    Private Sub cmdGrpZuo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGrpZuo.Click
        Dim Index As Short = cmdGrpZuo.GetIndex(eventSender)
        Seen.Add(New Object() {"Click", Index, eventSender})
    End Sub

    Private Sub lblEdit_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblEdit.DoubleClick
        Dim Index As Integer = lblEdit.GetIndex(eventSender)
        Seen.Add(New Object() {"DoubleClick", Index, eventSender})
    End Sub

    Private Sub txtEdit_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEdit.TextChanged
        Dim Index As Integer = txtEdit.GetIndex(eventSender)
        Seen.Add(New Object() {"TextChanged", Index, eventSender})
    End Sub

End Class
