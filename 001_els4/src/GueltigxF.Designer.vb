<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class gueltigxF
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(gueltigxF))
        Me.cmdPanel = New System.Windows.Forms.TableLayoutPanel
        Me.cmdDel = New System.Windows.Forms.Button
        Me.cmdNew = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.lvGUX = New skctrl4.ctrl_lv
        Me.frm1 = New System.Windows.Forms.GroupBox
        Me.lblInfo = New System.Windows.Forms.Label
        Me.imgSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdPanel.SuspendLayout()
        Me.frm1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdPanel
        '
        Me.cmdPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPanel.ColumnCount = 3
        Me.cmdPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.cmdPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.cmdPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.cmdPanel.Controls.Add(Me.cmdDel, 0, 0)
        Me.cmdPanel.Controls.Add(Me.cmdNew, 1, 0)
        Me.cmdPanel.Controls.Add(Me.cmdEsc, 2, 0)
        Me.cmdPanel.Location = New System.Drawing.Point(10, 384)
        Me.cmdPanel.Name = "cmdPanel"
        Me.cmdPanel.RowCount = 1
        Me.cmdPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.cmdPanel.Size = New System.Drawing.Size(450, 52)
        Me.cmdPanel.TabIndex = 2
        '
        'cmdDel
        '
        Me.cmdDel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdDel.Image = CType(resources.GetObject("cmdDel.Image"), System.Drawing.Image)
        Me.cmdDel.Location = New System.Drawing.Point(5, 7)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(140, 38)
        Me.cmdDel.TabIndex = 0
        Me.cmdDel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdDel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdNew
        '
        Me.cmdNew.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdNew.Image = CType(resources.GetObject("cmdNew.Image"), System.Drawing.Image)
        Me.cmdNew.Location = New System.Drawing.Point(155, 7)
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(140, 38)
        Me.cmdNew.TabIndex = 1
        Me.cmdNew.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdNew.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdEsc
        '
        Me.cmdEsc.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.Image = CType(resources.GetObject("cmdEsc.Image"), System.Drawing.Image)
        Me.cmdEsc.Location = New System.Drawing.Point(305, 7)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(140, 38)
        Me.cmdEsc.TabIndex = 2
        Me.cmdEsc.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdEsc.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'lvGUX
        '
        Me.lvGUX.AllowDrag = False
        Me.lvGUX.AutoFocus = False
        Me.lvGUX.BackColor = System.Drawing.Color.Ivory
        Me.lvGUX.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvGUX.DisableBackColorAutoSet = False
        Me.lvGUX.DisplayFind = True
        Me.lvGUX.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvGUX.FullRowSelect = True
        Me.lvGUX.HideSelection = False
        Me.lvGUX.Icons = Nothing
        Me.lvGUX.lKey = Nothing
        Me.lvGUX.Location = New System.Drawing.Point(10, 70)
        Me.lvGUX.Name = "lvGUX"
        Me.lvGUX.Size = New System.Drawing.Size(448, 310)
        Me.lvGUX.SmallIcons = Nothing
        Me.lvGUX.SortKey = -1
        Me.lvGUX.TabIndex = 1
        Me.lvGUX.ToolTipText = ""
        Me.lvGUX.UseCompatibleStateImageBehavior = False
        Me.lvGUX.View = System.Windows.Forms.View.Details
        '
        'frm1
        '
        Me.frm1.Controls.Add(Me.lblInfo)
        Me.frm1.Location = New System.Drawing.Point(11, 10)
        Me.frm1.Name = "frm1"
        Me.frm1.Size = New System.Drawing.Size(446, 54)
        Me.frm1.TabIndex = 0
        Me.frm1.TabStop = False
        Me.frm1.Text = "frm1"
        '
        'lblInfo
        '
        Me.lblInfo.ForeColor = System.Drawing.Color.Blue
        Me.lblInfo.Location = New System.Drawing.Point(6, 24)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(436, 28)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "lbl1"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblInfo.UseMnemonic = False
        '
        'imgSmall
        '
        Me.imgSmall.ImageStream = CType(resources.GetObject("imgSmall.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgSmall.TransparentColor = System.Drawing.Color.Transparent
        Me.imgSmall.Images.SetKeyName(0, "sort-asc.ico")
        Me.imgSmall.Images.SetKeyName(1, "sort-des.ico")
        Me.imgSmall.Images.SetKeyName(2, "gueltig2-16.ico")
        '
        'gueltigxF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(467, 438)
        Me.Controls.Add(Me.frm1)
        Me.Controls.Add(Me.lvGUX)
        Me.Controls.Add(Me.cmdPanel)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "gueltigxF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frm_gueltigx"
        Me.cmdPanel.ResumeLayout(False)
        Me.frm1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdEsc As System.Windows.Forms.Button
    Friend WithEvents cmdDel As System.Windows.Forms.Button
    Friend WithEvents cmdNew As System.Windows.Forms.Button
    Friend WithEvents lvGUX As skctrl4.ctrl_lv
    Friend WithEvents frm1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents imgSmall As System.Windows.Forms.ImageList
End Class
