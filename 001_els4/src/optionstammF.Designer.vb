<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class optionstammF
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents txtTimeBis As skctrl4.ctrl_txt
    Public WithEvents txtDateBis As skctrl4.ctrl_txt
    Public WithEvents _optStamm_8 As System.Windows.Forms.RadioButton
    Public WithEvents _optStamm_7 As System.Windows.Forms.RadioButton
    Public WithEvents _optStamm_6 As System.Windows.Forms.RadioButton
    Public WithEvents _optStamm_5 As System.Windows.Forms.RadioButton
    Public WithEvents _optStamm_4 As System.Windows.Forms.RadioButton
    Public WithEvents _optStamm_3 As System.Windows.Forms.RadioButton
    Public WithEvents _optStamm_2 As System.Windows.Forms.RadioButton
    Public WithEvents _optStamm_1 As System.Windows.Forms.RadioButton
    Public WithEvents cmdXX As System.Windows.Forms.Button
    Public WithEvents txtEdit As skctrl4.ctrl_txt
    Public WithEvents _optStamm_0 As System.Windows.Forms.RadioButton
    Public WithEvents _optStamm_9 As System.Windows.Forms.RadioButton
    Public WithEvents lblEdit As System.Windows.Forms.Label
    Public WithEvents frmOption As System.Windows.Forms.GroupBox
    Public WithEvents optStamm As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
    Public WithEvents lblTR3 As System.Windows.Forms.Label
    Public WithEvents txtTimeVon As skctrl4.ctrl_txt
    Public WithEvents txtDateVon As skctrl4.ctrl_txt
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(optionstammF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.frmOption = New System.Windows.Forms.GroupBox
        Me.lblTR3 = New System.Windows.Forms.Label
        Me.txtTimeVon = New skctrl4.ctrl_txt
        Me.txtDateVon = New skctrl4.ctrl_txt
        Me.txtTimeBis = New skctrl4.ctrl_txt
        Me.txtDateBis = New skctrl4.ctrl_txt
        Me._optStamm_8 = New System.Windows.Forms.RadioButton
        Me._optStamm_7 = New System.Windows.Forms.RadioButton
        Me._optStamm_6 = New System.Windows.Forms.RadioButton
        Me._optStamm_5 = New System.Windows.Forms.RadioButton
        Me._optStamm_4 = New System.Windows.Forms.RadioButton
        Me._optStamm_3 = New System.Windows.Forms.RadioButton
        Me._optStamm_2 = New System.Windows.Forms.RadioButton
        Me._optStamm_1 = New System.Windows.Forms.RadioButton
        Me.cmdXX = New System.Windows.Forms.Button
        Me.txtEdit = New skctrl4.ctrl_txt
        Me._optStamm_0 = New System.Windows.Forms.RadioButton
        Me._optStamm_9 = New System.Windows.Forms.RadioButton
        Me.lblEdit = New System.Windows.Forms.Label
        Me.optStamm = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
        Me.frmOption.SuspendLayout()
        CType(Me.optStamm, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(160, 304)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 0
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(50, 304)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'frmOption
        '
        Me.frmOption.BackColor = System.Drawing.SystemColors.Control
        Me.frmOption.Controls.Add(Me.lblTR3)
        Me.frmOption.Controls.Add(Me.txtTimeVon)
        Me.frmOption.Controls.Add(Me.txtDateVon)
        Me.frmOption.Controls.Add(Me.txtTimeBis)
        Me.frmOption.Controls.Add(Me.txtDateBis)
        Me.frmOption.Controls.Add(Me._optStamm_8)
        Me.frmOption.Controls.Add(Me._optStamm_7)
        Me.frmOption.Controls.Add(Me._optStamm_6)
        Me.frmOption.Controls.Add(Me._optStamm_5)
        Me.frmOption.Controls.Add(Me._optStamm_4)
        Me.frmOption.Controls.Add(Me._optStamm_3)
        Me.frmOption.Controls.Add(Me._optStamm_2)
        Me.frmOption.Controls.Add(Me._optStamm_1)
        Me.frmOption.Controls.Add(Me.cmdXX)
        Me.frmOption.Controls.Add(Me.txtEdit)
        Me.frmOption.Controls.Add(Me._optStamm_0)
        Me.frmOption.Controls.Add(Me._optStamm_9)
        Me.frmOption.Controls.Add(Me.lblEdit)
        Me.frmOption.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmOption.Location = New System.Drawing.Point(12, 14)
        Me.frmOption.Name = "frmOption"
        Me.frmOption.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmOption.Size = New System.Drawing.Size(284, 276)
        Me.frmOption.TabIndex = 1
        Me.frmOption.TabStop = False
        Me.frmOption.Text = "option"
        '
        'lblTR3
        '
        Me.lblTR3.BackColor = System.Drawing.SystemColors.Control
        Me.lblTR3.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTR3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTR3.Location = New System.Drawing.Point(142, 252)
        Me.lblTR3.Name = "lblTR3"
        Me.lblTR3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTR3.Size = New System.Drawing.Size(18, 20)
        Me.lblTR3.TabIndex = 15
        Me.lblTR3.Text = "---"
        Me.lblTR3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtTimeVon
        '
        Me.txtTimeVon.AutoFocus = False
        Me.txtTimeVon.BackColor = System.Drawing.Color.Ivory
        Me.txtTimeVon.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtTimeVon.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTimeVon.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtTimeVon.ErrorForeColor = System.Drawing.Color.Red
        Me.txtTimeVon.HexLength = 0
        Me.txtTimeVon.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Keycheck_none
        Me.txtTimeVon.Location = New System.Drawing.Point(104, 252)
        Me.txtTimeVon.MaxValue = 0
        Me.txtTimeVon.MinValue = 0
        Me.txtTimeVon.Name = "txtTimeVon"
        Me.txtTimeVon.SelLength = 0
        Me.txtTimeVon.SelStart = 0
        Me.txtTimeVon.Size = New System.Drawing.Size(37, 20)
        Me.txtTimeVon.TabIndex = 14
        Me.txtTimeVon.ToolTipText = ""
        Me.txtTimeVon.TrimText = False
        '
        'txtDateVon
        '
        Me.txtDateVon.AutoFocus = False
        Me.txtDateVon.BackColor = System.Drawing.Color.Ivory
        Me.txtDateVon.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDateVon.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDateVon.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDateVon.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDateVon.HexLength = 0
        Me.txtDateVon.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Keycheck_none
        Me.txtDateVon.Location = New System.Drawing.Point(38, 252)
        Me.txtDateVon.MaxValue = 0
        Me.txtDateVon.MinValue = 0
        Me.txtDateVon.Name = "txtDateVon"
        Me.txtDateVon.SelLength = 0
        Me.txtDateVon.SelStart = 0
        Me.txtDateVon.Size = New System.Drawing.Size(65, 20)
        Me.txtDateVon.TabIndex = 13
        Me.txtDateVon.ToolTipText = ""
        Me.txtDateVon.TrimText = False
        '
        'txtTimeBis
        '
        Me.txtTimeBis.AutoFocus = False
        Me.txtTimeBis.BackColor = System.Drawing.Color.Ivory
        Me.txtTimeBis.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtTimeBis.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTimeBis.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtTimeBis.ErrorForeColor = System.Drawing.Color.Red
        Me.txtTimeBis.HexLength = 0
        Me.txtTimeBis.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Keycheck_none
        Me.txtTimeBis.Location = New System.Drawing.Point(226, 252)
        Me.txtTimeBis.MaxValue = 0
        Me.txtTimeBis.MinValue = 0
        Me.txtTimeBis.Name = "txtTimeBis"
        Me.txtTimeBis.SelLength = 0
        Me.txtTimeBis.SelStart = 0
        Me.txtTimeBis.Size = New System.Drawing.Size(37, 20)
        Me.txtTimeBis.TabIndex = 17
        Me.txtTimeBis.ToolTipText = ""
        Me.txtTimeBis.TrimText = False
        '
        'txtDateBis
        '
        Me.txtDateBis.AutoFocus = False
        Me.txtDateBis.BackColor = System.Drawing.Color.Ivory
        Me.txtDateBis.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDateBis.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDateBis.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDateBis.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDateBis.HexLength = 0
        Me.txtDateBis.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Keycheck_none
        Me.txtDateBis.Location = New System.Drawing.Point(160, 252)
        Me.txtDateBis.MaxValue = 0
        Me.txtDateBis.MinValue = 0
        Me.txtDateBis.Name = "txtDateBis"
        Me.txtDateBis.SelLength = 0
        Me.txtDateBis.SelStart = 0
        Me.txtDateBis.Size = New System.Drawing.Size(65, 20)
        Me.txtDateBis.TabIndex = 16
        Me.txtDateBis.ToolTipText = ""
        Me.txtDateBis.TrimText = False
        '
        '_optStamm_8
        '
        Me._optStamm_8.BackColor = System.Drawing.SystemColors.Control
        Me._optStamm_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._optStamm_8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optStamm.SetIndex(Me._optStamm_8, CType(8, Short))
        Me._optStamm_8.Location = New System.Drawing.Point(40, 200)
        Me._optStamm_8.Name = "_optStamm_8"
        Me._optStamm_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optStamm_8.Size = New System.Drawing.Size(225, 22)
        Me._optStamm_8.TabIndex = 8
        Me._optStamm_8.TabStop = True
        Me._optStamm_8.Text = "stamm"
        Me._optStamm_8.UseVisualStyleBackColor = False
        '
        '_optStamm_7
        '
        Me._optStamm_7.BackColor = System.Drawing.SystemColors.Control
        Me._optStamm_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._optStamm_7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optStamm.SetIndex(Me._optStamm_7, CType(7, Short))
        Me._optStamm_7.Location = New System.Drawing.Point(40, 178)
        Me._optStamm_7.Name = "_optStamm_7"
        Me._optStamm_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optStamm_7.Size = New System.Drawing.Size(225, 22)
        Me._optStamm_7.TabIndex = 7
        Me._optStamm_7.TabStop = True
        Me._optStamm_7.Text = "stamm"
        Me._optStamm_7.UseVisualStyleBackColor = False
        '
        '_optStamm_6
        '
        Me._optStamm_6.BackColor = System.Drawing.SystemColors.Control
        Me._optStamm_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._optStamm_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optStamm.SetIndex(Me._optStamm_6, CType(6, Short))
        Me._optStamm_6.Location = New System.Drawing.Point(40, 156)
        Me._optStamm_6.Name = "_optStamm_6"
        Me._optStamm_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optStamm_6.Size = New System.Drawing.Size(225, 22)
        Me._optStamm_6.TabIndex = 6
        Me._optStamm_6.TabStop = True
        Me._optStamm_6.Text = "stamm"
        Me._optStamm_6.UseVisualStyleBackColor = False
        '
        '_optStamm_5
        '
        Me._optStamm_5.BackColor = System.Drawing.SystemColors.Control
        Me._optStamm_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._optStamm_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optStamm.SetIndex(Me._optStamm_5, CType(5, Short))
        Me._optStamm_5.Location = New System.Drawing.Point(40, 134)
        Me._optStamm_5.Name = "_optStamm_5"
        Me._optStamm_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optStamm_5.Size = New System.Drawing.Size(225, 22)
        Me._optStamm_5.TabIndex = 5
        Me._optStamm_5.TabStop = True
        Me._optStamm_5.Text = "stamm"
        Me._optStamm_5.UseVisualStyleBackColor = False
        '
        '_optStamm_4
        '
        Me._optStamm_4.BackColor = System.Drawing.SystemColors.Control
        Me._optStamm_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._optStamm_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optStamm.SetIndex(Me._optStamm_4, CType(4, Short))
        Me._optStamm_4.Location = New System.Drawing.Point(40, 112)
        Me._optStamm_4.Name = "_optStamm_4"
        Me._optStamm_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optStamm_4.Size = New System.Drawing.Size(225, 22)
        Me._optStamm_4.TabIndex = 4
        Me._optStamm_4.TabStop = True
        Me._optStamm_4.Text = "stamm"
        Me._optStamm_4.UseVisualStyleBackColor = False
        '
        '_optStamm_3
        '
        Me._optStamm_3.BackColor = System.Drawing.SystemColors.Control
        Me._optStamm_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._optStamm_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optStamm.SetIndex(Me._optStamm_3, CType(3, Short))
        Me._optStamm_3.Location = New System.Drawing.Point(40, 90)
        Me._optStamm_3.Name = "_optStamm_3"
        Me._optStamm_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optStamm_3.Size = New System.Drawing.Size(225, 22)
        Me._optStamm_3.TabIndex = 3
        Me._optStamm_3.TabStop = True
        Me._optStamm_3.Text = "stamm"
        Me._optStamm_3.UseVisualStyleBackColor = False
        '
        '_optStamm_2
        '
        Me._optStamm_2.BackColor = System.Drawing.SystemColors.Control
        Me._optStamm_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._optStamm_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optStamm.SetIndex(Me._optStamm_2, CType(2, Short))
        Me._optStamm_2.Location = New System.Drawing.Point(40, 68)
        Me._optStamm_2.Name = "_optStamm_2"
        Me._optStamm_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optStamm_2.Size = New System.Drawing.Size(225, 22)
        Me._optStamm_2.TabIndex = 2
        Me._optStamm_2.TabStop = True
        Me._optStamm_2.Text = "stamm"
        Me._optStamm_2.UseVisualStyleBackColor = False
        '
        '_optStamm_1
        '
        Me._optStamm_1.BackColor = System.Drawing.SystemColors.Control
        Me._optStamm_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._optStamm_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optStamm.SetIndex(Me._optStamm_1, CType(1, Short))
        Me._optStamm_1.Location = New System.Drawing.Point(40, 46)
        Me._optStamm_1.Name = "_optStamm_1"
        Me._optStamm_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optStamm_1.Size = New System.Drawing.Size(225, 22)
        Me._optStamm_1.TabIndex = 1
        Me._optStamm_1.TabStop = True
        Me._optStamm_1.Text = "stamm"
        Me._optStamm_1.UseVisualStyleBackColor = False
        '
        'cmdXX
        '
        Me.cmdXX.BackColor = System.Drawing.SystemColors.Control
        Me.cmdXX.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdXX.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdXX.Location = New System.Drawing.Point(228, 243)
        Me.cmdXX.Name = "cmdXX"
        Me.cmdXX.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdXX.Size = New System.Drawing.Size(30, 21)
        Me.cmdXX.TabIndex = 12
        Me.cmdXX.Text = "??"
        Me.cmdXX.UseVisualStyleBackColor = True
        Me.cmdXX.Visible = False
        '
        'txtEdit
        '
        Me.txtEdit.AutoFocus = False
        Me.txtEdit.BackColor = System.Drawing.Color.Ivory
        Me.txtEdit.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtEdit.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtEdit.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtEdit.ErrorForeColor = System.Drawing.Color.Red
        Me.txtEdit.HexLength = 0
        Me.txtEdit.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Keycheck_none
        Me.txtEdit.Location = New System.Drawing.Point(38, 242)
        Me.txtEdit.MaxValue = 0
        Me.txtEdit.MinValue = 0
        Me.txtEdit.Name = "txtEdit"
        Me.txtEdit.SelLength = 0
        Me.txtEdit.SelStart = 0
        Me.txtEdit.Size = New System.Drawing.Size(189, 20)
        Me.txtEdit.TabIndex = 11
        Me.txtEdit.ToolTipText = ""
        Me.txtEdit.TrimText = False
        '
        '_optStamm_0
        '
        Me._optStamm_0.BackColor = System.Drawing.SystemColors.Control
        Me._optStamm_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optStamm_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optStamm.SetIndex(Me._optStamm_0, CType(0, Short))
        Me._optStamm_0.Location = New System.Drawing.Point(40, 24)
        Me._optStamm_0.Name = "_optStamm_0"
        Me._optStamm_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optStamm_0.Size = New System.Drawing.Size(225, 22)
        Me._optStamm_0.TabIndex = 0
        Me._optStamm_0.TabStop = True
        Me._optStamm_0.Text = "stamm"
        Me._optStamm_0.UseVisualStyleBackColor = False
        '
        '_optStamm_9
        '
        Me._optStamm_9.BackColor = System.Drawing.SystemColors.Control
        Me._optStamm_9.Cursor = System.Windows.Forms.Cursors.Default
        Me._optStamm_9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optStamm.SetIndex(Me._optStamm_9, CType(9, Short))
        Me._optStamm_9.Location = New System.Drawing.Point(8, 242)
        Me._optStamm_9.Name = "_optStamm_9"
        Me._optStamm_9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optStamm_9.Size = New System.Drawing.Size(225, 22)
        Me._optStamm_9.TabIndex = 10
        Me._optStamm_9.TabStop = True
        Me._optStamm_9.Text = "stamm"
        Me._optStamm_9.UseVisualStyleBackColor = False
        '
        'lblEdit
        '
        Me.lblEdit.BackColor = System.Drawing.SystemColors.Control
        Me.lblEdit.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEdit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.Location = New System.Drawing.Point(42, 228)
        Me.lblEdit.Name = "lblEdit"
        Me.lblEdit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEdit.Size = New System.Drawing.Size(214, 15)
        Me.lblEdit.TabIndex = 9
        Me.lblEdit.Text = "edit"
        '
        'optionstammF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(309, 339)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.frmOption)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "optionstammF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "optionstammF"
        Me.frmOption.ResumeLayout(False)
        Me.frmOption.PerformLayout()
        CType(Me.optStamm, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
