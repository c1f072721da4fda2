<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class loadinfoF
	Inherits System.Windows.Forms.Form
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
	Public WithEvents lblLoadInfo As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblLoadInfo = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblLoadInfo
        '
        Me.lblLoadInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblLoadInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLoadInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoadInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblLoadInfo.Location = New System.Drawing.Point(4, 268)
        Me.lblLoadInfo.Name = "lblLoadInfo"
        Me.lblLoadInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLoadInfo.Size = New System.Drawing.Size(716, 112)
        Me.lblLoadInfo.TabIndex = 0
        Me.lblLoadInfo.Text = "lblLoadInfo (Z)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Z)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Z)"
        Me.lblLoadInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'loadinfoF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(724, 380)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblLoadInfo)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(73, 101)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "loadinfoF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "loadinfoF"
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
