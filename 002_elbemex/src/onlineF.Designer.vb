<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class onlineF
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
	Public WithEvents Timer3 As System.Windows.Forms.Timer
	Public WithEvents lstAddToText As System.Windows.Forms.ListBox
	Public WithEvents Timer2 As System.Windows.Forms.Timer
	Public WithEvents txt1 As System.Windows.Forms.RichTextBox
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	Public WithEvents _stb2_Panel1 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents _stb2_Panel2 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents _stb2_Panel3 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents _stb2_Panel4 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents _stb2_Panel5 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents _stb2_Panel6 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents _stb2_Panel7 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents _stb2_Panel8 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents _stb2_Panel9 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents _stb2_Panel10 As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents stb2 As System.Windows.Forms.StatusStrip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(onlineF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.lstAddToText = New System.Windows.Forms.ListBox
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.txt1 = New System.Windows.Forms.RichTextBox
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.stb2 = New System.Windows.Forms.StatusStrip
        Me._stb2_Panel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me._stb2_Panel2 = New System.Windows.Forms.ToolStripStatusLabel
        Me._stb2_Panel3 = New System.Windows.Forms.ToolStripStatusLabel
        Me._stb2_Panel4 = New System.Windows.Forms.ToolStripStatusLabel
        Me._stb2_Panel5 = New System.Windows.Forms.ToolStripStatusLabel
        Me._stb2_Panel6 = New System.Windows.Forms.ToolStripStatusLabel
        Me._stb2_Panel7 = New System.Windows.Forms.ToolStripStatusLabel
        Me._stb2_Panel8 = New System.Windows.Forms.ToolStripStatusLabel
        Me._stb2_Panel9 = New System.Windows.Forms.ToolStripStatusLabel
        Me._stb2_Panel10 = New System.Windows.Forms.ToolStripStatusLabel
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Timer4 = New System.Windows.Forms.Timer(Me.components)
        Me.stb2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer3
        '
        Me.Timer3.Interval = 1
        '
        'lstAddToText
        '
        Me.lstAddToText.BackColor = System.Drawing.SystemColors.Window
        Me.lstAddToText.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstAddToText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstAddToText.Location = New System.Drawing.Point(376, 248)
        Me.lstAddToText.Name = "lstAddToText"
        Me.lstAddToText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstAddToText.Size = New System.Drawing.Size(151, 56)
        Me.lstAddToText.TabIndex = 2
        Me.lstAddToText.TabStop = False
        Me.lstAddToText.Visible = False
        '
        'Timer2
        '
        Me.Timer2.Interval = 1
        '
        'txt1
        '
        Me.txt1.BackColor = System.Drawing.SystemColors.Window
        Me.txt1.DetectUrls = False
        Me.txt1.HideSelection = False
        Me.txt1.Location = New System.Drawing.Point(40, 20)
        Me.txt1.Name = "txt1"
        Me.txt1.ReadOnly = True
        Me.txt1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.txt1.ShortcutsEnabled = False
        Me.txt1.Size = New System.Drawing.Size(424, 212)
        Me.txt1.TabIndex = 0
        Me.txt1.Text = ""
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'stb2
        '
        Me.stb2.AllowMerge = False
        Me.stb2.BackColor = System.Drawing.SystemColors.Control
        Me.stb2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._stb2_Panel1, Me._stb2_Panel2, Me._stb2_Panel3, Me._stb2_Panel4, Me._stb2_Panel5, Me._stb2_Panel6, Me._stb2_Panel7, Me._stb2_Panel8, Me._stb2_Panel9, Me._stb2_Panel10})
        Me.stb2.Location = New System.Drawing.Point(0, 314)
        Me.stb2.Name = "stb2"
        Me.stb2.Size = New System.Drawing.Size(571, 22)
        Me.stb2.TabIndex = 1
        '
        '_stb2_Panel1
        '
        Me._stb2_Panel1.AutoSize = False
        Me._stb2_Panel1.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stb2_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel1.Name = "_stb2_Panel1"
        Me._stb2_Panel1.Size = New System.Drawing.Size(177, 22)
        Me._stb2_Panel1.Spring = True
        '
        '_stb2_Panel2
        '
        Me._stb2_Panel2.AutoSize = False
        Me._stb2_Panel2.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stb2_Panel2.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel2.Name = "_stb2_Panel2"
        Me._stb2_Panel2.Size = New System.Drawing.Size(134, 22)
        '
        '_stb2_Panel3
        '
        Me._stb2_Panel3.AutoSize = False
        Me._stb2_Panel3.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stb2_Panel3.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
        Me._stb2_Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel3.Name = "_stb2_Panel3"
        Me._stb2_Panel3.Size = New System.Drawing.Size(18, 22)
        '
        '_stb2_Panel4
        '
        Me._stb2_Panel4.AutoSize = False
        Me._stb2_Panel4.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stb2_Panel4.BorderStyle = System.Windows.Forms.Border3DStyle.Adjust
        Me._stb2_Panel4.DoubleClickEnabled = True
        Me._stb2_Panel4.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel4.Name = "_stb2_Panel4"
        Me._stb2_Panel4.Size = New System.Drawing.Size(26, 22)
        Me._stb2_Panel4.Text = "3"
        '
        '_stb2_Panel5
        '
        Me._stb2_Panel5.AutoSize = False
        Me._stb2_Panel5.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stb2_Panel5.BorderStyle = System.Windows.Forms.Border3DStyle.Adjust
        Me._stb2_Panel5.DoubleClickEnabled = True
        Me._stb2_Panel5.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel5.Name = "_stb2_Panel5"
        Me._stb2_Panel5.Size = New System.Drawing.Size(26, 22)
        Me._stb2_Panel5.Text = "4"
        '
        '_stb2_Panel6
        '
        Me._stb2_Panel6.AutoSize = False
        Me._stb2_Panel6.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stb2_Panel6.BorderStyle = System.Windows.Forms.Border3DStyle.Adjust
        Me._stb2_Panel6.DoubleClickEnabled = True
        Me._stb2_Panel6.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel6.Name = "_stb2_Panel6"
        Me._stb2_Panel6.Size = New System.Drawing.Size(26, 22)
        Me._stb2_Panel6.Text = "5"
        '
        '_stb2_Panel7
        '
        Me._stb2_Panel7.AutoSize = False
        Me._stb2_Panel7.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stb2_Panel7.BorderStyle = System.Windows.Forms.Border3DStyle.Adjust
        Me._stb2_Panel7.DoubleClickEnabled = True
        Me._stb2_Panel7.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel7.Name = "_stb2_Panel7"
        Me._stb2_Panel7.Size = New System.Drawing.Size(26, 22)
        Me._stb2_Panel7.Text = "6"
        '
        '_stb2_Panel8
        '
        Me._stb2_Panel8.AutoSize = False
        Me._stb2_Panel8.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stb2_Panel8.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel8.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel8.Name = "_stb2_Panel8"
        Me._stb2_Panel8.Size = New System.Drawing.Size(41, 22)
        Me._stb2_Panel8.Text = "7"
        '
        '_stb2_Panel9
        '
        Me._stb2_Panel9.AutoSize = False
        Me._stb2_Panel9.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stb2_Panel9.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel9.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel9.Name = "_stb2_Panel9"
        Me._stb2_Panel9.Size = New System.Drawing.Size(41, 22)
        Me._stb2_Panel9.Text = "8"
        '
        '_stb2_Panel10
        '
        Me._stb2_Panel10.AutoSize = False
        Me._stb2_Panel10.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stb2_Panel10.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel10.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel10.Name = "_stb2_Panel10"
        Me._stb2_Panel10.Size = New System.Drawing.Size(41, 22)
        Me._stb2_Panel10.Text = "9"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Text = "NotifyIcon1"
        '
        'Timer4
        '
        '
        'onlineF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(571, 336)
        Me.Controls.Add(Me.txt1)
        Me.Controls.Add(Me.stb2)
        Me.Controls.Add(Me.lstAddToText)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "onlineF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "onlineF"
        Me.stb2.ResumeLayout(False)
        Me.stb2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

	End Sub
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents Timer4 As System.Windows.Forms.Timer
#End Region

End Class
