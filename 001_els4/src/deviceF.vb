' Declares the designer half of a Windows Forms dialog whose buttons, check boxes, lists and
' indexed edit fields act on devices, plus the constants and private state that the rest of the
' partial class works with. Option Strict Off lets the class use late binding and implicit
' narrowing conversions. The control fields stay Nothing until the constructor has run
' InitializeComponent, so nothing may touch them before then. Dispose releases the designer's
' component container and then hands off to the base form.
Option Strict Off
Option Explicit On

Imports System.ServiceProcess
Imports System.Net.Sockets
Imports System.Threading
Imports System.Runtime.InteropServices

Imports skwsock4.SockServer
Imports sknetconf4

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class deviceF
	Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
	'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
	''' <summary>
	''' Unlike most controls here, the file dialog and tooltip are not WithEvents, so no handler can
	''' be wired to them through a Handles clause.
	''' </summary>
	Public cDlg1Open As System.Windows.Forms.OpenFileDialog
	Public ToolTip1 As System.Windows.Forms.ToolTip
	''' <summary>
	''' VB6 compatibility control arrays address their members by index rather than by name; the
	''' _TXT constants below are such indexes into txtEdit.
	''' </summary>
	Public WithEvents chkEventGroup As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
	Public WithEvents chkOnlineCardread As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
    Public WithEvents chkRS232IPConfig As System.Windows.Forms.CheckBox
    Public WithEvents chkShortDistance As System.Windows.Forms.CheckBox
    Public WithEvents cmdConfigIPDevice As System.Windows.Forms.Button
    Public WithEvents cmdConfigSPS As System.Windows.Forms.Button
    Public WithEvents cmdConfigTTyp2 As System.Windows.Forms.Button
    Public WithEvents cmdConfZMLE As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdGetCard As System.Windows.Forms.Button
    Public WithEvents cmdGetDateTime As System.Windows.Forms.Button
    Public WithEvents cmdGetDevices As System.Windows.Forms.Button
    Public WithEvents cmdGetVersion As System.Windows.Forms.Button
    Public WithEvents cmdLoadSPS As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdOpenDoor As System.Windows.Forms.Button
    Public WithEvents cmdSetDateTime As System.Windows.Forms.Button
    Public WithEvents cmdSetHhNull As System.Windows.Forms.Button
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents lblAction As System.Windows.Forms.Label
    Public WithEvents lblChanged As System.Windows.Forms.Label
	Public WithEvents lblEdit As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents lblLastChanged As System.Windows.Forms.Label
    Public WithEvents lblOnlineCardread As System.Windows.Forms.Label
	Public WithEvents lblSPS As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents lstDevice As skctrl4.ctrl_lst
    Public WithEvents lstSpEreig As System.Windows.Forms.CheckedListBox
    Public WithEvents pic As System.Windows.Forms.PictureBox
    Public WithEvents TabX As System.Windows.Forms.TabControl
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents Timer2 As System.Windows.Forms.Timer
	Public WithEvents txtEdit As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
    ''' <summary>
    ''' These labels are private and not WithEvents, so only code inside this class can reach them
    ''' and they raise no handled events.
    ''' </summary>
    Private _Line1_0 As System.Windows.Forms.Label
    Private _Line1_1 As System.Windows.Forms.Label
    Private _Line2_0 As System.Windows.Forms.Label
    Private _Line2_1 As System.Windows.Forms.Label
    Public WithEvents cmsZuo As System.Windows.Forms.ContextMenuStrip
    Public WithEvents tsmZuo_Insert As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents tsmZuo_Delete As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdTrsProg As System.Windows.Forms.Button
    Public WithEvents lblGroupID As System.Windows.Forms.Label
    Public WithEvents chkLPMode As System.Windows.Forms.CheckBox
    Public WithEvents cmdRFIO As System.Windows.Forms.Button
    Public WithEvents picGU As System.Windows.Forms.PictureBox
    Public WithEvents picSF As System.Windows.Forms.PictureBox
    Public WithEvents lblBattDepassiv As System.Windows.Forms.Label
    Public WithEvents cbBattDepassiv As skctrl4.ctrl_cb
    Public WithEvents lblOfficeZE As System.Windows.Forms.Label
    Public WithEvents txtOfficeZE As skctrl4.ctrl_txt
#End Region 

	''' <summary>
	''' Fixed strings that stay the same at every use, so each one can be matched exactly by every
	''' caller.
	''' </summary>
	Const Display_IPSettings As String = "DisplayIPSettings"
    Const Butler_ShortDistance As String = "ButlerShortDistance"
    Const LSE_Deister_Enabled As String = "Deister(+)"
    Const LSE_Deister_Disabled As String = "Deister(--)"

    ''' <summary>
    ''' MAX_VIEW_FIELDS equals MNDT_IDX, the largest _IDX constant, so every named column index
    ''' below falls within 1 to 36.
    ''' </summary>
    Const MAX_VIEW_FIELDS As Integer = 36 ' max veiw fields (according to xview)
    Const MAX_EDIT As Integer = 14 ' max stored edit fields in 'edit' table

    ''' <summary>
    ''' DXXX_LBL indexes lblEdit, not txtEdit, so it can share the value 2 with DXXX_TXT without a
    ''' clash.
    ''' </summary>
    Const DXXX_LBL As Short = 2
    ''' <summary>
    ''' The _TXT indexes run from 0 to 16 with no gaps, one per text box in txtEdit; changing one
    ''' value means changing the box it selects.
    ''' </summary>
    Const DXNR_TXT As Short = 0
    Const DESC_TXT As Short = 1
    Const DXXX_TXT As Short = 2
    Const MTRA_TXT As Short = 3
    Const DATE_TXT As Short = 4
    Const IP_A_TXT As Short = 5
    Const IP_P_TXT As Short = 6
    Const LENR_TXT As Short = 7
    Const Z1XX_TXT As Short = 8
    Const Z2XX_TXT As Short = 9
    Const Z3XX_TXT As Short = 10
    Const Z4XX_TXT As Short = 11
    Const ZZNR_TXT As Short = 12
    Const KPNR_TXT As Short = 13
    Const FKPG_TXT As Short = 14
    Const IP_M_TXT As Short = 15
    Const IP_G_TXT As Short = 16
    ''' <summary>
    ''' The _IDX values are one-based and leave gaps (for example 10 to 13, 15, 17 and 18), so they
    ''' cannot be derived from each other and must be kept in step with the view's column order.
    ''' </summary>
    Const DXNR_IDX As Integer = 1
    Const DTYP_IDX As Integer = 2
    Const TYDE_IDX As Integer = 3
    Const DSNR_IDX As Integer = 4
    Const LENR_IDX As Integer = 5
    Const IP_A_IDX As Integer = 6
    Const IP_P_IDX As Integer = 7
    Const DESC_IDX As Integer = 8
    Const LINE_IDX As Integer = 9
    Const DXS2_IDX As Integer = 14
    Const DXS4_IDX As Integer = 16
    Const DXI3_IDX As Integer = 19
    Const DXD1_IDX As Integer = 21
    Const DXD2_IDX As Integer = 22
    Const DXT1_IDX As Integer = 23
    Const DXC2_IDX As Integer = 26
    Const DXC4_IDX As Integer = 28
    Const STAT_IDX As Integer = 29
    Const SP_E_IDX As Integer = 33
    Const MNDT_IDX As Integer = 36

    ''' <summary>
    ''' Created during field initialisation, which runs before the constructor body, so the timer
    ''' exists even before InitializeComponent; WithEvents lets a Handles clause receive its Tick.
    ''' </summary>
    Private WithEvents UnloadTimer As New System.Windows.Forms.Timer

    Dim RFIOImage As Drawing.Image

    ''' <summary>
    ''' Both arrays stay Nothing until they are given a size, so code must not read their bounds
    ''' before that.
    ''' </summary>
    Private ar() As String
    Private hhDev() As Integer
    Private IPF As IP_FCT
    Private ZuoDev As CONSTS.ZuoDeviceType
    Private deviceX As CONSTS.DeviceXType
    Private xtable As String
    Private xview As String
    ''' <summary>
    ''' The VB6 compatibility string keeps a fixed length of one character.
    ''' </summary>
    Private menuSEL As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(1)
    Private HhDevCnt As Integer
    Private DeviceMandant As Integer
    Private SPS_ConfigNr As Integer
    Private LastTabIndex As Integer
    Private Form_Keycode As Integer
    Private FrmMousePtr As Integer
    Private FormHelpContextID As Integer
    ''' <summary>
    ''' Starts as ulUser, so any unload that does not set another mode first is handled as a user
    ''' unload.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    ''' <summary>
    ''' Every Boolean below starts as False, so each feature or device-kind flag is off until code
    ''' in the class sets it.
    ''' </summary>
    Private EnableDoorButton As Boolean
    Private Activating As Boolean
    Private Deactivating As Boolean
    Private CancelRequest As Boolean
    Private SelectOnly As Boolean
    Private ActiveOnLoad As Boolean
    Private DisplayIPSettings As Boolean
    Private DeviceKomGeh As Boolean
    Private EditSerialNrEnabled As Boolean
    Private DeviceHistoryOk As Boolean
    Private MandantChangedCB As Boolean
    Private ZuoDeviceCBEnabled As Boolean
    Private OutOfFieldWarnDone As Boolean
    Private GetCardVisible As Boolean
    Private IsMfsDevice As Boolean
    Private IsV10Device As Boolean
    Private IsOemDevice As Boolean
    Private IsButDevice As Boolean
    Private IsButlerReader As Boolean
    Private IsTyp04Hheld As Boolean
    Private IsTyp06Hheld As Boolean
    Private IsTyp08Hheld As Boolean
    Private OemReadTrsMsgDone As Boolean
    Private ButShortDistance As Boolean
    Private ButShortDistanceOk As Boolean
    Private IsPtgDevice As Boolean
    Private IsAcmReader As Boolean
    Private IsAcmDevice As Boolean
    Private IsAcm1Device As Boolean
    Private IsAcm2Device As Boolean
    Private IsAcm3Device As Boolean
    Private IsAcm3CDevice As Boolean
    Private IsAcm3EDevice As Boolean
    Private IsAcm3FDevice As Boolean
    Private IsProDevice As Boolean
    Private IsProOnline As Boolean
    Private IsProBSDevice As Boolean
    Private IsBslDevice As Boolean
    Private IsBslOnline As Boolean

    ''' <summary>
    ''' Runs InitializeComponent once; every WithEvents control above is created and wired there, so
    ''' calling members that use them before this would fail.
    ''' </summary>
    Public Sub New()
        MyBase.New()
		'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

	'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components can be Nothing when the designer created no container, so it is disposed only
        ' when disposing is True and it exists.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base form is disposed in every case, including the finaliser path where disposing is
        ' False.
        MyBase.Dispose(disposing)
    End Sub
End Class
