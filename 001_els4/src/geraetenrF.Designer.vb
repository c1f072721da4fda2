<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class geraetenrF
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
	Public WithEvents pic As System.Windows.Forms.PictureBox
	Public WithEvents cbDeviceTyp As skctrl4.ctrl_cb
	Public WithEvents txtDeviceNr As skctrl4.ctrl_txt
    Public WithEvents lblDeviceNr As System.Windows.Forms.Label
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(geraetenrF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.lblDeviceDesc = New System.Windows.Forms.Label
        Me.pic = New System.Windows.Forms.PictureBox
        Me.cbDeviceTyp = New skctrl4.ctrl_cb
        Me.txtDeviceNr = New skctrl4.ctrl_txt
        Me.lblDeviceNr = New System.Windows.Forms.Label
        Me.lblInfo = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.Frame1.SuspendLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Window
        Me.Frame1.Controls.Add(Me.lblDeviceDesc)
        Me.Frame1.Controls.Add(Me.pic)
        Me.Frame1.Controls.Add(Me.cbDeviceTyp)
        Me.Frame1.Controls.Add(Me.txtDeviceNr)
        Me.Frame1.Controls.Add(Me.lblDeviceNr)
        Me.Frame1.Controls.Add(Me.lblInfo)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(6, 4)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(381, 124)
        Me.Frame1.TabIndex = 2
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Frame1"
        '
        'lblDeviceDesc
        '
        Me.lblDeviceDesc.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblDeviceDesc.Location = New System.Drawing.Point(4, 100)
        Me.lblDeviceDesc.Name = "lblDeviceDesc"
        Me.lblDeviceDesc.Size = New System.Drawing.Size(372, 16)
        Me.lblDeviceDesc.TabIndex = 8
        Me.lblDeviceDesc.Text = "lblDeviceDesc"
        Me.lblDeviceDesc.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pic
        '
        Me.pic.BackColor = System.Drawing.SystemColors.Control
        Me.pic.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic.Location = New System.Drawing.Point(12, 18)
        Me.pic.Name = "pic"
        Me.pic.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic.Size = New System.Drawing.Size(37, 40)
        Me.pic.TabIndex = 3
        Me.pic.TabStop = False
        '
        'cbDeviceTyp
        '
        Me.cbDeviceTyp.AutoFocus = False
        Me.cbDeviceTyp.BackColor = System.Drawing.Color.Ivory
        Me.cbDeviceTyp.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbDeviceTyp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbDeviceTyp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDeviceTyp.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbDeviceTyp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbDeviceTyp.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbDeviceTyp.ListIndex = -1
        Me.cbDeviceTyp.Location = New System.Drawing.Point(198, 68)
        Me.cbDeviceTyp.Name = "cbDeviceTyp"
        Me.cbDeviceTyp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbDeviceTyp.Size = New System.Drawing.Size(47, 21)
        Me.cbDeviceTyp.TabIndex = 6
        Me.cbDeviceTyp.ToolTipText = ""
        '
        'txtDeviceNr
        '
        Me.txtDeviceNr.AutoFocus = False
        Me.txtDeviceNr.BackColor = System.Drawing.Color.Ivory
        Me.txtDeviceNr.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDeviceNr.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDeviceNr.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDeviceNr.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDeviceNr.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDeviceNr.HexLength = 8
        Me.txtDeviceNr.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KeyCheckHex
        Me.txtDeviceNr.Location = New System.Drawing.Point(246, 69)
        Me.txtDeviceNr.MaxLength = 8
        Me.txtDeviceNr.MaxValue = 0
        Me.txtDeviceNr.MinValue = 0
        Me.txtDeviceNr.Name = "txtDeviceNr"
        Me.txtDeviceNr.SelLength = 0
        Me.txtDeviceNr.SelStart = 0
        Me.txtDeviceNr.Size = New System.Drawing.Size(85, 20)
        Me.txtDeviceNr.TabIndex = 7
        Me.txtDeviceNr.ToolTipText = ""
        Me.txtDeviceNr.TrimText = False
        '
        'lblDeviceNr
        '
        Me.lblDeviceNr.BackColor = System.Drawing.SystemColors.Control
        Me.lblDeviceNr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDeviceNr.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDeviceNr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDeviceNr.Location = New System.Drawing.Point(18, 71)
        Me.lblDeviceNr.Name = "lblDeviceNr"
        Me.lblDeviceNr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDeviceNr.Size = New System.Drawing.Size(177, 19)
        Me.lblDeviceNr.TabIndex = 5
        Me.lblDeviceNr.Text = "devicenr"
        Me.lblDeviceNr.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblDeviceNr.UseMnemonic = False
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblInfo.Location = New System.Drawing.Point(54, 18)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(313, 51)
        Me.lblInfo.TabIndex = 4
        Me.lblInfo.Text = "info"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblInfo.UseMnemonic = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(100, 136)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(89, 27)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(204, 136)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(89, 27)
        Me.cmdEsc.TabIndex = 1
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'geraetenrF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(393, 169)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdEsc)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "geraetenrF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "geraetenrF"
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblDeviceDesc As System.Windows.Forms.Label
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
#End Region
End Class
