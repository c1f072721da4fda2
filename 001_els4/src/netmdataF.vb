' Dialog that asks for a NetManager number and passes the result back through the form's Tag. Load
' picks a two-character prefix from the current device type, prefills the number from TheklaPara
' and sets localized captions, with Tag defaulting to "cancel". OK builds Tag from the prefix, the
' number and the fixed suffix "0106" and sets DialogResult. Esc only sets DialogResult, so Tag
' stays "cancel". UnloadMode records how the form is being left, and the MousePointer property
' doubles as a busy flag that both buttons check before acting.
Option Strict On
Option Explicit On

Imports skctrl4
Friend Class netmdataF
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Records how the form is being left; Unload, both buttons, Load and Shown each overwrite it.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    '-------------------------------------------------------------------------------
    'Local Fields
    '-------------------------------------------------------------------------------
    Private FormMousePtr As Integer
    ''' <summary>
    ''' True from the first Load until Disposed; guards Unload and a repeated Load.
    ''' </summary>
    Private FormLoaded As Boolean

	'-------------------------------------------------------------------------------
	'Public Methods
	'-------------------------------------------------------------------------------
	Public Sub Unload()
		
            ' Calling Unload on a form that has not loaded, or has been disposed, does nothing.
            If Not FormLoaded Then Exit Sub
            UnloadMode = CONSTS.UnloadModeEnum.ulUnload 'set unload mode CONSTS.UnloadModeEnum.ulUnload
            Close() 'send QueryUnload and Unload event
        
	End Sub
	
    '-------------------------------------------------------------------------------
    'Properties
    '-------------------------------------------------------------------------------
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value

            ' Only three pointer values map to cursors; any other value raises run-time error 5
            ' after the field has already been stored.
            Select Case FormMousePtr
                Case CONSTS.MousePointerEnum.vbDefault
                    Me.Cursor = Cursors.Default

                Case CONSTS.MousePointerEnum.vbHourglass
                    Me.Cursor = Cursors.WaitCursor

                Case CONSTS.MousePointerEnum.vbArrowHourglass
                    Me.Cursor = Cursors.AppStarting

            Case Else
                Err.Raise(5)

            End Select
        End Set
    End Property

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        ' Ignores the click while OK is still working, that is, while the pointer is not the
        ' default.
        If MousePointer <> CONSTS.MousePointerEnum.vbDefault Then Exit Sub

        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        If MousePointer <> CONSTS.MousePointerEnum.vbDefault Then Exit Sub
        MousePointer = CONSTS.MousePointerEnum.vbHourglass

        Dim sTest As String
        sTest = txtNetMSNr.Text

        ' An empty number keeps the dialog open: focus goes back to the text box with a beep, and
        ' Tag keeps its previous value.
        If sTest = vbNullString Then
            ELS4_FCT.xSetFocus(txtNetMSNr, False)
            ELS4_FCT.BeepZ()

        Else
            'add last command to our tag property
            Me.Tag = txtSolnoRioTyp.Text & txtNetMSNr.Text & "0106"

            ' With prefix "C1" and number "12345678", the Tag set above is "C1123456780106".
            UnloadMode = CONSTS.UnloadModeEnum.ulOk
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If

        ' The pointer is reset on both branches, so the buttons accept clicks again.
        MousePointer = CONSTS.MousePointerEnum.vbDefault
    End Sub

    Private Sub netmdataF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F1 with Shift, Ctrl or Alt held is ignored.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub

        Select Case eventArgs.KeyCode
            Case System.Windows.Forms.Keys.F1 'F1
                My.Forms.els4F.ShowHelpContextID(0) 'Pointer to HelpContextID=0 --> Form.HelpContextID
        End Select
    End Sub

    Private Sub netmdataF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
            UnloadMode = CONSTS.UnloadModeEnum.ulUser  'reset unload mode CONSTS.UnloadModeEnum.ulUser

        
    End Sub
    Private Sub netmdataF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' A repeated Load event skips the setup, so text already entered is not overwritten.
        If FormLoaded Then Exit Sub
        FormLoaded = True

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading  'Set Load Status CONSTS.UnloadModeEnum.ulLoading
        Call Me.CenterToParent()

        'Set default return value
        Me.Tag = "cancel"

        Me.frmSolnoRio.Text = ""

        Select Case ELS_4.device.DeviceTyp.Value
            ' These three device types get the RF caption and prefix "C1"; every other type gets
            ' "C0".
            Case "22", "4B", "4F"
                Me.Text = "DOM RF NetManager"
                Me.txtSolnoRioTyp.Text = "C1"

            Case Else
                Me.Text = "DOM NetManager"
                Me.txtSolnoRioTyp.Text = "C0"

        End Select

        ' With TheklaPara empty, the number box starts blank; otherwise it takes up to eight
        ' characters starting at position 3, so "AB12345678" yields "12345678".
        If ELS_4.device.TheklaPara.Length = 0 Then
            Me.lblInfo.Text = DEVICE2.RenameIfRFOrITTNM(ELS_4.device.DeviceTyp.Value, ELS_4.LG(1559))
            Me.txtNetMSNr.Text = ""
        Else
            Me.lblInfo.Text = DEVICE2.RenameIfRFOrITTNM(ELS_4.device.DeviceTyp.Value, ELS_4.LG(1560))
            Me.txtNetMSNr.Text = Mid(ELS_4.device.TheklaPara, 3, 8)
        End If

        Me.lblNetMSNr.Text = ELS_4.LG(290) & " :" '?SolnoRio-S-Nr.:
        Me.cmdOk.Text = ELS_4.LG(9)
        Me.cmdEsc.Text = ELS_4.LG(10)
    End Sub

    Private Sub netmdataF_Disposed(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
        ' Clearing the flag makes a later Unload call exit at once.
        FormLoaded = False
    End Sub
End Class
