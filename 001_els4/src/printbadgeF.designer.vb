<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class printbadgeF
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pic1 = New System.Windows.Forms.PictureBox
        Me.rtb1 = New System.Windows.Forms.RichTextBox
        Me.lbl1 = New System.Windows.Forms.Label
        Me.pic2 = New System.Windows.Forms.PictureBox
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pic1
        '
        Me.pic1.BackColor = System.Drawing.SystemColors.Control
        Me.pic1.Location = New System.Drawing.Point(14, 14)
        Me.pic1.Name = "pic1"
        Me.pic1.Size = New System.Drawing.Size(321, 203)
        Me.pic1.TabIndex = 0
        Me.pic1.TabStop = False
        Me.pic1.Visible = False
        '
        'rtb1
        '
        Me.rtb1.BackColor = System.Drawing.Color.White
        Me.rtb1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtb1.DetectUrls = False
        Me.rtb1.ForeColor = System.Drawing.Color.Black
        Me.rtb1.HideSelection = False
        Me.rtb1.Location = New System.Drawing.Point(180, 138)
        Me.rtb1.Name = "rtb1"
        Me.rtb1.ReadOnly = True
        Me.rtb1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.rtb1.ShortcutsEnabled = False
        Me.rtb1.Size = New System.Drawing.Size(220, 128)
        Me.rtb1.TabIndex = 1
        Me.rtb1.Text = ""
        Me.rtb1.Visible = False
        '
        'lbl1
        '
        Me.lbl1.AutoSize = True
        Me.lbl1.BackColor = System.Drawing.SystemColors.Control
        Me.lbl1.Location = New System.Drawing.Point(364, 98)
        Me.lbl1.Name = "lbl1"
        Me.lbl1.Size = New System.Drawing.Size(23, 13)
        Me.lbl1.TabIndex = 2
        Me.lbl1.Text = "lbl1"
        Me.lbl1.Visible = False
        '
        'pic2
        '
        Me.pic2.BackColor = System.Drawing.SystemColors.Control
        Me.pic2.Location = New System.Drawing.Point(44, 156)
        Me.pic2.Name = "pic2"
        Me.pic2.Size = New System.Drawing.Size(85, 108)
        Me.pic2.TabIndex = 3
        Me.pic2.TabStop = False
        Me.pic2.Visible = False
        '
        'printbadgeF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(414, 279)
        Me.ControlBox = False
        Me.Controls.Add(Me.pic2)
        Me.Controls.Add(Me.lbl1)
        Me.Controls.Add(Me.rtb1)
        Me.Controls.Add(Me.pic1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "printbadgeF"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pic1 As System.Windows.Forms.PictureBox
    Friend WithEvents rtb1 As System.Windows.Forms.RichTextBox
    Friend WithEvents lbl1 As System.Windows.Forms.Label
    Friend WithEvents pic2 As System.Windows.Forms.PictureBox
End Class
