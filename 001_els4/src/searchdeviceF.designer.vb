<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class searchdeviceF
#Region "Windows Form Designer generated code "
    Inherits System.Windows.Forms.Form
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(searchdeviceF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.frmSearch = New System.Windows.Forms.GroupBox()
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.pic = New System.Windows.Forms.PictureBox()
        Me.lstSearch = New skctrl4.ctrl_lst()
        Me.txtSearch = New skctrl4.ctrl_txt()
        Me.lblFound = New System.Windows.Forms.Label()
        Me.lblTextSearch = New System.Windows.Forms.Label()
        Me.lblListSearch = New System.Windows.Forms.Label()
        Me.lvFound = New skctrl4.ctrl_lv()
        Me.StatusBar1 = New System.Windows.Forms.StatusStrip()
        Me.frmSearch.SuspendLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'cmdPrint
        '
        Me.cmdPrint.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdPrint.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrint.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPrint.Enabled = False
        Me.cmdPrint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPrint.Location = New System.Drawing.Point(246, 336)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPrint.Size = New System.Drawing.Size(101, 25)
        Me.cmdPrint.TabIndex = 3
        Me.cmdPrint.Text = "cmdPrint"
        Me.cmdPrint.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(356, 336)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 4
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.Enabled = False
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(136, 336)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'frmSearch
        '
        Me.frmSearch.BackColor = System.Drawing.SystemColors.Control
        Me.frmSearch.Controls.Add(Me.cmdSearch)
        Me.frmSearch.Controls.Add(Me.pic)
        Me.frmSearch.Controls.Add(Me.lstSearch)
        Me.frmSearch.Controls.Add(Me.txtSearch)
        Me.frmSearch.Controls.Add(Me.lblFound)
        Me.frmSearch.Controls.Add(Me.lblTextSearch)
        Me.frmSearch.Controls.Add(Me.lblListSearch)
        Me.frmSearch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmSearch.Location = New System.Drawing.Point(4, 8)
        Me.frmSearch.Name = "frmSearch"
        Me.frmSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmSearch.Size = New System.Drawing.Size(589, 121)
        Me.frmSearch.TabIndex = 0
        Me.frmSearch.TabStop = False
        Me.frmSearch.Text = "search"
        '
        'cmdSearch
        '
        Me.cmdSearch.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSearch.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSearch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSearch.Location = New System.Drawing.Point(360, 62)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSearch.Size = New System.Drawing.Size(105, 23)
        Me.cmdSearch.TabIndex = 4
        Me.cmdSearch.Text = "cmdSearch"
        Me.cmdSearch.UseVisualStyleBackColor = True
        '
        'pic
        '
        Me.pic.BackColor = System.Drawing.SystemColors.Control
        Me.pic.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic.ForeColor = System.Drawing.SystemColors.WindowText
        Me.pic.Location = New System.Drawing.Point(22, 26)
        Me.pic.Name = "pic"
        Me.pic.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic.Size = New System.Drawing.Size(19, 19)
        Me.pic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pic.TabIndex = 10
        Me.pic.TabStop = False
        '
        'lstSearch
        '
        Me.lstSearch.AutoFocus = False
        Me.lstSearch.BackColor = System.Drawing.Color.Ivory
        Me.lstSearch.BackColorDefault = System.Drawing.Color.Ivory
        Me.lstSearch.EditBackColor = System.Drawing.SystemColors.Window
        Me.lstSearch.ListIndex = -1
        Me.lstSearch.Location = New System.Drawing.Point(106, 36)
        Me.lstSearch.Name = "lstSearch"
        Me.lstSearch.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstSearch.Size = New System.Drawing.Size(197, 69)
        Me.lstSearch.TabIndex = 1
        Me.lstSearch.ToolTipText = ""
        '
        'txtSearch
        '
        Me.txtSearch.AutoFocus = False
        Me.txtSearch.BackColor = System.Drawing.Color.Ivory
        Me.txtSearch.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtSearch.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSearch.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtSearch.ErrorForeColor = System.Drawing.Color.Red
        Me.txtSearch.HexLength = 0
        Me.txtSearch.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.KC_NONE
        Me.txtSearch.Location = New System.Drawing.Point(318, 36)
        Me.txtSearch.MaxValue = 0
        Me.txtSearch.MinValue = 0
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.SelLength = 0
        Me.txtSearch.SelStart = 0
        Me.txtSearch.Size = New System.Drawing.Size(197, 20)
        Me.txtSearch.TabIndex = 3
        Me.txtSearch.ToolTipText = ""
        Me.txtSearch.TrimText = False
        '
        'lblFound
        '
        Me.lblFound.BackColor = System.Drawing.SystemColors.Control
        Me.lblFound.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFound.ForeColor = System.Drawing.Color.Blue
        Me.lblFound.Location = New System.Drawing.Point(308, 88)
        Me.lblFound.Name = "lblFound"
        Me.lblFound.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFound.Size = New System.Drawing.Size(213, 15)
        Me.lblFound.TabIndex = 5
        Me.lblFound.Text = "lblFound"
        Me.lblFound.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblFound.UseMnemonic = False
        '
        'lblTextSearch
        '
        Me.lblTextSearch.BackColor = System.Drawing.SystemColors.Control
        Me.lblTextSearch.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTextSearch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTextSearch.Location = New System.Drawing.Point(322, 20)
        Me.lblTextSearch.Name = "lblTextSearch"
        Me.lblTextSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTextSearch.Size = New System.Drawing.Size(191, 15)
        Me.lblTextSearch.TabIndex = 2
        Me.lblTextSearch.Text = "lblTextSearch"
        Me.lblTextSearch.UseMnemonic = False
        '
        'lblListSearch
        '
        Me.lblListSearch.BackColor = System.Drawing.SystemColors.Control
        Me.lblListSearch.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblListSearch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblListSearch.Location = New System.Drawing.Point(110, 20)
        Me.lblListSearch.Name = "lblListSearch"
        Me.lblListSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblListSearch.Size = New System.Drawing.Size(191, 15)
        Me.lblListSearch.TabIndex = 0
        Me.lblListSearch.Text = "lblListSearch"
        Me.lblListSearch.UseMnemonic = False
        '
        'lvFound
        '
        Me.lvFound.AllowDrag = False
        Me.lvFound.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvFound.AutoFocus = False
        Me.lvFound.BackColor = System.Drawing.Color.Ivory
        Me.lvFound.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvFound.DisableBackColorAutoSet = False
        Me.lvFound.DisplayFind = True
        Me.lvFound.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvFound.FullRowSelect = True
        Me.lvFound.HideSelection = False
        Me.lvFound.Icons = Nothing
        Me.lvFound.lKey = Nothing
        Me.lvFound.Location = New System.Drawing.Point(4, 132)
        Me.lvFound.Name = "lvFound"
        Me.lvFound.Size = New System.Drawing.Size(589, 193)
        Me.lvFound.SmallIcons = Nothing
        Me.lvFound.SortKey = -1
        Me.lvFound.TabIndex = 1
        Me.lvFound.ToolTipText = ""
        Me.lvFound.UseCompatibleStateImageBehavior = False
        Me.lvFound.View = System.Windows.Forms.View.Details
        '
        'StatusBar1
        '
        Me.StatusBar1.AllowMerge = False
        Me.StatusBar1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.StatusBar1.Location = New System.Drawing.Point(0, 369)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Size = New System.Drawing.Size(598, 0)
        Me.StatusBar1.TabIndex = 5
        '
        'searchdeviceF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(598, 369)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.frmSearch)
        Me.Controls.Add(Me.lvFound)
        Me.Controls.Add(Me.StatusBar1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(56, 75)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "searchdeviceF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "searchdeviceF"
        Me.frmSearch.ResumeLayout(False)
        Me.frmSearch.PerformLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents cmdPrint As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdSearch As System.Windows.Forms.Button
    Public WithEvents pic As System.Windows.Forms.PictureBox
    Public WithEvents lstSearch As skctrl4.ctrl_lst
    Public WithEvents txtSearch As skctrl4.ctrl_txt
    Public WithEvents lblFound As System.Windows.Forms.Label
    Public WithEvents lblTextSearch As System.Windows.Forms.Label
    Public WithEvents lblListSearch As System.Windows.Forms.Label
    Public WithEvents frmSearch As System.Windows.Forms.GroupBox
    Public WithEvents lvFound As skctrl4.ctrl_lv
    Public WithEvents StatusBar1 As System.Windows.Forms.StatusStrip
#End Region 
End Class
