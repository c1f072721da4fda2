<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class zeitauswF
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

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(zeitauswF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbTag2 = New skctrl4.ctrl_cb()
        Me.cbTag1 = New skctrl4.ctrl_cb()
        Me.cmdExcel = New System.Windows.Forms.Button()
        Me.cbMonatJahr2 = New skctrl4.ctrl_cb()
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.cbName = New skctrl4.ctrl_cb()
        Me.lvZA = New skctrl4.ctrl_lv()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.cbMonatJahr1 = New skctrl4.ctrl_cb()
        Me.lblMonatJahr2 = New System.Windows.Forms.Label()
        Me.Line1 = New System.Windows.Forms.Label()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblMonatJahr1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cbTag2
        '
        Me.cbTag2.AutoFocus = False
        Me.cbTag2.BackColor = System.Drawing.SystemColors.Window
        Me.cbTag2.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbTag2.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbTag2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTag2.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbTag2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbTag2.ListIndex = -1
        Me.cbTag2.Location = New System.Drawing.Point(512, 22)
        Me.cbTag2.MaxDropDownItems = 20
        Me.cbTag2.Name = "cbTag2"
        Me.cbTag2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbTag2.Size = New System.Drawing.Size(40, 21)
        Me.cbTag2.TabIndex = 7
        Me.cbTag2.ToolTipText = ""
        '
        'cbTag1
        '
        Me.cbTag1.AutoFocus = False
        Me.cbTag1.BackColor = System.Drawing.SystemColors.Window
        Me.cbTag1.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbTag1.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbTag1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTag1.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbTag1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbTag1.ListIndex = -1
        Me.cbTag1.Location = New System.Drawing.Point(386, 22)
        Me.cbTag1.MaxDropDownItems = 20
        Me.cbTag1.Name = "cbTag1"
        Me.cbTag1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbTag1.Size = New System.Drawing.Size(40, 21)
        Me.cbTag1.TabIndex = 4
        Me.cbTag1.ToolTipText = ""
        '
        'cmdExcel
        '
        Me.cmdExcel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdExcel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdExcel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdExcel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdExcel.Image = CType(resources.GetObject("cmdExcel.Image"), System.Drawing.Image)
        Me.cmdExcel.Location = New System.Drawing.Point(298, 362)
        Me.cmdExcel.Name = "cmdExcel"
        Me.cmdExcel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdExcel.Size = New System.Drawing.Size(39, 39)
        Me.cmdExcel.TabIndex = 14
        Me.cmdExcel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdExcel.UseVisualStyleBackColor = True
        Me.cmdExcel.Visible = False
        '
        'cbMonatJahr2
        '
        Me.cbMonatJahr2.AutoFocus = False
        Me.cbMonatJahr2.BackColor = System.Drawing.SystemColors.Window
        Me.cbMonatJahr2.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbMonatJahr2.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbMonatJahr2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMonatJahr2.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbMonatJahr2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbMonatJahr2.ListIndex = -1
        Me.cbMonatJahr2.Location = New System.Drawing.Point(552, 22)
        Me.cbMonatJahr2.MaxDropDownItems = 20
        Me.cbMonatJahr2.Name = "cbMonatJahr2"
        Me.cbMonatJahr2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbMonatJahr2.Size = New System.Drawing.Size(74, 21)
        Me.cbMonatJahr2.TabIndex = 9
        Me.cbMonatJahr2.ToolTipText = ""
        '
        'cmdSearch
        '
        Me.cmdSearch.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSearch.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSearch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSearch.Image = CType(resources.GetObject("cmdSearch.Image"), System.Drawing.Image)
        Me.cmdSearch.Location = New System.Drawing.Point(30, 14)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSearch.Size = New System.Drawing.Size(39, 39)
        Me.cmdSearch.TabIndex = 0
        Me.cmdSearch.TabStop = False
        Me.cmdSearch.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdSearch.UseVisualStyleBackColor = False
        '
        'cmdPrint
        '
        Me.cmdPrint.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdPrint.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrint.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPrint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPrint.Location = New System.Drawing.Point(342, 362)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPrint.Size = New System.Drawing.Size(121, 39)
        Me.cmdPrint.TabIndex = 15
        Me.cmdPrint.Text = "cmdPrint"
        Me.cmdPrint.UseVisualStyleBackColor = True
        '
        'cmdAll
        '
        Me.cmdAll.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAll.Location = New System.Drawing.Point(172, 362)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAll.Size = New System.Drawing.Size(121, 39)
        Me.cmdAll.TabIndex = 13
        Me.cmdAll.Text = "cmdAll"
        Me.cmdAll.UseVisualStyleBackColor = True
        '
        'cbName
        '
        Me.cbName.AutoFocus = False
        Me.cbName.BackColor = System.Drawing.SystemColors.Window
        Me.cbName.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbName.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbName.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbName.ListIndex = -1
        Me.cbName.Location = New System.Drawing.Point(72, 22)
        Me.cbName.MaxDropDownItems = 20
        Me.cbName.Name = "cbName"
        Me.cbName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbName.Size = New System.Drawing.Size(301, 21)
        Me.cbName.TabIndex = 2
        Me.cbName.ToolTipText = ""
        '
        'lvZA
        '
        Me.lvZA.AllowDrag = False
        Me.lvZA.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvZA.AutoFocus = False
        Me.lvZA.BackColor = System.Drawing.Color.Ivory
        Me.lvZA.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvZA.DisableBackColorAutoSet = False
        Me.lvZA.DisplayFind = True
        Me.lvZA.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvZA.FullRowSelect = True
        Me.lvZA.HideSelection = False
        Me.lvZA.Icons = Nothing
        Me.lvZA.lKey = Nothing
        Me.lvZA.Location = New System.Drawing.Point(8, 62)
        Me.lvZA.Name = "lvZA"
        Me.lvZA.Size = New System.Drawing.Size(619, 293)
        Me.lvZA.SmallIcons = Nothing
        Me.lvZA.SortKey = -1
        Me.lvZA.TabIndex = 11
        Me.lvZA.ToolTipText = ""
        Me.lvZA.UseCompatibleStateImageBehavior = False
        Me.lvZA.View = System.Windows.Forms.View.Details
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(48, 362)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(121, 39)
        Me.cmdOk.TabIndex = 12
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(466, 362)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(121, 39)
        Me.cmdEsc.TabIndex = 16
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cbMonatJahr1
        '
        Me.cbMonatJahr1.AutoFocus = False
        Me.cbMonatJahr1.BackColor = System.Drawing.SystemColors.Window
        Me.cbMonatJahr1.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbMonatJahr1.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbMonatJahr1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMonatJahr1.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbMonatJahr1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbMonatJahr1.ListIndex = -1
        Me.cbMonatJahr1.Location = New System.Drawing.Point(426, 22)
        Me.cbMonatJahr1.MaxDropDownItems = 20
        Me.cbMonatJahr1.Name = "cbMonatJahr1"
        Me.cbMonatJahr1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbMonatJahr1.Size = New System.Drawing.Size(74, 21)
        Me.cbMonatJahr1.TabIndex = 5
        Me.cbMonatJahr1.ToolTipText = ""
        '
        'lblMonatJahr2
        '
        Me.lblMonatJahr2.BackColor = System.Drawing.SystemColors.Control
        Me.lblMonatJahr2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMonatJahr2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMonatJahr2.Location = New System.Drawing.Point(514, 6)
        Me.lblMonatJahr2.Name = "lblMonatJahr2"
        Me.lblMonatJahr2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMonatJahr2.Size = New System.Drawing.Size(111, 17)
        Me.lblMonatJahr2.TabIndex = 6
        Me.lblMonatJahr2.Text = "lblMonatJahr2"
        Me.lblMonatJahr2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblMonatJahr2.UseMnemonic = False
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line1.Location = New System.Drawing.Point(502, 32)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(7, 1)
        Me.Line1.TabIndex = 8
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInfo.Location = New System.Drawing.Point(30, 46)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(515, 15)
        Me.lblInfo.TabIndex = 10
        Me.lblInfo.Text = "lblInfo"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblInfo.UseMnemonic = False
        '
        'lblName
        '
        Me.lblName.BackColor = System.Drawing.SystemColors.Control
        Me.lblName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblName.Location = New System.Drawing.Point(74, 6)
        Me.lblName.Name = "lblName"
        Me.lblName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblName.Size = New System.Drawing.Size(311, 17)
        Me.lblName.TabIndex = 1
        Me.lblName.Text = "lblName"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblName.UseMnemonic = False
        '
        'lblMonatJahr1
        '
        Me.lblMonatJahr1.BackColor = System.Drawing.SystemColors.Control
        Me.lblMonatJahr1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMonatJahr1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMonatJahr1.Location = New System.Drawing.Point(388, 6)
        Me.lblMonatJahr1.Name = "lblMonatJahr1"
        Me.lblMonatJahr1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMonatJahr1.Size = New System.Drawing.Size(111, 17)
        Me.lblMonatJahr1.TabIndex = 3
        Me.lblMonatJahr1.Text = "lblMonatJahr1"
        Me.lblMonatJahr1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblMonatJahr1.UseMnemonic = False
        '
        'zeitauswF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(636, 407)
        Me.Controls.Add(Me.cbTag2)
        Me.Controls.Add(Me.cbTag1)
        Me.Controls.Add(Me.cmdExcel)
        Me.Controls.Add(Me.cbMonatJahr2)
        Me.Controls.Add(Me.cmdSearch)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.cbName)
        Me.Controls.Add(Me.lvZA)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cbMonatJahr1)
        Me.Controls.Add(Me.lblMonatJahr2)
        Me.Controls.Add(Me.Line1)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.lblMonatJahr1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "zeitauswF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "zeitauswF"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents cbTag2 As skctrl4.ctrl_cb
    Public WithEvents cbTag1 As skctrl4.ctrl_cb
    Public WithEvents cmdExcel As System.Windows.Forms.Button
    Public WithEvents cbMonatJahr2 As skctrl4.ctrl_cb
    Public WithEvents cmdSearch As System.Windows.Forms.Button
    Public WithEvents cmdPrint As System.Windows.Forms.Button
    Public WithEvents cmdAll As System.Windows.Forms.Button
    Public WithEvents cbName As skctrl4.ctrl_cb
    Public WithEvents lvZA As skctrl4.ctrl_lv
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cbMonatJahr1 As skctrl4.ctrl_cb
    Public WithEvents lblMonatJahr2 As System.Windows.Forms.Label
    Public WithEvents Line1 As System.Windows.Forms.Label
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents lblName As System.Windows.Forms.Label
    Public WithEvents lblMonatJahr1 As System.Windows.Forms.Label
End Class
