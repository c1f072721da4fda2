<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class gueltigx4F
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(gueltigx4F))
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.frm1 = New System.Windows.Forms.GroupBox()
        Me.cmdMaxGU = New System.Windows.Forms.Button()
        Me.dtVon = New System.Windows.Forms.DateTimePicker()
        Me.numTage = New System.Windows.Forms.NumericUpDown()
        Me.opt4 = New System.Windows.Forms.RadioButton()
        Me.opt3 = New System.Windows.Forms.RadioButton()
        Me.opt2 = New System.Windows.Forms.RadioButton()
        Me.opt1 = New System.Windows.Forms.RadioButton()
        Me.dtBis = New System.Windows.Forms.DateTimePicker()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frm1.SuspendLayout()
        CType(Me.numTage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(48, 176)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(90, 23)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.Location = New System.Drawing.Point(142, 176)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(90, 23)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'frm1
        '
        Me.frm1.Controls.Add(Me.cmdMaxGU)
        Me.frm1.Controls.Add(Me.dtVon)
        Me.frm1.Controls.Add(Me.numTage)
        Me.frm1.Controls.Add(Me.opt4)
        Me.frm1.Controls.Add(Me.opt3)
        Me.frm1.Controls.Add(Me.opt2)
        Me.frm1.Controls.Add(Me.opt1)
        Me.frm1.Controls.Add(Me.dtBis)
        Me.frm1.Location = New System.Drawing.Point(6, 6)
        Me.frm1.Name = "frm1"
        Me.frm1.Size = New System.Drawing.Size(262, 162)
        Me.frm1.TabIndex = 0
        Me.frm1.TabStop = False
        Me.frm1.Text = "frm1"
        '
        'cmdMaxGU
        '
        Me.cmdMaxGU.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMaxGU.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdMaxGU.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdMaxGU.Image = CType(resources.GetObject("cmdMaxGU.Image"), System.Drawing.Image)
        Me.cmdMaxGU.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdMaxGU.Location = New System.Drawing.Point(194, 124)
        Me.cmdMaxGU.Name = "cmdMaxGU"
        Me.cmdMaxGU.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdMaxGU.Size = New System.Drawing.Size(27, 22)
        Me.cmdMaxGU.TabIndex = 7
        Me.cmdMaxGU.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdMaxGU.UseVisualStyleBackColor = True
        '
        'dtVon
        '
        Me.dtVon.CustomFormat = "dd.MM.yyyy  HH:mm"
        Me.dtVon.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtVon.Location = New System.Drawing.Point(70, 8)
        Me.dtVon.MinDate = New Date(1998, 1, 1, 0, 0, 0, 0)
        Me.dtVon.Name = "dtVon"
        Me.dtVon.Size = New System.Drawing.Size(120, 20)
        Me.dtVon.TabIndex = 0
        Me.dtVon.Value = New Date(2007, 2, 4, 17, 0, 0, 0)
        Me.dtVon.Visible = False
        '
        'numTage
        '
        Me.numTage.Location = New System.Drawing.Point(80, 78)
        Me.numTage.Maximum = New Decimal(New Integer() {365, 0, 0, 0})
        Me.numTage.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numTage.Name = "numTage"
        Me.numTage.Size = New System.Drawing.Size(46, 20)
        Me.numTage.TabIndex = 4
        Me.numTage.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'opt4
        '
        Me.opt4.AutoSize = True
        Me.opt4.Location = New System.Drawing.Point(32, 106)
        Me.opt4.Name = "opt4"
        Me.opt4.Size = New System.Drawing.Size(46, 17)
        Me.opt4.TabIndex = 5
        Me.opt4.TabStop = True
        Me.opt4.Text = "opt4"
        Me.opt4.UseVisualStyleBackColor = True
        '
        'opt3
        '
        Me.opt3.AutoSize = True
        Me.opt3.Location = New System.Drawing.Point(32, 80)
        Me.opt3.Name = "opt3"
        Me.opt3.Size = New System.Drawing.Size(46, 17)
        Me.opt3.TabIndex = 3
        Me.opt3.TabStop = True
        Me.opt3.Text = "opt3"
        Me.opt3.UseVisualStyleBackColor = True
        '
        'opt2
        '
        Me.opt2.AutoSize = True
        Me.opt2.Location = New System.Drawing.Point(32, 54)
        Me.opt2.Name = "opt2"
        Me.opt2.Size = New System.Drawing.Size(46, 17)
        Me.opt2.TabIndex = 2
        Me.opt2.TabStop = True
        Me.opt2.Text = "opt2"
        Me.opt2.UseVisualStyleBackColor = True
        '
        'opt1
        '
        Me.opt1.AutoSize = True
        Me.opt1.Location = New System.Drawing.Point(32, 28)
        Me.opt1.Name = "opt1"
        Me.opt1.Size = New System.Drawing.Size(46, 17)
        Me.opt1.TabIndex = 1
        Me.opt1.TabStop = True
        Me.opt1.Text = "opt1"
        Me.opt1.UseVisualStyleBackColor = True
        '
        'dtBis
        '
        Me.dtBis.CustomFormat = "dd.MM.yyyy  HH:mm"
        Me.dtBis.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtBis.Location = New System.Drawing.Point(70, 124)
        Me.dtBis.MinDate = New Date(1998, 1, 1, 0, 0, 0, 0)
        Me.dtBis.Name = "dtBis"
        Me.dtBis.Size = New System.Drawing.Size(120, 20)
        Me.dtBis.TabIndex = 6
        Me.dtBis.Value = New Date(2007, 2, 4, 18, 0, 0, 0)
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 30000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'gueltigx4F
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(276, 205)
        Me.Controls.Add(Me.frm1)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "gueltigx4F"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "gueltigx4F"
        Me.frm1.ResumeLayout(False)
        Me.frm1.PerformLayout()
        CType(Me.numTage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdEsc As System.Windows.Forms.Button
    Friend WithEvents frm1 As System.Windows.Forms.GroupBox
    Friend WithEvents dtBis As System.Windows.Forms.DateTimePicker
    Friend WithEvents opt3 As System.Windows.Forms.RadioButton
    Friend WithEvents opt2 As System.Windows.Forms.RadioButton
    Friend WithEvents opt1 As System.Windows.Forms.RadioButton
    Friend WithEvents opt4 As System.Windows.Forms.RadioButton
    Friend WithEvents numTage As System.Windows.Forms.NumericUpDown
    Friend WithEvents dtVon As System.Windows.Forms.DateTimePicker
    Public WithEvents cmdMaxGU As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
