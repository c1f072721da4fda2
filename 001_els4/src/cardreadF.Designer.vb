<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class cardreadF
#Region "Vom Windows Form-Designer generierter Code "

	'Das Formular überschreibt den Löschvorgang der Basisklasse, um Komponenten zu bereinigen.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(Disposing)
	End Sub

	'Wird vom Windows Form-Designer benötigt.
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip

	'Folgende Prozedur ist für den Windows Form-Designer erforderlich
	'Sie kann mit dem Windows Form-Designer modifiziert werden.
	'Die Prozedur nicht mit dem Code-Editor ändern.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(cardreadF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbToolBar = New System.Windows.Forms.ToolStrip
        Me._tbToolBar_Button1 = New System.Windows.Forms.ToolStripSeparator
        Me._tbToolBar_Button2 = New System.Windows.Forms.ToolStripButton
        Me._tbToolBar_Button3 = New System.Windows.Forms.ToolStripButton
        Me._tbToolBar_Button4 = New System.Windows.Forms.ToolStripSeparator
        Me._tbToolBar_Button5 = New System.Windows.Forms.ToolStripButton
        Me._tbToolBar_Button6 = New System.Windows.Forms.ToolStripButton
        Me._tbToolBar_Button7 = New System.Windows.Forms.ToolStripButton
        Me._tbToolBar_Button8 = New System.Windows.Forms.ToolStripButton
        Me.imgButtonIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.lvCardread = New skctrl4.ctrl_lv
        Me.sb2 = New System.Windows.Forms.StatusStrip
        Me._sb2_Panel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me._sb2_Panel2 = New System.Windows.Forms.ToolStripStatusLabel
        Me.imgLargeIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.imgSmallIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.lblTitle = New System.Windows.Forms.Label
        Me.mView_ListMode = New Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray(Me.components)
        Me._mView_ListMode_0 = New System.Windows.Forms.ToolStripMenuItem
        Me._mView_ListMode_1 = New System.Windows.Forms.ToolStripMenuItem
        Me._mView_ListMode_2 = New System.Windows.Forms.ToolStripMenuItem
        Me._mView_ListMode_3 = New System.Windows.Forms.ToolStripMenuItem
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip
        Me.mFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mFile_Print = New System.Windows.Forms.ToolStripMenuItem
        Me.mFile_x1 = New System.Windows.Forms.ToolStripSeparator
        Me.mFile_Exit = New System.Windows.Forms.ToolStripMenuItem
        Me.mFile_x2 = New System.Windows.Forms.ToolStripSeparator
        Me.mView = New System.Windows.Forms.ToolStripMenuItem
        Me.mView_x1 = New System.Windows.Forms.ToolStripSeparator
        Me.tbToolBar.SuspendLayout()
        Me.sb2.SuspendLayout()
        CType(Me.mView_ListMode, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainMenu1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbToolBar
        '
        Me.tbToolBar.CanOverflow = False
        Me.tbToolBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._tbToolBar_Button1, Me._tbToolBar_Button2, Me._tbToolBar_Button3, Me._tbToolBar_Button4, Me._tbToolBar_Button5, Me._tbToolBar_Button6, Me._tbToolBar_Button7, Me._tbToolBar_Button8})
        Me.tbToolBar.Location = New System.Drawing.Point(0, 24)
        Me.tbToolBar.Name = "tbToolBar"
        Me.tbToolBar.Size = New System.Drawing.Size(617, 25)
        Me.tbToolBar.TabIndex = 3
        '
        '_tbToolBar_Button1
        '
        Me._tbToolBar_Button1.AutoSize = False
        Me._tbToolBar_Button1.Name = "_tbToolBar_Button1"
        Me._tbToolBar_Button1.Size = New System.Drawing.Size(6, 25)
        '
        '_tbToolBar_Button2
        '
        Me._tbToolBar_Button2.AutoSize = False
        Me._tbToolBar_Button2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me._tbToolBar_Button2.Name = "_tbToolBar_Button2"
        Me._tbToolBar_Button2.Size = New System.Drawing.Size(24, 22)
        Me._tbToolBar_Button2.Tag = "Print"
        Me._tbToolBar_Button2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me._tbToolBar_Button2.ToolTipText = "Print"
        '
        '_tbToolBar_Button3
        '
        Me._tbToolBar_Button3.AutoSize = False
        Me._tbToolBar_Button3.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me._tbToolBar_Button3.Name = "_tbToolBar_Button3"
        Me._tbToolBar_Button3.Size = New System.Drawing.Size(24, 22)
        Me._tbToolBar_Button3.Tag = "Exit"
        Me._tbToolBar_Button3.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me._tbToolBar_Button3.ToolTipText = "Exit"
        '
        '_tbToolBar_Button4
        '
        Me._tbToolBar_Button4.AutoSize = False
        Me._tbToolBar_Button4.Name = "_tbToolBar_Button4"
        Me._tbToolBar_Button4.Size = New System.Drawing.Size(6, 25)
        '
        '_tbToolBar_Button5
        '
        Me._tbToolBar_Button5.AutoSize = False
        Me._tbToolBar_Button5.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me._tbToolBar_Button5.Name = "_tbToolBar_Button5"
        Me._tbToolBar_Button5.Size = New System.Drawing.Size(24, 22)
        Me._tbToolBar_Button5.Tag = "ViewLarge"
        Me._tbToolBar_Button5.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me._tbToolBar_Button5.ToolTipText = "Large Icon View"
        Me._tbToolBar_Button5.Visible = False
        '
        '_tbToolBar_Button6
        '
        Me._tbToolBar_Button6.AutoSize = False
        Me._tbToolBar_Button6.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me._tbToolBar_Button6.Name = "_tbToolBar_Button6"
        Me._tbToolBar_Button6.Size = New System.Drawing.Size(24, 22)
        Me._tbToolBar_Button6.Tag = "ViewSmall"
        Me._tbToolBar_Button6.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me._tbToolBar_Button6.ToolTipText = "Small Icon View"
        Me._tbToolBar_Button6.Visible = False
        '
        '_tbToolBar_Button7
        '
        Me._tbToolBar_Button7.AutoSize = False
        Me._tbToolBar_Button7.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me._tbToolBar_Button7.Name = "_tbToolBar_Button7"
        Me._tbToolBar_Button7.Size = New System.Drawing.Size(24, 22)
        Me._tbToolBar_Button7.Tag = "ViewList"
        Me._tbToolBar_Button7.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me._tbToolBar_Button7.ToolTipText = "List View"
        '
        '_tbToolBar_Button8
        '
        Me._tbToolBar_Button8.AutoSize = False
        Me._tbToolBar_Button8.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me._tbToolBar_Button8.Name = "_tbToolBar_Button8"
        Me._tbToolBar_Button8.Size = New System.Drawing.Size(24, 22)
        Me._tbToolBar_Button8.Tag = "ViewDetails"
        Me._tbToolBar_Button8.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me._tbToolBar_Button8.ToolTipText = "Details View"
        '
        'imgButtonIcons
        '
        Me.imgButtonIcons.ImageStream = CType(resources.GetObject("imgButtonIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgButtonIcons.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.imgButtonIcons.Images.SetKeyName(0, "")
        Me.imgButtonIcons.Images.SetKeyName(1, "")
        Me.imgButtonIcons.Images.SetKeyName(2, "")
        Me.imgButtonIcons.Images.SetKeyName(3, "")
        Me.imgButtonIcons.Images.SetKeyName(4, "")
        Me.imgButtonIcons.Images.SetKeyName(5, "")
        '
        'lvCardread
        '
        Me.lvCardread.AllowDrag = False
        Me.lvCardread.AutoFocus = False
        Me.lvCardread.BackColor = System.Drawing.Color.Ivory
        Me.lvCardread.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvCardread.DisableBackColorAutoSet = False
        Me.lvCardread.DisplayFind = True
        Me.lvCardread.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvCardread.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvCardread.FullRowSelect = True
        Me.lvCardread.HideSelection = False
        Me.lvCardread.Icons = Nothing
        Me.lvCardread.lKey = Nothing
        Me.lvCardread.Location = New System.Drawing.Point(0, 66)
        Me.lvCardread.Name = "lvCardread"
        Me.lvCardread.Size = New System.Drawing.Size(617, 294)
        Me.lvCardread.SmallIcons = Nothing
        Me.lvCardread.SortKey = -1
        Me.lvCardread.TabIndex = 0
        Me.lvCardread.ToolTipText = ""
        Me.lvCardread.UseCompatibleStateImageBehavior = False
        Me.lvCardread.View = System.Windows.Forms.View.Details
        '
        'sb2
        '
        Me.sb2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._sb2_Panel1, Me._sb2_Panel2})
        Me.sb2.Location = New System.Drawing.Point(0, 360)
        Me.sb2.Name = "sb2"
        Me.sb2.Size = New System.Drawing.Size(617, 22)
        Me.sb2.TabIndex = 1
        '
        '_sb2_Panel1
        '
        Me._sb2_Panel1.AutoSize = False
        Me._sb2_Panel1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me._sb2_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._sb2_Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me._sb2_Panel1.Name = "_sb2_Panel1"
        Me._sb2_Panel1.Size = New System.Drawing.Size(521, 22)
        Me._sb2_Panel1.Spring = True
        '
        '_sb2_Panel2
        '
        Me._sb2_Panel2.AutoSize = False
        Me._sb2_Panel2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me._sb2_Panel2.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._sb2_Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me._sb2_Panel2.Name = "_sb2_Panel2"
        Me._sb2_Panel2.Size = New System.Drawing.Size(81, 22)
        '
        'imgLargeIcons
        '
        Me.imgLargeIcons.ImageStream = CType(resources.GetObject("imgLargeIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgLargeIcons.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.imgLargeIcons.Images.SetKeyName(0, "sort-asc32.ico")
        Me.imgLargeIcons.Images.SetKeyName(1, "sort-des32.ico")
        Me.imgLargeIcons.Images.SetKeyName(2, "")
        Me.imgLargeIcons.Images.SetKeyName(3, "")
        Me.imgLargeIcons.Images.SetKeyName(4, "")
        Me.imgLargeIcons.Images.SetKeyName(5, "")
        Me.imgLargeIcons.Images.SetKeyName(6, "")
        Me.imgLargeIcons.Images.SetKeyName(7, "")
        Me.imgLargeIcons.Images.SetKeyName(8, "")
        Me.imgLargeIcons.Images.SetKeyName(9, "")
        Me.imgLargeIcons.Images.SetKeyName(10, "")
        Me.imgLargeIcons.Images.SetKeyName(11, "")
        Me.imgLargeIcons.Images.SetKeyName(12, "")
        Me.imgLargeIcons.Images.SetKeyName(13, "")
        Me.imgLargeIcons.Images.SetKeyName(14, "")
        '
        'imgSmallIcons
        '
        Me.imgSmallIcons.ImageStream = CType(resources.GetObject("imgSmallIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgSmallIcons.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.imgSmallIcons.Images.SetKeyName(0, "sort-asc.ico")
        Me.imgSmallIcons.Images.SetKeyName(1, "sort-des.ico")
        Me.imgSmallIcons.Images.SetKeyName(2, "")
        Me.imgSmallIcons.Images.SetKeyName(3, "")
        Me.imgSmallIcons.Images.SetKeyName(4, "")
        Me.imgSmallIcons.Images.SetKeyName(5, "")
        Me.imgSmallIcons.Images.SetKeyName(6, "")
        Me.imgSmallIcons.Images.SetKeyName(7, "")
        Me.imgSmallIcons.Images.SetKeyName(8, "")
        Me.imgSmallIcons.Images.SetKeyName(9, "")
        Me.imgSmallIcons.Images.SetKeyName(10, "")
        Me.imgSmallIcons.Images.SetKeyName(11, "")
        Me.imgSmallIcons.Images.SetKeyName(12, "")
        Me.imgSmallIcons.Images.SetKeyName(13, "")
        Me.imgSmallIcons.Images.SetKeyName(14, "")
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.SystemColors.Control
        Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(0, 49)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTitle.Size = New System.Drawing.Size(617, 17)
        Me.lblTitle.TabIndex = 4
        Me.lblTitle.Tag = " ListView:"
        Me.lblTitle.Text = "title"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblTitle.UseMnemonic = False
        '
        '_mView_ListMode_0
        '
        Me.mView_ListMode.SetIndex(Me._mView_ListMode_0, CType(0, Short))
        Me._mView_ListMode_0.Name = "_mView_ListMode_0"
        Me._mView_ListMode_0.Size = New System.Drawing.Size(105, 22)
        Me._mView_ListMode_0.Text = "large"
        Me._mView_ListMode_0.Visible = False
        '
        '_mView_ListMode_1
        '
        Me.mView_ListMode.SetIndex(Me._mView_ListMode_1, CType(1, Short))
        Me._mView_ListMode_1.Name = "_mView_ListMode_1"
        Me._mView_ListMode_1.Size = New System.Drawing.Size(105, 22)
        Me._mView_ListMode_1.Text = "small"
        Me._mView_ListMode_1.Visible = False
        '
        '_mView_ListMode_2
        '
        Me.mView_ListMode.SetIndex(Me._mView_ListMode_2, CType(2, Short))
        Me._mView_ListMode_2.Name = "_mView_ListMode_2"
        Me._mView_ListMode_2.Size = New System.Drawing.Size(105, 22)
        Me._mView_ListMode_2.Text = "list"
        '
        '_mView_ListMode_3
        '
        Me._mView_ListMode_3.Checked = True
        Me._mView_ListMode_3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mView_ListMode.SetIndex(Me._mView_ListMode_3, CType(3, Short))
        Me._mView_ListMode_3.Name = "_mView_ListMode_3"
        Me._mView_ListMode_3.Size = New System.Drawing.Size(105, 22)
        Me._mView_ListMode_3.Text = "details"
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mFile, Me.mView})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Size = New System.Drawing.Size(617, 24)
        Me.MainMenu1.TabIndex = 2
        '
        'mFile
        '
        Me.mFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mFile_Print, Me.mFile_x1, Me.mFile_Exit, Me.mFile_x2})
        Me.mFile.Name = "mFile"
        Me.mFile.Size = New System.Drawing.Size(43, 20)
        Me.mFile.Text = "mFile"
        '
        'mFile_Print
        '
        Me.mFile_Print.Name = "mFile_Print"
        Me.mFile_Print.ShortcutKeys = System.Windows.Forms.Keys.F4
        Me.mFile_Print.Size = New System.Drawing.Size(136, 22)
        Me.mFile_Print.Text = "print"
        '
        'mFile_x1
        '
        Me.mFile_x1.Name = "mFile_x1"
        Me.mFile_x1.Size = New System.Drawing.Size(133, 6)
        '
        'mFile_Exit
        '
        Me.mFile_Exit.Name = "mFile_Exit"
        Me.mFile_Exit.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
        Me.mFile_Exit.Size = New System.Drawing.Size(136, 22)
        Me.mFile_Exit.Text = "exit"
        '
        'mFile_x2
        '
        Me.mFile_x2.Name = "mFile_x2"
        Me.mFile_x2.Size = New System.Drawing.Size(133, 6)
        '
        'mView
        '
        Me.mView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mView_ListMode_0, Me._mView_ListMode_1, Me._mView_ListMode_2, Me._mView_ListMode_3, Me.mView_x1})
        Me.mView.Name = "mView"
        Me.mView.Size = New System.Drawing.Size(49, 20)
        Me.mView.Text = "mView"
        '
        'mView_x1
        '
        Me.mView_x1.Name = "mView_x1"
        Me.mView_x1.Size = New System.Drawing.Size(102, 6)
        '
        'cardreadF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(617, 382)
        Me.Controls.Add(Me.lvCardread)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.sb2)
        Me.Controls.Add(Me.tbToolBar)
        Me.Controls.Add(Me.MainMenu1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(11, 49)
        Me.Name = "cardreadF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "cardreadF"
        Me.tbToolBar.ResumeLayout(False)
        Me.tbToolBar.PerformLayout()
        Me.sb2.ResumeLayout(False)
        Me.sb2.PerformLayout()
        CType(Me.mView_ListMode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

End Sub
    Public WithEvents _tbToolBar_Button1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents _tbToolBar_Button2 As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbToolBar_Button3 As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbToolBar_Button4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents _tbToolBar_Button5 As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbToolBar_Button6 As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbToolBar_Button7 As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbToolBar_Button8 As System.Windows.Forms.ToolStripButton
    Public WithEvents tbToolBar As System.Windows.Forms.ToolStrip
    Public WithEvents lvCardread As skctrl4.ctrl_lv
    Public WithEvents _sb2_Panel1 As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents _sb2_Panel2 As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents sb2 As System.Windows.Forms.StatusStrip
    Public WithEvents imgButtonIcons As System.Windows.Forms.ImageList
    Public WithEvents imgLargeIcons As System.Windows.Forms.ImageList
    Public WithEvents imgSmallIcons As System.Windows.Forms.ImageList
    Public WithEvents lblTitle As System.Windows.Forms.Label
    Public WithEvents mView_ListMode As Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray
    Public WithEvents mFile_Print As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mFile_Exit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _mView_ListMode_0 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _mView_ListMode_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _mView_ListMode_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _mView_ListMode_3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mView As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mFile_x2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mView_x1 As System.Windows.Forms.ToolStripSeparator
#End Region
End Class
