Partial Class deviceF
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(deviceF))
        Me._chkEventGroup_0 = New System.Windows.Forms.CheckBox
        Me._chkEventGroup_1 = New System.Windows.Forms.CheckBox
        Me._chkEventGroup_2 = New System.Windows.Forms.CheckBox
        Me._chkEventGroup_3 = New System.Windows.Forms.CheckBox
        Me._chkEventGroup_4 = New System.Windows.Forms.CheckBox
        Me._chkOnlineCardread_0 = New System.Windows.Forms.CheckBox
        Me._chkOnlineCardread_1 = New System.Windows.Forms.CheckBox
        Me._chkOnlineCardread_2 = New System.Windows.Forms.CheckBox
        Me._chkOnlineCardread_3 = New System.Windows.Forms.CheckBox
        Me._lblEdit_0 = New System.Windows.Forms.Label
        Me._lblEdit_1 = New System.Windows.Forms.Label
        Me._lblEdit_10 = New System.Windows.Forms.Label
        Me._lblEdit_11 = New System.Windows.Forms.Label
        Me._lblEdit_12 = New System.Windows.Forms.Label
        Me._lblEdit_13 = New System.Windows.Forms.Label
        Me._lblEdit_14 = New System.Windows.Forms.Label
        Me._lblEdit_15 = New System.Windows.Forms.Label
        Me._lblEdit_16 = New System.Windows.Forms.Label
        Me._lblEdit_17 = New System.Windows.Forms.Label
        Me._lblEdit_18 = New System.Windows.Forms.Label
        Me._lblEdit_19 = New System.Windows.Forms.Label
        Me._lblEdit_2 = New System.Windows.Forms.Label
        Me._lblEdit_20 = New System.Windows.Forms.Label
        Me._lblEdit_21 = New System.Windows.Forms.Label
        Me._lblEdit_22 = New System.Windows.Forms.Label
        Me._lblEdit_23 = New System.Windows.Forms.Label
        Me._lblEdit_24 = New System.Windows.Forms.Label
        Me._lblEdit_25 = New System.Windows.Forms.Label
        Me._lblEdit_26 = New System.Windows.Forms.Label
        Me._lblEdit_27 = New System.Windows.Forms.Label
        Me._lblEdit_28 = New System.Windows.Forms.Label
        Me._lblEdit_29 = New System.Windows.Forms.Label
        Me._lblEdit_3 = New System.Windows.Forms.Label
        Me._lblEdit_30 = New System.Windows.Forms.Label
        Me._lblEdit_31 = New System.Windows.Forms.Label
        Me._lblEdit_32 = New System.Windows.Forms.Label
        Me._lblEdit_33 = New System.Windows.Forms.Label
        Me._lblEdit_34 = New System.Windows.Forms.Label
        Me._lblEdit_35 = New System.Windows.Forms.Label
        Me._lblEdit_36 = New System.Windows.Forms.Label
        Me._lblEdit_37 = New System.Windows.Forms.Label
        Me._lblEdit_38 = New System.Windows.Forms.Label
        Me._lblEdit_39 = New System.Windows.Forms.Label
        Me._lblEdit_4 = New System.Windows.Forms.Label
        Me._lblEdit_5 = New System.Windows.Forms.Label
        Me._lblEdit_6 = New System.Windows.Forms.Label
        Me._lblEdit_7 = New System.Windows.Forms.Label
        Me._lblEdit_8 = New System.Windows.Forms.Label
        Me._lblEdit_9 = New System.Windows.Forms.Label
        Me._lblSPS_0 = New System.Windows.Forms.Label
        Me._lblSPS_1 = New System.Windows.Forms.Label
        Me._lblSPS_2 = New System.Windows.Forms.Label
        Me._lblSPS_3 = New System.Windows.Forms.Label
        Me._lblSPS_4 = New System.Windows.Forms.Label
        Me._lblSPS_5 = New System.Windows.Forms.Label
        Me._lblSPS_6 = New System.Windows.Forms.Label
        Me._lblSPS_7 = New System.Windows.Forms.Label
        Me._TabX_Prop = New System.Windows.Forms.TabPage
        Me.lblGroupID = New System.Windows.Forms.Label
        Me.cmdGetCard = New System.Windows.Forms.Button
        Me.cmdTrsProg = New System.Windows.Forms.Button
        Me._txtEdit_3 = New skctrl4.ctrl_txt
        Me.cbAK = New skctrl4.ctrl_cb
        Me.cmdOpenDoor = New System.Windows.Forms.Button
        Me.cmdGetVersion = New System.Windows.Forms.Button
        Me.cmdGetDateTime = New System.Windows.Forms.Button
        Me.cmdSetDateTime = New System.Windows.Forms.Button
        Me._txtEdit_7 = New skctrl4.ctrl_txt
        Me.cbKomGeh = New skctrl4.ctrl_cb
        Me.cmdConfZMLE = New System.Windows.Forms.Button
        Me._txtEdit_4 = New skctrl4.ctrl_txt
        Me._TabX_Hheld = New System.Windows.Forms.TabPage
        Me.cmdGetDevices = New System.Windows.Forms.Button
        Me.cmdSetHhNull = New System.Windows.Forms.Button
        Me.cbHandheld = New skctrl4.ctrl_cb
        Me.lstDevice = New skctrl4.ctrl_lst
        Me._TabX_Other = New System.Windows.Forms.TabPage
        Me.lblOnlineCardread = New System.Windows.Forms.Label
        Me._Line2_0 = New System.Windows.Forms.Label
        Me._Line2_1 = New System.Windows.Forms.Label
        Me.cmdConfigTTyp2 = New System.Windows.Forms.Button
        Me.cbGoTime = New skctrl4.ctrl_cb
        Me.cbOutOfField = New skctrl4.ctrl_cb
        Me.chkShortDistance = New System.Windows.Forms.CheckBox
        Me._TabX_Switch = New System.Windows.Forms.TabPage
        Me.txtOfficeZE = New skctrl4.ctrl_txt
        Me.cbBattDepassiv = New skctrl4.ctrl_cb
        Me.lblBattDepassiv = New System.Windows.Forms.Label
        Me.cmdRFIO = New System.Windows.Forms.Button
        Me._txtEdit_11 = New skctrl4.ctrl_txt
        Me._txtEdit_10 = New skctrl4.ctrl_txt
        Me._txtEdit_9 = New skctrl4.ctrl_txt
        Me._txtEdit_8 = New skctrl4.ctrl_txt
        Me._Line1_1 = New System.Windows.Forms.Label
        Me._Line1_0 = New System.Windows.Forms.Label
        Me.cbSPSConfig = New skctrl4.ctrl_cb
        Me.cmdConfigSPS = New System.Windows.Forms.Button
        Me.cmdLoadSPS = New System.Windows.Forms.Button
        Me._txtEdit_12 = New skctrl4.ctrl_txt
        Me.chkLPMode = New System.Windows.Forms.CheckBox
        Me.lblOfficeZE = New System.Windows.Forms.Label
        Me._TabX_EreigSP = New System.Windows.Forms.TabPage
        Me.lstSpEreig = New System.Windows.Forms.CheckedListBox
        Me._TabX_IP = New System.Windows.Forms.TabPage
        Me._txtEdit_16 = New skctrl4.ctrl_txt
        Me._txtEdit_15 = New skctrl4.ctrl_txt
        Me._txtEdit_5 = New skctrl4.ctrl_txt
        Me._txtEdit_6 = New skctrl4.ctrl_txt
        Me.cbIPDevice = New skctrl4.ctrl_cb
        Me.cmdConfigIPDevice = New System.Windows.Forms.Button
        Me.chkRS232IPConfig = New System.Windows.Forms.CheckBox
        Me._TabX_Mndt = New System.Windows.Forms.TabPage
        Me.cbMandant = New skctrl4.ctrl_cb
        Me._txtEdit_0 = New skctrl4.ctrl_txt
        Me._txtEdit_1 = New skctrl4.ctrl_txt
        Me._txtEdit_13 = New skctrl4.ctrl_txt
        Me._txtEdit_14 = New skctrl4.ctrl_txt
        Me._txtEdit_2 = New skctrl4.ctrl_txt
        Me.cbALen = New skctrl4.ctrl_cb
        Me.cbFTagKalender = New skctrl4.ctrl_cb
        Me.cbILen = New skctrl4.ctrl_cb
        Me.cDlg1Open = New System.Windows.Forms.OpenFileDialog
        Me.chkEventGroup = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
        Me.chkOnlineCardread = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.lblAction = New System.Windows.Forms.Label
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.lblChanged = New System.Windows.Forms.Label
        Me.lblEdit = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.lblLastChanged = New System.Windows.Forms.Label
        Me.lblSPS = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.pic = New System.Windows.Forms.PictureBox
        Me.TabX = New System.Windows.Forms.TabControl
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtEdit = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.cmsZuo = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmZuo_Insert = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmZuo_Delete = New System.Windows.Forms.ToolStripMenuItem
        Me.picGU = New System.Windows.Forms.PictureBox
        Me.picSF = New System.Windows.Forms.PictureBox
        Me._TabX_Prop.SuspendLayout()
        Me._TabX_Hheld.SuspendLayout()
        Me._TabX_Other.SuspendLayout()
        Me._TabX_Switch.SuspendLayout()
        Me._TabX_EreigSP.SuspendLayout()
        Me._TabX_IP.SuspendLayout()
        Me._TabX_Mndt.SuspendLayout()
        CType(Me.chkEventGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkOnlineCardread, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame1.SuspendLayout()
        Me.Frame2.SuspendLayout()
        CType(Me.lblEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblSPS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabX.SuspendLayout()
        CType(Me.txtEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsZuo.SuspendLayout()
        CType(Me.picGU, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSF, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_chkEventGroup_0
        '
        Me._chkEventGroup_0.BackColor = System.Drawing.SystemColors.Control
        Me._chkEventGroup_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkEventGroup_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkEventGroup.SetIndex(Me._chkEventGroup_0, CType(0, Short))
        Me._chkEventGroup_0.Location = New System.Drawing.Point(16, 24)
        Me._chkEventGroup_0.Name = "_chkEventGroup_0"
        Me._chkEventGroup_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkEventGroup_0.Size = New System.Drawing.Size(160, 32)
        Me._chkEventGroup_0.TabIndex = 0
        Me._chkEventGroup_0.Text = "chkEventGroup"
        Me._chkEventGroup_0.UseVisualStyleBackColor = False
        '
        '_chkEventGroup_1
        '
        Me._chkEventGroup_1.BackColor = System.Drawing.SystemColors.Control
        Me._chkEventGroup_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkEventGroup_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkEventGroup.SetIndex(Me._chkEventGroup_1, CType(1, Short))
        Me._chkEventGroup_1.Location = New System.Drawing.Point(16, 54)
        Me._chkEventGroup_1.Name = "_chkEventGroup_1"
        Me._chkEventGroup_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkEventGroup_1.Size = New System.Drawing.Size(160, 32)
        Me._chkEventGroup_1.TabIndex = 1
        Me._chkEventGroup_1.Text = "chkEventGroup"
        Me._chkEventGroup_1.UseVisualStyleBackColor = False
        '
        '_chkEventGroup_2
        '
        Me._chkEventGroup_2.BackColor = System.Drawing.SystemColors.Control
        Me._chkEventGroup_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkEventGroup_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkEventGroup.SetIndex(Me._chkEventGroup_2, CType(2, Short))
        Me._chkEventGroup_2.Location = New System.Drawing.Point(16, 84)
        Me._chkEventGroup_2.Name = "_chkEventGroup_2"
        Me._chkEventGroup_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkEventGroup_2.Size = New System.Drawing.Size(160, 32)
        Me._chkEventGroup_2.TabIndex = 2
        Me._chkEventGroup_2.Text = "chkEventGroup"
        Me._chkEventGroup_2.UseVisualStyleBackColor = False
        '
        '_chkEventGroup_3
        '
        Me._chkEventGroup_3.BackColor = System.Drawing.SystemColors.Control
        Me._chkEventGroup_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkEventGroup_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkEventGroup.SetIndex(Me._chkEventGroup_3, CType(3, Short))
        Me._chkEventGroup_3.Location = New System.Drawing.Point(16, 114)
        Me._chkEventGroup_3.Name = "_chkEventGroup_3"
        Me._chkEventGroup_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkEventGroup_3.Size = New System.Drawing.Size(160, 32)
        Me._chkEventGroup_3.TabIndex = 3
        Me._chkEventGroup_3.Text = "chkEventGroup"
        Me._chkEventGroup_3.UseVisualStyleBackColor = False
        '
        '_chkEventGroup_4
        '
        Me._chkEventGroup_4.BackColor = System.Drawing.SystemColors.Control
        Me._chkEventGroup_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkEventGroup_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkEventGroup.SetIndex(Me._chkEventGroup_4, CType(4, Short))
        Me._chkEventGroup_4.Location = New System.Drawing.Point(16, 144)
        Me._chkEventGroup_4.Name = "_chkEventGroup_4"
        Me._chkEventGroup_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkEventGroup_4.Size = New System.Drawing.Size(160, 32)
        Me._chkEventGroup_4.TabIndex = 4
        Me._chkEventGroup_4.Text = "chkEventGroup"
        Me._chkEventGroup_4.UseVisualStyleBackColor = False
        '
        '_chkOnlineCardread_0
        '
        Me._chkOnlineCardread_0.BackColor = System.Drawing.SystemColors.Control
        Me._chkOnlineCardread_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkOnlineCardread_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkOnlineCardread.SetIndex(Me._chkOnlineCardread_0, CType(0, Short))
        Me._chkOnlineCardread_0.Location = New System.Drawing.Point(118, 51)
        Me._chkOnlineCardread_0.Name = "_chkOnlineCardread_0"
        Me._chkOnlineCardread_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkOnlineCardread_0.Size = New System.Drawing.Size(380, 17)
        Me._chkOnlineCardread_0.TabIndex = 1
        Me._chkOnlineCardread_0.Text = "OnlineCardread"
        Me._chkOnlineCardread_0.UseVisualStyleBackColor = False
        '
        '_chkOnlineCardread_1
        '
        Me._chkOnlineCardread_1.BackColor = System.Drawing.SystemColors.Control
        Me._chkOnlineCardread_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkOnlineCardread_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkOnlineCardread.SetIndex(Me._chkOnlineCardread_1, CType(1, Short))
        Me._chkOnlineCardread_1.Location = New System.Drawing.Point(118, 69)
        Me._chkOnlineCardread_1.Name = "_chkOnlineCardread_1"
        Me._chkOnlineCardread_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkOnlineCardread_1.Size = New System.Drawing.Size(380, 17)
        Me._chkOnlineCardread_1.TabIndex = 2
        Me._chkOnlineCardread_1.Text = "OnlineCardread"
        Me._chkOnlineCardread_1.UseVisualStyleBackColor = False
        '
        '_chkOnlineCardread_2
        '
        Me._chkOnlineCardread_2.BackColor = System.Drawing.SystemColors.Control
        Me._chkOnlineCardread_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkOnlineCardread_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkOnlineCardread.SetIndex(Me._chkOnlineCardread_2, CType(2, Short))
        Me._chkOnlineCardread_2.Location = New System.Drawing.Point(118, 87)
        Me._chkOnlineCardread_2.Name = "_chkOnlineCardread_2"
        Me._chkOnlineCardread_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkOnlineCardread_2.Size = New System.Drawing.Size(380, 17)
        Me._chkOnlineCardread_2.TabIndex = 3
        Me._chkOnlineCardread_2.Text = "OnlineCardread"
        Me._chkOnlineCardread_2.UseVisualStyleBackColor = False
        Me._chkOnlineCardread_2.Visible = False
        '
        '_chkOnlineCardread_3
        '
        Me._chkOnlineCardread_3.BackColor = System.Drawing.SystemColors.Control
        Me._chkOnlineCardread_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkOnlineCardread_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkOnlineCardread.SetIndex(Me._chkOnlineCardread_3, CType(3, Short))
        Me._chkOnlineCardread_3.Location = New System.Drawing.Point(118, 105)
        Me._chkOnlineCardread_3.Name = "_chkOnlineCardread_3"
        Me._chkOnlineCardread_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkOnlineCardread_3.Size = New System.Drawing.Size(380, 17)
        Me._chkOnlineCardread_3.TabIndex = 4
        Me._chkOnlineCardread_3.Text = "OnlineCardread"
        Me._chkOnlineCardread_3.UseVisualStyleBackColor = False
        Me._chkOnlineCardread_3.Visible = False
        '
        '_lblEdit_0
        '
        Me._lblEdit_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_0, CType(0, Short))
        Me._lblEdit_0.Location = New System.Drawing.Point(50, 51)
        Me._lblEdit_0.Name = "_lblEdit_0"
        Me._lblEdit_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_0.Size = New System.Drawing.Size(113, 17)
        Me._lblEdit_0.TabIndex = 15
        Me._lblEdit_0.Text = "lblEdit(0)"
        Me._lblEdit_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_0.UseMnemonic = False
        '
        '_lblEdit_1
        '
        Me._lblEdit_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_1, CType(1, Short))
        Me._lblEdit_1.Location = New System.Drawing.Point(50, 75)
        Me._lblEdit_1.Name = "_lblEdit_1"
        Me._lblEdit_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_1.Size = New System.Drawing.Size(113, 17)
        Me._lblEdit_1.TabIndex = 0
        Me._lblEdit_1.Text = "lblEdit(1)"
        Me._lblEdit_1.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_1.UseMnemonic = False
        '
        '_lblEdit_10
        '
        Me._lblEdit_10.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_10.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_10, CType(10, Short))
        Me._lblEdit_10.Location = New System.Drawing.Point(28, 36)
        Me._lblEdit_10.Name = "_lblEdit_10"
        Me._lblEdit_10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_10.Size = New System.Drawing.Size(196, 17)
        Me._lblEdit_10.TabIndex = 0
        Me._lblEdit_10.Text = "lblEdit(10)"
        Me._lblEdit_10.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_10.UseMnemonic = False
        '
        '_lblEdit_11
        '
        Me._lblEdit_11.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_11.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_11, CType(11, Short))
        Me._lblEdit_11.Location = New System.Drawing.Point(2, 12)
        Me._lblEdit_11.Name = "_lblEdit_11"
        Me._lblEdit_11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_11.Size = New System.Drawing.Size(194, 17)
        Me._lblEdit_11.TabIndex = 0
        Me._lblEdit_11.Text = "lblEdit(11)"
        Me._lblEdit_11.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_11.UseMnemonic = False
        '
        '_lblEdit_12
        '
        Me._lblEdit_12.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_12.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_12.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblEdit.SetIndex(Me._lblEdit_12, CType(12, Short))
        Me._lblEdit_12.Location = New System.Drawing.Point(4, 36)
        Me._lblEdit_12.Name = "_lblEdit_12"
        Me._lblEdit_12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_12.Size = New System.Drawing.Size(67, 13)
        Me._lblEdit_12.TabIndex = 2
        Me._lblEdit_12.Text = "lblEdit(12)"
        Me._lblEdit_12.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_12.UseMnemonic = False
        '
        '_lblEdit_13
        '
        Me._lblEdit_13.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_13.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_13.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblEdit.SetIndex(Me._lblEdit_13, CType(13, Short))
        Me._lblEdit_13.Location = New System.Drawing.Point(4, 50)
        Me._lblEdit_13.Name = "_lblEdit_13"
        Me._lblEdit_13.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_13.Size = New System.Drawing.Size(67, 13)
        Me._lblEdit_13.TabIndex = 4
        Me._lblEdit_13.Text = "lblEdit(13)"
        Me._lblEdit_13.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_13.UseMnemonic = False
        '
        '_lblEdit_14
        '
        Me._lblEdit_14.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_14.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_14.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblEdit.SetIndex(Me._lblEdit_14, CType(14, Short))
        Me._lblEdit_14.Location = New System.Drawing.Point(4, 64)
        Me._lblEdit_14.Name = "_lblEdit_14"
        Me._lblEdit_14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_14.Size = New System.Drawing.Size(67, 13)
        Me._lblEdit_14.TabIndex = 6
        Me._lblEdit_14.Text = "lblEdit(14)"
        Me._lblEdit_14.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_14.UseMnemonic = False
        '
        '_lblEdit_15
        '
        Me._lblEdit_15.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_15.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_15.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblEdit.SetIndex(Me._lblEdit_15, CType(15, Short))
        Me._lblEdit_15.Location = New System.Drawing.Point(4, 78)
        Me._lblEdit_15.Name = "_lblEdit_15"
        Me._lblEdit_15.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_15.Size = New System.Drawing.Size(67, 13)
        Me._lblEdit_15.TabIndex = 8
        Me._lblEdit_15.Text = "lblEdit(15)"
        Me._lblEdit_15.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_15.UseMnemonic = False
        '
        '_lblEdit_16
        '
        Me._lblEdit_16.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_16.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_16.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblEdit.SetIndex(Me._lblEdit_16, CType(16, Short))
        Me._lblEdit_16.Location = New System.Drawing.Point(254, 36)
        Me._lblEdit_16.Name = "_lblEdit_16"
        Me._lblEdit_16.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_16.Size = New System.Drawing.Size(67, 13)
        Me._lblEdit_16.TabIndex = 10
        Me._lblEdit_16.Text = "lblEdit(16)"
        Me._lblEdit_16.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_16.UseMnemonic = False
        '
        '_lblEdit_17
        '
        Me._lblEdit_17.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_17.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_17.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblEdit.SetIndex(Me._lblEdit_17, CType(17, Short))
        Me._lblEdit_17.Location = New System.Drawing.Point(254, 50)
        Me._lblEdit_17.Name = "_lblEdit_17"
        Me._lblEdit_17.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_17.Size = New System.Drawing.Size(67, 13)
        Me._lblEdit_17.TabIndex = 12
        Me._lblEdit_17.Text = "lblEdit(17)"
        Me._lblEdit_17.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_17.UseMnemonic = False
        '
        '_lblEdit_18
        '
        Me._lblEdit_18.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_18.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_18.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblEdit.SetIndex(Me._lblEdit_18, CType(18, Short))
        Me._lblEdit_18.Location = New System.Drawing.Point(254, 64)
        Me._lblEdit_18.Name = "_lblEdit_18"
        Me._lblEdit_18.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_18.Size = New System.Drawing.Size(67, 13)
        Me._lblEdit_18.TabIndex = 14
        Me._lblEdit_18.Text = "lblEdit(18)"
        Me._lblEdit_18.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_18.UseMnemonic = False
        '
        '_lblEdit_19
        '
        Me._lblEdit_19.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_19.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_19.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblEdit.SetIndex(Me._lblEdit_19, CType(19, Short))
        Me._lblEdit_19.Location = New System.Drawing.Point(254, 78)
        Me._lblEdit_19.Name = "_lblEdit_19"
        Me._lblEdit_19.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_19.Size = New System.Drawing.Size(67, 13)
        Me._lblEdit_19.TabIndex = 16
        Me._lblEdit_19.Text = "lblEdit(19)"
        Me._lblEdit_19.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_19.UseMnemonic = False
        '
        '_lblEdit_2
        '
        Me._lblEdit_2.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_2, CType(2, Short))
        Me._lblEdit_2.Location = New System.Drawing.Point(10, 99)
        Me._lblEdit_2.Name = "_lblEdit_2"
        Me._lblEdit_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_2.Size = New System.Drawing.Size(153, 17)
        Me._lblEdit_2.TabIndex = 2
        Me._lblEdit_2.Text = "lblEdit(2)"
        Me._lblEdit_2.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_2.UseMnemonic = False
        '
        '_lblEdit_20
        '
        Me._lblEdit_20.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_20.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_20, CType(20, Short))
        Me._lblEdit_20.Location = New System.Drawing.Point(4, 112)
        Me._lblEdit_20.Name = "_lblEdit_20"
        Me._lblEdit_20.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_20.Size = New System.Drawing.Size(212, 17)
        Me._lblEdit_20.TabIndex = 18
        Me._lblEdit_20.Text = "lblEdit(20)"
        Me._lblEdit_20.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_20.UseMnemonic = False
        '
        '_lblEdit_21
        '
        Me._lblEdit_21.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_21.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_21.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_21, CType(21, Short))
        Me._lblEdit_21.Location = New System.Drawing.Point(4, 132)
        Me._lblEdit_21.Name = "_lblEdit_21"
        Me._lblEdit_21.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_21.Size = New System.Drawing.Size(212, 17)
        Me._lblEdit_21.TabIndex = 20
        Me._lblEdit_21.Text = "lblEdit(21)"
        Me._lblEdit_21.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_21.UseMnemonic = False
        '
        '_lblEdit_22
        '
        Me._lblEdit_22.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_22.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_22.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_22, CType(22, Short))
        Me._lblEdit_22.Location = New System.Drawing.Point(4, 152)
        Me._lblEdit_22.Name = "_lblEdit_22"
        Me._lblEdit_22.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_22.Size = New System.Drawing.Size(212, 17)
        Me._lblEdit_22.TabIndex = 22
        Me._lblEdit_22.Text = "lblEdit(22)"
        Me._lblEdit_22.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_22.UseMnemonic = False
        '
        '_lblEdit_23
        '
        Me._lblEdit_23.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_23.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_23.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblEdit_23.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblEdit.SetIndex(Me._lblEdit_23, CType(23, Short))
        Me._lblEdit_23.Location = New System.Drawing.Point(4, 172)
        Me._lblEdit_23.Name = "_lblEdit_23"
        Me._lblEdit_23.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_23.Size = New System.Drawing.Size(212, 17)
        Me._lblEdit_23.TabIndex = 24
        Me._lblEdit_23.Text = "lblEdit(23)"
        Me._lblEdit_23.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_23.UseMnemonic = False
        '
        '_lblEdit_24
        '
        Me._lblEdit_24.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_24.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_24.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_24, CType(24, Short))
        Me._lblEdit_24.Location = New System.Drawing.Point(300, 112)
        Me._lblEdit_24.Name = "_lblEdit_24"
        Me._lblEdit_24.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_24.Size = New System.Drawing.Size(142, 17)
        Me._lblEdit_24.TabIndex = 30
        Me._lblEdit_24.Text = "lblEdit(24)"
        Me._lblEdit_24.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_24.UseMnemonic = False
        '
        '_lblEdit_25
        '
        Me._lblEdit_25.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_25.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_25.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblEdit_25.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_25, CType(25, Short))
        Me._lblEdit_25.Location = New System.Drawing.Point(258, 113)
        Me._lblEdit_25.Name = "_lblEdit_25"
        Me._lblEdit_25.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_25.Size = New System.Drawing.Size(24, 17)
        Me._lblEdit_25.TabIndex = 26
        Me._lblEdit_25.Text = "L25"
        Me._lblEdit_25.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._lblEdit_25.UseMnemonic = False
        '
        '_lblEdit_26
        '
        Me._lblEdit_26.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_26.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_26.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblEdit_26.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_26, CType(26, Short))
        Me._lblEdit_26.Location = New System.Drawing.Point(258, 133)
        Me._lblEdit_26.Name = "_lblEdit_26"
        Me._lblEdit_26.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_26.Size = New System.Drawing.Size(24, 17)
        Me._lblEdit_26.TabIndex = 27
        Me._lblEdit_26.Text = "L26"
        Me._lblEdit_26.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._lblEdit_26.UseMnemonic = False
        '
        '_lblEdit_27
        '
        Me._lblEdit_27.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_27.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_27.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblEdit_27.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_27, CType(27, Short))
        Me._lblEdit_27.Location = New System.Drawing.Point(258, 153)
        Me._lblEdit_27.Name = "_lblEdit_27"
        Me._lblEdit_27.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_27.Size = New System.Drawing.Size(24, 17)
        Me._lblEdit_27.TabIndex = 28
        Me._lblEdit_27.Text = "L27"
        Me._lblEdit_27.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._lblEdit_27.UseMnemonic = False
        '
        '_lblEdit_28
        '
        Me._lblEdit_28.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_28.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_28.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblEdit_28.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_28, CType(28, Short))
        Me._lblEdit_28.Location = New System.Drawing.Point(258, 173)
        Me._lblEdit_28.Name = "_lblEdit_28"
        Me._lblEdit_28.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_28.Size = New System.Drawing.Size(24, 17)
        Me._lblEdit_28.TabIndex = 29
        Me._lblEdit_28.Text = "L28"
        Me._lblEdit_28.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._lblEdit_28.UseMnemonic = False
        '
        '_lblEdit_29
        '
        Me._lblEdit_29.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_29.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_29.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_29, CType(29, Short))
        Me._lblEdit_29.Location = New System.Drawing.Point(8, 19)
        Me._lblEdit_29.Name = "_lblEdit_29"
        Me._lblEdit_29.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_29.Size = New System.Drawing.Size(179, 17)
        Me._lblEdit_29.TabIndex = 0
        Me._lblEdit_29.Text = "lblEdit(29)"
        Me._lblEdit_29.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_29.UseMnemonic = False
        '
        '_lblEdit_3
        '
        Me._lblEdit_3.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_3, CType(3, Short))
        Me._lblEdit_3.Location = New System.Drawing.Point(8, 67)
        Me._lblEdit_3.Name = "_lblEdit_3"
        Me._lblEdit_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_3.Size = New System.Drawing.Size(179, 17)
        Me._lblEdit_3.TabIndex = 4
        Me._lblEdit_3.Text = "lblEdit(3)"
        Me._lblEdit_3.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_3.UseMnemonic = False
        '
        '_lblEdit_30
        '
        Me._lblEdit_30.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_30.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_30.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_30, CType(30, Short))
        Me._lblEdit_30.Location = New System.Drawing.Point(8, 43)
        Me._lblEdit_30.Name = "_lblEdit_30"
        Me._lblEdit_30.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_30.Size = New System.Drawing.Size(179, 17)
        Me._lblEdit_30.TabIndex = 2
        Me._lblEdit_30.Text = "lblEdit(30)"
        Me._lblEdit_30.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_30.UseMnemonic = False
        Me._lblEdit_30.Visible = False
        '
        '_lblEdit_31
        '
        Me._lblEdit_31.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_31.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_31.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_31, CType(31, Short))
        Me._lblEdit_31.Location = New System.Drawing.Point(10, 123)
        Me._lblEdit_31.Name = "_lblEdit_31"
        Me._lblEdit_31.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_31.Size = New System.Drawing.Size(153, 17)
        Me._lblEdit_31.TabIndex = 4
        Me._lblEdit_31.Text = "lblEdit(31)"
        Me._lblEdit_31.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_31.UseMnemonic = False
        Me._lblEdit_31.Visible = False
        '
        '_lblEdit_32
        '
        Me._lblEdit_32.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_32.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_32.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_32, CType(32, Short))
        Me._lblEdit_32.Location = New System.Drawing.Point(320, 123)
        Me._lblEdit_32.Name = "_lblEdit_32"
        Me._lblEdit_32.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_32.Size = New System.Drawing.Size(52, 17)
        Me._lblEdit_32.TabIndex = 8
        Me._lblEdit_32.Text = "Edit(32)"
        Me._lblEdit_32.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._lblEdit_32.Visible = False
        '
        '_lblEdit_33
        '
        Me._lblEdit_33.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_33.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_33.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_33, CType(33, Short))
        Me._lblEdit_33.Location = New System.Drawing.Point(122, 142)
        Me._lblEdit_33.Name = "_lblEdit_33"
        Me._lblEdit_33.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_33.Size = New System.Drawing.Size(40, 17)
        Me._lblEdit_33.TabIndex = 11
        Me._lblEdit_33.Text = "Edit(33)"
        Me._lblEdit_33.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_33.UseMnemonic = False
        Me._lblEdit_33.Visible = False
        '
        '_lblEdit_34
        '
        Me._lblEdit_34.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_34.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_34.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_34, CType(34, Short))
        Me._lblEdit_34.Location = New System.Drawing.Point(6, 136)
        Me._lblEdit_34.Name = "_lblEdit_34"
        Me._lblEdit_34.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_34.Size = New System.Drawing.Size(195, 17)
        Me._lblEdit_34.TabIndex = 6
        Me._lblEdit_34.Text = "lblEdit(34)"
        Me._lblEdit_34.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_34.Visible = False
        '
        '_lblEdit_35
        '
        Me._lblEdit_35.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_35.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_35.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_35, CType(35, Short))
        Me._lblEdit_35.Location = New System.Drawing.Point(6, 158)
        Me._lblEdit_35.Name = "_lblEdit_35"
        Me._lblEdit_35.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_35.Size = New System.Drawing.Size(195, 36)
        Me._lblEdit_35.TabIndex = 9
        Me._lblEdit_35.Text = "lblEdit(35)"
        Me._lblEdit_35.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_35.Visible = False
        '
        '_lblEdit_36
        '
        Me._lblEdit_36.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_36.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_36.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_36, CType(36, Short))
        Me._lblEdit_36.Location = New System.Drawing.Point(18, 16)
        Me._lblEdit_36.Name = "_lblEdit_36"
        Me._lblEdit_36.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_36.Size = New System.Drawing.Size(206, 17)
        Me._lblEdit_36.TabIndex = 0
        Me._lblEdit_36.Text = "lblEdit(36)"
        Me._lblEdit_36.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_36.UseMnemonic = False
        '
        '_lblEdit_37
        '
        Me._lblEdit_37.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_37.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_37.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_37, CType(37, Short))
        Me._lblEdit_37.Location = New System.Drawing.Point(18, 93)
        Me._lblEdit_37.Name = "_lblEdit_37"
        Me._lblEdit_37.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_37.Size = New System.Drawing.Size(206, 17)
        Me._lblEdit_37.TabIndex = 7
        Me._lblEdit_37.Text = "lblEdit(37)"
        Me._lblEdit_37.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_37.UseMnemonic = False
        Me._lblEdit_37.Visible = False
        '
        '_lblEdit_38
        '
        Me._lblEdit_38.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_38.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_38.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_38, CType(38, Short))
        Me._lblEdit_38.Location = New System.Drawing.Point(18, 115)
        Me._lblEdit_38.Name = "_lblEdit_38"
        Me._lblEdit_38.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_38.Size = New System.Drawing.Size(206, 17)
        Me._lblEdit_38.TabIndex = 9
        Me._lblEdit_38.Text = "lblEdit(38)"
        Me._lblEdit_38.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_38.UseMnemonic = False
        Me._lblEdit_38.Visible = False
        '
        '_lblEdit_39
        '
        Me._lblEdit_39.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_39.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_39.ForeColor = System.Drawing.Color.SaddleBrown
        Me.lblEdit.SetIndex(Me._lblEdit_39, CType(39, Short))
        Me._lblEdit_39.Location = New System.Drawing.Point(370, 48)
        Me._lblEdit_39.Name = "_lblEdit_39"
        Me._lblEdit_39.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_39.Size = New System.Drawing.Size(144, 83)
        Me._lblEdit_39.TabIndex = 4
        Me._lblEdit_39.Text = "lblEdit(39)"
        Me._lblEdit_39.UseMnemonic = False
        Me._lblEdit_39.Visible = False
        '
        '_lblEdit_4
        '
        Me._lblEdit_4.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_4, CType(4, Short))
        Me._lblEdit_4.Location = New System.Drawing.Point(8, 91)
        Me._lblEdit_4.Name = "_lblEdit_4"
        Me._lblEdit_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_4.Size = New System.Drawing.Size(179, 17)
        Me._lblEdit_4.TabIndex = 6
        Me._lblEdit_4.Text = "lblEdit(4)"
        Me._lblEdit_4.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_4.UseMnemonic = False
        '
        '_lblEdit_5
        '
        Me._lblEdit_5.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_5, CType(5, Short))
        Me._lblEdit_5.Location = New System.Drawing.Point(8, 115)
        Me._lblEdit_5.Name = "_lblEdit_5"
        Me._lblEdit_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_5.Size = New System.Drawing.Size(179, 32)
        Me._lblEdit_5.TabIndex = 8
        Me._lblEdit_5.Text = "lblEdit(5)"
        Me._lblEdit_5.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_5.UseMnemonic = False
        '
        '_lblEdit_6
        '
        Me._lblEdit_6.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_6.ForeColor = System.Drawing.Color.Green
        Me.lblEdit.SetIndex(Me._lblEdit_6, CType(6, Short))
        Me._lblEdit_6.Location = New System.Drawing.Point(193, 136)
        Me._lblEdit_6.Name = "_lblEdit_6"
        Me._lblEdit_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_6.Size = New System.Drawing.Size(147, 16)
        Me._lblEdit_6.TabIndex = 10
        Me._lblEdit_6.Text = "lblEdit(6)"
        Me._lblEdit_6.UseMnemonic = False
        '
        '_lblEdit_7
        '
        Me._lblEdit_7.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_7, CType(7, Short))
        Me._lblEdit_7.Location = New System.Drawing.Point(12, 28)
        Me._lblEdit_7.Name = "_lblEdit_7"
        Me._lblEdit_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_7.Size = New System.Drawing.Size(224, 63)
        Me._lblEdit_7.TabIndex = 0
        Me._lblEdit_7.Text = "lblEdit(7)"
        Me._lblEdit_7.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_7.UseMnemonic = False
        '
        '_lblEdit_8
        '
        Me._lblEdit_8.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_8, CType(8, Short))
        Me._lblEdit_8.Location = New System.Drawing.Point(18, 49)
        Me._lblEdit_8.Name = "_lblEdit_8"
        Me._lblEdit_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_8.Size = New System.Drawing.Size(206, 17)
        Me._lblEdit_8.TabIndex = 2
        Me._lblEdit_8.Text = "lblEdit(8)"
        Me._lblEdit_8.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_8.UseMnemonic = False
        '
        '_lblEdit_9
        '
        Me._lblEdit_9.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_9.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_9, CType(9, Short))
        Me._lblEdit_9.Location = New System.Drawing.Point(18, 71)
        Me._lblEdit_9.Name = "_lblEdit_9"
        Me._lblEdit_9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_9.Size = New System.Drawing.Size(206, 17)
        Me._lblEdit_9.TabIndex = 5
        Me._lblEdit_9.Text = "lblEdit(9)"
        Me._lblEdit_9.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_9.UseMnemonic = False
        '
        '_lblSPS_0
        '
        Me._lblSPS_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblSPS_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblSPS_0.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblSPS.SetIndex(Me._lblSPS_0, CType(0, Short))
        Me._lblSPS_0.Location = New System.Drawing.Point(78, 36)
        Me._lblSPS_0.Name = "_lblSPS_0"
        Me._lblSPS_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblSPS_0.Size = New System.Drawing.Size(175, 13)
        Me._lblSPS_0.TabIndex = 3
        '
        '_lblSPS_1
        '
        Me._lblSPS_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblSPS_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblSPS_1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblSPS.SetIndex(Me._lblSPS_1, CType(1, Short))
        Me._lblSPS_1.Location = New System.Drawing.Point(78, 50)
        Me._lblSPS_1.Name = "_lblSPS_1"
        Me._lblSPS_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblSPS_1.Size = New System.Drawing.Size(175, 13)
        Me._lblSPS_1.TabIndex = 5
        '
        '_lblSPS_2
        '
        Me._lblSPS_2.BackColor = System.Drawing.SystemColors.Control
        Me._lblSPS_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblSPS_2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblSPS.SetIndex(Me._lblSPS_2, CType(2, Short))
        Me._lblSPS_2.Location = New System.Drawing.Point(78, 64)
        Me._lblSPS_2.Name = "_lblSPS_2"
        Me._lblSPS_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblSPS_2.Size = New System.Drawing.Size(175, 13)
        Me._lblSPS_2.TabIndex = 7
        '
        '_lblSPS_3
        '
        Me._lblSPS_3.BackColor = System.Drawing.SystemColors.Control
        Me._lblSPS_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblSPS_3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblSPS.SetIndex(Me._lblSPS_3, CType(3, Short))
        Me._lblSPS_3.Location = New System.Drawing.Point(78, 78)
        Me._lblSPS_3.Name = "_lblSPS_3"
        Me._lblSPS_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblSPS_3.Size = New System.Drawing.Size(175, 13)
        Me._lblSPS_3.TabIndex = 9
        '
        '_lblSPS_4
        '
        Me._lblSPS_4.BackColor = System.Drawing.SystemColors.Control
        Me._lblSPS_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblSPS_4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblSPS.SetIndex(Me._lblSPS_4, CType(4, Short))
        Me._lblSPS_4.Location = New System.Drawing.Point(328, 36)
        Me._lblSPS_4.Name = "_lblSPS_4"
        Me._lblSPS_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblSPS_4.Size = New System.Drawing.Size(175, 13)
        Me._lblSPS_4.TabIndex = 11
        '
        '_lblSPS_5
        '
        Me._lblSPS_5.BackColor = System.Drawing.SystemColors.Control
        Me._lblSPS_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblSPS_5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblSPS.SetIndex(Me._lblSPS_5, CType(5, Short))
        Me._lblSPS_5.Location = New System.Drawing.Point(328, 50)
        Me._lblSPS_5.Name = "_lblSPS_5"
        Me._lblSPS_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblSPS_5.Size = New System.Drawing.Size(175, 13)
        Me._lblSPS_5.TabIndex = 13
        '
        '_lblSPS_6
        '
        Me._lblSPS_6.BackColor = System.Drawing.SystemColors.Control
        Me._lblSPS_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblSPS_6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblSPS.SetIndex(Me._lblSPS_6, CType(6, Short))
        Me._lblSPS_6.Location = New System.Drawing.Point(328, 64)
        Me._lblSPS_6.Name = "_lblSPS_6"
        Me._lblSPS_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblSPS_6.Size = New System.Drawing.Size(175, 13)
        Me._lblSPS_6.TabIndex = 15
        '
        '_lblSPS_7
        '
        Me._lblSPS_7.BackColor = System.Drawing.SystemColors.Control
        Me._lblSPS_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblSPS_7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblSPS.SetIndex(Me._lblSPS_7, CType(7, Short))
        Me._lblSPS_7.Location = New System.Drawing.Point(328, 78)
        Me._lblSPS_7.Name = "_lblSPS_7"
        Me._lblSPS_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblSPS_7.Size = New System.Drawing.Size(175, 13)
        Me._lblSPS_7.TabIndex = 17
        '
        '_TabX_Prop
        '
        Me._TabX_Prop.Controls.Add(Me.lblGroupID)
        Me._TabX_Prop.Controls.Add(Me.cmdGetCard)
        Me._TabX_Prop.Controls.Add(Me.cmdTrsProg)
        Me._TabX_Prop.Controls.Add(Me._lblEdit_3)
        Me._TabX_Prop.Controls.Add(Me._lblEdit_4)
        Me._TabX_Prop.Controls.Add(Me._lblEdit_29)
        Me._TabX_Prop.Controls.Add(Me._lblEdit_30)
        Me._TabX_Prop.Controls.Add(Me._txtEdit_3)
        Me._TabX_Prop.Controls.Add(Me.cbAK)
        Me._TabX_Prop.Controls.Add(Me.cmdOpenDoor)
        Me._TabX_Prop.Controls.Add(Me.cmdGetVersion)
        Me._TabX_Prop.Controls.Add(Me.cmdGetDateTime)
        Me._TabX_Prop.Controls.Add(Me.cmdSetDateTime)
        Me._TabX_Prop.Controls.Add(Me._txtEdit_7)
        Me._TabX_Prop.Controls.Add(Me.cbKomGeh)
        Me._TabX_Prop.Controls.Add(Me.cmdConfZMLE)
        Me._TabX_Prop.Controls.Add(Me._lblEdit_6)
        Me._TabX_Prop.Controls.Add(Me._lblEdit_5)
        Me._TabX_Prop.Controls.Add(Me._txtEdit_4)
        Me._TabX_Prop.Location = New System.Drawing.Point(4, 22)
        Me._TabX_Prop.Name = "_TabX_Prop"
        Me._TabX_Prop.Size = New System.Drawing.Size(520, 194)
        Me._TabX_Prop.TabIndex = 0
        Me._TabX_Prop.Text = "x0-prop"
        '
        'lblGroupID
        '
        Me.lblGroupID.BackColor = System.Drawing.SystemColors.Control
        Me.lblGroupID.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblGroupID.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGroupID.ForeColor = System.Drawing.Color.Maroon
        Me.lblGroupID.Location = New System.Drawing.Point(336, 20)
        Me.lblGroupID.Name = "lblGroupID"
        Me.lblGroupID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblGroupID.Size = New System.Drawing.Size(179, 15)
        Me.lblGroupID.TabIndex = 18
        Me.lblGroupID.Text = "lblGroupID"
        Me.lblGroupID.UseMnemonic = False
        Me.lblGroupID.Visible = False
        '
        'cmdGetCard
        '
        Me.cmdGetCard.BackColor = System.Drawing.SystemColors.Control
        Me.cmdGetCard.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdGetCard.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdGetCard.Location = New System.Drawing.Point(38, 160)
        Me.cmdGetCard.Name = "cmdGetCard"
        Me.cmdGetCard.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdGetCard.Size = New System.Drawing.Size(294, 25)
        Me.cmdGetCard.TabIndex = 16
        Me.cmdGetCard.Text = "cmdGetCard"
        Me.cmdGetCard.UseVisualStyleBackColor = True
        Me.cmdGetCard.Visible = False
        '
        'cmdTrsProg
        '
        Me.cmdTrsProg.Location = New System.Drawing.Point(8, 160)
        Me.cmdTrsProg.Name = "cmdTrsProg"
        Me.cmdTrsProg.Size = New System.Drawing.Size(24, 24)
        Me.cmdTrsProg.TabIndex = 15
        Me.cmdTrsProg.Text = "T"
        Me.cmdTrsProg.UseVisualStyleBackColor = True
        Me.cmdTrsProg.Visible = False
        '
        '_txtEdit_3
        '
        Me._txtEdit_3.AutoFocus = False
        Me._txtEdit_3.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtEdit_3.BackColorDefault = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtEdit_3.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_3.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_3.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_3.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_3.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_3, CType(3, Short))
        Me._txtEdit_3.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_3.Location = New System.Drawing.Point(192, 88)
        Me._txtEdit_3.MaxValue = 0
        Me._txtEdit_3.MinValue = 0
        Me._txtEdit_3.Name = "_txtEdit_3"
        Me._txtEdit_3.ReadOnly = True
        Me._txtEdit_3.SelLength = 0
        Me._txtEdit_3.SelStart = 0
        Me._txtEdit_3.Size = New System.Drawing.Size(139, 20)
        Me._txtEdit_3.TabIndex = 7
        Me._txtEdit_3.TabStop = False
        Me._txtEdit_3.ToolTipText = ""
        Me._txtEdit_3.TrimText = False
        '
        'cbAK
        '
        Me.cbAK.AutoFocus = False
        Me.cbAK.BackColor = System.Drawing.Color.Ivory
        Me.cbAK.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbAK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbAK.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAK.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbAK.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbAK.ListIndex = -1
        Me.cbAK.Location = New System.Drawing.Point(192, 64)
        Me.cbAK.Name = "cbAK"
        Me.cbAK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbAK.Size = New System.Drawing.Size(139, 21)
        Me.cbAK.TabIndex = 5
        Me.cbAK.ToolTipText = ""
        '
        'cmdOpenDoor
        '
        Me.cmdOpenDoor.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOpenDoor.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOpenDoor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOpenDoor.Location = New System.Drawing.Point(344, 64)
        Me.cmdOpenDoor.Name = "cmdOpenDoor"
        Me.cmdOpenDoor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOpenDoor.Size = New System.Drawing.Size(160, 21)
        Me.cmdOpenDoor.TabIndex = 11
        Me.cmdOpenDoor.Text = "cmdOpenDoor"
        Me.cmdOpenDoor.UseVisualStyleBackColor = True
        Me.cmdOpenDoor.Visible = False
        '
        'cmdGetVersion
        '
        Me.cmdGetVersion.BackColor = System.Drawing.SystemColors.Control
        Me.cmdGetVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdGetVersion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdGetVersion.Location = New System.Drawing.Point(344, 88)
        Me.cmdGetVersion.Name = "cmdGetVersion"
        Me.cmdGetVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdGetVersion.Size = New System.Drawing.Size(160, 21)
        Me.cmdGetVersion.TabIndex = 12
        Me.cmdGetVersion.Text = "cmdGetVersion"
        Me.cmdGetVersion.UseVisualStyleBackColor = True
        '
        'cmdGetDateTime
        '
        Me.cmdGetDateTime.BackColor = System.Drawing.SystemColors.Control
        Me.cmdGetDateTime.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdGetDateTime.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdGetDateTime.Location = New System.Drawing.Point(344, 112)
        Me.cmdGetDateTime.Name = "cmdGetDateTime"
        Me.cmdGetDateTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdGetDateTime.Size = New System.Drawing.Size(160, 21)
        Me.cmdGetDateTime.TabIndex = 13
        Me.cmdGetDateTime.Text = "cmdGetDateTime"
        Me.cmdGetDateTime.UseVisualStyleBackColor = True
        '
        'cmdSetDateTime
        '
        Me.cmdSetDateTime.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSetDateTime.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSetDateTime.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSetDateTime.Location = New System.Drawing.Point(344, 136)
        Me.cmdSetDateTime.Name = "cmdSetDateTime"
        Me.cmdSetDateTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSetDateTime.Size = New System.Drawing.Size(160, 21)
        Me.cmdSetDateTime.TabIndex = 14
        Me.cmdSetDateTime.Text = "cmdSetDateTime"
        Me.cmdSetDateTime.UseVisualStyleBackColor = True
        '
        '_txtEdit_7
        '
        Me._txtEdit_7.AutoFocus = False
        Me._txtEdit_7.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_7.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_7.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_7.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_7.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_7.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_7, CType(7, Short))
        Me._txtEdit_7.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_7.Location = New System.Drawing.Point(192, 16)
        Me._txtEdit_7.MaxLength = 20
        Me._txtEdit_7.MaxValue = 0
        Me._txtEdit_7.MinValue = 0
        Me._txtEdit_7.Name = "_txtEdit_7"
        Me._txtEdit_7.SelLength = 0
        Me._txtEdit_7.SelStart = 0
        Me._txtEdit_7.Size = New System.Drawing.Size(139, 20)
        Me._txtEdit_7.TabIndex = 1
        Me._txtEdit_7.ToolTipText = ""
        Me._txtEdit_7.TrimText = False
        '
        'cbKomGeh
        '
        Me.cbKomGeh.AutoFocus = False
        Me.cbKomGeh.BackColor = System.Drawing.Color.Ivory
        Me.cbKomGeh.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbKomGeh.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbKomGeh.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbKomGeh.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbKomGeh.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbKomGeh.ListIndex = -1
        Me.cbKomGeh.Location = New System.Drawing.Point(192, 40)
        Me.cbKomGeh.Name = "cbKomGeh"
        Me.cbKomGeh.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbKomGeh.Size = New System.Drawing.Size(139, 21)
        Me.cbKomGeh.TabIndex = 3
        Me.cbKomGeh.ToolTipText = ""
        Me.cbKomGeh.Visible = False
        '
        'cmdConfZMLE
        '
        Me.cmdConfZMLE.BackColor = System.Drawing.SystemColors.Control
        Me.cmdConfZMLE.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdConfZMLE.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdConfZMLE.Location = New System.Drawing.Point(344, 160)
        Me.cmdConfZMLE.Name = "cmdConfZMLE"
        Me.cmdConfZMLE.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdConfZMLE.Size = New System.Drawing.Size(160, 25)
        Me.cmdConfZMLE.TabIndex = 17
        Me.cmdConfZMLE.Text = "cmdConfZMLE"
        Me.cmdConfZMLE.UseVisualStyleBackColor = True
        Me.cmdConfZMLE.Visible = False
        '
        '_txtEdit_4
        '
        Me._txtEdit_4.AutoFocus = False
        Me._txtEdit_4.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtEdit_4.BackColorDefault = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtEdit_4.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_4.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_4.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_4.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_4, CType(4, Short))
        Me._txtEdit_4.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_4.Location = New System.Drawing.Point(192, 112)
        Me._txtEdit_4.MaxValue = 0
        Me._txtEdit_4.MinValue = 0
        Me._txtEdit_4.Name = "_txtEdit_4"
        Me._txtEdit_4.ReadOnly = True
        Me._txtEdit_4.SelLength = 0
        Me._txtEdit_4.SelStart = 0
        Me._txtEdit_4.Size = New System.Drawing.Size(139, 20)
        Me._txtEdit_4.TabIndex = 9
        Me._txtEdit_4.TabStop = False
        Me._txtEdit_4.ToolTipText = ""
        Me._txtEdit_4.TrimText = False
        '
        '_TabX_Hheld
        '
        Me._TabX_Hheld.Controls.Add(Me._lblEdit_7)
        Me._TabX_Hheld.Controls.Add(Me.cmdGetDevices)
        Me._TabX_Hheld.Controls.Add(Me.cmdSetHhNull)
        Me._TabX_Hheld.Controls.Add(Me.cbHandheld)
        Me._TabX_Hheld.Controls.Add(Me.lstDevice)
        Me._TabX_Hheld.Location = New System.Drawing.Point(4, 22)
        Me._TabX_Hheld.Name = "_TabX_Hheld"
        Me._TabX_Hheld.Size = New System.Drawing.Size(520, 194)
        Me._TabX_Hheld.TabIndex = 1
        Me._TabX_Hheld.Text = "x1-hheld"
        '
        'cmdGetDevices
        '
        Me.cmdGetDevices.BackColor = System.Drawing.SystemColors.Control
        Me.cmdGetDevices.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdGetDevices.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdGetDevices.Location = New System.Drawing.Point(266, 160)
        Me.cmdGetDevices.Name = "cmdGetDevices"
        Me.cmdGetDevices.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdGetDevices.Size = New System.Drawing.Size(200, 25)
        Me.cmdGetDevices.TabIndex = 4
        Me.cmdGetDevices.Text = "cmdGetDevices"
        Me.cmdGetDevices.UseVisualStyleBackColor = True
        Me.cmdGetDevices.Visible = False
        '
        'cmdSetHhNull
        '
        Me.cmdSetHhNull.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSetHhNull.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSetHhNull.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSetHhNull.Location = New System.Drawing.Point(48, 160)
        Me.cmdSetHhNull.Name = "cmdSetHhNull"
        Me.cmdSetHhNull.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSetHhNull.Size = New System.Drawing.Size(200, 25)
        Me.cmdSetHhNull.TabIndex = 3
        Me.cmdSetHhNull.Text = "cmdSetHhNull"
        Me.cmdSetHhNull.UseVisualStyleBackColor = True
        Me.cmdSetHhNull.Visible = False
        '
        'cbHandheld
        '
        Me.cbHandheld.AutoFocus = False
        Me.cbHandheld.BackColor = System.Drawing.Color.Ivory
        Me.cbHandheld.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbHandheld.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbHandheld.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbHandheld.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbHandheld.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbHandheld.ListIndex = -1
        Me.cbHandheld.Location = New System.Drawing.Point(240, 24)
        Me.cbHandheld.Name = "cbHandheld"
        Me.cbHandheld.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbHandheld.Size = New System.Drawing.Size(244, 21)
        Me.cbHandheld.TabIndex = 2
        Me.cbHandheld.ToolTipText = ""
        '
        'lstDevice
        '
        Me.lstDevice.AutoFocus = False
        Me.lstDevice.BackColor = System.Drawing.Color.Ivory
        Me.lstDevice.BackColorDefault = System.Drawing.Color.Ivory
        Me.lstDevice.EditBackColor = System.Drawing.SystemColors.Window
        Me.lstDevice.ListIndex = -1
        Me.lstDevice.Location = New System.Drawing.Point(240, 26)
        Me.lstDevice.Name = "lstDevice"
        Me.lstDevice.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstDevice.Size = New System.Drawing.Size(33, 121)
        Me.lstDevice.TabIndex = 2
        Me.lstDevice.ToolTipText = ""
        '
        '_TabX_Other
        '
        Me._TabX_Other.Controls.Add(Me.lblOnlineCardread)
        Me._TabX_Other.Controls.Add(Me._lblEdit_34)
        Me._TabX_Other.Controls.Add(Me._lblEdit_35)
        Me._TabX_Other.Controls.Add(Me._Line2_0)
        Me._TabX_Other.Controls.Add(Me._Line2_1)
        Me._TabX_Other.Controls.Add(Me._chkOnlineCardread_0)
        Me._TabX_Other.Controls.Add(Me._chkOnlineCardread_1)
        Me._TabX_Other.Controls.Add(Me._chkOnlineCardread_2)
        Me._TabX_Other.Controls.Add(Me._chkOnlineCardread_3)
        Me._TabX_Other.Controls.Add(Me.cmdConfigTTyp2)
        Me._TabX_Other.Controls.Add(Me.cbGoTime)
        Me._TabX_Other.Controls.Add(Me.cbOutOfField)
        Me._TabX_Other.Controls.Add(Me.chkShortDistance)
        Me._TabX_Other.Location = New System.Drawing.Point(4, 22)
        Me._TabX_Other.Name = "_TabX_Other"
        Me._TabX_Other.Size = New System.Drawing.Size(520, 194)
        Me._TabX_Other.TabIndex = 2
        Me._TabX_Other.Text = "x2-zeiten"
        '
        'lblOnlineCardread
        '
        Me.lblOnlineCardread.BackColor = System.Drawing.SystemColors.Control
        Me.lblOnlineCardread.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOnlineCardread.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblOnlineCardread.Location = New System.Drawing.Point(64, 12)
        Me.lblOnlineCardread.Name = "lblOnlineCardread"
        Me.lblOnlineCardread.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOnlineCardread.Size = New System.Drawing.Size(357, 38)
        Me.lblOnlineCardread.TabIndex = 0
        Me.lblOnlineCardread.Text = "OnlineCardread"
        Me.lblOnlineCardread.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblOnlineCardread.UseMnemonic = False
        '
        '_Line2_0
        '
        Me._Line2_0.BackColor = System.Drawing.SystemColors.WindowText
        Me._Line2_0.Location = New System.Drawing.Point(110, 125)
        Me._Line2_0.Name = "_Line2_0"
        Me._Line2_0.Size = New System.Drawing.Size(278, 1)
        Me._Line2_0.TabIndex = 5
        '
        '_Line2_1
        '
        Me._Line2_1.BackColor = System.Drawing.SystemColors.Window
        Me._Line2_1.Location = New System.Drawing.Point(110, 124)
        Me._Line2_1.Name = "_Line2_1"
        Me._Line2_1.Size = New System.Drawing.Size(278, 1)
        Me._Line2_1.TabIndex = 7
        '
        'cmdConfigTTyp2
        '
        Me.cmdConfigTTyp2.BackColor = System.Drawing.SystemColors.Control
        Me.cmdConfigTTyp2.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdConfigTTyp2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdConfigTTyp2.Location = New System.Drawing.Point(270, 160)
        Me.cmdConfigTTyp2.Name = "cmdConfigTTyp2"
        Me.cmdConfigTTyp2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdConfigTTyp2.Size = New System.Drawing.Size(232, 25)
        Me.cmdConfigTTyp2.TabIndex = 11
        Me.cmdConfigTTyp2.Text = "cmdConfigTTyp2"
        Me.cmdConfigTTyp2.UseVisualStyleBackColor = True
        '
        'cbGoTime
        '
        Me.cbGoTime.AutoFocus = False
        Me.cbGoTime.BackColor = System.Drawing.Color.Ivory
        Me.cbGoTime.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbGoTime.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbGoTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbGoTime.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbGoTime.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbGoTime.ListIndex = -1
        Me.cbGoTime.Location = New System.Drawing.Point(204, 132)
        Me.cbGoTime.Name = "cbGoTime"
        Me.cbGoTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbGoTime.Size = New System.Drawing.Size(61, 21)
        Me.cbGoTime.TabIndex = 7
        Me.cbGoTime.ToolTipText = ""
        Me.cbGoTime.Visible = False
        '
        'cbOutOfField
        '
        Me.cbOutOfField.AutoFocus = False
        Me.cbOutOfField.BackColor = System.Drawing.Color.Ivory
        Me.cbOutOfField.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbOutOfField.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbOutOfField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbOutOfField.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbOutOfField.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbOutOfField.ListIndex = -1
        Me.cbOutOfField.Location = New System.Drawing.Point(204, 154)
        Me.cbOutOfField.Name = "cbOutOfField"
        Me.cbOutOfField.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbOutOfField.Size = New System.Drawing.Size(61, 21)
        Me.cbOutOfField.TabIndex = 10
        Me.cbOutOfField.ToolTipText = ""
        Me.cbOutOfField.Visible = False
        '
        'chkShortDistance
        '
        Me.chkShortDistance.BackColor = System.Drawing.SystemColors.Control
        Me.chkShortDistance.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkShortDistance.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkShortDistance.Location = New System.Drawing.Point(280, 132)
        Me.chkShortDistance.Name = "chkShortDistance"
        Me.chkShortDistance.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkShortDistance.Size = New System.Drawing.Size(220, 23)
        Me.chkShortDistance.TabIndex = 8
        Me.chkShortDistance.Text = "ShortDistance"
        Me.chkShortDistance.UseVisualStyleBackColor = False
        Me.chkShortDistance.Visible = False
        '
        '_TabX_Switch
        '
        Me._TabX_Switch.Controls.Add(Me.lblOfficeZE)
        Me._TabX_Switch.Controls.Add(Me.txtOfficeZE)
        Me._TabX_Switch.Controls.Add(Me.cbBattDepassiv)
        Me._TabX_Switch.Controls.Add(Me.lblBattDepassiv)
        Me._TabX_Switch.Controls.Add(Me.cmdRFIO)
        Me._TabX_Switch.Controls.Add(Me._txtEdit_11)
        Me._TabX_Switch.Controls.Add(Me._txtEdit_10)
        Me._TabX_Switch.Controls.Add(Me._txtEdit_9)
        Me._TabX_Switch.Controls.Add(Me._txtEdit_8)
        Me._TabX_Switch.Controls.Add(Me._Line1_1)
        Me._TabX_Switch.Controls.Add(Me._Line1_0)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_11)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_12)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_13)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_14)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_15)
        Me._TabX_Switch.Controls.Add(Me._lblSPS_0)
        Me._TabX_Switch.Controls.Add(Me._lblSPS_1)
        Me._TabX_Switch.Controls.Add(Me._lblSPS_2)
        Me._TabX_Switch.Controls.Add(Me._lblSPS_3)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_16)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_17)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_18)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_19)
        Me._TabX_Switch.Controls.Add(Me._lblSPS_4)
        Me._TabX_Switch.Controls.Add(Me._lblSPS_5)
        Me._TabX_Switch.Controls.Add(Me._lblSPS_6)
        Me._TabX_Switch.Controls.Add(Me._lblSPS_7)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_20)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_21)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_22)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_23)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_24)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_25)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_26)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_27)
        Me._TabX_Switch.Controls.Add(Me._lblEdit_28)
        Me._TabX_Switch.Controls.Add(Me.cbSPSConfig)
        Me._TabX_Switch.Controls.Add(Me.cmdConfigSPS)
        Me._TabX_Switch.Controls.Add(Me.cmdLoadSPS)
        Me._TabX_Switch.Controls.Add(Me._txtEdit_12)
        Me._TabX_Switch.Controls.Add(Me.chkLPMode)
        Me._TabX_Switch.Location = New System.Drawing.Point(4, 22)
        Me._TabX_Switch.Name = "_TabX_Switch"
        Me._TabX_Switch.Size = New System.Drawing.Size(520, 194)
        Me._TabX_Switch.TabIndex = 3
        Me._TabX_Switch.Text = "x3-switch"
        '
        'txtOfficeZE
        '
        Me.txtOfficeZE.AutoFocus = False
        Me.txtOfficeZE.BackColor = System.Drawing.Color.Ivory
        Me.txtOfficeZE.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtOfficeZE.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtOfficeZE.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtOfficeZE.ErrorForeColor = System.Drawing.Color.Red
        Me.txtOfficeZE.HexLength = 0
        Me.txtOfficeZE.KeyCheck = CType(2, skctrl4.ctrl_txt.KeyCheckEnum)
        Me.txtOfficeZE.Location = New System.Drawing.Point(200, 52)
        Me.txtOfficeZE.MaxLength = 2
        Me.txtOfficeZE.MaxValue = 0
        Me.txtOfficeZE.MinValue = 0
        Me.txtOfficeZE.Name = "txtOfficeZE"
        Me.txtOfficeZE.SelLength = 0
        Me.txtOfficeZE.SelStart = 0
        Me.txtOfficeZE.Size = New System.Drawing.Size(29, 20)
        Me.txtOfficeZE.TabIndex = 3
        Me.txtOfficeZE.ToolTipText = ""
        Me.txtOfficeZE.TrimText = False
        Me.txtOfficeZE.Visible = False
        '
        'cbBattDepassiv
        '
        Me.cbBattDepassiv.AutoFocus = False
        Me.cbBattDepassiv.BackColor = System.Drawing.Color.Ivory
        Me.cbBattDepassiv.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbBattDepassiv.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbBattDepassiv.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbBattDepassiv.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbBattDepassiv.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbBattDepassiv.ListIndex = -1
        Me.cbBattDepassiv.Location = New System.Drawing.Point(370, 90)
        Me.cbBattDepassiv.Name = "cbBattDepassiv"
        Me.cbBattDepassiv.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbBattDepassiv.Size = New System.Drawing.Size(54, 21)
        Me.cbBattDepassiv.TabIndex = 25
        Me.cbBattDepassiv.ToolTipText = ""
        Me.cbBattDepassiv.Visible = False
        '
        'lblBattDepassiv
        '
        Me.lblBattDepassiv.BackColor = System.Drawing.SystemColors.Control
        Me.lblBattDepassiv.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBattDepassiv.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBattDepassiv.Image = CType(resources.GetObject("lblBattDepassiv.Image"), System.Drawing.Image)
        Me.lblBattDepassiv.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblBattDepassiv.Location = New System.Drawing.Point(154, 89)
        Me.lblBattDepassiv.Name = "lblBattDepassiv"
        Me.lblBattDepassiv.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBattDepassiv.Size = New System.Drawing.Size(212, 18)
        Me.lblBattDepassiv.TabIndex = 24
        Me.lblBattDepassiv.Text = "lblBattDepassiv"
        Me.lblBattDepassiv.UseMnemonic = False
        Me.lblBattDepassiv.Visible = False
        '
        'cmdRFIO
        '
        Me.cmdRFIO.AutoSize = True
        Me.cmdRFIO.Image = CType(resources.GetObject("cmdRFIO.Image"), System.Drawing.Image)
        Me.cmdRFIO.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdRFIO.Location = New System.Drawing.Point(284, 42)
        Me.cmdRFIO.Name = "cmdRFIO"
        Me.cmdRFIO.Size = New System.Drawing.Size(94, 42)
        Me.cmdRFIO.TabIndex = 36
        Me.cmdRFIO.Text = "cmdRFIO"
        Me.cmdRFIO.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdRFIO.UseVisualStyleBackColor = True
        Me.cmdRFIO.Visible = False
        '
        '_txtEdit_11
        '
        Me._txtEdit_11.AutoFocus = False
        Me._txtEdit_11.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_11.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_11.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_11.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_11.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_11.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_11, CType(11, Short))
        Me._txtEdit_11.KeyCheck = CType(2, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_11.Location = New System.Drawing.Point(220, 169)
        Me._txtEdit_11.MaxLength = 3
        Me._txtEdit_11.MaxValue = 0
        Me._txtEdit_11.MinValue = 0
        Me._txtEdit_11.Name = "_txtEdit_11"
        Me._txtEdit_11.SelLength = 0
        Me._txtEdit_11.SelStart = 0
        Me._txtEdit_11.Size = New System.Drawing.Size(35, 20)
        Me._txtEdit_11.TabIndex = 25
        Me._txtEdit_11.ToolTipText = ""
        Me._txtEdit_11.TrimText = False
        '
        '_txtEdit_10
        '
        Me._txtEdit_10.AutoFocus = False
        Me._txtEdit_10.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_10.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_10.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_10.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_10.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_10.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_10, CType(10, Short))
        Me._txtEdit_10.KeyCheck = CType(2, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_10.Location = New System.Drawing.Point(220, 149)
        Me._txtEdit_10.MaxLength = 3
        Me._txtEdit_10.MaxValue = 0
        Me._txtEdit_10.MinValue = 0
        Me._txtEdit_10.Name = "_txtEdit_10"
        Me._txtEdit_10.SelLength = 0
        Me._txtEdit_10.SelStart = 0
        Me._txtEdit_10.Size = New System.Drawing.Size(35, 20)
        Me._txtEdit_10.TabIndex = 23
        Me._txtEdit_10.ToolTipText = ""
        Me._txtEdit_10.TrimText = False
        '
        '_txtEdit_9
        '
        Me._txtEdit_9.AutoFocus = False
        Me._txtEdit_9.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_9.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_9.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_9.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_9.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_9.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_9, CType(9, Short))
        Me._txtEdit_9.KeyCheck = CType(2, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_9.Location = New System.Drawing.Point(220, 129)
        Me._txtEdit_9.MaxLength = 3
        Me._txtEdit_9.MaxValue = 0
        Me._txtEdit_9.MinValue = 0
        Me._txtEdit_9.Name = "_txtEdit_9"
        Me._txtEdit_9.SelLength = 0
        Me._txtEdit_9.SelStart = 0
        Me._txtEdit_9.Size = New System.Drawing.Size(35, 20)
        Me._txtEdit_9.TabIndex = 21
        Me._txtEdit_9.ToolTipText = ""
        Me._txtEdit_9.TrimText = False
        '
        '_txtEdit_8
        '
        Me._txtEdit_8.AutoFocus = False
        Me._txtEdit_8.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_8.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_8.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_8.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_8.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_8.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_8, CType(8, Short))
        Me._txtEdit_8.KeyCheck = CType(2, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_8.Location = New System.Drawing.Point(220, 109)
        Me._txtEdit_8.MaxLength = 3
        Me._txtEdit_8.MaxValue = 0
        Me._txtEdit_8.MinValue = 0
        Me._txtEdit_8.Name = "_txtEdit_8"
        Me._txtEdit_8.SelLength = 0
        Me._txtEdit_8.SelStart = 0
        Me._txtEdit_8.Size = New System.Drawing.Size(35, 20)
        Me._txtEdit_8.TabIndex = 19
        Me._txtEdit_8.ToolTipText = ""
        Me._txtEdit_8.TrimText = False
        '
        '_Line1_1
        '
        Me._Line1_1.BackColor = System.Drawing.SystemColors.Window
        Me._Line1_1.Location = New System.Drawing.Point(4, 100)
        Me._Line1_1.Name = "_Line1_1"
        Me._Line1_1.Size = New System.Drawing.Size(508, 1)
        Me._Line1_1.TabIndex = 35
        '
        '_Line1_0
        '
        Me._Line1_0.BackColor = System.Drawing.SystemColors.WindowText
        Me._Line1_0.Location = New System.Drawing.Point(4, 99)
        Me._Line1_0.Name = "_Line1_0"
        Me._Line1_0.Size = New System.Drawing.Size(508, 1)
        Me._Line1_0.TabIndex = 34
        '
        'cbSPSConfig
        '
        Me.cbSPSConfig.AutoFocus = False
        Me.cbSPSConfig.BackColor = System.Drawing.Color.Ivory
        Me.cbSPSConfig.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbSPSConfig.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbSPSConfig.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSPSConfig.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbSPSConfig.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbSPSConfig.ListIndex = -1
        Me.cbSPSConfig.Location = New System.Drawing.Point(200, 8)
        Me.cbSPSConfig.Name = "cbSPSConfig"
        Me.cbSPSConfig.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbSPSConfig.Size = New System.Drawing.Size(296, 21)
        Me.cbSPSConfig.TabIndex = 1
        Me.cbSPSConfig.ToolTipText = ""
        '
        'cmdConfigSPS
        '
        Me.cmdConfigSPS.BackColor = System.Drawing.SystemColors.Control
        Me.cmdConfigSPS.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdConfigSPS.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdConfigSPS.Location = New System.Drawing.Point(284, 160)
        Me.cmdConfigSPS.Name = "cmdConfigSPS"
        Me.cmdConfigSPS.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdConfigSPS.Size = New System.Drawing.Size(228, 25)
        Me.cmdConfigSPS.TabIndex = 34
        Me.cmdConfigSPS.Text = "cmdConfigSPS"
        Me.cmdConfigSPS.UseVisualStyleBackColor = True
        '
        'cmdLoadSPS
        '
        Me.cmdLoadSPS.BackColor = System.Drawing.SystemColors.Control
        Me.cmdLoadSPS.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdLoadSPS.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdLoadSPS.Location = New System.Drawing.Point(284, 132)
        Me.cmdLoadSPS.Name = "cmdLoadSPS"
        Me.cmdLoadSPS.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdLoadSPS.Size = New System.Drawing.Size(228, 25)
        Me.cmdLoadSPS.TabIndex = 33
        Me.cmdLoadSPS.Text = "cmdLoadSPS"
        Me.cmdLoadSPS.UseVisualStyleBackColor = True
        Me.cmdLoadSPS.Visible = False
        '
        '_txtEdit_12
        '
        Me._txtEdit_12.AutoFocus = False
        Me._txtEdit_12.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_12.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_12.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_12.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_12.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_12.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_12, CType(12, Short))
        Me._txtEdit_12.KeyCheck = CType(2, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_12.Location = New System.Drawing.Point(446, 109)
        Me._txtEdit_12.MaxLength = 2
        Me._txtEdit_12.MaxValue = 0
        Me._txtEdit_12.MinValue = 0
        Me._txtEdit_12.Name = "_txtEdit_12"
        Me._txtEdit_12.SelLength = 0
        Me._txtEdit_12.SelStart = 0
        Me._txtEdit_12.Size = New System.Drawing.Size(29, 20)
        Me._txtEdit_12.TabIndex = 31
        Me._txtEdit_12.ToolTipText = ""
        Me._txtEdit_12.TrimText = False
        '
        'chkLPMode
        '
        Me.chkLPMode.CheckAlign = System.Drawing.ContentAlignment.TopRight
        Me.chkLPMode.Location = New System.Drawing.Point(8, 96)
        Me.chkLPMode.Name = "chkLPMode"
        Me.chkLPMode.Size = New System.Drawing.Size(160, 30)
        Me.chkLPMode.TabIndex = 32
        Me.chkLPMode.Text = "chkLPMode"
        Me.chkLPMode.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.chkLPMode.UseVisualStyleBackColor = True
        Me.chkLPMode.Visible = False
        '
        'lblOfficeZE
        '
        Me.lblOfficeZE.BackColor = System.Drawing.SystemColors.Control
        Me.lblOfficeZE.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOfficeZE.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOfficeZE.Location = New System.Drawing.Point(2, 2)
        Me.lblOfficeZE.Name = "lblOfficeZE"
        Me.lblOfficeZE.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOfficeZE.Size = New System.Drawing.Size(194, 17)
        Me.lblOfficeZE.TabIndex = 2
        Me.lblOfficeZE.Text = "lblOfficeZE"
        Me.lblOfficeZE.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblOfficeZE.UseMnemonic = False
        Me.lblOfficeZE.Visible = False
        '
        '_TabX_EreigSP
        '
        Me._TabX_EreigSP.Controls.Add(Me.lstSpEreig)
        Me._TabX_EreigSP.Controls.Add(Me._chkEventGroup_0)
        Me._TabX_EreigSP.Controls.Add(Me._chkEventGroup_1)
        Me._TabX_EreigSP.Controls.Add(Me._chkEventGroup_2)
        Me._TabX_EreigSP.Controls.Add(Me._chkEventGroup_3)
        Me._TabX_EreigSP.Controls.Add(Me._chkEventGroup_4)
        Me._TabX_EreigSP.Location = New System.Drawing.Point(4, 22)
        Me._TabX_EreigSP.Name = "_TabX_EreigSP"
        Me._TabX_EreigSP.Size = New System.Drawing.Size(520, 194)
        Me._TabX_EreigSP.TabIndex = 4
        Me._TabX_EreigSP.Text = "x4-ereigsp"
        '
        'lstSpEreig
        '
        Me.lstSpEreig.BackColor = System.Drawing.SystemColors.Window
        Me.lstSpEreig.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstSpEreig.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstSpEreig.Location = New System.Drawing.Point(180, 12)
        Me.lstSpEreig.Name = "lstSpEreig"
        Me.lstSpEreig.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstSpEreig.Size = New System.Drawing.Size(315, 169)
        Me.lstSpEreig.TabIndex = 5
        '
        '_TabX_IP
        '
        Me._TabX_IP.Controls.Add(Me._lblEdit_8)
        Me._TabX_IP.Controls.Add(Me._lblEdit_9)
        Me._TabX_IP.Controls.Add(Me._lblEdit_36)
        Me._TabX_IP.Controls.Add(Me._lblEdit_37)
        Me._TabX_IP.Controls.Add(Me._lblEdit_38)
        Me._TabX_IP.Controls.Add(Me._lblEdit_39)
        Me._TabX_IP.Controls.Add(Me._txtEdit_16)
        Me._TabX_IP.Controls.Add(Me._txtEdit_15)
        Me._TabX_IP.Controls.Add(Me._txtEdit_5)
        Me._TabX_IP.Controls.Add(Me._txtEdit_6)
        Me._TabX_IP.Controls.Add(Me.cbIPDevice)
        Me._TabX_IP.Controls.Add(Me.cmdConfigIPDevice)
        Me._TabX_IP.Controls.Add(Me.chkRS232IPConfig)
        Me._TabX_IP.Location = New System.Drawing.Point(4, 22)
        Me._TabX_IP.Name = "_TabX_IP"
        Me._TabX_IP.Size = New System.Drawing.Size(520, 194)
        Me._TabX_IP.TabIndex = 5
        Me._TabX_IP.Text = "x5-ip"
        '
        '_txtEdit_16
        '
        Me._txtEdit_16.AutoFocus = False
        Me._txtEdit_16.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_16.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_16.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_16.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_16.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_16.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_16, CType(16, Short))
        Me._txtEdit_16.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_16.Location = New System.Drawing.Point(228, 112)
        Me._txtEdit_16.MaxLength = 15
        Me._txtEdit_16.MaxValue = 0
        Me._txtEdit_16.MinValue = 0
        Me._txtEdit_16.Name = "_txtEdit_16"
        Me._txtEdit_16.SelLength = 0
        Me._txtEdit_16.SelStart = 0
        Me._txtEdit_16.Size = New System.Drawing.Size(120, 20)
        Me._txtEdit_16.TabIndex = 10
        Me._txtEdit_16.ToolTipText = ""
        Me._txtEdit_16.TrimText = False
        Me._txtEdit_16.Visible = False
        '
        '_txtEdit_15
        '
        Me._txtEdit_15.AutoFocus = False
        Me._txtEdit_15.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_15.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_15.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_15.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_15.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_15.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_15, CType(15, Short))
        Me._txtEdit_15.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_15.Location = New System.Drawing.Point(228, 90)
        Me._txtEdit_15.MaxLength = 15
        Me._txtEdit_15.MaxValue = 0
        Me._txtEdit_15.MinValue = 0
        Me._txtEdit_15.Name = "_txtEdit_15"
        Me._txtEdit_15.SelLength = 0
        Me._txtEdit_15.SelStart = 0
        Me._txtEdit_15.Size = New System.Drawing.Size(120, 20)
        Me._txtEdit_15.TabIndex = 8
        Me._txtEdit_15.ToolTipText = ""
        Me._txtEdit_15.TrimText = False
        Me._txtEdit_15.Visible = False
        '
        '_txtEdit_5
        '
        Me._txtEdit_5.AutoFocus = False
        Me._txtEdit_5.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_5.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_5.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_5.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_5.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_5.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_5, CType(5, Short))
        Me._txtEdit_5.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_5.Location = New System.Drawing.Point(228, 46)
        Me._txtEdit_5.MaxLength = 64
        Me._txtEdit_5.MaxValue = 0
        Me._txtEdit_5.MinValue = 0
        Me._txtEdit_5.Name = "_txtEdit_5"
        Me._txtEdit_5.SelLength = 0
        Me._txtEdit_5.SelStart = 0
        Me._txtEdit_5.Size = New System.Drawing.Size(120, 20)
        Me._txtEdit_5.TabIndex = 3
        Me._txtEdit_5.ToolTipText = ""
        Me._txtEdit_5.TrimText = False
        '
        '_txtEdit_6
        '
        Me._txtEdit_6.AutoFocus = False
        Me._txtEdit_6.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_6.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_6.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_6.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_6.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_6.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_6, CType(6, Short))
        Me._txtEdit_6.KeyCheck = CType(2, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_6.Location = New System.Drawing.Point(228, 68)
        Me._txtEdit_6.MaxLength = 5
        Me._txtEdit_6.MaxValue = 0
        Me._txtEdit_6.MinValue = 0
        Me._txtEdit_6.Name = "_txtEdit_6"
        Me._txtEdit_6.SelLength = 0
        Me._txtEdit_6.SelStart = 0
        Me._txtEdit_6.Size = New System.Drawing.Size(55, 20)
        Me._txtEdit_6.TabIndex = 6
        Me._txtEdit_6.ToolTipText = ""
        Me._txtEdit_6.TrimText = False
        '
        'cbIPDevice
        '
        Me.cbIPDevice.AutoFocus = False
        Me.cbIPDevice.BackColor = System.Drawing.Color.Ivory
        Me.cbIPDevice.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbIPDevice.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbIPDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbIPDevice.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbIPDevice.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbIPDevice.ListIndex = -1
        Me.cbIPDevice.Location = New System.Drawing.Point(228, 12)
        Me.cbIPDevice.Name = "cbIPDevice"
        Me.cbIPDevice.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbIPDevice.Size = New System.Drawing.Size(206, 21)
        Me.cbIPDevice.TabIndex = 1
        Me.cbIPDevice.ToolTipText = ""
        '
        'cmdConfigIPDevice
        '
        Me.cmdConfigIPDevice.BackColor = System.Drawing.SystemColors.Control
        Me.cmdConfigIPDevice.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdConfigIPDevice.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdConfigIPDevice.Location = New System.Drawing.Point(228, 160)
        Me.cmdConfigIPDevice.Name = "cmdConfigIPDevice"
        Me.cmdConfigIPDevice.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdConfigIPDevice.Size = New System.Drawing.Size(266, 25)
        Me.cmdConfigIPDevice.TabIndex = 12
        Me.cmdConfigIPDevice.Text = "cmdConfigIPDevice"
        Me.cmdConfigIPDevice.UseVisualStyleBackColor = True
        Me.cmdConfigIPDevice.Visible = False
        '
        'chkRS232IPConfig
        '
        Me.chkRS232IPConfig.BackColor = System.Drawing.SystemColors.Control
        Me.chkRS232IPConfig.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkRS232IPConfig.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkRS232IPConfig.Location = New System.Drawing.Point(228, 142)
        Me.chkRS232IPConfig.Name = "chkRS232IPConfig"
        Me.chkRS232IPConfig.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkRS232IPConfig.Size = New System.Drawing.Size(266, 17)
        Me.chkRS232IPConfig.TabIndex = 11
        Me.chkRS232IPConfig.Text = "chkRS232IPConfig"
        Me.chkRS232IPConfig.UseVisualStyleBackColor = False
        '
        '_TabX_Mndt
        '
        Me._TabX_Mndt.Controls.Add(Me._lblEdit_10)
        Me._TabX_Mndt.Controls.Add(Me.cbMandant)
        Me._TabX_Mndt.Location = New System.Drawing.Point(4, 22)
        Me._TabX_Mndt.Name = "_TabX_Mndt"
        Me._TabX_Mndt.Size = New System.Drawing.Size(520, 194)
        Me._TabX_Mndt.TabIndex = 6
        Me._TabX_Mndt.Text = "x6-mndt"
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
        Me.cbMandant.Location = New System.Drawing.Point(228, 32)
        Me.cbMandant.Name = "cbMandant"
        Me.cbMandant.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbMandant.Size = New System.Drawing.Size(244, 21)
        Me.cbMandant.Sorted = True
        Me.cbMandant.TabIndex = 1
        Me.cbMandant.ToolTipText = ""
        '
        '_txtEdit_0
        '
        Me._txtEdit_0.AutoFocus = False
        Me._txtEdit_0.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtEdit_0.BackColorDefault = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtEdit_0.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_0.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_0.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_0.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_0, CType(0, Short))
        Me._txtEdit_0.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_0.Location = New System.Drawing.Point(168, 48)
        Me._txtEdit_0.MaxValue = 0
        Me._txtEdit_0.MinValue = 0
        Me._txtEdit_0.Name = "_txtEdit_0"
        Me._txtEdit_0.SelLength = 0
        Me._txtEdit_0.SelStart = 0
        Me._txtEdit_0.Size = New System.Drawing.Size(45, 20)
        Me._txtEdit_0.TabIndex = 16
        Me._txtEdit_0.TabStop = False
        Me._txtEdit_0.ToolTipText = ""
        Me._txtEdit_0.TrimText = False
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
        Me._txtEdit_1.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_1.Location = New System.Drawing.Point(168, 72)
        Me._txtEdit_1.MaxLength = 60
        Me._txtEdit_1.MaxValue = 0
        Me._txtEdit_1.MinValue = 0
        Me._txtEdit_1.Name = "_txtEdit_1"
        Me._txtEdit_1.SelLength = 0
        Me._txtEdit_1.SelStart = 0
        Me._txtEdit_1.Size = New System.Drawing.Size(247, 20)
        Me._txtEdit_1.TabIndex = 1
        Me._txtEdit_1.ToolTipText = ""
        Me._txtEdit_1.TrimText = False
        '
        '_txtEdit_13
        '
        Me._txtEdit_13.AutoFocus = False
        Me._txtEdit_13.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_13.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_13.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_13.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_13.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_13.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_13, CType(13, Short))
        Me._txtEdit_13.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_13.Location = New System.Drawing.Point(168, 120)
        Me._txtEdit_13.MaxLength = 60
        Me._txtEdit_13.MaxValue = 0
        Me._txtEdit_13.MinValue = 0
        Me._txtEdit_13.Name = "_txtEdit_13"
        Me._txtEdit_13.SelLength = 0
        Me._txtEdit_13.SelStart = 0
        Me._txtEdit_13.Size = New System.Drawing.Size(80, 20)
        Me._txtEdit_13.TabIndex = 5
        Me._txtEdit_13.ToolTipText = ""
        Me._txtEdit_13.TrimText = False
        Me._txtEdit_13.Visible = False
        '
        '_txtEdit_14
        '
        Me._txtEdit_14.AutoFocus = False
        Me._txtEdit_14.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtEdit_14.BackColorDefault = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtEdit_14.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_14.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_14.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_14.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_14, CType(14, Short))
        Me._txtEdit_14.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_14.Location = New System.Drawing.Point(424, 124)
        Me._txtEdit_14.MaxLength = 60
        Me._txtEdit_14.MaxValue = 0
        Me._txtEdit_14.MinValue = 0
        Me._txtEdit_14.Name = "_txtEdit_14"
        Me._txtEdit_14.ReadOnly = True
        Me._txtEdit_14.SelLength = 0
        Me._txtEdit_14.SelStart = 0
        Me._txtEdit_14.Size = New System.Drawing.Size(80, 20)
        Me._txtEdit_14.TabIndex = 10
        Me._txtEdit_14.TabStop = False
        Me._txtEdit_14.ToolTipText = ""
        Me._txtEdit_14.TrimText = False
        Me._txtEdit_14.Visible = False
        '
        '_txtEdit_2
        '
        Me._txtEdit_2.AutoFocus = False
        Me._txtEdit_2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtEdit_2.BackColorDefault = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtEdit_2.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_2.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_2.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_2.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_2, CType(2, Short))
        Me._txtEdit_2.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me._txtEdit_2.Location = New System.Drawing.Point(168, 96)
        Me._txtEdit_2.MaxValue = 0
        Me._txtEdit_2.MinValue = 0
        Me._txtEdit_2.Name = "_txtEdit_2"
        Me._txtEdit_2.SelLength = 0
        Me._txtEdit_2.SelStart = 0
        Me._txtEdit_2.Size = New System.Drawing.Size(248, 20)
        Me._txtEdit_2.TabIndex = 3
        Me._txtEdit_2.TabStop = False
        Me._txtEdit_2.ToolTipText = ""
        Me._txtEdit_2.TrimText = False
        '
        'cbALen
        '
        Me.cbALen.AutoFocus = False
        Me.cbALen.BackColor = System.Drawing.Color.Ivory
        Me.cbALen.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbALen.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbALen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbALen.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbALen.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbALen.ListIndex = -1
        Me.cbALen.Location = New System.Drawing.Point(276, 120)
        Me.cbALen.Name = "cbALen"
        Me.cbALen.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbALen.Size = New System.Drawing.Size(48, 21)
        Me.cbALen.TabIndex = 7
        Me.cbALen.ToolTipText = ""
        Me.cbALen.Visible = False
        '
        'cbFTagKalender
        '
        Me.cbFTagKalender.AutoFocus = False
        Me.cbFTagKalender.BackColor = System.Drawing.Color.Ivory
        Me.cbFTagKalender.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbFTagKalender.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbFTagKalender.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFTagKalender.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbFTagKalender.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbFTagKalender.ListIndex = -1
        Me.cbFTagKalender.Location = New System.Drawing.Point(184, 126)
        Me.cbFTagKalender.Name = "cbFTagKalender"
        Me.cbFTagKalender.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbFTagKalender.Size = New System.Drawing.Size(51, 21)
        Me.cbFTagKalender.TabIndex = 6
        Me.cbFTagKalender.ToolTipText = ""
        Me.cbFTagKalender.Visible = False
        '
        'cbILen
        '
        Me.cbILen.AutoFocus = False
        Me.cbILen.BackColor = System.Drawing.Color.Ivory
        Me.cbILen.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbILen.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbILen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbILen.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbILen.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbILen.ListIndex = -1
        Me.cbILen.Location = New System.Drawing.Point(368, 120)
        Me.cbILen.Name = "cbILen"
        Me.cbILen.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbILen.Size = New System.Drawing.Size(48, 21)
        Me.cbILen.TabIndex = 9
        Me.cbILen.ToolTipText = ""
        Me.cbILen.Visible = False
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(10, 50)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(77, 25)
        Me.cmdEsc.TabIndex = 1
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(10, 22)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(77, 25)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.lblAction)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(4, 4)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(530, 31)
        Me.Frame1.TabIndex = 14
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
        Me.lblAction.Size = New System.Drawing.Size(516, 15)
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
        Me.Frame2.Location = New System.Drawing.Point(436, 36)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(97, 93)
        Me.Frame2.TabIndex = 13
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "Frame2"
        '
        'lblChanged
        '
        Me.lblChanged.BackColor = System.Drawing.SystemColors.Control
        Me.lblChanged.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblChanged.ForeColor = System.Drawing.Color.Black
        Me.lblChanged.Location = New System.Drawing.Point(216, 44)
        Me.lblChanged.Name = "lblChanged"
        Me.lblChanged.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblChanged.Size = New System.Drawing.Size(110, 27)
        Me.lblChanged.TabIndex = 17
        Me.lblChanged.Text = "changed"
        Me.lblChanged.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblChanged.UseMnemonic = False
        '
        'lblEdit
        '
        '
        'lblLastChanged
        '
        Me.lblLastChanged.BackColor = System.Drawing.SystemColors.Control
        Me.lblLastChanged.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastChanged.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblLastChanged.Location = New System.Drawing.Point(328, 44)
        Me.lblLastChanged.Name = "lblLastChanged"
        Me.lblLastChanged.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLastChanged.Size = New System.Drawing.Size(105, 27)
        Me.lblLastChanged.TabIndex = 18
        Me.lblLastChanged.Text = "lastchanged"
        Me.lblLastChanged.UseMnemonic = False
        '
        'lblSPS
        '
        '
        'pic
        '
        Me.pic.BackColor = System.Drawing.SystemColors.Control
        Me.pic.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic.Location = New System.Drawing.Point(10, 52)
        Me.pic.Name = "pic"
        Me.pic.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic.Size = New System.Drawing.Size(37, 40)
        Me.pic.TabIndex = 58
        Me.pic.TabStop = False
        '
        'TabX
        '
        Me.TabX.Controls.Add(Me._TabX_Prop)
        Me.TabX.Controls.Add(Me._TabX_Hheld)
        Me.TabX.Controls.Add(Me._TabX_Other)
        Me.TabX.Controls.Add(Me._TabX_Switch)
        Me.TabX.Controls.Add(Me._TabX_EreigSP)
        Me.TabX.Controls.Add(Me._TabX_IP)
        Me.TabX.Controls.Add(Me._TabX_Mndt)
        Me.TabX.ItemSize = New System.Drawing.Size(42, 18)
        Me.TabX.Location = New System.Drawing.Point(6, 152)
        Me.TabX.Name = "TabX"
        Me.TabX.SelectedIndex = 0
        Me.TabX.Size = New System.Drawing.Size(528, 220)
        Me.TabX.TabIndex = 12
        '
        'Timer1
        '
        '
        'Timer2
        '
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 30000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'txtEdit
        '
        '
        'cmsZuo
        '
        Me.cmsZuo.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmZuo_Insert, Me.tsmZuo_Delete})
        Me.cmsZuo.Name = "cmsZuo"
        Me.cmsZuo.Size = New System.Drawing.Size(147, 48)
        '
        'tsmZuo_Insert
        '
        Me.tsmZuo_Insert.Image = CType(resources.GetObject("tsmZuo_Insert.Image"), System.Drawing.Image)
        Me.tsmZuo_Insert.Name = "tsmZuo_Insert"
        Me.tsmZuo_Insert.Size = New System.Drawing.Size(146, 22)
        Me.tsmZuo_Insert.Text = "tsmZuo_Insert"
        '
        'tsmZuo_Delete
        '
        Me.tsmZuo_Delete.Image = CType(resources.GetObject("tsmZuo_Delete.Image"), System.Drawing.Image)
        Me.tsmZuo_Delete.Name = "tsmZuo_Delete"
        Me.tsmZuo_Delete.Size = New System.Drawing.Size(146, 22)
        Me.tsmZuo_Delete.Text = "tsmZuo_Delete"
        '
        'picGU
        '
        Me.picGU.Image = CType(resources.GetObject("picGU.Image"), System.Drawing.Image)
        Me.picGU.Location = New System.Drawing.Point(508, 134)
        Me.picGU.Name = "picGU"
        Me.picGU.Size = New System.Drawing.Size(32, 32)
        Me.picGU.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picGU.TabIndex = 59
        Me.picGU.TabStop = False
        Me.picGU.Visible = False
        '
        'picSF
        '
        Me.picSF.Image = CType(resources.GetObject("picSF.Image"), System.Drawing.Image)
        Me.picSF.Location = New System.Drawing.Point(468, 134)
        Me.picSF.Name = "picSF"
        Me.picSF.Size = New System.Drawing.Size(32, 32)
        Me.picSF.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picSF.TabIndex = 60
        Me.picSF.TabStop = False
        Me.picSF.Visible = False
        '
        'deviceF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(542, 377)
        Me.Controls.Add(Me.picSF)
        Me.Controls.Add(Me.picGU)
        Me.Controls.Add(Me._txtEdit_14)
        Me.Controls.Add(Me.cbFTagKalender)
        Me.Controls.Add(Me.cbILen)
        Me.Controls.Add(Me.cbALen)
        Me.Controls.Add(Me._txtEdit_13)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me._txtEdit_1)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me._txtEdit_2)
        Me.Controls.Add(Me._txtEdit_0)
        Me.Controls.Add(Me.pic)
        Me.Controls.Add(Me.TabX)
        Me.Controls.Add(Me._lblEdit_31)
        Me.Controls.Add(Me.lblChanged)
        Me.Controls.Add(Me._lblEdit_2)
        Me.Controls.Add(Me._lblEdit_1)
        Me.Controls.Add(Me._lblEdit_0)
        Me.Controls.Add(Me._lblEdit_33)
        Me.Controls.Add(Me.lblLastChanged)
        Me.Controls.Add(Me._lblEdit_32)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 24)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "deviceF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me._TabX_Prop.ResumeLayout(False)
        Me._TabX_Prop.PerformLayout()
        Me._TabX_Hheld.ResumeLayout(False)
        Me._TabX_Other.ResumeLayout(False)
        Me._TabX_Switch.ResumeLayout(False)
        Me._TabX_Switch.PerformLayout()
        Me._TabX_EreigSP.ResumeLayout(False)
        Me._TabX_IP.ResumeLayout(False)
        Me._TabX_IP.PerformLayout()
        Me._TabX_Mndt.ResumeLayout(False)
        CType(Me.chkEventGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkOnlineCardread, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame1.ResumeLayout(False)
        Me.Frame2.ResumeLayout(False)
        CType(Me.lblEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblSPS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabX.ResumeLayout(False)
        CType(Me.txtEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsZuo.ResumeLayout(False)
        CType(Me.picGU, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSF, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
