<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class pservtcpF
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	Public WithEvents SetVisibleTimer As System.Windows.Forms.Timer
	Public WithEvents UnloadTimer As System.Windows.Forms.Timer
Public WithEvents _stb2_Panel1 As System.Windows.Forms.ToolStripStatusLabel
Public WithEvents _stb2_Panel2 As System.Windows.Forms.ToolStripStatusLabel
Public WithEvents _stb2_Panel3 As System.Windows.Forms.ToolStripStatusLabel
Public WithEvents _stb2_Panel4 As System.Windows.Forms.ToolStripStatusLabel
Public WithEvents _stb2_Panel5 As System.Windows.Forms.ToolStripStatusLabel
Public WithEvents _stb2_Panel6 As System.Windows.Forms.ToolStripStatusLabel
Public WithEvents _stb2_Panel7 As System.Windows.Forms.ToolStripStatusLabel
Public WithEvents stb2 As System.Windows.Forms.StatusStrip
Public WithEvents _stb1_Panel1 As System.Windows.Forms.ToolStripStatusLabel
Public WithEvents _stb1_Panel2 As System.Windows.Forms.ToolStripStatusLabel
Public WithEvents _stb1_Panel3 As System.Windows.Forms.ToolStripStatusLabel
Public WithEvents _stb1_Panel4 As System.Windows.Forms.ToolStripStatusLabel
Public WithEvents stb1 As System.Windows.Forms.StatusStrip
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	Public WithEvents txt1 As System.Windows.Forms.RichTextBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(pservtcpF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SetVisibleTimer = New System.Windows.Forms.Timer(Me.components)
        Me.UnloadTimer = New System.Windows.Forms.Timer(Me.components)
        Me.stb2 = New System.Windows.Forms.StatusStrip()
        Me._stb2_Panel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._stb2_Panel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._stb2_Panel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._stb2_Panel4 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._stb2_Panel5 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._stb2_Panel6 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._stb2_Panel7 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stb1 = New System.Windows.Forms.StatusStrip()
        Me._stb1_Panel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._stb1_Panel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._stb1_Panel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._stb1_Panel4 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.txt1 = New System.Windows.Forms.RichTextBox()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.InitTimer = New System.Windows.Forms.Timer(Me.components)
        Me.stb2.SuspendLayout()
        Me.stb1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SetVisibleTimer
        '
        Me.SetVisibleTimer.Interval = 1
        '
        'UnloadTimer
        '
        Me.UnloadTimer.Interval = 1
        '
        'stb2
        '
        Me.stb2.AllowMerge = False
        Me.stb2.BackColor = System.Drawing.SystemColors.Control
        Me.stb2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.stb2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._stb2_Panel1, Me._stb2_Panel2, Me._stb2_Panel3, Me._stb2_Panel4, Me._stb2_Panel5, Me._stb2_Panel6, Me._stb2_Panel7})
        Me.stb2.Location = New System.Drawing.Point(0, 314)
        Me.stb2.Name = "stb2"
        Me.stb2.ShowItemToolTips = True
        Me.stb2.Size = New System.Drawing.Size(571, 22)
        Me.stb2.TabIndex = 2
        '
        '_stb2_Panel1
        '
        Me._stb2_Panel1.AutoSize = False
        Me._stb2_Panel1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me._stb2_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._stb2_Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel1.Name = "_stb2_Panel1"
        Me._stb2_Panel1.Size = New System.Drawing.Size(20, 22)
        '
        '_stb2_Panel2
        '
        Me._stb2_Panel2.AutoSize = False
        Me._stb2_Panel2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me._stb2_Panel2.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._stb2_Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel2.Name = "_stb2_Panel2"
        Me._stb2_Panel2.Size = New System.Drawing.Size(20, 22)
        '
        '_stb2_Panel3
        '
        Me._stb2_Panel3.AutoSize = False
        Me._stb2_Panel3.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me._stb2_Panel3.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._stb2_Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel3.Name = "_stb2_Panel3"
        Me._stb2_Panel3.Size = New System.Drawing.Size(54, 22)
        '
        '_stb2_Panel4
        '
        Me._stb2_Panel4.AutoSize = False
        Me._stb2_Panel4.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me._stb2_Panel4.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._stb2_Panel4.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel4.Name = "_stb2_Panel4"
        Me._stb2_Panel4.Size = New System.Drawing.Size(54, 22)
        '
        '_stb2_Panel5
        '
        Me._stb2_Panel5.AutoSize = False
        Me._stb2_Panel5.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me._stb2_Panel5.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._stb2_Panel5.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel5.Name = "_stb2_Panel5"
        Me._stb2_Panel5.Size = New System.Drawing.Size(220, 22)
        Me._stb2_Panel5.Spring = True
        '
        '_stb2_Panel6
        '
        Me._stb2_Panel6.AutoSize = False
        Me._stb2_Panel6.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me._stb2_Panel6.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._stb2_Panel6.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel6.Name = "_stb2_Panel6"
        Me._stb2_Panel6.Size = New System.Drawing.Size(54, 22)
        '
        '_stb2_Panel7
        '
        Me._stb2_Panel7.AutoSize = False
        Me._stb2_Panel7.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me._stb2_Panel7.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb2_Panel7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._stb2_Panel7.Margin = New System.Windows.Forms.Padding(0)
        Me._stb2_Panel7.Name = "_stb2_Panel7"
        Me._stb2_Panel7.Size = New System.Drawing.Size(134, 22)
        '
        'stb1
        '
        Me.stb1.AllowMerge = False
        Me.stb1.BackColor = System.Drawing.SystemColors.Control
        Me.stb1.Dock = System.Windows.Forms.DockStyle.Top
        Me.stb1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Table     ' kept as a StatusStrip lays out: Mono made a strip docked at the top HorizontalStackWithOverflow
        Me.stb1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.stb1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._stb1_Panel1, Me._stb1_Panel2, Me._stb1_Panel3, Me._stb1_Panel4})
        Me.stb1.Location = New System.Drawing.Point(0, 0)
        Me.stb1.Name = "stb1"
        Me.stb1.ShowItemToolTips = True
        Me.stb1.Size = New System.Drawing.Size(571, 22)
        Me.stb1.SizingGrip = False
        Me.stb1.TabIndex = 1
        '
        '_stb1_Panel1
        '
        Me._stb1_Panel1.AutoSize = False
        Me._stb1_Panel1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me._stb1_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb1_Panel1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._stb1_Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me._stb1_Panel1.Name = "_stb1_Panel1"
        Me._stb1_Panel1.Size = New System.Drawing.Size(207, 22)
        Me._stb1_Panel1.Spring = True
        '
        '_stb1_Panel2
        '
        Me._stb1_Panel2.AutoSize = False
        Me._stb1_Panel2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me._stb1_Panel2.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb1_Panel2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._stb1_Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me._stb1_Panel2.Name = "_stb1_Panel2"
        Me._stb1_Panel2.Size = New System.Drawing.Size(207, 22)
        Me._stb1_Panel2.Spring = True
        '
        '_stb1_Panel3
        '
        Me._stb1_Panel3.AutoSize = False
        Me._stb1_Panel3.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me._stb1_Panel3.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb1_Panel3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._stb1_Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me._stb1_Panel3.Name = "_stb1_Panel3"
        Me._stb1_Panel3.Size = New System.Drawing.Size(81, 22)
        '
        '_stb1_Panel4
        '
        Me._stb1_Panel4.AutoSize = False
        Me._stb1_Panel4.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me._stb1_Panel4.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stb1_Panel4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me._stb1_Panel4.Margin = New System.Windows.Forms.Padding(0)
        Me._stb1_Panel4.Name = "_stb1_Panel4"
        Me._stb1_Panel4.Size = New System.Drawing.Size(61, 22)
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'txt1
        '
        Me.txt1.AcceptsTab = True
        Me.txt1.BackColor = System.Drawing.SystemColors.Window
        Me.txt1.DetectUrls = False
        Me.txt1.HideSelection = False
        Me.txt1.Location = New System.Drawing.Point(20, 40)
        Me.txt1.Name = "txt1"
        Me.txt1.ReadOnly = True
        Me.txt1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.txt1.ShortcutsEnabled = False
        Me.txt1.Size = New System.Drawing.Size(377, 165)
        Me.txt1.TabIndex = 0
        Me.txt1.Text = ""
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Text = "NotifyIcon1"
        '
        'pservtcpF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(571, 336)
        Me.Controls.Add(Me.txt1)
        Me.Controls.Add(Me.stb2)
        Me.Controls.Add(Me.stb1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "pservtcpF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "pservtcpF"
        Me.stb2.ResumeLayout(False)
        Me.stb2.PerformLayout()
        Me.stb1.ResumeLayout(False)
        Me.stb1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents InitTimer As System.Windows.Forms.Timer
#End Region
End Class
