<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class propertiesF
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
    Public WithEvents _txtFeld_6 As skctrl4.ctrl_txt
    Public WithEvents lblGruppe As System.Windows.Forms.Label
    Public WithEvents frmGruppe As System.Windows.Forms.GroupBox
    Public WithEvents cmdMore As System.Windows.Forms.Button
    Public WithEvents _txtFeld_5 As skctrl4.ctrl_txt
    Public WithEvents lblLeser As System.Windows.Forms.Label
    Public WithEvents frmDevice As System.Windows.Forms.GroupBox
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cbMonths As skctrl4.ctrl_cb
    Public WithEvents cbEntries As skctrl4.ctrl_cb
    Public WithEvents lblMaxListMonths As System.Windows.Forms.Label
    Public WithEvents lblMaxListEntries As System.Windows.Forms.Label
    Public WithEvents frmMaxList As System.Windows.Forms.GroupBox
    Public WithEvents _txtFeld_4 As skctrl4.ctrl_txt
    Public WithEvents cmdStammtyp As System.Windows.Forms.Button
    Public WithEvents _txtFeld_3 As skctrl4.ctrl_txt
    Public WithEvents _txtFeld_2 As skctrl4.ctrl_txt
    Public WithEvents _txtFeld_1 As skctrl4.ctrl_txt
    Public WithEvents _txtFeld_0 As skctrl4.ctrl_txt
    Public WithEvents lstStammtyp As skctrl4.ctrl_lst
    Public WithEvents Line2 As System.Windows.Forms.Label
    Public WithEvents Line1 As System.Windows.Forms.Label
    Public WithEvents lblKarte As System.Windows.Forms.Label
    Public WithEvents _lblFeld_3 As System.Windows.Forms.Label
    Public WithEvents _lblFeld_2 As System.Windows.Forms.Label
    Public WithEvents _lblFeld_1 As System.Windows.Forms.Label
    Public WithEvents _lblFeld_0 As System.Windows.Forms.Label
    Public WithEvents frmStammtyp As System.Windows.Forms.GroupBox
    Public WithEvents lblFeld As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents txtFeld As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(propertiesF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frmGruppe = New System.Windows.Forms.GroupBox
        Me._txtFeld_6 = New skctrl4.ctrl_txt
        Me.lblGruppe = New System.Windows.Forms.Label
        Me.cmdMore = New System.Windows.Forms.Button
        Me.frmDevice = New System.Windows.Forms.GroupBox
        Me._txtFeld_5 = New skctrl4.ctrl_txt
        Me.lblLeser = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.frmMaxList = New System.Windows.Forms.GroupBox
        Me.cbMonths = New skctrl4.ctrl_cb
        Me.cbEntries = New skctrl4.ctrl_cb
        Me.lblMaxListMonths = New System.Windows.Forms.Label
        Me.lblMaxListEntries = New System.Windows.Forms.Label
        Me.frmStammtyp = New System.Windows.Forms.GroupBox
        Me._txtFeld_4 = New skctrl4.ctrl_txt
        Me.cmdStammtyp = New System.Windows.Forms.Button
        Me._txtFeld_3 = New skctrl4.ctrl_txt
        Me._txtFeld_2 = New skctrl4.ctrl_txt
        Me._txtFeld_1 = New skctrl4.ctrl_txt
        Me._txtFeld_0 = New skctrl4.ctrl_txt
        Me.lstStammtyp = New skctrl4.ctrl_lst
        Me.Line2 = New System.Windows.Forms.Label
        Me.Line1 = New System.Windows.Forms.Label
        Me.lblKarte = New System.Windows.Forms.Label
        Me._lblFeld_3 = New System.Windows.Forms.Label
        Me._lblFeld_2 = New System.Windows.Forms.Label
        Me._lblFeld_1 = New System.Windows.Forms.Label
        Me._lblFeld_0 = New System.Windows.Forms.Label
        Me.lblFeld = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.txtFeld = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.frmGruppe.SuspendLayout()
        Me.frmDevice.SuspendLayout()
        Me.frmMaxList.SuspendLayout()
        Me.frmStammtyp.SuspendLayout()
        CType(Me.lblFeld, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFeld, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frmGruppe
        '
        Me.frmGruppe.BackColor = System.Drawing.SystemColors.Control
        Me.frmGruppe.Controls.Add(Me._txtFeld_6)
        Me.frmGruppe.Controls.Add(Me.lblGruppe)
        Me.frmGruppe.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmGruppe.Location = New System.Drawing.Point(4, 238)
        Me.frmGruppe.Name = "frmGruppe"
        Me.frmGruppe.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmGruppe.Size = New System.Drawing.Size(481, 47)
        Me.frmGruppe.TabIndex = 3
        Me.frmGruppe.TabStop = False
        Me.frmGruppe.Text = "group"
        '
        '_txtFeld_6
        '
        Me._txtFeld_6.AutoFocus = False
        Me._txtFeld_6.BackColor = System.Drawing.Color.Ivory
        Me._txtFeld_6.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtFeld_6.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtFeld_6.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtFeld_6.ErrorForeColor = System.Drawing.Color.Red
        Me._txtFeld_6.HexLength = 0
        Me.txtFeld.SetIndex(Me._txtFeld_6, CType(6, Short))
        Me._txtFeld_6.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.kcAll
        Me._txtFeld_6.Location = New System.Drawing.Point(348, 14)
        Me._txtFeld_6.MaxLength = 40
        Me._txtFeld_6.MaxValue = 0
        Me._txtFeld_6.MinValue = 0
        Me._txtFeld_6.Name = "_txtFeld_6"
        Me._txtFeld_6.SelLength = 0
        Me._txtFeld_6.SelStart = 0
        Me._txtFeld_6.Size = New System.Drawing.Size(115, 20)
        Me._txtFeld_6.TabIndex = 1
        Me._txtFeld_6.ToolTipText = ""
        Me._txtFeld_6.TrimText = False
        '
        'lblGruppe
        '
        Me.lblGruppe.BackColor = System.Drawing.SystemColors.Control
        Me.lblGruppe.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblGruppe.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblGruppe.Location = New System.Drawing.Point(6, 17)
        Me.lblGruppe.Name = "lblGruppe"
        Me.lblGruppe.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblGruppe.Size = New System.Drawing.Size(339, 28)
        Me.lblGruppe.TabIndex = 0
        Me.lblGruppe.Text = "GRUPPE"
        Me.lblGruppe.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblGruppe.UseMnemonic = False
        '
        'cmdMore
        '
        Me.cmdMore.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMore.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdMore.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdMore.Location = New System.Drawing.Point(202, 390)
        Me.cmdMore.Name = "cmdMore"
        Me.cmdMore.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdMore.Size = New System.Drawing.Size(89, 27)
        Me.cmdMore.TabIndex = 6
        Me.cmdMore.Text = "cmdMore"
        Me.cmdMore.UseVisualStyleBackColor = True
        '
        'frmDevice
        '
        Me.frmDevice.BackColor = System.Drawing.SystemColors.Control
        Me.frmDevice.Controls.Add(Me._txtFeld_5)
        Me.frmDevice.Controls.Add(Me.lblLeser)
        Me.frmDevice.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmDevice.Location = New System.Drawing.Point(4, 187)
        Me.frmDevice.Name = "frmDevice"
        Me.frmDevice.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmDevice.Size = New System.Drawing.Size(481, 47)
        Me.frmDevice.TabIndex = 2
        Me.frmDevice.TabStop = False
        Me.frmDevice.Text = "device"
        '
        '_txtFeld_5
        '
        Me._txtFeld_5.AutoFocus = False
        Me._txtFeld_5.BackColor = System.Drawing.Color.Ivory
        Me._txtFeld_5.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtFeld_5.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtFeld_5.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtFeld_5.ErrorForeColor = System.Drawing.Color.Red
        Me._txtFeld_5.HexLength = 0
        Me.txtFeld.SetIndex(Me._txtFeld_5, CType(5, Short))
        Me._txtFeld_5.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.kcAll
        Me._txtFeld_5.Location = New System.Drawing.Point(348, 14)
        Me._txtFeld_5.MaxLength = 40
        Me._txtFeld_5.MaxValue = 0
        Me._txtFeld_5.MinValue = 0
        Me._txtFeld_5.Name = "_txtFeld_5"
        Me._txtFeld_5.SelLength = 0
        Me._txtFeld_5.SelStart = 0
        Me._txtFeld_5.Size = New System.Drawing.Size(115, 20)
        Me._txtFeld_5.TabIndex = 1
        Me._txtFeld_5.ToolTipText = ""
        Me._txtFeld_5.TrimText = False
        '
        'lblLeser
        '
        Me.lblLeser.BackColor = System.Drawing.SystemColors.Control
        Me.lblLeser.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLeser.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLeser.Location = New System.Drawing.Point(6, 17)
        Me.lblLeser.Name = "lblLeser"
        Me.lblLeser.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLeser.Size = New System.Drawing.Size(339, 28)
        Me.lblLeser.TabIndex = 0
        Me.lblLeser.Text = "LESER"
        Me.lblLeser.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblLeser.UseMnemonic = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(106, 390)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(89, 27)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(298, 390)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(89, 27)
        Me.cmdEsc.TabIndex = 0
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'frmMaxList
        '
        Me.frmMaxList.BackColor = System.Drawing.SystemColors.Control
        Me.frmMaxList.Controls.Add(Me.cbMonths)
        Me.frmMaxList.Controls.Add(Me.cbEntries)
        Me.frmMaxList.Controls.Add(Me.lblMaxListMonths)
        Me.frmMaxList.Controls.Add(Me.lblMaxListEntries)
        Me.frmMaxList.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmMaxList.Location = New System.Drawing.Point(4, 289)
        Me.frmMaxList.Name = "frmMaxList"
        Me.frmMaxList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmMaxList.Size = New System.Drawing.Size(481, 93)
        Me.frmMaxList.TabIndex = 4
        Me.frmMaxList.TabStop = False
        Me.frmMaxList.Text = "MaxList"
        '
        'cbMonths
        '
        Me.cbMonths.AutoFocus = False
        Me.cbMonths.BackColor = System.Drawing.Color.Ivory
        Me.cbMonths.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbMonths.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbMonths.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMonths.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbMonths.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbMonths.ListIndex = -1
        Me.cbMonths.Location = New System.Drawing.Point(370, 56)
        Me.cbMonths.Name = "cbMonths"
        Me.cbMonths.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbMonths.Size = New System.Drawing.Size(79, 21)
        Me.cbMonths.TabIndex = 3
        Me.cbMonths.ToolTipText = ""
        '
        'cbEntries
        '
        Me.cbEntries.AutoFocus = False
        Me.cbEntries.BackColor = System.Drawing.Color.Ivory
        Me.cbEntries.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbEntries.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbEntries.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEntries.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbEntries.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbEntries.ListIndex = -1
        Me.cbEntries.Location = New System.Drawing.Point(370, 24)
        Me.cbEntries.Name = "cbEntries"
        Me.cbEntries.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbEntries.Size = New System.Drawing.Size(79, 21)
        Me.cbEntries.TabIndex = 1
        Me.cbEntries.ToolTipText = ""
        '
        'lblMaxListMonths
        '
        Me.lblMaxListMonths.BackColor = System.Drawing.SystemColors.Control
        Me.lblMaxListMonths.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMaxListMonths.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMaxListMonths.Location = New System.Drawing.Point(56, 52)
        Me.lblMaxListMonths.Name = "lblMaxListMonths"
        Me.lblMaxListMonths.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMaxListMonths.Size = New System.Drawing.Size(309, 29)
        Me.lblMaxListMonths.TabIndex = 2
        Me.lblMaxListMonths.Text = "MaxListMonths"
        Me.lblMaxListMonths.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblMaxListMonths.UseMnemonic = False
        '
        'lblMaxListEntries
        '
        Me.lblMaxListEntries.BackColor = System.Drawing.SystemColors.Control
        Me.lblMaxListEntries.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMaxListEntries.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMaxListEntries.Location = New System.Drawing.Point(56, 20)
        Me.lblMaxListEntries.Name = "lblMaxListEntries"
        Me.lblMaxListEntries.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMaxListEntries.Size = New System.Drawing.Size(309, 29)
        Me.lblMaxListEntries.TabIndex = 0
        Me.lblMaxListEntries.Text = "MaxListEntries"
        Me.lblMaxListEntries.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblMaxListEntries.UseMnemonic = False
        '
        'frmStammtyp
        '
        Me.frmStammtyp.BackColor = System.Drawing.SystemColors.Control
        Me.frmStammtyp.Controls.Add(Me._txtFeld_4)
        Me.frmStammtyp.Controls.Add(Me.cmdStammtyp)
        Me.frmStammtyp.Controls.Add(Me._txtFeld_3)
        Me.frmStammtyp.Controls.Add(Me._txtFeld_2)
        Me.frmStammtyp.Controls.Add(Me._txtFeld_1)
        Me.frmStammtyp.Controls.Add(Me._txtFeld_0)
        Me.frmStammtyp.Controls.Add(Me.lstStammtyp)
        Me.frmStammtyp.Controls.Add(Me.Line2)
        Me.frmStammtyp.Controls.Add(Me.Line1)
        Me.frmStammtyp.Controls.Add(Me.lblKarte)
        Me.frmStammtyp.Controls.Add(Me._lblFeld_3)
        Me.frmStammtyp.Controls.Add(Me._lblFeld_2)
        Me.frmStammtyp.Controls.Add(Me._lblFeld_1)
        Me.frmStammtyp.Controls.Add(Me._lblFeld_0)
        Me.frmStammtyp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmStammtyp.Location = New System.Drawing.Point(4, 6)
        Me.frmStammtyp.Name = "frmStammtyp"
        Me.frmStammtyp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmStammtyp.Size = New System.Drawing.Size(481, 178)
        Me.frmStammtyp.TabIndex = 1
        Me.frmStammtyp.TabStop = False
        Me.frmStammtyp.Text = "stammtyp"
        '
        '_txtFeld_4
        '
        Me._txtFeld_4.AutoFocus = False
        Me._txtFeld_4.BackColor = System.Drawing.Color.Ivory
        Me._txtFeld_4.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtFeld_4.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtFeld_4.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtFeld_4.ErrorForeColor = System.Drawing.Color.Red
        Me._txtFeld_4.HexLength = 0
        Me.txtFeld.SetIndex(Me._txtFeld_4, CType(4, Short))
        Me._txtFeld_4.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.kcAll
        Me._txtFeld_4.Location = New System.Drawing.Point(348, 144)
        Me._txtFeld_4.MaxLength = 40
        Me._txtFeld_4.MaxValue = 0
        Me._txtFeld_4.MinValue = 0
        Me._txtFeld_4.Name = "_txtFeld_4"
        Me._txtFeld_4.SelLength = 0
        Me._txtFeld_4.SelStart = 0
        Me._txtFeld_4.Size = New System.Drawing.Size(115, 20)
        Me._txtFeld_4.TabIndex = 13
        Me._txtFeld_4.ToolTipText = ""
        Me._txtFeld_4.TrimText = False
        '
        'cmdStammtyp
        '
        Me.cmdStammtyp.BackColor = System.Drawing.SystemColors.Control
        Me.cmdStammtyp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdStammtyp.Enabled = False
        Me.cmdStammtyp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdStammtyp.Location = New System.Drawing.Point(330, 106)
        Me.cmdStammtyp.Name = "cmdStammtyp"
        Me.cmdStammtyp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdStammtyp.Size = New System.Drawing.Size(113, 21)
        Me.cmdStammtyp.TabIndex = 9
        Me.cmdStammtyp.Text = "stammtyp"
        Me.cmdStammtyp.UseVisualStyleBackColor = True
        '
        '_txtFeld_3
        '
        Me._txtFeld_3.AutoFocus = False
        Me._txtFeld_3.BackColor = System.Drawing.Color.Ivory
        Me._txtFeld_3.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtFeld_3.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtFeld_3.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtFeld_3.ErrorForeColor = System.Drawing.Color.Red
        Me._txtFeld_3.HexLength = 0
        Me.txtFeld.SetIndex(Me._txtFeld_3, CType(3, Short))
        Me._txtFeld_3.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.kcAll
        Me._txtFeld_3.Location = New System.Drawing.Point(308, 80)
        Me._txtFeld_3.MaxLength = 40
        Me._txtFeld_3.MaxValue = 0
        Me._txtFeld_3.MinValue = 0
        Me._txtFeld_3.Name = "_txtFeld_3"
        Me._txtFeld_3.SelLength = 0
        Me._txtFeld_3.SelStart = 0
        Me._txtFeld_3.Size = New System.Drawing.Size(157, 20)
        Me._txtFeld_3.TabIndex = 8
        Me._txtFeld_3.ToolTipText = ""
        Me._txtFeld_3.TrimText = False
        '
        '_txtFeld_2
        '
        Me._txtFeld_2.AutoFocus = False
        Me._txtFeld_2.BackColor = System.Drawing.Color.Ivory
        Me._txtFeld_2.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtFeld_2.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtFeld_2.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtFeld_2.ErrorForeColor = System.Drawing.Color.Red
        Me._txtFeld_2.HexLength = 0
        Me.txtFeld.SetIndex(Me._txtFeld_2, CType(2, Short))
        Me._txtFeld_2.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.kcAll
        Me._txtFeld_2.Location = New System.Drawing.Point(308, 60)
        Me._txtFeld_2.MaxLength = 40
        Me._txtFeld_2.MaxValue = 0
        Me._txtFeld_2.MinValue = 0
        Me._txtFeld_2.Name = "_txtFeld_2"
        Me._txtFeld_2.SelLength = 0
        Me._txtFeld_2.SelStart = 0
        Me._txtFeld_2.Size = New System.Drawing.Size(157, 20)
        Me._txtFeld_2.TabIndex = 6
        Me._txtFeld_2.ToolTipText = ""
        Me._txtFeld_2.TrimText = False
        '
        '_txtFeld_1
        '
        Me._txtFeld_1.AutoFocus = False
        Me._txtFeld_1.BackColor = System.Drawing.Color.Ivory
        Me._txtFeld_1.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtFeld_1.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtFeld_1.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtFeld_1.ErrorForeColor = System.Drawing.Color.Red
        Me._txtFeld_1.HexLength = 0
        Me.txtFeld.SetIndex(Me._txtFeld_1, CType(1, Short))
        Me._txtFeld_1.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.kcAll
        Me._txtFeld_1.Location = New System.Drawing.Point(308, 40)
        Me._txtFeld_1.MaxLength = 40
        Me._txtFeld_1.MaxValue = 0
        Me._txtFeld_1.MinValue = 0
        Me._txtFeld_1.Name = "_txtFeld_1"
        Me._txtFeld_1.SelLength = 0
        Me._txtFeld_1.SelStart = 0
        Me._txtFeld_1.Size = New System.Drawing.Size(157, 20)
        Me._txtFeld_1.TabIndex = 4
        Me._txtFeld_1.ToolTipText = ""
        Me._txtFeld_1.TrimText = False
        '
        '_txtFeld_0
        '
        Me._txtFeld_0.AutoFocus = False
        Me._txtFeld_0.BackColor = System.Drawing.Color.Ivory
        Me._txtFeld_0.BackColorDefault = System.Drawing.Color.Ivory
        Me._txtFeld_0.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me._txtFeld_0.EditBackColor = System.Drawing.SystemColors.Window
        Me._txtFeld_0.ErrorForeColor = System.Drawing.Color.Red
        Me._txtFeld_0.HexLength = 0
        Me.txtFeld.SetIndex(Me._txtFeld_0, CType(0, Short))
        Me._txtFeld_0.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.kcAll
        Me._txtFeld_0.Location = New System.Drawing.Point(308, 16)
        Me._txtFeld_0.MaxLength = 40
        Me._txtFeld_0.MaxValue = 0
        Me._txtFeld_0.MinValue = 0
        Me._txtFeld_0.Name = "_txtFeld_0"
        Me._txtFeld_0.SelLength = 0
        Me._txtFeld_0.SelStart = 0
        Me._txtFeld_0.Size = New System.Drawing.Size(157, 20)
        Me._txtFeld_0.TabIndex = 2
        Me._txtFeld_0.ToolTipText = ""
        Me._txtFeld_0.TrimText = False
        '
        'lstStammtyp
        '
        Me.lstStammtyp.AutoFocus = False
        Me.lstStammtyp.BackColor = System.Drawing.Color.Ivory
        Me.lstStammtyp.BackColorDefault = System.Drawing.Color.Ivory
        Me.lstStammtyp.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstStammtyp.EditBackColor = System.Drawing.SystemColors.Window
        Me.lstStammtyp.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstStammtyp.ListIndex = -1
        Me.lstStammtyp.Location = New System.Drawing.Point(26, 30)
        Me.lstStammtyp.Name = "lstStammtyp"
        Me.lstStammtyp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstStammtyp.Size = New System.Drawing.Size(157, 69)
        Me.lstStammtyp.TabIndex = 0
        Me.lstStammtyp.ToolTipText = ""
        '
        'Line2
        '
        Me.Line2.BackColor = System.Drawing.Color.White
        Me.Line2.Location = New System.Drawing.Point(15, 137)
        Me.Line2.Name = "Line2"
        Me.Line2.Size = New System.Drawing.Size(450, 1)
        Me.Line2.TabIndex = 11
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.Color.DimGray
        Me.Line1.Location = New System.Drawing.Point(14, 136)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(450, 1)
        Me.Line1.TabIndex = 10
        '
        'lblKarte
        '
        Me.lblKarte.BackColor = System.Drawing.SystemColors.Control
        Me.lblKarte.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblKarte.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKarte.Location = New System.Drawing.Point(6, 147)
        Me.lblKarte.Name = "lblKarte"
        Me.lblKarte.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblKarte.Size = New System.Drawing.Size(339, 28)
        Me.lblKarte.TabIndex = 12
        Me.lblKarte.Text = "KARTE"
        Me.lblKarte.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblKarte.UseMnemonic = False
        '
        '_lblFeld_3
        '
        Me._lblFeld_3.BackColor = System.Drawing.SystemColors.Control
        Me._lblFeld_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblFeld_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFeld.SetIndex(Me._lblFeld_3, CType(3, Short))
        Me._lblFeld_3.Location = New System.Drawing.Point(224, 82)
        Me._lblFeld_3.Name = "_lblFeld_3"
        Me._lblFeld_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblFeld_3.Size = New System.Drawing.Size(71, 17)
        Me._lblFeld_3.TabIndex = 7
        Me._lblFeld_3.Text = "feld"
        Me._lblFeld_3.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblFeld_3.UseMnemonic = False
        '
        '_lblFeld_2
        '
        Me._lblFeld_2.BackColor = System.Drawing.SystemColors.Control
        Me._lblFeld_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblFeld_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFeld.SetIndex(Me._lblFeld_2, CType(2, Short))
        Me._lblFeld_2.Location = New System.Drawing.Point(224, 62)
        Me._lblFeld_2.Name = "_lblFeld_2"
        Me._lblFeld_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblFeld_2.Size = New System.Drawing.Size(71, 17)
        Me._lblFeld_2.TabIndex = 5
        Me._lblFeld_2.Text = "feld"
        Me._lblFeld_2.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblFeld_2.UseMnemonic = False
        '
        '_lblFeld_1
        '
        Me._lblFeld_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblFeld_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblFeld_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFeld.SetIndex(Me._lblFeld_1, CType(1, Short))
        Me._lblFeld_1.Location = New System.Drawing.Point(224, 42)
        Me._lblFeld_1.Name = "_lblFeld_1"
        Me._lblFeld_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblFeld_1.Size = New System.Drawing.Size(71, 17)
        Me._lblFeld_1.TabIndex = 3
        Me._lblFeld_1.Text = "feld"
        Me._lblFeld_1.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblFeld_1.UseMnemonic = False
        '
        '_lblFeld_0
        '
        Me._lblFeld_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblFeld_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblFeld_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFeld.SetIndex(Me._lblFeld_0, CType(0, Short))
        Me._lblFeld_0.Location = New System.Drawing.Point(224, 18)
        Me._lblFeld_0.Name = "_lblFeld_0"
        Me._lblFeld_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblFeld_0.Size = New System.Drawing.Size(71, 17)
        Me._lblFeld_0.TabIndex = 1
        Me._lblFeld_0.Text = "feld"
        Me._lblFeld_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._lblFeld_0.UseMnemonic = False
        '
        'propertiesF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(491, 426)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdMore)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.frmGruppe)
        Me.Controls.Add(Me.frmDevice)
        Me.Controls.Add(Me.frmMaxList)
        Me.Controls.Add(Me.frmStammtyp)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "propertiesF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "propertiesF"
        Me.frmGruppe.ResumeLayout(False)
        Me.frmGruppe.PerformLayout()
        Me.frmDevice.ResumeLayout(False)
        Me.frmDevice.PerformLayout()
        Me.frmMaxList.ResumeLayout(False)
        Me.frmStammtyp.ResumeLayout(False)
        Me.frmStammtyp.PerformLayout()
        CType(Me.lblFeld, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFeld, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
