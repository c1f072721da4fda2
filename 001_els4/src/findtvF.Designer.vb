<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class findtvF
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
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdSearch As System.Windows.Forms.Button
    Public WithEvents cbFind As skctrl4.ctrl_cb
    Public WithEvents lblFind As System.Windows.Forms.Label
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich. Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdSearch = New System.Windows.Forms.Button
        Me.cbFind = New skctrl4.ctrl_cb
        Me.lblFind = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(186, 42)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(123, 23)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.Text = "esc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdSearch
        '
        Me.cmdSearch.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSearch.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSearch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSearch.Location = New System.Drawing.Point(60, 42)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSearch.Size = New System.Drawing.Size(123, 23)
        Me.cmdSearch.TabIndex = 1
        Me.cmdSearch.Text = "search"
        Me.cmdSearch.UseVisualStyleBackColor = True
        '
        'cbFind
        '
        Me.cbFind.AutoFocus = False
        Me.cbFind.BackColor = System.Drawing.Color.Ivory
        Me.cbFind.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbFind.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbFind.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbFind.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbFind.ListIndex = -1
        Me.cbFind.Location = New System.Drawing.Point(118, 8)
        Me.cbFind.Name = "cbFind"
        Me.cbFind.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbFind.Size = New System.Drawing.Size(237, 21)
        Me.cbFind.TabIndex = 0
        Me.cbFind.ToolTipText = ""
        '
        'lblFind
        '
        Me.lblFind.BackColor = System.Drawing.SystemColors.Control
        Me.lblFind.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFind.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFind.Location = New System.Drawing.Point(6, 11)
        Me.lblFind.Name = "lblFind"
        Me.lblFind.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFind.Size = New System.Drawing.Size(107, 17)
        Me.lblFind.TabIndex = 3
        Me.lblFind.Text = "lblFind"
        Me.lblFind.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblFind.UseMnemonic = False
        '
        'findtvF
        '
        Me.AcceptButton = Me.cmdSearch
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(367, 78)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdSearch)
        Me.Controls.Add(Me.cbFind)
        Me.Controls.Add(Me.lblFind)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "findtvF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "findtvF"
        Me.ResumeLayout(False)

    End Sub
End Class
