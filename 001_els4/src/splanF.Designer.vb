<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class splanF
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(splanF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.sb1 = New System.Windows.Forms.StatusStrip
        Me._sb1_Panel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.Picture1 = New System.Windows.Forms.PictureBox
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.chkEnableEdit = New System.Windows.Forms.CheckBox
        Me.cmdShow = New System.Windows.Forms.Button
        Me.chkStammInRows = New System.Windows.Forms.CheckBox
        Me.txtPassword = New skctrl4.ctrl_txt
        Me.chkProtect = New System.Windows.Forms.CheckBox
        Me.cmdUpdate = New System.Windows.Forms.Button
        Me.lblPassword = New System.Windows.Forms.Label
        Me.sb1.SuspendLayout()
        Me.Frame1.SuspendLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'sb1
        '
        Me.sb1.AllowMerge = False
        Me.sb1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._sb1_Panel1})
        Me.sb1.Location = New System.Drawing.Point(0, 183)
        Me.sb1.Name = "sb1"
        Me.sb1.Size = New System.Drawing.Size(373, 22)
        Me.sb1.TabIndex = 1
        '
        '_sb1_Panel1
        '
        Me._sb1_Panel1.AutoSize = False
        Me._sb1_Panel1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me._sb1_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._sb1_Panel1.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._sb1_Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me._sb1_Panel1.Name = "_sb1_Panel1"
        Me._sb1_Panel1.Size = New System.Drawing.Size(358, 22)
        Me._sb1_Panel1.Spring = True
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.chkProtect)
        Me.Frame1.Controls.Add(Me.Picture1)
        Me.Frame1.Controls.Add(Me.cmdEsc)
        Me.Frame1.Controls.Add(Me.chkEnableEdit)
        Me.Frame1.Controls.Add(Me.cmdShow)
        Me.Frame1.Controls.Add(Me.chkStammInRows)
        Me.Frame1.Controls.Add(Me.txtPassword)
        Me.Frame1.Controls.Add(Me.cmdUpdate)
        Me.Frame1.Controls.Add(Me.lblPassword)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(0, 0)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(373, 187)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        '
        'Picture1
        '
        Me.Picture1.BackColor = System.Drawing.SystemColors.Control
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
        Me.Picture1.Location = New System.Drawing.Point(10, 16)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(32, 32)
        Me.Picture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Picture1.TabIndex = 9
        Me.Picture1.TabStop = False
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(246, 132)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(105, 39)
        Me.cmdEsc.TabIndex = 0
        Me.cmdEsc.Text = "esc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'chkEnableEdit
        '
        Me.chkEnableEdit.BackColor = System.Drawing.SystemColors.Control
        Me.chkEnableEdit.Checked = True
        Me.chkEnableEdit.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEnableEdit.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkEnableEdit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkEnableEdit.Location = New System.Drawing.Point(62, 44)
        Me.chkEnableEdit.Name = "chkEnableEdit"
        Me.chkEnableEdit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkEnableEdit.Size = New System.Drawing.Size(291, 17)
        Me.chkEnableEdit.TabIndex = 2
        Me.chkEnableEdit.Text = "EnableEdit"
        Me.chkEnableEdit.UseVisualStyleBackColor = False
        '
        'cmdShow
        '
        Me.cmdShow.BackColor = System.Drawing.SystemColors.Control
        Me.cmdShow.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdShow.Enabled = False
        Me.cmdShow.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdShow.Location = New System.Drawing.Point(22, 132)
        Me.cmdShow.Name = "cmdShow"
        Me.cmdShow.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdShow.Size = New System.Drawing.Size(105, 39)
        Me.cmdShow.TabIndex = 6
        Me.cmdShow.Text = "show"
        Me.cmdShow.UseVisualStyleBackColor = True
        '
        'chkStammInRows
        '
        Me.chkStammInRows.BackColor = System.Drawing.SystemColors.Control
        Me.chkStammInRows.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkStammInRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkStammInRows.Location = New System.Drawing.Point(62, 24)
        Me.chkStammInRows.Name = "chkStammInRows"
        Me.chkStammInRows.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkStammInRows.Size = New System.Drawing.Size(291, 17)
        Me.chkStammInRows.TabIndex = 1
        Me.chkStammInRows.Text = "StammRowAligned"
        Me.chkStammInRows.UseVisualStyleBackColor = False
        '
        'txtPassword
        '
        Me.txtPassword.AutoFocus = False
        Me.txtPassword.BackColor = System.Drawing.Color.Ivory
        Me.txtPassword.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtPassword.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPassword.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtPassword.ErrorForeColor = System.Drawing.Color.Red
        Me.txtPassword.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPassword.HexLength = 0
        Me.txtPassword.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.NoCheck
        Me.txtPassword.Location = New System.Drawing.Point(140, 102)
        Me.txtPassword.MaxValue = 0
        Me.txtPassword.MinValue = 0
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.SelLength = 0
        Me.txtPassword.SelStart = 0
        Me.txtPassword.Size = New System.Drawing.Size(93, 22)
        Me.txtPassword.TabIndex = 5
        Me.txtPassword.ToolTipText = ""
        Me.txtPassword.TrimText = False
        '
        'chkProtect
        '
        Me.chkProtect.BackColor = System.Drawing.SystemColors.Control
        Me.chkProtect.Checked = True
        Me.chkProtect.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkProtect.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkProtect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkProtect.Location = New System.Drawing.Point(62, 84)
        Me.chkProtect.Name = "chkProtect"
        Me.chkProtect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkProtect.Size = New System.Drawing.Size(291, 17)
        Me.chkProtect.TabIndex = 3
        Me.chkProtect.Text = "Protect"
        Me.chkProtect.UseVisualStyleBackColor = False
        '
        'cmdUpdate
        '
        Me.cmdUpdate.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUpdate.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUpdate.Enabled = False
        Me.cmdUpdate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUpdate.Location = New System.Drawing.Point(134, 132)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUpdate.Size = New System.Drawing.Size(105, 39)
        Me.cmdUpdate.TabIndex = 7
        Me.cmdUpdate.Text = "update"
        Me.cmdUpdate.UseVisualStyleBackColor = True
        '
        'lblPassword
        '
        Me.lblPassword.BackColor = System.Drawing.SystemColors.Control
        Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPassword.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPassword.Location = New System.Drawing.Point(20, 104)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPassword.Size = New System.Drawing.Size(115, 17)
        Me.lblPassword.TabIndex = 4
        Me.lblPassword.Text = "password"
        Me.lblPassword.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblPassword.UseMnemonic = False
        '
        'splanF
        '
        Me.AcceptButton = Me.cmdShow
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(373, 205)
        Me.Controls.Add(Me.sb1)
        Me.Controls.Add(Me.Frame1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "splanF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "splanF"
        Me.sb1.ResumeLayout(False)
        Me.sb1.PerformLayout()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents _sb1_Panel1 As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents sb1 As System.Windows.Forms.StatusStrip
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents chkEnableEdit As System.Windows.Forms.CheckBox
    Public WithEvents cmdShow As System.Windows.Forms.Button
    Public WithEvents chkStammInRows As System.Windows.Forms.CheckBox
    Public WithEvents txtPassword As skctrl4.ctrl_txt
    Public WithEvents chkProtect As System.Windows.Forms.CheckBox
    Public WithEvents cmdUpdate As System.Windows.Forms.Button
    Public WithEvents lblPassword As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
End Class
