' A dialog for choosing serial ports 1 to 8 for three roles (the handheld, ADC and HP entries of
' xxCOM) and an IR dongle type for two of them. Load creates the probe object testcomm, decides
' which port groups are enabled and sets captions. Shown then tests each port by opening and
' closing it, enables only the ports that pass and checks the stored ones. OK writes the checked
' ports and any changed dongle choices to the ini file and the globals. UnloadMode records how the
' dialog is being left.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class comportF
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Created in Load; OpenComm needs it, so Load aborts the dialog if it can't be created.
	''' </summary>
	Dim testcomm As skwcomm4.xcomm
	
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
	
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Guards Load against re-entry and makes Unload do nothing before Load has run; cleared again
    ''' on Disposed.
    ''' </summary>
    Private FormLoaded As Boolean

    Public Sub Unload()
        If Not FormLoaded Then Exit Sub
        UnloadMode = UnloadModeEnum.ulUnload
        Close()
    End Sub

    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal value As Integer)
            FormMousePtr = value
            ' Only 0, 11 and 13 are mapped to cursors; any other value raises runtime error 5.
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = Cursors.Default
                Case 11
                    Me.Cursor = Cursors.WaitCursor
                Case 13
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    Private Function Create_TestComm() As Boolean

        Dim msg1$, msg2$

        On Error GoTo ErrorHandler

        ' On failure the handler shows a message and the function keeps its default False.
        testcomm = New skwcomm4.xcomm()
        Create_TestComm = True
ExitHere:
        Exit Function

ErrorHandler:
        msg1 = Err.Description
        msg2 = "xcomm"
        MsgBoxDbg(using2S(LG(851), msg2, "skwcomm4.dll") & vbCrLf & "(" & msg1 & ")", MsgBoxStyle.Exclamation, "")
        Resume ExitHere
    End Function

    Private Function OpenComm(ByVal COMx As Integer, ByRef xErr As Integer) As Boolean

        xErr = 0
        On Error GoTo ErrorHandler

        With testcomm
            ' Probe only: a port counts as usable when opening raises no error; it is closed again
            ' right away.
            .CommPort = COMx
            .PortOpen = True
            .PortOpen = False
        End With
        OpenComm = True
ExitHere:
        Exit Function

ErrorHandler:
        ' Errors with these high bits set are cut to their low 16 bits, e.g. &H80041F45 becomes
        ' &H1F45 = 8005, the code Shown tests for.
        If (Err.Number And &H80040000) = &H80040000 Then
            xErr = Err.Number And &HFFFF
        Else
            xErr = Err.Number
        End If
        Resume ExitHere

    End Function

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click

        Dim StartComADC As Boolean
        Dim StartComHP As Boolean

        ' A port is saved only if its group and its option are both enabled, so a checked but
        ' disabled port is never written.
        For i As Short = 1 To 8
            If frmCom1.Enabled AndAlso optCom1(i - 1).Enabled AndAlso optCom1(i - 1).Checked Then
                WriteIniString(ELS4_Inifile, "Settings", "Handheld_ComPort", CStr(i))
                xxCOM(XComType.xtHandHeld) = i
            End If
            If frmCom2.Enabled AndAlso optCom2(i - 1).Enabled AndAlso optCom2(i - 1).Checked Then
                WriteIniString(ELS4_Inifile, "Settings", "DeviceXX_ComPort", CStr(i))
                ' Compared before xxCOM is overwritten, so the flag means the ADC port actually
                ' changed; it stays False when no option in this group is saved.
                StartComADC = (xxCOM(XComType.xtADC) <> i)
                xxCOM(XComType.xtADC) = i
            End If
            If frmCom3.Enabled AndAlso optCom3(i - 1).Enabled AndAlso optCom3(i - 1).Checked Then
                WriteIniString(ELS4_Inifile, "Settings", "Mod_ISDN_ComPort", CStr(i))
                StartComHP = (xxCOM(XComType.xtHP) <> i)
                xxCOM(XComType.xtHP) = i
            End If
        Next
        ' Shown selects an entry only for stored values 0 or 1; for any other value SelectedIndex
        ' stays -1, so -1 is stored and written here.
        If IRDongle1 <> cbIRDongle1.SelectedIndex Then
            IRDongle1 = cbIRDongle1.SelectedIndex
            WriteIniString(ELS4_Inifile, "Settings", "Handheld_IRDongle", CStr(IRDongle1))
        End If
        If IRDongle2 <> cbIRDongle2.SelectedIndex Then
            IRDongle2 = cbIRDongle2.SelectedIndex
            WriteIniString(ELS4_Inifile, "Settings", "DeviceXX_IRDongle", CStr(IRDongle2))
        End If

        ' The notice is shown only when the line is online and the ADC or HP port changed.
        If (ELSLINE_ONLINE2) And (StartComADC Or StartComHP) Then
            MsgBox1(using1S(LG(788), AddHk("ELS4 LINE")), MsgBoxStyle.Information, "")
        End If

        UnloadMode = UnloadModeEnum.ulOk
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub comportF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only an unmodified F1 opens help.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(6610)
        End Select
    End Sub

    Private Sub comportF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        Dim ComMax As Short
        Dim OpenResult() As Boolean
        Dim Comerr As Integer

        Me.Refresh()
        ComMax = 8
        ' Sized 0 to 8 so the port number can be used as the index; slot 0 is never used.
        ReDim OpenResult(ComMax)
        MousePointer = 11
        ' xComm1 is closed before the probe loop.
        CloseComm(xComm1)
        For i As Short = 1 To ComMax
            OpenResult(i) = OpenComm(i, Comerr)
            If frmCom1.Enabled Then optCom1(i - 1).Enabled = OpenResult(i)
            ' With ELSLINE_ONLINE2 set, a port that fails with 8005 stays selectable for groups 2
            ' and 3, not for group 1.
            If frmCom2.Enabled Then optCom2(i - 1).Enabled = OpenResult(i) Or (ELSLINE_ONLINE2 And Comerr = 8005)
            If frmCom3.Enabled Then optCom3(i - 1).Enabled = OpenResult(i) Or (ELSLINE_ONLINE2 And Comerr = 8005)
            If frmCom1.Enabled And (i = xxCOM(XComType.xtHandHeld)) Then optCom1(i - 1).Checked = True
            If frmCom2.Enabled And (i = xxCOM(XComType.xtADC)) Then optCom2(i - 1).Checked = True
            If frmCom3.Enabled And (i = xxCOM(XComType.xtHP)) Then optCom3(i - 1).Checked = True
        Next i
        Select Case IRDongle1
            Case 0, 1
                cbIRDongle1.SelectedIndex = IRDongle1
        End Select
        Select Case IRDongle2
            Case 0, 1
                cbIRDongle2.SelectedIndex = IRDongle2
        End Select
        MousePointer = 0
        ' Initialisation is done; moves UnloadMode on from ulLoading.
        UnloadMode = UnloadModeEnum.ulUser
    End Sub

    Private Sub comportF_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Load
        Dim i As Short
        If FormLoaded Then Exit Sub 'Reentranceversuch
        FormLoaded = True
        UnloadMode = UnloadModeEnum.ulLoading
        Me.CenterToParent()

        ' Without the probe object no port can be tested, so the dialog ends with Abort.
        If Not Create_TestComm() Then
            Me.DialogResult = Windows.Forms.DialogResult.Abort
            Exit Sub
        End If

        Dim XXAbled As Boolean
        ' Groups 2 and 3 are usable when the DB is online and the line is not, or when the line is
        ' online, mLineStartVisible is set and LINE1 is not MultiLine; this also picks the window
        ' caption.
        XXAbled = ELSDB_ONLINE1 And Not ELSLINE_ONLINE2
        If Not (XXAbled) Then
            XXAbled = ELSLINE_ONLINE2 And mLineStartVisible
            If XXAbled Then XXAbled = Not LINE1.MultiLine
        End If

        If XXAbled Then
            Text = LG(681)
        Else
            Text = LG(680)
        End If
        frmCom1.Text = LG(561)
        frmCom2.Text = LG(560)
        frmCom3.Text = RemoveShortCut(LG(812))
        If ELSLINE_ONLINE2 And Not LINE1.MultiLine Then
            frmCom2.Text = frmCom2.Text & " [ELS4 LINE]"
            frmCom3.Text = frmCom3.Text & " [ELS4 LINE]"
        End If
        For i = 1 To 8
            optCom1(i - 1).Text = using1S(LG(682), CStr(i))
            optCom2(i - 1).Text = using1S(LG(682), CStr(i))
            optCom3(i - 1).Text = using1S(LG(682), CStr(i))
        Next
        ' Group 1 is disabled only when PentagonOnly is set and XXX_ACM_LESER is not.
        frmCom1.Enabled = Not (PentagonOnly AndAlso Not XXX_ACM_LESER)
        frmCom2.Enabled = XXAbled
        frmCom3.Enabled = XXAbled And AUSSENSTELLEN

        ' Item order gives the indexes 0 and 1 that Shown accepts from IRDongle1 and IRDongle2.
        With cbIRDongle1
            .Items.Add(LG(1178))
            .Items.Add("ACT-IR 220L+")
            .Visible = XXX_PDA_DEVICES
        End With
        With cbIRDongle2
            .Items.Add(LG(1178))
            .Items.Add("ACT-IR 220L+")
            .Visible = (XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES) And Not ELSLINE_ONLINE2
        End With
        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)
    End Sub

    Private Sub comportF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clearing the flag makes a later Unload call do nothing.
        FormLoaded = False
    End Sub

End Class
