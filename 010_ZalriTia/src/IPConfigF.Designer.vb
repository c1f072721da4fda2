<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IPConfigF
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IPConfigF))
        Me.cmdEsc = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.frmX = New System.Windows.Forms.GroupBox
        Me.lstInfo = New skctrl4.ctrl_lst
        Me.frmThekla = New System.Windows.Forms.GroupBox
        Me.txtTheklaSNr = New skctrl4.ctrl_txt
        Me.txtTheklaTyp = New skctrl4.ctrl_txt
        Me.txtTheklaVxx = New skctrl4.ctrl_txt
        Me.txtTheklaLNo = New skctrl4.ctrl_txt
        Me.lblTheklaVerLNo = New System.Windows.Forms.Label
        Me.lblTheklaTypSNr = New System.Windows.Forms.Label
        Me.frmIP = New System.Windows.Forms.GroupBox
        Me.pbOk = New System.Windows.Forms.PictureBox
        Me.txtIPAddr = New skctrl4.ctrl_txt
        Me.txtIPMask = New skctrl4.ctrl_txt
        Me.txtGateway = New skctrl4.ctrl_txt
        Me.lblGateway = New System.Windows.Forms.Label
        Me.lblIPMask = New System.Windows.Forms.Label
        Me.lblIPAddr = New System.Windows.Forms.Label
        Me.frmCOM = New System.Windows.Forms.GroupBox
        Me.cbSolnoRio = New skctrl4.ctrl_cb
        Me.chkLAN = New System.Windows.Forms.CheckBox
        Me.lblCOM = New System.Windows.Forms.Label
        Me.cbCOM = New skctrl4.ctrl_cb
        Me.lstFound = New skctrl4.ctrl_lst
        Me.cmdOpenLogFile = New System.Windows.Forms.Button
        Me.cmdLanguage = New System.Windows.Forms.Button
        Me.img16 = New System.Windows.Forms.ImageList(Me.components)
        Me.cbLocalIP = New skctrl4.ctrl_cb
        Me.lblLocalIP = New System.Windows.Forms.Label
        Me.frmX.SuspendLayout()
        Me.frmThekla.SuspendLayout()
        Me.frmIP.SuspendLayout()
        CType(Me.pbOk, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frmCOM.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdEsc
        '
        Me.cmdEsc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEsc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEsc.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdEsc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEsc.Location = New System.Drawing.Point(608, 322)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEsc.Size = New System.Drawing.Size(101, 30)
        Me.cmdEsc.TabIndex = 3
        Me.cmdEsc.Text = "cmdEsc"
        Me.cmdEsc.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(124, 322)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(101, 30)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'frmX
        '
        Me.frmX.Controls.Add(Me.lstInfo)
        Me.frmX.Controls.Add(Me.frmThekla)
        Me.frmX.Controls.Add(Me.frmIP)
        Me.frmX.Controls.Add(Me.frmCOM)
        Me.frmX.Location = New System.Drawing.Point(4, 2)
        Me.frmX.Name = "frmX"
        Me.frmX.Size = New System.Drawing.Size(796, 312)
        Me.frmX.TabIndex = 0
        Me.frmX.TabStop = False
        Me.frmX.Text = "frmX"
        '
        'lstInfo
        '
        Me.lstInfo.AutoFocus = False
        Me.lstInfo.BackColor = System.Drawing.Color.Ivory
        Me.lstInfo.BackColorDefault = System.Drawing.Color.Ivory
        Me.lstInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstInfo.EditBackColor = System.Drawing.SystemColors.Window
        Me.lstInfo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstInfo.HorizontalScrollbar = True
        Me.lstInfo.ListIndex = -1
        Me.lstInfo.Location = New System.Drawing.Point(304, 14)
        Me.lstInfo.Name = "lstInfo"
        Me.lstInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstInfo.Size = New System.Drawing.Size(485, 290)
        Me.lstInfo.TabIndex = 3
        Me.lstInfo.ToolTipText = ""
        '
        'frmThekla
        '
        Me.frmThekla.BackColor = System.Drawing.SystemColors.Control
        Me.frmThekla.Controls.Add(Me.txtTheklaSNr)
        Me.frmThekla.Controls.Add(Me.txtTheklaTyp)
        Me.frmThekla.Controls.Add(Me.txtTheklaVxx)
        Me.frmThekla.Controls.Add(Me.txtTheklaLNo)
        Me.frmThekla.Controls.Add(Me.lblTheklaVerLNo)
        Me.frmThekla.Controls.Add(Me.lblTheklaTypSNr)
        Me.frmThekla.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmThekla.Location = New System.Drawing.Point(8, 228)
        Me.frmThekla.Name = "frmThekla"
        Me.frmThekla.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmThekla.Size = New System.Drawing.Size(291, 76)
        Me.frmThekla.TabIndex = 2
        Me.frmThekla.TabStop = False
        Me.frmThekla.Text = "frmThekla"
        '
        'txtTheklaSNr
        '
        Me.txtTheklaSNr.AutoFocus = False
        Me.txtTheklaSNr.BackColor = System.Drawing.Color.AntiqueWhite
        Me.txtTheklaSNr.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtTheklaSNr.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTheklaSNr.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtTheklaSNr.ErrorForeColor = System.Drawing.Color.Red
        Me.txtTheklaSNr.HexLength = 0
        Me.txtTheklaSNr.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me.txtTheklaSNr.Location = New System.Drawing.Point(184, 20)
        Me.txtTheklaSNr.MaxLength = 64
        Me.txtTheklaSNr.MaxValue = 0
        Me.txtTheklaSNr.MinValue = 0
        Me.txtTheklaSNr.Name = "txtTheklaSNr"
        Me.txtTheklaSNr.ReadOnly = True
        Me.txtTheklaSNr.SelLength = 0
        Me.txtTheklaSNr.SelStart = 0
        Me.txtTheklaSNr.Size = New System.Drawing.Size(88, 20)
        Me.txtTheklaSNr.TabIndex = 2
        Me.txtTheklaSNr.Text = "AABBCCDD"
        Me.txtTheklaSNr.ToolTipText = ""
        Me.txtTheklaSNr.TrimText = False
        '
        'txtTheklaTyp
        '
        Me.txtTheklaTyp.AutoFocus = False
        Me.txtTheklaTyp.BackColor = System.Drawing.Color.AntiqueWhite
        Me.txtTheklaTyp.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtTheklaTyp.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTheklaTyp.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtTheklaTyp.ErrorForeColor = System.Drawing.Color.Red
        Me.txtTheklaTyp.HexLength = 0
        Me.txtTheklaTyp.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me.txtTheklaTyp.Location = New System.Drawing.Point(152, 20)
        Me.txtTheklaTyp.MaxLength = 64
        Me.txtTheklaTyp.MaxValue = 0
        Me.txtTheklaTyp.MinValue = 0
        Me.txtTheklaTyp.Name = "txtTheklaTyp"
        Me.txtTheklaTyp.ReadOnly = True
        Me.txtTheklaTyp.SelLength = 0
        Me.txtTheklaTyp.SelStart = 0
        Me.txtTheklaTyp.Size = New System.Drawing.Size(32, 20)
        Me.txtTheklaTyp.TabIndex = 1
        Me.txtTheklaTyp.Text = "C0"
        Me.txtTheklaTyp.ToolTipText = ""
        Me.txtTheklaTyp.TrimText = False
        '
        'txtTheklaVxx
        '
        Me.txtTheklaVxx.AutoFocus = False
        Me.txtTheklaVxx.BackColor = System.Drawing.Color.AntiqueWhite
        Me.txtTheklaVxx.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtTheklaVxx.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTheklaVxx.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtTheklaVxx.ErrorForeColor = System.Drawing.Color.Red
        Me.txtTheklaVxx.HexLength = 0
        Me.txtTheklaVxx.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me.txtTheklaVxx.Location = New System.Drawing.Point(152, 42)
        Me.txtTheklaVxx.MaxLength = 15
        Me.txtTheklaVxx.MaxValue = 0
        Me.txtTheklaVxx.MinValue = 0
        Me.txtTheklaVxx.Name = "txtTheklaVxx"
        Me.txtTheklaVxx.ReadOnly = True
        Me.txtTheklaVxx.SelLength = 0
        Me.txtTheklaVxx.SelStart = 0
        Me.txtTheklaVxx.Size = New System.Drawing.Size(32, 20)
        Me.txtTheklaVxx.TabIndex = 4
        Me.txtTheklaVxx.Text = "V1.6"
        Me.txtTheklaVxx.ToolTipText = ""
        Me.txtTheklaVxx.TrimText = False
        '
        'txtTheklaLNo
        '
        Me.txtTheklaLNo.AutoFocus = False
        Me.txtTheklaLNo.BackColor = System.Drawing.Color.AntiqueWhite
        Me.txtTheklaLNo.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtTheklaLNo.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTheklaLNo.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtTheklaLNo.ErrorForeColor = System.Drawing.Color.Red
        Me.txtTheklaLNo.HexLength = 0
        Me.txtTheklaLNo.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me.txtTheklaLNo.Location = New System.Drawing.Point(184, 42)
        Me.txtTheklaLNo.MaxLength = 15
        Me.txtTheklaLNo.MaxValue = 0
        Me.txtTheklaLNo.MinValue = 0
        Me.txtTheklaLNo.Name = "txtTheklaLNo"
        Me.txtTheklaLNo.ReadOnly = True
        Me.txtTheklaLNo.SelLength = 0
        Me.txtTheklaLNo.SelStart = 0
        Me.txtTheklaLNo.Size = New System.Drawing.Size(88, 20)
        Me.txtTheklaLNo.TabIndex = 5
        Me.txtTheklaLNo.Text = "12345678901"
        Me.txtTheklaLNo.ToolTipText = ""
        Me.txtTheklaLNo.TrimText = False
        '
        'lblTheklaVerLNo
        '
        Me.lblTheklaVerLNo.BackColor = System.Drawing.SystemColors.Control
        Me.lblTheklaVerLNo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTheklaVerLNo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTheklaVerLNo.Location = New System.Drawing.Point(6, 45)
        Me.lblTheklaVerLNo.Name = "lblTheklaVerLNo"
        Me.lblTheklaVerLNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTheklaVerLNo.Size = New System.Drawing.Size(146, 17)
        Me.lblTheklaVerLNo.TabIndex = 3
        Me.lblTheklaVerLNo.Text = "lblTheklaVerLNo"
        Me.lblTheklaVerLNo.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblTheklaVerLNo.UseMnemonic = False
        '
        'lblTheklaTypSNr
        '
        Me.lblTheklaTypSNr.BackColor = System.Drawing.SystemColors.Control
        Me.lblTheklaTypSNr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTheklaTypSNr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTheklaTypSNr.Location = New System.Drawing.Point(6, 23)
        Me.lblTheklaTypSNr.Name = "lblTheklaTypSNr"
        Me.lblTheklaTypSNr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTheklaTypSNr.Size = New System.Drawing.Size(146, 17)
        Me.lblTheklaTypSNr.TabIndex = 0
        Me.lblTheklaTypSNr.Text = "lblTheklaTypSNr"
        Me.lblTheklaTypSNr.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblTheklaTypSNr.UseMnemonic = False
        '
        'frmIP
        '
        Me.frmIP.BackColor = System.Drawing.SystemColors.Control
        Me.frmIP.Controls.Add(Me.pbOk)
        Me.frmIP.Controls.Add(Me.txtIPAddr)
        Me.frmIP.Controls.Add(Me.txtIPMask)
        Me.frmIP.Controls.Add(Me.txtGateway)
        Me.frmIP.Controls.Add(Me.lblGateway)
        Me.frmIP.Controls.Add(Me.lblIPMask)
        Me.frmIP.Controls.Add(Me.lblIPAddr)
        Me.frmIP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmIP.Location = New System.Drawing.Point(8, 128)
        Me.frmIP.Name = "frmIP"
        Me.frmIP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmIP.Size = New System.Drawing.Size(291, 99)
        Me.frmIP.TabIndex = 1
        Me.frmIP.TabStop = False
        Me.frmIP.Text = "frmIP"
        '
        'pbOk
        '
        Me.pbOk.Image = CType(resources.GetObject("pbOk.Image"), System.Drawing.Image)
        Me.pbOk.Location = New System.Drawing.Point(272, 22)
        Me.pbOk.Name = "pbOk"
        Me.pbOk.Size = New System.Drawing.Size(16, 16)
        Me.pbOk.TabIndex = 5
        Me.pbOk.TabStop = False
        '
        'txtIPAddr
        '
        Me.txtIPAddr.AutoFocus = False
        Me.txtIPAddr.BackColor = System.Drawing.Color.Ivory
        Me.txtIPAddr.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtIPAddr.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtIPAddr.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtIPAddr.ErrorForeColor = System.Drawing.Color.Red
        Me.txtIPAddr.HexLength = 0
        Me.txtIPAddr.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me.txtIPAddr.Location = New System.Drawing.Point(152, 20)
        Me.txtIPAddr.MaxLength = 64
        Me.txtIPAddr.MaxValue = 0
        Me.txtIPAddr.MinValue = 0
        Me.txtIPAddr.Name = "txtIPAddr"
        Me.txtIPAddr.SelLength = 0
        Me.txtIPAddr.SelStart = 0
        Me.txtIPAddr.Size = New System.Drawing.Size(120, 20)
        Me.txtIPAddr.TabIndex = 1
        Me.txtIPAddr.ToolTipText = ""
        Me.txtIPAddr.TrimText = False
        '
        'txtIPMask
        '
        Me.txtIPMask.AutoFocus = False
        Me.txtIPMask.BackColor = System.Drawing.Color.Ivory
        Me.txtIPMask.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtIPMask.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtIPMask.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtIPMask.ErrorForeColor = System.Drawing.Color.Red
        Me.txtIPMask.HexLength = 0
        Me.txtIPMask.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me.txtIPMask.Location = New System.Drawing.Point(152, 42)
        Me.txtIPMask.MaxLength = 15
        Me.txtIPMask.MaxValue = 0
        Me.txtIPMask.MinValue = 0
        Me.txtIPMask.Name = "txtIPMask"
        Me.txtIPMask.SelLength = 0
        Me.txtIPMask.SelStart = 0
        Me.txtIPMask.Size = New System.Drawing.Size(120, 20)
        Me.txtIPMask.TabIndex = 3
        Me.txtIPMask.ToolTipText = ""
        Me.txtIPMask.TrimText = False
        '
        'txtGateway
        '
        Me.txtGateway.AutoFocus = False
        Me.txtGateway.BackColor = System.Drawing.Color.Ivory
        Me.txtGateway.BackColorDefault = System.Drawing.Color.Ivory
        Me.txtGateway.DefaultForeColor = System.Drawing.SystemColors.WindowText
        Me.txtGateway.EditBackColor = System.Drawing.SystemColors.Window
        Me.txtGateway.ErrorForeColor = System.Drawing.Color.Red
        Me.txtGateway.HexLength = 0
        Me.txtGateway.KeyCheck = CType(0, skctrl4.ctrl_txt.KeyCheckEnum)
        Me.txtGateway.Location = New System.Drawing.Point(152, 64)
        Me.txtGateway.MaxLength = 15
        Me.txtGateway.MaxValue = 0
        Me.txtGateway.MinValue = 0
        Me.txtGateway.Name = "txtGateway"
        Me.txtGateway.SelLength = 0
        Me.txtGateway.SelStart = 0
        Me.txtGateway.Size = New System.Drawing.Size(120, 20)
        Me.txtGateway.TabIndex = 5
        Me.txtGateway.ToolTipText = ""
        Me.txtGateway.TrimText = False
        '
        'lblGateway
        '
        Me.lblGateway.BackColor = System.Drawing.SystemColors.Control
        Me.lblGateway.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblGateway.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblGateway.Location = New System.Drawing.Point(6, 67)
        Me.lblGateway.Name = "lblGateway"
        Me.lblGateway.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblGateway.Size = New System.Drawing.Size(146, 17)
        Me.lblGateway.TabIndex = 4
        Me.lblGateway.Text = "lblGateway"
        Me.lblGateway.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblGateway.UseMnemonic = False
        '
        'lblIPMask
        '
        Me.lblIPMask.BackColor = System.Drawing.SystemColors.Control
        Me.lblIPMask.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblIPMask.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblIPMask.Location = New System.Drawing.Point(6, 45)
        Me.lblIPMask.Name = "lblIPMask"
        Me.lblIPMask.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblIPMask.Size = New System.Drawing.Size(146, 17)
        Me.lblIPMask.TabIndex = 2
        Me.lblIPMask.Text = "lblIPMask"
        Me.lblIPMask.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblIPMask.UseMnemonic = False
        '
        'lblIPAddr
        '
        Me.lblIPAddr.BackColor = System.Drawing.SystemColors.Control
        Me.lblIPAddr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblIPAddr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblIPAddr.Location = New System.Drawing.Point(6, 23)
        Me.lblIPAddr.Name = "lblIPAddr"
        Me.lblIPAddr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblIPAddr.Size = New System.Drawing.Size(146, 17)
        Me.lblIPAddr.TabIndex = 0
        Me.lblIPAddr.Text = "lblIPAddr"
        Me.lblIPAddr.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblIPAddr.UseMnemonic = False
        '
        'frmCOM
        '
        Me.frmCOM.Controls.Add(Me.lblLocalIP)
        Me.frmCOM.Controls.Add(Me.cbLocalIP)
        Me.frmCOM.Controls.Add(Me.cbSolnoRio)
        Me.frmCOM.Controls.Add(Me.chkLAN)
        Me.frmCOM.Controls.Add(Me.lblCOM)
        Me.frmCOM.Controls.Add(Me.cbCOM)
        Me.frmCOM.Location = New System.Drawing.Point(8, 8)
        Me.frmCOM.Name = "frmCOM"
        Me.frmCOM.Size = New System.Drawing.Size(291, 120)
        Me.frmCOM.TabIndex = 0
        Me.frmCOM.TabStop = False
        Me.frmCOM.Text = "frmCOM"
        '
        'cbSolnoRio
        '
        Me.cbSolnoRio.AutoFocus = False
        Me.cbSolnoRio.BackColor = System.Drawing.Color.Ivory
        Me.cbSolnoRio.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbSolnoRio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSolnoRio.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbSolnoRio.FormattingEnabled = True
        Me.cbSolnoRio.ListIndex = -1
        Me.cbSolnoRio.Location = New System.Drawing.Point(120, 92)
        Me.cbSolnoRio.Name = "cbSolnoRio"
        Me.cbSolnoRio.Size = New System.Drawing.Size(151, 21)
        Me.cbSolnoRio.TabIndex = 5
        Me.cbSolnoRio.ToolTipText = ""
        '
        'chkLAN
        '
        Me.chkLAN.AutoSize = True
        Me.chkLAN.Location = New System.Drawing.Point(94, 68)
        Me.chkLAN.Name = "chkLAN"
        Me.chkLAN.Size = New System.Drawing.Size(65, 17)
        Me.chkLAN.TabIndex = 4
        Me.chkLAN.Text = "chkLAN"
        Me.chkLAN.UseVisualStyleBackColor = True
        '
        'lblCOM
        '
        Me.lblCOM.BackColor = System.Drawing.SystemColors.Control
        Me.lblCOM.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCOM.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCOM.Location = New System.Drawing.Point(6, 22)
        Me.lblCOM.Name = "lblCOM"
        Me.lblCOM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCOM.Size = New System.Drawing.Size(146, 17)
        Me.lblCOM.TabIndex = 0
        Me.lblCOM.Text = "lblCOM"
        Me.lblCOM.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblCOM.UseMnemonic = False
        '
        'cbCOM
        '
        Me.cbCOM.AutoFocus = False
        Me.cbCOM.BackColor = System.Drawing.Color.Ivory
        Me.cbCOM.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbCOM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCOM.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbCOM.FormattingEnabled = True
        Me.cbCOM.ListIndex = -1
        Me.cbCOM.Location = New System.Drawing.Point(152, 19)
        Me.cbCOM.Name = "cbCOM"
        Me.cbCOM.Size = New System.Drawing.Size(66, 21)
        Me.cbCOM.TabIndex = 1
        Me.cbCOM.ToolTipText = ""
        '
        'lstFound
        '
        Me.lstFound.AutoFocus = False
        Me.lstFound.BackColor = System.Drawing.Color.Ivory
        Me.lstFound.BackColorDefault = System.Drawing.Color.Ivory
        Me.lstFound.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstFound.EditBackColor = System.Drawing.SystemColors.Window
        Me.lstFound.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstFound.ListIndex = -1
        Me.lstFound.Location = New System.Drawing.Point(682, 314)
        Me.lstFound.Name = "lstFound"
        Me.lstFound.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstFound.Size = New System.Drawing.Size(111, 43)
        Me.lstFound.TabIndex = 4
        Me.lstFound.TabStop = False
        Me.lstFound.ToolTipText = ""
        Me.lstFound.Visible = False
        '
        'cmdOpenLogFile
        '
        Me.cmdOpenLogFile.Location = New System.Drawing.Point(232, 322)
        Me.cmdOpenLogFile.Name = "cmdOpenLogFile"
        Me.cmdOpenLogFile.Size = New System.Drawing.Size(138, 30)
        Me.cmdOpenLogFile.TabIndex = 2
        Me.cmdOpenLogFile.Text = "cmdOpenLogFile"
        Me.cmdOpenLogFile.UseVisualStyleBackColor = True
        '
        'cmdLanguage
        '
        Me.cmdLanguage.ImageList = Me.img16
        Me.cmdLanguage.Location = New System.Drawing.Point(410, 322)
        Me.cmdLanguage.Name = "cmdLanguage"
        Me.cmdLanguage.Size = New System.Drawing.Size(190, 30)
        Me.cmdLanguage.TabIndex = 5
        Me.cmdLanguage.Text = "cmdLanguage"
        Me.cmdLanguage.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cmdLanguage.UseVisualStyleBackColor = True
        '
        'img16
        '
        Me.img16.ImageStream = CType(resources.GetObject("img16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.img16.TransparentColor = System.Drawing.Color.Transparent
        Me.img16.Images.SetKeyName(0, "GR")
        Me.img16.Images.SetKeyName(1, "UK")
        Me.img16.Images.SetKeyName(2, "FR")
        Me.img16.Images.SetKeyName(3, "NL")
        Me.img16.Images.SetKeyName(4, "SP")
        Me.img16.Images.SetKeyName(5, "IT")
        '
        'cbLocalIP
        '
        Me.cbLocalIP.AutoFocus = False
        Me.cbLocalIP.BackColor = System.Drawing.Color.Ivory
        Me.cbLocalIP.BackColorDefault = System.Drawing.Color.Ivory
        Me.cbLocalIP.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbLocalIP.EditBackColor = System.Drawing.SystemColors.Window
        Me.cbLocalIP.FormattingEnabled = True
        Me.cbLocalIP.ListIndex = -1
        Me.cbLocalIP.Location = New System.Drawing.Point(152, 42)
        Me.cbLocalIP.Name = "cbLocalIP"
        Me.cbLocalIP.Size = New System.Drawing.Size(119, 21)
        Me.cbLocalIP.TabIndex = 3
        Me.cbLocalIP.ToolTipText = ""
        '
        'lblLocalIP
        '
        Me.lblLocalIP.BackColor = System.Drawing.SystemColors.Control
        Me.lblLocalIP.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLocalIP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLocalIP.Location = New System.Drawing.Point(6, 45)
        Me.lblLocalIP.Name = "lblLocalIP"
        Me.lblLocalIP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLocalIP.Size = New System.Drawing.Size(146, 17)
        Me.lblLocalIP.TabIndex = 2
        Me.lblLocalIP.Text = "lblLocalIP"
        Me.lblLocalIP.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblLocalIP.UseMnemonic = False
        '
        'IPConfigF
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEsc
        Me.ClientSize = New System.Drawing.Size(804, 358)
        Me.Controls.Add(Me.cmdLanguage)
        Me.Controls.Add(Me.cmdEsc)
        Me.Controls.Add(Me.cmdOpenLogFile)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.frmX)
        Me.Controls.Add(Me.lstFound)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "IPConfigF"
        Me.Text = "IPConfigF"
        Me.frmX.ResumeLayout(False)
        Me.frmThekla.ResumeLayout(False)
        Me.frmThekla.PerformLayout()
        Me.frmIP.ResumeLayout(False)
        Me.frmIP.PerformLayout()
        CType(Me.pbOk, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frmCOM.ResumeLayout(False)
        Me.frmCOM.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents frmX As System.Windows.Forms.GroupBox
    Public WithEvents lstInfo As skctrl4.ctrl_lst
    Public WithEvents frmThekla As System.Windows.Forms.GroupBox
    Public WithEvents txtTheklaSNr As skctrl4.ctrl_txt
    Public WithEvents txtTheklaTyp As skctrl4.ctrl_txt
    Public WithEvents txtTheklaVxx As skctrl4.ctrl_txt
    Public WithEvents txtTheklaLNo As skctrl4.ctrl_txt
    Public WithEvents lblTheklaVerLNo As System.Windows.Forms.Label
    Public WithEvents lblTheklaTypSNr As System.Windows.Forms.Label
    Friend WithEvents frmCOM As System.Windows.Forms.GroupBox
    Friend WithEvents chkLAN As System.Windows.Forms.CheckBox
    Public WithEvents lblCOM As System.Windows.Forms.Label
    Friend WithEvents cbCOM As skctrl4.ctrl_cb
    Public WithEvents frmIP As System.Windows.Forms.GroupBox
    Friend WithEvents pbOk As System.Windows.Forms.PictureBox
    Public WithEvents txtIPAddr As skctrl4.ctrl_txt
    Public WithEvents txtIPMask As skctrl4.ctrl_txt
    Public WithEvents txtGateway As skctrl4.ctrl_txt
    Public WithEvents lblGateway As System.Windows.Forms.Label
    Public WithEvents lblIPMask As System.Windows.Forms.Label
    Public WithEvents lblIPAddr As System.Windows.Forms.Label
    Friend WithEvents cbSolnoRio As skctrl4.ctrl_cb
    Public WithEvents lstFound As skctrl4.ctrl_lst
    Friend WithEvents cmdOpenLogFile As System.Windows.Forms.Button
    Friend WithEvents cmdLanguage As System.Windows.Forms.Button
    Friend WithEvents img16 As System.Windows.Forms.ImageList
    Friend WithEvents cbLocalIP As skctrl4.ctrl_cb
    Public WithEvents lblLocalIP As System.Windows.Forms.Label
End Class
