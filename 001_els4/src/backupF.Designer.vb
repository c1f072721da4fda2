<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class backupF
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container()
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(backupF))
Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
Me.pic1 = New System.Windows.Forms.PictureBox()
Me.pb1 = New System.Windows.Forms.ProgressBar()
Me.cmdEsc = New System.Windows.Forms.Button()
CType(Me.pic1, System.ComponentModel.ISupportInitialize).BeginInit()
Me.SuspendLayout()
'
'Timer1
'
Me.Timer1.Interval = 1
'
'pic1
'
Me.pic1.BackColor = System.Drawing.SystemColors.Control
Me.pic1.Cursor = System.Windows.Forms.Cursors.Default
Me.pic1.ForeColor = System.Drawing.SystemColors.ControlText
Me.pic1.Image = CType(resources.GetObject("pic1.Image"), System.Drawing.Image)
Me.pic1.Location = New System.Drawing.Point(18, 16)
Me.pic1.Name = "pic1"
Me.pic1.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.pic1.Size = New System.Drawing.Size(32, 32)
Me.pic1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
Me.pic1.TabIndex = 2
Me.pic1.TabStop = False
'
'pb1
'
Me.pb1.Location = New System.Drawing.Point(64, 20)
Me.pb1.Maximum = 10
Me.pb1.Name = "pb1"
Me.pb1.Size = New System.Drawing.Size(237, 21)
Me.pb1.TabIndex = 1
'
'cmdEsc
'
Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmdEsc.Location = New System.Drawing.Point(126, 52)
Me.cmdEsc.Name = "cmdEsc"
Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmdEsc.Size = New System.Drawing.Size(111, 23)
Me.cmdEsc.TabIndex = 0
Me.cmdEsc.Text = "cmdEsc"
Me.cmdEsc.UseVisualStyleBackColor = True
'
'backupF
'
Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.BackColor = System.Drawing.SystemColors.Control
Me.CancelButton = Me.cmdEsc
Me.ClientSize = New System.Drawing.Size(365, 84)
Me.Controls.Add(Me.pic1)
Me.Controls.Add(Me.pb1)
Me.Controls.Add(Me.cmdEsc)
Me.Cursor = System.Windows.Forms.Cursors.Default
Me.DoubleBuffered = True
Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
Me.KeyPreview = True
Me.Location = New System.Drawing.Point(3, 22)
Me.MaximizeBox = False
Me.MinimizeBox = False
Me.Name = "backupF"
Me.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.ShowInTaskbar = False
Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
Me.Text = "backupF"
CType(Me.pic1, System.ComponentModel.ISupportInitialize).EndInit()
Me.ResumeLayout(False)
Me.PerformLayout()

End Sub
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents pic1 As System.Windows.Forms.PictureBox
    Public WithEvents pb1 As System.Windows.Forms.ProgressBar
    Public WithEvents cmdEsc As System.Windows.Forms.Button
#End Region
End Class
