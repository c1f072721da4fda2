<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cardshowF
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(cardshowF))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
		Me.lstM1 = New skctrl4.ctrl_lst()
		Me.lvCardShow = New skctrl4.ctrl_lv()
		Me.tbToolBar = New System.Windows.Forms.ToolStrip()
		Me.imgButtonIcons = New System.Windows.Forms.ImageList(Me.components)
		Me._tbToolBar_Button1 = New System.Windows.Forms.ToolStripSeparator()
		Me._tbToolBar_Button2 = New System.Windows.Forms.ToolStripButton()
		Me._tbToolBar_Button3 = New System.Windows.Forms.ToolStripButton()
		Me._tbToolBar_Button4 = New System.Windows.Forms.ToolStripSeparator()
		Me._tbToolBar_Button5 = New System.Windows.Forms.ToolStripButton()
		Me._tbToolBar_Button6 = New System.Windows.Forms.ToolStripButton()
		Me._tbToolBar_Button7 = New System.Windows.Forms.ToolStripButton()
		Me._tbToolBar_Button8 = New System.Windows.Forms.ToolStripButton()
		Me._tbToolBar_Button9 = New System.Windows.Forms.ToolStripSeparator()
		Me._tbToolBar_Button10 = New System.Windows.Forms.ToolStripButton()
		Me.sb1 = New System.Windows.Forms.StatusStrip()
		Me._sb1_Panel1 = New System.Windows.Forms.ToolStripStatusLabel()
		Me._sb1_Panel2 = New System.Windows.Forms.ToolStripStatusLabel()
		Me.imgLargeIcons = New System.Windows.Forms.ImageList(Me.components)
		Me.imgSmallIcons = New System.Windows.Forms.ImageList(Me.components)
		Me.lblTitle = New System.Windows.Forms.Label()
		Me.mView_ListMode = New Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray(Me.components)
		Me._mView_ListMode_0 = New System.Windows.Forms.ToolStripMenuItem()
		Me._mView_ListMode_1 = New System.Windows.Forms.ToolStripMenuItem()
		Me._mView_ListMode_2 = New System.Windows.Forms.ToolStripMenuItem()
		Me._mView_ListMode_3 = New System.Windows.Forms.ToolStripMenuItem()
		Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
		Me.mFile = New System.Windows.Forms.ToolStripMenuItem()
		Me.mFile_Print = New System.Windows.Forms.ToolStripMenuItem()
		Me.mFile_x1 = New System.Windows.Forms.ToolStripSeparator()
		Me.mFile_Exit = New System.Windows.Forms.ToolStripMenuItem()
		Me.mFile_x2 = New System.Windows.Forms.ToolStripSeparator()
		Me.mView = New System.Windows.Forms.ToolStripMenuItem()
		Me.mView_x1 = New System.Windows.Forms.ToolStripSeparator()
		Me.mGrants = New System.Windows.Forms.ToolStripMenuItem()
		Me.mGrants_Edit = New System.Windows.Forms.ToolStripMenuItem()
		Me.mGrants_SBits = New System.Windows.Forms.ToolStripMenuItem()
		Me.mGrants_Delete = New System.Windows.Forms.ToolStripMenuItem()
		Me.mGrants_x1 = New System.Windows.Forms.ToolStripSeparator()
		Me.mStamm = New System.Windows.Forms.ToolStripMenuItem()
		Me.mStamm_Edit = New System.Windows.Forms.ToolStripMenuItem()
		Me.mStamm_x1 = New System.Windows.Forms.ToolStripSeparator()
		Me.cmsGrants = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.cmsGrants_Edit = New System.Windows.Forms.ToolStripMenuItem()
		Me.cmsGrants_SBits = New System.Windows.Forms.ToolStripMenuItem()
		Me.cmsGrants_Delete = New System.Windows.Forms.ToolStripMenuItem()
		Me.cmsStamm = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.cmsStamm_Edit = New System.Windows.Forms.ToolStripMenuItem()
		Me.tbToolBar.SuspendLayout()
		Me.sb1.SuspendLayout()
		CType(Me.mView_ListMode, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.MainMenu1.SuspendLayout()
		Me.cmsGrants.SuspendLayout()
		Me.cmsStamm.SuspendLayout()
		Me.SuspendLayout()
		'
		'Timer1
		'
		Me.Timer1.Interval = 1
		'
		'lstM1
		'
		Me.lstM1.AutoFocus = False
		Me.lstM1.BackColor = System.Drawing.Color.Ivory
		Me.lstM1.BackColorDefault = System.Drawing.Color.Ivory
		Me.lstM1.EditBackColor = System.Drawing.SystemColors.Window
		Me.lstM1.ListIndex = -1
		Me.lstM1.Location = New System.Drawing.Point(46, 310)
		Me.lstM1.Name = "lstM1"
		Me.lstM1.Size = New System.Drawing.Size(73, 30)
		Me.lstM1.TabIndex = 1
		Me.lstM1.ToolTipText = ""
		Me.lstM1.Visible = False
		'
		'lvCardShow
		'
		Me.lvCardShow.AllowDrag = False
		Me.lvCardShow.AutoFocus = False
		Me.lvCardShow.BackColor = System.Drawing.Color.Ivory
		Me.lvCardShow.BackColorDefault = System.Drawing.Color.Ivory
		Me.lvCardShow.DisableBackColorAutoSet = False
		Me.lvCardShow.DisplayFind = True
		Me.lvCardShow.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lvCardShow.EditBackColor = System.Drawing.SystemColors.Window
		Me.lvCardShow.FullRowSelect = True
		Me.lvCardShow.HideSelection = False
		Me.lvCardShow.Icons = Nothing
		Me.lvCardShow.lKey = Nothing
		Me.lvCardShow.Location = New System.Drawing.Point(0, 66)
		Me.lvCardShow.Name = "lvCardShow"
		Me.lvCardShow.Size = New System.Drawing.Size(617, 294)
		Me.lvCardShow.SmallIcons = Nothing
		Me.lvCardShow.SortKey = -1
		Me.lvCardShow.TabIndex = 0
		Me.lvCardShow.ToolTipText = ""
		Me.lvCardShow.UseCompatibleStateImageBehavior = False
		Me.lvCardShow.View = System.Windows.Forms.View.Details
		'
		'tbToolBar
		'
		Me.tbToolBar.AllowMerge = False
		Me.tbToolBar.CanOverflow = False
		Me.tbToolBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.tbToolBar.ImageList = Me.imgButtonIcons
		Me.tbToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._tbToolBar_Button1, Me._tbToolBar_Button2, Me._tbToolBar_Button3, Me._tbToolBar_Button4, Me._tbToolBar_Button5, Me._tbToolBar_Button6, Me._tbToolBar_Button7, Me._tbToolBar_Button8, Me._tbToolBar_Button9, Me._tbToolBar_Button10})
		Me.tbToolBar.Location = New System.Drawing.Point(0, 24)
		Me.tbToolBar.Name = "tbToolBar"
		Me.tbToolBar.Size = New System.Drawing.Size(617, 25)
		Me.tbToolBar.TabIndex = 4
		'
		'imgButtonIcons
		'
		Me.imgButtonIcons.ImageStream = CType(resources.GetObject("imgButtonIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imgButtonIcons.TransparentColor = System.Drawing.Color.Transparent
		Me.imgButtonIcons.Images.SetKeyName(0, "")
		Me.imgButtonIcons.Images.SetKeyName(1, "")
		Me.imgButtonIcons.Images.SetKeyName(2, "")
		Me.imgButtonIcons.Images.SetKeyName(3, "")
		Me.imgButtonIcons.Images.SetKeyName(4, "")
		Me.imgButtonIcons.Images.SetKeyName(5, "")
		Me.imgButtonIcons.Images.SetKeyName(6, "")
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
		Me._tbToolBar_Button2.ImageIndex = 0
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
		Me._tbToolBar_Button3.ImageIndex = 1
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
		Me._tbToolBar_Button5.ImageIndex = 2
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
		Me._tbToolBar_Button6.ImageIndex = 3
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
		Me._tbToolBar_Button7.ImageIndex = 4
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
		Me._tbToolBar_Button8.ImageIndex = 5
		Me._tbToolBar_Button8.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button8.Name = "_tbToolBar_Button8"
		Me._tbToolBar_Button8.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button8.Tag = "ViewDetails"
		Me._tbToolBar_Button8.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button8.ToolTipText = "Details View"
		'
		'_tbToolBar_Button9
		'
		Me._tbToolBar_Button9.AutoSize = False
		Me._tbToolBar_Button9.Name = "_tbToolBar_Button9"
		Me._tbToolBar_Button9.Size = New System.Drawing.Size(6, 25)
		'
		'_tbToolBar_Button10
		'
		Me._tbToolBar_Button10.AutoSize = False
		Me._tbToolBar_Button10.ImageIndex = 6
		Me._tbToolBar_Button10.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me._tbToolBar_Button10.Name = "_tbToolBar_Button10"
		Me._tbToolBar_Button10.Size = New System.Drawing.Size(24, 22)
		Me._tbToolBar_Button10.Tag = "GrantsEdit"
		Me._tbToolBar_Button10.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me._tbToolBar_Button10.ToolTipText = "Grants Edit"
		Me._tbToolBar_Button10.Visible = False
		'
		'sb1
		'
		Me.sb1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._sb1_Panel1, Me._sb1_Panel2})
		Me.sb1.Location = New System.Drawing.Point(0, 360)
		Me.sb1.Name = "sb1"
		Me.sb1.Size = New System.Drawing.Size(617, 22)
		Me.sb1.TabIndex = 2
		'
		'_sb1_Panel1
		'
		Me._sb1_Panel1.AutoSize = False
		Me._sb1_Panel1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me._sb1_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._sb1_Panel1.Margin = New System.Windows.Forms.Padding(0)
		Me._sb1_Panel1.Name = "_sb1_Panel1"
		Me._sb1_Panel1.Size = New System.Drawing.Size(521, 22)
		Me._sb1_Panel1.Spring = True
		'
		'_sb1_Panel2
		'
		Me._sb1_Panel2.AutoSize = False
		Me._sb1_Panel2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me._sb1_Panel2.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me._sb1_Panel2.Margin = New System.Windows.Forms.Padding(0)
		Me._sb1_Panel2.Name = "_sb1_Panel2"
		Me._sb1_Panel2.Size = New System.Drawing.Size(81, 22)
		'
		'imgLargeIcons
		'
		Me.imgLargeIcons.ImageStream = CType(resources.GetObject("imgLargeIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imgLargeIcons.TransparentColor = System.Drawing.Color.Transparent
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
		Me.imgLargeIcons.Images.SetKeyName(15, "")
		Me.imgLargeIcons.Images.SetKeyName(16, "")
		Me.imgLargeIcons.Images.SetKeyName(17, "")
		Me.imgLargeIcons.Images.SetKeyName(18, "")
		Me.imgLargeIcons.Images.SetKeyName(19, "")
		Me.imgLargeIcons.Images.SetKeyName(20, "")
		Me.imgLargeIcons.Images.SetKeyName(21, "")
		'
		'imgSmallIcons
		'
		Me.imgSmallIcons.ImageStream = CType(resources.GetObject("imgSmallIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imgSmallIcons.TransparentColor = System.Drawing.Color.Transparent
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
		Me.imgSmallIcons.Images.SetKeyName(15, "")
		Me.imgSmallIcons.Images.SetKeyName(16, "")
		Me.imgSmallIcons.Images.SetKeyName(17, "")
		Me.imgSmallIcons.Images.SetKeyName(18, "")
		Me.imgSmallIcons.Images.SetKeyName(19, "")
		Me.imgSmallIcons.Images.SetKeyName(20, "")
		Me.imgSmallIcons.Images.SetKeyName(21, "")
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
		Me.lblTitle.TabIndex = 5
		Me.lblTitle.Tag = " ListView:"
		Me.lblTitle.Text = "title"
		Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Me.lblTitle.UseMnemonic = False
		'
		'mView_ListMode
		'
		'
		'_mView_ListMode_0
		'
		Me.mView_ListMode.SetIndex(Me._mView_ListMode_0, CType(0, Short))
		Me._mView_ListMode_0.Name = "_mView_ListMode_0"
		Me._mView_ListMode_0.Size = New System.Drawing.Size(116, 22)
		Me._mView_ListMode_0.Text = "large"
		Me._mView_ListMode_0.Visible = False
		'
		'_mView_ListMode_1
		'
		Me.mView_ListMode.SetIndex(Me._mView_ListMode_1, CType(1, Short))
		Me._mView_ListMode_1.Name = "_mView_ListMode_1"
		Me._mView_ListMode_1.Size = New System.Drawing.Size(116, 22)
		Me._mView_ListMode_1.Text = "small"
		Me._mView_ListMode_1.Visible = False
		'
		'_mView_ListMode_2
		'
		Me.mView_ListMode.SetIndex(Me._mView_ListMode_2, CType(2, Short))
		Me._mView_ListMode_2.Name = "_mView_ListMode_2"
		Me._mView_ListMode_2.Size = New System.Drawing.Size(116, 22)
		Me._mView_ListMode_2.Text = "list"
		'
		'_mView_ListMode_3
		'
		Me._mView_ListMode_3.Checked = True
		Me._mView_ListMode_3.CheckState = System.Windows.Forms.CheckState.Checked
		Me.mView_ListMode.SetIndex(Me._mView_ListMode_3, CType(3, Short))
		Me._mView_ListMode_3.Name = "_mView_ListMode_3"
		Me._mView_ListMode_3.Size = New System.Drawing.Size(116, 22)
		Me._mView_ListMode_3.Text = "details"
		'
		'MainMenu1
		'
		Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mFile, Me.mView, Me.mGrants, Me.mStamm})
		Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
		Me.MainMenu1.Name = "MainMenu1"
		Me.MainMenu1.Size = New System.Drawing.Size(617, 24)
		Me.MainMenu1.TabIndex = 3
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
		Me.mFile_Print.Size = New System.Drawing.Size(147, 22)
		Me.mFile_Print.Text = "print"
		'
		'mFile_x1
		'
		Me.mFile_x1.Name = "mFile_x1"
		Me.mFile_x1.Size = New System.Drawing.Size(144, 6)
		'
		'mFile_Exit
		'
		Me.mFile_Exit.Name = "mFile_Exit"
		Me.mFile_Exit.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
		Me.mFile_Exit.Size = New System.Drawing.Size(147, 22)
		Me.mFile_Exit.Text = "exit"
		'
		'mFile_x2
		'
		Me.mFile_x2.Name = "mFile_x2"
		Me.mFile_x2.Size = New System.Drawing.Size(144, 6)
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
		Me.mView_x1.Size = New System.Drawing.Size(113, 6)
		'
		'mGrants
		'
		Me.mGrants.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mGrants_Edit, Me.mGrants_SBits, Me.mGrants_Delete, Me.mGrants_x1})
		Me.mGrants.Name = "mGrants"
		Me.mGrants.Size = New System.Drawing.Size(59, 20)
		Me.mGrants.Text = "mGrants"
		Me.mGrants.Visible = False
		'
		'mGrants_Edit
		'
		Me.mGrants_Edit.Name = "mGrants_Edit"
		Me.mGrants_Edit.Size = New System.Drawing.Size(115, 22)
		Me.mGrants_Edit.Text = "edit"
		'
		'mGrants_SBits
		'
		Me.mGrants_SBits.Enabled = False
		Me.mGrants_SBits.Name = "mGrants_SBits"
		Me.mGrants_SBits.Size = New System.Drawing.Size(115, 22)
		Me.mGrants_SBits.Text = "sbits"
		Me.mGrants_SBits.Visible = False
		'
		'mGrants_Delete
		'
		Me.mGrants_Delete.Enabled = False
		Me.mGrants_Delete.Name = "mGrants_Delete"
		Me.mGrants_Delete.Size = New System.Drawing.Size(115, 22)
		Me.mGrants_Delete.Text = "delete"
		Me.mGrants_Delete.Visible = False
		'
		'mGrants_x1
		'
		Me.mGrants_x1.Name = "mGrants_x1"
		Me.mGrants_x1.Size = New System.Drawing.Size(112, 6)
		'
		'mStamm
		'
		Me.mStamm.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mStamm_Edit, Me.mStamm_x1})
		Me.mStamm.Name = "mStamm"
		Me.mStamm.Size = New System.Drawing.Size(59, 20)
		Me.mStamm.Text = "mStamm"
		Me.mStamm.Visible = False
		'
		'mStamm_Edit
		'
		Me.mStamm_Edit.Name = "mStamm_Edit"
		Me.mStamm_Edit.Size = New System.Drawing.Size(103, 22)
		Me.mStamm_Edit.Text = "edit"
		'
		'mStamm_x1
		'
		Me.mStamm_x1.Name = "mStamm_x1"
		Me.mStamm_x1.Size = New System.Drawing.Size(100, 6)
		'
		'cmsGrants
		'
		Me.cmsGrants.AllowMerge = False
		Me.cmsGrants.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsGrants_Edit, Me.cmsGrants_SBits, Me.cmsGrants_Delete})
		Me.cmsGrants.Name = "cmsGrants"
		Me.cmsGrants.Size = New System.Drawing.Size(116, 70)
		'
		'cmsGrants_Edit
		'
		Me.cmsGrants_Edit.Name = "cmsGrants_Edit"
		Me.cmsGrants_Edit.Size = New System.Drawing.Size(115, 22)
		Me.cmsGrants_Edit.Text = "edit"
		'
		'cmsGrants_SBits
		'
		Me.cmsGrants_SBits.Enabled = False
		Me.cmsGrants_SBits.Name = "cmsGrants_SBits"
		Me.cmsGrants_SBits.Size = New System.Drawing.Size(115, 22)
		Me.cmsGrants_SBits.Text = "sbits"
		Me.cmsGrants_SBits.Visible = False
		'
		'cmsGrants_Delete
		'
		Me.cmsGrants_Delete.Enabled = False
		Me.cmsGrants_Delete.Name = "cmsGrants_Delete"
		Me.cmsGrants_Delete.Size = New System.Drawing.Size(115, 22)
		Me.cmsGrants_Delete.Text = "delete"
		Me.cmsGrants_Delete.Visible = False
		'
		'cmsStamm
		'
		Me.cmsStamm.AllowMerge = False
		Me.cmsStamm.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsStamm_Edit})
		Me.cmsStamm.Name = "cmsStamm"
		Me.cmsStamm.Size = New System.Drawing.Size(104, 26)
		'
		'cmsStamm_Edit
		'
		Me.cmsStamm_Edit.Name = "cmsStamm_Edit"
		Me.cmsStamm_Edit.Size = New System.Drawing.Size(103, 22)
		Me.cmsStamm_Edit.Text = "edit"
		'
		'cardshowF
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(617, 382)
		Me.Controls.Add(Me.lvCardShow)
		Me.Controls.Add(Me.lblTitle)
		Me.Controls.Add(Me.sb1)
		Me.Controls.Add(Me.lstM1)
		Me.Controls.Add(Me.tbToolBar)
		Me.Controls.Add(Me.MainMenu1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(11, 49)
		Me.MinimizeBox = False
		Me.Name = "cardshowF"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "cardshowF"
		Me.tbToolBar.ResumeLayout(False)
		Me.tbToolBar.PerformLayout()
		Me.sb1.ResumeLayout(False)
		Me.sb1.PerformLayout()
		CType(Me.mView_ListMode, System.ComponentModel.ISupportInitialize).EndInit()
		Me.MainMenu1.ResumeLayout(False)
		Me.MainMenu1.PerformLayout()
		Me.cmsGrants.ResumeLayout(False)
		Me.cmsStamm.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
    Public ToolTip1 As System.Windows.Forms.ToolTip
Public WithEvents Timer1 As System.Windows.Forms.Timer
Public WithEvents lstM1 As skctrl4.ctrl_lst
Public WithEvents lvCardShow As skctrl4.ctrl_lv
Public WithEvents _tbToolBar_Button1 As System.Windows.Forms.ToolStripSeparator
Public WithEvents _tbToolBar_Button2 As System.Windows.Forms.ToolStripButton
Public WithEvents _tbToolBar_Button3 As System.Windows.Forms.ToolStripButton
Public WithEvents _tbToolBar_Button4 As System.Windows.Forms.ToolStripSeparator
Public WithEvents _tbToolBar_Button5 As System.Windows.Forms.ToolStripButton
Public WithEvents _tbToolBar_Button6 As System.Windows.Forms.ToolStripButton
Public WithEvents _tbToolBar_Button7 As System.Windows.Forms.ToolStripButton
Public WithEvents _tbToolBar_Button8 As System.Windows.Forms.ToolStripButton
Public WithEvents _tbToolBar_Button9 As System.Windows.Forms.ToolStripSeparator
Public WithEvents _tbToolBar_Button10 As System.Windows.Forms.ToolStripButton
Public WithEvents tbToolBar As System.Windows.Forms.ToolStrip
Public WithEvents _sb1_Panel1 As System.Windows.Forms.ToolStripStatusLabel
Public WithEvents _sb1_Panel2 As System.Windows.Forms.ToolStripStatusLabel
Public WithEvents sb1 As System.Windows.Forms.StatusStrip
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
Public WithEvents mGrants_Edit As System.Windows.Forms.ToolStripMenuItem
Public WithEvents mGrants_SBits As System.Windows.Forms.ToolStripMenuItem
Public WithEvents mGrants_Delete As System.Windows.Forms.ToolStripMenuItem
Public WithEvents mGrants As System.Windows.Forms.ToolStripMenuItem
Public WithEvents mStamm_Edit As System.Windows.Forms.ToolStripMenuItem
Public WithEvents mStamm As System.Windows.Forms.ToolStripMenuItem
Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    Friend WithEvents cmsGrants As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsStamm As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsGrants_Edit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsGrants_SBits As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsGrants_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsStamm_Edit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mFile_x2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mView_x1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mGrants_x1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mStamm_x1 As System.Windows.Forms.ToolStripSeparator
End Class
