<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class gruppeF
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me._txtEdit_2 = New skctrl4.ctrl_txt
        Me.cbZzone = New skctrl4.ctrl_cb
        Me._cmdDevZuo_1 = New System.Windows.Forms.Button
        Me._cmdDevZuo_0 = New System.Windows.Forms.Button
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.pic1 = New System.Windows.Forms.PictureBox
        Me._txtEdit_0 = New skctrl4.ctrl_txt
        Me._txtEdit_1 = New skctrl4.ctrl_txt
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.lblAction = New System.Windows.Forms.Label
        Me.cmdZzoneZuo = New System.Windows.Forms.Button
        Me._lvGpDevices_1 = New skctrl4.ctrl_lv
        Me.lvZeitzonen = New skctrl4.ctrl_lv
        Me._lvGpDevices_0 = New skctrl4.ctrl_lv
        Me._lblEdit_4 = New System.Windows.Forms.Label
        Me._lblEdit_3 = New System.Windows.Forms.Label
        Me._lblEdit_2 = New System.Windows.Forms.Label
        Me._lblEdit_0 = New System.Windows.Forms.Label
        Me._lblEdit_1 = New System.Windows.Forms.Label
        Me.lblLastChanged = New System.Windows.Forms.Label
        Me.lblChanged = New System.Windows.Forms.Label
        Me.cmdDevZuo = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
        Me.lblEdit = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.lvGpDevices = New Microsoft.VisualBasic.Compatibility.VB6.ListViewArray(Me.components)
        Me.txtEdit = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.Frame2.SuspendLayout()
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame1.SuspendLayout()
        CType(Me.cmdDevZuo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lvGpDevices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_txtEdit_2
        '
        Me._txtEdit_2.AutoFocus = False
        Me._txtEdit_2.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_2.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_2.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_2.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_2.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_2.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_2, CType(2, Short))
        Me._txtEdit_2.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.NONE
        Me._txtEdit_2.Location = New System.Drawing.Point(304, 96)
        Me._txtEdit_2.MaxLength = 20
        Me._txtEdit_2.MaxValue = 0
        Me._txtEdit_2.MinValue = 0
        Me._txtEdit_2.Name = "_txtEdit_2"
        Me._txtEdit_2.SelLength = 0
        Me._txtEdit_2.SelStart = 0
        Me._txtEdit_2.Size = New System.Drawing.Size(137, 20)
        Me._txtEdit_2.TabIndex = 3
        Me._txtEdit_2.ToolTipText = ""
        Me._txtEdit_2.TrimText = False
        '
        'cbZzone
        '
        Me.cbZzone.AutoFocus = False
        Me.cbZzone.BackColor = System.Drawing.Color.Ivory
        Me.cbZzone.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbZzone.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbZzone.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbZzone.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbZzone.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbZzone.ListIndex = -1
        Me.cbZzone.Location = New System.Drawing.Point(504, 302)
        Me.cbZzone.Name = "cbZzone"
        Me.cbZzone.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbZzone.Size = New System.Drawing.Size(97, 21)
        Me.cbZzone.TabIndex = 12
        Me.cbZzone.TabStop = False
        Me.cbZzone.ToolTipText = ""
        Me.cbZzone.Visible = False
        '
        '_cmdDevZuo_1
        '
        Me._cmdDevZuo_1.BackColor = System.Drawing.SystemColors.Control
        Me._cmdDevZuo_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdDevZuo_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._cmdDevZuo_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdDevZuo_1.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdDevZuo.SetIndex(Me._cmdDevZuo_1, CType(1, Short))
        Me._cmdDevZuo_1.Location = New System.Drawing.Point(304, 208)
        Me._cmdDevZuo_1.Name = "_cmdDevZuo_1"
        Me._cmdDevZuo_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdDevZuo_1.Size = New System.Drawing.Size(41, 57)
        Me._cmdDevZuo_1.TabIndex = 9
        Me._cmdDevZuo_1.Text = "Dzuo"
        Me._cmdDevZuo_1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdDevZuo_1.UseVisualStyleBackColor = True
        '
        '_cmdDevZuo_0
        '
        Me._cmdDevZuo_0.BackColor = System.Drawing.SystemColors.Control
        Me._cmdDevZuo_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdDevZuo_0.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._cmdDevZuo_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdDevZuo_0.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdDevZuo.SetIndex(Me._cmdDevZuo_0, CType(0, Short))
        Me._cmdDevZuo_0.Location = New System.Drawing.Point(304, 150)
        Me._cmdDevZuo_0.Name = "_cmdDevZuo_0"
        Me._cmdDevZuo_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdDevZuo_0.Size = New System.Drawing.Size(41, 57)
        Me._cmdDevZuo_0.TabIndex = 8
        Me._cmdDevZuo_0.Text = "Dzuo"
        Me._cmdDevZuo_0.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdDevZuo_0.UseVisualStyleBackColor = True
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.cmdEsc)
        Me.Frame2.Controls.Add(Me.cmdOk)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(4, 344)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(595, 55)
        Me.Frame2.TabIndex = 13
        Me.Frame2.TabStop = False
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(306, 20)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 25)
        Me.cmdEsc.TabIndex = 1
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(186, 20)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 25)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'pic1
        '
        Me.pic1.BackColor = System.Drawing.SystemColors.Control
        Me.pic1.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic1.Location = New System.Drawing.Point(38, 52)
        Me.pic1.Name = "pic1"
        Me.pic1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic1.Size = New System.Drawing.Size(37, 37)
        Me.pic1.TabIndex = 13
        Me.pic1.TabStop = False
        '
        '_txtEdit_0
        '
        Me._txtEdit_0.AutoFocus = False
        Me._txtEdit_0.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtEdit_0.BackColorDefault = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._txtEdit_0.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_0.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_0.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_0.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_0, CType(0, Short))
        Me._txtEdit_0.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.NONE
        Me._txtEdit_0.Location = New System.Drawing.Point(304, 48)
        Me._txtEdit_0.MaxValue = 0
        Me._txtEdit_0.MinValue = 0
        Me._txtEdit_0.Name = "_txtEdit_0"
        Me._txtEdit_0.SelLength = 0
        Me._txtEdit_0.SelStart = 0
        Me._txtEdit_0.Size = New System.Drawing.Size(35, 20)
        Me._txtEdit_0.TabIndex = 16
        Me._txtEdit_0.TabStop = False
        Me._txtEdit_0.ToolTipText = ""
        Me._txtEdit_0.TrimText = False
        '
        '_txtEdit_1
        '
        Me._txtEdit_1.AutoFocus = False
        Me._txtEdit_1.BackColor = System.Drawing.Color.Ivory
        Me._txtEdit_1.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtEdit_1.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtEdit_1.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtEdit_1.ErrorForeColor = System.Drawing.Color.Red
        Me._txtEdit_1.HexLength = 0
        Me.txtEdit.SetIndex(Me._txtEdit_1, CType(1, Short))
        Me._txtEdit_1.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.NONE
        Me._txtEdit_1.Location = New System.Drawing.Point(304, 72)
        Me._txtEdit_1.MaxLength = 60
        Me._txtEdit_1.MaxValue = 0
        Me._txtEdit_1.MinValue = 0
        Me._txtEdit_1.Name = "_txtEdit_1"
        Me._txtEdit_1.SelLength = 0
        Me._txtEdit_1.SelStart = 0
        Me._txtEdit_1.Size = New System.Drawing.Size(293, 20)
        Me._txtEdit_1.TabIndex = 1
        Me._txtEdit_1.ToolTipText = ""
        Me._txtEdit_1.TrimText = False
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.lblAction)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(4, 4)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(595, 31)
        Me.Frame1.TabIndex = 14
        Me.Frame1.TabStop = False
        '
        'lblAction
        '
        Me.lblAction.BackColor = System.Drawing.SystemColors.Control
        Me.lblAction.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAction.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblAction.Location = New System.Drawing.Point(8, 12)
        Me.lblAction.Name = "lblAction"
        Me.lblAction.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAction.Size = New System.Drawing.Size(581, 15)
        Me.lblAction.TabIndex = 0
        Me.lblAction.Text = "lblAction"
        Me.lblAction.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmdZzoneZuo
        '
        Me.cmdZzoneZuo.BackColor = System.Drawing.SystemColors.Control
        Me.cmdZzoneZuo.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdZzoneZuo.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdZzoneZuo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdZzoneZuo.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdZzoneZuo.Location = New System.Drawing.Point(304, 280)
        Me.cmdZzoneZuo.Name = "cmdZzoneZuo"
        Me.cmdZzoneZuo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdZzoneZuo.Size = New System.Drawing.Size(41, 57)
        Me.cmdZzoneZuo.TabIndex = 11
        Me.cmdZzoneZuo.Text = "Zzuo"
        Me.cmdZzoneZuo.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdZzoneZuo.UseVisualStyleBackColor = True
        '
        '_lvGpDevices_1
        '
        Me._lvGpDevices_1.AllowDrag = False
        Me._lvGpDevices_1.AutoFocus = False
        Me._lvGpDevices_1.BackColor = System.Drawing.Color.Ivory
        Me._lvGpDevices_1.BackColorDefault = System.Drawing.Color.Ivory
        Me._lvGpDevices_1.DisableBackColorAutoSet = False
        Me._lvGpDevices_1.DisplayFind = True
        Me._lvGpDevices_1.EditBackColor = System.Drawing.SystemColors.Window
        Me._lvGpDevices_1.FullRowSelect = True
        Me._lvGpDevices_1.HideSelection = False
        Me._lvGpDevices_1.Icons = Nothing
        Me.lvGpDevices.SetIndex(Me._lvGpDevices_1, CType(1, Short))
        Me._lvGpDevices_1.lKey = Nothing
        Me._lvGpDevices_1.Location = New System.Drawing.Point(6, 140)
        Me._lvGpDevices_1.Name = "_lvGpDevices_1"
        Me._lvGpDevices_1.Size = New System.Drawing.Size(297, 197)
        Me._lvGpDevices_1.SmallIcons = Nothing
        Me._lvGpDevices_1.SortKey = -1
        Me._lvGpDevices_1.TabIndex = 5
        Me._lvGpDevices_1.ToolTipText = ""
        Me._lvGpDevices_1.UseCompatibleStateImageBehavior = False
        Me._lvGpDevices_1.View = System.Windows.Forms.View.Details
        '
        'lvZeitzonen
        '
        Me.lvZeitzonen.AllowDrag = False
        Me.lvZeitzonen.AutoFocus = False
        Me.lvZeitzonen.BackColor = System.Drawing.Color.Ivory
        Me.lvZeitzonen.BackColorDefault = System.Drawing.Color.Ivory
        Me.lvZeitzonen.DisableBackColorAutoSet = False
        Me.lvZeitzonen.DisplayFind = True
        Me.lvZeitzonen.EditBackColor = System.Drawing.SystemColors.Window
        Me.lvZeitzonen.FullRowSelect = True
        Me.lvZeitzonen.HideSelection = False
        Me.lvZeitzonen.Icons = Nothing
        Me.lvZeitzonen.lKey = Nothing
        Me.lvZeitzonen.Location = New System.Drawing.Point(346, 264)
        Me.lvZeitzonen.MultiSelect = False
        Me.lvZeitzonen.Name = "lvZeitzonen"
        Me.lvZeitzonen.Size = New System.Drawing.Size(251, 73)
        Me.lvZeitzonen.SmallIcons = Nothing
        Me.lvZeitzonen.SortKey = -1
        Me.lvZeitzonen.TabIndex = 10
        Me.lvZeitzonen.ToolTipText = ""
        Me.lvZeitzonen.UseCompatibleStateImageBehavior = False
        Me.lvZeitzonen.View = System.Windows.Forms.View.Details
        '
        '_lvGpDevices_0
        '
        Me._lvGpDevices_0.AllowDrag = False
        Me._lvGpDevices_0.AutoFocus = False
        Me._lvGpDevices_0.BackColor = System.Drawing.Color.Ivory
        Me._lvGpDevices_0.BackColorDefault = System.Drawing.Color.Ivory
        Me._lvGpDevices_0.DisableBackColorAutoSet = False
        Me._lvGpDevices_0.DisplayFind = True
        Me._lvGpDevices_0.EditBackColor = System.Drawing.SystemColors.Window
        Me._lvGpDevices_0.FullRowSelect = True
        Me._lvGpDevices_0.HideSelection = False
        Me._lvGpDevices_0.Icons = Nothing
        Me.lvGpDevices.SetIndex(Me._lvGpDevices_0, CType(0, Short))
        Me._lvGpDevices_0.lKey = Nothing
        Me._lvGpDevices_0.Location = New System.Drawing.Point(346, 140)
        Me._lvGpDevices_0.Name = "_lvGpDevices_0"
        Me._lvGpDevices_0.Size = New System.Drawing.Size(251, 125)
        Me._lvGpDevices_0.SmallIcons = Nothing
        Me._lvGpDevices_0.SortKey = -1
        Me._lvGpDevices_0.TabIndex = 7
        Me._lvGpDevices_0.ToolTipText = ""
        Me._lvGpDevices_0.UseCompatibleStateImageBehavior = False
        Me._lvGpDevices_0.View = System.Windows.Forms.View.Details
        '
        '_lblEdit_4
        '
        Me._lblEdit_4.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_4, CType(4, Short))
        Me._lblEdit_4.Location = New System.Drawing.Point(12, 99)
        Me._lblEdit_4.Name = "_lblEdit_4"
        Me._lblEdit_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_4.Size = New System.Drawing.Size(288, 17)
        Me._lblEdit_4.TabIndex = 2
        Me._lblEdit_4.Text = "lblEdit(4)"
        Me._lblEdit_4.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_4.UseMnemonic = False
        '
        '_lblEdit_3
        '
        Me._lblEdit_3.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_3, CType(3, Short))
        Me._lblEdit_3.Location = New System.Drawing.Point(316, 126)
        Me._lblEdit_3.Name = "_lblEdit_3"
        Me._lblEdit_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_3.Size = New System.Drawing.Size(282, 13)
        Me._lblEdit_3.TabIndex = 6
        Me._lblEdit_3.Text = "lblEdit(3)"
        Me._lblEdit_3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._lblEdit_3.UseMnemonic = False
        '
        '_lblEdit_2
        '
        Me._lblEdit_2.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_2, CType(2, Short))
        Me._lblEdit_2.Location = New System.Drawing.Point(6, 126)
        Me._lblEdit_2.Name = "_lblEdit_2"
        Me._lblEdit_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_2.Size = New System.Drawing.Size(296, 13)
        Me._lblEdit_2.TabIndex = 4
        Me._lblEdit_2.Text = "lblEdit(2)"
        Me._lblEdit_2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._lblEdit_2.UseMnemonic = False
        '
        '_lblEdit_0
        '
        Me._lblEdit_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_0, CType(0, Short))
        Me._lblEdit_0.Location = New System.Drawing.Point(78, 51)
        Me._lblEdit_0.Name = "_lblEdit_0"
        Me._lblEdit_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_0.Size = New System.Drawing.Size(221, 17)
        Me._lblEdit_0.TabIndex = 15
        Me._lblEdit_0.Text = "lblEdit(0)"
        Me._lblEdit_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_0.UseMnemonic = False
        '
        '_lblEdit_1
        '
        Me._lblEdit_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblEdit_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEdit_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.SetIndex(Me._lblEdit_1, CType(1, Short))
        Me._lblEdit_1.Location = New System.Drawing.Point(78, 75)
        Me._lblEdit_1.Name = "_lblEdit_1"
        Me._lblEdit_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEdit_1.Size = New System.Drawing.Size(221, 17)
        Me._lblEdit_1.TabIndex = 0
        Me._lblEdit_1.Text = "lblEdit(1)"
        Me._lblEdit_1.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblEdit_1.UseMnemonic = False
        '
        'lblLastChanged
        '
        Me.lblLastChanged.BackColor = System.Drawing.SystemColors.Control
        Me.lblLastChanged.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastChanged.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblLastChanged.Location = New System.Drawing.Point(482, 44)
        Me.lblLastChanged.Name = "lblLastChanged"
        Me.lblLastChanged.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLastChanged.Size = New System.Drawing.Size(115, 27)
        Me.lblLastChanged.TabIndex = 18
        Me.lblLastChanged.Text = "lastchanged"
        Me.lblLastChanged.UseMnemonic = False
        '
        'lblChanged
        '
        Me.lblChanged.BackColor = System.Drawing.SystemColors.Control
        Me.lblChanged.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblChanged.ForeColor = System.Drawing.Color.Black
        Me.lblChanged.Location = New System.Drawing.Point(350, 44)
        Me.lblChanged.Name = "lblChanged"
        Me.lblChanged.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblChanged.Size = New System.Drawing.Size(129, 27)
        Me.lblChanged.TabIndex = 17
        Me.lblChanged.Text = "changed"
        Me.lblChanged.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblChanged.UseMnemonic = False
        '
        'gruppeF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(603, 406)
        Me.Controls.Add(Me._txtEdit_2)
        Me.Controls.Add(Me.cbZzone)
        Me.Controls.Add(Me._cmdDevZuo_1)
        Me.Controls.Add(Me._cmdDevZuo_0)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.pic1)
        Me.Controls.Add(Me._txtEdit_0)
        Me.Controls.Add(Me._txtEdit_1)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.cmdZzoneZuo)
        Me.Controls.Add(Me._lvGpDevices_1)
        Me.Controls.Add(Me.lvZeitzonen)
        Me.Controls.Add(Me._lvGpDevices_0)
        Me.Controls.Add(Me._lblEdit_4)
        Me.Controls.Add(Me._lblEdit_3)
        Me.Controls.Add(Me._lblEdit_2)
        Me.Controls.Add(Me._lblEdit_0)
        Me.Controls.Add(Me._lblEdit_1)
        Me.Controls.Add(Me.lblLastChanged)
        Me.Controls.Add(Me.lblChanged)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "gruppeF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "gruppeF"
        Me.Frame2.ResumeLayout(False)
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame1.ResumeLayout(False)
        CType(Me.cmdDevZuo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lvGpDevices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents _txtEdit_2 As skctrl4.ctrl_txt
    Public WithEvents cbZzone As skctrl4.ctrl_cb
    Public WithEvents _cmdDevZuo_1 As System.Windows.Forms.Button
    Public WithEvents _cmdDevZuo_0 As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents pic1 As System.Windows.Forms.PictureBox
    Public WithEvents _txtEdit_0 As skctrl4.ctrl_txt
    Public WithEvents _txtEdit_1 As skctrl4.ctrl_txt
    Public WithEvents lblAction As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents cmdZzoneZuo As System.Windows.Forms.Button
    Public WithEvents _lvGpDevices_1 As skctrl4.ctrl_lv
    Public WithEvents lvZeitzonen As skctrl4.ctrl_lv
    Public WithEvents _lvGpDevices_0 As skctrl4.ctrl_lv
    Public WithEvents _lblEdit_4 As System.Windows.Forms.Label
    Public WithEvents _lblEdit_3 As System.Windows.Forms.Label
    Public WithEvents _lblEdit_2 As System.Windows.Forms.Label
    Public WithEvents _lblEdit_0 As System.Windows.Forms.Label
    Public WithEvents _lblEdit_1 As System.Windows.Forms.Label
    Public WithEvents lblLastChanged As System.Windows.Forms.Label
    Public WithEvents lblChanged As System.Windows.Forms.Label
    Public WithEvents cmdDevZuo As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
    Public WithEvents lblEdit As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents lvGpDevices As Microsoft.VisualBasic.Compatibility.VB6.ListViewArray
    Public WithEvents txtEdit As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
End Class
