' Runs the licence-upgrade dialog. A caller either calls Handle_UpgradeFile before showing the
' form, which picks an .els file, reads its upgrade section and stages the new values in lic, or
' shows the form directly so the user types a serial number and customer name.
' Check_KundenSerienNr compares the staged lic values with the current globals, rejects invalid
' ones, and lists each difference in lblInfo. The OK button works in two stages: while the entry
' boxes are visible it validates input and runs that comparison, which hides them on success; once
' they are hidden it asks for confirmation and calls DoSoftwareUpgrade. UpgradeFromFile,
' FormLoaded and UnloadMode carry state between these steps and are reset by Unload and Disposed.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms
Friend Class upgradeF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Records how the form is being opened or closed: ulLoading during Load, ulUser once shown,
    ''' and ulCancel, ulOk or ulUnload from the matching exit path.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    Private LastUsedDir As String
    Private UpgradeFile As String
    Private FormMousePtr As Integer
    ''' <summary>
    ''' True only after Handle_UpgradeFile has selected and accepted a file; Load and
    ''' Check_KundenSerienNr read it to decide on the manual entry boxes, and Unload clears it.
    ''' </summary>
    Private UpgradeFromFile As Boolean
    ''' <summary>
    ''' Stops Load from running its set-up twice for one form instance; cleared on Disposed.
    ''' </summary>
    Private FormLoaded As Boolean

    ''' <summary>
    ''' Clears the file flag first so a later showing of this form starts in manual-entry mode, then
    ''' marks the close as ulUnload.
    ''' </summary>
    Public Sub Unload()

        UpgradeFromFile = False

        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()

    End Sub

    ''' <summary>
    ''' Maps the cursor codes 0, 11 and 13 to Default, WaitCursor and AppStarting; any other value
    ''' raises run-time error 5. cmdOk_Click also reads 13 back as a busy marker.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)

            FormMousePtr = Value

            Select Case FormMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select

        End Set
    End Property

    ''' <summary>
    ''' Must run before the form loads so that Load sees UpgradeFromFile and leaves the manual entry
    ''' boxes alone; returns False if the user cancels or the file or its contents fail a check.
    ''' </summary>
    Public Function Handle_UpgradeFile() As Boolean
        If Not Select_UpgradeFile() Then Exit Function
        If Not Check_UpgradeFile() Then Exit Function

        '------------------------------------------------------------
        UpgradeFromFile = True
        '------------------------------------------------------------

        Handle_UpgradeFile = True
    End Function

    Private Function Select_UpgradeFile() As Boolean

        ' Errors are shown only in debug mode and then skipped by Resume Next, so execution
        ' continues with the following statement.
        On Error GoTo ErrorHandler

        cDlg2Open.Title = LG(476)
        cDlg2Open.Filter = using2S("# (*.els)|*.els|# (*.*)|*.*", LG(477), LG(345))
        cDlg2Open.FilterIndex = 1
        cDlg2Open.ShowReadOnly = False
        cDlg2Open.CheckFileExists = True
        cDlg2Open.CheckPathExists = True

        ' The last folder is kept in the application settings; an empty value, as on first use,
        ' falls back to AppDir0.
        LastUsedDir = GetSetting(AppTitle, "Settings", "upgradeF_LastUsedDir", "")
        If LastUsedDir = "" Then
            cDlg2Open.InitialDirectory = AppDir0
        Else
            cDlg2Open.InitialDirectory = LastUsedDir
        End If

        Select Case cDlg2Open.ShowDialog()
            ' Cancel leaves the result False and UpgradeFile unchanged.
            Case System.Windows.Forms.DialogResult.Cancel
            Case Else
                ' The chosen file's folder is remembered (Mono's file dialog leaves the current
                ' directory as it was), then the current directory is set back to AppDir0.
                DoEvents(False)

                LastUsedDir = Extract_Pathname(cDlg2Open.FileName)
                ' A second character of ':' means a drive-letter path, so the drive is switched
                ' first, as ChDir alone does not change the current drive.
                If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0)
                ChDir(AppDir0)

                SaveSetting(AppTitle, "Settings", "upgradeF_LastUsedDir", LastUsedDir)
                UpgradeFile = cDlg2Open.FileName

                Select_UpgradeFile = True
        End Select
        Exit Function
ErrorHandler:
        If DO_DEBUGMODE Then
            MsgBox1(Err.Description, MsgBoxStyle.Exclamation, "DEBUG")
        End If
        Resume Next

    End Function

    ''' <summary>
    ''' Returns True only when the staged licence passes every check and at least one value differs
    ''' from the running configuration; the differences are then written to lblInfo. Each rejection
    ''' shows its own message and jumps to the end label, leaving the result False.
    ''' </summary>
    Private Function Check_KundenSerienNr() As Boolean
        Dim KunSnr As String = ""                          ' Inhalt ELS-Kunden-Serien-Nr: Kunden-Seriennummer
        Dim AnlSnr, i, iAnz As Integer                   ' Inhalt ELS-Kunden-Serien-Nr: Anlagen-Nummer (Interne-Anlagen-Nr)
        Dim MaxLeserAnz, MaxMandantAnz, MaxUserAnz As Integer
        Dim MaxPersonAnz As Integer                        ' 4.37
        Dim Optionen1, Optionen2 As Boolean                ' geladene / öffnentliche Option für Personal, Arbeitsplatz
        Dim szOpt1, szOpt2 As String
        Dim Infos As String = using1S(LG(478), lic.xKUNDEN_SERIENNR) & vbCrLf
        Dim MsgText As String

        ' A DBA with either transfer mode set may enter a serial built from the plant number and
        ' object password: six characters, a dash and eight hex characters make the 15 tested for.
        ' A match only calls Check_ObjectPWD and ends with False, so no upgrade follows.
        If (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT) And UserIsDBA Then
            If Len(lic.xKUNDEN_SERIENNR) = 15 Then
                Dim LicKsnr As String
                LicKsnr = str0(ANLAGEN_NR, 6) & "-" & hex0(OBJECT_PWD, 8)
                If lic.xKUNDEN_SERIENNR = LicKsnr Then
                    ' Alle Checks der Anzahlen können entfallen
                    Check_ObjectPWD(True)
                    GoTo Check_KundenSerienNr_END
                End If
            End If
        End If

        ' A serial that Split_KSNr rejects is reported with the AnlSnr and KunSnr values formatted
        ' by Format2.
        If Not Split_KSNr(lic.xKUNDEN_SERIENNR, AnlSnr, KunSnr) Then
            MsgText = using1S(LG(479), Format2(AnlSnr, KunSnr))
            MsgBox1(Infos & MsgText, MsgBoxStyle.Exclamation, "")
            GoTo Check_KundenSerienNr_END
        End If

        If Not DEMO_VERSION Then
            ' Outside the demo build the staged plant number must equal the installed one.
            If lic.xANLAGEN_NR <> ANLAGEN_NR Then
                MsgText = using1I(LG(480), lic.xANLAGEN_NR)
                MsgBox1(Infos & MsgText, MsgBoxStyle.Exclamation, "")
                GoTo Check_KundenSerienNr_END
            End If
        End If

        ' From here each differing value adds one line to MsgText and one to iAnz, so iAnz is at
        ' most six.
        MsgText = ""
        iAnz = 0

        If lic.xKUNDEN_NAME <> KUNDEN_NAME Then
            MsgText = MsgText & using1S(LG(481), lic.xKUNDEN_NAME) & vbCrLf
            iAnz = iAnz + 1
        End If

        MaxLeserAnz = lic.xMAX_LESER
        If MaxLeserAnz <> MAX_LESER Then
            MsgText = MsgText & using2I(LG(482), MAX_LESER, MaxLeserAnz) & vbCrLf
            iAnz = iAnz + 1
        End If

        MaxMandantAnz = lic.xMAX_MANDANT
        If MaxMandantAnz <> MAX_MANDANT Then
            MsgText = MsgText & using2I(LG(483), MAX_MANDANT, MaxMandantAnz) & vbCrLf
            iAnz = iAnz + 1
        End If

        MaxUserAnz = lic.xMAX_USER
        If MaxUserAnz <> MAX_USER Then
            MsgText = MsgText & using2I(LG(484), MAX_USER, MaxUserAnz) & vbCrLf
            iAnz = iAnz + 1
        End If

        MaxPersonAnz = lic.xMAX_PERSON
        If MaxPersonAnz <> MAX_PERSON Then
            MsgText = MsgText & using2I(LG(485), MAX_PERSON, MaxPersonAnz) & vbCrLf
            iAnz = iAnz + 1
        End If

        ' Bits 32 and 64 are checked per build; Optionen1 and Optionen2 say whether each bit is in
        ' an allowed state. In a V10 build, &H40 has bit 32 clear and bit 64 set, so both are True
        ' and it counts as a change; &H60 has bit 32 set and is rejected. The demo build accepts
        ' any options.
        If lic.xOPTIONEN <> OPTIONEN Then
            If DEMO_VERSION Then
                Optionen1 = True
                Optionen2 = True
            Else
                If V10_VERSION Then
                    Optionen1 = ((lic.xOPTIONEN And 32) = 0)
                    Optionen2 = ((lic.xOPTIONEN And 64) = 64)
                ElseIf USE_AREA_ZUO Then
                    Optionen1 = ((lic.xOPTIONEN And 32) = 32)
                    Optionen2 = ((lic.xOPTIONEN And 64) = 0)
                Else
                    Optionen1 = ((lic.xOPTIONEN And 32) = 0)
                    Optionen2 = ((lic.xOPTIONEN And 64) = 0)
                End If
            End If
            If Not (Optionen1 And Optionen2) Then
                szOpt1 = hex0(OPTIONEN, 4)
                szOpt2 = hex0(lic.xOPTIONEN, 4)
                ' The rejection message replaces the differences collected so far.
                MsgText = Infos & using2S(LG(992), szOpt1, szOpt2)
                MsgBox1(MsgText, MsgBoxStyle.Exclamation, "")
                GoTo Check_KundenSerienNr_END
            End If
            szOpt1 = hex0(OPTIONEN, 4)
            szOpt2 = hex0(lic.xOPTIONEN, 4)
            MsgText = MsgText & using2S(LG(486), szOpt1, szOpt2) & vbCrLf
            iAnz = iAnz + 1
        End If

        ' No differences means nothing to upgrade: an information box is shown and the result
        ' stays False.
        If iAnz = 0 Then
            MsgText = LG(487)
            MsgBox1(MsgText, MsgBoxStyle.Information, "")
        Else
            Frame1.Text = KUNDEN_NAME
            Infos = LG(488) & vbCrLf & vbCrLf
            Infos = Infos & MsgText & vbCrLf
            ' Pads with one blank line per missing difference so LG(489) sits at the same height:
            ' with iAnz = 2, i = 3 to 6 add four lines; with all six differences none are added.
            For i = 1 To 6
                If i > iAnz Then
                    Infos = Infos & vbCrLf
                End If
            Next i
            Infos = Infos & LG(489)

            ' In manual mode the entry boxes are hidden here, which switches the next OK click to
            ' the confirm-and-upgrade branch.
            If Not UpgradeFromFile Then
                lblUpg(0).Visible = False
                lblUpg(1).Visible = False
                txtUpg(0).Visible = False
                txtUpg(1).Visible = False
            End If

            lblInfo.Text = Infos
            Check_KundenSerienNr = True
        End If
Check_KundenSerienNr_END:
    End Function

    Private Function Check_UpgradeFile() As Boolean
        ' "@" is the default passed to SearchIniString and serves as the marker for a missing key.
        Dim SectName As String = "ELS-Software-Upgrade"
        Dim KeyName As String = "AnlagenNr"
        Dim KeyValue As String = SearchIniString(UpgradeFile, SectName, KeyName, "@")

        ' The plant number key is required, and outside the demo build it must match ANLAGEN_NR as
        ' text.
        If KeyValue = "@" Then
            MsgBox1(using1S(LG(491), UpgradeFile), MsgBoxStyle.Exclamation, "") : Exit Function
        End If

        If Not DEMO_VERSION Then
            If KeyValue <> CStr(ANLAGEN_NR) Then
                MsgBox1(using2S(LG(490), KeyValue, UpgradeFile), MsgBoxStyle.Exclamation, "") : Exit Function
            End If
        End If

        KeyName = "Kunden_Name"
        KeyValue = SearchIniString(UpgradeFile, SectName, KeyName, "@")
        ' A missing customer name falls back to the current one, so it does not count as a
        ' difference.
        If KeyValue = "@" Then
            lic.xKUNDEN_NAME = KUNDEN_NAME
        Else
            lic.xKUNDEN_NAME = KeyValue
        End If

        ' The serial is required; once staged, the final answer comes from the same comparison
        ' used for manual entry.
        KeyName = "Kunden_SerienNr"
        KeyValue = SearchIniString(UpgradeFile, SectName, KeyName, "@")
        If KeyValue = "@" Then
            MsgBox1(using1S(LG(491), UpgradeFile), MsgBoxStyle.Exclamation, "") : Exit Function
        Else
            lic.xKUNDEN_SERIENNR = KeyValue
            Check_UpgradeFile = Check_KundenSerienNr()
        End If

    End Function

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click

        ' Setting DialogResult closes the modal form without running the upgrade.
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click

        ' Cursor 13 is set while the confirmation and upgrade run; a repeated click then only
        ' beeps.
        If MousePointer = 13 Then BeepZ() : Exit Sub

        ' Visible entry boxes mean the manual first stage: staging and checking the typed values.
        If txtUpg(0).Visible Then
            lic.xKUNDEN_SERIENNR = VB.Trim(txtUpg(0).Text)
            If lic.xKUNDEN_SERIENNR = "" Then
                BeepZ() : xSetFocus(txtUpg(0), False) : Exit Sub
            End If
            lic.xKUNDEN_NAME = CheckSql(VB.Trim(txtUpg(1).Text), True)
            ' The name is required only when its box is enabled; Load disables it, prefilled with
            ' KUNDEN_NAME, unless UserIsQuadalin.
            If txtUpg(1).Enabled AndAlso lic.xKUNDEN_NAME = "" Then
                BeepZ() : xSetFocus(txtUpg(1), False) : Exit Sub
            End If

            If Not Check_KundenSerienNr() Then
                xSetFocus(txtUpg(0), False) : Exit Sub
            End If
        Else
            MousePointer = 13
            ' DefaultButton2 makes No the default answer; anything but Yes restores the cursor and
            ' keeps the form open.
            If MsgBox1(LG(492) & Space(10), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                MousePointer = 0 : Exit Sub
            End If

            If Not DoSoftwareUpgrade() Then
                MousePointer = 0 : Exit Sub
            End If
            pause(500)

            ' Reached only after DoSoftwareUpgrade succeeds; the OK result closes the modal form.
            UnloadMode = CONSTS.UnloadModeEnum.ulOk
            DialogResult = Windows.Forms.DialogResult.OK
        End If

    End Sub

    'UPGRADE_WARNING: Form event upgradeF.KeyDown has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
    Private Sub upgradeF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode
        ' Modifier flags sit above the low 16 bits of KeyData, so any nonzero quotient means
        ' Shift, Ctrl or Alt was held and the key is ignored.
        Dim Shift As Integer = eventArgs.KeyData \ &H10000

        If Shift Then Exit Sub

        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(4610)
        End Select
    End Sub

    'UPGRADE_WARNING: Form event upgradeF.Activate has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub upgradeF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        ' Replaces the ulLoading mode set in Load once the form is on screen.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub upgradeF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        If FormLoaded Then Exit Sub
        FormLoaded = True

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        Me.CenterToParent()

        ' In file mode the entry boxes are left as they are, since Handle_UpgradeFile already
        ' staged the values.
        If Not UpgradeFromFile Then

            lblUpg(0).Text = LG(495) & " :"
            lblUpg(1).Text = LG(63) & " :"

            lblUpg(0).Visible = True
            lblUpg(1).Visible = True
            txtUpg(0).Visible = True
            txtUpg(1).Visible = True

            If DEMO_VERSION Then
                lblInfo.Text = LG(496)
            Else
                lblInfo.Text = LG(497)
                txtUpg(1).Text = KUNDEN_NAME

                ' Only for UserIsQuadalin is the current serial prefilled and the name left
                ' editable; otherwise the name box is tinted and disabled.
                If UserIsQuadalin Then
                    txtUpg(0).Text = KUNDEN_SERIENNR
                Else
                    txtUpg(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)  ' XP-Style
                    txtUpg(1).Enabled = False
                End If
            End If

        End If

        Me.Text = ELS4_INFO & LG(498)
        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)

    End Sub

    Private Sub upgradeF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed

        FormLoaded = False

    End Sub

    Private Sub txtUpg_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtUpg.KeyPress
        ' Only the serial box (index 0) is filtered; the name box accepts any key.
        Dim Index As Short = txtUpg.GetIndex(eventSender)
        Dim uChar As String

        Select Case Index
            Case 0
                ' Allows backspace, '-', digits and hex letters; a lowercase a to f is replaced by
                ' its uppercase form, and any other key is swallowed with a beep.
                uChar = VB.UCase(CStr(eventArgs.KeyChar))
                Select Case uChar
                    Case vbBack, "-" : ' OK
                    Case "0" To "9" : ' OK
                    Case "A" To "F" : ' OK
                        eventArgs.KeyChar = CChar(uChar)
                    Case Else : eventArgs.Handled = True : BeepZ()
                End Select
        End Select
    End Sub
End Class
