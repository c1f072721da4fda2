<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class conf_ipF
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    Public WithEvents lblDevice As System.Windows.Forms.Label
    Public WithEvents lblIP As System.Windows.Forms.Label
    Public WithEvents txtIP As System.Windows.Forms.TextBox
    Public WithEvents lblMask As System.Windows.Forms.Label
    Public WithEvents txtMask As System.Windows.Forms.TextBox
    Public WithEvents lblGate As System.Windows.Forms.Label
    Public WithEvents txtGate As System.Windows.Forms.TextBox
    Public WithEvents lblStatus As System.Windows.Forms.Label
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblDevice = New System.Windows.Forms.Label()
        Me.lblIP = New System.Windows.Forms.Label()
        Me.txtIP = New System.Windows.Forms.TextBox()
        Me.lblMask = New System.Windows.Forms.Label()
        Me.txtMask = New System.Windows.Forms.TextBox()
        Me.lblGate = New System.Windows.Forms.Label()
        Me.txtGate = New System.Windows.Forms.TextBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblDevice
        '
        Me.lblDevice.Location = New System.Drawing.Point(12, 12)
        Me.lblDevice.Name = "lblDevice"
        Me.lblDevice.Size = New System.Drawing.Size(356, 20)
        Me.lblDevice.TabIndex = 0
        Me.lblDevice.Text = "lblDevice"
        '
        'lblIP
        '
        Me.lblIP.Location = New System.Drawing.Point(12, 46)
        Me.lblIP.Name = "lblIP"
        Me.lblIP.Size = New System.Drawing.Size(150, 20)
        Me.lblIP.TabIndex = 1
        Me.lblIP.Text = "lblIP"
        '
        'txtIP
        '
        Me.txtIP.Location = New System.Drawing.Point(170, 42)
        Me.txtIP.Name = "txtIP"
        Me.txtIP.Size = New System.Drawing.Size(190, 20)
        Me.txtIP.TabIndex = 2
        Me.txtIP.MaxLength = 15
        Me.txtIP.ReadOnly = True
        '
        'lblMask
        '
        Me.lblMask.Location = New System.Drawing.Point(12, 76)
        Me.lblMask.Name = "lblMask"
        Me.lblMask.Size = New System.Drawing.Size(150, 20)
        Me.lblMask.TabIndex = 3
        Me.lblMask.Text = "lblMask"
        '
        'txtMask
        '
        Me.txtMask.Location = New System.Drawing.Point(170, 72)
        Me.txtMask.Name = "txtMask"
        Me.txtMask.Size = New System.Drawing.Size(190, 20)
        Me.txtMask.TabIndex = 4
        Me.txtMask.MaxLength = 15
        '
        'lblGate
        '
        Me.lblGate.Location = New System.Drawing.Point(12, 106)
        Me.lblGate.Name = "lblGate"
        Me.lblGate.Size = New System.Drawing.Size(150, 20)
        Me.lblGate.TabIndex = 5
        Me.lblGate.Text = "lblGate"
        '
        'txtGate
        '
        Me.txtGate.Location = New System.Drawing.Point(170, 102)
        Me.txtGate.Name = "txtGate"
        Me.txtGate.Size = New System.Drawing.Size(190, 20)
        Me.txtGate.TabIndex = 6
        Me.txtGate.MaxLength = 15
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 136)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(356, 36)
        Me.lblStatus.TabIndex = 7
        Me.lblStatus.Text = ""
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(160, 184)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(96, 28)
        Me.cmdOk.TabIndex = 8
        Me.cmdOk.Text = "cmdOk"
        '
        'cmdEsc
        '
        Me.cmdEsc.Location = New System.Drawing.Point(264, 184)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(96, 28)
        Me.cmdEsc.TabIndex = 9
        Me.cmdEsc.Text = "cmdEsc"
        '
        'conf_ipF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(380, 230)
        Me.Controls.Add(Me.lblDevice)
        Me.Controls.Add(Me.lblIP)
        Me.Controls.Add(Me.txtIP)
        Me.Controls.Add(Me.lblMask)
        Me.Controls.Add(Me.txtMask)
        Me.Controls.Add(Me.lblGate)
        Me.Controls.Add(Me.txtGate)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdEsc)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "conf_ipF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "conf_ipF"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
#End Region
End Class
