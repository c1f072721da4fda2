<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rfioconfigF
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rfioconfigF))
        Me.frmX = New System.Windows.Forms.GroupBox()
        Me.lblDesc = New System.Windows.Forms.Label()
        Me.txtDesc = New skctrl4.ctrl_txt()
        Me.frm3 = New System.Windows.Forms.GroupBox()
        Me.txtEventTime4 = New skctrl4.ctrl_txt()
        Me.cbEvent4 = New skctrl4.ctrl_cb()
        Me.txtEventTime3 = New skctrl4.ctrl_txt()
        Me.cbEvent3 = New skctrl4.ctrl_cb()
        Me.txtEventTime2 = New skctrl4.ctrl_txt()
        Me.cbEvent2 = New skctrl4.ctrl_cb()
        Me.txtEventTime1 = New skctrl4.ctrl_txt()
        Me.cbEvent1 = New skctrl4.ctrl_cb()
        Me.frm2 = New System.Windows.Forms.GroupBox()
        Me.txtZeitB = New skctrl4.ctrl_txt()
        Me.txtZeitA = New skctrl4.ctrl_txt()
        Me.lblZeitB = New System.Windows.Forms.Label()
        Me.lblZeitA = New System.Windows.Forms.Label()
        Me.lblSpecA = New System.Windows.Forms.Label()
        Me.cbSpecA = New skctrl4.ctrl_cb()
        Me.cbAusgang = New skctrl4.ctrl_cb()
        Me.lblAusgang = New System.Windows.Forms.Label()
        Me.frm1 = New System.Windows.Forms.GroupBox()
        Me.cbEingang2 = New skctrl4.ctrl_cb()
        Me.cbEingang1 = New skctrl4.ctrl_cb()
        Me.lblSpecE2 = New System.Windows.Forms.Label()
        Me.cbSpecE2 = New skctrl4.ctrl_cb()
        Me.lblSpecE1 = New System.Windows.Forms.Label()
        Me.cbSpecE1 = New skctrl4.ctrl_cb()
        Me.lblEingang2 = New System.Windows.Forms.Label()
        Me.lblEingang1 = New System.Windows.Forms.Label()
        Me.chkEingang1 = New System.Windows.Forms.CheckBox()
        Me.chkEingang2 = New System.Windows.Forms.CheckBox()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdWrite = New System.Windows.Forms.Button()
        Me.cmdRead = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdLoad = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.sfDlg = New System.Windows.Forms.SaveFileDialog()
        Me.ofDlg = New System.Windows.Forms.OpenFileDialog()
        Me.pic = New System.Windows.Forms.PictureBox()
        Me.frmX.SuspendLayout()
        Me.frm3.SuspendLayout()
        Me.frm2.SuspendLayout()
        Me.frm1.SuspendLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frmX
        '
        Me.frmX.Controls.Add(Me.lblDesc)
        Me.frmX.Controls.Add(Me.txtDesc)
        Me.frmX.Controls.Add(Me.frm3)
        Me.frmX.Controls.Add(Me.frm2)
        Me.frmX.Controls.Add(Me.frm1)
        Me.frmX.Location = New System.Drawing.Point(12, 10)
        Me.frmX.Name = "frmX"
        Me.frmX.Size = New System.Drawing.Size(478, 542)
        Me.frmX.TabIndex = 0
        Me.frmX.TabStop = False
        Me.frmX.Text = "frmX"
        '
        'lblDesc
        '
        Me.lblDesc.Location = New System.Drawing.Point(10, 32)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(142, 16)
        Me.lblDesc.TabIndex = 0
        Me.lblDesc.Text = "lblDesc"
        Me.lblDesc.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtDesc
        '
        Me.txtDesc.AutoFocus = False
        Me.txtDesc.BackColor = System.Drawing.Color.Ivory
        Me.txtDesc.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtDesc.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDesc.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtDesc.ErrorForeColor = System.Drawing.Color.Red
        Me.txtDesc.HexLength = 0
        Me.txtDesc.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.Everything
        Me.txtDesc.Location = New System.Drawing.Point(154, 28)
        Me.txtDesc.MaxLength = 60
        Me.txtDesc.MaxValue = 0
        Me.txtDesc.MinValue = 0
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.SelLength = 0
        Me.txtDesc.SelStart = 0
        Me.txtDesc.Size = New System.Drawing.Size(312, 20)
        Me.txtDesc.TabIndex = 1
        Me.txtDesc.ToolTipText = ""
        Me.txtDesc.TrimText = False
        '
        'frm3
        '
        Me.frm3.Controls.Add(Me.txtEventTime4)
        Me.frm3.Controls.Add(Me.cbEvent4)
        Me.frm3.Controls.Add(Me.txtEventTime3)
        Me.frm3.Controls.Add(Me.cbEvent3)
        Me.frm3.Controls.Add(Me.txtEventTime2)
        Me.frm3.Controls.Add(Me.cbEvent2)
        Me.frm3.Controls.Add(Me.txtEventTime1)
        Me.frm3.Controls.Add(Me.cbEvent1)
        Me.frm3.ForeColor = System.Drawing.Color.Brown
        Me.frm3.Location = New System.Drawing.Point(12, 394)
        Me.frm3.Name = "frm3"
        Me.frm3.Size = New System.Drawing.Size(454, 138)
        Me.frm3.TabIndex = 4
        Me.frm3.TabStop = False
        Me.frm3.Text = "frm3"
        '
        'txtEventTime4
        '
        Me.txtEventTime4.AutoFocus = False
        Me.txtEventTime4.BackColor = System.Drawing.Color.Ivory
        Me.txtEventTime4.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtEventTime4.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtEventTime4.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtEventTime4.ErrorForeColor = System.Drawing.Color.Red
        Me.txtEventTime4.HexLength = 0
        Me.txtEventTime4.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.UInteger_
        Me.txtEventTime4.Location = New System.Drawing.Point(402, 94)
        Me.txtEventTime4.MaxLength = 3
        Me.txtEventTime4.MaxValue = 255
        Me.txtEventTime4.MinValue = 0
        Me.txtEventTime4.Name = "txtEventTime4"
        Me.txtEventTime4.SelLength = 0
        Me.txtEventTime4.SelStart = 0
        Me.txtEventTime4.Size = New System.Drawing.Size(28, 20)
        Me.txtEventTime4.TabIndex = 7
        Me.txtEventTime4.ToolTipText = ""
        Me.txtEventTime4.TrimText = False
        '
        'cbEvent4
        '
        Me.cbEvent4.AutoFocus = False
        Me.cbEvent4.BackColor = System.Drawing.Color.Ivory
        Me.cbEvent4.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbEvent4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEvent4.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbEvent4.FormattingEnabled = True
        Me.cbEvent4.ListIndex = -1
        Me.cbEvent4.Location = New System.Drawing.Point(24, 94)
        Me.cbEvent4.Name = "cbEvent4"
        Me.cbEvent4.Size = New System.Drawing.Size(370, 21)
        Me.cbEvent4.TabIndex = 3
        Me.cbEvent4.ToolTipText = ""
        '
        'txtEventTime3
        '
        Me.txtEventTime3.AutoFocus = False
        Me.txtEventTime3.BackColor = System.Drawing.Color.Ivory
        Me.txtEventTime3.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtEventTime3.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtEventTime3.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtEventTime3.ErrorForeColor = System.Drawing.Color.Red
        Me.txtEventTime3.HexLength = 0
        Me.txtEventTime3.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.UInteger_
        Me.txtEventTime3.Location = New System.Drawing.Point(402, 70)
        Me.txtEventTime3.MaxLength = 3
        Me.txtEventTime3.MaxValue = 255
        Me.txtEventTime3.MinValue = 0
        Me.txtEventTime3.Name = "txtEventTime3"
        Me.txtEventTime3.SelLength = 0
        Me.txtEventTime3.SelStart = 0
        Me.txtEventTime3.Size = New System.Drawing.Size(28, 20)
        Me.txtEventTime3.TabIndex = 6
        Me.txtEventTime3.ToolTipText = ""
        Me.txtEventTime3.TrimText = False
        '
        'cbEvent3
        '
        Me.cbEvent3.AutoFocus = False
        Me.cbEvent3.BackColor = System.Drawing.Color.Ivory
        Me.cbEvent3.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbEvent3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEvent3.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbEvent3.FormattingEnabled = True
        Me.cbEvent3.ListIndex = -1
        Me.cbEvent3.Location = New System.Drawing.Point(24, 70)
        Me.cbEvent3.Name = "cbEvent3"
        Me.cbEvent3.Size = New System.Drawing.Size(370, 21)
        Me.cbEvent3.TabIndex = 2
        Me.cbEvent3.ToolTipText = ""
        '
        'txtEventTime2
        '
        Me.txtEventTime2.AutoFocus = False
        Me.txtEventTime2.BackColor = System.Drawing.Color.Ivory
        Me.txtEventTime2.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtEventTime2.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtEventTime2.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtEventTime2.ErrorForeColor = System.Drawing.Color.Red
        Me.txtEventTime2.HexLength = 0
        Me.txtEventTime2.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.UInteger_
        Me.txtEventTime2.Location = New System.Drawing.Point(402, 47)
        Me.txtEventTime2.MaxLength = 3
        Me.txtEventTime2.MaxValue = 255
        Me.txtEventTime2.MinValue = 0
        Me.txtEventTime2.Name = "txtEventTime2"
        Me.txtEventTime2.SelLength = 0
        Me.txtEventTime2.SelStart = 0
        Me.txtEventTime2.Size = New System.Drawing.Size(28, 20)
        Me.txtEventTime2.TabIndex = 5
        Me.txtEventTime2.ToolTipText = ""
        Me.txtEventTime2.TrimText = False
        '
        'cbEvent2
        '
        Me.cbEvent2.AutoFocus = False
        Me.cbEvent2.BackColor = System.Drawing.Color.Ivory
        Me.cbEvent2.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbEvent2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEvent2.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbEvent2.FormattingEnabled = True
        Me.cbEvent2.ListIndex = -1
        Me.cbEvent2.Location = New System.Drawing.Point(24, 47)
        Me.cbEvent2.Name = "cbEvent2"
        Me.cbEvent2.Size = New System.Drawing.Size(370, 21)
        Me.cbEvent2.TabIndex = 1
        Me.cbEvent2.ToolTipText = ""
        '
        'txtEventTime1
        '
        Me.txtEventTime1.AutoFocus = False
        Me.txtEventTime1.BackColor = System.Drawing.Color.Ivory
        Me.txtEventTime1.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtEventTime1.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtEventTime1.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtEventTime1.ErrorForeColor = System.Drawing.Color.Red
        Me.txtEventTime1.HexLength = 0
        Me.txtEventTime1.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.UInteger_
        Me.txtEventTime1.Location = New System.Drawing.Point(402, 24)
        Me.txtEventTime1.MaxLength = 3
        Me.txtEventTime1.MaxValue = 255
        Me.txtEventTime1.MinValue = 0
        Me.txtEventTime1.Name = "txtEventTime1"
        Me.txtEventTime1.SelLength = 0
        Me.txtEventTime1.SelStart = 0
        Me.txtEventTime1.Size = New System.Drawing.Size(28, 20)
        Me.txtEventTime1.TabIndex = 4
        Me.txtEventTime1.ToolTipText = ""
        Me.txtEventTime1.TrimText = False
        '
        'cbEvent1
        '
        Me.cbEvent1.AutoFocus = False
        Me.cbEvent1.BackColor = System.Drawing.Color.Ivory
        Me.cbEvent1.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbEvent1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEvent1.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbEvent1.FormattingEnabled = True
        Me.cbEvent1.ListIndex = -1
        Me.cbEvent1.Location = New System.Drawing.Point(24, 24)
        Me.cbEvent1.Name = "cbEvent1"
        Me.cbEvent1.Size = New System.Drawing.Size(370, 21)
        Me.cbEvent1.TabIndex = 0
        Me.cbEvent1.ToolTipText = ""
        '
        'frm2
        '
        Me.frm2.Controls.Add(Me.txtZeitB)
        Me.frm2.Controls.Add(Me.txtZeitA)
        Me.frm2.Controls.Add(Me.lblZeitB)
        Me.frm2.Controls.Add(Me.lblZeitA)
        Me.frm2.Controls.Add(Me.lblSpecA)
        Me.frm2.Controls.Add(Me.cbSpecA)
        Me.frm2.Controls.Add(Me.cbAusgang)
        Me.frm2.Controls.Add(Me.lblAusgang)
        Me.frm2.ForeColor = System.Drawing.Color.Brown
        Me.frm2.Location = New System.Drawing.Point(12, 244)
        Me.frm2.Name = "frm2"
        Me.frm2.Size = New System.Drawing.Size(454, 144)
        Me.frm2.TabIndex = 3
        Me.frm2.TabStop = False
        Me.frm2.Text = "frm2"
        '
        'txtZeitB
        '
        Me.txtZeitB.AutoFocus = False
        Me.txtZeitB.BackColor = System.Drawing.Color.Ivory
        Me.txtZeitB.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtZeitB.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtZeitB.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtZeitB.ErrorForeColor = System.Drawing.Color.Red
        Me.txtZeitB.HexLength = 0
        Me.txtZeitB.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.UInteger_
        Me.txtZeitB.Location = New System.Drawing.Point(182, 106)
        Me.txtZeitB.MaxLength = 3
        Me.txtZeitB.MaxValue = 255
        Me.txtZeitB.MinValue = 0
        Me.txtZeitB.Name = "txtZeitB"
        Me.txtZeitB.SelLength = 0
        Me.txtZeitB.SelStart = 0
        Me.txtZeitB.Size = New System.Drawing.Size(28, 20)
        Me.txtZeitB.TabIndex = 7
        Me.txtZeitB.ToolTipText = ""
        Me.txtZeitB.TrimText = False
        '
        'txtZeitA
        '
        Me.txtZeitA.AutoFocus = False
        Me.txtZeitA.BackColor = System.Drawing.Color.Ivory
        Me.txtZeitA.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtZeitA.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtZeitA.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtZeitA.ErrorForeColor = System.Drawing.Color.Red
        Me.txtZeitA.HexLength = 0
        Me.txtZeitA.KeyCheck = skctrl4.ctrl_txt.KeyCheckEnum.UInteger_
        Me.txtZeitA.Location = New System.Drawing.Point(182, 84)
        Me.txtZeitA.MaxLength = 3
        Me.txtZeitA.MaxValue = 255
        Me.txtZeitA.MinValue = 0
        Me.txtZeitA.Name = "txtZeitA"
        Me.txtZeitA.SelLength = 0
        Me.txtZeitA.SelStart = 0
        Me.txtZeitA.Size = New System.Drawing.Size(28, 20)
        Me.txtZeitA.TabIndex = 5
        Me.txtZeitA.ToolTipText = ""
        Me.txtZeitA.TrimText = False
        '
        'lblZeitB
        '
        Me.lblZeitB.ForeColor = System.Drawing.Color.Brown
        Me.lblZeitB.Location = New System.Drawing.Point(22, 110)
        Me.lblZeitB.Name = "lblZeitB"
        Me.lblZeitB.Size = New System.Drawing.Size(158, 16)
        Me.lblZeitB.TabIndex = 6
        Me.lblZeitB.Text = "lblZeitB"
        Me.lblZeitB.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblZeitA
        '
        Me.lblZeitA.ForeColor = System.Drawing.Color.Brown
        Me.lblZeitA.Location = New System.Drawing.Point(22, 88)
        Me.lblZeitA.Name = "lblZeitA"
        Me.lblZeitA.Size = New System.Drawing.Size(158, 16)
        Me.lblZeitA.TabIndex = 4
        Me.lblZeitA.Text = "lblZeitA"
        Me.lblZeitA.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSpecA
        '
        Me.lblSpecA.ForeColor = System.Drawing.Color.Brown
        Me.lblSpecA.Location = New System.Drawing.Point(22, 64)
        Me.lblSpecA.Name = "lblSpecA"
        Me.lblSpecA.Size = New System.Drawing.Size(158, 18)
        Me.lblSpecA.TabIndex = 2
        Me.lblSpecA.Text = "lblSpecA"
        Me.lblSpecA.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cbSpecA
        '
        Me.cbSpecA.AutoFocus = False
        Me.cbSpecA.BackColor = System.Drawing.Color.Ivory
        Me.cbSpecA.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbSpecA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSpecA.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbSpecA.FormattingEnabled = True
        Me.cbSpecA.ListIndex = -1
        Me.cbSpecA.Location = New System.Drawing.Point(182, 60)
        Me.cbSpecA.Name = "cbSpecA"
        Me.cbSpecA.Size = New System.Drawing.Size(248, 21)
        Me.cbSpecA.TabIndex = 3
        Me.cbSpecA.ToolTipText = ""
        '
        'cbAusgang
        '
        Me.cbAusgang.AutoFocus = False
        Me.cbAusgang.BackColor = System.Drawing.Color.Ivory
        Me.cbAusgang.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbAusgang.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAusgang.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbAusgang.FormattingEnabled = True
        Me.cbAusgang.ListIndex = -1
        Me.cbAusgang.Location = New System.Drawing.Point(22, 36)
        Me.cbAusgang.Name = "cbAusgang"
        Me.cbAusgang.Size = New System.Drawing.Size(408, 21)
        Me.cbAusgang.TabIndex = 1
        Me.cbAusgang.ToolTipText = ""
        '
        'lblAusgang
        '
        Me.lblAusgang.AutoSize = True
        Me.lblAusgang.ForeColor = System.Drawing.Color.Brown
        Me.lblAusgang.Location = New System.Drawing.Point(23, 20)
        Me.lblAusgang.Name = "lblAusgang"
        Me.lblAusgang.Size = New System.Drawing.Size(59, 13)
        Me.lblAusgang.TabIndex = 0
        Me.lblAusgang.Text = "lblAusgang"
        '
        'frm1
        '
        Me.frm1.Controls.Add(Me.cbEingang2)
        Me.frm1.Controls.Add(Me.cbEingang1)
        Me.frm1.Controls.Add(Me.lblSpecE2)
        Me.frm1.Controls.Add(Me.cbSpecE2)
        Me.frm1.Controls.Add(Me.lblSpecE1)
        Me.frm1.Controls.Add(Me.cbSpecE1)
        Me.frm1.Controls.Add(Me.lblEingang2)
        Me.frm1.Controls.Add(Me.lblEingang1)
        Me.frm1.Controls.Add(Me.chkEingang1)
        Me.frm1.Controls.Add(Me.chkEingang2)
        Me.frm1.ForeColor = System.Drawing.Color.Blue
        Me.frm1.Location = New System.Drawing.Point(12, 58)
        Me.frm1.Name = "frm1"
        Me.frm1.Size = New System.Drawing.Size(454, 182)
        Me.frm1.TabIndex = 2
        Me.frm1.TabStop = False
        Me.frm1.Text = "frm1"
        '
        'cbEingang2
        '
        Me.cbEingang2.AutoFocus = False
        Me.cbEingang2.BackColor = System.Drawing.Color.Ivory
        Me.cbEingang2.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbEingang2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEingang2.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbEingang2.FormattingEnabled = True
        Me.cbEingang2.ListIndex = -1
        Me.cbEingang2.Location = New System.Drawing.Point(22, 120)
        Me.cbEingang2.Name = "cbEingang2"
        Me.cbEingang2.Size = New System.Drawing.Size(408, 21)
        Me.cbEingang2.TabIndex = 7
        Me.cbEingang2.ToolTipText = ""
        '
        'cbEingang1
        '
        Me.cbEingang1.AutoFocus = False
        Me.cbEingang1.BackColor = System.Drawing.Color.Ivory
        Me.cbEingang1.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbEingang1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEingang1.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbEingang1.FormattingEnabled = True
        Me.cbEingang1.ListIndex = -1
        Me.cbEingang1.Location = New System.Drawing.Point(22, 36)
        Me.cbEingang1.Name = "cbEingang1"
        Me.cbEingang1.Size = New System.Drawing.Size(408, 21)
        Me.cbEingang1.TabIndex = 2
        Me.cbEingang1.ToolTipText = ""
        '
        'lblSpecE2
        '
        Me.lblSpecE2.Location = New System.Drawing.Point(22, 148)
        Me.lblSpecE2.Name = "lblSpecE2"
        Me.lblSpecE2.Size = New System.Drawing.Size(158, 18)
        Me.lblSpecE2.TabIndex = 8
        Me.lblSpecE2.Text = "lblSpecE2"
        Me.lblSpecE2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cbSpecE2
        '
        Me.cbSpecE2.AutoFocus = False
        Me.cbSpecE2.BackColor = System.Drawing.Color.Ivory
        Me.cbSpecE2.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbSpecE2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSpecE2.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbSpecE2.FormattingEnabled = True
        Me.cbSpecE2.ListIndex = -1
        Me.cbSpecE2.Location = New System.Drawing.Point(182, 144)
        Me.cbSpecE2.Name = "cbSpecE2"
        Me.cbSpecE2.Size = New System.Drawing.Size(248, 21)
        Me.cbSpecE2.TabIndex = 9
        Me.cbSpecE2.ToolTipText = ""
        '
        'lblSpecE1
        '
        Me.lblSpecE1.Location = New System.Drawing.Point(22, 64)
        Me.lblSpecE1.Name = "lblSpecE1"
        Me.lblSpecE1.Size = New System.Drawing.Size(158, 18)
        Me.lblSpecE1.TabIndex = 3
        Me.lblSpecE1.Text = "lblSpecE1"
        Me.lblSpecE1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cbSpecE1
        '
        Me.cbSpecE1.AutoFocus = False
        Me.cbSpecE1.BackColor = System.Drawing.Color.Ivory
        Me.cbSpecE1.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbSpecE1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSpecE1.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbSpecE1.FormattingEnabled = True
        Me.cbSpecE1.ListIndex = -1
        Me.cbSpecE1.Location = New System.Drawing.Point(182, 60)
        Me.cbSpecE1.Name = "cbSpecE1"
        Me.cbSpecE1.Size = New System.Drawing.Size(248, 21)
        Me.cbSpecE1.TabIndex = 4
        Me.cbSpecE1.ToolTipText = ""
        '
        'lblEingang2
        '
        Me.lblEingang2.ForeColor = System.Drawing.Color.Blue
        Me.lblEingang2.Location = New System.Drawing.Point(23, 104)
        Me.lblEingang2.Name = "lblEingang2"
        Me.lblEingang2.Size = New System.Drawing.Size(157, 13)
        Me.lblEingang2.TabIndex = 5
        Me.lblEingang2.Text = "lblEingang2"
        '
        'lblEingang1
        '
        Me.lblEingang1.ForeColor = System.Drawing.Color.Blue
        Me.lblEingang1.Location = New System.Drawing.Point(23, 20)
        Me.lblEingang1.Name = "lblEingang1"
        Me.lblEingang1.Size = New System.Drawing.Size(157, 13)
        Me.lblEingang1.TabIndex = 0
        Me.lblEingang1.Text = "lblEingang1"
        '
        'chkEingang1
        '
        Me.chkEingang1.AutoSize = True
        Me.chkEingang1.Location = New System.Drawing.Point(184, 20)
        Me.chkEingang1.Name = "chkEingang1"
        Me.chkEingang1.Size = New System.Drawing.Size(89, 17)
        Me.chkEingang1.TabIndex = 1
        Me.chkEingang1.Text = "chkEingang1"
        Me.chkEingang1.UseVisualStyleBackColor = True
        '
        'chkEingang2
        '
        Me.chkEingang2.AutoSize = True
        Me.chkEingang2.Location = New System.Drawing.Point(184, 104)
        Me.chkEingang2.Name = "chkEingang2"
        Me.chkEingang2.Size = New System.Drawing.Size(89, 17)
        Me.chkEingang2.TabIndex = 6
        Me.chkEingang2.Text = "chkEingang2"
        Me.chkEingang2.UseVisualStyleBackColor = True
        '
        'cmdEsc
        '
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.Location = New System.Drawing.Point(500, 378)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(156, 42)
        Me.cmdEsc.TabIndex = 6
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(500, 330)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(156, 42)
        Me.cmdOk.TabIndex = 5
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdWrite
        '
        Me.cmdWrite.Location = New System.Drawing.Point(500, 282)
        Me.cmdWrite.Name = "cmdWrite"
        Me.cmdWrite.Size = New System.Drawing.Size(156, 42)
        Me.cmdWrite.TabIndex = 4
        Me.cmdWrite.Text = "cmdWrite"
        Me.cmdWrite.UseVisualStyleBackColor = True
        '
        'cmdRead
        '
        Me.cmdRead.Location = New System.Drawing.Point(500, 234)
        Me.cmdRead.Name = "cmdRead"
        Me.cmdRead.Size = New System.Drawing.Size(156, 42)
        Me.cmdRead.TabIndex = 3
        Me.cmdRead.Text = "cmdRead"
        Me.cmdRead.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(500, 186)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(156, 42)
        Me.cmdSave.TabIndex = 2
        Me.cmdSave.Text = "cmdSave"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdLoad
        '
        Me.cmdLoad.Location = New System.Drawing.Point(500, 138)
        Me.cmdLoad.Name = "cmdLoad"
        Me.cmdLoad.Size = New System.Drawing.Size(156, 42)
        Me.cmdLoad.TabIndex = 1
        Me.cmdLoad.Text = "cmdLoad"
        Me.cmdLoad.UseVisualStyleBackColor = True
        '
        'sfDlg
        '
        '
        'ofDlg
        '
        '
        'pic
        '
        Me.pic.BackColor = System.Drawing.Color.Transparent
        Me.pic.Cursor = System.Windows.Forms.Cursors.Default
        Me.pic.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pic.Image = CType(resources.GetObject("pic.Image"), System.Drawing.Image)
        Me.pic.Location = New System.Drawing.Point(558, 52)
        Me.pic.Name = "pic"
        Me.pic.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pic.Size = New System.Drawing.Size(32, 32)
        Me.pic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pic.TabIndex = 61
        Me.pic.TabStop = False
        '
        'rfioconfigF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(666, 563)
        Me.Controls.Add(Me.pic)
        Me.Controls.Add(Me.cmdLoad)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdRead)
        Me.Controls.Add(Me.cmdWrite)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.frmX)
        Me.Controls.Add(Me.cmdEsc)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "rfioconfigF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "rfioconfigF"
        Me.frmX.ResumeLayout(False)
        Me.frmX.PerformLayout()
        Me.frm3.ResumeLayout(False)
        Me.frm3.PerformLayout()
        Me.frm2.ResumeLayout(False)
        Me.frm2.PerformLayout()
        Me.frm1.ResumeLayout(False)
        Me.frm1.PerformLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents frmX As System.Windows.Forms.GroupBox
    Private WithEvents frm2 As System.Windows.Forms.GroupBox
    Private WithEvents frm1 As System.Windows.Forms.GroupBox
    Private WithEvents lblEingang1 As System.Windows.Forms.Label
    Private WithEvents cmdEsc As System.Windows.Forms.Button
    Friend WithEvents cbEingang1 As skctrl4.ctrl_cb
    Friend WithEvents chkEingang1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkEingang2 As System.Windows.Forms.CheckBox
    Friend WithEvents cbEingang2 As skctrl4.ctrl_cb
    Private WithEvents lblEingang2 As System.Windows.Forms.Label
    Private WithEvents lblSpecE1 As System.Windows.Forms.Label
    Friend WithEvents cbSpecE1 As skctrl4.ctrl_cb
    Private WithEvents lblSpecE2 As System.Windows.Forms.Label
    Friend WithEvents cbSpecE2 As skctrl4.ctrl_cb
    Friend WithEvents cbAusgang As skctrl4.ctrl_cb
    Private WithEvents lblAusgang As System.Windows.Forms.Label
    Private WithEvents lblSpecA As System.Windows.Forms.Label
    Friend WithEvents cbSpecA As skctrl4.ctrl_cb
    Friend WithEvents txtZeitB As skctrl4.ctrl_txt
    Friend WithEvents txtZeitA As skctrl4.ctrl_txt
    Private WithEvents lblZeitB As System.Windows.Forms.Label
    Private WithEvents lblZeitA As System.Windows.Forms.Label
    Friend WithEvents frm3 As System.Windows.Forms.GroupBox
    Friend WithEvents cbEvent1 As skctrl4.ctrl_cb
    Friend WithEvents txtEventTime4 As skctrl4.ctrl_txt
    Friend WithEvents cbEvent4 As skctrl4.ctrl_cb
    Friend WithEvents txtEventTime3 As skctrl4.ctrl_txt
    Friend WithEvents cbEvent3 As skctrl4.ctrl_cb
    Friend WithEvents txtEventTime2 As skctrl4.ctrl_txt
    Friend WithEvents cbEvent2 As skctrl4.ctrl_cb
    Friend WithEvents txtEventTime1 As skctrl4.ctrl_txt
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdWrite As System.Windows.Forms.Button
    Friend WithEvents cmdRead As System.Windows.Forms.Button
    Private WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents txtDesc As skctrl4.ctrl_txt
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdLoad As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents sfDlg As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ofDlg As System.Windows.Forms.OpenFileDialog
    Public WithEvents pic As System.Windows.Forms.PictureBox

End Class
