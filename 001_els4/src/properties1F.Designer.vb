<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class properties1F
#Region "Windows Form Designer generated code "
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
	Public WithEvents _chkDevices_8 As System.Windows.Forms.CheckBox
	Public WithEvents _chkDevices_7 As System.Windows.Forms.CheckBox
	Public WithEvents _chkDevices_6 As System.Windows.Forms.CheckBox
	Public WithEvents _chkDevices_5 As System.Windows.Forms.CheckBox
	Public WithEvents _chkDevices_4 As System.Windows.Forms.CheckBox
	Public WithEvents _chkDevices_3 As System.Windows.Forms.CheckBox
	Public WithEvents _chkDevices_0 As System.Windows.Forms.CheckBox
	Public WithEvents _chkDevices_1 As System.Windows.Forms.CheckBox
	Public WithEvents _chkDevices_2 As System.Windows.Forms.CheckBox
    Public WithEvents Line4 As System.Windows.Forms.Label
    Public WithEvents Line3 As System.Windows.Forms.Label
    Public WithEvents Line2 As System.Windows.Forms.Label
    Public WithEvents Line1 As System.Windows.Forms.Label
	Public WithEvents frmDevices As System.Windows.Forms.GroupBox
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents _chkAutoData_2 As System.Windows.Forms.CheckBox
	Public WithEvents _chkAutoData_1 As System.Windows.Forms.CheckBox
	Public WithEvents _chkAutoData_0 As System.Windows.Forms.CheckBox
	Public WithEvents frmMastercard As System.Windows.Forms.GroupBox
    Public WithEvents chkAutoData As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
    Public WithEvents chkDevices As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
    Public WithEvents Line5 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(properties1F))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.frmDevices = New System.Windows.Forms.GroupBox
		Me.cmdBattDepassiv = New System.Windows.Forms.Button
		Me._chkDevices_8 = New System.Windows.Forms.CheckBox
		Me._chkDevices_7 = New System.Windows.Forms.CheckBox
		Me._chkDevices_6 = New System.Windows.Forms.CheckBox
		Me._chkDevices_5 = New System.Windows.Forms.CheckBox
		Me._chkDevices_4 = New System.Windows.Forms.CheckBox
		Me._chkDevices_3 = New System.Windows.Forms.CheckBox
		Me._chkDevices_0 = New System.Windows.Forms.CheckBox
		Me._chkDevices_1 = New System.Windows.Forms.CheckBox
		Me._chkDevices_2 = New System.Windows.Forms.CheckBox
		Me.Line5 = New System.Windows.Forms.Label
		Me.Line4 = New System.Windows.Forms.Label
		Me.Line3 = New System.Windows.Forms.Label
		Me.Line2 = New System.Windows.Forms.Label
		Me.Line1 = New System.Windows.Forms.Label
		Me.cmdEsc = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.frmMastercard = New System.Windows.Forms.GroupBox
		Me._chkAutoData_2 = New System.Windows.Forms.CheckBox
		Me._chkAutoData_1 = New System.Windows.Forms.CheckBox
		Me._chkAutoData_0 = New System.Windows.Forms.CheckBox
		Me.chkAutoData = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
		Me.chkDevices = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
		Me.frmDevices.SuspendLayout()
		Me.frmMastercard.SuspendLayout()
		CType(Me.chkAutoData, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.chkDevices, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'ToolTip1
		'
		Me.ToolTip1.AutoPopDelay = 5000
		Me.ToolTip1.InitialDelay = 500
		Me.ToolTip1.ReshowDelay = 100
		'
		'frmDevices
		'
		Me.frmDevices.BackColor = System.Drawing.SystemColors.Control
		Me.frmDevices.Controls.Add(Me.cmdBattDepassiv)
		Me.frmDevices.Controls.Add(Me._chkDevices_8)
		Me.frmDevices.Controls.Add(Me._chkDevices_7)
		Me.frmDevices.Controls.Add(Me._chkDevices_6)
		Me.frmDevices.Controls.Add(Me._chkDevices_5)
		Me.frmDevices.Controls.Add(Me._chkDevices_4)
		Me.frmDevices.Controls.Add(Me._chkDevices_3)
		Me.frmDevices.Controls.Add(Me._chkDevices_0)
		Me.frmDevices.Controls.Add(Me._chkDevices_1)
		Me.frmDevices.Controls.Add(Me._chkDevices_2)
		Me.frmDevices.Controls.Add(Me.Line5)
		Me.frmDevices.Controls.Add(Me.Line4)
		Me.frmDevices.Controls.Add(Me.Line3)
		Me.frmDevices.Controls.Add(Me.Line2)
		Me.frmDevices.Controls.Add(Me.Line1)
		Me.frmDevices.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frmDevices.Location = New System.Drawing.Point(10, 150)
		Me.frmDevices.Name = "frmDevices"
		Me.frmDevices.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frmDevices.Size = New System.Drawing.Size(467, 234)
		Me.frmDevices.TabIndex = 2
		Me.frmDevices.TabStop = False
		Me.frmDevices.Text = "devices"
		'
		'cmdBattDepassiv
		'
		Me.cmdBattDepassiv.Image = CType(resources.GetObject("cmdBattDepassiv.Image"), System.Drawing.Image)
		Me.cmdBattDepassiv.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.cmdBattDepassiv.Location = New System.Drawing.Point(392, 198)
		Me.cmdBattDepassiv.Name = "cmdBattDepassiv"
		Me.cmdBattDepassiv.Size = New System.Drawing.Size(60, 25)
		Me.cmdBattDepassiv.TabIndex = 14
		Me.cmdBattDepassiv.UseVisualStyleBackColor = True
		'
		'_chkDevices_8
		'
		Me._chkDevices_8.BackColor = System.Drawing.SystemColors.Control
		Me._chkDevices_8.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkDevices_8.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDevices.SetIndex(Me._chkDevices_8, CType(8, Short))
		Me._chkDevices_8.Location = New System.Drawing.Point(24, 202)
		Me._chkDevices_8.Name = "_chkDevices_8"
		Me._chkDevices_8.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkDevices_8.Size = New System.Drawing.Size(438, 18)
		Me._chkDevices_8.TabIndex = 12
		Me._chkDevices_8.Text = "chk40-4F"
		Me._chkDevices_8.UseVisualStyleBackColor = False
		'
		'_chkDevices_7
		'
		Me._chkDevices_7.BackColor = System.Drawing.SystemColors.Control
		Me._chkDevices_7.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkDevices_7.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDevices.SetIndex(Me._chkDevices_7, CType(7, Short))
		Me._chkDevices_7.Location = New System.Drawing.Point(24, 174)
		Me._chkDevices_7.Name = "_chkDevices_7"
		Me._chkDevices_7.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkDevices_7.Size = New System.Drawing.Size(438, 18)
		Me._chkDevices_7.TabIndex = 10
		Me._chkDevices_7.Text = "chk31-3F"
		Me._chkDevices_7.UseVisualStyleBackColor = False
		'
		'_chkDevices_6
		'
		Me._chkDevices_6.BackColor = System.Drawing.SystemColors.Control
		Me._chkDevices_6.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkDevices_6.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDevices.SetIndex(Me._chkDevices_6, CType(6, Short))
		Me._chkDevices_6.Location = New System.Drawing.Point(24, 156)
		Me._chkDevices_6.Name = "_chkDevices_6"
		Me._chkDevices_6.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkDevices_6.Size = New System.Drawing.Size(438, 18)
		Me._chkDevices_6.TabIndex = 9
		Me._chkDevices_6.Text = "chk16"
		Me._chkDevices_6.UseVisualStyleBackColor = False
		'
		'_chkDevices_5
		'
		Me._chkDevices_5.BackColor = System.Drawing.SystemColors.Control
		Me._chkDevices_5.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkDevices_5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDevices.SetIndex(Me._chkDevices_5, CType(5, Short))
		Me._chkDevices_5.Location = New System.Drawing.Point(24, 138)
		Me._chkDevices_5.Name = "_chkDevices_5"
		Me._chkDevices_5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkDevices_5.Size = New System.Drawing.Size(438, 18)
		Me._chkDevices_5.TabIndex = 8
		Me._chkDevices_5.Text = "chk15"
		Me._chkDevices_5.UseVisualStyleBackColor = False
		'
		'_chkDevices_4
		'
		Me._chkDevices_4.BackColor = System.Drawing.SystemColors.Control
		Me._chkDevices_4.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkDevices_4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDevices.SetIndex(Me._chkDevices_4, CType(4, Short))
		Me._chkDevices_4.Location = New System.Drawing.Point(24, 110)
		Me._chkDevices_4.Name = "_chkDevices_4"
		Me._chkDevices_4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkDevices_4.Size = New System.Drawing.Size(438, 18)
		Me._chkDevices_4.TabIndex = 6
		Me._chkDevices_4.Text = "chk11,12,13"
		Me._chkDevices_4.UseVisualStyleBackColor = False
		'
		'_chkDevices_3
		'
		Me._chkDevices_3.BackColor = System.Drawing.SystemColors.Control
		Me._chkDevices_3.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkDevices_3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDevices.SetIndex(Me._chkDevices_3, CType(3, Short))
		Me._chkDevices_3.Location = New System.Drawing.Point(24, 82)
		Me._chkDevices_3.Name = "_chkDevices_3"
		Me._chkDevices_3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkDevices_3.Size = New System.Drawing.Size(438, 18)
		Me._chkDevices_3.TabIndex = 4
		Me._chkDevices_3.Text = "chk31,33"
		Me._chkDevices_3.UseVisualStyleBackColor = False
		'
		'_chkDevices_0
		'
		Me._chkDevices_0.BackColor = System.Drawing.SystemColors.Control
		Me._chkDevices_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkDevices_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDevices.SetIndex(Me._chkDevices_0, CType(0, Short))
		Me._chkDevices_0.Location = New System.Drawing.Point(24, 28)
		Me._chkDevices_0.Name = "_chkDevices_0"
		Me._chkDevices_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkDevices_0.Size = New System.Drawing.Size(438, 18)
		Me._chkDevices_0.TabIndex = 1
		Me._chkDevices_0.Text = "chk04"
		Me._chkDevices_0.UseVisualStyleBackColor = False
		'
		'_chkDevices_1
		'
		Me._chkDevices_1.BackColor = System.Drawing.SystemColors.Control
		Me._chkDevices_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkDevices_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDevices.SetIndex(Me._chkDevices_1, CType(1, Short))
		Me._chkDevices_1.Location = New System.Drawing.Point(24, 46)
		Me._chkDevices_1.Name = "_chkDevices_1"
		Me._chkDevices_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkDevices_1.Size = New System.Drawing.Size(438, 18)
		Me._chkDevices_1.TabIndex = 2
		Me._chkDevices_1.Text = "chk08"
		Me._chkDevices_1.UseVisualStyleBackColor = False
		'
		'_chkDevices_2
		'
		Me._chkDevices_2.BackColor = System.Drawing.SystemColors.Control
		Me._chkDevices_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkDevices_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDevices.SetIndex(Me._chkDevices_2, CType(2, Short))
		Me._chkDevices_2.Location = New System.Drawing.Point(24, 64)
		Me._chkDevices_2.Name = "_chkDevices_2"
		Me._chkDevices_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkDevices_2.Size = New System.Drawing.Size(438, 18)
		Me._chkDevices_2.TabIndex = 3
		Me._chkDevices_2.Text = "chk0E"
		Me._chkDevices_2.UseVisualStyleBackColor = False
		'
		'Line5
		'
		Me.Line5.BackColor = System.Drawing.Color.Gray
		Me.Line5.Location = New System.Drawing.Point(15, 225)
		Me.Line5.Name = "Line5"
		Me.Line5.Size = New System.Drawing.Size(436, 1)
		Me.Line5.TabIndex = 13
		'
		'Line4
		'
		Me.Line4.BackColor = System.Drawing.Color.Gray
		Me.Line4.Location = New System.Drawing.Point(14, 195)
		Me.Line4.Name = "Line4"
		Me.Line4.Size = New System.Drawing.Size(436, 1)
		Me.Line4.TabIndex = 11
		'
		'Line3
		'
		Me.Line3.BackColor = System.Drawing.Color.Gray
		Me.Line3.Location = New System.Drawing.Point(14, 21)
		Me.Line3.Name = "Line3"
		Me.Line3.Size = New System.Drawing.Size(436, 1)
		Me.Line3.TabIndex = 0
		'
		'Line2
		'
		Me.Line2.BackColor = System.Drawing.Color.Gray
		Me.Line2.Location = New System.Drawing.Point(14, 131)
		Me.Line2.Name = "Line2"
		Me.Line2.Size = New System.Drawing.Size(436, 1)
		Me.Line2.TabIndex = 7
		'
		'Line1
		'
		Me.Line1.BackColor = System.Drawing.Color.Gray
		Me.Line1.Location = New System.Drawing.Point(14, 103)
		Me.Line1.Name = "Line1"
		Me.Line1.Size = New System.Drawing.Size(436, 1)
		Me.Line1.TabIndex = 5
		'
		'cmdEsc
		'
		Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEsc.Location = New System.Drawing.Point(388, 392)
		Me.cmdEsc.Name = "cmdEsc"
		Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEsc.Size = New System.Drawing.Size(89, 27)
		Me.cmdEsc.TabIndex = 0
		Me.cmdEsc.Text = "cmdEsc"
		Me.cmdEsc.UseVisualStyleBackColor = True
		'
		'cmdOK
		'
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.Enabled = False
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(254, 392)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(129, 27)
		Me.cmdOK.TabIndex = 3
		Me.cmdOK.Text = "cmdOK"
		Me.cmdOK.UseVisualStyleBackColor = True
		'
		'frmMastercard
		'
		Me.frmMastercard.BackColor = System.Drawing.SystemColors.Control
		Me.frmMastercard.Controls.Add(Me._chkAutoData_2)
		Me.frmMastercard.Controls.Add(Me._chkAutoData_1)
		Me.frmMastercard.Controls.Add(Me._chkAutoData_0)
		Me.frmMastercard.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frmMastercard.Location = New System.Drawing.Point(10, 20)
		Me.frmMastercard.Name = "frmMastercard"
		Me.frmMastercard.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frmMastercard.Size = New System.Drawing.Size(467, 120)
		Me.frmMastercard.TabIndex = 1
		Me.frmMastercard.TabStop = False
		Me.frmMastercard.Text = "mastercard"
		'
		'_chkAutoData_2
		'
		Me._chkAutoData_2.BackColor = System.Drawing.SystemColors.Control
		Me._chkAutoData_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkAutoData_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkAutoData.SetIndex(Me._chkAutoData_2, CType(2, Short))
		Me._chkAutoData_2.Location = New System.Drawing.Point(24, 76)
		Me._chkAutoData_2.Name = "_chkAutoData_2"
		Me._chkAutoData_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkAutoData_2.Size = New System.Drawing.Size(438, 28)
		Me._chkAutoData_2.TabIndex = 2
		Me._chkAutoData_2.Text = "chkAutoDeleteAll"
		Me._chkAutoData_2.UseVisualStyleBackColor = False
		'
		'_chkAutoData_1
		'
		Me._chkAutoData_1.BackColor = System.Drawing.SystemColors.Control
		Me._chkAutoData_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkAutoData_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkAutoData.SetIndex(Me._chkAutoData_1, CType(1, Short))
		Me._chkAutoData_1.Location = New System.Drawing.Point(24, 48)
		Me._chkAutoData_1.Name = "_chkAutoData_1"
		Me._chkAutoData_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkAutoData_1.Size = New System.Drawing.Size(438, 28)
		Me._chkAutoData_1.TabIndex = 1
		Me._chkAutoData_1.Text = "chkAutoDelete"
		Me._chkAutoData_1.UseVisualStyleBackColor = False
		'
		'_chkAutoData_0
		'
		Me._chkAutoData_0.BackColor = System.Drawing.SystemColors.Control
		Me._chkAutoData_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkAutoData_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkAutoData.SetIndex(Me._chkAutoData_0, CType(0, Short))
		Me._chkAutoData_0.Location = New System.Drawing.Point(24, 20)
		Me._chkAutoData_0.Name = "_chkAutoData_0"
		Me._chkAutoData_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkAutoData_0.Size = New System.Drawing.Size(438, 28)
		Me._chkAutoData_0.TabIndex = 0
		Me._chkAutoData_0.Text = "chkAutoInsert"
		Me._chkAutoData_0.UseVisualStyleBackColor = False
		'
		'properties1F
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdEsc
		Me.ClientSize = New System.Drawing.Size(492, 428)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.cmdEsc)
		Me.Controls.Add(Me.frmDevices)
		Me.Controls.Add(Me.frmMastercard)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "properties1F"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "properties1F"
		Me.frmDevices.ResumeLayout(False)
		Me.frmMastercard.ResumeLayout(False)
		CType(Me.chkAutoData, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.chkDevices, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
    Friend WithEvents cmdBattDepassiv As System.Windows.Forms.Button
#End Region
End Class
