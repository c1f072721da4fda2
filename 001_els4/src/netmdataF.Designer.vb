<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class netmdataF
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frmSolnoRio = New System.Windows.Forms.GroupBox()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblNetMSNr = New System.Windows.Forms.Label()
        Me.txtSolnoRioTyp = New skctrl4.ctrl_txt()
        Me.txtNetMSNr = New skctrl4.ctrl_txt()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.frmSolnoRio.SuspendLayout()
        Me.SuspendLayout()
        '
        'frmSolnoRio
        '
        Me.frmSolnoRio.BackColor = System.Drawing.SystemColors.Control
        Me.frmSolnoRio.Controls.Add(Me.lblInfo)
        Me.frmSolnoRio.Controls.Add(Me.lblNetMSNr)
        Me.frmSolnoRio.Controls.Add(Me.txtSolnoRioTyp)
        Me.frmSolnoRio.Controls.Add(Me.txtNetMSNr)
        Me.frmSolnoRio.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmSolnoRio.Location = New System.Drawing.Point(6, 6)
        Me.frmSolnoRio.Name = "frmSolnoRio"
        Me.frmSolnoRio.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmSolnoRio.Size = New System.Drawing.Size(314, 96)
        Me.frmSolnoRio.TabIndex = 0
        Me.frmSolnoRio.TabStop = False
        Me.frmSolnoRio.Text = "frmSolnoRio"
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblInfo.Location = New System.Drawing.Point(4, 8)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(308, 52)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "lblInfo" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "y2"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblInfo.UseMnemonic = False
        '
        'lblNetMSNr
        '
        Me.lblNetMSNr.BackColor = System.Drawing.SystemColors.Control
        Me.lblNetMSNr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNetMSNr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNetMSNr.Location = New System.Drawing.Point(4, 63)
        Me.lblNetMSNr.Name = "lblNetMSNr"
        Me.lblNetMSNr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNetMSNr.Size = New System.Drawing.Size(146, 17)
        Me.lblNetMSNr.TabIndex = 1
        Me.lblNetMSNr.Text = "lblNetMSNr"
        Me.lblNetMSNr.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblNetMSNr.UseMnemonic = False
        '
        'txtSolnoRioTyp
        '
        Me.txtSolnoRioTyp.AutoFocus = False
        Me.txtSolnoRioTyp.BackColor = System.Drawing.Color.AntiqueWhite
        Me.txtSolnoRioTyp.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtSolnoRioTyp.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSolnoRioTyp.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtSolnoRioTyp.ErrorForeColor = System.Drawing.Color.Red
        Me.txtSolnoRioTyp.HexLength = 2
        Me.txtSolnoRioTyp.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.HEX
        Me.txtSolnoRioTyp.Location = New System.Drawing.Point(150, 60)
        Me.txtSolnoRioTyp.MaxLength = 2
        Me.txtSolnoRioTyp.MaxValue = 0
        Me.txtSolnoRioTyp.MinValue = 0
        Me.txtSolnoRioTyp.Name = "txtSolnoRioTyp"
        Me.txtSolnoRioTyp.ReadOnly = True
        Me.txtSolnoRioTyp.SelLength = 0
        Me.txtSolnoRioTyp.SelStart = 0
        Me.txtSolnoRioTyp.Size = New System.Drawing.Size(27, 20)
        Me.txtSolnoRioTyp.TabIndex = 2
        Me.txtSolnoRioTyp.TabStop = False
        Me.txtSolnoRioTyp.Text = "HHHHHHHH"
        Me.txtSolnoRioTyp.ToolTipText = ""
        Me.txtSolnoRioTyp.TrimText = False
        '
        'txtNetMSNr
        '
        Me.txtNetMSNr.AutoFocus = False
        Me.txtNetMSNr.BackColor = System.Drawing.Color.Ivory
        Me.txtNetMSNr.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtNetMSNr.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNetMSNr.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtNetMSNr.ErrorForeColor = System.Drawing.Color.Red
        Me.txtNetMSNr.HexLength = 8
        Me.txtNetMSNr.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.HEX
        Me.txtNetMSNr.Location = New System.Drawing.Point(178, 60)
        Me.txtNetMSNr.MaxLength = 8
        Me.txtNetMSNr.MaxValue = 0
        Me.txtNetMSNr.MinValue = 0
        Me.txtNetMSNr.Name = "txtNetMSNr"
        Me.txtNetMSNr.SelLength = 0
        Me.txtNetMSNr.SelStart = 0
        Me.txtNetMSNr.Size = New System.Drawing.Size(80, 20)
        Me.txtNetMSNr.TabIndex = 3
        Me.txtNetMSNr.Text = "HHHHHHHH"
        Me.txtNetMSNr.ToolTipText = ""
        Me.txtNetMSNr.TrimText = False
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(172, 108)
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
        Me.cmdOk.Location = New System.Drawing.Point(56, 108)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'netmdataF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(326, 137)
        Me.ControlBox = False
        Me.Controls.Add(Me.frmSolnoRio)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "netmdataF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "netmdataF"
        Me.frmSolnoRio.ResumeLayout(False)
        Me.frmSolnoRio.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents txtNetMSNr As skctrl4.ctrl_txt
    Public WithEvents frmSolnoRio As System.Windows.Forms.GroupBox
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents txtSolnoRioTyp As skctrl4.ctrl_txt
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents lblNetMSNr As System.Windows.Forms.Label
End Class
