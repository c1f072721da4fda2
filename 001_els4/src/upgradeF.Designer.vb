<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class upgradeF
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
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents _txtUpg_0 As skctrl4.ctrl_txt
    Public WithEvents _txtUpg_1 As skctrl4.ctrl_txt
    Public WithEvents _lblUpg_0 As System.Windows.Forms.Label
    Public WithEvents _lblUpg_1 As System.Windows.Forms.Label
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public cDlg2Open As System.Windows.Forms.OpenFileDialog
    Public WithEvents lblUpg As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents txtUpg As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(upgradeF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me._lblUpg_0 = New System.Windows.Forms.Label
        Me._lblUpg_1 = New System.Windows.Forms.Label
        Me._txtUpg_0 = New skctrl4.ctrl_txt
        Me._txtUpg_1 = New skctrl4.ctrl_txt
        Me.lblInfo = New System.Windows.Forms.Label
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cDlg2Open = New System.Windows.Forms.OpenFileDialog
        Me.lblUpg = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(components)
        Me.txtUpg = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(components)
        Me.Frame1.SuspendLayout()
        CType(Me.lblUpg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUpg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me._lblUpg_0)
        Me.Frame1.Controls.Add(Me._lblUpg_1)
        Me.Frame1.Controls.Add(Me._txtUpg_0)
        Me.Frame1.Controls.Add(Me._txtUpg_1)
        Me.Frame1.Controls.Add(Me.lblInfo)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(22, 16)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(346, 187)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        '
        '_lblUpg_0
        '
        Me._lblUpg_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblUpg_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblUpg_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUpg.SetIndex(Me._lblUpg_0, CType(0, Short))
        Me._lblUpg_0.Location = New System.Drawing.Point(10, 78)
        Me._lblUpg_0.Name = "_lblUpg_0"
        Me._lblUpg_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblUpg_0.Size = New System.Drawing.Size(126, 17)
        Me._lblUpg_0.TabIndex = 1
        Me._lblUpg_0.Text = "upg"
        Me._lblUpg_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblUpg_0.UseMnemonic = False
        Me._lblUpg_0.Visible = False
        '
        '_lblUpg_1
        '
        Me._lblUpg_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblUpg_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblUpg_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUpg.SetIndex(Me._lblUpg_1, CType(1, Short))
        Me._lblUpg_1.Location = New System.Drawing.Point(10, 98)
        Me._lblUpg_1.Name = "_lblUpg_1"
        Me._lblUpg_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblUpg_1.Size = New System.Drawing.Size(126, 17)
        Me._lblUpg_1.TabIndex = 3
        Me._lblUpg_1.Text = "upg"
        Me._lblUpg_1.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblUpg_1.UseMnemonic = False
        Me._lblUpg_1.Visible = False
        '
        '_txtUpg_0
        '
        Me._txtUpg_0.AutoFocus = False
        Me._txtUpg_0.BackColor = System.Drawing.Color.Ivory
        Me._txtUpg_0.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtUpg_0.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtUpg_0.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtUpg_0.ErrorForeColor = System.Drawing.Color.Red
        Me._txtUpg_0.HexLength = 0
        Me.txtUpg.SetIndex(Me._txtUpg_0, CType(0, Short))
        Me._txtUpg_0.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.[False]
        Me._txtUpg_0.Location = New System.Drawing.Point(140, 76)
        Me._txtUpg_0.MaxLength = 30
        Me._txtUpg_0.MaxValue = 0
        Me._txtUpg_0.MinValue = 0
        Me._txtUpg_0.Name = "_txtUpg_0"
        Me._txtUpg_0.SelLength = 0
        Me._txtUpg_0.SelStart = 0
        Me._txtUpg_0.Size = New System.Drawing.Size(198, 20)
        Me._txtUpg_0.TabIndex = 2
        Me._txtUpg_0.ToolTipText = ""
        Me._txtUpg_0.TrimText = False
        Me._txtUpg_0.Visible = False
        '
        '_txtUpg_1
        '
        Me._txtUpg_1.AutoFocus = False
        Me._txtUpg_1.BackColor = System.Drawing.Color.Ivory
        Me._txtUpg_1.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtUpg_1.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtUpg_1.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtUpg_1.ErrorForeColor = System.Drawing.Color.Red
        Me._txtUpg_1.HexLength = 0
        Me.txtUpg.SetIndex(Me._txtUpg_1, CType(1, Short))
        Me._txtUpg_1.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.[False]
        Me._txtUpg_1.Location = New System.Drawing.Point(140, 96)
        Me._txtUpg_1.MaxLength = 60
        Me._txtUpg_1.MaxValue = 0
        Me._txtUpg_1.MinValue = 0
        Me._txtUpg_1.Name = "_txtUpg_1"
        Me._txtUpg_1.SelLength = 0
        Me._txtUpg_1.SelStart = 0
        Me._txtUpg_1.Size = New System.Drawing.Size(198, 20)
        Me._txtUpg_1.TabIndex = 4
        Me._txtUpg_1.ToolTipText = ""
        Me._txtUpg_1.TrimText = False
        Me._txtUpg_1.Visible = False
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInfo.Location = New System.Drawing.Point(42, 18)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(295, 159)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "info"
        Me.lblInfo.UseMnemonic = False
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(204, 216)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(92, 216)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'upgradeF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(394, 253)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "upgradeF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Form1"
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        CType(Me.lblUpg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUpg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
