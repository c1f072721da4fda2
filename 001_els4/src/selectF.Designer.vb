<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class selectF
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

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(selectF))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.lstSort = New skctrl4.ctrl_lst()
		Me.cmdEsc = New System.Windows.Forms.Button()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.imgTreeIcons = New System.Windows.Forms.ImageList(Me.components)
		Me.lblSelect = New System.Windows.Forms.Label()
		Me.lvSelect = New skctrl4.ctrl_lv()
		Me.lvX = New skctrl4.ctrl_lv()
		Me.SuspendLayout
		'
		'lstSort
		'
		Me.lstSort.AutoFocus = false
		Me.lstSort.BackColor = System.Drawing.Color.Ivory
		Me.lstSort.BackColorDefault = System.Drawing.Color.Ivory
		Me.lstSort.Cursor = System.Windows.Forms.Cursors.Default
		Me.lstSort.EditBackColor = System.Drawing.SystemColors.Window
		Me.lstSort.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lstSort.ListIndex = -1
		Me.lstSort.Location = New System.Drawing.Point(316, 260)
		Me.lstSort.Name = "lstSort"
		Me.lstSort.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lstSort.Size = New System.Drawing.Size(61, 30)
		Me.lstSort.Sorted = true
		Me.lstSort.TabIndex = 6
		Me.lstSort.TabStop = false
		Me.lstSort.ToolTipText = ""
		Me.lstSort.Visible = false
		'
		'cmdEsc
		'
		Me.cmdEsc.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEsc.Location = New System.Drawing.Point(216, 273)
		Me.cmdEsc.Name = "cmdEsc"
		Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEsc.Size = New System.Drawing.Size(89, 27)
		Me.cmdEsc.TabIndex = 2
		Me.cmdEsc.Text = "cmdEsc"
		Me.cmdEsc.UseVisualStyleBackColor = true
		'
		'cmdOK
		'
		Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(108, 273)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(89, 27)
		Me.cmdOK.TabIndex = 1
		Me.cmdOK.Text = "cmdOK"
		Me.cmdOK.UseVisualStyleBackColor = true
		'
		'imgTreeIcons
		'
		Me.imgTreeIcons.ImageStream = CType(resources.GetObject("imgTreeIcons.ImageStream"),System.Windows.Forms.ImageListStreamer)
		Me.imgTreeIcons.TransparentColor = System.Drawing.Color.White
		Me.imgTreeIcons.Images.SetKeyName(0, "sort-asc.ico")
		Me.imgTreeIcons.Images.SetKeyName(1, "sort-des.ico")
		Me.imgTreeIcons.Images.SetKeyName(2, "new16.ico")
		Me.imgTreeIcons.Images.SetKeyName(3, "")
		Me.imgTreeIcons.Images.SetKeyName(4, "pg16.ico")
		Me.imgTreeIcons.Images.SetKeyName(5, "trspndr16.ico")
		Me.imgTreeIcons.Images.SetKeyName(6, "switch1-16.ico")
		Me.imgTreeIcons.Images.SetKeyName(7, "modem5-16.ico")
		Me.imgTreeIcons.Images.SetKeyName(8, "mandant-16.ico")
		Me.imgTreeIcons.Images.SetKeyName(9, "printer16.ico")
		Me.imgTreeIcons.Images.SetKeyName(10, "lse-16.ico")
		Me.imgTreeIcons.Images.SetKeyName(11, "")
		Me.imgTreeIcons.Images.SetKeyName(12, "area16.ico")
		Me.imgTreeIcons.Images.SetKeyName(13, "line16.ico")
		Me.imgTreeIcons.Images.SetKeyName(14, "zeitzone16.ico")
		Me.imgTreeIcons.Images.SetKeyName(15, "user16.ico")
		Me.imgTreeIcons.Images.SetKeyName(16, "")
		Me.imgTreeIcons.Images.SetKeyName(17, "stg-oem-16.ico")
		Me.imgTreeIcons.Images.SetKeyName(18, "pda-16.ico")
		Me.imgTreeIcons.Images.SetKeyName(19, "butler16-2.ico")
		Me.imgTreeIcons.Images.SetKeyName(20, "butlertrsp16.ico")
		Me.imgTreeIcons.Images.SetKeyName(21, "kds-mio16.ico")
		Me.imgTreeIcons.Images.SetKeyName(22, "deister16.ico")
		Me.imgTreeIcons.Images.SetKeyName(23, "deister16-2.ico")
		Me.imgTreeIcons.Images.SetKeyName(24, "ptg-16.ico")
		Me.imgTreeIcons.Images.SetKeyName(25, "hitag2-16.ico")
		Me.imgTreeIcons.Images.SetKeyName(26, "hitag1-16.ico")
		Me.imgTreeIcons.Images.SetKeyName(27, "hitagS-16.ico")
		Me.imgTreeIcons.Images.SetKeyName(28, "pc04-16.ico")
		Me.imgTreeIcons.Images.SetKeyName(29, "thekla.ico")
		Me.imgTreeIcons.Images.SetKeyName(30, "acm-16.ico")
		Me.imgTreeIcons.Images.SetKeyName(31, "em410-16.ico")
		Me.imgTreeIcons.Images.SetKeyName(32, "em415-16.ico")
		Me.imgTreeIcons.Images.SetKeyName(33, "knauf_16x16_3D_gruen.ico")
		Me.imgTreeIcons.Images.SetKeyName(34, "dom_itt16.ico")
		Me.imgTreeIcons.Images.SetKeyName(35, "pro-bsl-16.ico")
		'
		'lblSelect
		'
		Me.lblSelect.Anchor = System.Windows.Forms.AnchorStyles.Top
		Me.lblSelect.BackColor = System.Drawing.SystemColors.Control
		Me.lblSelect.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblSelect.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(192,Byte),Integer))
		Me.lblSelect.Location = New System.Drawing.Point(4, 12)
		Me.lblSelect.Name = "lblSelect"
		Me.lblSelect.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblSelect.Size = New System.Drawing.Size(409, 17)
		Me.lblSelect.TabIndex = 3
		Me.lblSelect.Text = "Select"
		Me.lblSelect.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Me.lblSelect.UseMnemonic = false
		'
		'lvSelect
		'
		Me.lvSelect.AllowDrag = false
		Me.lvSelect.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
		Me.lvSelect.AutoFocus = false
		Me.lvSelect.BackColor = System.Drawing.Color.Ivory
		Me.lvSelect.BackColorDefault = System.Drawing.Color.Ivory
		Me.lvSelect.DisableBackColorAutoSet = false
		Me.lvSelect.DisplayFind = true
		Me.lvSelect.EditBackColor = System.Drawing.SystemColors.Window
		Me.lvSelect.FullRowSelect = true
		Me.lvSelect.HideSelection = false
		Me.lvSelect.Icons = Nothing
		Me.lvSelect.lKey = Nothing
		Me.lvSelect.Location = New System.Drawing.Point(8, 36)
		Me.lvSelect.MultiSelect = false
		Me.lvSelect.Name = "lvSelect"
		Me.lvSelect.Size = New System.Drawing.Size(401, 225)
		Me.lvSelect.SmallIcons = Nothing
		Me.lvSelect.SortKey = -1
		Me.lvSelect.TabIndex = 0
		Me.lvSelect.ToolTipText = ""
		Me.lvSelect.UseCompatibleStateImageBehavior = false
		Me.lvSelect.View = System.Windows.Forms.View.Details
		'
		'lvX
		'
		Me.lvX.AllowDrag = false
		Me.lvX.AutoFocus = false
		Me.lvX.BackColor = System.Drawing.Color.Ivory
		Me.lvX.BackColorDefault = System.Drawing.Color.Ivory
		Me.lvX.DisableBackColorAutoSet = false
		Me.lvX.DisplayFind = true
		Me.lvX.EditBackColor = System.Drawing.SystemColors.Window
		Me.lvX.FullRowSelect = true
		Me.lvX.HideSelection = false
		Me.lvX.Icons = Nothing
		Me.lvX.lKey = Nothing
		Me.lvX.Location = New System.Drawing.Point(20, 248)
		Me.lvX.MultiSelect = false
		Me.lvX.Name = "lvX"
		Me.lvX.Size = New System.Drawing.Size(67, 39)
		Me.lvX.SmallIcons = Nothing
		Me.lvX.SortKey = -1
		Me.lvX.TabIndex = 4
		Me.lvX.ToolTipText = ""
		Me.lvX.UseCompatibleStateImageBehavior = false
		Me.lvX.View = System.Windows.Forms.View.Details
		Me.lvX.Visible = false
		'
		'selectF
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdEsc
		Me.ClientSize = New System.Drawing.Size(418, 308)
		Me.Controls.Add(Me.lstSort)
		Me.Controls.Add(Me.lvSelect)
		Me.Controls.Add(Me.lvX)
		Me.Controls.Add(Me.cmdEsc)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.lblSelect)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = true
		Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
		Me.KeyPreview = true
		Me.Location = New System.Drawing.Point(4, 23)
		Me.MaximizeBox = false
		Me.MinimizeBox = false
		Me.Name = "selectF"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = false
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "selectF"
		Me.ResumeLayout(false)

End Sub
	Public ToolTip1 As Windows.Forms.ToolTip
	Public WithEvents lstSort As skctrl4.ctrl_lst
	Public WithEvents lvSelect As skctrl4.ctrl_lv
	Public WithEvents lvX As skctrl4.ctrl_lv
	Public WithEvents cmdEsc As Windows.Forms.Button
	Public WithEvents cmdOK As Windows.Forms.Button
	Public WithEvents imgTreeIcons As Windows.Forms.ImageList
	Public WithEvents lblSelect As Windows.Forms.Label
End Class
