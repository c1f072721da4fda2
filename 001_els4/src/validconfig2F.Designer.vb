<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class validconfig2F
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(validconfig2F))
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tabSTyp = New System.Windows.Forms.TabControl
        Me.tabSTyp0 = New System.Windows.Forms.TabPage
        Me.frmX0 = New System.Windows.Forms.GroupBox
        Me.Line00 = New System.Windows.Forms.Label
        Me.Line01 = New System.Windows.Forms.Label
        Me.chkWriteValid0 = New System.Windows.Forms.CheckBox
        Me.chkAccess0 = New System.Windows.Forms.CheckBox
        Me.optValidTo0 = New System.Windows.Forms.RadioButton
        Me.txtDays0 = New skctrl4.ctrl_txt
        Me.optDays0 = New System.Windows.Forms.RadioButton
        Me.optHhmm0 = New System.Windows.Forms.RadioButton
        Me.pic0 = New System.Windows.Forms.PictureBox
        Me.txtHours0 = New skctrl4.ctrl_txt
        Me.optHours0 = New System.Windows.Forms.RadioButton
        Me.txtHhmm0 = New skctrl4.ctrl_txt
        Me.tabSTyp1 = New System.Windows.Forms.TabPage
        Me.frmX1 = New System.Windows.Forms.GroupBox
        Me.Line10 = New System.Windows.Forms.Label
        Me.Line11 = New System.Windows.Forms.Label
        Me.chkWriteValid1 = New System.Windows.Forms.CheckBox
        Me.chkAccess1 = New System.Windows.Forms.CheckBox
        Me.optValidTo1 = New System.Windows.Forms.RadioButton
        Me.txtDays1 = New skctrl4.ctrl_txt
        Me.optDays1 = New System.Windows.Forms.RadioButton
        Me.optHhmm1 = New System.Windows.Forms.RadioButton
        Me.pic1 = New System.Windows.Forms.PictureBox
        Me.txtHours1 = New skctrl4.ctrl_txt
        Me.optHours1 = New System.Windows.Forms.RadioButton
        Me.txtHhmm1 = New skctrl4.ctrl_txt
        Me.tabSTyp2 = New System.Windows.Forms.TabPage
        Me.frmX2 = New System.Windows.Forms.GroupBox
        Me.Line20 = New System.Windows.Forms.Label
        Me.Line21 = New System.Windows.Forms.Label
        Me.chkWriteValid2 = New System.Windows.Forms.CheckBox
        Me.chkAccess2 = New System.Windows.Forms.CheckBox
        Me.optValidTo2 = New System.Windows.Forms.RadioButton
        Me.txtDays2 = New skctrl4.ctrl_txt
        Me.optDays2 = New System.Windows.Forms.RadioButton
        Me.optHhmm2 = New System.Windows.Forms.RadioButton
        Me.pic2 = New System.Windows.Forms.PictureBox
        Me.txtHours2 = New skctrl4.ctrl_txt
        Me.optHours2 = New System.Windows.Forms.RadioButton
        Me.txtHhmm2 = New skctrl4.ctrl_txt
        Me.tabSTyp3 = New System.Windows.Forms.TabPage
        Me.frmX3 = New System.Windows.Forms.GroupBox
        Me.Line30 = New System.Windows.Forms.Label
        Me.Line31 = New System.Windows.Forms.Label
        Me.chkWriteValid3 = New System.Windows.Forms.CheckBox
        Me.chkAccess3 = New System.Windows.Forms.CheckBox
        Me.optValidTo3 = New System.Windows.Forms.RadioButton
        Me.txtDays3 = New skctrl4.ctrl_txt
        Me.optDays3 = New System.Windows.Forms.RadioButton
        Me.optHhmm3 = New System.Windows.Forms.RadioButton
        Me.pic3 = New System.Windows.Forms.PictureBox
        Me.txtHours3 = New skctrl4.ctrl_txt
        Me.optHours3 = New System.Windows.Forms.RadioButton
        Me.txtHhmm3 = New skctrl4.ctrl_txt
        Me.tabSTyp4 = New System.Windows.Forms.TabPage
        Me.frmX4 = New System.Windows.Forms.GroupBox
        Me.Line40 = New System.Windows.Forms.Label
        Me.Line41 = New System.Windows.Forms.Label
        Me.chkWriteValid4 = New System.Windows.Forms.CheckBox
        Me.chkAccess4 = New System.Windows.Forms.CheckBox
        Me.optValidTo4 = New System.Windows.Forms.RadioButton
        Me.txtDays4 = New skctrl4.ctrl_txt
        Me.optDays4 = New System.Windows.Forms.RadioButton
        Me.optHhmm4 = New System.Windows.Forms.RadioButton
        Me.pic4 = New System.Windows.Forms.PictureBox
        Me.txtHours4 = New skctrl4.ctrl_txt
        Me.optHours4 = New System.Windows.Forms.RadioButton
        Me.txtHhmm4 = New skctrl4.ctrl_txt
        Me.cmdWrite = New System.Windows.Forms.Button
        Me.cmdRead = New System.Windows.Forms.Button
        Me.tabSTyp.SuspendLayout()
        Me.tabSTyp0.SuspendLayout()
        Me.frmX0.SuspendLayout()
        CType(Me.pic0, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSTyp1.SuspendLayout()
        Me.frmX1.SuspendLayout()
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSTyp2.SuspendLayout()
        Me.frmX2.SuspendLayout()
        CType(Me.pic2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSTyp3.SuspendLayout()
        Me.frmX3.SuspendLayout()
        CType(Me.pic3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSTyp4.SuspendLayout()
        Me.frmX4.SuspendLayout()
        CType(Me.pic4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdEsc
        '
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.Location = New System.Drawing.Point(196, 358)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(101, 28)
        Me.cmdEsc.TabIndex = 4
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(86, 358)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(101, 28)
        Me.cmdOk.TabIndex = 3
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'tabSTyp
        '
        Me.tabSTyp.Controls.Add(Me.tabSTyp0)
        Me.tabSTyp.Controls.Add(Me.tabSTyp1)
        Me.tabSTyp.Controls.Add(Me.tabSTyp2)
        Me.tabSTyp.Controls.Add(Me.tabSTyp3)
        Me.tabSTyp.Controls.Add(Me.tabSTyp4)
        Me.tabSTyp.Location = New System.Drawing.Point(8, 20)
        Me.tabSTyp.Name = "tabSTyp"
        Me.tabSTyp.SelectedIndex = 0
        Me.tabSTyp.Size = New System.Drawing.Size(364, 284)
        Me.tabSTyp.TabIndex = 0
        '
        'tabSTyp0
        '
        Me.tabSTyp0.Controls.Add(Me.frmX0)
        Me.tabSTyp0.Location = New System.Drawing.Point(4, 22)
        Me.tabSTyp0.Name = "tabSTyp0"
        Me.tabSTyp0.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSTyp0.Size = New System.Drawing.Size(356, 258)
        Me.tabSTyp0.TabIndex = 0
        Me.tabSTyp0.Text = "tabSTyp0"
        Me.tabSTyp0.UseVisualStyleBackColor = True
        '
        'frmX0
        '
        Me.frmX0.Controls.Add(Me.Line00)
        Me.frmX0.Controls.Add(Me.Line01)
        Me.frmX0.Controls.Add(Me.chkWriteValid0)
        Me.frmX0.Controls.Add(Me.chkAccess0)
        Me.frmX0.Controls.Add(Me.optValidTo0)
        Me.frmX0.Controls.Add(Me.txtDays0)
        Me.frmX0.Controls.Add(Me.optDays0)
        Me.frmX0.Controls.Add(Me.optHhmm0)
        Me.frmX0.Controls.Add(Me.pic0)
        Me.frmX0.Controls.Add(Me.txtHours0)
        Me.frmX0.Controls.Add(Me.optHours0)
        Me.frmX0.Controls.Add(Me.txtHhmm0)
        Me.frmX0.Location = New System.Drawing.Point(8, 8)
        Me.frmX0.Name = "frmX0"
        Me.frmX0.Size = New System.Drawing.Size(340, 242)
        Me.frmX0.TabIndex = 0
        Me.frmX0.TabStop = False
        Me.frmX0.Text = "frmX0"
        '
        'Line00
        '
        Me.Line00.BackColor = System.Drawing.Color.DimGray
        Me.Line00.Location = New System.Drawing.Point(19, 156)
        Me.Line00.Name = "Line00"
        Me.Line00.Size = New System.Drawing.Size(300, 1)
        Me.Line00.TabIndex = 7
        '
        'Line01
        '
        Me.Line01.BackColor = System.Drawing.Color.White
        Me.Line01.Location = New System.Drawing.Point(20, 157)
        Me.Line01.Name = "Line01"
        Me.Line01.Size = New System.Drawing.Size(300, 1)
        Me.Line01.TabIndex = 8
        '
        'chkWriteValid0
        '
        Me.chkWriteValid0.Location = New System.Drawing.Point(56, 172)
        Me.chkWriteValid0.Name = "chkWriteValid0"
        Me.chkWriteValid0.Size = New System.Drawing.Size(272, 17)
        Me.chkWriteValid0.TabIndex = 9
        Me.chkWriteValid0.Text = "chkWriteValid0"
        Me.chkWriteValid0.UseVisualStyleBackColor = True
        '
        'chkAccess0
        '
        Me.chkAccess0.Location = New System.Drawing.Point(56, 192)
        Me.chkAccess0.Name = "chkAccess0"
        Me.chkAccess0.Size = New System.Drawing.Size(272, 32)
        Me.chkAccess0.TabIndex = 10
        Me.chkAccess0.Text = "chkAccess0"
        Me.chkAccess0.UseVisualStyleBackColor = True
        '
        'optValidTo0
        '
        Me.optValidTo0.Location = New System.Drawing.Point(56, 132)
        Me.optValidTo0.Name = "optValidTo0"
        Me.optValidTo0.Size = New System.Drawing.Size(272, 17)
        Me.optValidTo0.TabIndex = 6
        Me.optValidTo0.TabStop = True
        Me.optValidTo0.Text = "optValidTo0"
        Me.optValidTo0.UseVisualStyleBackColor = True
        '
        'txtDays0
        '
        Me.txtDays0.AutoFocus = False
        Me.txtDays0.BackColor = System.Drawing.Color.Ivory
        Me.txtDays0.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDays0.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDays0.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDays0.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDays0.HexLength = 0
        Me.txtDays0.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Dez
        Me.txtDays0.Location = New System.Drawing.Point(188, 110)
        Me.txtDays0.MaxLength = 3
        Me.txtDays0.MaxValue = 0
        Me.txtDays0.MinValue = 0
        Me.txtDays0.Name = "txtDays0"
        Me.txtDays0.SelLength = 0
        Me.txtDays0.SelStart = 0
        Me.txtDays0.ShortcutsEnabled = False
        Me.txtDays0.Size = New System.Drawing.Size(28, 20)
        Me.txtDays0.TabIndex = 5
        Me.txtDays0.ToolTipText = ""
        Me.txtDays0.TrimText = False
        '
        'optDays0
        '
        Me.optDays0.Location = New System.Drawing.Point(56, 110)
        Me.optDays0.Name = "optDays0"
        Me.optDays0.Size = New System.Drawing.Size(130, 17)
        Me.optDays0.TabIndex = 4
        Me.optDays0.TabStop = True
        Me.optDays0.Text = "optDays0"
        Me.optDays0.UseVisualStyleBackColor = True
        '
        'optHhmm0
        '
        Me.optHhmm0.Location = New System.Drawing.Point(56, 66)
        Me.optHhmm0.Name = "optHhmm0"
        Me.optHhmm0.Size = New System.Drawing.Size(130, 17)
        Me.optHhmm0.TabIndex = 0
        Me.optHhmm0.TabStop = True
        Me.optHhmm0.Text = "optHhmm0"
        Me.optHhmm0.UseVisualStyleBackColor = True
        '
        'pic0
        '
        Me.pic0.BackColor = System.Drawing.Color.Transparent
        Me.pic0.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic0.Image = CType(resources.GetObject("pic0.Image"), System.Drawing.Image)
        Me.pic0.Location = New System.Drawing.Point(20, 24)
        Me.pic0.Name = "pic0"
        Me.pic0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic0.Size = New System.Drawing.Size(32, 32)
        Me.pic0.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pic0.TabIndex = 62
        Me.pic0.TabStop = False
        '
        'txtHours0
        '
        Me.txtHours0.AutoFocus = False
        Me.txtHours0.BackColor = System.Drawing.Color.Ivory
        Me.txtHours0.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtHours0.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHours0.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtHours0.ErrorForeColor = System.Drawing.Color.Red
        Me.txtHours0.HexLength = 0
        Me.txtHours0.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Dez
        Me.txtHours0.Location = New System.Drawing.Point(188, 86)
        Me.txtHours0.MaxLength = 3
        Me.txtHours0.MaxValue = 0
        Me.txtHours0.MinValue = 0
        Me.txtHours0.Name = "txtHours0"
        Me.txtHours0.SelLength = 0
        Me.txtHours0.SelStart = 0
        Me.txtHours0.ShortcutsEnabled = False
        Me.txtHours0.Size = New System.Drawing.Size(28, 20)
        Me.txtHours0.TabIndex = 3
        Me.txtHours0.ToolTipText = ""
        Me.txtHours0.TrimText = False
        '
        'optHours0
        '
        Me.optHours0.Location = New System.Drawing.Point(56, 88)
        Me.optHours0.Name = "optHours0"
        Me.optHours0.Size = New System.Drawing.Size(130, 17)
        Me.optHours0.TabIndex = 2
        Me.optHours0.TabStop = True
        Me.optHours0.Text = "optHours0"
        Me.optHours0.UseVisualStyleBackColor = True
        '
        'txtHhmm0
        '
        Me.txtHhmm0.AutoFocus = False
        Me.txtHhmm0.BackColor = System.Drawing.Color.Ivory
        Me.txtHhmm0.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtHhmm0.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHhmm0.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtHhmm0.ErrorForeColor = System.Drawing.Color.Red
        Me.txtHhmm0.HexLength = 0
        Me.txtHhmm0.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Time
        Me.txtHhmm0.Location = New System.Drawing.Point(188, 64)
        Me.txtHhmm0.MaxLength = 5
        Me.txtHhmm0.MaxValue = 0
        Me.txtHhmm0.MinValue = 0
        Me.txtHhmm0.Name = "txtHhmm0"
        Me.txtHhmm0.SelLength = 0
        Me.txtHhmm0.SelStart = 0
        Me.txtHhmm0.ShortcutsEnabled = False
        Me.txtHhmm0.Size = New System.Drawing.Size(44, 20)
        Me.txtHhmm0.TabIndex = 1
        Me.txtHhmm0.ToolTipText = ""
        Me.txtHhmm0.TrimText = False
        '
        'tabSTyp1
        '
        Me.tabSTyp1.Controls.Add(Me.frmX1)
        Me.tabSTyp1.Location = New System.Drawing.Point(4, 22)
        Me.tabSTyp1.Name = "tabSTyp1"
        Me.tabSTyp1.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSTyp1.Size = New System.Drawing.Size(356, 258)
        Me.tabSTyp1.TabIndex = 1
        Me.tabSTyp1.Text = "tabSTyp1"
        Me.tabSTyp1.UseVisualStyleBackColor = True
        '
        'frmX1
        '
        Me.frmX1.Controls.Add(Me.Line10)
        Me.frmX1.Controls.Add(Me.Line11)
        Me.frmX1.Controls.Add(Me.chkWriteValid1)
        Me.frmX1.Controls.Add(Me.chkAccess1)
        Me.frmX1.Controls.Add(Me.optValidTo1)
        Me.frmX1.Controls.Add(Me.txtDays1)
        Me.frmX1.Controls.Add(Me.optDays1)
        Me.frmX1.Controls.Add(Me.optHhmm1)
        Me.frmX1.Controls.Add(Me.pic1)
        Me.frmX1.Controls.Add(Me.txtHours1)
        Me.frmX1.Controls.Add(Me.optHours1)
        Me.frmX1.Controls.Add(Me.txtHhmm1)
        Me.frmX1.Location = New System.Drawing.Point(8, 8)
        Me.frmX1.Name = "frmX1"
        Me.frmX1.Size = New System.Drawing.Size(340, 242)
        Me.frmX1.TabIndex = 0
        Me.frmX1.TabStop = False
        Me.frmX1.Text = "frmX1"
        '
        'Line10
        '
        Me.Line10.BackColor = System.Drawing.Color.DimGray
        Me.Line10.Location = New System.Drawing.Point(19, 156)
        Me.Line10.Name = "Line10"
        Me.Line10.Size = New System.Drawing.Size(300, 1)
        Me.Line10.TabIndex = 6
        '
        'Line11
        '
        Me.Line11.BackColor = System.Drawing.Color.White
        Me.Line11.Location = New System.Drawing.Point(20, 157)
        Me.Line11.Name = "Line11"
        Me.Line11.Size = New System.Drawing.Size(300, 1)
        Me.Line11.TabIndex = 7
        '
        'chkWriteValid1
        '
        Me.chkWriteValid1.Location = New System.Drawing.Point(58, 172)
        Me.chkWriteValid1.Name = "chkWriteValid1"
        Me.chkWriteValid1.Size = New System.Drawing.Size(272, 17)
        Me.chkWriteValid1.TabIndex = 8
        Me.chkWriteValid1.Text = "chkWriteValid1"
        Me.chkWriteValid1.UseVisualStyleBackColor = True
        '
        'chkAccess1
        '
        Me.chkAccess1.Location = New System.Drawing.Point(58, 192)
        Me.chkAccess1.Name = "chkAccess1"
        Me.chkAccess1.Size = New System.Drawing.Size(272, 32)
        Me.chkAccess1.TabIndex = 9
        Me.chkAccess1.Text = "chkAccess1"
        Me.chkAccess1.UseVisualStyleBackColor = True
        '
        'optValidTo1
        '
        Me.optValidTo1.Location = New System.Drawing.Point(58, 132)
        Me.optValidTo1.Name = "optValidTo1"
        Me.optValidTo1.Size = New System.Drawing.Size(272, 17)
        Me.optValidTo1.TabIndex = 6
        Me.optValidTo1.TabStop = True
        Me.optValidTo1.Text = "optValidTo1"
        Me.optValidTo1.UseVisualStyleBackColor = True
        '
        'txtDays1
        '
        Me.txtDays1.AutoFocus = False
        Me.txtDays1.BackColor = System.Drawing.Color.Ivory
        Me.txtDays1.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDays1.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDays1.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDays1.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDays1.HexLength = 0
        Me.txtDays1.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Dez
        Me.txtDays1.Location = New System.Drawing.Point(190, 110)
        Me.txtDays1.MaxLength = 3
        Me.txtDays1.MaxValue = 0
        Me.txtDays1.MinValue = 0
        Me.txtDays1.Name = "txtDays1"
        Me.txtDays1.SelLength = 0
        Me.txtDays1.SelStart = 0
        Me.txtDays1.ShortcutsEnabled = False
        Me.txtDays1.Size = New System.Drawing.Size(28, 20)
        Me.txtDays1.TabIndex = 5
        Me.txtDays1.ToolTipText = ""
        Me.txtDays1.TrimText = False
        '
        'optDays1
        '
        Me.optDays1.Location = New System.Drawing.Point(58, 110)
        Me.optDays1.Name = "optDays1"
        Me.optDays1.Size = New System.Drawing.Size(130, 17)
        Me.optDays1.TabIndex = 4
        Me.optDays1.TabStop = True
        Me.optDays1.Text = "optDays1"
        Me.optDays1.UseVisualStyleBackColor = True
        '
        'optHhmm1
        '
        Me.optHhmm1.Location = New System.Drawing.Point(58, 66)
        Me.optHhmm1.Name = "optHhmm1"
        Me.optHhmm1.Size = New System.Drawing.Size(130, 17)
        Me.optHhmm1.TabIndex = 0
        Me.optHhmm1.TabStop = True
        Me.optHhmm1.Text = "optHhmm1"
        Me.optHhmm1.UseVisualStyleBackColor = True
        '
        'pic1
        '
        Me.pic1.BackColor = System.Drawing.Color.Transparent
        Me.pic1.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic1.Image = CType(resources.GetObject("pic1.Image"), System.Drawing.Image)
        Me.pic1.Location = New System.Drawing.Point(20, 24)
        Me.pic1.Name = "pic1"
        Me.pic1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic1.Size = New System.Drawing.Size(32, 32)
        Me.pic1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pic1.TabIndex = 62
        Me.pic1.TabStop = False
        '
        'txtHours1
        '
        Me.txtHours1.AutoFocus = False
        Me.txtHours1.BackColor = System.Drawing.Color.Ivory
        Me.txtHours1.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtHours1.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHours1.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtHours1.ErrorForeColor = System.Drawing.Color.Red
        Me.txtHours1.HexLength = 0
        Me.txtHours1.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Dez
        Me.txtHours1.Location = New System.Drawing.Point(190, 86)
        Me.txtHours1.MaxLength = 3
        Me.txtHours1.MaxValue = 0
        Me.txtHours1.MinValue = 0
        Me.txtHours1.Name = "txtHours1"
        Me.txtHours1.SelLength = 0
        Me.txtHours1.SelStart = 0
        Me.txtHours1.ShortcutsEnabled = False
        Me.txtHours1.Size = New System.Drawing.Size(28, 20)
        Me.txtHours1.TabIndex = 3
        Me.txtHours1.ToolTipText = ""
        Me.txtHours1.TrimText = False
        '
        'optHours1
        '
        Me.optHours1.Location = New System.Drawing.Point(58, 88)
        Me.optHours1.Name = "optHours1"
        Me.optHours1.Size = New System.Drawing.Size(130, 17)
        Me.optHours1.TabIndex = 2
        Me.optHours1.TabStop = True
        Me.optHours1.Text = "optHours1"
        Me.optHours1.UseVisualStyleBackColor = True
        '
        'txtHhmm1
        '
        Me.txtHhmm1.AutoFocus = False
        Me.txtHhmm1.BackColor = System.Drawing.Color.Ivory
        Me.txtHhmm1.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtHhmm1.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHhmm1.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtHhmm1.ErrorForeColor = System.Drawing.Color.Red
        Me.txtHhmm1.HexLength = 0
        Me.txtHhmm1.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Time
        Me.txtHhmm1.Location = New System.Drawing.Point(190, 64)
        Me.txtHhmm1.MaxLength = 5
        Me.txtHhmm1.MaxValue = 0
        Me.txtHhmm1.MinValue = 0
        Me.txtHhmm1.Name = "txtHhmm1"
        Me.txtHhmm1.SelLength = 0
        Me.txtHhmm1.SelStart = 0
        Me.txtHhmm1.ShortcutsEnabled = False
        Me.txtHhmm1.Size = New System.Drawing.Size(44, 20)
        Me.txtHhmm1.TabIndex = 1
        Me.txtHhmm1.ToolTipText = ""
        Me.txtHhmm1.TrimText = False
        '
        'tabSTyp2
        '
        Me.tabSTyp2.Controls.Add(Me.frmX2)
        Me.tabSTyp2.Location = New System.Drawing.Point(4, 22)
        Me.tabSTyp2.Name = "tabSTyp2"
        Me.tabSTyp2.Size = New System.Drawing.Size(356, 258)
        Me.tabSTyp2.TabIndex = 2
        Me.tabSTyp2.Text = "tabSTyp2"
        Me.tabSTyp2.UseVisualStyleBackColor = True
        '
        'frmX2
        '
        Me.frmX2.Controls.Add(Me.Line20)
        Me.frmX2.Controls.Add(Me.Line21)
        Me.frmX2.Controls.Add(Me.chkWriteValid2)
        Me.frmX2.Controls.Add(Me.chkAccess2)
        Me.frmX2.Controls.Add(Me.optValidTo2)
        Me.frmX2.Controls.Add(Me.txtDays2)
        Me.frmX2.Controls.Add(Me.optDays2)
        Me.frmX2.Controls.Add(Me.optHhmm2)
        Me.frmX2.Controls.Add(Me.pic2)
        Me.frmX2.Controls.Add(Me.txtHours2)
        Me.frmX2.Controls.Add(Me.optHours2)
        Me.frmX2.Controls.Add(Me.txtHhmm2)
        Me.frmX2.Location = New System.Drawing.Point(8, 8)
        Me.frmX2.Name = "frmX2"
        Me.frmX2.Size = New System.Drawing.Size(340, 242)
        Me.frmX2.TabIndex = 0
        Me.frmX2.TabStop = False
        Me.frmX2.Text = "frmX2"
        '
        'Line20
        '
        Me.Line20.BackColor = System.Drawing.Color.DimGray
        Me.Line20.Location = New System.Drawing.Point(19, 156)
        Me.Line20.Name = "Line20"
        Me.Line20.Size = New System.Drawing.Size(300, 1)
        Me.Line20.TabIndex = 7
        '
        'Line21
        '
        Me.Line21.BackColor = System.Drawing.Color.White
        Me.Line21.Location = New System.Drawing.Point(20, 157)
        Me.Line21.Name = "Line21"
        Me.Line21.Size = New System.Drawing.Size(300, 1)
        Me.Line21.TabIndex = 8
        '
        'chkWriteValid2
        '
        Me.chkWriteValid2.Location = New System.Drawing.Point(60, 172)
        Me.chkWriteValid2.Name = "chkWriteValid2"
        Me.chkWriteValid2.Size = New System.Drawing.Size(272, 17)
        Me.chkWriteValid2.TabIndex = 9
        Me.chkWriteValid2.Text = "chkWriteValid2"
        Me.chkWriteValid2.UseVisualStyleBackColor = True
        '
        'chkAccess2
        '
        Me.chkAccess2.Location = New System.Drawing.Point(60, 192)
        Me.chkAccess2.Name = "chkAccess2"
        Me.chkAccess2.Size = New System.Drawing.Size(272, 32)
        Me.chkAccess2.TabIndex = 10
        Me.chkAccess2.Text = "chkAccess2"
        Me.chkAccess2.UseVisualStyleBackColor = True
        '
        'optValidTo2
        '
        Me.optValidTo2.Location = New System.Drawing.Point(60, 132)
        Me.optValidTo2.Name = "optValidTo2"
        Me.optValidTo2.Size = New System.Drawing.Size(272, 17)
        Me.optValidTo2.TabIndex = 6
        Me.optValidTo2.TabStop = True
        Me.optValidTo2.Text = "optValidTo2"
        Me.optValidTo2.UseVisualStyleBackColor = True
        '
        'txtDays2
        '
        Me.txtDays2.AutoFocus = False
        Me.txtDays2.BackColor = System.Drawing.Color.Ivory
        Me.txtDays2.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDays2.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDays2.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDays2.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDays2.HexLength = 0
        Me.txtDays2.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Dez
        Me.txtDays2.Location = New System.Drawing.Point(192, 110)
        Me.txtDays2.MaxLength = 3
        Me.txtDays2.MaxValue = 0
        Me.txtDays2.MinValue = 0
        Me.txtDays2.Name = "txtDays2"
        Me.txtDays2.SelLength = 0
        Me.txtDays2.SelStart = 0
        Me.txtDays2.ShortcutsEnabled = False
        Me.txtDays2.Size = New System.Drawing.Size(28, 20)
        Me.txtDays2.TabIndex = 5
        Me.txtDays2.ToolTipText = ""
        Me.txtDays2.TrimText = False
        '
        'optDays2
        '
        Me.optDays2.Location = New System.Drawing.Point(60, 110)
        Me.optDays2.Name = "optDays2"
        Me.optDays2.Size = New System.Drawing.Size(130, 17)
        Me.optDays2.TabIndex = 4
        Me.optDays2.TabStop = True
        Me.optDays2.Text = "optDays2"
        Me.optDays2.UseVisualStyleBackColor = True
        '
        'optHhmm2
        '
        Me.optHhmm2.Location = New System.Drawing.Point(60, 66)
        Me.optHhmm2.Name = "optHhmm2"
        Me.optHhmm2.Size = New System.Drawing.Size(130, 17)
        Me.optHhmm2.TabIndex = 0
        Me.optHhmm2.TabStop = True
        Me.optHhmm2.Text = "optHhmm2"
        Me.optHhmm2.UseVisualStyleBackColor = True
        '
        'pic2
        '
        Me.pic2.BackColor = System.Drawing.Color.Transparent
        Me.pic2.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic2.Image = CType(resources.GetObject("pic2.Image"), System.Drawing.Image)
        Me.pic2.Location = New System.Drawing.Point(20, 24)
        Me.pic2.Name = "pic2"
        Me.pic2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic2.Size = New System.Drawing.Size(32, 32)
        Me.pic2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pic2.TabIndex = 62
        Me.pic2.TabStop = False
        '
        'txtHours2
        '
        Me.txtHours2.AutoFocus = False
        Me.txtHours2.BackColor = System.Drawing.Color.Ivory
        Me.txtHours2.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtHours2.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHours2.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtHours2.ErrorForeColor = System.Drawing.Color.Red
        Me.txtHours2.HexLength = 0
        Me.txtHours2.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Dez
        Me.txtHours2.Location = New System.Drawing.Point(192, 86)
        Me.txtHours2.MaxLength = 3
        Me.txtHours2.MaxValue = 0
        Me.txtHours2.MinValue = 0
        Me.txtHours2.Name = "txtHours2"
        Me.txtHours2.SelLength = 0
        Me.txtHours2.SelStart = 0
        Me.txtHours2.ShortcutsEnabled = False
        Me.txtHours2.Size = New System.Drawing.Size(28, 20)
        Me.txtHours2.TabIndex = 3
        Me.txtHours2.ToolTipText = ""
        Me.txtHours2.TrimText = False
        '
        'optHours2
        '
        Me.optHours2.Location = New System.Drawing.Point(60, 88)
        Me.optHours2.Name = "optHours2"
        Me.optHours2.Size = New System.Drawing.Size(130, 17)
        Me.optHours2.TabIndex = 2
        Me.optHours2.TabStop = True
        Me.optHours2.Text = "optHours2"
        Me.optHours2.UseVisualStyleBackColor = True
        '
        'txtHhmm2
        '
        Me.txtHhmm2.AutoFocus = False
        Me.txtHhmm2.BackColor = System.Drawing.Color.Ivory
        Me.txtHhmm2.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtHhmm2.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHhmm2.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtHhmm2.ErrorForeColor = System.Drawing.Color.Red
        Me.txtHhmm2.HexLength = 0
        Me.txtHhmm2.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Time
        Me.txtHhmm2.Location = New System.Drawing.Point(192, 64)
        Me.txtHhmm2.MaxLength = 5
        Me.txtHhmm2.MaxValue = 0
        Me.txtHhmm2.MinValue = 0
        Me.txtHhmm2.Name = "txtHhmm2"
        Me.txtHhmm2.SelLength = 0
        Me.txtHhmm2.SelStart = 0
        Me.txtHhmm2.ShortcutsEnabled = False
        Me.txtHhmm2.Size = New System.Drawing.Size(44, 20)
        Me.txtHhmm2.TabIndex = 1
        Me.txtHhmm2.ToolTipText = ""
        Me.txtHhmm2.TrimText = False
        '
        'tabSTyp3
        '
        Me.tabSTyp3.Controls.Add(Me.frmX3)
        Me.tabSTyp3.Location = New System.Drawing.Point(4, 22)
        Me.tabSTyp3.Name = "tabSTyp3"
        Me.tabSTyp3.Size = New System.Drawing.Size(356, 258)
        Me.tabSTyp3.TabIndex = 3
        Me.tabSTyp3.Text = "tabSTyp3"
        Me.tabSTyp3.UseVisualStyleBackColor = True
        '
        'frmX3
        '
        Me.frmX3.Controls.Add(Me.Line30)
        Me.frmX3.Controls.Add(Me.Line31)
        Me.frmX3.Controls.Add(Me.chkWriteValid3)
        Me.frmX3.Controls.Add(Me.chkAccess3)
        Me.frmX3.Controls.Add(Me.optValidTo3)
        Me.frmX3.Controls.Add(Me.txtDays3)
        Me.frmX3.Controls.Add(Me.optDays3)
        Me.frmX3.Controls.Add(Me.optHhmm3)
        Me.frmX3.Controls.Add(Me.pic3)
        Me.frmX3.Controls.Add(Me.txtHours3)
        Me.frmX3.Controls.Add(Me.optHours3)
        Me.frmX3.Controls.Add(Me.txtHhmm3)
        Me.frmX3.Location = New System.Drawing.Point(8, 8)
        Me.frmX3.Name = "frmX3"
        Me.frmX3.Size = New System.Drawing.Size(340, 242)
        Me.frmX3.TabIndex = 0
        Me.frmX3.TabStop = False
        Me.frmX3.Text = "frmX3"
        '
        'Line30
        '
        Me.Line30.BackColor = System.Drawing.Color.DimGray
        Me.Line30.Location = New System.Drawing.Point(19, 156)
        Me.Line30.Name = "Line30"
        Me.Line30.Size = New System.Drawing.Size(300, 1)
        Me.Line30.TabIndex = 7
        '
        'Line31
        '
        Me.Line31.BackColor = System.Drawing.Color.White
        Me.Line31.Location = New System.Drawing.Point(20, 157)
        Me.Line31.Name = "Line31"
        Me.Line31.Size = New System.Drawing.Size(300, 1)
        Me.Line31.TabIndex = 8
        '
        'chkWriteValid3
        '
        Me.chkWriteValid3.Location = New System.Drawing.Point(62, 172)
        Me.chkWriteValid3.Name = "chkWriteValid3"
        Me.chkWriteValid3.Size = New System.Drawing.Size(272, 17)
        Me.chkWriteValid3.TabIndex = 9
        Me.chkWriteValid3.Text = "chkWriteValid3"
        Me.chkWriteValid3.UseVisualStyleBackColor = True
        '
        'chkAccess3
        '
        Me.chkAccess3.Location = New System.Drawing.Point(62, 192)
        Me.chkAccess3.Name = "chkAccess3"
        Me.chkAccess3.Size = New System.Drawing.Size(272, 32)
        Me.chkAccess3.TabIndex = 10
        Me.chkAccess3.Text = "chkAccess3"
        Me.chkAccess3.UseVisualStyleBackColor = True
        '
        'optValidTo3
        '
        Me.optValidTo3.Location = New System.Drawing.Point(62, 132)
        Me.optValidTo3.Name = "optValidTo3"
        Me.optValidTo3.Size = New System.Drawing.Size(272, 17)
        Me.optValidTo3.TabIndex = 6
        Me.optValidTo3.TabStop = True
        Me.optValidTo3.Text = "optValidTo3"
        Me.optValidTo3.UseVisualStyleBackColor = True
        '
        'txtDays3
        '
        Me.txtDays3.AutoFocus = False
        Me.txtDays3.BackColor = System.Drawing.Color.Ivory
        Me.txtDays3.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDays3.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDays3.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDays3.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDays3.HexLength = 0
        Me.txtDays3.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Dez
        Me.txtDays3.Location = New System.Drawing.Point(194, 110)
        Me.txtDays3.MaxLength = 3
        Me.txtDays3.MaxValue = 0
        Me.txtDays3.MinValue = 0
        Me.txtDays3.Name = "txtDays3"
        Me.txtDays3.SelLength = 0
        Me.txtDays3.SelStart = 0
        Me.txtDays3.ShortcutsEnabled = False
        Me.txtDays3.Size = New System.Drawing.Size(28, 20)
        Me.txtDays3.TabIndex = 5
        Me.txtDays3.ToolTipText = ""
        Me.txtDays3.TrimText = False
        '
        'optDays3
        '
        Me.optDays3.Location = New System.Drawing.Point(62, 110)
        Me.optDays3.Name = "optDays3"
        Me.optDays3.Size = New System.Drawing.Size(130, 17)
        Me.optDays3.TabIndex = 4
        Me.optDays3.TabStop = True
        Me.optDays3.Text = "optDays3"
        Me.optDays3.UseVisualStyleBackColor = True
        '
        'optHhmm3
        '
        Me.optHhmm3.Location = New System.Drawing.Point(62, 66)
        Me.optHhmm3.Name = "optHhmm3"
        Me.optHhmm3.Size = New System.Drawing.Size(130, 17)
        Me.optHhmm3.TabIndex = 0
        Me.optHhmm3.TabStop = True
        Me.optHhmm3.Text = "optHhmm3"
        Me.optHhmm3.UseVisualStyleBackColor = True
        '
        'pic3
        '
        Me.pic3.BackColor = System.Drawing.Color.Transparent
        Me.pic3.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic3.Image = CType(resources.GetObject("pic3.Image"), System.Drawing.Image)
        Me.pic3.Location = New System.Drawing.Point(20, 24)
        Me.pic3.Name = "pic3"
        Me.pic3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic3.Size = New System.Drawing.Size(32, 32)
        Me.pic3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pic3.TabIndex = 62
        Me.pic3.TabStop = False
        '
        'txtHours3
        '
        Me.txtHours3.AutoFocus = False
        Me.txtHours3.BackColor = System.Drawing.Color.Ivory
        Me.txtHours3.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtHours3.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHours3.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtHours3.ErrorForeColor = System.Drawing.Color.Red
        Me.txtHours3.HexLength = 0
        Me.txtHours3.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Dez
        Me.txtHours3.Location = New System.Drawing.Point(194, 86)
        Me.txtHours3.MaxLength = 3
        Me.txtHours3.MaxValue = 0
        Me.txtHours3.MinValue = 0
        Me.txtHours3.Name = "txtHours3"
        Me.txtHours3.SelLength = 0
        Me.txtHours3.SelStart = 0
        Me.txtHours3.ShortcutsEnabled = False
        Me.txtHours3.Size = New System.Drawing.Size(28, 20)
        Me.txtHours3.TabIndex = 3
        Me.txtHours3.ToolTipText = ""
        Me.txtHours3.TrimText = False
        '
        'optHours3
        '
        Me.optHours3.Location = New System.Drawing.Point(62, 88)
        Me.optHours3.Name = "optHours3"
        Me.optHours3.Size = New System.Drawing.Size(130, 17)
        Me.optHours3.TabIndex = 2
        Me.optHours3.TabStop = True
        Me.optHours3.Text = "optHours3"
        Me.optHours3.UseVisualStyleBackColor = True
        '
        'txtHhmm3
        '
        Me.txtHhmm3.AutoFocus = False
        Me.txtHhmm3.BackColor = System.Drawing.Color.Ivory
        Me.txtHhmm3.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtHhmm3.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHhmm3.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtHhmm3.ErrorForeColor = System.Drawing.Color.Red
        Me.txtHhmm3.HexLength = 0
        Me.txtHhmm3.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Time
        Me.txtHhmm3.Location = New System.Drawing.Point(194, 64)
        Me.txtHhmm3.MaxLength = 5
        Me.txtHhmm3.MaxValue = 0
        Me.txtHhmm3.MinValue = 0
        Me.txtHhmm3.Name = "txtHhmm3"
        Me.txtHhmm3.SelLength = 0
        Me.txtHhmm3.SelStart = 0
        Me.txtHhmm3.ShortcutsEnabled = False
        Me.txtHhmm3.Size = New System.Drawing.Size(44, 20)
        Me.txtHhmm3.TabIndex = 1
        Me.txtHhmm3.ToolTipText = ""
        Me.txtHhmm3.TrimText = False
        '
        'tabSTyp4
        '
        Me.tabSTyp4.Controls.Add(Me.frmX4)
        Me.tabSTyp4.Location = New System.Drawing.Point(4, 22)
        Me.tabSTyp4.Name = "tabSTyp4"
        Me.tabSTyp4.Size = New System.Drawing.Size(356, 258)
        Me.tabSTyp4.TabIndex = 4
        Me.tabSTyp4.Text = "tabSTyp4"
        Me.tabSTyp4.UseVisualStyleBackColor = True
        '
        'frmX4
        '
        Me.frmX4.Controls.Add(Me.Line40)
        Me.frmX4.Controls.Add(Me.Line41)
        Me.frmX4.Controls.Add(Me.chkWriteValid4)
        Me.frmX4.Controls.Add(Me.chkAccess4)
        Me.frmX4.Controls.Add(Me.optValidTo4)
        Me.frmX4.Controls.Add(Me.txtDays4)
        Me.frmX4.Controls.Add(Me.optDays4)
        Me.frmX4.Controls.Add(Me.optHhmm4)
        Me.frmX4.Controls.Add(Me.pic4)
        Me.frmX4.Controls.Add(Me.txtHours4)
        Me.frmX4.Controls.Add(Me.optHours4)
        Me.frmX4.Controls.Add(Me.txtHhmm4)
        Me.frmX4.Location = New System.Drawing.Point(8, 8)
        Me.frmX4.Name = "frmX4"
        Me.frmX4.Size = New System.Drawing.Size(340, 242)
        Me.frmX4.TabIndex = 0
        Me.frmX4.TabStop = False
        Me.frmX4.Text = "frmX4"
        '
        'Line40
        '
        Me.Line40.BackColor = System.Drawing.Color.DimGray
        Me.Line40.Location = New System.Drawing.Point(19, 156)
        Me.Line40.Name = "Line40"
        Me.Line40.Size = New System.Drawing.Size(300, 1)
        Me.Line40.TabIndex = 7
        '
        'Line41
        '
        Me.Line41.BackColor = System.Drawing.Color.White
        Me.Line41.Location = New System.Drawing.Point(20, 157)
        Me.Line41.Name = "Line41"
        Me.Line41.Size = New System.Drawing.Size(300, 1)
        Me.Line41.TabIndex = 8
        '
        'chkWriteValid4
        '
        Me.chkWriteValid4.Location = New System.Drawing.Point(64, 172)
        Me.chkWriteValid4.Name = "chkWriteValid4"
        Me.chkWriteValid4.Size = New System.Drawing.Size(272, 17)
        Me.chkWriteValid4.TabIndex = 9
        Me.chkWriteValid4.Text = "chkWriteValid4"
        Me.chkWriteValid4.UseVisualStyleBackColor = True
        '
        'chkAccess4
        '
        Me.chkAccess4.Location = New System.Drawing.Point(64, 192)
        Me.chkAccess4.Name = "chkAccess4"
        Me.chkAccess4.Size = New System.Drawing.Size(272, 32)
        Me.chkAccess4.TabIndex = 10
        Me.chkAccess4.Text = "chkAccess4"
        Me.chkAccess4.UseVisualStyleBackColor = True
        '
        'optValidTo4
        '
        Me.optValidTo4.Location = New System.Drawing.Point(64, 132)
        Me.optValidTo4.Name = "optValidTo4"
        Me.optValidTo4.Size = New System.Drawing.Size(272, 17)
        Me.optValidTo4.TabIndex = 6
        Me.optValidTo4.TabStop = True
        Me.optValidTo4.Text = "optValidTo4"
        Me.optValidTo4.UseVisualStyleBackColor = True
        '
        'txtDays4
        '
        Me.txtDays4.AutoFocus = False
        Me.txtDays4.BackColor = System.Drawing.Color.Ivory
        Me.txtDays4.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDays4.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDays4.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDays4.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDays4.HexLength = 0
        Me.txtDays4.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Dez
        Me.txtDays4.Location = New System.Drawing.Point(196, 110)
        Me.txtDays4.MaxLength = 3
        Me.txtDays4.MaxValue = 0
        Me.txtDays4.MinValue = 0
        Me.txtDays4.Name = "txtDays4"
        Me.txtDays4.SelLength = 0
        Me.txtDays4.SelStart = 0
        Me.txtDays4.ShortcutsEnabled = False
        Me.txtDays4.Size = New System.Drawing.Size(28, 20)
        Me.txtDays4.TabIndex = 5
        Me.txtDays4.ToolTipText = ""
        Me.txtDays4.TrimText = False
        '
        'optDays4
        '
        Me.optDays4.Location = New System.Drawing.Point(64, 110)
        Me.optDays4.Name = "optDays4"
        Me.optDays4.Size = New System.Drawing.Size(130, 17)
        Me.optDays4.TabIndex = 4
        Me.optDays4.TabStop = True
        Me.optDays4.Text = "optDays4"
        Me.optDays4.UseVisualStyleBackColor = True
        '
        'optHhmm4
        '
        Me.optHhmm4.Location = New System.Drawing.Point(64, 66)
        Me.optHhmm4.Name = "optHhmm4"
        Me.optHhmm4.Size = New System.Drawing.Size(130, 17)
        Me.optHhmm4.TabIndex = 0
        Me.optHhmm4.TabStop = True
        Me.optHhmm4.Text = "optHhmm4"
        Me.optHhmm4.UseVisualStyleBackColor = True
        '
        'pic4
        '
        Me.pic4.BackColor = System.Drawing.Color.Transparent
        Me.pic4.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic4.Image = CType(resources.GetObject("pic4.Image"), System.Drawing.Image)
        Me.pic4.Location = New System.Drawing.Point(20, 24)
        Me.pic4.Name = "pic4"
        Me.pic4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic4.Size = New System.Drawing.Size(32, 32)
        Me.pic4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pic4.TabIndex = 62
        Me.pic4.TabStop = False
        '
        'txtHours4
        '
        Me.txtHours4.AutoFocus = False
        Me.txtHours4.BackColor = System.Drawing.Color.Ivory
        Me.txtHours4.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtHours4.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHours4.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtHours4.ErrorForeColor = System.Drawing.Color.Red
        Me.txtHours4.HexLength = 0
        Me.txtHours4.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Dez
        Me.txtHours4.Location = New System.Drawing.Point(196, 86)
        Me.txtHours4.MaxLength = 3
        Me.txtHours4.MaxValue = 0
        Me.txtHours4.MinValue = 0
        Me.txtHours4.Name = "txtHours4"
        Me.txtHours4.SelLength = 0
        Me.txtHours4.SelStart = 0
        Me.txtHours4.ShortcutsEnabled = False
        Me.txtHours4.Size = New System.Drawing.Size(28, 20)
        Me.txtHours4.TabIndex = 3
        Me.txtHours4.ToolTipText = ""
        Me.txtHours4.TrimText = False
        '
        'optHours4
        '
        Me.optHours4.Location = New System.Drawing.Point(64, 88)
        Me.optHours4.Name = "optHours4"
        Me.optHours4.Size = New System.Drawing.Size(130, 17)
        Me.optHours4.TabIndex = 2
        Me.optHours4.TabStop = True
        Me.optHours4.Text = "optHours4"
        Me.optHours4.UseVisualStyleBackColor = True
        '
        'txtHhmm4
        '
        Me.txtHhmm4.AutoFocus = False
        Me.txtHhmm4.BackColor = System.Drawing.Color.Ivory
        Me.txtHhmm4.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtHhmm4.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHhmm4.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtHhmm4.ErrorForeColor = System.Drawing.Color.Red
        Me.txtHhmm4.HexLength = 0
        Me.txtHhmm4.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Time
        Me.txtHhmm4.Location = New System.Drawing.Point(196, 64)
        Me.txtHhmm4.MaxLength = 5
        Me.txtHhmm4.MaxValue = 0
        Me.txtHhmm4.MinValue = 0
        Me.txtHhmm4.Name = "txtHhmm4"
        Me.txtHhmm4.SelLength = 0
        Me.txtHhmm4.SelStart = 0
        Me.txtHhmm4.ShortcutsEnabled = False
        Me.txtHhmm4.Size = New System.Drawing.Size(44, 20)
        Me.txtHhmm4.TabIndex = 1
        Me.txtHhmm4.ToolTipText = ""
        Me.txtHhmm4.TrimText = False
        '
        'cmdWrite
        '
        Me.cmdWrite.Location = New System.Drawing.Point(196, 312)
        Me.cmdWrite.Name = "cmdWrite"
        Me.cmdWrite.Size = New System.Drawing.Size(158, 38)
        Me.cmdWrite.TabIndex = 2
        Me.cmdWrite.Text = "cmdWrite"
        Me.cmdWrite.UseVisualStyleBackColor = True
        '
        'cmdRead
        '
        Me.cmdRead.Location = New System.Drawing.Point(28, 312)
        Me.cmdRead.Name = "cmdRead"
        Me.cmdRead.Size = New System.Drawing.Size(158, 38)
        Me.cmdRead.TabIndex = 1
        Me.cmdRead.Text = "cmdRead"
        Me.cmdRead.UseVisualStyleBackColor = True
        '
        'validconfig2F
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(381, 395)
        Me.Controls.Add(Me.cmdWrite)
        Me.Controls.Add(Me.cmdRead)
        Me.Controls.Add(Me.tabSTyp)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdEsc)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "validconfig2F"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "validconfig2F"
        Me.tabSTyp.ResumeLayout(False)
        Me.tabSTyp0.ResumeLayout(False)
        Me.frmX0.ResumeLayout(False)
        Me.frmX0.PerformLayout()
        CType(Me.pic0, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSTyp1.ResumeLayout(False)
        Me.frmX1.ResumeLayout(False)
        Me.frmX1.PerformLayout()
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSTyp2.ResumeLayout(False)
        Me.frmX2.ResumeLayout(False)
        Me.frmX2.PerformLayout()
        CType(Me.pic2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSTyp3.ResumeLayout(False)
        Me.frmX3.ResumeLayout(False)
        Me.frmX3.PerformLayout()
        CType(Me.pic3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSTyp4.ResumeLayout(False)
        Me.frmX4.ResumeLayout(False)
        Me.frmX4.PerformLayout()
        CType(Me.pic4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents cmdEsc As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tabSTyp As System.Windows.Forms.TabControl
    Friend WithEvents tabSTyp0 As System.Windows.Forms.TabPage
    Friend WithEvents tabSTyp1 As System.Windows.Forms.TabPage
    Friend WithEvents tabSTyp2 As System.Windows.Forms.TabPage
    Friend WithEvents tabSTyp3 As System.Windows.Forms.TabPage
    Friend WithEvents tabSTyp4 As System.Windows.Forms.TabPage
    Friend WithEvents cmdWrite As System.Windows.Forms.Button
    Friend WithEvents cmdRead As System.Windows.Forms.Button
    Private WithEvents frmX0 As System.Windows.Forms.GroupBox
    Friend WithEvents chkWriteValid0 As System.Windows.Forms.CheckBox
    Friend WithEvents chkAccess0 As System.Windows.Forms.CheckBox
    Friend WithEvents optValidTo0 As System.Windows.Forms.RadioButton
    Friend WithEvents txtDays0 As skctrl4.ctrl_txt
    Friend WithEvents optDays0 As System.Windows.Forms.RadioButton
    Friend WithEvents optHhmm0 As System.Windows.Forms.RadioButton
    Public WithEvents pic0 As System.Windows.Forms.PictureBox
    Friend WithEvents txtHours0 As skctrl4.ctrl_txt
    Friend WithEvents optHours0 As System.Windows.Forms.RadioButton
    Friend WithEvents txtHhmm0 As skctrl4.ctrl_txt
    Private WithEvents frmX1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkWriteValid1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkAccess1 As System.Windows.Forms.CheckBox
    Friend WithEvents optValidTo1 As System.Windows.Forms.RadioButton
    Friend WithEvents txtDays1 As skctrl4.ctrl_txt
    Friend WithEvents optDays1 As System.Windows.Forms.RadioButton
    Friend WithEvents optHhmm1 As System.Windows.Forms.RadioButton
    Public WithEvents pic1 As System.Windows.Forms.PictureBox
    Friend WithEvents txtHours1 As skctrl4.ctrl_txt
    Friend WithEvents optHours1 As System.Windows.Forms.RadioButton
    Friend WithEvents txtHhmm1 As skctrl4.ctrl_txt
    Private WithEvents frmX2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkWriteValid2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkAccess2 As System.Windows.Forms.CheckBox
    Friend WithEvents optValidTo2 As System.Windows.Forms.RadioButton
    Friend WithEvents txtDays2 As skctrl4.ctrl_txt
    Friend WithEvents optDays2 As System.Windows.Forms.RadioButton
    Friend WithEvents optHhmm2 As System.Windows.Forms.RadioButton
    Public WithEvents pic2 As System.Windows.Forms.PictureBox
    Friend WithEvents txtHours2 As skctrl4.ctrl_txt
    Friend WithEvents optHours2 As System.Windows.Forms.RadioButton
    Friend WithEvents txtHhmm2 As skctrl4.ctrl_txt
    Private WithEvents frmX3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkWriteValid3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkAccess3 As System.Windows.Forms.CheckBox
    Friend WithEvents optValidTo3 As System.Windows.Forms.RadioButton
    Friend WithEvents txtDays3 As skctrl4.ctrl_txt
    Friend WithEvents optDays3 As System.Windows.Forms.RadioButton
    Friend WithEvents optHhmm3 As System.Windows.Forms.RadioButton
    Public WithEvents pic3 As System.Windows.Forms.PictureBox
    Friend WithEvents txtHours3 As skctrl4.ctrl_txt
    Friend WithEvents optHours3 As System.Windows.Forms.RadioButton
    Friend WithEvents txtHhmm3 As skctrl4.ctrl_txt
    Private WithEvents frmX4 As System.Windows.Forms.GroupBox
    Friend WithEvents chkWriteValid4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkAccess4 As System.Windows.Forms.CheckBox
    Friend WithEvents optValidTo4 As System.Windows.Forms.RadioButton
    Friend WithEvents txtDays4 As skctrl4.ctrl_txt
    Friend WithEvents optDays4 As System.Windows.Forms.RadioButton
    Friend WithEvents optHhmm4 As System.Windows.Forms.RadioButton
    Public WithEvents pic4 As System.Windows.Forms.PictureBox
    Friend WithEvents txtHours4 As skctrl4.ctrl_txt
    Friend WithEvents optHours4 As System.Windows.Forms.RadioButton
    Friend WithEvents txtHhmm4 As skctrl4.ctrl_txt
    Public WithEvents Line01 As System.Windows.Forms.Label
    Public WithEvents Line00 As System.Windows.Forms.Label
    Public WithEvents Line10 As System.Windows.Forms.Label
    Public WithEvents Line11 As System.Windows.Forms.Label
    Public WithEvents Line20 As System.Windows.Forms.Label
    Public WithEvents Line21 As System.Windows.Forms.Label
    Public WithEvents Line30 As System.Windows.Forms.Label
    Public WithEvents Line31 As System.Windows.Forms.Label
    Public WithEvents Line40 As System.Windows.Forms.Label
    Public WithEvents Line41 As System.Windows.Forms.Label
End Class
