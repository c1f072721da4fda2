Partial Class userF
	Inherits System.Windows.Forms.Form
#Region "Vom Windows Form Designer generierter Code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(userF))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.cmdSetAll = New System.Windows.Forms.Button
		Me._txtEdit_1 = New skctrl4.ctrl_txt
		Me._txtEdit_2 = New skctrl4.ctrl_txt
		Me._txtEdit_3 = New skctrl4.ctrl_txt
		Me._txtEdit_4 = New skctrl4.ctrl_txt
		Me.picUser = New System.Windows.Forms.PictureBox
		Me._txtEdit_0 = New skctrl4.ctrl_txt
		Me.Frame1 = New System.Windows.Forms.GroupBox
		Me.lblAction = New System.Windows.Forms.Label
		Me.Frame2 = New System.Windows.Forms.GroupBox
		Me.cmdEsc = New System.Windows.Forms.Button
		Me.cmdOk = New System.Windows.Forms.Button
		Me.TabX = New System.Windows.Forms.TabControl
		Me._TabX_TabSystem = New System.Windows.Forms.TabPage
		Me.tb0 = New System.Windows.Forms.ToolStrip
		Me.imgButtonIcons = New System.Windows.Forms.ImageList(Me.components)
		Me.tsb0_Button1 = New System.Windows.Forms.ToolStripButton
		Me.tsb0_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton
		Me.tsb0_Button2 = New System.Windows.Forms.ToolStripButton
		Me.tsb0_Button3 = New System.Windows.Forms.ToolStripButton
		Me.tsb0_Button4 = New System.Windows.Forms.ToolStripButton
		Me.tb1 = New System.Windows.Forms.ToolStrip
		Me.tsb1_Button1 = New System.Windows.Forms.ToolStripButton
		Me.tsb1_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.tsb1_Button2 = New System.Windows.Forms.ToolStripButton
		Me.tsb1_Button3 = New System.Windows.Forms.ToolStripButton
		Me.tsb1_Button4 = New System.Windows.Forms.ToolStripButton
		Me.tb2 = New System.Windows.Forms.ToolStrip
		Me.tsb2_Button1 = New System.Windows.Forms.ToolStripButton
		Me.tsb2_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.tsb2_Button2 = New System.Windows.Forms.ToolStripButton
		Me.tsb2_Button3 = New System.Windows.Forms.ToolStripButton
		Me.tsb2_Button4 = New System.Windows.Forms.ToolStripButton
		Me.tb3 = New System.Windows.Forms.ToolStrip
		Me.tsb3_Button1 = New System.Windows.Forms.ToolStripButton
		Me.tsb3_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.tsb3_Button2 = New System.Windows.Forms.ToolStripButton
		Me.tsb3_Button3 = New System.Windows.Forms.ToolStripButton
		Me.tsb3_Button4 = New System.Windows.Forms.ToolStripButton
		Me.tb4 = New System.Windows.Forms.ToolStrip
		Me.tsb4_Button1 = New System.Windows.Forms.ToolStripButton
		Me.tsb4_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.tsb4_Button2 = New System.Windows.Forms.ToolStripButton
		Me.tsb4_Button3 = New System.Windows.Forms.ToolStripButton
		Me.tsb4_Button4 = New System.Windows.Forms.ToolStripButton
		Me.tb5 = New System.Windows.Forms.ToolStrip
		Me.tsb5_Button1 = New System.Windows.Forms.ToolStripButton
		Me.tsb5_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.tsb5_Button2 = New System.Windows.Forms.ToolStripButton
		Me.tsb5_Button3 = New System.Windows.Forms.ToolStripButton
		Me.tsb5_Button4 = New System.Windows.Forms.ToolStripButton
		Me.tb6 = New System.Windows.Forms.ToolStrip
		Me.tsb6_Button1 = New System.Windows.Forms.ToolStripButton
		Me.tsb6_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.tsb6_Button2 = New System.Windows.Forms.ToolStripButton
		Me.tsb6_Button3 = New System.Windows.Forms.ToolStripButton
		Me.tsb6_Button4 = New System.Windows.Forms.ToolStripButton
		Me.tb7 = New System.Windows.Forms.ToolStrip
		Me.tsb7_Button1 = New System.Windows.Forms.ToolStripButton
		Me.tsb7_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.tsb7_Button2 = New System.Windows.Forms.ToolStripButton
		Me.tsb7_Button3 = New System.Windows.Forms.ToolStripButton
		Me.tsb7_Button4 = New System.Windows.Forms.ToolStripButton
		Me.tb8 = New System.Windows.Forms.ToolStrip
		Me.tsb8_Button1 = New System.Windows.Forms.ToolStripButton
		Me.tsb8_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.tsb8_Button2 = New System.Windows.Forms.ToolStripButton
		Me.tsb8_Button3 = New System.Windows.Forms.ToolStripButton
		Me.tsb8_Button4 = New System.Windows.Forms.ToolStripButton
		Me.tb9 = New System.Windows.Forms.ToolStrip
		Me.tsb9_Button1 = New System.Windows.Forms.ToolStripButton
		Me.tsb9_x1 = New System.Windows.Forms.ToolStripSeparator
		Me.tsb9_Button2 = New System.Windows.Forms.ToolStripButton
		Me.tsb9_Button3 = New System.Windows.Forms.ToolStripButton
		Me.tsb9_Button4 = New System.Windows.Forms.ToolStripButton
		Me.lb0 = New System.Windows.Forms.Label
		Me.lb1 = New System.Windows.Forms.Label
		Me.lb2 = New System.Windows.Forms.Label
		Me.lb3 = New System.Windows.Forms.Label
		Me.lb4 = New System.Windows.Forms.Label
		Me.lb5 = New System.Windows.Forms.Label
		Me.lb6 = New System.Windows.Forms.Label
		Me.lb7 = New System.Windows.Forms.Label
		Me.lb8 = New System.Windows.Forms.Label
		Me.lb9 = New System.Windows.Forms.Label
		Me._TabX_TabDevice = New System.Windows.Forms.TabPage
		Me._Line1_2 = New System.Windows.Forms.Label
		Me._Line1_1 = New System.Windows.Forms.Label
		Me._Line1_0 = New System.Windows.Forms.Label
		Me._chkDevice_6 = New System.Windows.Forms.CheckBox
		Me._chkDevice_5 = New System.Windows.Forms.CheckBox
		Me._chkDevice_4 = New System.Windows.Forms.CheckBox
		Me._chkDevice_3 = New System.Windows.Forms.CheckBox
		Me._chkDevice_2 = New System.Windows.Forms.CheckBox
		Me._chkDevice_1 = New System.Windows.Forms.CheckBox
		Me._chkDevice_0 = New System.Windows.Forms.CheckBox
		Me._TabX_TabJournal = New System.Windows.Forms.TabPage
		Me._chkOther_0 = New System.Windows.Forms.CheckBox
		Me._TabX_TabZeitausw = New System.Windows.Forms.TabPage
		Me._chkOther_1 = New System.Windows.Forms.CheckBox
		Me._TabX_TabMandant = New System.Windows.Forms.TabPage
		Me.cbMandant = New skctrl4.ctrl_cb
		Me.lvMndtZuo = New skctrl4.ctrl_lv
		Me._lblEdit_5 = New System.Windows.Forms.Label
		Me._lblEdit_1 = New System.Windows.Forms.Label
		Me._lblEdit_2 = New System.Windows.Forms.Label
		Me._lblEdit_3 = New System.Windows.Forms.Label
		Me._lblEdit_4 = New System.Windows.Forms.Label
		Me._lblEdit_0 = New System.Windows.Forms.Label
		Me.lblLastChanged = New System.Windows.Forms.Label
		Me.lblChanged = New System.Windows.Forms.Label
		Me.Line1 = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
		Me.chkDevice = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
		Me.chkOther = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
		Me.lblEdit = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
		Me.txtEdit = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
		CType(Me.picUser, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.Frame1.SuspendLayout()
		Me.Frame2.SuspendLayout()
		Me.TabX.SuspendLayout()
		Me._TabX_TabSystem.SuspendLayout()
		Me.tb0.SuspendLayout()
		Me.tb1.SuspendLayout()
		Me.tb2.SuspendLayout()
		Me.tb3.SuspendLayout()
		Me.tb4.SuspendLayout()
		Me.tb5.SuspendLayout()
		Me.tb6.SuspendLayout()
		Me.tb7.SuspendLayout()
		Me.tb8.SuspendLayout()
		Me.tb9.SuspendLayout()
		Me._TabX_TabDevice.SuspendLayout()
		Me._TabX_TabJournal.SuspendLayout()
		Me._TabX_TabZeitausw.SuspendLayout()
		Me._TabX_TabMandant.SuspendLayout()
		CType(Me.Line1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.chkDevice, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.chkOther, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblEdit, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtEdit, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'cmdSetAll
		'
		Me.cmdSetAll.BackColor = System.Drawing.SystemColors.Control
		Me.cmdSetAll.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdSetAll.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdSetAll.Location = New System.Drawing.Point(376, 116)
		Me.cmdSetAll.Name = "cmdSetAll"
		Me.cmdSetAll.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdSetAll.Size = New System.Drawing.Size(120, 56)
		Me.cmdSetAll.TabIndex = 12
		Me.cmdSetAll.Text = "cmdSetAll"
		Me.cmdSetAll.UseVisualStyleBackColor = True
		'
		'_txtEdit_1
		'
		Me._txtEdit_1.AutoFocus = False
		Me._txtEdit_1.BackColor = System.Drawing.Color.Ivory
		Me._txtEdit_1.BackColorDefault = System.Drawing.Color.Ivory
		Me._txtEdit_1.DefaultForeColor = System.Drawing.SystemColors.WindowText
		Me._txtEdit_1.EditBackColor = System.Drawing.SystemColors.Window
		Me._txtEdit_1.ErrorForeColor = System.Drawing.Color.Red
		Me._txtEdit_1.HexLength = 0
		Me.txtEdit.SetIndex(Me._txtEdit_1, CType(1, Short))
		Me._txtEdit_1.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.INPUT_PRINTABLE
		Me._txtEdit_1.Location = New System.Drawing.Point(228, 69)
		Me._txtEdit_1.MaxLength = 64
		Me._txtEdit_1.MaxValue = 0
		Me._txtEdit_1.MinValue = 0
		Me._txtEdit_1.Name = "_txtEdit_1"
		Me._txtEdit_1.SelLength = 0
		Me._txtEdit_1.SelStart = 0
		Me._txtEdit_1.ShortcutsEnabled = False
		Me._txtEdit_1.Size = New System.Drawing.Size(260, 20)
		Me._txtEdit_1.TabIndex = 5
		Me._txtEdit_1.ToolTipText = ""
		Me._txtEdit_1.TrimText = False
		'
		'_txtEdit_2
		'
		Me._txtEdit_2.AutoFocus = False
		Me._txtEdit_2.BackColor = System.Drawing.Color.Ivory
		Me._txtEdit_2.BackColorDefault = System.Drawing.Color.Ivory
		Me._txtEdit_2.DefaultForeColor = System.Drawing.SystemColors.WindowText
		Me._txtEdit_2.EditBackColor = System.Drawing.SystemColors.Window
		Me._txtEdit_2.ErrorForeColor = System.Drawing.Color.Red
		Me._txtEdit_2.HexLength = 0
		Me.txtEdit.SetIndex(Me._txtEdit_2, CType(2, Short))
		Me._txtEdit_2.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.INPUT_PRINTABLE
		Me._txtEdit_2.Location = New System.Drawing.Point(228, 91)
		Me._txtEdit_2.MaxLength = 256
		Me._txtEdit_2.MaxValue = 0
		Me._txtEdit_2.MinValue = 0
		Me._txtEdit_2.Name = "_txtEdit_2"
		Me._txtEdit_2.SelLength = 0
		Me._txtEdit_2.SelStart = 0
		Me._txtEdit_2.Size = New System.Drawing.Size(260, 20)
		Me._txtEdit_2.TabIndex = 7
		Me._txtEdit_2.ToolTipText = ""
		Me._txtEdit_2.TrimText = False
		'
		'_txtEdit_3
		'
		Me._txtEdit_3.AutoFocus = False
		Me._txtEdit_3.BackColor = System.Drawing.Color.Ivory
		Me._txtEdit_3.BackColorDefault = System.Drawing.Color.Ivory
		Me._txtEdit_3.DefaultForeColor = System.Drawing.SystemColors.WindowText
		Me._txtEdit_3.EditBackColor = System.Drawing.SystemColors.Window
		Me._txtEdit_3.ErrorForeColor = System.Drawing.Color.Red
		Me._txtEdit_3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._txtEdit_3.HexLength = 0
		Me.txtEdit.SetIndex(Me._txtEdit_3, CType(3, Short))
		Me._txtEdit_3.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.INPUT_PRINTABLE
		Me._txtEdit_3.Location = New System.Drawing.Point(228, 113)
		Me._txtEdit_3.MaxValue = 0
		Me._txtEdit_3.MinValue = 0
		Me._txtEdit_3.Name = "_txtEdit_3"
		Me._txtEdit_3.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me._txtEdit_3.SelLength = 0
		Me._txtEdit_3.SelStart = 0
		Me._txtEdit_3.ShortcutsEnabled = False
		Me._txtEdit_3.Size = New System.Drawing.Size(143, 22)
		Me._txtEdit_3.TabIndex = 9
		Me._txtEdit_3.Text = "%%%%%%"
		Me._txtEdit_3.ToolTipText = ""
		Me._txtEdit_3.TrimText = False
		'
		'_txtEdit_4
		'
		Me._txtEdit_4.AutoFocus = False
		Me._txtEdit_4.BackColor = System.Drawing.Color.Ivory
		Me._txtEdit_4.BackColorDefault = System.Drawing.Color.Ivory
		Me._txtEdit_4.DefaultForeColor = System.Drawing.SystemColors.WindowText
		Me._txtEdit_4.EditBackColor = System.Drawing.SystemColors.Window
		Me._txtEdit_4.ErrorForeColor = System.Drawing.Color.Red
		Me._txtEdit_4.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._txtEdit_4.HexLength = 0
		Me.txtEdit.SetIndex(Me._txtEdit_4, CType(4, Short))
		Me._txtEdit_4.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.INPUT_PRINTABLE
		Me._txtEdit_4.Location = New System.Drawing.Point(228, 135)
		Me._txtEdit_4.MaxValue = 0
		Me._txtEdit_4.MinValue = 0
		Me._txtEdit_4.Name = "_txtEdit_4"
		Me._txtEdit_4.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me._txtEdit_4.SelLength = 0
		Me._txtEdit_4.SelStart = 0
		Me._txtEdit_4.ShortcutsEnabled = False
		Me._txtEdit_4.Size = New System.Drawing.Size(143, 22)
		Me._txtEdit_4.TabIndex = 11
		Me._txtEdit_4.Text = "%%%%%%"
		Me._txtEdit_4.ToolTipText = ""
		Me._txtEdit_4.TrimText = False
		'
		'picUser
		'
		Me.picUser.BackColor = System.Drawing.SystemColors.Control
		Me.picUser.Cursor = System.Windows.Forms.Cursors.Default
		Me.picUser.ForeColor = System.Drawing.SystemColors.ControlText
		Me.picUser.Image = CType(resources.GetObject("picUser.Image"), System.Drawing.Image)
		Me.picUser.Location = New System.Drawing.Point(10, 50)
		Me.picUser.Name = "picUser"
		Me.picUser.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picUser.Size = New System.Drawing.Size(37, 37)
		Me.picUser.TabIndex = 27
		Me.picUser.TabStop = False
		'
		'_txtEdit_0
		'
		Me._txtEdit_0.AutoFocus = False
		Me._txtEdit_0.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
		Me._txtEdit_0.BackColorDefault = System.Drawing.Color.Ivory
		Me._txtEdit_0.DefaultForeColor = System.Drawing.SystemColors.WindowText
		Me._txtEdit_0.EditBackColor = System.Drawing.SystemColors.Window
		Me._txtEdit_0.ErrorForeColor = System.Drawing.Color.Red
		Me._txtEdit_0.HexLength = 0
		Me.txtEdit.SetIndex(Me._txtEdit_0, CType(0, Short))
		Me._txtEdit_0.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.INPUT_PRINTABLE
		Me._txtEdit_0.Location = New System.Drawing.Point(228, 47)
		Me._txtEdit_0.MaxValue = 0
		Me._txtEdit_0.MinValue = 0
		Me._txtEdit_0.Name = "_txtEdit_0"
		Me._txtEdit_0.ReadOnly = True
		Me._txtEdit_0.SelLength = 0
		Me._txtEdit_0.SelStart = 0
		Me._txtEdit_0.ShortcutsEnabled = False
		Me._txtEdit_0.Size = New System.Drawing.Size(35, 20)
		Me._txtEdit_0.TabIndex = 1
		Me._txtEdit_0.TabStop = False
		Me._txtEdit_0.ToolTipText = ""
		Me._txtEdit_0.TrimText = False
		'
		'Frame1
		'
		Me.Frame1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame1.Controls.Add(Me.lblAction)
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Location = New System.Drawing.Point(4, 4)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(499, 31)
		Me.Frame1.TabIndex = 15
		Me.Frame1.TabStop = False
		Me.Frame1.Text = "Frame1"
		'
		'lblAction
		'
		Me.lblAction.BackColor = System.Drawing.SystemColors.Control
		Me.lblAction.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblAction.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblAction.Location = New System.Drawing.Point(8, 12)
		Me.lblAction.Name = "lblAction"
		Me.lblAction.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblAction.Size = New System.Drawing.Size(481, 15)
		Me.lblAction.TabIndex = 0
		Me.lblAction.Text = "lblAction"
		Me.lblAction.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Me.lblAction.UseMnemonic = False
		'
		'Frame2
		'
		Me.Frame2.BackColor = System.Drawing.SystemColors.Control
		Me.Frame2.Controls.Add(Me.cmdEsc)
		Me.Frame2.Controls.Add(Me.cmdOk)
		Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame2.Location = New System.Drawing.Point(4, 338)
		Me.Frame2.Name = "Frame2"
		Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame2.Size = New System.Drawing.Size(499, 55)
		Me.Frame2.TabIndex = 14
		Me.Frame2.TabStop = False
		Me.Frame2.Text = "Frame2"
		'
		'cmdEsc
		'
		Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEsc.Location = New System.Drawing.Point(260, 20)
		Me.cmdEsc.Name = "cmdEsc"
		Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
		Me.cmdEsc.TabIndex = 1
		Me.cmdEsc.Text = "cmdEsc"
		Me.cmdEsc.UseVisualStyleBackColor = True
		'
		'cmdOk
		'
		Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOk.Location = New System.Drawing.Point(140, 20)
		Me.cmdOk.Name = "cmdOk"
		Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOk.Size = New System.Drawing.Size(101, 25)
		Me.cmdOk.TabIndex = 0
		Me.cmdOk.Text = "cmdOk"
		Me.cmdOk.UseVisualStyleBackColor = True
		'
		'TabX
		'
		Me.TabX.Controls.Add(Me._TabX_TabSystem)
		Me.TabX.Controls.Add(Me._TabX_TabDevice)
		Me.TabX.Controls.Add(Me._TabX_TabJournal)
		Me.TabX.Controls.Add(Me._TabX_TabZeitausw)
		Me.TabX.Controls.Add(Me._TabX_TabMandant)
		Me.TabX.ItemSize = New System.Drawing.Size(42, 18)
		Me.TabX.Location = New System.Drawing.Point(6, 174)
		Me.TabX.Name = "TabX"
		Me.TabX.SelectedIndex = 0
		Me.TabX.Size = New System.Drawing.Size(495, 163)
		Me.TabX.TabIndex = 13
		'
		'_TabX_TabSystem
		'
		Me._TabX_TabSystem.Controls.Add(Me.tb0)
		Me._TabX_TabSystem.Controls.Add(Me.tb1)
		Me._TabX_TabSystem.Controls.Add(Me.tb2)
		Me._TabX_TabSystem.Controls.Add(Me.tb3)
		Me._TabX_TabSystem.Controls.Add(Me.tb4)
		Me._TabX_TabSystem.Controls.Add(Me.tb5)
		Me._TabX_TabSystem.Controls.Add(Me.tb6)
		Me._TabX_TabSystem.Controls.Add(Me.tb7)
		Me._TabX_TabSystem.Controls.Add(Me.tb8)
		Me._TabX_TabSystem.Controls.Add(Me.tb9)
		Me._TabX_TabSystem.Controls.Add(Me.lb0)
		Me._TabX_TabSystem.Controls.Add(Me.lb1)
		Me._TabX_TabSystem.Controls.Add(Me.lb2)
		Me._TabX_TabSystem.Controls.Add(Me.lb3)
		Me._TabX_TabSystem.Controls.Add(Me.lb4)
		Me._TabX_TabSystem.Controls.Add(Me.lb5)
		Me._TabX_TabSystem.Controls.Add(Me.lb6)
		Me._TabX_TabSystem.Controls.Add(Me.lb7)
		Me._TabX_TabSystem.Controls.Add(Me.lb8)
		Me._TabX_TabSystem.Controls.Add(Me.lb9)
		Me._TabX_TabSystem.Location = New System.Drawing.Point(4, 22)
		Me._TabX_TabSystem.Name = "_TabX_TabSystem"
		Me._TabX_TabSystem.Size = New System.Drawing.Size(487, 137)
		Me._TabX_TabSystem.TabIndex = 0
		Me._TabX_TabSystem.Tag = "0"
		Me._TabX_TabSystem.Text = "config/stamm"
		'
		'tb0
		'
		Me.tb0.AllowMerge = False
		Me.tb0.AutoSize = False
		Me.tb0.CanOverflow = False
		Me.tb0.Dock = System.Windows.Forms.DockStyle.None
		Me.tb0.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.tb0.ImageList = Me.imgButtonIcons
		Me.tb0.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsb0_Button1, Me.tsb0_x1, Me.ToolStripButton1, Me.tsb0_Button2, Me.tsb0_Button3, Me.tsb0_Button4})
		Me.tb0.Location = New System.Drawing.Point(136, 8)
		Me.tb0.Name = "tb0"
		Me.tb0.Size = New System.Drawing.Size(99, 25)
		Me.tb0.TabIndex = 1
		'
		'imgButtonIcons
		'
		Me.imgButtonIcons.ImageStream = CType(resources.GetObject("imgButtonIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imgButtonIcons.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.imgButtonIcons.Images.SetKeyName(0, "grau16.ico")
		Me.imgButtonIcons.Images.SetKeyName(1, "view16.ico")
		Me.imgButtonIcons.Images.SetKeyName(2, "new16.ico")
		Me.imgButtonIcons.Images.SetKeyName(3, "props16.ico")
		Me.imgButtonIcons.Images.SetKeyName(4, "del16.ico")
		Me.imgButtonIcons.Images.SetKeyName(5, "stop16.ico")
		'
		'tsb0_Button1
		'
		Me.tsb0_Button1.AutoSize = False
		Me.tsb0_Button1.CheckOnClick = True
		Me.tsb0_Button1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb0_Button1.Name = "tsb0_Button1"
		Me.tsb0_Button1.Size = New System.Drawing.Size(23, 22)
		Me.tsb0_Button1.Tag = "1"
		'
		'tsb0_x1
		'
		Me.tsb0_x1.AutoSize = False
		Me.tsb0_x1.Name = "tsb0_x1"
		Me.tsb0_x1.Size = New System.Drawing.Size(5, 24)
		'
		'ToolStripButton1
		'
		Me.ToolStripButton1.AutoSize = False
		Me.ToolStripButton1.CheckOnClick = True
		Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripButton1.Name = "ToolStripButton1"
		Me.ToolStripButton1.Size = New System.Drawing.Size(23, 22)
		Me.ToolStripButton1.Tag = "2"
		'
		'tsb0_Button2
		'
		Me.tsb0_Button2.AutoSize = False
		Me.tsb0_Button2.CheckOnClick = True
		Me.tsb0_Button2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb0_Button2.Name = "tsb0_Button2"
		Me.tsb0_Button2.Size = New System.Drawing.Size(23, 22)
		Me.tsb0_Button2.Tag = "3"
		'
		'tsb0_Button3
		'
		Me.tsb0_Button3.AutoSize = False
		Me.tsb0_Button3.CheckOnClick = True
		Me.tsb0_Button3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb0_Button3.Name = "tsb0_Button3"
		Me.tsb0_Button3.Size = New System.Drawing.Size(23, 22)
		Me.tsb0_Button3.Tag = "4"
		'
		'tsb0_Button4
		'
		Me.tsb0_Button4.AutoSize = False
		Me.tsb0_Button4.CheckOnClick = True
		Me.tsb0_Button4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb0_Button4.Name = "tsb0_Button4"
		Me.tsb0_Button4.Size = New System.Drawing.Size(23, 22)
		Me.tsb0_Button4.Tag = "4"
		'
		'tb1
		'
		Me.tb1.AllowMerge = False
		Me.tb1.AutoSize = False
		Me.tb1.CanOverflow = False
		Me.tb1.Dock = System.Windows.Forms.DockStyle.None
		Me.tb1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.tb1.ImageList = Me.imgButtonIcons
		Me.tb1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsb1_Button1, Me.tsb1_x1, Me.tsb1_Button2, Me.tsb1_Button3, Me.tsb1_Button4})
		Me.tb1.Location = New System.Drawing.Point(136, 32)
		Me.tb1.Name = "tb1"
		Me.tb1.Size = New System.Drawing.Size(99, 25)
		Me.tb1.TabIndex = 3
		'
		'tsb1_Button1
		'
		Me.tsb1_Button1.AutoSize = False
		Me.tsb1_Button1.CheckOnClick = True
		Me.tsb1_Button1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb1_Button1.Name = "tsb1_Button1"
		Me.tsb1_Button1.Size = New System.Drawing.Size(23, 22)
		Me.tsb1_Button1.Tag = "1"
		'
		'tsb1_x1
		'
		Me.tsb1_x1.AutoSize = False
		Me.tsb1_x1.Name = "tsb1_x1"
		Me.tsb1_x1.Size = New System.Drawing.Size(5, 24)
		'
		'tsb1_Button2
		'
		Me.tsb1_Button2.AutoSize = False
		Me.tsb1_Button2.CheckOnClick = True
		Me.tsb1_Button2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb1_Button2.Name = "tsb1_Button2"
		Me.tsb1_Button2.Size = New System.Drawing.Size(23, 22)
		Me.tsb1_Button2.Tag = "2"
		'
		'tsb1_Button3
		'
		Me.tsb1_Button3.AutoSize = False
		Me.tsb1_Button3.CheckOnClick = True
		Me.tsb1_Button3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb1_Button3.Name = "tsb1_Button3"
		Me.tsb1_Button3.Size = New System.Drawing.Size(23, 22)
		Me.tsb1_Button3.Tag = "3"
		'
		'tsb1_Button4
		'
		Me.tsb1_Button4.AutoSize = False
		Me.tsb1_Button4.CheckOnClick = True
		Me.tsb1_Button4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb1_Button4.Name = "tsb1_Button4"
		Me.tsb1_Button4.Size = New System.Drawing.Size(23, 22)
		Me.tsb1_Button4.Tag = "4"
		'
		'tb2
		'
		Me.tb2.AllowMerge = False
		Me.tb2.AutoSize = False
		Me.tb2.CanOverflow = False
		Me.tb2.Dock = System.Windows.Forms.DockStyle.None
		Me.tb2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.tb2.ImageList = Me.imgButtonIcons
		Me.tb2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsb2_Button1, Me.tsb2_x1, Me.tsb2_Button2, Me.tsb2_Button3, Me.tsb2_Button4})
		Me.tb2.Location = New System.Drawing.Point(136, 56)
		Me.tb2.Name = "tb2"
		Me.tb2.Size = New System.Drawing.Size(99, 25)
		Me.tb2.TabIndex = 5
		'
		'tsb2_Button1
		'
		Me.tsb2_Button1.AutoSize = False
		Me.tsb2_Button1.CheckOnClick = True
		Me.tsb2_Button1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb2_Button1.Name = "tsb2_Button1"
		Me.tsb2_Button1.Size = New System.Drawing.Size(23, 22)
		Me.tsb2_Button1.Tag = "1"
		'
		'tsb2_x1
		'
		Me.tsb2_x1.AutoSize = False
		Me.tsb2_x1.Name = "tsb2_x1"
		Me.tsb2_x1.Size = New System.Drawing.Size(5, 24)
		'
		'tsb2_Button2
		'
		Me.tsb2_Button2.AutoSize = False
		Me.tsb2_Button2.CheckOnClick = True
		Me.tsb2_Button2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb2_Button2.Name = "tsb2_Button2"
		Me.tsb2_Button2.Size = New System.Drawing.Size(23, 22)
		Me.tsb2_Button2.Tag = "2"
		'
		'tsb2_Button3
		'
		Me.tsb2_Button3.AutoSize = False
		Me.tsb2_Button3.CheckOnClick = True
		Me.tsb2_Button3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb2_Button3.Name = "tsb2_Button3"
		Me.tsb2_Button3.Size = New System.Drawing.Size(23, 22)
		Me.tsb2_Button3.Tag = "3"
		'
		'tsb2_Button4
		'
		Me.tsb2_Button4.AutoSize = False
		Me.tsb2_Button4.CheckOnClick = True
		Me.tsb2_Button4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb2_Button4.Name = "tsb2_Button4"
		Me.tsb2_Button4.Size = New System.Drawing.Size(23, 22)
		Me.tsb2_Button4.Tag = "4"
		'
		'tb3
		'
		Me.tb3.AllowMerge = False
		Me.tb3.AutoSize = False
		Me.tb3.CanOverflow = False
		Me.tb3.Dock = System.Windows.Forms.DockStyle.None
		Me.tb3.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.tb3.ImageList = Me.imgButtonIcons
		Me.tb3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsb3_Button1, Me.tsb3_x1, Me.tsb3_Button2, Me.tsb3_Button3, Me.tsb3_Button4})
		Me.tb3.Location = New System.Drawing.Point(136, 80)
		Me.tb3.Name = "tb3"
		Me.tb3.Size = New System.Drawing.Size(99, 25)
		Me.tb3.TabIndex = 7
		'
		'tsb3_Button1
		'
		Me.tsb3_Button1.AutoSize = False
		Me.tsb3_Button1.CheckOnClick = True
		Me.tsb3_Button1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb3_Button1.Name = "tsb3_Button1"
		Me.tsb3_Button1.Size = New System.Drawing.Size(23, 22)
		Me.tsb3_Button1.Tag = "1"
		'
		'tsb3_x1
		'
		Me.tsb3_x1.AutoSize = False
		Me.tsb3_x1.Name = "tsb3_x1"
		Me.tsb3_x1.Size = New System.Drawing.Size(5, 24)
		'
		'tsb3_Button2
		'
		Me.tsb3_Button2.AutoSize = False
		Me.tsb3_Button2.CheckOnClick = True
		Me.tsb3_Button2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb3_Button2.Name = "tsb3_Button2"
		Me.tsb3_Button2.Size = New System.Drawing.Size(23, 22)
		Me.tsb3_Button2.Tag = "2"
		'
		'tsb3_Button3
		'
		Me.tsb3_Button3.AutoSize = False
		Me.tsb3_Button3.CheckOnClick = True
		Me.tsb3_Button3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb3_Button3.Name = "tsb3_Button3"
		Me.tsb3_Button3.Size = New System.Drawing.Size(23, 22)
		Me.tsb3_Button3.Tag = "3"
		'
		'tsb3_Button4
		'
		Me.tsb3_Button4.AutoSize = False
		Me.tsb3_Button4.CheckOnClick = True
		Me.tsb3_Button4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb3_Button4.Name = "tsb3_Button4"
		Me.tsb3_Button4.Size = New System.Drawing.Size(23, 22)
		Me.tsb3_Button4.Tag = "4"
		'
		'tb4
		'
		Me.tb4.AllowMerge = False
		Me.tb4.AutoSize = False
		Me.tb4.CanOverflow = False
		Me.tb4.Dock = System.Windows.Forms.DockStyle.None
		Me.tb4.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.tb4.ImageList = Me.imgButtonIcons
		Me.tb4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsb4_Button1, Me.tsb4_x1, Me.tsb4_Button2, Me.tsb4_Button3, Me.tsb4_Button4})
		Me.tb4.Location = New System.Drawing.Point(136, 104)
		Me.tb4.Name = "tb4"
		Me.tb4.Size = New System.Drawing.Size(99, 25)
		Me.tb4.TabIndex = 9
		'
		'tsb4_Button1
		'
		Me.tsb4_Button1.AutoSize = False
		Me.tsb4_Button1.CheckOnClick = True
		Me.tsb4_Button1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb4_Button1.Name = "tsb4_Button1"
		Me.tsb4_Button1.Size = New System.Drawing.Size(23, 22)
		Me.tsb4_Button1.Tag = "1"
		'
		'tsb4_x1
		'
		Me.tsb4_x1.AutoSize = False
		Me.tsb4_x1.Name = "tsb4_x1"
		Me.tsb4_x1.Size = New System.Drawing.Size(5, 24)
		'
		'tsb4_Button2
		'
		Me.tsb4_Button2.AutoSize = False
		Me.tsb4_Button2.CheckOnClick = True
		Me.tsb4_Button2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb4_Button2.Name = "tsb4_Button2"
		Me.tsb4_Button2.Size = New System.Drawing.Size(23, 22)
		Me.tsb4_Button2.Tag = "2"
		'
		'tsb4_Button3
		'
		Me.tsb4_Button3.AutoSize = False
		Me.tsb4_Button3.CheckOnClick = True
		Me.tsb4_Button3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb4_Button3.Name = "tsb4_Button3"
		Me.tsb4_Button3.Size = New System.Drawing.Size(23, 22)
		Me.tsb4_Button3.Tag = "3"
		'
		'tsb4_Button4
		'
		Me.tsb4_Button4.AutoSize = False
		Me.tsb4_Button4.CheckOnClick = True
		Me.tsb4_Button4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb4_Button4.Name = "tsb4_Button4"
		Me.tsb4_Button4.Size = New System.Drawing.Size(23, 22)
		Me.tsb4_Button4.Tag = "4"
		'
		'tb5
		'
		Me.tb5.AllowMerge = False
		Me.tb5.AutoSize = False
		Me.tb5.CanOverflow = False
		Me.tb5.Dock = System.Windows.Forms.DockStyle.None
		Me.tb5.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.tb5.ImageList = Me.imgButtonIcons
		Me.tb5.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsb5_Button1, Me.tsb5_x1, Me.tsb5_Button2, Me.tsb5_Button3, Me.tsb5_Button4})
		Me.tb5.Location = New System.Drawing.Point(371, 8)
		Me.tb5.Name = "tb5"
		Me.tb5.Size = New System.Drawing.Size(99, 25)
		Me.tb5.TabIndex = 11
		'
		'tsb5_Button1
		'
		Me.tsb5_Button1.AutoSize = False
		Me.tsb5_Button1.CheckOnClick = True
		Me.tsb5_Button1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb5_Button1.Name = "tsb5_Button1"
		Me.tsb5_Button1.Size = New System.Drawing.Size(23, 22)
		Me.tsb5_Button1.Tag = "1"
		'
		'tsb5_x1
		'
		Me.tsb5_x1.AutoSize = False
		Me.tsb5_x1.Name = "tsb5_x1"
		Me.tsb5_x1.Size = New System.Drawing.Size(5, 24)
		'
		'tsb5_Button2
		'
		Me.tsb5_Button2.AutoSize = False
		Me.tsb5_Button2.CheckOnClick = True
		Me.tsb5_Button2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb5_Button2.Name = "tsb5_Button2"
		Me.tsb5_Button2.Size = New System.Drawing.Size(23, 22)
		Me.tsb5_Button2.Tag = "2"
		'
		'tsb5_Button3
		'
		Me.tsb5_Button3.AutoSize = False
		Me.tsb5_Button3.CheckOnClick = True
		Me.tsb5_Button3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb5_Button3.Name = "tsb5_Button3"
		Me.tsb5_Button3.Size = New System.Drawing.Size(23, 22)
		Me.tsb5_Button3.Tag = "3"
		'
		'tsb5_Button4
		'
		Me.tsb5_Button4.AutoSize = False
		Me.tsb5_Button4.CheckOnClick = True
		Me.tsb5_Button4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb5_Button4.Name = "tsb5_Button4"
		Me.tsb5_Button4.Size = New System.Drawing.Size(23, 22)
		Me.tsb5_Button4.Tag = "4"
		'
		'tb6
		'
		Me.tb6.AllowMerge = False
		Me.tb6.AutoSize = False
		Me.tb6.CanOverflow = False
		Me.tb6.Dock = System.Windows.Forms.DockStyle.None
		Me.tb6.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.tb6.ImageList = Me.imgButtonIcons
		Me.tb6.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsb6_Button1, Me.tsb6_x1, Me.tsb6_Button2, Me.tsb6_Button3, Me.tsb6_Button4})
		Me.tb6.Location = New System.Drawing.Point(371, 32)
		Me.tb6.Name = "tb6"
		Me.tb6.Size = New System.Drawing.Size(99, 25)
		Me.tb6.TabIndex = 13
		'
		'tsb6_Button1
		'
		Me.tsb6_Button1.AutoSize = False
		Me.tsb6_Button1.CheckOnClick = True
		Me.tsb6_Button1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb6_Button1.Name = "tsb6_Button1"
		Me.tsb6_Button1.Size = New System.Drawing.Size(23, 22)
		Me.tsb6_Button1.Tag = "1"
		'
		'tsb6_x1
		'
		Me.tsb6_x1.AutoSize = False
		Me.tsb6_x1.Name = "tsb6_x1"
		Me.tsb6_x1.Size = New System.Drawing.Size(5, 24)
		'
		'tsb6_Button2
		'
		Me.tsb6_Button2.AutoSize = False
		Me.tsb6_Button2.CheckOnClick = True
		Me.tsb6_Button2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb6_Button2.Name = "tsb6_Button2"
		Me.tsb6_Button2.Size = New System.Drawing.Size(23, 22)
		Me.tsb6_Button2.Tag = "2"
		'
		'tsb6_Button3
		'
		Me.tsb6_Button3.AutoSize = False
		Me.tsb6_Button3.CheckOnClick = True
		Me.tsb6_Button3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb6_Button3.Name = "tsb6_Button3"
		Me.tsb6_Button3.Size = New System.Drawing.Size(23, 22)
		Me.tsb6_Button3.Tag = "3"
		'
		'tsb6_Button4
		'
		Me.tsb6_Button4.AutoSize = False
		Me.tsb6_Button4.CheckOnClick = True
		Me.tsb6_Button4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb6_Button4.Name = "tsb6_Button4"
		Me.tsb6_Button4.Size = New System.Drawing.Size(23, 22)
		Me.tsb6_Button4.Tag = "4"
		'
		'tb7
		'
		Me.tb7.AllowMerge = False
		Me.tb7.AutoSize = False
		Me.tb7.CanOverflow = False
		Me.tb7.Dock = System.Windows.Forms.DockStyle.None
		Me.tb7.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.tb7.ImageList = Me.imgButtonIcons
		Me.tb7.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsb7_Button1, Me.tsb7_x1, Me.tsb7_Button2, Me.tsb7_Button3, Me.tsb7_Button4})
		Me.tb7.Location = New System.Drawing.Point(371, 56)
		Me.tb7.Name = "tb7"
		Me.tb7.Size = New System.Drawing.Size(99, 25)
		Me.tb7.TabIndex = 15
		'
		'tsb7_Button1
		'
		Me.tsb7_Button1.AutoSize = False
		Me.tsb7_Button1.CheckOnClick = True
		Me.tsb7_Button1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb7_Button1.Name = "tsb7_Button1"
		Me.tsb7_Button1.Size = New System.Drawing.Size(23, 22)
		Me.tsb7_Button1.Tag = "1"
		'
		'tsb7_x1
		'
		Me.tsb7_x1.AutoSize = False
		Me.tsb7_x1.Name = "tsb7_x1"
		Me.tsb7_x1.Size = New System.Drawing.Size(5, 24)
		'
		'tsb7_Button2
		'
		Me.tsb7_Button2.AutoSize = False
		Me.tsb7_Button2.CheckOnClick = True
		Me.tsb7_Button2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb7_Button2.Name = "tsb7_Button2"
		Me.tsb7_Button2.Size = New System.Drawing.Size(23, 22)
		Me.tsb7_Button2.Tag = "2"
		'
		'tsb7_Button3
		'
		Me.tsb7_Button3.AutoSize = False
		Me.tsb7_Button3.CheckOnClick = True
		Me.tsb7_Button3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb7_Button3.Name = "tsb7_Button3"
		Me.tsb7_Button3.Size = New System.Drawing.Size(23, 22)
		Me.tsb7_Button3.Tag = "3"
		'
		'tsb7_Button4
		'
		Me.tsb7_Button4.AutoSize = False
		Me.tsb7_Button4.CheckOnClick = True
		Me.tsb7_Button4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb7_Button4.Name = "tsb7_Button4"
		Me.tsb7_Button4.Size = New System.Drawing.Size(23, 22)
		Me.tsb7_Button4.Tag = "4"
		'
		'tb8
		'
		Me.tb8.AllowMerge = False
		Me.tb8.AutoSize = False
		Me.tb8.CanOverflow = False
		Me.tb8.Dock = System.Windows.Forms.DockStyle.None
		Me.tb8.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.tb8.ImageList = Me.imgButtonIcons
		Me.tb8.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsb8_Button1, Me.tsb8_x1, Me.tsb8_Button2, Me.tsb8_Button3, Me.tsb8_Button4})
		Me.tb8.Location = New System.Drawing.Point(371, 80)
		Me.tb8.Name = "tb8"
		Me.tb8.Size = New System.Drawing.Size(99, 25)
		Me.tb8.TabIndex = 17
		'
		'tsb8_Button1
		'
		Me.tsb8_Button1.AutoSize = False
		Me.tsb8_Button1.CheckOnClick = True
		Me.tsb8_Button1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb8_Button1.Name = "tsb8_Button1"
		Me.tsb8_Button1.Size = New System.Drawing.Size(23, 22)
		Me.tsb8_Button1.Tag = "1"
		'
		'tsb8_x1
		'
		Me.tsb8_x1.AutoSize = False
		Me.tsb8_x1.Name = "tsb8_x1"
		Me.tsb8_x1.Size = New System.Drawing.Size(5, 24)
		'
		'tsb8_Button2
		'
		Me.tsb8_Button2.AutoSize = False
		Me.tsb8_Button2.CheckOnClick = True
		Me.tsb8_Button2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb8_Button2.Name = "tsb8_Button2"
		Me.tsb8_Button2.Size = New System.Drawing.Size(23, 22)
		Me.tsb8_Button2.Tag = "2"
		'
		'tsb8_Button3
		'
		Me.tsb8_Button3.AutoSize = False
		Me.tsb8_Button3.CheckOnClick = True
		Me.tsb8_Button3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb8_Button3.Name = "tsb8_Button3"
		Me.tsb8_Button3.Size = New System.Drawing.Size(23, 22)
		Me.tsb8_Button3.Tag = "3"
		'
		'tsb8_Button4
		'
		Me.tsb8_Button4.AutoSize = False
		Me.tsb8_Button4.CheckOnClick = True
		Me.tsb8_Button4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb8_Button4.Name = "tsb8_Button4"
		Me.tsb8_Button4.Size = New System.Drawing.Size(23, 22)
		Me.tsb8_Button4.Tag = "4"
		'
		'tb9
		'
		Me.tb9.AllowMerge = False
		Me.tb9.AutoSize = False
		Me.tb9.CanOverflow = False
		Me.tb9.Dock = System.Windows.Forms.DockStyle.None
		Me.tb9.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.tb9.ImageList = Me.imgButtonIcons
		Me.tb9.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsb9_Button1, Me.tsb9_x1, Me.tsb9_Button2, Me.tsb9_Button3, Me.tsb9_Button4})
		Me.tb9.Location = New System.Drawing.Point(371, 104)
		Me.tb9.Name = "tb9"
		Me.tb9.Size = New System.Drawing.Size(99, 25)
		Me.tb9.TabIndex = 19
		'
		'tsb9_Button1
		'
		Me.tsb9_Button1.AutoSize = False
		Me.tsb9_Button1.CheckOnClick = True
		Me.tsb9_Button1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb9_Button1.Name = "tsb9_Button1"
		Me.tsb9_Button1.Size = New System.Drawing.Size(23, 22)
		Me.tsb9_Button1.Tag = "1"
		'
		'tsb9_x1
		'
		Me.tsb9_x1.AutoSize = False
		Me.tsb9_x1.Name = "tsb9_x1"
		Me.tsb9_x1.Size = New System.Drawing.Size(5, 24)
		'
		'tsb9_Button2
		'
		Me.tsb9_Button2.AutoSize = False
		Me.tsb9_Button2.CheckOnClick = True
		Me.tsb9_Button2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb9_Button2.Name = "tsb9_Button2"
		Me.tsb9_Button2.Size = New System.Drawing.Size(23, 22)
		Me.tsb9_Button2.Tag = "2"
		'
		'tsb9_Button3
		'
		Me.tsb9_Button3.AutoSize = False
		Me.tsb9_Button3.CheckOnClick = True
		Me.tsb9_Button3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb9_Button3.Name = "tsb9_Button3"
		Me.tsb9_Button3.Size = New System.Drawing.Size(23, 22)
		Me.tsb9_Button3.Tag = "3"
		'
		'tsb9_Button4
		'
		Me.tsb9_Button4.AutoSize = False
		Me.tsb9_Button4.CheckOnClick = True
		Me.tsb9_Button4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb9_Button4.Name = "tsb9_Button4"
		Me.tsb9_Button4.Size = New System.Drawing.Size(23, 22)
		Me.tsb9_Button4.Tag = "4"
		'
		'lb0
		'
		Me.lb0.BackColor = System.Drawing.SystemColors.Control
		Me.lb0.Cursor = System.Windows.Forms.Cursors.Default
		Me.lb0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lb0.Location = New System.Drawing.Point(4, 13)
		Me.lb0.Name = "lb0"
		Me.lb0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lb0.Size = New System.Drawing.Size(127, 17)
		Me.lb0.TabIndex = 0
		Me.lb0.Text = "lb0"
		Me.lb0.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.lb0.UseMnemonic = False
		'
		'lb1
		'
		Me.lb1.BackColor = System.Drawing.SystemColors.Control
		Me.lb1.Cursor = System.Windows.Forms.Cursors.Default
		Me.lb1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lb1.Location = New System.Drawing.Point(4, 37)
		Me.lb1.Name = "lb1"
		Me.lb1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lb1.Size = New System.Drawing.Size(127, 17)
		Me.lb1.TabIndex = 2
		Me.lb1.Text = "lb1"
		Me.lb1.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.lb1.UseMnemonic = False
		'
		'lb2
		'
		Me.lb2.BackColor = System.Drawing.SystemColors.Control
		Me.lb2.Cursor = System.Windows.Forms.Cursors.Default
		Me.lb2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lb2.Location = New System.Drawing.Point(4, 61)
		Me.lb2.Name = "lb2"
		Me.lb2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lb2.Size = New System.Drawing.Size(127, 17)
		Me.lb2.TabIndex = 4
		Me.lb2.Text = "lb2"
		Me.lb2.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.lb2.UseMnemonic = False
		'
		'lb3
		'
		Me.lb3.BackColor = System.Drawing.SystemColors.Control
		Me.lb3.Cursor = System.Windows.Forms.Cursors.Default
		Me.lb3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lb3.Location = New System.Drawing.Point(4, 85)
		Me.lb3.Name = "lb3"
		Me.lb3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lb3.Size = New System.Drawing.Size(127, 17)
		Me.lb3.TabIndex = 6
		Me.lb3.Text = "lb3"
		Me.lb3.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.lb3.UseMnemonic = False
		'
		'lb4
		'
		Me.lb4.BackColor = System.Drawing.SystemColors.Control
		Me.lb4.Cursor = System.Windows.Forms.Cursors.Default
		Me.lb4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lb4.Location = New System.Drawing.Point(4, 109)
		Me.lb4.Name = "lb4"
		Me.lb4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lb4.Size = New System.Drawing.Size(127, 17)
		Me.lb4.TabIndex = 8
		Me.lb4.Text = "lb4"
		Me.lb4.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.lb4.UseMnemonic = False
		'
		'lb5
		'
		Me.lb5.BackColor = System.Drawing.SystemColors.Control
		Me.lb5.Cursor = System.Windows.Forms.Cursors.Default
		Me.lb5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lb5.Location = New System.Drawing.Point(240, 13)
		Me.lb5.Name = "lb5"
		Me.lb5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lb5.Size = New System.Drawing.Size(127, 17)
		Me.lb5.TabIndex = 10
		Me.lb5.Text = "lb5"
		Me.lb5.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.lb5.UseMnemonic = False
		'
		'lb6
		'
		Me.lb6.BackColor = System.Drawing.SystemColors.Control
		Me.lb6.Cursor = System.Windows.Forms.Cursors.Default
		Me.lb6.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lb6.Location = New System.Drawing.Point(240, 37)
		Me.lb6.Name = "lb6"
		Me.lb6.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lb6.Size = New System.Drawing.Size(127, 17)
		Me.lb6.TabIndex = 12
		Me.lb6.Text = "lb6"
		Me.lb6.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.lb6.UseMnemonic = False
		'
		'lb7
		'
		Me.lb7.BackColor = System.Drawing.SystemColors.Control
		Me.lb7.Cursor = System.Windows.Forms.Cursors.Default
		Me.lb7.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lb7.Location = New System.Drawing.Point(240, 61)
		Me.lb7.Name = "lb7"
		Me.lb7.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lb7.Size = New System.Drawing.Size(127, 17)
		Me.lb7.TabIndex = 14
		Me.lb7.Text = "lb7"
		Me.lb7.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.lb7.UseMnemonic = False
		'
		'lb8
		'
		Me.lb8.BackColor = System.Drawing.SystemColors.Control
		Me.lb8.Cursor = System.Windows.Forms.Cursors.Default
		Me.lb8.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lb8.Location = New System.Drawing.Point(240, 85)
		Me.lb8.Name = "lb8"
		Me.lb8.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lb8.Size = New System.Drawing.Size(127, 17)
		Me.lb8.TabIndex = 16
		Me.lb8.Text = "lb8"
		Me.lb8.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.lb8.UseMnemonic = False
		'
		'lb9
		'
		Me.lb9.BackColor = System.Drawing.SystemColors.Control
		Me.lb9.Cursor = System.Windows.Forms.Cursors.Default
		Me.lb9.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lb9.Location = New System.Drawing.Point(240, 109)
		Me.lb9.Name = "lb9"
		Me.lb9.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lb9.Size = New System.Drawing.Size(127, 17)
		Me.lb9.TabIndex = 18
		Me.lb9.Text = "lb9"
		Me.lb9.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.lb9.UseMnemonic = False
		'
		'_TabX_TabDevice
		'
		Me._TabX_TabDevice.Controls.Add(Me._Line1_2)
		Me._TabX_TabDevice.Controls.Add(Me._Line1_1)
		Me._TabX_TabDevice.Controls.Add(Me._Line1_0)
		Me._TabX_TabDevice.Controls.Add(Me._chkDevice_6)
		Me._TabX_TabDevice.Controls.Add(Me._chkDevice_5)
		Me._TabX_TabDevice.Controls.Add(Me._chkDevice_4)
		Me._TabX_TabDevice.Controls.Add(Me._chkDevice_3)
		Me._TabX_TabDevice.Controls.Add(Me._chkDevice_2)
		Me._TabX_TabDevice.Controls.Add(Me._chkDevice_1)
		Me._TabX_TabDevice.Controls.Add(Me._chkDevice_0)
		Me._TabX_TabDevice.Location = New System.Drawing.Point(4, 22)
		Me._TabX_TabDevice.Name = "_TabX_TabDevice"
		Me._TabX_TabDevice.Size = New System.Drawing.Size(487, 137)
		Me._TabX_TabDevice.TabIndex = 1
		Me._TabX_TabDevice.Tag = "1"
		Me._TabX_TabDevice.Text = "device"
		'
		'_Line1_2
		'
		Me._Line1_2.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
		Me.Line1.SetIndex(Me._Line1_2, CType(2, Short))
		Me._Line1_2.Location = New System.Drawing.Point(70, 114)
		Me._Line1_2.Name = "_Line1_2"
		Me._Line1_2.Size = New System.Drawing.Size(356, 1)
		Me._Line1_2.TabIndex = 8
		'
		'_Line1_1
		'
		Me._Line1_1.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
		Me.Line1.SetIndex(Me._Line1_1, CType(1, Short))
		Me._Line1_1.Location = New System.Drawing.Point(70, 78)
		Me._Line1_1.Name = "_Line1_1"
		Me._Line1_1.Size = New System.Drawing.Size(356, 1)
		Me._Line1_1.TabIndex = 5
		'
		'_Line1_0
		'
		Me._Line1_0.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
		Me.Line1.SetIndex(Me._Line1_0, CType(0, Short))
		Me._Line1_0.Location = New System.Drawing.Point(70, 24)
		Me._Line1_0.Name = "_Line1_0"
		Me._Line1_0.Size = New System.Drawing.Size(356, 1)
		Me._Line1_0.TabIndex = 1
		'
		'_chkDevice_6
		'
		Me._chkDevice_6.BackColor = System.Drawing.SystemColors.Control
		Me._chkDevice_6.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkDevice_6.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDevice.SetIndex(Me._chkDevice_6, CType(6, Short))
		Me._chkDevice_6.Location = New System.Drawing.Point(116, 62)
		Me._chkDevice_6.Name = "_chkDevice_6"
		Me._chkDevice_6.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkDevice_6.Size = New System.Drawing.Size(341, 17)
		Me._chkDevice_6.TabIndex = 4
		Me._chkDevice_6.Text = "chkDevice"
		Me._chkDevice_6.UseVisualStyleBackColor = False
		'
		'_chkDevice_5
		'
		Me._chkDevice_5.BackColor = System.Drawing.SystemColors.Control
		Me._chkDevice_5.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkDevice_5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDevice.SetIndex(Me._chkDevice_5, CType(5, Short))
		Me._chkDevice_5.Location = New System.Drawing.Point(96, 116)
		Me._chkDevice_5.Name = "_chkDevice_5"
		Me._chkDevice_5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkDevice_5.Size = New System.Drawing.Size(341, 17)
		Me._chkDevice_5.TabIndex = 9
		Me._chkDevice_5.Text = "chkDevice"
		Me._chkDevice_5.UseVisualStyleBackColor = False
		'
		'_chkDevice_4
		'
		Me._chkDevice_4.BackColor = System.Drawing.SystemColors.Control
		Me._chkDevice_4.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkDevice_4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDevice.SetIndex(Me._chkDevice_4, CType(4, Short))
		Me._chkDevice_4.Location = New System.Drawing.Point(96, 98)
		Me._chkDevice_4.Name = "_chkDevice_4"
		Me._chkDevice_4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkDevice_4.Size = New System.Drawing.Size(341, 17)
		Me._chkDevice_4.TabIndex = 7
		Me._chkDevice_4.Text = "chkDevice"
		Me._chkDevice_4.UseVisualStyleBackColor = False
		'
		'_chkDevice_3
		'
		Me._chkDevice_3.BackColor = System.Drawing.SystemColors.Control
		Me._chkDevice_3.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkDevice_3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDevice.SetIndex(Me._chkDevice_3, CType(3, Short))
		Me._chkDevice_3.Location = New System.Drawing.Point(96, 80)
		Me._chkDevice_3.Name = "_chkDevice_3"
		Me._chkDevice_3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkDevice_3.Size = New System.Drawing.Size(341, 17)
		Me._chkDevice_3.TabIndex = 6
		Me._chkDevice_3.Text = "chkDevice"
		Me._chkDevice_3.UseVisualStyleBackColor = False
		'
		'_chkDevice_2
		'
		Me._chkDevice_2.BackColor = System.Drawing.SystemColors.Control
		Me._chkDevice_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkDevice_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDevice.SetIndex(Me._chkDevice_2, CType(2, Short))
		Me._chkDevice_2.Location = New System.Drawing.Point(96, 44)
		Me._chkDevice_2.Name = "_chkDevice_2"
		Me._chkDevice_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkDevice_2.Size = New System.Drawing.Size(341, 17)
		Me._chkDevice_2.TabIndex = 3
		Me._chkDevice_2.Text = "chkDevice"
		Me._chkDevice_2.UseVisualStyleBackColor = False
		'
		'_chkDevice_1
		'
		Me._chkDevice_1.BackColor = System.Drawing.SystemColors.Control
		Me._chkDevice_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkDevice_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDevice.SetIndex(Me._chkDevice_1, CType(1, Short))
		Me._chkDevice_1.Location = New System.Drawing.Point(96, 26)
		Me._chkDevice_1.Name = "_chkDevice_1"
		Me._chkDevice_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkDevice_1.Size = New System.Drawing.Size(341, 17)
		Me._chkDevice_1.TabIndex = 2
		Me._chkDevice_1.Text = "chkDevice"
		Me._chkDevice_1.UseVisualStyleBackColor = False
		'
		'_chkDevice_0
		'
		Me._chkDevice_0.BackColor = System.Drawing.SystemColors.Control
		Me._chkDevice_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkDevice_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDevice.SetIndex(Me._chkDevice_0, CType(0, Short))
		Me._chkDevice_0.Location = New System.Drawing.Point(96, 8)
		Me._chkDevice_0.Name = "_chkDevice_0"
		Me._chkDevice_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkDevice_0.Size = New System.Drawing.Size(341, 17)
		Me._chkDevice_0.TabIndex = 0
		Me._chkDevice_0.Text = "chkDevice"
		Me._chkDevice_0.UseVisualStyleBackColor = False
		'
		'_TabX_TabJournal
		'
		Me._TabX_TabJournal.Controls.Add(Me._chkOther_0)
		Me._TabX_TabJournal.Location = New System.Drawing.Point(4, 22)
		Me._TabX_TabJournal.Name = "_TabX_TabJournal"
		Me._TabX_TabJournal.Size = New System.Drawing.Size(487, 137)
		Me._TabX_TabJournal.TabIndex = 2
		Me._TabX_TabJournal.Tag = "2"
		Me._TabX_TabJournal.Text = "journal"
		'
		'_chkOther_0
		'
		Me._chkOther_0.BackColor = System.Drawing.SystemColors.Control
		Me._chkOther_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkOther_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkOther.SetIndex(Me._chkOther_0, CType(0, Short))
		Me._chkOther_0.Location = New System.Drawing.Point(140, 44)
		Me._chkOther_0.Name = "_chkOther_0"
		Me._chkOther_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkOther_0.Size = New System.Drawing.Size(301, 17)
		Me._chkOther_0.TabIndex = 0
		Me._chkOther_0.Text = "chkOther"
		Me._chkOther_0.UseVisualStyleBackColor = False
		'
		'_TabX_TabZeitausw
		'
		Me._TabX_TabZeitausw.Controls.Add(Me._chkOther_1)
		Me._TabX_TabZeitausw.Location = New System.Drawing.Point(4, 22)
		Me._TabX_TabZeitausw.Name = "_TabX_TabZeitausw"
		Me._TabX_TabZeitausw.Size = New System.Drawing.Size(487, 137)
		Me._TabX_TabZeitausw.TabIndex = 3
		Me._TabX_TabZeitausw.Tag = "3"
		Me._TabX_TabZeitausw.Text = "zeitausw"
		'
		'_chkOther_1
		'
		Me._chkOther_1.BackColor = System.Drawing.SystemColors.Control
		Me._chkOther_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._chkOther_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkOther.SetIndex(Me._chkOther_1, CType(1, Short))
		Me._chkOther_1.Location = New System.Drawing.Point(180, 44)
		Me._chkOther_1.Name = "_chkOther_1"
		Me._chkOther_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._chkOther_1.Size = New System.Drawing.Size(301, 17)
		Me._chkOther_1.TabIndex = 0
		Me._chkOther_1.Text = "chkOther"
		Me._chkOther_1.UseVisualStyleBackColor = False
		'
		'_TabX_TabMandant
		'
		Me._TabX_TabMandant.Controls.Add(Me.cbMandant)
		Me._TabX_TabMandant.Controls.Add(Me.lvMndtZuo)
		Me._TabX_TabMandant.Controls.Add(Me._lblEdit_5)
		Me._TabX_TabMandant.Location = New System.Drawing.Point(4, 22)
		Me._TabX_TabMandant.Name = "_TabX_TabMandant"
		Me._TabX_TabMandant.Size = New System.Drawing.Size(487, 137)
		Me._TabX_TabMandant.TabIndex = 5
		Me._TabX_TabMandant.Tag = "4"
		Me._TabX_TabMandant.Text = "mandant"
		'
		'cbMandant
		'
		Me.cbMandant.AutoFocus = False
		Me.cbMandant.BackColor = System.Drawing.Color.Ivory
		Me.cbMandant.BackColorDefault = System.Drawing.Color.Ivory
		Me.cbMandant.Cursor = System.Windows.Forms.Cursors.Default
		Me.cbMandant.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cbMandant.EditBackColor = System.Drawing.SystemColors.Window
		Me.cbMandant.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cbMandant.ListIndex = -1
		Me.cbMandant.Location = New System.Drawing.Point(280, 40)
		Me.cbMandant.Name = "cbMandant"
		Me.cbMandant.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cbMandant.Size = New System.Drawing.Size(206, 21)
		Me.cbMandant.Sorted = True
		Me.cbMandant.TabIndex = 1
		Me.cbMandant.ToolTipText = ""
		'
		'lvMndtZuo
		'
		Me.lvMndtZuo.AllowDrag = False
		Me.lvMndtZuo.AutoFocus = False
		Me.lvMndtZuo.BackColor = System.Drawing.Color.Ivory
		Me.lvMndtZuo.BackColorDefault = System.Drawing.Color.Ivory
		Me.lvMndtZuo.CheckBoxes = True
		Me.lvMndtZuo.DisableBackColorAutoSet = False
		Me.lvMndtZuo.DisplayFind = True
		Me.lvMndtZuo.EditBackColor = System.Drawing.SystemColors.Window
		Me.lvMndtZuo.FullRowSelect = True
		Me.lvMndtZuo.HideSelection = False
		Me.lvMndtZuo.Icons = Nothing
		Me.lvMndtZuo.lKey = Nothing
		Me.lvMndtZuo.Location = New System.Drawing.Point(184, 6)
		Me.lvMndtZuo.Name = "lvMndtZuo"
		Me.lvMndtZuo.Size = New System.Drawing.Size(276, 124)
		Me.lvMndtZuo.SmallIcons = Nothing
		Me.lvMndtZuo.SortKey = -1
		Me.lvMndtZuo.TabIndex = 2
		Me.lvMndtZuo.ToolTipText = ""
		Me.lvMndtZuo.UseCompatibleStateImageBehavior = False
		Me.lvMndtZuo.View = System.Windows.Forms.View.Details
		'
		'_lblEdit_5
		'
		Me._lblEdit_5.BackColor = System.Drawing.SystemColors.Control
		Me._lblEdit_5.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblEdit_5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblEdit.SetIndex(Me._lblEdit_5, CType(5, Short))
		Me._lblEdit_5.Location = New System.Drawing.Point(10, 44)
		Me._lblEdit_5.Name = "_lblEdit_5"
		Me._lblEdit_5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblEdit_5.Size = New System.Drawing.Size(172, 17)
		Me._lblEdit_5.TabIndex = 0
		Me._lblEdit_5.Text = "lblEdit(5)"
		Me._lblEdit_5.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me._lblEdit_5.UseMnemonic = False
		'
		'_lblEdit_1
		'
		Me._lblEdit_1.BackColor = System.Drawing.SystemColors.Control
		Me._lblEdit_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblEdit_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblEdit.SetIndex(Me._lblEdit_1, CType(1, Short))
		Me._lblEdit_1.Location = New System.Drawing.Point(48, 72)
		Me._lblEdit_1.Name = "_lblEdit_1"
		Me._lblEdit_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblEdit_1.Size = New System.Drawing.Size(175, 17)
		Me._lblEdit_1.TabIndex = 4
		Me._lblEdit_1.Text = "lblEdit(1)"
		Me._lblEdit_1.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me._lblEdit_1.UseMnemonic = False
		'
		'_lblEdit_2
		'
		Me._lblEdit_2.BackColor = System.Drawing.SystemColors.Control
		Me._lblEdit_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblEdit_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblEdit.SetIndex(Me._lblEdit_2, CType(2, Short))
		Me._lblEdit_2.Location = New System.Drawing.Point(12, 94)
		Me._lblEdit_2.Name = "_lblEdit_2"
		Me._lblEdit_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblEdit_2.Size = New System.Drawing.Size(211, 17)
		Me._lblEdit_2.TabIndex = 6
		Me._lblEdit_2.Text = "lblEdit(2)"
		Me._lblEdit_2.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me._lblEdit_2.UseMnemonic = False
		'
		'_lblEdit_3
		'
		Me._lblEdit_3.BackColor = System.Drawing.SystemColors.Control
		Me._lblEdit_3.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblEdit_3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblEdit.SetIndex(Me._lblEdit_3, CType(3, Short))
		Me._lblEdit_3.Location = New System.Drawing.Point(12, 116)
		Me._lblEdit_3.Name = "_lblEdit_3"
		Me._lblEdit_3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblEdit_3.Size = New System.Drawing.Size(211, 17)
		Me._lblEdit_3.TabIndex = 8
		Me._lblEdit_3.Text = "lblEdit(3)"
		Me._lblEdit_3.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me._lblEdit_3.UseMnemonic = False
		'
		'_lblEdit_4
		'
		Me._lblEdit_4.BackColor = System.Drawing.SystemColors.Control
		Me._lblEdit_4.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblEdit_4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblEdit.SetIndex(Me._lblEdit_4, CType(4, Short))
		Me._lblEdit_4.Location = New System.Drawing.Point(12, 137)
		Me._lblEdit_4.Name = "_lblEdit_4"
		Me._lblEdit_4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblEdit_4.Size = New System.Drawing.Size(212, 17)
		Me._lblEdit_4.TabIndex = 10
		Me._lblEdit_4.Text = "lblEdit(4)"
		Me._lblEdit_4.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me._lblEdit_4.UseMnemonic = False
		'
		'_lblEdit_0
		'
		Me._lblEdit_0.BackColor = System.Drawing.SystemColors.Control
		Me._lblEdit_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblEdit_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblEdit.SetIndex(Me._lblEdit_0, CType(0, Short))
		Me._lblEdit_0.Location = New System.Drawing.Point(48, 50)
		Me._lblEdit_0.Name = "_lblEdit_0"
		Me._lblEdit_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblEdit_0.Size = New System.Drawing.Size(175, 17)
		Me._lblEdit_0.TabIndex = 0
		Me._lblEdit_0.Text = "lblEdit(0)"
		Me._lblEdit_0.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me._lblEdit_0.UseMnemonic = False
		'
		'lblLastChanged
		'
		Me.lblLastChanged.BackColor = System.Drawing.SystemColors.Control
		Me.lblLastChanged.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLastChanged.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblLastChanged.Location = New System.Drawing.Point(382, 40)
		Me.lblLastChanged.Name = "lblLastChanged"
		Me.lblLastChanged.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblLastChanged.Size = New System.Drawing.Size(110, 27)
		Me.lblLastChanged.TabIndex = 3
		Me.lblLastChanged.Text = "lastchanged"
		Me.lblLastChanged.UseMnemonic = False
		'
		'lblChanged
		'
		Me.lblChanged.BackColor = System.Drawing.SystemColors.Control
		Me.lblChanged.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblChanged.ForeColor = System.Drawing.Color.Black
		Me.lblChanged.Location = New System.Drawing.Point(268, 40)
		Me.lblChanged.Name = "lblChanged"
		Me.lblChanged.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblChanged.Size = New System.Drawing.Size(112, 27)
		Me.lblChanged.TabIndex = 2
		Me.lblChanged.Text = "changed"
		Me.lblChanged.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.lblChanged.UseMnemonic = False
		'
		'userF
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdEsc
		Me.ClientSize = New System.Drawing.Size(509, 398)
		Me.Controls.Add(Me.cmdSetAll)
		Me.Controls.Add(Me.TabX)
		Me.Controls.Add(Me._txtEdit_1)
		Me.Controls.Add(Me._txtEdit_2)
		Me.Controls.Add(Me._txtEdit_3)
		Me.Controls.Add(Me._txtEdit_4)
		Me.Controls.Add(Me.picUser)
		Me.Controls.Add(Me._txtEdit_0)
		Me.Controls.Add(Me.Frame1)
		Me.Controls.Add(Me.Frame2)
		Me.Controls.Add(Me._lblEdit_1)
		Me.Controls.Add(Me._lblEdit_2)
		Me.Controls.Add(Me._lblEdit_3)
		Me.Controls.Add(Me._lblEdit_4)
		Me.Controls.Add(Me._lblEdit_0)
		Me.Controls.Add(Me.lblLastChanged)
		Me.Controls.Add(Me.lblChanged)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "userF"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "userF"
		CType(Me.picUser, System.ComponentModel.ISupportInitialize).EndInit()
		Me.Frame1.ResumeLayout(False)
		Me.Frame2.ResumeLayout(False)
		Me.TabX.ResumeLayout(False)
		Me._TabX_TabSystem.ResumeLayout(False)
		Me.tb0.ResumeLayout(False)
		Me.tb0.PerformLayout()
		Me.tb1.ResumeLayout(False)
		Me.tb1.PerformLayout()
		Me.tb2.ResumeLayout(False)
		Me.tb2.PerformLayout()
		Me.tb3.ResumeLayout(False)
		Me.tb3.PerformLayout()
		Me.tb4.ResumeLayout(False)
		Me.tb4.PerformLayout()
		Me.tb5.ResumeLayout(False)
		Me.tb5.PerformLayout()
		Me.tb6.ResumeLayout(False)
		Me.tb6.PerformLayout()
		Me.tb7.ResumeLayout(False)
		Me.tb7.PerformLayout()
		Me.tb8.ResumeLayout(False)
		Me.tb8.PerformLayout()
		Me.tb9.ResumeLayout(False)
		Me.tb9.PerformLayout()
		Me._TabX_TabDevice.ResumeLayout(False)
		Me._TabX_TabJournal.ResumeLayout(False)
		Me._TabX_TabZeitausw.ResumeLayout(False)
		Me._TabX_TabMandant.ResumeLayout(False)
		CType(Me.Line1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.chkDevice, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.chkOther, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblEdit, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtEdit, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region 
End Class
