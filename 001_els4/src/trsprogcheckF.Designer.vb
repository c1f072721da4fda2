<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class trsprogcheckF
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.frm1 = New System.Windows.Forms.GroupBox()
        Me.chkListAll = New System.Windows.Forms.CheckBox()
        Me.pb1 = New System.Windows.Forms.ProgressBar()
        Me.lblPercent = New System.Windows.Forms.Label()
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.frm1.SuspendLayout()
        Me.SuspendLayout()
        '
        'frm1
        '
        Me.frm1.Controls.Add(Me.chkListAll)
        Me.frm1.Controls.Add(Me.pb1)
        Me.frm1.Controls.Add(Me.lblPercent)
        Me.frm1.Location = New System.Drawing.Point(8, 8)
        Me.frm1.Name = "frm1"
        Me.frm1.Size = New System.Drawing.Size(372, 104)
        Me.frm1.TabIndex = 2
        Me.frm1.TabStop = False
        '
        'chkListAll
        '
        Me.chkListAll.Location = New System.Drawing.Point(76, 68)
        Me.chkListAll.Name = "chkListAll"
        Me.chkListAll.Size = New System.Drawing.Size(272, 32)
        Me.chkListAll.TabIndex = 2
        Me.chkListAll.Text = "chkListAll"
        Me.chkListAll.UseVisualStyleBackColor = True
        '
        'pb1
        '
        Me.pb1.Location = New System.Drawing.Point(28, 44)
        Me.pb1.Name = "pb1"
        Me.pb1.Size = New System.Drawing.Size(320, 20)
        Me.pb1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pb1.TabIndex = 1
        '
        'lblPercent
        '
        Me.lblPercent.Location = New System.Drawing.Point(8, 24)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(360, 20)
        Me.lblPercent.TabIndex = 0
        Me.lblPercent.Text = "lblPercent"
        Me.lblPercent.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdStart
        '
        Me.cmdStart.Location = New System.Drawing.Point(108, 120)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(164, 26)
        Me.cmdStart.TabIndex = 0
        Me.cmdStart.Text = "cmdStart"
        Me.cmdStart.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.Location = New System.Drawing.Point(276, 120)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(104, 26)
        Me.cmdEsc.TabIndex = 1
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'trsprogcheckF
        '
        Me.AcceptButton = Me.cmdStart
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        ' Text before ClientSize: Mono frames a form without control box and text as one without caption
        ' and keeps that size when the caption comes, taking it from the client area (Start and Fertig were cut off)
        Me.Text = "trsprogcheckF"
        Me.ClientSize = New System.Drawing.Size(389, 152)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdStart)
        Me.Controls.Add(Me.frm1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "trsprogcheckF"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.frm1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents frm1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblPercent As System.Windows.Forms.Label
    Friend WithEvents pb1 As System.Windows.Forms.ProgressBar
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents cmdEsc As System.Windows.Forms.Button
    Friend WithEvents chkListAll As System.Windows.Forms.CheckBox
End Class
