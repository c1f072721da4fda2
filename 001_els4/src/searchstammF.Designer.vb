<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class searchstammF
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(searchstammF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frmFound = New System.Windows.Forms.GroupBox
        Me.lstFound = New skctrl4.ctrl_lst
        Me.cmdSetAll = New System.Windows.Forms.Button
        Me.frmSearch = New System.Windows.Forms.GroupBox
        Me.cb1 = New skctrl4.ctrl_cb
        Me.pic = New System.Windows.Forms.PictureBox
        Me._txt1_0 = New skctrl4.ctrl_txt
        Me._lbl1_1 = New System.Windows.Forms.Label
        Me._lbl1_0 = New System.Windows.Forms.Label
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.lbl1 = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.txt1 = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.frmFound.SuspendLayout()
        Me.frmSearch.SuspendLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lbl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frmFound
        '
        Me.frmFound.BackColor = System.Drawing.SystemColors.Control
        Me.frmFound.Controls.Add(Me.lstFound)
        Me.frmFound.Controls.Add(Me.cmdSetAll)
        Me.frmFound.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmFound.Location = New System.Drawing.Point(4, 86)
        Me.frmFound.Name = "frmFound"
        Me.frmFound.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmFound.Size = New System.Drawing.Size(391, 207)
        Me.frmFound.TabIndex = 1
        Me.frmFound.TabStop = False
        Me.frmFound.Text = "found"
        '
        'lstFound
        '
        Me.lstFound.AutoFocus = False
        Me.lstFound.BackColor = System.Drawing.Color.Ivory
        Me.lstFound.BackColorDefault = System.Drawing.Color.Ivory
        Me.lstFound.EditBackColor = System.Drawing.SystemColors.Window
        Me.lstFound.ListIndex = -1
        Me.lstFound.Location = New System.Drawing.Point(14, 22)
        Me.lstFound.Name = "lstFound"
        Me.lstFound.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstFound.Size = New System.Drawing.Size(363, 160)
        Me.lstFound.TabIndex = 0
        Me.lstFound.ToolTipText = ""
        '
        'cmdSetAll
        '
        Me.cmdSetAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSetAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSetAll.Enabled = False
        Me.cmdSetAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSetAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSetAll.Location = New System.Drawing.Point(16, 184)
        Me.cmdSetAll.Name = "cmdSetAll"
        Me.cmdSetAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSetAll.Size = New System.Drawing.Size(125, 20)
        Me.cmdSetAll.TabIndex = 1
        Me.cmdSetAll.Text = "cmdSetAll"
        Me.cmdSetAll.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdSetAll.UseVisualStyleBackColor = True
        '
        'frmSearch
        '
        Me.frmSearch.BackColor = System.Drawing.SystemColors.Control
        Me.frmSearch.Controls.Add(Me.cb1)
        Me.frmSearch.Controls.Add(Me.pic)
        Me.frmSearch.Controls.Add(Me._txt1_0)
        Me.frmSearch.Controls.Add(Me._lbl1_1)
        Me.frmSearch.Controls.Add(Me._lbl1_0)
        Me.frmSearch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmSearch.Location = New System.Drawing.Point(4, 8)
        Me.frmSearch.Name = "frmSearch"
        Me.frmSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmSearch.Size = New System.Drawing.Size(391, 73)
        Me.frmSearch.TabIndex = 0
        Me.frmSearch.TabStop = False
        Me.frmSearch.Text = "search"
        '
        'cb1
        '
        Me.cb1.AutoFocus = False
        Me.cb1.BackColor = System.Drawing.Color.Ivory
        Me.cb1.BackColorDefault = System.Drawing.Color.Ivory
        Me.cb1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb1.EditBackColor = System.Drawing.SystemColors.Window
        Me.cb1.ListIndex = -1
        Me.cb1.Location = New System.Drawing.Point(164, 18)
        Me.cb1.Name = "cb1"
        Me.cb1.Size = New System.Drawing.Size(203, 21)
        Me.cb1.TabIndex = 1
        Me.cb1.ToolTipText = ""
        '
        'pic
        '
        Me.pic.BackColor = System.Drawing.SystemColors.Control
        Me.pic.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic.ForeColor = System.Drawing.SystemColors.WindowText
        Me.pic.Location = New System.Drawing.Point(16, 20)
        Me.pic.Name = "pic"
        Me.pic.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic.Size = New System.Drawing.Size(39, 37)
        Me.pic.TabIndex = 10
        Me.pic.TabStop = False
        '
        '_txt1_0
        '
        Me._txt1_0.AutoFocus = False
        Me._txt1_0.BackColor = System.Drawing.Color.Ivory
        Me._txt1_0.BackColorDefault = System.Drawing.Color.Ivory
        Me._txt1_0.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txt1_0.EditBackColor = System.Drawing.SystemColors.Window
        Me._txt1_0.ErrorForeColor = System.Drawing.Color.Red
        Me._txt1_0.HexLength = 0
        Me.txt1.SetIndex(Me._txt1_0, CType(0, Short))
        Me._txt1_0.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.[Default]
        Me._txt1_0.Location = New System.Drawing.Point(164, 40)
        Me._txt1_0.MaxLength = 40
        Me._txt1_0.MaxValue = 0
        Me._txt1_0.MinValue = 0
        Me._txt1_0.Name = "_txt1_0"
        Me._txt1_0.SelLength = 0
        Me._txt1_0.SelStart = 0
        Me._txt1_0.Size = New System.Drawing.Size(183, 20)
        Me._txt1_0.TabIndex = 3
        Me._txt1_0.ToolTipText = ""
        Me._txt1_0.TrimText = False
        '
        '_lbl1_1
        '
        Me._lbl1_1.BackColor = System.Drawing.SystemColors.Control
        Me._lbl1_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl1_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbl1.SetIndex(Me._lbl1_1, CType(1, Short))
        Me._lbl1_1.Location = New System.Drawing.Point(52, 42)
        Me._lbl1_1.Name = "_lbl1_1"
        Me._lbl1_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl1_1.Size = New System.Drawing.Size(107, 17)
        Me._lbl1_1.TabIndex = 2
        Me._lbl1_1.Text = "lbl1"
        Me._lbl1_1.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lbl1_1.UseMnemonic = False
        '
        '_lbl1_0
        '
        Me._lbl1_0.BackColor = System.Drawing.SystemColors.Control
        Me._lbl1_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl1_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbl1.SetIndex(Me._lbl1_0, CType(0, Short))
        Me._lbl1_0.Location = New System.Drawing.Point(52, 22)
        Me._lbl1_0.Name = "_lbl1_0"
        Me._lbl1_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl1_0.Size = New System.Drawing.Size(107, 17)
        Me._lbl1_0.TabIndex = 0
        Me._lbl1_0.Text = "lbl1"
        Me._lbl1_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lbl1_0.UseMnemonic = False
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(94, 306)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(204, 306)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 3
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'searchstammF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(399, 339)
        Me.Controls.Add(Me.frmFound)
        Me.Controls.Add(Me.frmSearch)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdEsc)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(55, 74)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "searchstammF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "searchstammF"
        Me.frmFound.ResumeLayout(False)
        Me.frmSearch.ResumeLayout(False)
        Me.frmSearch.PerformLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lbl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents lstFound As skctrl4.ctrl_lst
    Public WithEvents cmdSetAll As System.Windows.Forms.Button
    Public WithEvents frmFound As System.Windows.Forms.GroupBox
    Public WithEvents cb1 As skctrl4.ctrl_cb
    Public WithEvents pic As System.Windows.Forms.PictureBox
    Public WithEvents _txt1_0 As skctrl4.ctrl_txt
    Public WithEvents _lbl1_1 As System.Windows.Forms.Label
    Public WithEvents _lbl1_0 As System.Windows.Forms.Label
    Public WithEvents frmSearch As System.Windows.Forms.GroupBox
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents lbl1 As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents txt1 As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
End Class
