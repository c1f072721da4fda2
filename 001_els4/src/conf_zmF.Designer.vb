<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class conf_zmF
#Region "Windows Form Designer generated code "
	Public Sub New()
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
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.cmdEsc = New System.Windows.Forms.Button
		Me.cmdOk = New System.Windows.Forms.Button
		Me.frm2 = New System.Windows.Forms.GroupBox
		Me._txt_0 = New skctrl4.ctrl_txt
		Me.Line1 = New System.Windows.Forms.Label
		Me._lblZM_0 = New System.Windows.Forms.Label
		Me.lbl2 = New System.Windows.Forms.Label
		Me.lbl3 = New System.Windows.Forms.Label
		Me.frm1 = New System.Windows.Forms.GroupBox
		Me.cmdZM = New System.Windows.Forms.Button
		Me._cb_0 = New skctrl4.ctrl_cb
		Me.cb = New Microsoft.VisualBasic.Compatibility.VB6.ComboBoxArray(components)
		Me.lblZM = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(components)
		Me.txt = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(components)
		Me.frm2.SuspendLayout()
		Me.frm1.SuspendLayout()
		CType(Me.cb, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblZM, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txt, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'cmdEsc
		'
		Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEsc.Location = New System.Drawing.Point(482, 338)
		Me.cmdEsc.Name = "cmdEsc"
		Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEsc.Size = New System.Drawing.Size(105, 25)
		Me.cmdEsc.TabIndex = 3
		Me.cmdEsc.Text = "cmdEsc"
		Me.cmdEsc.UseVisualStyleBackColor = True
		'
		'cmdOk
		'
		Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOk.Location = New System.Drawing.Point(372, 338)
		Me.cmdOk.Name = "cmdOk"
		Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOk.Size = New System.Drawing.Size(105, 25)
		Me.cmdOk.TabIndex = 2
		Me.cmdOk.Text = "cmdOk"
		Me.cmdOk.UseVisualStyleBackColor = True
		'
		'frm2
		'
		Me.frm2.BackColor = System.Drawing.SystemColors.Control
		Me.frm2.Controls.Add(Me._txt_0)
		Me.frm2.Controls.Add(Me.Line1)
		Me.frm2.Controls.Add(Me._lblZM_0)
		Me.frm2.Controls.Add(Me.lbl2)
		Me.frm2.Controls.Add(Me.lbl3)
		Me.frm2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frm2.Location = New System.Drawing.Point(248, 8)
		Me.frm2.Name = "frm2"
		Me.frm2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frm2.Size = New System.Drawing.Size(339, 321)
		Me.frm2.TabIndex = 1
		Me.frm2.TabStop = False
		Me.frm2.Text = "frm2"
		'
		'_txt_0
		'
		Me._txt_0.AcceptsReturn = True
		Me._txt_0.AutoFocus = False
		Me._txt_0.BackColor = System.Drawing.SystemColors.Window
		Me._txt_0.BackColorDefault = System.Drawing.Color.Ivory
		Me._txt_0.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me._txt_0.Cursor = System.Windows.Forms.Cursors.IBeam
		Me._txt_0.DefaultForeColor = System.Drawing.SystemColors.WindowText
		Me._txt_0.EditBackColor = System.Drawing.SystemColors.Window
		Me._txt_0.ErrorForeColor = System.Drawing.Color.Red
		Me._txt_0.ForeColor = System.Drawing.SystemColors.WindowText
		Me._txt_0.HexLength = 0
		Me.txt.SetIndex(Me._txt_0, CType(0, Short))
		Me._txt_0.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.CheckNone
		Me._txt_0.Location = New System.Drawing.Point(132, 40)
		Me._txt_0.MaxLength = 60
		Me._txt_0.MaxValue = 0
		Me._txt_0.MinValue = 0
		Me._txt_0.Name = "_txt_0"
		Me._txt_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._txt_0.SelLength = 0
		Me._txt_0.SelStart = 0
		Me._txt_0.Size = New System.Drawing.Size(198, 13)
		Me._txt_0.TabIndex = 4
		Me._txt_0.ToolTipText = ""
		Me._txt_0.TrimText = False
		Me._txt_0.Visible = False
		'
		'Line1
		'
		Me.Line1.BackColor = System.Drawing.SystemColors.WindowText
		Me.Line1.Location = New System.Drawing.Point(8, 36)
		Me.Line1.Name = "Line1"
		Me.Line1.Size = New System.Drawing.Size(322, 1)
		Me.Line1.TabIndex = 2
		'
		'_lblZM_0
		'
		Me._lblZM_0.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
		Me._lblZM_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblZM_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblZM.SetIndex(Me._lblZM_0, CType(0, Short))
		Me._lblZM_0.Location = New System.Drawing.Point(8, 40)
		Me._lblZM_0.Name = "_lblZM_0"
		Me._lblZM_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblZM_0.Size = New System.Drawing.Size(120, 15)
		Me._lblZM_0.TabIndex = 3
		Me._lblZM_0.Text = "lblZM"
		Me._lblZM_0.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me._lblZM_0.Visible = False
		'
		'lbl2
		'
		Me.lbl2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.lbl2.Cursor = System.Windows.Forms.Cursors.Default
		Me.lbl2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lbl2.Location = New System.Drawing.Point(8, 18)
		Me.lbl2.Name = "lbl2"
		Me.lbl2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lbl2.Size = New System.Drawing.Size(120, 15)
		Me.lbl2.TabIndex = 0
		Me.lbl2.Text = "lbl2"
		Me.lbl2.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.lbl2.UseMnemonic = False
		'
		'lbl3
		'
		Me.lbl3.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.lbl3.Cursor = System.Windows.Forms.Cursors.Default
		Me.lbl3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lbl3.Location = New System.Drawing.Point(132, 18)
		Me.lbl3.Name = "lbl3"
		Me.lbl3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lbl3.Size = New System.Drawing.Size(198, 15)
		Me.lbl3.TabIndex = 1
		Me.lbl3.Text = "lbl3"
		Me.lbl3.UseMnemonic = False
		'
		'frm1
		'
		Me.frm1.BackColor = System.Drawing.SystemColors.Control
		Me.frm1.Controls.Add(Me.cmdZM)
		Me.frm1.Controls.Add(Me._cb_0)
		Me.frm1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frm1.Location = New System.Drawing.Point(8, 8)
		Me.frm1.Name = "frm1"
		Me.frm1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frm1.Size = New System.Drawing.Size(239, 321)
		Me.frm1.TabIndex = 0
		Me.frm1.TabStop = False
		Me.frm1.Text = "frm1"
		'
		'cmdZM
		'
		Me.cmdZM.BackColor = System.Drawing.SystemColors.Control
		Me.cmdZM.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdZM.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdZM.Location = New System.Drawing.Point(42, 290)
		Me.cmdZM.Name = "cmdZM"
		Me.cmdZM.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdZM.Size = New System.Drawing.Size(153, 25)
		Me.cmdZM.TabIndex = 1
		Me.cmdZM.Text = "cmdZM"
		Me.cmdZM.UseVisualStyleBackColor = True
		'
		'_cb_0
		'
		Me._cb_0.AutoFocus = False
		Me._cb_0.BackColor = System.Drawing.SystemColors.Window
		Me._cb_0.BackColorDefault = System.Drawing.Color.Ivory
		Me._cb_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._cb_0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me._cb_0.EditBackColor = System.Drawing.SystemColors.Window
		Me._cb_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cb.SetIndex(Me._cb_0, CType(0, Short))
		Me._cb_0.ListIndex = -1
		Me._cb_0.Location = New System.Drawing.Point(8, 84)
		Me._cb_0.Name = "_cb_0"
		Me._cb_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._cb_0.Size = New System.Drawing.Size(225, 21)
		Me._cb_0.TabIndex = 0
		Me._cb_0.ToolTipText = ""
		Me._cb_0.Visible = False
		'
		'conf_zmF
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdEsc
		Me.ClientSize = New System.Drawing.Size(596, 370)
		Me.ControlBox = False
		Me.Controls.Add(Me.cmdEsc)
		Me.Controls.Add(Me.cmdOk)
		Me.Controls.Add(Me.frm2)
		Me.Controls.Add(Me.frm1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "conf_zmF"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "conf_zmF"
		Me.frm2.ResumeLayout(False)
		Me.frm2.PerformLayout()
		Me.frm1.ResumeLayout(False)
		CType(Me.cb, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblZM, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txt, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
    Public WithEvents _txt_0 As skctrl4.ctrl_txt
	Public WithEvents Line1 As System.Windows.Forms.Label
	Public WithEvents _lblZM_0 As System.Windows.Forms.Label
	Public WithEvents lbl2 As System.Windows.Forms.Label
	Public WithEvents lbl3 As System.Windows.Forms.Label
	Public WithEvents frm2 As System.Windows.Forms.GroupBox
    Public WithEvents cmdZM As System.Windows.Forms.Button
    Public WithEvents _cb_0 As skctrl4.ctrl_cb
	Public WithEvents frm1 As System.Windows.Forms.GroupBox
    Public WithEvents cb As Microsoft.VisualBasic.Compatibility.VB6.ComboBoxArray
	Public WithEvents lblZM As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents txt As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
#End Region 
End Class
