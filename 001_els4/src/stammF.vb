' Partial Windows Forms class that holds the declarations and cleanup for the stammF form. It
' declares controls, a timer, many integer constants and form-level state fields. The constructor
' builds the controls through InitializeComponent. Dispose releases the designer's component
' container before the base Form cleans up.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class stammF
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The component container is released only when disposing is True, so a finalizer call
        ' leaves other managed objects untouched.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base Dispose runs in both cases, so the Form always releases its own resources.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public cDlg1Open As System.Windows.Forms.OpenFileDialog
    Friend WithEvents cmsPicUser As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsPicUser_Edit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsPicUser_Delete As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' The five tab constants run from 0 to 4, which matches the five slots of TabStammTabVisible.
    ''' </summary>
    Private Const TAB_DATA As Short = 0
    Private Const TAB_GROUP As Short = 1
    Private Const TAB_ZRECHTE As Short = 2
    Private Const TAB_AUFENTHALT As Short = 3
    Private Const TAB_MANDANT As Short = 4

    ''' <summary>
    ''' MAX_TABLE_FIELDS (37) equals AEAM_IDX and MAX_VIEW_FIELDS (39) equals MNDT_IDX, the highest
    ''' of the *_IDX constants below.
    ''' </summary>
    Private Const MAX_TABLE_FIELDS As Short = 37
    Private Const MAX_VIEW_FIELDS As Short = 39
    ''' <summary>
    ''' MAX_EDIT (12) equals BEME_TXT, the highest of the *_TXT constants, which run without gaps
    ''' from 1 to 12.
    ''' </summary>
    Private Const MAX_EDIT As Short = 12
    Private Const TTNR_LBL As Short = 5

    Private Const NAME_TXT As Short = 1
    Private Const VNAM_TXT As Short = 2
    Private Const FLD1_TXT As Short = 3
    Private Const FLD2_TXT As Short = 4
    Private Const FLD3_TXT As Short = 5
    Private Const KART_TXT As Short = 6
    Private Const TTNR_TXT As Short = 7
    Private Const GUVD_TXT As Short = 8
    Private Const GUVZ_TXT As Short = 9
    Private Const GUBD_TXT As Short = 10
    Private Const GUBZ_TXT As Short = 11
    Private Const BEME_TXT As Short = 12

    ''' <summary>
    ''' These index constants start at 1 and run without gaps to 39, and none of them uses 0.
    ''' </summary>
    Private Const STNR_IDX As Short = 1
    Private Const STYP_IDX As Short = 2
    Private Const STDE_IDX As Short = 3
    Private Const TTYP_IDX As Short = 4
    Private Const TSNR_IDX As Short = 5
    Private Const TTDE_IDX As Short = 6
    Private Const KART_IDX As Short = 7
    Private Const NAME_IDX As Short = 8
    Private Const VNAM_IDX As Short = 9
    Private Const FLD1_IDX As Short = 10
    Private Const FLD2_IDX As Short = 11
    Private Const FLD3_IDX As Short = 12
    Private Const KOST_IDX As Short = 13
    Private Const EDAT_IDX As Short = 14
    Private Const GDAT_IDX As Short = 15
    Private Const PLZX_IDX As Short = 16
    Private Const WOHN_IDX As Short = 17
    Private Const STRA_IDX As Short = 18
    Private Const TELE_IDX As Short = 19
    Private Const RESV_IDX As Short = 20
    Private Const GESP_IDX As Short = 21
    Private Const GUVO_IDX As Short = 22
    Private Const GUBI_IDX As Short = 23
    Private Const GVAK_IDX As Short = 24
    Private Const ZEBU_IDX As Short = 25
    Private Const STS1_IDX As Short = 26
    Private Const STS2_IDX As Short = 27
    Private Const STI1_IDX As Short = 28
    Private Const STI2_IDX As Short = 29
    Private Const STD1_IDX As Short = 30
    Private Const STD2_IDX As Short = 31
    Private Const STT1_IDX As Short = 32
    Private Const STT2_IDX As Short = 33
    Private Const STC1_IDX As Short = 34
    Private Const STC2_IDX As Short = 35
    Private Const BEME_IDX As Short = 36
    Private Const AEAM_IDX As Short = 37
    Private Const AEVO_IDX As Short = 38
    Private Const MNDT_IDX As Short = 39

    #Region "UnloadTimer"

    ''' <summary>
    ''' The timer is created when the form object is constructed, and WithEvents lets Handles
    ''' clauses attach to its events.
    ''' </summary>
    Private WithEvents UnloadTimer As New System.Windows.Forms.Timer

    #End Region

    Private ar() As String
    Private itmDx As System.Windows.Forms.ListViewItem
    Private itmZz As System.Windows.Forms.ListViewItem
    Private itmGr As System.Windows.Forms.ListViewItem

    ''' <summary>
    ''' In VB a bound of 1 gives two elements, at indices 0 and 1.
    ''' </summary>
    Private f1(1) As findlvF
    Private f2 As findlvF
    Private f3 As findlvF

    ''' <summary>
    ''' A bound of 4 gives five flags, one for each TAB_ constant from 0 to 4.
    ''' </summary>
    Private TabStammTabVisible(4) As Boolean

    Private xtable As String
    Private xview As String
    Private aTable As String
    Private LastStammTyp As String

    ''' <summary>
    ''' UnloadMode starts as ulUser until code on the form assigns another value.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private FormHelpContextID As Integer
    Private FormMousePtr As Integer
    Private StammNr As Integer
    Private StammMandant As Integer
    Private LastTabIndex As Integer
    Private SelStammTypNr As Integer
    Private ZutrittsRechteCount As Integer
    Private Form_Keycode As Integer
    Private txtEditIndex As Short
    Private gueltig As Boolean
    Private gueltigX As Boolean
    Private SperrStatus0 As Boolean
    Private SelectRightOk As Boolean
    Private GueltigKeyUp As Boolean
    Private Activating As Boolean
    Private SetToFFEnabled As Boolean
    Private ExecutingPaste As Boolean
    Private ZuoErr As Boolean
    Private StammHistoryOk As Boolean
    Private IsPtgTrsp As Boolean
    Private picUserMouseRight As Boolean

    ''' <summary>
    ''' InitializeComponent must run here before any code on the form uses its controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
