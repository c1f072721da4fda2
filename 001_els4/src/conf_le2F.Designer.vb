<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class conf_le2F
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
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.frm1 = New System.Windows.Forms.GroupBox()
        Me.cbKomGeh = New skctrl4.ctrl_cb()
        Me.pic1 = New System.Windows.Forms.PictureBox()
        Me.txtSNr = New skctrl4.ctrl_txt()
        Me.txtTyp = New skctrl4.ctrl_txt()
        Me.txtDesc = New skctrl4.ctrl_txt()
        Me.txtKBez = New skctrl4.ctrl_txt()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblKomGeh = New System.Windows.Forms.Label()
        Me.lblKBez = New System.Windows.Forms.Label()
        Me.lblSNr = New System.Windows.Forms.Label()
        Me.lblDesc = New System.Windows.Forms.Label()
        Me.frm1.SuspendLayout()
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(348, 148)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(105, 25)
        Me.cmdEsc.TabIndex = 0
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(238, 148)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(105, 25)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'frm1
        '
        Me.frm1.BackColor = System.Drawing.Color.White
        Me.frm1.Controls.Add(Me.cbKomGeh)
        Me.frm1.Controls.Add(Me.pic1)
        Me.frm1.Controls.Add(Me.txtSNr)
        Me.frm1.Controls.Add(Me.txtTyp)
        Me.frm1.Controls.Add(Me.txtDesc)
        Me.frm1.Controls.Add(Me.txtKBez)
        Me.frm1.Controls.Add(Me.lblInfo)
        Me.frm1.Controls.Add(Me.lblKomGeh)
        Me.frm1.Controls.Add(Me.lblKBez)
        Me.frm1.Controls.Add(Me.lblSNr)
        Me.frm1.Controls.Add(Me.lblDesc)
        Me.frm1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frm1.Location = New System.Drawing.Point(4, 0)
        Me.frm1.Name = "frm1"
        Me.frm1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frm1.Size = New System.Drawing.Size(449, 141)
        Me.frm1.TabIndex = 1
        Me.frm1.TabStop = False
        Me.frm1.Text = "frm1"
        '
        'cbKomGeh
        '
        Me.cbKomGeh.AutoFocus = False
        Me.cbKomGeh.BackColor = System.Drawing.SystemColors.Window
        Me.cbKomGeh.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbKomGeh.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbKomGeh.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbKomGeh.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbKomGeh.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbKomGeh.ListIndex = -1
        Me.cbKomGeh.Location = New System.Drawing.Point(180, 108)
        Me.cbKomGeh.Name = "cbKomGeh"
        Me.cbKomGeh.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbKomGeh.Size = New System.Drawing.Size(139, 21)
        Me.cbKomGeh.TabIndex = 9
        Me.cbKomGeh.ToolTipText = ""
        Me.cbKomGeh.Visible = False
        '
        'pic1
        '
        Me.pic1.BackColor = System.Drawing.SystemColors.Control
        Me.pic1.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic1.Location = New System.Drawing.Point(8, 18)
        Me.pic1.Name = "pic1"
        Me.pic1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic1.Size = New System.Drawing.Size(37, 40)
        Me.pic1.TabIndex = 2
        Me.pic1.TabStop = False
        '
        'txtSNr
        '
        Me.txtSNr.AutoFocus = False
        Me.txtSNr.BackColor = System.Drawing.Color.Ivory
        Me.txtSNr.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtSNr.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSNr.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtSNr.ErrorForeColor = System.Drawing.Color.Red
        Me.txtSNr.HexLength = 0
        Me.txtSNr.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.kcAscii
        Me.txtSNr.Location = New System.Drawing.Point(206, 60)
        Me.txtSNr.MaxLength = 8
        Me.txtSNr.MaxValue = 0
        Me.txtSNr.MinValue = 0
        Me.txtSNr.Name = "txtSNr"
        Me.txtSNr.SelLength = 0
        Me.txtSNr.SelStart = 0
        Me.txtSNr.Size = New System.Drawing.Size(83, 20)
        Me.txtSNr.TabIndex = 5
        Me.txtSNr.ToolTipText = ""
        Me.txtSNr.TrimText = False
        '
        'txtTyp
        '
        Me.txtTyp.AutoFocus = False
        Me.txtTyp.BackColor = System.Drawing.Color.Ivory
        Me.txtTyp.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtTyp.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTyp.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtTyp.ErrorForeColor = System.Drawing.Color.Red
        Me.txtTyp.HexLength = 0
        Me.txtTyp.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.kcAscii
        Me.txtTyp.Location = New System.Drawing.Point(180, 60)
        Me.txtTyp.MaxLength = 2
        Me.txtTyp.MaxValue = 0
        Me.txtTyp.MinValue = 0
        Me.txtTyp.Name = "txtTyp"
        Me.txtTyp.SelLength = 0
        Me.txtTyp.SelStart = 0
        Me.txtTyp.Size = New System.Drawing.Size(23, 20)
        Me.txtTyp.TabIndex = 4
        Me.txtTyp.ToolTipText = ""
        Me.txtTyp.TrimText = False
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
        Me.txtDesc.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.kcAscii
        Me.txtDesc.Location = New System.Drawing.Point(180, 36)
        Me.txtDesc.MaxLength = 60
        Me.txtDesc.MaxValue = 0
        Me.txtDesc.MinValue = 0
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.SelLength = 0
        Me.txtDesc.SelStart = 0
        Me.txtDesc.Size = New System.Drawing.Size(247, 20)
        Me.txtDesc.TabIndex = 2
        Me.txtDesc.ToolTipText = ""
        Me.txtDesc.TrimText = False
        '
        'txtKBez
        '
        Me.txtKBez.AutoFocus = False
        Me.txtKBez.BackColor = System.Drawing.Color.Ivory
        Me.txtKBez.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtKBez.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtKBez.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtKBez.ErrorForeColor = System.Drawing.Color.Red
        Me.txtKBez.HexLength = 0
        Me.txtKBez.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.kcAscii
        Me.txtKBez.Location = New System.Drawing.Point(180, 84)
        Me.txtKBez.MaxLength = 20
        Me.txtKBez.MaxValue = 0
        Me.txtKBez.MinValue = 0
        Me.txtKBez.Name = "txtKBez"
        Me.txtKBez.SelLength = 0
        Me.txtKBez.SelStart = 0
        Me.txtKBez.Size = New System.Drawing.Size(139, 20)
        Me.txtKBez.TabIndex = 7
        Me.txtKBez.ToolTipText = ""
        Me.txtKBez.TrimText = False
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInfo.Location = New System.Drawing.Point(48, 14)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(391, 17)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "lblInfo"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblInfo.UseMnemonic = False
        '
        'lblKomGeh
        '
        Me.lblKomGeh.BackColor = System.Drawing.SystemColors.Control
        Me.lblKomGeh.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblKomGeh.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKomGeh.Location = New System.Drawing.Point(8, 112)
        Me.lblKomGeh.Name = "lblKomGeh"
        Me.lblKomGeh.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblKomGeh.Size = New System.Drawing.Size(167, 17)
        Me.lblKomGeh.TabIndex = 8
        Me.lblKomGeh.Text = "lblKomGeh"
        Me.lblKomGeh.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblKomGeh.Visible = False
        '
        'lblKBez
        '
        Me.lblKBez.BackColor = System.Drawing.SystemColors.Control
        Me.lblKBez.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblKBez.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKBez.Location = New System.Drawing.Point(8, 87)
        Me.lblKBez.Name = "lblKBez"
        Me.lblKBez.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblKBez.Size = New System.Drawing.Size(167, 17)
        Me.lblKBez.TabIndex = 6
        Me.lblKBez.Text = "lblKBez"
        Me.lblKBez.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSNr
        '
        Me.lblSNr.BackColor = System.Drawing.SystemColors.Control
        Me.lblSNr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSNr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSNr.Location = New System.Drawing.Point(8, 63)
        Me.lblSNr.Name = "lblSNr"
        Me.lblSNr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSNr.Size = New System.Drawing.Size(167, 17)
        Me.lblSNr.TabIndex = 3
        Me.lblSNr.Text = "lblSNr"
        Me.lblSNr.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblDesc
        '
        Me.lblDesc.BackColor = System.Drawing.SystemColors.Control
        Me.lblDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDesc.Location = New System.Drawing.Point(48, 39)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDesc.Size = New System.Drawing.Size(127, 17)
        Me.lblDesc.TabIndex = 1
        Me.lblDesc.Text = "lblDesc"
        Me.lblDesc.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'conf_le2F
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(457, 179)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.frm1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "conf_le2F"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "conf_leF"
        Me.frm1.ResumeLayout(False)
        Me.frm1.PerformLayout()
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cbKomGeh As skctrl4.ctrl_cb
    Public WithEvents pic1 As System.Windows.Forms.PictureBox
    Public WithEvents txtSNr As skctrl4.ctrl_txt
    Public WithEvents txtTyp As skctrl4.ctrl_txt
    Public WithEvents txtDesc As skctrl4.ctrl_txt
    Public WithEvents txtKBez As skctrl4.ctrl_txt
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents lblKomGeh As System.Windows.Forms.Label
    Public WithEvents lblKBez As System.Windows.Forms.Label
    Public WithEvents lblSNr As System.Windows.Forms.Label
    Public WithEvents lblDesc As System.Windows.Forms.Label
    Public WithEvents frm1 As System.Windows.Forms.GroupBox
#End Region
End Class
