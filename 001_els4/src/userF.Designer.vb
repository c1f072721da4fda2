<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class userF
    Inherits System.Windows.Forms.Form
#Region "Windows Form-Designer"

    Public Sub New()
        InitializeComponent()
    End Sub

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
    Public WithEvents cmdSetAll As System.Windows.Forms.Button
    Public WithEvents _txtEdit_1 As skctrl4.ctrl_txt
    Public WithEvents _txtEdit_2 As skctrl4.ctrl_txt
    Public WithEvents _txtEdit_3 As skctrl4.ctrl_txt
    Public WithEvents _txtEdit_4 As skctrl4.ctrl_txt
    Public WithEvents picUser As System.Windows.Forms.PictureBox
    Public WithEvents _txtEdit_0 As skctrl4.ctrl_txt
    Public WithEvents lblAction As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents lb0 As System.Windows.Forms.Label
    Public WithEvents lb1 As System.Windows.Forms.Label
    Public WithEvents lb2 As System.Windows.Forms.Label
    Public WithEvents lb3 As System.Windows.Forms.Label
    Public WithEvents lb4 As System.Windows.Forms.Label
    Public WithEvents lb5 As System.Windows.Forms.Label
    Public WithEvents lb6 As System.Windows.Forms.Label
    Public WithEvents lb7 As System.Windows.Forms.Label
    Public WithEvents lb8 As System.Windows.Forms.Label
    Public WithEvents lb9 As System.Windows.Forms.Label
    Public WithEvents imgButtonIcons As System.Windows.Forms.ImageList
    Public WithEvents tsb0_Button1 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb0_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tsb0_Button2 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb0_Button3 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb0_Button4 As System.Windows.Forms.ToolStripButton
    Public WithEvents tb0 As System.Windows.Forms.ToolStrip
    Public WithEvents tsb1_Button1 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb1_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tsb1_Button2 As System.Windows.Forms.ToolStripButton
#End Region

    Private Const MAX_TABLE_FIELDS As Integer = 7
    Private Const MAX_VIEW_FIELDS As Integer = 8
    Private Const MAX_EDIT As Short = 4
    Private Const PW_DUMMY_LEN As Integer = 6

    Private WithEvents UnloadTimer As New System.Windows.Forms.Timer
    Private ar() As String
    Private xtable As String
    Private xview As String
    Private CHECK_INPUT As String
    Private MandantSelectX As String
    Private UserMandant As Integer
    Private FormMousePtr As Integer
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private EditedUserIsDBA As Boolean
    Private EditedUserIsMndt0 As Boolean
    Private UserIsEditedUser As Boolean
    Private cbMandantClickOk As Boolean
    Private cc As Boolean
End Class
