<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class lineF
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    Public WithEvents lblLineNr As System.Windows.Forms.Label
    Public WithEvents txtLineNr As System.Windows.Forms.TextBox
    Public WithEvents lblDesc As System.Windows.Forms.Label
    Public WithEvents txtDesc As System.Windows.Forms.TextBox
    Public WithEvents lblPC As System.Windows.Forms.Label
    Public WithEvents txtPC As System.Windows.Forms.TextBox
    Public WithEvents cmdPC As System.Windows.Forms.Button
    Public WithEvents lblPath As System.Windows.Forms.Label
    Public WithEvents txtPath As System.Windows.Forms.TextBox
    Public WithEvents cmdPath As System.Windows.Forms.Button
    Public WithEvents cmdReader As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblLineNr = New System.Windows.Forms.Label()
        Me.txtLineNr = New System.Windows.Forms.TextBox()
        Me.lblDesc = New System.Windows.Forms.Label()
        Me.txtDesc = New System.Windows.Forms.TextBox()
        Me.lblPC = New System.Windows.Forms.Label()
        Me.txtPC = New System.Windows.Forms.TextBox()
        Me.cmdPC = New System.Windows.Forms.Button()
        Me.lblPath = New System.Windows.Forms.Label()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.cmdPath = New System.Windows.Forms.Button()
        Me.cmdReader = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdEsc = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblLineNr
        '
        Me.lblLineNr.Location = New System.Drawing.Point(12, 16)
        Me.lblLineNr.Name = "lblLineNr"
        Me.lblLineNr.Size = New System.Drawing.Size(140, 20)
        Me.lblLineNr.TabIndex = 0
        Me.lblLineNr.Text = "lblLineNr"
        '
        'txtLineNr
        '
        Me.txtLineNr.Location = New System.Drawing.Point(160, 12)
        Me.txtLineNr.Name = "txtLineNr"
        Me.txtLineNr.Size = New System.Drawing.Size(60, 20)
        Me.txtLineNr.TabIndex = 1
        Me.txtLineNr.ReadOnly = True
        Me.txtLineNr.TabStop = False
        '
        'lblDesc
        '
        Me.lblDesc.Location = New System.Drawing.Point(12, 46)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(140, 20)
        Me.lblDesc.TabIndex = 2
        Me.lblDesc.Text = "lblDesc"
        '
        'txtDesc
        '
        Me.txtDesc.Location = New System.Drawing.Point(160, 42)
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.Size = New System.Drawing.Size(290, 20)
        Me.txtDesc.TabIndex = 3
        Me.txtDesc.MaxLength = 40
        '
        'lblPC
        '
        Me.lblPC.Location = New System.Drawing.Point(12, 76)
        Me.lblPC.Name = "lblPC"
        Me.lblPC.Size = New System.Drawing.Size(140, 20)
        Me.lblPC.TabIndex = 4
        Me.lblPC.Text = "lblPC"
        '
        'txtPC
        '
        Me.txtPC.Location = New System.Drawing.Point(160, 72)
        Me.txtPC.Name = "txtPC"
        Me.txtPC.Size = New System.Drawing.Size(250, 20)
        Me.txtPC.TabIndex = 5
        Me.txtPC.MaxLength = 40
        '
        'cmdPC
        '
        Me.cmdPC.Location = New System.Drawing.Point(416, 71)
        Me.cmdPC.Name = "cmdPC"
        Me.cmdPC.Size = New System.Drawing.Size(34, 22)
        Me.cmdPC.TabIndex = 6
        Me.cmdPC.Text = "..."
        '
        'lblPath
        '
        Me.lblPath.Location = New System.Drawing.Point(12, 106)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(140, 20)
        Me.lblPath.TabIndex = 7
        Me.lblPath.Text = "lblPath"
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(160, 102)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(250, 20)
        Me.txtPath.TabIndex = 8
        Me.txtPath.MaxLength = 128
        '
        'cmdPath
        '
        Me.cmdPath.Location = New System.Drawing.Point(416, 101)
        Me.cmdPath.Name = "cmdPath"
        Me.cmdPath.Size = New System.Drawing.Size(34, 22)
        Me.cmdPath.TabIndex = 9
        Me.cmdPath.Text = "..."
        '
        'cmdReader
        '
        Me.cmdReader.Location = New System.Drawing.Point(160, 140)
        Me.cmdReader.Name = "cmdReader"
        Me.cmdReader.Size = New System.Drawing.Size(250, 26)
        Me.cmdReader.TabIndex = 10
        Me.cmdReader.Text = "cmdReader"
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(250, 204)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(96, 28)
        Me.cmdOk.TabIndex = 11
        Me.cmdOk.Text = "cmdOk"
        '
        'cmdEsc
        '
        Me.cmdEsc.Location = New System.Drawing.Point(354, 204)
        Me.cmdEsc.Name = "cmdEsc"
        Me.cmdEsc.Size = New System.Drawing.Size(96, 28)
        Me.cmdEsc.TabIndex = 12
        Me.cmdEsc.Text = "cmdEsc"
        '
        'lineF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(470, 250)
        Me.Controls.Add(Me.lblLineNr)
        Me.Controls.Add(Me.txtLineNr)
        Me.Controls.Add(Me.lblDesc)
        Me.Controls.Add(Me.txtDesc)
        Me.Controls.Add(Me.lblPC)
        Me.Controls.Add(Me.txtPC)
        Me.Controls.Add(Me.cmdPC)
        Me.Controls.Add(Me.lblPath)
        Me.Controls.Add(Me.txtPath)
        Me.Controls.Add(Me.cmdPath)
        Me.Controls.Add(Me.cmdReader)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdEsc)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "lineF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "lineF"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
#End Region
End Class
