<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class search1F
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(search1F))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.frmSearch = New System.Windows.Forms.GroupBox()
        Me.cbAktion = New skctrl4.ctrl_cb()
        Me.txtZeitBis = New skctrl4.ctrl_txt()
        Me.txtDatumBis = New skctrl4.ctrl_txt()
        Me.txtZeitVon = New skctrl4.ctrl_txt()
        Me.txtDatumVon = New skctrl4.ctrl_txt()
        Me.cbBediener = New skctrl4.ctrl_cb()
        Me.lblAktion = New System.Windows.Forms.Label()
        Me.Line1 = New System.Windows.Forms.Label()
        Me.lblVonBis = New System.Windows.Forms.Label()
        Me.lblBediener = New System.Windows.Forms.Label()
        Me.frmSearch.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(274, 180)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 27)
        Me.cmdEsc.TabIndex = 1
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(160, 180)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 27)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'frmSearch
        '
        Me.frmSearch.BackColor = System.Drawing.SystemColors.Control
        Me.frmSearch.Controls.Add(Me.cbAktion)
        Me.frmSearch.Controls.Add(Me.txtZeitBis)
        Me.frmSearch.Controls.Add(Me.txtDatumBis)
        Me.frmSearch.Controls.Add(Me.txtZeitVon)
        Me.frmSearch.Controls.Add(Me.txtDatumVon)
        Me.frmSearch.Controls.Add(Me.cbBediener)
        Me.frmSearch.Controls.Add(Me.lblAktion)
        Me.frmSearch.Controls.Add(Me.Line1)
        Me.frmSearch.Controls.Add(Me.lblVonBis)
        Me.frmSearch.Controls.Add(Me.lblBediener)
        Me.frmSearch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmSearch.Location = New System.Drawing.Point(6, 10)
        Me.frmSearch.Name = "frmSearch"
        Me.frmSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmSearch.Size = New System.Drawing.Size(519, 161)
        Me.frmSearch.TabIndex = 2
        Me.frmSearch.TabStop = False
        Me.frmSearch.Text = "search"
        '
        'cbAktion
        '
        Me.cbAktion.AutoFocus = False
        Me.cbAktion.BackColor = System.Drawing.Color.Ivory
        Me.cbAktion.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbAktion.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbAktion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAktion.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbAktion.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbAktion.ListIndex = -1
        Me.cbAktion.Location = New System.Drawing.Point(140, 80)
        Me.cbAktion.Name = "cbAktion"
        Me.cbAktion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbAktion.Size = New System.Drawing.Size(364, 21)
        Me.cbAktion.TabIndex = 9
        Me.cbAktion.ToolTipText = ""
        '
        'txtZeitBis
        '
        Me.txtZeitBis.AutoFocus = False
        Me.txtZeitBis.BackColor = System.Drawing.Color.Ivory
        Me.txtZeitBis.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtZeitBis.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtZeitBis.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtZeitBis.ErrorForeColor = System.Drawing.Color.Red
        Me.txtZeitBis.HexLength = 0
        Me.txtZeitBis.KeyCheck = CType(5, skctrl4.ctrl_txt.KeyCheckEnum)
        Me.txtZeitBis.Location = New System.Drawing.Point(338, 50)
        Me.txtZeitBis.MaxLength = 5
        Me.txtZeitBis.MaxValue = 0
        Me.txtZeitBis.MinValue = 0
        Me.txtZeitBis.Name = "txtZeitBis"
        Me.txtZeitBis.SelLength = 0
        Me.txtZeitBis.SelStart = 0
        Me.txtZeitBis.Size = New System.Drawing.Size(37, 20)
        Me.txtZeitBis.TabIndex = 7
        Me.txtZeitBis.ToolTipText = ""
        Me.txtZeitBis.TrimText = False
        '
        'txtDatumBis
        '
        Me.txtDatumBis.AutoFocus = False
        Me.txtDatumBis.BackColor = System.Drawing.Color.Ivory
        Me.txtDatumBis.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDatumBis.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDatumBis.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDatumBis.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDatumBis.HexLength = 0
        Me.txtDatumBis.KeyCheck = CType(6, skctrl4.ctrl_txt.KeyCheckEnum)
        Me.txtDatumBis.Location = New System.Drawing.Point(272, 50)
        Me.txtDatumBis.MaxLength = 10
        Me.txtDatumBis.MaxValue = 0
        Me.txtDatumBis.MinValue = 0
        Me.txtDatumBis.Name = "txtDatumBis"
        Me.txtDatumBis.SelLength = 0
        Me.txtDatumBis.SelStart = 0
        Me.txtDatumBis.Size = New System.Drawing.Size(65, 20)
        Me.txtDatumBis.TabIndex = 6
        Me.txtDatumBis.ToolTipText = ""
        Me.txtDatumBis.TrimText = False
        '
        'txtZeitVon
        '
        Me.txtZeitVon.AutoFocus = False
        Me.txtZeitVon.BackColor = System.Drawing.Color.Ivory
        Me.txtZeitVon.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtZeitVon.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtZeitVon.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtZeitVon.ErrorForeColor = System.Drawing.Color.Red
        Me.txtZeitVon.HexLength = 0
        Me.txtZeitVon.KeyCheck = CType(5, skctrl4.ctrl_txt.KeyCheckEnum)
        Me.txtZeitVon.Location = New System.Drawing.Point(206, 50)
        Me.txtZeitVon.MaxLength = 5
        Me.txtZeitVon.MaxValue = 0
        Me.txtZeitVon.MinValue = 0
        Me.txtZeitVon.Name = "txtZeitVon"
        Me.txtZeitVon.SelLength = 0
        Me.txtZeitVon.SelStart = 0
        Me.txtZeitVon.Size = New System.Drawing.Size(37, 20)
        Me.txtZeitVon.TabIndex = 4
        Me.txtZeitVon.ToolTipText = ""
        Me.txtZeitVon.TrimText = False
        '
        'txtDatumVon
        '
        Me.txtDatumVon.AutoFocus = False
        Me.txtDatumVon.BackColor = System.Drawing.Color.Ivory
        Me.txtDatumVon.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDatumVon.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDatumVon.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDatumVon.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDatumVon.HexLength = 0
        Me.txtDatumVon.KeyCheck = CType(6, skctrl4.ctrl_txt.KeyCheckEnum)
        Me.txtDatumVon.Location = New System.Drawing.Point(140, 50)
        Me.txtDatumVon.MaxLength = 10
        Me.txtDatumVon.MaxValue = 0
        Me.txtDatumVon.MinValue = 0
        Me.txtDatumVon.Name = "txtDatumVon"
        Me.txtDatumVon.SelLength = 0
        Me.txtDatumVon.SelStart = 0
        Me.txtDatumVon.Size = New System.Drawing.Size(65, 20)
        Me.txtDatumVon.TabIndex = 3
        Me.txtDatumVon.ToolTipText = ""
        Me.txtDatumVon.TrimText = False
        '
        'cbBediener
        '
        Me.cbBediener.AutoFocus = False
        Me.cbBediener.BackColor = System.Drawing.Color.Ivory
        Me.cbBediener.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbBediener.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbBediener.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbBediener.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbBediener.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbBediener.ListIndex = -1
        Me.cbBediener.Location = New System.Drawing.Point(140, 20)
        Me.cbBediener.Name = "cbBediener"
        Me.cbBediener.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbBediener.Size = New System.Drawing.Size(364, 21)
        Me.cbBediener.TabIndex = 1
        Me.cbBediener.ToolTipText = ""
        '
        'lblAktion
        '
        Me.lblAktion.BackColor = System.Drawing.SystemColors.Control
        Me.lblAktion.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAktion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAktion.Location = New System.Drawing.Point(18, 84)
        Me.lblAktion.Name = "lblAktion"
        Me.lblAktion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAktion.Size = New System.Drawing.Size(117, 17)
        Me.lblAktion.TabIndex = 8
        Me.lblAktion.Text = "aktion"
        Me.lblAktion.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblAktion.UseMnemonic = False
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line1.Location = New System.Drawing.Point(252, 60)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(12, 1)
        Me.Line1.TabIndex = 5
        '
        'lblVonBis
        '
        Me.lblVonBis.BackColor = System.Drawing.SystemColors.Control
        Me.lblVonBis.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVonBis.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVonBis.Location = New System.Drawing.Point(18, 53)
        Me.lblVonBis.Name = "lblVonBis"
        Me.lblVonBis.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVonBis.Size = New System.Drawing.Size(117, 17)
        Me.lblVonBis.TabIndex = 2
        Me.lblVonBis.Text = "vonbis"
        Me.lblVonBis.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblVonBis.UseMnemonic = False
        '
        'lblBediener
        '
        Me.lblBediener.BackColor = System.Drawing.SystemColors.Control
        Me.lblBediener.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBediener.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBediener.Location = New System.Drawing.Point(18, 24)
        Me.lblBediener.Name = "lblBediener"
        Me.lblBediener.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBediener.Size = New System.Drawing.Size(117, 17)
        Me.lblBediener.TabIndex = 0
        Me.lblBediener.Text = "bediener"
        Me.lblBediener.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblBediener.UseMnemonic = False
        '
        'search1F
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(534, 214)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.frmSearch)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "search1F"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "search1F"
        Me.frmSearch.ResumeLayout(False)
        Me.frmSearch.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cbAktion As skctrl4.ctrl_cb
    Public WithEvents txtZeitBis As skctrl4.ctrl_txt
    Public WithEvents txtDatumBis As skctrl4.ctrl_txt
    Public WithEvents txtZeitVon As skctrl4.ctrl_txt
    Public WithEvents txtDatumVon As skctrl4.ctrl_txt
    Public WithEvents cbBediener As skctrl4.ctrl_cb
    Public WithEvents lblAktion As System.Windows.Forms.Label
    Public WithEvents Line1 As System.Windows.Forms.Label
    Public WithEvents lblVonBis As System.Windows.Forms.Label
    Public WithEvents lblBediener As System.Windows.Forms.Label
    Public WithEvents frmSearch As System.Windows.Forms.GroupBox
    Public ToolTip1 As System.Windows.Forms.ToolTip
End Class
