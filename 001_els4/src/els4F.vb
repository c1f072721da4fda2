' Declares the fields of a Windows Forms form: designer-held controls and dialogs, two string
' constants, a tree root node, three find-form references and String, Integer, Short and Boolean
' state, with Option Strict Off allowing late binding and implicit narrowing conversions.
Option Strict Off
Option Explicit On

Imports skwcomm4.Win32
Imports Microsoft.VisualBasic.Compatibility
Imports skctrl4.ctrl_lv
Imports skctrl4.ctrl_tv
Imports System.Resources
Imports System.ComponentModel
Imports sknetconf4.ClientConnect
Imports System.Security.Permissions

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class els4F
	Inherits System.Windows.Forms.Form

#Region "Von Windows Form-Designer generierter Code "
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public cDlg1Save As System.Windows.Forms.SaveFileDialog
    ''' <summary>
    ''' WithEvents lets these menu items be wired to handlers through Handles clauses.
    ''' </summary>
    Friend WithEvents mFile_x1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mFile_Import As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mStamm_TrsProgCheck As System.Windows.Forms.ToolStripMenuItem
#End Region

    Const els4_VSPLIT As String = "els4F_VSplit"
	Const els4_HSPLIT As String = "els4F_HSplit"

	Dim RootNode As TreeNode

	Dim f0 As findtvF
	''' <summary>
	''' VB.NET applies the As clause to every name in the list, so f1 and f2 are both findlvF.
	''' </summary>
	Dim f1, f2 As findlvF

	Dim atomXA As String
	Dim atomXK As String
	Dim atomTR As String
	Dim atomAV As String
    Dim atomEE As String
	Dim mEditIndex As Integer
	Dim FormMousePtr As Integer
	Dim FormHelpContextID As Integer

	''' <summary>
	''' These Short fields start at 0 until assigned.
	''' </summary>
	Dim AtomAufenthalt As Short
	Dim AtomKomGeh As Short
	Dim AtomTempRechte As Short
    Dim AtomAlarmView As Short
    Dim AtomEvtExport As Short

    ''' <summary>
    ''' These flags all start False until code sets them.
    ''' </summary>
    Dim LoadingForm As Boolean
    Dim NeedToActualizeTv1 As Boolean
    Dim ShowLogo As Boolean
	Dim lv2_Ok As Boolean
	Dim lv2_Maximized As Boolean
    Dim lv1RightButton As Boolean
    Dim els4F_ShownDone As Boolean
    Dim SelectMandantOk As Boolean

End Class
