<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class gueltigx2F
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
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.frm1 = New System.Windows.Forms.GroupBox()
        Me.lblBis = New System.Windows.Forms.Label()
        Me.dtBis = New System.Windows.Forms.DateTimePicker()
        Me.lblVon = New System.Windows.Forms.Label()
        Me.dtVon = New System.Windows.Forms.DateTimePicker()
        Me.frm1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(228, 70)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(90, 23)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.Location = New System.Drawing.Point(326, 70)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(90, 23)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'frm1
        '
        Me.frm1.Controls.Add(Me.lblBis)
        Me.frm1.Controls.Add(Me.dtBis)
        Me.frm1.Controls.Add(Me.lblVon)
        Me.frm1.Controls.Add(Me.dtVon)
        Me.frm1.Location = New System.Drawing.Point(6, 6)
        Me.frm1.Name = "frm1"
        Me.frm1.Size = New System.Drawing.Size(410, 60)
        Me.frm1.TabIndex = 0
        Me.frm1.TabStop = False
        Me.frm1.Text = "frm1"
        '
        'lblBis
        '
        Me.lblBis.Location = New System.Drawing.Point(244, 24)
        Me.lblBis.Name = "lblBis"
        Me.lblBis.Size = New System.Drawing.Size(34, 16)
        Me.lblBis.TabIndex = 3
        Me.lblBis.Text = "x-x"
        Me.lblBis.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtBis
        '
        Me.dtBis.CustomFormat = "dd.MM.yyyy  HH:mm"
        Me.dtBis.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtBis.Location = New System.Drawing.Point(280, 22)
        Me.dtBis.MinDate = New Date(2006, 1, 1, 0, 0, 0, 0)
        Me.dtBis.Name = "dtBis"
        Me.dtBis.Size = New System.Drawing.Size(120, 20)
        Me.dtBis.TabIndex = 4
        '
        'lblVon
        '
        Me.lblVon.Location = New System.Drawing.Point(4, 24)
        Me.lblVon.Name = "lblVon"
        Me.lblVon.Size = New System.Drawing.Size(116, 16)
        Me.lblVon.TabIndex = 0
        Me.lblVon.Text = "lblVon"
        Me.lblVon.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtVon
        '
        Me.dtVon.CustomFormat = "dd.MM.yyyy  HH:mm"
        Me.dtVon.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtVon.Location = New System.Drawing.Point(122, 22)
        Me.dtVon.MinDate = New Date(2006, 1, 1, 0, 0, 0, 0)
        Me.dtVon.Name = "dtVon"
        Me.dtVon.Size = New System.Drawing.Size(120, 20)
        Me.dtVon.TabIndex = 1
        '
        'gueltigx2F
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(424, 97)
        Me.Controls.Add(Me.frm1)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOk)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "gueltigx2F"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "gueltigx2F"
        Me.frm1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdEsc As System.Windows.Forms.Button
    Friend WithEvents frm1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblBis As System.Windows.Forms.Label
    Friend WithEvents dtBis As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblVon As System.Windows.Forms.Label
    Friend WithEvents dtVon As System.Windows.Forms.DateTimePicker
End Class
