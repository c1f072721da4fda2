<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BatteryDepassivF
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents lblSet0 As System.Windows.Forms.Label
    Public WithEvents txtSet0 As System.Windows.Forms.TextBox
    Public WithEvents lblSet1 As System.Windows.Forms.Label
    Public WithEvents txtSet1 As System.Windows.Forms.TextBox
    Public WithEvents lblSet2 As System.Windows.Forms.Label
    Public WithEvents txtSet2 As System.Windows.Forms.TextBox
    Public WithEvents lblSet3 As System.Windows.Forms.Label
    Public WithEvents txtSet3 As System.Windows.Forms.TextBox
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblSet0 = New System.Windows.Forms.Label()
        Me.txtSet0 = New System.Windows.Forms.TextBox()
        Me.lblSet1 = New System.Windows.Forms.Label()
        Me.txtSet1 = New System.Windows.Forms.TextBox()
        Me.lblSet2 = New System.Windows.Forms.Label()
        Me.txtSet2 = New System.Windows.Forms.TextBox()
        Me.lblSet3 = New System.Windows.Forms.Label()
        Me.txtSet3 = New System.Windows.Forms.TextBox()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(12, 12)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(356, 36)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "lblInfo"
        '
        'lblSet0
        '
        Me.lblSet0.Location = New System.Drawing.Point(12, 56)
        Me.lblSet0.Name = "lblSet0"
        Me.lblSet0.Size = New System.Drawing.Size(170, 20)
        Me.lblSet0.TabIndex = 1
        Me.lblSet0.Text = "lblSet0"
        '
        'txtSet0
        '
        Me.txtSet0.Location = New System.Drawing.Point(190, 52)
        Me.txtSet0.Name = "txtSet0"
        Me.txtSet0.Size = New System.Drawing.Size(150, 20)
        Me.txtSet0.TabIndex = 2
        Me.txtSet0.MaxLength = 12
        Me.txtSet0.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        '
        'lblSet1
        '
        Me.lblSet1.Location = New System.Drawing.Point(12, 86)
        Me.lblSet1.Name = "lblSet1"
        Me.lblSet1.Size = New System.Drawing.Size(170, 20)
        Me.lblSet1.TabIndex = 3
        Me.lblSet1.Text = "lblSet1"
        '
        'txtSet1
        '
        Me.txtSet1.Location = New System.Drawing.Point(190, 82)
        Me.txtSet1.Name = "txtSet1"
        Me.txtSet1.Size = New System.Drawing.Size(150, 20)
        Me.txtSet1.TabIndex = 4
        Me.txtSet1.MaxLength = 12
        Me.txtSet1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        '
        'lblSet2
        '
        Me.lblSet2.Location = New System.Drawing.Point(12, 116)
        Me.lblSet2.Name = "lblSet2"
        Me.lblSet2.Size = New System.Drawing.Size(170, 20)
        Me.lblSet2.TabIndex = 5
        Me.lblSet2.Text = "lblSet2"
        '
        'txtSet2
        '
        Me.txtSet2.Location = New System.Drawing.Point(190, 112)
        Me.txtSet2.Name = "txtSet2"
        Me.txtSet2.Size = New System.Drawing.Size(150, 20)
        Me.txtSet2.TabIndex = 6
        Me.txtSet2.MaxLength = 12
        Me.txtSet2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        '
        'lblSet3
        '
        Me.lblSet3.Location = New System.Drawing.Point(12, 146)
        Me.lblSet3.Name = "lblSet3"
        Me.lblSet3.Size = New System.Drawing.Size(170, 20)
        Me.lblSet3.TabIndex = 7
        Me.lblSet3.Text = "lblSet3"
        '
        'txtSet3
        '
        Me.txtSet3.Location = New System.Drawing.Point(190, 142)
        Me.txtSet3.Name = "txtSet3"
        Me.txtSet3.Size = New System.Drawing.Size(150, 20)
        Me.txtSet3.TabIndex = 8
        Me.txtSet3.MaxLength = 12
        Me.txtSet3.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(168, 186)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(96, 28)
        Me.cmdOk.TabIndex = 9
        Me.cmdOk.Text = "cmdOk"
        '
        'cmdEsc
        '
        Me.cmdEsc.Location = New System.Drawing.Point(272, 186)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(96, 28)
        Me.cmdEsc.TabIndex = 10
        Me.cmdEsc.Text = "cmdEsc"
        '
        'BatteryDepassivF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(380, 230)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.lblSet0)
        Me.Controls.Add(Me.txtSet0)
        Me.Controls.Add(Me.lblSet1)
        Me.Controls.Add(Me.txtSet1)
        Me.Controls.Add(Me.lblSet2)
        Me.Controls.Add(Me.txtSet2)
        Me.Controls.Add(Me.lblSet3)
        Me.Controls.Add(Me.txtSet3)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdEsc)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BatteryDepassivF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "BatteryDepassivF"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
#End Region
End Class
