<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class debugF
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
        Me.lstDebug = New skctrl4.ctrl_lst
        Me.SuspendLayout()
        '
        'lstDebug
        '
        Me.lstDebug.AutoFocus = False
        Me.lstDebug.BackColor = System.Drawing.Color.Ivory
        Me.lstDebug.BackColorDefault = System.Drawing.Color.Ivory
        Me.lstDebug.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstDebug.EditBackColor = System.Drawing.SystemColors.Window
        Me.lstDebug.ListIndex = -1
        Me.lstDebug.Location = New System.Drawing.Point(0, 0)
        Me.lstDebug.Name = "lstDebug"
        Me.lstDebug.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstDebug.Size = New System.Drawing.Size(420, 147)
        Me.lstDebug.TabIndex = 0
        Me.lstDebug.ToolTipText = ""
        '
        'debugF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(420, 153)
        Me.Controls.Add(Me.lstDebug)
        Me.DoubleBuffered = True
        Me.MaximizeBox = False
        Me.Name = "debugF"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "debugF"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstDebug As skctrl4.ctrl_lst
End Class
