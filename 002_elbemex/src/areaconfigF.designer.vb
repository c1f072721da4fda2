<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class areaconfigF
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
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(areaconfigF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.frmFrames = New System.Windows.Forms.GroupBox
        Me.frmCount = New System.Windows.Forms.GroupBox
        Me.txtCount = New skctrl4.ctrl_txt
        Me.lblCount = New System.Windows.Forms.Label
        Me.lblCountInfo = New System.Windows.Forms.Label
        Me.frmTime = New System.Windows.Forms.GroupBox
        Me._optTime_1 = New System.Windows.Forms.RadioButton
        Me._optTime_0 = New System.Windows.Forms.RadioButton
        Me.txtTime = New skctrl4.ctrl_txt
        Me.lblTime = New System.Windows.Forms.Label
        Me.lblTimeInfo = New System.Windows.Forms.Label
        Me.frmAlarm = New System.Windows.Forms.GroupBox
        Me._chkTZInvers_2 = New System.Windows.Forms.CheckBox
        Me._chkTZInvers_1 = New System.Windows.Forms.CheckBox
        Me._chkTZInvers_0 = New System.Windows.Forms.CheckBox
        Me._txtTZone_0 = New System.Windows.Forms.TextBox
        Me.chkAlarmDoubleAccess = New System.Windows.Forms.CheckBox
        Me._txtTZone_1 = New System.Windows.Forms.TextBox
        Me.chkAlarmTimeOver = New System.Windows.Forms.CheckBox
        Me._txtTZone_2 = New System.Windows.Forms.TextBox
        Me.chkAlarmIfTriggered = New System.Windows.Forms.CheckBox
        Me._Line1_1 = New System.Windows.Forms.Label
        Me._Line1_0 = New System.Windows.Forms.Label
        Me._lblTZone_2 = New System.Windows.Forms.Label
        Me._lblTZone_1 = New System.Windows.Forms.Label
        Me._lblTZone_0 = New System.Windows.Forms.Label
        Me.imgSmallIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.frmXX = New System.Windows.Forms.GroupBox
        Me.pic = New System.Windows.Forms.PictureBox
        Me.txtXXDesc = New skctrl4.ctrl_txt
        Me.lblXXDesc = New System.Windows.Forms.Label
        Me.txtDesc = New skctrl4.ctrl_txt
        Me._cmdDevZuo_2 = New System.Windows.Forms.Button
        Me._cmdDevZuo_3 = New System.Windows.Forms.Button
        Me._cmdDevZuo_0 = New System.Windows.Forms.Button
        Me._cmdDevZuo_1 = New System.Windows.Forms.Button
        Me.lv3 = New skctrl4.ctrl_lv
        Me.lv2 = New skctrl4.ctrl_lv
        Me.lv1 = New skctrl4.ctrl_lv
        Me.frmButtons = New System.Windows.Forms.GroupBox
        Me.cmdShow = New System.Windows.Forms.Button
        Me.cmdDel = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cbArea = New System.Windows.Forms.ComboBox
        Me.lblDesc = New System.Windows.Forms.Label
        Me.lblFreeReader = New System.Windows.Forms.Label
        Me.lblOutReader = New System.Windows.Forms.Label
        Me.lblInReader = New System.Windows.Forms.Label
        Me.lblArea = New System.Windows.Forms.Label
        Me.Line1 = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.chkTZInvers = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
        Me.cmdDevZuo = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
        Me.lblTZone = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.optTime = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
        Me.txtTZone = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.frmFrames.SuspendLayout()
        Me.frmCount.SuspendLayout()
        Me.frmTime.SuspendLayout()
        Me.frmAlarm.SuspendLayout()
        Me.frmXX.SuspendLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frmButtons.SuspendLayout()
        CType(Me.Line1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkTZInvers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdDevZuo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTZone, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.optTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTZone, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'frmFrames
        '
        Me.frmFrames.BackColor = System.Drawing.SystemColors.Control
        Me.frmFrames.Controls.Add(Me.frmCount)
        Me.frmFrames.Controls.Add(Me.frmTime)
        Me.frmFrames.Controls.Add(Me.frmAlarm)
        Me.frmFrames.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmFrames.Location = New System.Drawing.Point(484, 68)
        Me.frmFrames.Name = "frmFrames"
        Me.frmFrames.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmFrames.Size = New System.Drawing.Size(287, 356)
        Me.frmFrames.TabIndex = 14
        Me.frmFrames.TabStop = False
        Me.frmFrames.Text = "frmFrames"
        '
        'frmCount
        '
        Me.frmCount.BackColor = System.Drawing.Color.White
        Me.frmCount.Controls.Add(Me.txtCount)
        Me.frmCount.Controls.Add(Me.lblCount)
        Me.frmCount.Controls.Add(Me.lblCountInfo)
        Me.frmCount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmCount.Location = New System.Drawing.Point(8, 130)
        Me.frmCount.Name = "frmCount"
        Me.frmCount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmCount.Size = New System.Drawing.Size(272, 50)
        Me.frmCount.TabIndex = 1
        Me.frmCount.TabStop = False
        Me.frmCount.Text = "frmCount"
        '
        'txtCount
        '
        Me.txtCount.AutoFocus = False
        Me.txtCount.BackColor = System.Drawing.Color.Ivory
        Me.txtCount.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtCount.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCount.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtCount.ErrorForeColor = System.Drawing.Color.Red
        Me.txtCount.HexLength = 0
        Me.txtCount.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KC_NONE
        Me.txtCount.Location = New System.Drawing.Point(108, 18)
        Me.txtCount.MaxValue = 0
        Me.txtCount.MinValue = 0
        Me.txtCount.Name = "txtCount"
        Me.txtCount.SelLength = 0
        Me.txtCount.SelStart = 0
        Me.txtCount.Size = New System.Drawing.Size(36, 20)
        Me.txtCount.TabIndex = 1
        Me.txtCount.ToolTipText = ""
        Me.txtCount.TrimText = False
        '
        'lblCount
        '
        Me.lblCount.BackColor = System.Drawing.SystemColors.Control
        Me.lblCount.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCount.Location = New System.Drawing.Point(10, 21)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCount.Size = New System.Drawing.Size(95, 15)
        Me.lblCount.TabIndex = 0
        Me.lblCount.Text = "lblCount"
        Me.lblCount.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblCount.UseMnemonic = False
        '
        'lblCountInfo
        '
        Me.lblCountInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblCountInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCountInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCountInfo.Location = New System.Drawing.Point(148, 21)
        Me.lblCountInfo.Name = "lblCountInfo"
        Me.lblCountInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCountInfo.Size = New System.Drawing.Size(120, 15)
        Me.lblCountInfo.TabIndex = 2
        Me.lblCountInfo.Text = "lblCountInfo"
        Me.lblCountInfo.UseMnemonic = False
        '
        'frmTime
        '
        Me.frmTime.BackColor = System.Drawing.Color.White
        Me.frmTime.Controls.Add(Me._optTime_1)
        Me.frmTime.Controls.Add(Me._optTime_0)
        Me.frmTime.Controls.Add(Me.txtTime)
        Me.frmTime.Controls.Add(Me.lblTime)
        Me.frmTime.Controls.Add(Me.lblTimeInfo)
        Me.frmTime.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmTime.Location = New System.Drawing.Point(8, 38)
        Me.frmTime.Name = "frmTime"
        Me.frmTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmTime.Size = New System.Drawing.Size(272, 88)
        Me.frmTime.TabIndex = 0
        Me.frmTime.TabStop = False
        Me.frmTime.Text = "frmTime"
        '
        '_optTime_1
        '
        Me._optTime_1.BackColor = System.Drawing.SystemColors.Control
        Me._optTime_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._optTime_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optTime.SetIndex(Me._optTime_1, CType(1, Short))
        Me._optTime_1.Location = New System.Drawing.Point(8, 40)
        Me._optTime_1.Name = "_optTime_1"
        Me._optTime_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optTime_1.Size = New System.Drawing.Size(260, 17)
        Me._optTime_1.TabIndex = 1
        Me._optTime_1.TabStop = True
        Me._optTime_1.Text = "optTime(1)"
        Me._optTime_1.UseMnemonic = False
        Me._optTime_1.UseVisualStyleBackColor = False
        '
        '_optTime_0
        '
        Me._optTime_0.BackColor = System.Drawing.SystemColors.Control
        Me._optTime_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optTime_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optTime.SetIndex(Me._optTime_0, CType(0, Short))
        Me._optTime_0.Location = New System.Drawing.Point(8, 18)
        Me._optTime_0.Name = "_optTime_0"
        Me._optTime_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optTime_0.Size = New System.Drawing.Size(260, 17)
        Me._optTime_0.TabIndex = 0
        Me._optTime_0.TabStop = True
        Me._optTime_0.Text = "optTime(0)"
        Me._optTime_0.UseMnemonic = False
        Me._optTime_0.UseVisualStyleBackColor = False
        '
        'txtTime
        '
        Me.txtTime.AutoFocus = False
        Me.txtTime.BackColor = System.Drawing.Color.Ivory
        Me.txtTime.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtTime.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTime.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtTime.ErrorForeColor = System.Drawing.Color.Red
        Me.txtTime.HexLength = 0
        Me.txtTime.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KC_TIME_60_SLASH
        Me.txtTime.Location = New System.Drawing.Point(108, 56)
        Me.txtTime.MaxValue = 0
        Me.txtTime.MinValue = 0
        Me.txtTime.Name = "txtTime"
        Me.txtTime.SelLength = 0
        Me.txtTime.SelStart = 0
        Me.txtTime.Size = New System.Drawing.Size(36, 20)
        Me.txtTime.TabIndex = 3
        Me.txtTime.ToolTipText = ""
        Me.txtTime.TrimText = False
        '
        'lblTime
        '
        Me.lblTime.BackColor = System.Drawing.SystemColors.Control
        Me.lblTime.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTime.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTime.Location = New System.Drawing.Point(10, 60)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTime.Size = New System.Drawing.Size(95, 15)
        Me.lblTime.TabIndex = 2
        Me.lblTime.Text = "lblTime"
        Me.lblTime.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblTime.UseMnemonic = False
        '
        'lblTimeInfo
        '
        Me.lblTimeInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblTimeInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTimeInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTimeInfo.Location = New System.Drawing.Point(148, 59)
        Me.lblTimeInfo.Name = "lblTimeInfo"
        Me.lblTimeInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTimeInfo.Size = New System.Drawing.Size(120, 15)
        Me.lblTimeInfo.TabIndex = 4
        Me.lblTimeInfo.Text = "lblTimeInfo"
        Me.lblTimeInfo.UseMnemonic = False
        '
        'frmAlarm
        '
        Me.frmAlarm.BackColor = System.Drawing.Color.White
        Me.frmAlarm.Controls.Add(Me._chkTZInvers_2)
        Me.frmAlarm.Controls.Add(Me._chkTZInvers_1)
        Me.frmAlarm.Controls.Add(Me._chkTZInvers_0)
        Me.frmAlarm.Controls.Add(Me._txtTZone_0)
        Me.frmAlarm.Controls.Add(Me.chkAlarmDoubleAccess)
        Me.frmAlarm.Controls.Add(Me._txtTZone_1)
        Me.frmAlarm.Controls.Add(Me.chkAlarmTimeOver)
        Me.frmAlarm.Controls.Add(Me._txtTZone_2)
        Me.frmAlarm.Controls.Add(Me.chkAlarmIfTriggered)
        Me.frmAlarm.Controls.Add(Me._Line1_1)
        Me.frmAlarm.Controls.Add(Me._Line1_0)
        Me.frmAlarm.Controls.Add(Me._lblTZone_2)
        Me.frmAlarm.Controls.Add(Me._lblTZone_1)
        Me.frmAlarm.Controls.Add(Me._lblTZone_0)
        Me.frmAlarm.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmAlarm.Location = New System.Drawing.Point(8, 188)
        Me.frmAlarm.Name = "frmAlarm"
        Me.frmAlarm.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmAlarm.Size = New System.Drawing.Size(272, 143)
        Me.frmAlarm.TabIndex = 2
        Me.frmAlarm.TabStop = False
        Me.frmAlarm.Text = "frmAlarm"
        '
        '_chkTZInvers_2
        '
        Me._chkTZInvers_2.BackColor = System.Drawing.SystemColors.Control
        Me._chkTZInvers_2.CheckAlign = System.Drawing.ContentAlignment.BottomLeft
        Me._chkTZInvers_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTZInvers_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._chkTZInvers_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTZInvers.SetIndex(Me._chkTZInvers_2, CType(2, Short))
        Me._chkTZInvers_2.Location = New System.Drawing.Point(130, 118)
        Me._chkTZInvers_2.Name = "_chkTZInvers_2"
        Me._chkTZInvers_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTZInvers_2.Size = New System.Drawing.Size(138, 15)
        Me._chkTZInvers_2.TabIndex = 11
        Me._chkTZInvers_2.Text = "chkTZInvers"
        Me._chkTZInvers_2.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTZInvers_2.UseMnemonic = False
        Me._chkTZInvers_2.UseVisualStyleBackColor = False
        '
        '_chkTZInvers_1
        '
        Me._chkTZInvers_1.BackColor = System.Drawing.SystemColors.Control
        Me._chkTZInvers_1.CheckAlign = System.Drawing.ContentAlignment.BottomLeft
        Me._chkTZInvers_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTZInvers_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._chkTZInvers_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTZInvers.SetIndex(Me._chkTZInvers_1, CType(1, Short))
        Me._chkTZInvers_1.Location = New System.Drawing.Point(130, 78)
        Me._chkTZInvers_1.Name = "_chkTZInvers_1"
        Me._chkTZInvers_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTZInvers_1.Size = New System.Drawing.Size(138, 15)
        Me._chkTZInvers_1.TabIndex = 7
        Me._chkTZInvers_1.Text = "chkTZInvers"
        Me._chkTZInvers_1.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTZInvers_1.UseMnemonic = False
        Me._chkTZInvers_1.UseVisualStyleBackColor = False
        '
        '_chkTZInvers_0
        '
        Me._chkTZInvers_0.BackColor = System.Drawing.SystemColors.Control
        Me._chkTZInvers_0.CheckAlign = System.Drawing.ContentAlignment.BottomLeft
        Me._chkTZInvers_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkTZInvers_0.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._chkTZInvers_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTZInvers.SetIndex(Me._chkTZInvers_0, CType(0, Short))
        Me._chkTZInvers_0.Location = New System.Drawing.Point(130, 38)
        Me._chkTZInvers_0.Name = "_chkTZInvers_0"
        Me._chkTZInvers_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkTZInvers_0.Size = New System.Drawing.Size(138, 15)
        Me._chkTZInvers_0.TabIndex = 3
        Me._chkTZInvers_0.Text = "chkTZInvers"
        Me._chkTZInvers_0.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me._chkTZInvers_0.UseMnemonic = False
        Me._chkTZInvers_0.UseVisualStyleBackColor = False
        '
        '_txtTZone_0
        '
        Me.txtTZone.SetIndex(Me._txtTZone_0, CType(0, Short))
        Me._txtTZone_0.Location = New System.Drawing.Point(100, 36)
        Me._txtTZone_0.Name = "_txtTZone_0"
        Me._txtTZone_0.Size = New System.Drawing.Size(23, 20)
        Me._txtTZone_0.TabIndex = 2
        '
        'chkAlarmDoubleAccess
        '
        Me.chkAlarmDoubleAccess.BackColor = System.Drawing.SystemColors.Control
        Me.chkAlarmDoubleAccess.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAlarmDoubleAccess.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAlarmDoubleAccess.Location = New System.Drawing.Point(8, 20)
        Me.chkAlarmDoubleAccess.Name = "chkAlarmDoubleAccess"
        Me.chkAlarmDoubleAccess.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkAlarmDoubleAccess.Size = New System.Drawing.Size(260, 17)
        Me.chkAlarmDoubleAccess.TabIndex = 0
        Me.chkAlarmDoubleAccess.Text = "chkAlarmDoubleAccess"
        Me.chkAlarmDoubleAccess.UseMnemonic = False
        Me.chkAlarmDoubleAccess.UseVisualStyleBackColor = False
        '
        '_txtTZone_1
        '
        Me.txtTZone.SetIndex(Me._txtTZone_1, CType(1, Short))
        Me._txtTZone_1.Location = New System.Drawing.Point(100, 76)
        Me._txtTZone_1.Name = "_txtTZone_1"
        Me._txtTZone_1.Size = New System.Drawing.Size(23, 20)
        Me._txtTZone_1.TabIndex = 6
        '
        'chkAlarmTimeOver
        '
        Me.chkAlarmTimeOver.BackColor = System.Drawing.SystemColors.Control
        Me.chkAlarmTimeOver.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAlarmTimeOver.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAlarmTimeOver.Location = New System.Drawing.Point(8, 60)
        Me.chkAlarmTimeOver.Name = "chkAlarmTimeOver"
        Me.chkAlarmTimeOver.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkAlarmTimeOver.Size = New System.Drawing.Size(260, 17)
        Me.chkAlarmTimeOver.TabIndex = 4
        Me.chkAlarmTimeOver.Text = "chkAlarmTimeOver"
        Me.chkAlarmTimeOver.UseMnemonic = False
        Me.chkAlarmTimeOver.UseVisualStyleBackColor = False
        '
        '_txtTZone_2
        '
        Me.txtTZone.SetIndex(Me._txtTZone_2, CType(2, Short))
        Me._txtTZone_2.Location = New System.Drawing.Point(100, 116)
        Me._txtTZone_2.Name = "_txtTZone_2"
        Me._txtTZone_2.Size = New System.Drawing.Size(23, 20)
        Me._txtTZone_2.TabIndex = 10
        '
        'chkAlarmIfTriggered
        '
        Me.chkAlarmIfTriggered.BackColor = System.Drawing.SystemColors.Control
        Me.chkAlarmIfTriggered.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAlarmIfTriggered.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAlarmIfTriggered.Location = New System.Drawing.Point(8, 100)
        Me.chkAlarmIfTriggered.Name = "chkAlarmIfTriggered"
        Me.chkAlarmIfTriggered.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkAlarmIfTriggered.Size = New System.Drawing.Size(260, 17)
        Me.chkAlarmIfTriggered.TabIndex = 8
        Me.chkAlarmIfTriggered.Text = "chkAlarmIfTriggered"
        Me.chkAlarmIfTriggered.UseMnemonic = False
        Me.chkAlarmIfTriggered.UseVisualStyleBackColor = False
        '
        '_Line1_1
        '
        Me._Line1_1.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Line1.SetIndex(Me._Line1_1, CType(1, Short))
        Me._Line1_1.Location = New System.Drawing.Point(8, 96)
        Me._Line1_1.Name = "_Line1_1"
        Me._Line1_1.Size = New System.Drawing.Size(254, 1)
        Me._Line1_1.TabIndex = 13
        '
        '_Line1_0
        '
        Me._Line1_0.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Line1.SetIndex(Me._Line1_0, CType(0, Short))
        Me._Line1_0.Location = New System.Drawing.Point(8, 56)
        Me._Line1_0.Name = "_Line1_0"
        Me._Line1_0.Size = New System.Drawing.Size(254, 1)
        Me._Line1_0.TabIndex = 12
        '
        '_lblTZone_2
        '
        Me._lblTZone_2.BackColor = System.Drawing.SystemColors.Control
        Me._lblTZone_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblTZone_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblTZone_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTZone.SetIndex(Me._lblTZone_2, CType(2, Short))
        Me._lblTZone_2.Location = New System.Drawing.Point(8, 118)
        Me._lblTZone_2.Name = "_lblTZone_2"
        Me._lblTZone_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblTZone_2.Size = New System.Drawing.Size(90, 12)
        Me._lblTZone_2.TabIndex = 9
        Me._lblTZone_2.Text = "lblTZone"
        Me._lblTZone_2.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblTZone_2.UseMnemonic = False
        '
        '_lblTZone_1
        '
        Me._lblTZone_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblTZone_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblTZone_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblTZone_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTZone.SetIndex(Me._lblTZone_1, CType(1, Short))
        Me._lblTZone_1.Location = New System.Drawing.Point(8, 78)
        Me._lblTZone_1.Name = "_lblTZone_1"
        Me._lblTZone_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblTZone_1.Size = New System.Drawing.Size(90, 12)
        Me._lblTZone_1.TabIndex = 5
        Me._lblTZone_1.Text = "lblTZone"
        Me._lblTZone_1.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblTZone_1.UseMnemonic = False
        '
        '_lblTZone_0
        '
        Me._lblTZone_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblTZone_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblTZone_0.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblTZone_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTZone.SetIndex(Me._lblTZone_0, CType(0, Short))
        Me._lblTZone_0.Location = New System.Drawing.Point(8, 38)
        Me._lblTZone_0.Name = "_lblTZone_0"
        Me._lblTZone_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblTZone_0.Size = New System.Drawing.Size(90, 12)
        Me._lblTZone_0.TabIndex = 1
        Me._lblTZone_0.Text = "lblTZone"
        Me._lblTZone_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblTZone_0.UseMnemonic = False
        '
        'imgSmallIcons
        '
        Me.imgSmallIcons.ImageStream = CType(resources.GetObject("imgSmallIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgSmallIcons.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.imgSmallIcons.Images.SetKeyName(0, "sort-asc.ico")
        Me.imgSmallIcons.Images.SetKeyName(1, "sort-des.ico")
        Me.imgSmallIcons.Images.SetKeyName(2, "")
        Me.imgSmallIcons.Images.SetKeyName(3, "")
        Me.imgSmallIcons.Images.SetKeyName(4, "")
        Me.imgSmallIcons.Images.SetKeyName(5, "")
        Me.imgSmallIcons.Images.SetKeyName(6, "")
        Me.imgSmallIcons.Images.SetKeyName(7, "")
        Me.imgSmallIcons.Images.SetKeyName(8, "")
        Me.imgSmallIcons.Images.SetKeyName(9, "knauf_16x16_3D_gruen.ico")
        Me.imgSmallIcons.Images.SetKeyName(10, "pro-bsl-16.ico")
        Me.imgSmallIcons.Images.SetKeyName(11, "event16.ico")
        Me.imgSmallIcons.Images.SetKeyName(12, "")
        '
        'frmXX
        '
        Me.frmXX.BackColor = System.Drawing.Color.White
        Me.frmXX.Controls.Add(Me.pic)
        Me.frmXX.Controls.Add(Me.txtXXDesc)
        Me.frmXX.Controls.Add(Me.lblXXDesc)
        Me.frmXX.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmXX.Location = New System.Drawing.Point(4, 4)
        Me.frmXX.Name = "frmXX"
        Me.frmXX.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmXX.Size = New System.Drawing.Size(768, 61)
        Me.frmXX.TabIndex = 16
        Me.frmXX.TabStop = False
        Me.frmXX.Text = "frmXX"
        '
        'pic
        '
        Me.pic.BackColor = System.Drawing.SystemColors.Control
        Me.pic.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic.Image = CType(resources.GetObject("pic.Image"), System.Drawing.Image)
        Me.pic.Location = New System.Drawing.Point(14, 16)
        Me.pic.Name = "pic"
        Me.pic.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic.Size = New System.Drawing.Size(32, 32)
        Me.pic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pic.TabIndex = 44
        Me.pic.TabStop = False
        '
        'txtXXDesc
        '
        Me.txtXXDesc.AutoFocus = False
        Me.txtXXDesc.BackColor = System.Drawing.Color.Ivory
        Me.txtXXDesc.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtXXDesc.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtXXDesc.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtXXDesc.ErrorForeColor = System.Drawing.Color.Red
        Me.txtXXDesc.HexLength = 0
        Me.txtXXDesc.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KC_NONE
        Me.txtXXDesc.Location = New System.Drawing.Point(174, 30)
        Me.txtXXDesc.MaxValue = 0
        Me.txtXXDesc.MinValue = 0
        Me.txtXXDesc.Name = "txtXXDesc"
        Me.txtXXDesc.SelLength = 0
        Me.txtXXDesc.SelStart = 0
        Me.txtXXDesc.Size = New System.Drawing.Size(399, 20)
        Me.txtXXDesc.TabIndex = 1
        Me.txtXXDesc.ToolTipText = ""
        Me.txtXXDesc.TrimText = False
        '
        'lblXXDesc
        '
        Me.lblXXDesc.BackColor = System.Drawing.SystemColors.Control
        Me.lblXXDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblXXDesc.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblXXDesc.Location = New System.Drawing.Point(177, 16)
        Me.lblXXDesc.Name = "lblXXDesc"
        Me.lblXXDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblXXDesc.Size = New System.Drawing.Size(375, 17)
        Me.lblXXDesc.TabIndex = 0
        Me.lblXXDesc.Text = "lblXXDesc"
        Me.lblXXDesc.UseMnemonic = False
        '
        'txtDesc
        '
        Me.txtDesc.AutoFocus = False
        Me.txtDesc.BackColor = System.Drawing.Color.Ivory
        Me.txtDesc.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDesc.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDesc.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDesc.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDesc.HexLength = 0
        Me.txtDesc.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KC_NONE
        Me.txtDesc.Location = New System.Drawing.Point(166, 98)
        Me.txtDesc.MaxValue = 0
        Me.txtDesc.MinValue = 0
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.SelLength = 0
        Me.txtDesc.SelStart = 0
        Me.txtDesc.Size = New System.Drawing.Size(271, 20)
        Me.txtDesc.TabIndex = 3
        Me.txtDesc.ToolTipText = ""
        Me.txtDesc.TrimText = False
        '
        '_cmdDevZuo_2
        '
        Me._cmdDevZuo_2.BackColor = System.Drawing.SystemColors.Control
        Me._cmdDevZuo_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdDevZuo_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdDevZuo_2.Image = CType(resources.GetObject("_cmdDevZuo_2.Image"), System.Drawing.Image)
        Me.cmdDevZuo.SetIndex(Me._cmdDevZuo_2, CType(2, Short))
        Me._cmdDevZuo_2.Location = New System.Drawing.Point(222, 318)
        Me._cmdDevZuo_2.Name = "_cmdDevZuo_2"
        Me._cmdDevZuo_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdDevZuo_2.Size = New System.Drawing.Size(41, 47)
        Me._cmdDevZuo_2.TabIndex = 12
        Me._cmdDevZuo_2.Text = "Dzuo"
        Me._cmdDevZuo_2.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdDevZuo_2.UseVisualStyleBackColor = True
        '
        '_cmdDevZuo_3
        '
        Me._cmdDevZuo_3.BackColor = System.Drawing.SystemColors.Control
        Me._cmdDevZuo_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdDevZuo_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdDevZuo_3.Image = CType(resources.GetObject("_cmdDevZuo_3.Image"), System.Drawing.Image)
        Me.cmdDevZuo.SetIndex(Me._cmdDevZuo_3, CType(3, Short))
        Me._cmdDevZuo_3.Location = New System.Drawing.Point(222, 368)
        Me._cmdDevZuo_3.Name = "_cmdDevZuo_3"
        Me._cmdDevZuo_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdDevZuo_3.Size = New System.Drawing.Size(41, 47)
        Me._cmdDevZuo_3.TabIndex = 13
        Me._cmdDevZuo_3.Text = "Dzuo"
        Me._cmdDevZuo_3.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdDevZuo_3.UseVisualStyleBackColor = True
        '
        '_cmdDevZuo_0
        '
        Me._cmdDevZuo_0.BackColor = System.Drawing.SystemColors.Control
        Me._cmdDevZuo_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdDevZuo_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdDevZuo_0.Image = CType(resources.GetObject("_cmdDevZuo_0.Image"), System.Drawing.Image)
        Me.cmdDevZuo.SetIndex(Me._cmdDevZuo_0, CType(0, Short))
        Me._cmdDevZuo_0.Location = New System.Drawing.Point(222, 164)
        Me._cmdDevZuo_0.Name = "_cmdDevZuo_0"
        Me._cmdDevZuo_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdDevZuo_0.Size = New System.Drawing.Size(41, 47)
        Me._cmdDevZuo_0.TabIndex = 10
        Me._cmdDevZuo_0.Text = "Dzuo"
        Me._cmdDevZuo_0.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdDevZuo_0.UseVisualStyleBackColor = True
        '
        '_cmdDevZuo_1
        '
        Me._cmdDevZuo_1.BackColor = System.Drawing.SystemColors.Control
        Me._cmdDevZuo_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdDevZuo_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdDevZuo_1.Image = CType(resources.GetObject("_cmdDevZuo_1.Image"), System.Drawing.Image)
        Me.cmdDevZuo.SetIndex(Me._cmdDevZuo_1, CType(1, Short))
        Me._cmdDevZuo_1.Location = New System.Drawing.Point(222, 214)
        Me._cmdDevZuo_1.Name = "_cmdDevZuo_1"
        Me._cmdDevZuo_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdDevZuo_1.Size = New System.Drawing.Size(41, 47)
        Me._cmdDevZuo_1.TabIndex = 11
        Me._cmdDevZuo_1.Text = "Dzuo"
        Me._cmdDevZuo_1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdDevZuo_1.UseVisualStyleBackColor = True
        '
        'lv3
        '
        Me.lv3.AllowDrag = False
        Me.lv3.AutoFocus = False
        Me.lv3.BackColor = System.Drawing.Color.Ivory
        Me.lv3.BackColorDefault = System.Drawing.Color.Ivory
        Me.lv3.DisableBackColorAutoSet = False
        Me.lv3.DisplayFind = True
        Me.lv3.EditBackColor = System.Drawing.SystemColors.Window
        Me.lv3.FullRowSelect = True
        Me.lv3.HideSelection = False
        Me.lv3.Icons = Nothing
        Me.lv3.lKey = Nothing
        Me.lv3.Location = New System.Drawing.Point(266, 142)
        Me.lv3.MultiSelect = False
        Me.lv3.Name = "lv3"
        Me.lv3.Size = New System.Drawing.Size(214, 279)
        Me.lv3.SmallIcons = Nothing
        Me.lv3.SortKey = -1
        Me.lv3.TabIndex = 9
        Me.lv3.ToolTipText = ""
        Me.lv3.UseCompatibleStateImageBehavior = False
        Me.lv3.View = System.Windows.Forms.View.Details
        '
        'lv2
        '
        Me.lv2.AllowDrag = False
        Me.lv2.AutoFocus = False
        Me.lv2.BackColor = System.Drawing.Color.Ivory
        Me.lv2.BackColorDefault = System.Drawing.Color.Ivory
        Me.lv2.DisableBackColorAutoSet = False
        Me.lv2.DisplayFind = True
        Me.lv2.EditBackColor = System.Drawing.SystemColors.Window
        Me.lv2.FullRowSelect = True
        Me.lv2.HideSelection = False
        Me.lv2.Icons = Nothing
        Me.lv2.lKey = Nothing
        Me.lv2.Location = New System.Drawing.Point(6, 295)
        Me.lv2.MultiSelect = False
        Me.lv2.Name = "lv2"
        Me.lv2.Size = New System.Drawing.Size(214, 126)
        Me.lv2.SmallIcons = Nothing
        Me.lv2.SortKey = -1
        Me.lv2.TabIndex = 7
        Me.lv2.ToolTipText = ""
        Me.lv2.UseCompatibleStateImageBehavior = False
        Me.lv2.View = System.Windows.Forms.View.Details
        '
        'lv1
        '
        Me.lv1.AllowDrag = False
        Me.lv1.AutoFocus = False
        Me.lv1.BackColor = System.Drawing.Color.Ivory
        Me.lv1.BackColorDefault = System.Drawing.Color.Ivory
        Me.lv1.DisableBackColorAutoSet = False
        Me.lv1.DisplayFind = True
        Me.lv1.EditBackColor = System.Drawing.SystemColors.Window
        Me.lv1.FullRowSelect = True
        Me.lv1.HideSelection = False
        Me.lv1.Icons = Nothing
        Me.lv1.lKey = Nothing
        Me.lv1.Location = New System.Drawing.Point(6, 142)
        Me.lv1.MultiSelect = False
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(214, 126)
        Me.lv1.SmallIcons = Nothing
        Me.lv1.SortKey = -1
        Me.lv1.TabIndex = 5
        Me.lv1.ToolTipText = ""
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'frmButtons
        '
        Me.frmButtons.BackColor = System.Drawing.Color.White
        Me.frmButtons.Controls.Add(Me.cmdShow)
        Me.frmButtons.Controls.Add(Me.cmdDel)
        Me.frmButtons.Controls.Add(Me.cmdEsc)
        Me.frmButtons.Controls.Add(Me.cmdOk)
        Me.frmButtons.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmButtons.Location = New System.Drawing.Point(4, 428)
        Me.frmButtons.Name = "frmButtons"
        Me.frmButtons.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmButtons.Size = New System.Drawing.Size(768, 53)
        Me.frmButtons.TabIndex = 15
        Me.frmButtons.TabStop = False
        Me.frmButtons.Text = "frmButtons"
        '
        'cmdShow
        '
        Me.cmdShow.BackColor = System.Drawing.SystemColors.Control
        Me.cmdShow.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdShow.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdShow.Location = New System.Drawing.Point(390, 16)
        Me.cmdShow.Name = "cmdShow"
        Me.cmdShow.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdShow.Size = New System.Drawing.Size(140, 26)
        Me.cmdShow.TabIndex = 2
        Me.cmdShow.Text = "cmdShow"
        Me.cmdShow.UseVisualStyleBackColor = True
        '
        'cmdDel
        '
        Me.cmdDel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDel.Location = New System.Drawing.Point(86, 16)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDel.Size = New System.Drawing.Size(140, 26)
        Me.cmdDel.TabIndex = 0
        Me.cmdDel.Text = "cmdDel"
        Me.cmdDel.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(542, 16)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(140, 26)
        Me.cmdEsc.TabIndex = 3
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(238, 16)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(140, 26)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cbArea
        '
        Me.cbArea.BackColor = System.Drawing.SystemColors.Window
        Me.cbArea.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbArea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbArea.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbArea.Location = New System.Drawing.Point(150, 74)
        Me.cbArea.Name = "cbArea"
        Me.cbArea.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbArea.Size = New System.Drawing.Size(319, 21)
        Me.cbArea.TabIndex = 1
        '
        'lblDesc
        '
        Me.lblDesc.BackColor = System.Drawing.SystemColors.Control
        Me.lblDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDesc.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblDesc.Location = New System.Drawing.Point(4, 101)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDesc.Size = New System.Drawing.Size(159, 17)
        Me.lblDesc.TabIndex = 2
        Me.lblDesc.Text = "lblDesc"
        Me.lblDesc.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblDesc.UseMnemonic = False
        '
        'lblFreeReader
        '
        Me.lblFreeReader.BackColor = System.Drawing.SystemColors.Control
        Me.lblFreeReader.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFreeReader.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblFreeReader.Location = New System.Drawing.Point(268, 128)
        Me.lblFreeReader.Name = "lblFreeReader"
        Me.lblFreeReader.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFreeReader.Size = New System.Drawing.Size(211, 15)
        Me.lblFreeReader.TabIndex = 8
        Me.lblFreeReader.Text = "lblFreeReader"
        Me.lblFreeReader.UseMnemonic = False
        '
        'lblOutReader
        '
        Me.lblOutReader.BackColor = System.Drawing.SystemColors.Control
        Me.lblOutReader.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOutReader.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblOutReader.Location = New System.Drawing.Point(8, 282)
        Me.lblOutReader.Name = "lblOutReader"
        Me.lblOutReader.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOutReader.Size = New System.Drawing.Size(211, 15)
        Me.lblOutReader.TabIndex = 6
        Me.lblOutReader.Text = "lblOutReader"
        Me.lblOutReader.UseMnemonic = False
        '
        'lblInReader
        '
        Me.lblInReader.BackColor = System.Drawing.SystemColors.Control
        Me.lblInReader.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInReader.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblInReader.Location = New System.Drawing.Point(8, 128)
        Me.lblInReader.Name = "lblInReader"
        Me.lblInReader.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInReader.Size = New System.Drawing.Size(211, 15)
        Me.lblInReader.TabIndex = 4
        Me.lblInReader.Text = "lblInReader"
        Me.lblInReader.UseMnemonic = False
        '
        'lblArea
        '
        Me.lblArea.BackColor = System.Drawing.SystemColors.Control
        Me.lblArea.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblArea.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblArea.Location = New System.Drawing.Point(4, 78)
        Me.lblArea.Name = "lblArea"
        Me.lblArea.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblArea.Size = New System.Drawing.Size(143, 17)
        Me.lblArea.TabIndex = 0
        Me.lblArea.Text = "lblArea"
        Me.lblArea.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblArea.UseMnemonic = False
        '
        'areaconfigF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(777, 489)
        Me.Controls.Add(Me.frmFrames)
        Me.Controls.Add(Me.frmXX)
        Me.Controls.Add(Me.txtDesc)
        Me.Controls.Add(Me._cmdDevZuo_2)
        Me.Controls.Add(Me._cmdDevZuo_3)
        Me.Controls.Add(Me._cmdDevZuo_0)
        Me.Controls.Add(Me._cmdDevZuo_1)
        Me.Controls.Add(Me.lv3)
        Me.Controls.Add(Me.lv2)
        Me.Controls.Add(Me.lv1)
        Me.Controls.Add(Me.frmButtons)
        Me.Controls.Add(Me.cbArea)
        Me.Controls.Add(Me.lblDesc)
        Me.Controls.Add(Me.lblFreeReader)
        Me.Controls.Add(Me.lblOutReader)
        Me.Controls.Add(Me.lblInReader)
        Me.Controls.Add(Me.lblArea)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "areaconfigF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "areaconfigF"
        Me.frmFrames.ResumeLayout(False)
        Me.frmCount.ResumeLayout(False)
        Me.frmCount.PerformLayout()
        Me.frmTime.ResumeLayout(False)
        Me.frmTime.PerformLayout()
        Me.frmAlarm.ResumeLayout(False)
        Me.frmAlarm.PerformLayout()
        Me.frmXX.ResumeLayout(False)
        Me.frmXX.PerformLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frmButtons.ResumeLayout(False)
        CType(Me.Line1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkTZInvers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdDevZuo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTZone, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.optTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTZone, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

	End Sub
    Public WithEvents txtCount As skctrl4.ctrl_txt
    Public WithEvents lblCount As System.Windows.Forms.Label
    Public WithEvents lblCountInfo As System.Windows.Forms.Label
    Public WithEvents frmCount As System.Windows.Forms.GroupBox
    Public WithEvents _optTime_1 As System.Windows.Forms.RadioButton
    Public WithEvents _optTime_0 As System.Windows.Forms.RadioButton
    Public WithEvents txtTime As skctrl4.ctrl_txt
    Public WithEvents lblTime As System.Windows.Forms.Label
    Public WithEvents lblTimeInfo As System.Windows.Forms.Label
    Public WithEvents frmTime As System.Windows.Forms.GroupBox
    Public WithEvents _chkTZInvers_2 As System.Windows.Forms.CheckBox
    Public WithEvents _chkTZInvers_1 As System.Windows.Forms.CheckBox
    Public WithEvents _chkTZInvers_0 As System.Windows.Forms.CheckBox
    Public WithEvents _txtTZone_0 As System.Windows.Forms.TextBox
    Public WithEvents chkAlarmDoubleAccess As System.Windows.Forms.CheckBox
    Public WithEvents _txtTZone_1 As System.Windows.Forms.TextBox
    Public WithEvents chkAlarmTimeOver As System.Windows.Forms.CheckBox
    Public WithEvents _txtTZone_2 As System.Windows.Forms.TextBox
    Public WithEvents chkAlarmIfTriggered As System.Windows.Forms.CheckBox
    Public WithEvents _Line1_1 As System.Windows.Forms.Label
    Public WithEvents _Line1_0 As System.Windows.Forms.Label
    Public WithEvents _lblTZone_2 As System.Windows.Forms.Label
    Public WithEvents _lblTZone_1 As System.Windows.Forms.Label
    Public WithEvents _lblTZone_0 As System.Windows.Forms.Label
    Public WithEvents frmAlarm As System.Windows.Forms.GroupBox
    Public WithEvents frmFrames As System.Windows.Forms.GroupBox
    Public WithEvents imgSmallIcons As System.Windows.Forms.ImageList
    Public WithEvents pic As System.Windows.Forms.PictureBox
    Public WithEvents txtXXDesc As skctrl4.ctrl_txt
    Public WithEvents lblXXDesc As System.Windows.Forms.Label
    Public WithEvents frmXX As System.Windows.Forms.GroupBox
    Public WithEvents txtDesc As skctrl4.ctrl_txt
    Public WithEvents _cmdDevZuo_2 As System.Windows.Forms.Button
    Public WithEvents _cmdDevZuo_3 As System.Windows.Forms.Button
    Public WithEvents _cmdDevZuo_0 As System.Windows.Forms.Button
    Public WithEvents _cmdDevZuo_1 As System.Windows.Forms.Button
    Public WithEvents lv3 As skctrl4.ctrl_lv
    Public WithEvents lv2 As skctrl4.ctrl_lv
    Public WithEvents lv1 As skctrl4.ctrl_lv
    Public WithEvents cmdShow As System.Windows.Forms.Button
    Public WithEvents cmdDel As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents frmButtons As System.Windows.Forms.GroupBox
    Public WithEvents cbArea As System.Windows.Forms.ComboBox
    Public WithEvents lblDesc As System.Windows.Forms.Label
    Public WithEvents lblFreeReader As System.Windows.Forms.Label
    Public WithEvents lblOutReader As System.Windows.Forms.Label
    Public WithEvents lblInReader As System.Windows.Forms.Label
    Public WithEvents lblArea As System.Windows.Forms.Label
	Public WithEvents Line1 As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents chkTZInvers As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
    Public WithEvents cmdDevZuo As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
    Public WithEvents lblTZone As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents optTime As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
	Public WithEvents txtTZone As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
#End Region 
End Class
