<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class modemconnectF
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(modemconnectF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frmConnected = New System.Windows.Forms.GroupBox
        Me._cmdAction_0 = New System.Windows.Forms.Button
        Me.lvDevices = New skctrl4.ctrl_lv
        Me.frmConnect = New System.Windows.Forms.GroupBox
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.Picture1 = New System.Windows.Forms.PictureBox
        Me.pbConnect = New System.Windows.Forms.ProgressBar
        Me.lblConnectInfo = New System.Windows.Forms.Label
        Me.Line1 = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.cmdAction = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
        Me.frmConnected.SuspendLayout()
        Me.frmConnect.SuspendLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdAction, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frmConnected
        '
        Me.frmConnected.BackColor = System.Drawing.SystemColors.Window
        Me.frmConnected.Controls.Add(Me._cmdAction_0)
        Me.frmConnected.Controls.Add(Me.lvDevices)
        Me.frmConnected.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmConnected.Location = New System.Drawing.Point(6, 164)
        Me.frmConnected.Name = "frmConnected"
        Me.frmConnected.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmConnected.Size = New System.Drawing.Size(415, 157)
        Me.frmConnected.TabIndex = 1
        Me.frmConnected.TabStop = False
        Me.frmConnected.Text = "frmConnected"
        Me.frmConnected.Visible = False
        '
        '_cmdAction_0
        '
        Me._cmdAction_0.BackColor = System.Drawing.SystemColors.Control
        Me._cmdAction_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdAction_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAction.SetIndex(Me._cmdAction_0, CType(0, Short))
        Me._cmdAction_0.Location = New System.Drawing.Point(164, 120)
        Me._cmdAction_0.Name = "_cmdAction_0"
        Me._cmdAction_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdAction_0.Size = New System.Drawing.Size(85, 33)
        Me._cmdAction_0.TabIndex = 1
        Me._cmdAction_0.Text = "cmdAction(0)"
        Me._cmdAction_0.UseVisualStyleBackColor = True
        Me._cmdAction_0.Visible = False
        '
        'lvDevices
        '
        Me.lvDevices.AllowDrag = False
        Me.lvDevices.AutoFocus = False
        Me.lvDevices.BackColor = System.Drawing.Color.Ivory
        Me.lvDevices.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvDevices.DisableBackColorAutoSet = False
        Me.lvDevices.DisplayFind = True
        Me.lvDevices.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvDevices.FullRowSelect = True
        Me.lvDevices.HideSelection = False
        Me.lvDevices.Icons = Nothing
        Me.lvDevices.lKey = Nothing
        Me.lvDevices.Location = New System.Drawing.Point(6, 14)
        Me.lvDevices.Name = "lvDevices"
        Me.lvDevices.Size = New System.Drawing.Size(401, 103)
        Me.lvDevices.SmallIcons = Nothing
        Me.lvDevices.SortKey = -1
        Me.lvDevices.TabIndex = 0
        Me.lvDevices.ToolTipText = ""
        Me.lvDevices.UseCompatibleStateImageBehavior = False
        Me.lvDevices.View = System.Windows.Forms.View.Details
        '
        'frmConnect
        '
        Me.frmConnect.BackColor = System.Drawing.SystemColors.Window
        Me.frmConnect.Controls.Add(Me.cmdEsc)
        Me.frmConnect.Controls.Add(Me.Picture1)
        Me.frmConnect.Controls.Add(Me.pbConnect)
        Me.frmConnect.Controls.Add(Me.lblConnectInfo)
        Me.frmConnect.Controls.Add(Me.Line1)
        Me.frmConnect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmConnect.Location = New System.Drawing.Point(6, 6)
        Me.frmConnect.Name = "frmConnect"
        Me.frmConnect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmConnect.Size = New System.Drawing.Size(415, 151)
        Me.frmConnect.TabIndex = 0
        Me.frmConnect.TabStop = False
        Me.frmConnect.Text = "frmConnect"
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(162, 108)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(89, 27)
        Me.cmdEsc.TabIndex = 3
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'Picture1
        '
        Me.Picture1.BackColor = System.Drawing.SystemColors.Control
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
        Me.Picture1.Location = New System.Drawing.Point(12, 18)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(33, 37)
        Me.Picture1.TabIndex = 2
        Me.Picture1.TabStop = False
        '
        'pbConnect
        '
        Me.pbConnect.Location = New System.Drawing.Point(14, 76)
        Me.pbConnect.Name = "pbConnect"
        Me.pbConnect.Size = New System.Drawing.Size(389, 19)
        Me.pbConnect.TabIndex = 2
        '
        'lblConnectInfo
        '
        Me.lblConnectInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblConnectInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblConnectInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblConnectInfo.Location = New System.Drawing.Point(48, 14)
        Me.lblConnectInfo.Name = "lblConnectInfo"
        Me.lblConnectInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblConnectInfo.Size = New System.Drawing.Size(319, 59)
        Me.lblConnectInfo.TabIndex = 0
        Me.lblConnectInfo.Text = "ConnectInfo"
        Me.lblConnectInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblConnectInfo.UseMnemonic = False
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.Color.White
        Me.Line1.Location = New System.Drawing.Point(12, 74)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(388, 1)
        Me.Line1.TabIndex = 1
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'modemconnectF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(427, 328)
        Me.Controls.Add(Me.frmConnected)
        Me.Controls.Add(Me.frmConnect)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "modemconnectF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "modemconnectF"
        Me.frmConnected.ResumeLayout(False)
        Me.frmConnect.ResumeLayout(False)
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdAction, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
	Public WithEvents _cmdAction_0 As System.Windows.Forms.Button
    Public WithEvents lvDevices As skctrl4.ctrl_lv
	Public WithEvents frmConnected As System.Windows.Forms.GroupBox
	Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents Picture1 As System.Windows.Forms.PictureBox
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	Public WithEvents pbConnect As System.Windows.Forms.ProgressBar
	Public WithEvents lblConnectInfo As System.Windows.Forms.Label
	Public WithEvents Line1 As System.Windows.Forms.Label
	Public WithEvents frmConnect As System.Windows.Forms.GroupBox
	Public WithEvents cmdAction As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
#End Region
End Class
