' Dialog that shows a license text file in a text box, with OK and Cancel buttons that close it.
' Load sets the caption and button labels once. Shown reads the file line by line and fills the
' text box. If reading fails, an error box appears and the dialog result becomes Abort. UnloadMode
' records how the form is closing, moving from ulLoading through ulUser to ulOk, ulCancel or
' ulUnload.
Option Strict Off
Option Explicit On
Friend Class licenseF
	Inherits System.Windows.Forms.Form
	
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    ''' <summary>
    ''' Records ulUnload before closing so close handling can tell a code-driven close from a user
    ''' action.
    ''' </summary>
    Public Sub Unload()
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Close()
    End Sub

	
    ''' <summary>
    ''' Maps the stored pointer code to a WinForms cursor; any code other than the three handled
    ''' raises error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal iMousePtr As Integer)
            FormMousePtr = iMousePtr
            Select Case FormMousePtr
                Case MOUSE_POINTER_CONSTANTS.vbDefault
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case MOUSE_POINTER_CONSTANTS.vbHourglass
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case MOUSE_POINTER_CONSTANTS.vbArrowHourglass
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    Private FormMousePtr As Integer
    Private FormLoaded As Boolean
	
	''' <summary>
	''' Setting DialogResult closes the form when it is shown modally.
	''' </summary>
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
	
	Private Sub licenseF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		With eventArgs
			' F1 opens help only when no Shift, Control or Alt key is held.
			If .Shift Or .Control Or .Alt Then Exit Sub
            Select Case eventArgs.KeyCode
                Case System.Windows.Forms.Keys.F1
                    els4F.ShowHelpContextID(0)
            End Select
		End With
	End Sub
	
    Private Sub licenseF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim f2Data As String
        Dim Tmp As String
        Dim ErrNum As Integer
        Dim ErrMsg As String
        Dim fName As String

        ' Shows the wait cursor and clears the text box before the file is read.
        MousePointer = MOUSE_POINTER_CONSTANTS.vbHourglass

        txtLicense.Text = ""
        Me.Refresh()

        ' When xLG_PG is 1, Lizenz.txt in AppDir is read, otherwise License.txt.
        If xLG_PG = 1 Then
            fName = AppDir & "Lizenz.txt"
        Else
            fName = AppDir & "License.txt"
        End If

        On Error GoTo fError
        Dim fHandle As Integer
        fHandle = FreeFile()
        FileOpen(fHandle, fName, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)

        f2Data = ""
        Do While Not EOF(fHandle)
            Tmp = LineInput(fHandle)
            ' Each line gets a CrLf appended, so three lines give text ending in a CrLf, and an
            ' empty file leaves the box empty.
            f2Data = f2Data & Tmp & vbCrLf
        Loop
        FileClose(fHandle)
        txtLicense.Text = f2Data
        MousePointer = MOUSE_POINTER_CONSTANTS.vbDefault
        ' Replaces the ulLoading value set in Load.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
        Exit Sub
fExit:
        MousePointer = MOUSE_POINTER_CONSTANTS.vbDefault
        ' Abort tells the caller that the license could not be shown.
        Me.DialogResult = System.Windows.Forms.DialogResult.Abort
        Exit Sub
fError:
        ErrNum = Err.Number
        ErrMsg = Err.Description
        MsgBoxDbg(fName & vbCrLf & using1I(LG(772), ErrNum) & vbCrLf & ErrMsg, MsgBoxStyle.Exclamation, "")
        ' Resume clears the error and continues at fExit.
        Resume fExit
    End Sub

    Private Sub licenseF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' FormLoaded makes setup run once; Disposed resets it.
        If FormLoaded Then Exit Sub
        FormLoaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        Me.CenterToScreen()
        Me.Text = ELS4_INFO & RemoveShortCut(els4F.mHelp_License.Text) & " ..."
        Me.cmdOk.Text = LG(9)
        Me.cmdEsc.Text = LG(10)
    End Sub

    Private Sub licenseF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub
End Class
