<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class directconnectF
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
    Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cbFtagKalender As skctrl4.ctrl_cb
	Public WithEvents _pic_1 As System.Windows.Forms.PictureBox
	Public WithEvents _lblLeser_0 As System.Windows.Forms.Label
	Public WithEvents _lblFTagKalender_1 As System.Windows.Forms.Label
	Public WithEvents _lblFTagKalender_0 As System.Windows.Forms.Label
	Public WithEvents _lblLeser_1 As System.Windows.Forms.Label
	Public WithEvents _lblDesc_0 As System.Windows.Forms.Label
	Public WithEvents _lblDesc_1 As System.Windows.Forms.Label
	Public WithEvents _lblTyp_0 As System.Windows.Forms.Label
	Public WithEvents _lblTyp_1 As System.Windows.Forms.Label
	Public WithEvents frmXDev As System.Windows.Forms.GroupBox
    Public WithEvents cmdEsc As System.Windows.Forms.Button
	Public WithEvents _pic_0 As System.Windows.Forms.PictureBox
	Public WithEvents cbIR As skctrl4.ctrl_cb
	Public WithEvents cbCOM As skctrl4.ctrl_cb
	Public WithEvents _lblPort_1 As System.Windows.Forms.Label
	Public WithEvents _lblPort_0 As System.Windows.Forms.Label
	Public WithEvents _lblIP_1 As System.Windows.Forms.Label
	Public WithEvents _lblIP_0 As System.Windows.Forms.Label
    Public WithEvents frmSettings As System.Windows.Forms.GroupBox
	Public WithEvents _cmdAction_0 As System.Windows.Forms.Button
    Public WithEvents frmAction As System.Windows.Forms.GroupBox
	Public WithEvents cmdAction As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
	Public WithEvents lblDesc As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents lblFTagKalender As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents lblIP As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents lblLeser As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents lblPort As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents lblTyp As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents pic As Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray
	' NOTE: The following procedure is required by the Windows Form Designer
	' It can be modified using the Windows Form Designer.
	' Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdOK = New System.Windows.Forms.Button
        Me.frmXDev = New System.Windows.Forms.GroupBox
        Me.cbFtagKalender = New skctrl4.ctrl_cb
        Me._pic_1 = New System.Windows.Forms.PictureBox
        Me._lblLeser_0 = New System.Windows.Forms.Label
        Me._lblFTagKalender_1 = New System.Windows.Forms.Label
        Me._lblFTagKalender_0 = New System.Windows.Forms.Label
        Me._lblLeser_1 = New System.Windows.Forms.Label
        Me._lblDesc_0 = New System.Windows.Forms.Label
        Me._lblDesc_1 = New System.Windows.Forms.Label
        Me._lblTyp_0 = New System.Windows.Forms.Label
        Me._lblTyp_1 = New System.Windows.Forms.Label
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.frmSettings = New System.Windows.Forms.GroupBox
        Me._pic_0 = New System.Windows.Forms.PictureBox
        Me.cbIR = New skctrl4.ctrl_cb
        Me.cbCOM = New skctrl4.ctrl_cb
        Me._lblPort_1 = New System.Windows.Forms.Label
        Me._lblPort_0 = New System.Windows.Forms.Label
        Me._lblIP_1 = New System.Windows.Forms.Label
        Me._lblIP_0 = New System.Windows.Forms.Label
        Me.frmAction = New System.Windows.Forms.GroupBox
        Me._cmdAction_0 = New System.Windows.Forms.Button
        Me.cmdAction = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
        Me.lblDesc = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.lblFTagKalender = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.lblIP = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.lblLeser = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.lblPort = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.lblTyp = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.pic = New Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray(Me.components)
        Me.frmXDev.SuspendLayout()
        CType(Me._pic_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frmSettings.SuspendLayout()
        CType(Me._pic_0, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frmAction.SuspendLayout()
        CType(Me.cmdAction, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDesc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblFTagKalender, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblIP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblLeser, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTyp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(140, 304)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(99, 25)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "cmdOk"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'frmXDev
        '
        Me.frmXDev.BackColor = System.Drawing.SystemColors.Window
        Me.frmXDev.Controls.Add(Me.cbFtagKalender)
        Me.frmXDev.Controls.Add(Me._pic_1)
        Me.frmXDev.Controls.Add(Me._lblLeser_0)
        Me.frmXDev.Controls.Add(Me._lblFTagKalender_1)
        Me.frmXDev.Controls.Add(Me._lblFTagKalender_0)
        Me.frmXDev.Controls.Add(Me._lblLeser_1)
        Me.frmXDev.Controls.Add(Me._lblDesc_0)
        Me.frmXDev.Controls.Add(Me._lblDesc_1)
        Me.frmXDev.Controls.Add(Me._lblTyp_0)
        Me.frmXDev.Controls.Add(Me._lblTyp_1)
        Me.frmXDev.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmXDev.Location = New System.Drawing.Point(6, 102)
        Me.frmXDev.Name = "frmXDev"
        Me.frmXDev.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmXDev.Size = New System.Drawing.Size(369, 105)
        Me.frmXDev.TabIndex = 2
        Me.frmXDev.TabStop = False
        Me.frmXDev.Text = "frmXDev"
        '
        'cbFtagKalender
        '
        Me.cbFtagKalender.AutoFocus = False
        Me.cbFtagKalender.BackColor = System.Drawing.SystemColors.Window
        Me.cbFtagKalender.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbFtagKalender.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbFtagKalender.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFtagKalender.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbFtagKalender.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbFtagKalender.ListIndex = -1
        Me.cbFtagKalender.Location = New System.Drawing.Point(262, 78)
        Me.cbFtagKalender.Name = "cbFtagKalender"
        Me.cbFtagKalender.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbFtagKalender.Size = New System.Drawing.Size(103, 21)
        Me.cbFtagKalender.TabIndex = 8
        Me.cbFtagKalender.TabStop = False
        Me.cbFtagKalender.ToolTipText = ""
        Me.cbFtagKalender.Visible = False
        '
        '_pic_1
        '
        Me._pic_1.BackColor = System.Drawing.SystemColors.Control
        Me._pic_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._pic_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic.SetIndex(Me._pic_1, CType(1, Short))
        Me._pic_1.Location = New System.Drawing.Point(14, 20)
        Me._pic_1.Name = "_pic_1"
        Me._pic_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._pic_1.Size = New System.Drawing.Size(43, 37)
        Me._pic_1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me._pic_1.TabIndex = 10
        Me._pic_1.TabStop = False
        '
        '_lblLeser_0
        '
        Me._lblLeser_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblLeser_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblLeser_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLeser.SetIndex(Me._lblLeser_0, CType(0, Short))
        Me._lblLeser_0.Location = New System.Drawing.Point(8, 52)
        Me._lblLeser_0.Name = "_lblLeser_0"
        Me._lblLeser_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblLeser_0.Size = New System.Drawing.Size(171, 15)
        Me._lblLeser_0.TabIndex = 4
        Me._lblLeser_0.Text = "lblLeser"
        Me._lblLeser_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblLeser_0.UseMnemonic = False
        '
        '_lblFTagKalender_1
        '
        Me._lblFTagKalender_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblFTagKalender_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblFTagKalender_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFTagKalender.SetIndex(Me._lblFTagKalender_1, CType(1, Short))
        Me._lblFTagKalender_1.Location = New System.Drawing.Point(188, 68)
        Me._lblFTagKalender_1.Name = "_lblFTagKalender_1"
        Me._lblFTagKalender_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblFTagKalender_1.Size = New System.Drawing.Size(167, 27)
        Me._lblFTagKalender_1.TabIndex = 7
        Me._lblFTagKalender_1.Text = "lblFTagKalender"
        Me._lblFTagKalender_1.UseMnemonic = False
        '
        '_lblFTagKalender_0
        '
        Me._lblFTagKalender_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblFTagKalender_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblFTagKalender_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFTagKalender.SetIndex(Me._lblFTagKalender_0, CType(0, Short))
        Me._lblFTagKalender_0.Location = New System.Drawing.Point(8, 68)
        Me._lblFTagKalender_0.Name = "_lblFTagKalender_0"
        Me._lblFTagKalender_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblFTagKalender_0.Size = New System.Drawing.Size(171, 27)
        Me._lblFTagKalender_0.TabIndex = 6
        Me._lblFTagKalender_0.Text = "lblFTagKalender"
        Me._lblFTagKalender_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblFTagKalender_0.UseMnemonic = False
        '
        '_lblLeser_1
        '
        Me._lblLeser_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblLeser_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblLeser_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLeser.SetIndex(Me._lblLeser_1, CType(1, Short))
        Me._lblLeser_1.Location = New System.Drawing.Point(188, 52)
        Me._lblLeser_1.Name = "_lblLeser_1"
        Me._lblLeser_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblLeser_1.Size = New System.Drawing.Size(167, 15)
        Me._lblLeser_1.TabIndex = 5
        Me._lblLeser_1.Text = "lblLeser"
        Me._lblLeser_1.UseMnemonic = False
        '
        '_lblDesc_0
        '
        Me._lblDesc_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblDesc_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblDesc_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDesc.SetIndex(Me._lblDesc_0, CType(0, Short))
        Me._lblDesc_0.Location = New System.Drawing.Point(58, 20)
        Me._lblDesc_0.Name = "_lblDesc_0"
        Me._lblDesc_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblDesc_0.Size = New System.Drawing.Size(121, 15)
        Me._lblDesc_0.TabIndex = 0
        Me._lblDesc_0.Text = "lblDesc"
        Me._lblDesc_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblDesc_0.UseMnemonic = False
        '
        '_lblDesc_1
        '
        Me._lblDesc_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblDesc_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblDesc_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDesc.SetIndex(Me._lblDesc_1, CType(1, Short))
        Me._lblDesc_1.Location = New System.Drawing.Point(188, 20)
        Me._lblDesc_1.Name = "_lblDesc_1"
        Me._lblDesc_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblDesc_1.Size = New System.Drawing.Size(167, 15)
        Me._lblDesc_1.TabIndex = 1
        Me._lblDesc_1.Text = "lblDesc"
        Me._lblDesc_1.UseMnemonic = False
        '
        '_lblTyp_0
        '
        Me._lblTyp_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblTyp_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblTyp_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTyp.SetIndex(Me._lblTyp_0, CType(0, Short))
        Me._lblTyp_0.Location = New System.Drawing.Point(58, 36)
        Me._lblTyp_0.Name = "_lblTyp_0"
        Me._lblTyp_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblTyp_0.Size = New System.Drawing.Size(121, 15)
        Me._lblTyp_0.TabIndex = 2
        Me._lblTyp_0.Text = "lblTyp"
        Me._lblTyp_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblTyp_0.UseMnemonic = False
        '
        '_lblTyp_1
        '
        Me._lblTyp_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblTyp_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblTyp_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTyp.SetIndex(Me._lblTyp_1, CType(1, Short))
        Me._lblTyp_1.Location = New System.Drawing.Point(188, 36)
        Me._lblTyp_1.Name = "_lblTyp_1"
        Me._lblTyp_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblTyp_1.Size = New System.Drawing.Size(167, 15)
        Me._lblTyp_1.TabIndex = 3
        Me._lblTyp_1.Text = "lblTyp"
        Me._lblTyp_1.UseMnemonic = False
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(250, 304)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(125, 25)
        Me.cmdEsc.TabIndex = 0
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'frmSettings
        '
        Me.frmSettings.BackColor = System.Drawing.SystemColors.Window
        Me.frmSettings.Controls.Add(Me._pic_0)
        Me.frmSettings.Controls.Add(Me.cbIR)
        Me.frmSettings.Controls.Add(Me.cbCOM)
        Me.frmSettings.Controls.Add(Me._lblPort_1)
        Me.frmSettings.Controls.Add(Me._lblPort_0)
        Me.frmSettings.Controls.Add(Me._lblIP_1)
        Me.frmSettings.Controls.Add(Me._lblIP_0)
        Me.frmSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmSettings.Location = New System.Drawing.Point(6, 8)
        Me.frmSettings.Name = "frmSettings"
        Me.frmSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmSettings.Size = New System.Drawing.Size(369, 89)
        Me.frmSettings.TabIndex = 1
        Me.frmSettings.TabStop = False
        Me.frmSettings.Text = "frmSettings"
        '
        '_pic_0
        '
        Me._pic_0.BackColor = System.Drawing.SystemColors.Control
        Me._pic_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._pic_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic.SetIndex(Me._pic_0, CType(0, Short))
        Me._pic_0.Location = New System.Drawing.Point(14, 20)
        Me._pic_0.Name = "_pic_0"
        Me._pic_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._pic_0.Size = New System.Drawing.Size(43, 37)
        Me._pic_0.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me._pic_0.TabIndex = 2
        Me._pic_0.TabStop = False
        '
        'cbIR
        '
        Me.cbIR.AutoFocus = False
        Me.cbIR.BackColor = System.Drawing.SystemColors.Window
        Me.cbIR.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbIR.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbIR.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbIR.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbIR.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbIR.ListIndex = -1
        Me.cbIR.Location = New System.Drawing.Point(186, 22)
        Me.cbIR.Name = "cbIR"
        Me.cbIR.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbIR.Size = New System.Drawing.Size(151, 21)
        Me.cbIR.TabIndex = 1
        Me.cbIR.ToolTipText = ""
        '
        'cbCOM
        '
        Me.cbCOM.AutoFocus = False
        Me.cbCOM.BackColor = System.Drawing.SystemColors.Window
        Me.cbCOM.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbCOM.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbCOM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCOM.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbCOM.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbCOM.ListIndex = -1
        Me.cbCOM.Location = New System.Drawing.Point(100, 22)
        Me.cbCOM.Name = "cbCOM"
        Me.cbCOM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbCOM.Size = New System.Drawing.Size(71, 21)
        Me.cbCOM.TabIndex = 0
        Me.cbCOM.ToolTipText = ""
        '
        '_lblPort_1
        '
        Me._lblPort_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblPort_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblPort_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPort.SetIndex(Me._lblPort_1, CType(1, Short))
        Me._lblPort_1.Location = New System.Drawing.Point(188, 64)
        Me._lblPort_1.Name = "_lblPort_1"
        Me._lblPort_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblPort_1.Size = New System.Drawing.Size(167, 15)
        Me._lblPort_1.TabIndex = 5
        Me._lblPort_1.Text = "lblPort"
        Me._lblPort_1.UseMnemonic = False
        '
        '_lblPort_0
        '
        Me._lblPort_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblPort_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblPort_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPort.SetIndex(Me._lblPort_0, CType(0, Short))
        Me._lblPort_0.Location = New System.Drawing.Point(58, 64)
        Me._lblPort_0.Name = "_lblPort_0"
        Me._lblPort_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblPort_0.Size = New System.Drawing.Size(121, 15)
        Me._lblPort_0.TabIndex = 4
        Me._lblPort_0.Text = "lblPort"
        Me._lblPort_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblPort_0.UseMnemonic = False
        '
        '_lblIP_1
        '
        Me._lblIP_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblIP_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblIP_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblIP.SetIndex(Me._lblIP_1, CType(1, Short))
        Me._lblIP_1.Location = New System.Drawing.Point(188, 48)
        Me._lblIP_1.Name = "_lblIP_1"
        Me._lblIP_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblIP_1.Size = New System.Drawing.Size(167, 15)
        Me._lblIP_1.TabIndex = 3
        Me._lblIP_1.Text = "lblIP"
        Me._lblIP_1.UseMnemonic = False
        '
        '_lblIP_0
        '
        Me._lblIP_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblIP_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblIP_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblIP.SetIndex(Me._lblIP_0, CType(0, Short))
        Me._lblIP_0.Location = New System.Drawing.Point(58, 48)
        Me._lblIP_0.Name = "_lblIP_0"
        Me._lblIP_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblIP_0.Size = New System.Drawing.Size(121, 15)
        Me._lblIP_0.TabIndex = 2
        Me._lblIP_0.Text = "lblIP"
        Me._lblIP_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblIP_0.UseMnemonic = False
        '
        'frmAction
        '
        Me.frmAction.BackColor = System.Drawing.SystemColors.Window
        Me.frmAction.Controls.Add(Me._cmdAction_0)
        Me.frmAction.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmAction.Location = New System.Drawing.Point(6, 212)
        Me.frmAction.Name = "frmAction"
        Me.frmAction.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmAction.Size = New System.Drawing.Size(369, 87)
        Me.frmAction.TabIndex = 3
        Me.frmAction.TabStop = False
        Me.frmAction.Text = "frmAction"
        '
        '_cmdAction_0
        '
        Me._cmdAction_0.BackColor = System.Drawing.SystemColors.Control
        Me._cmdAction_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdAction_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAction.SetIndex(Me._cmdAction_0, CType(0, Short))
        Me._cmdAction_0.Location = New System.Drawing.Point(14, 22)
        Me._cmdAction_0.Name = "_cmdAction_0"
        Me._cmdAction_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdAction_0.Size = New System.Drawing.Size(165, 23)
        Me._cmdAction_0.TabIndex = 0
        Me._cmdAction_0.Text = "cmdAction"
        Me._cmdAction_0.UseVisualStyleBackColor = True
        Me._cmdAction_0.Visible = False
        '
        'directconnectF
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(381, 335)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.frmXDev)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.frmSettings)
        Me.Controls.Add(Me.frmAction)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "directconnectF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "directconnectF"
        Me.frmXDev.ResumeLayout(False)
        Me.frmXDev.PerformLayout()
        CType(Me._pic_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frmSettings.ResumeLayout(False)
        Me.frmSettings.PerformLayout()
        CType(Me._pic_0, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frmAction.ResumeLayout(False)
        CType(Me.cmdAction, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDesc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblFTagKalender, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblIP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblLeser, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTyp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
