' Runs a device-programming session from a progress form. Shown reads the device list from Tag and
' the step checkboxes on progselF. It can first work through the modem numbers in selectF.lvX,
' dialing each one (DialAndProg), programming the devices behind it and hanging up, before calling
' Prog_TaggedDevices for the local list. Prog_TaggedDevices is a step machine over the global
' xdevice array: each step (D, L, K, C8, S1, S2, H, F) is gated by a progselF checkbox, prepares
' data, sends it through Send_DalbeVio to every entry still marked "ok" in one or more passes,
' then does follow-up work and picks the next step. The fields CancelRequest, ProgErr and
' ModemError carry the outcome to FormClosing, which shows the closing message, while UnloadMode
' decides whether a close is allowed at all.
Option Strict Off
Option Explicit On

Partial Friend Class progdevF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Gate for FormClosing. It starts as ulUser, so any close attempt before Shown finishes or
    ''' before Unload is called is cancelled; only ulCancel, ulOk and ulUnload let the form close.
    ''' </summary>
    Dim UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    ''' <summary>
    ''' Backing value for MousePointer; holds the last cursor code set (0, 11 or 13).
    ''' </summary>
    Dim FormMousePtr As Integer

    ''' <summary>
    ''' Set in Load and cleared in Disposed. Load ignores a second Load event, and Unload does
    ''' nothing while this is False.
    ''' </summary>
    Dim FormLoaded As Boolean

    ''' <summary>
    ''' Entry count for the global xdevice array, rewritten during a run: set by Get_TaggedDevices,
    ''' reduced to 1 for a handheld, reloaded in the H step, and possibly replaced by -1 before the
    ''' final "ZU" delete.
    ''' </summary>
    Dim TaggedDevices As Integer
    ''' <summary>
    ''' IsHandheld and IsModem are filled by Get_TaggedDevices and select the handheld or modem
    ''' branch of Prog_TaggedDevices.
    ''' </summary>
    Dim IsHandheld As Boolean
    Dim IsModem As Boolean
    ''' <summary>
    ''' ProgErr and CancelRequest are reset at the start of Prog_TaggedDevices and read at ExitProg
    ''' and in FormClosing. CancelRequest is also set by cmdEsc_Click, and when a device chooser or
    ''' the modem question ends the run.
    ''' </summary>
    Dim ProgErr As Boolean
    Dim CancelRequest As Boolean
    ''' <summary>
    ''' Reset only in Shown and set by Prog_ModemDevices when any modem fails; when set, its message
    ''' replaces FormClosing's normal one.
    ''' </summary>
    Dim ModemError As Boolean


    ''' <summary>
    ''' Public close path: sets the mode to ulUnload so FormClosing lets the close through; does
    ''' nothing when Load has not run or Disposed already cleared FormLoaded.
    ''' </summary>
    Public Sub Unload()
        If Not FormLoaded Then Exit Sub
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps classic cursor codes onto WinForms cursors: 0 gives Default, 11 WaitCursor, 13
    ''' AppStarting. The getter returns the stored code, not the current Me.Cursor.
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
                    ' Any other code raises run-time error 5. FormMousePtr is assigned before the
                    ' Select, so it already holds that code when the error is raised.
                    Err.Raise(5)
            End Select
        End Set
    End Property

    '
    'Modem
    '
    Private Function DialAndProg(ByVal ModemNr As Integer, ByVal Wait8s As Boolean) As Boolean
        'Parameter:
        '-Die Nummer des Modems, das geprogrammt werden soll
        Dim Result, xOK As Boolean
        ' DialAndProg returns True only after Prog_TaggedDevices has succeeded for this modem;
        ' every earlier GoTo leaves the default False. The hang-up send that follows does not
        ' change the result. Modem, filled by MODEM1.Prepare_Modem, supplies address, port, type,
        ' serial number and description to both Send_DalbeVio calls.
        Dim Modem As CONSTS.ModemType
        Dim Info As String

        ' Initialize runs before any exit path, so ErrExit can read Modem.RedoComm even when
        ' Prepare_Modem fails.
        Modem.Initialize()

        ' A CancelRequest left set by the previous modem's Prog_TaggedDevices, for example by a
        ' cancelled device chooser, is cleared here so the next modem still dials.
        CancelRequest = False
        Info = ""
        '
        If Not MODEM1.Prepare_Modem(Modem, ModemNr, True) Then GoTo ErrExit
        '
        lblProgdevInfo.Text = vbCrLf & using1S(LG(832), Modem.DeviceDesc) & "..." & vbCrLf & Modem.DialNumber
        lblProgdevInfo.Refresh()
        ' The bar counts seconds, because Timer1 adds 1 per 1000 ms tick. The maximum is 60 ticks,
        ' and the Wait8s term adds eight more for the extra eight-second wait, giving 68.
        pbProgdev.Value = 0
        pbProgdev.Maximum = 60 + CBoolToAbsI(Wait8s) * 8
        Timer1.Interval = 1000
        Timer1.Enabled = True
        '
        System.Windows.Forms.Application.DoEvents()
        ' Only modems after the first get this pause, because Prog_ModemDevices passes i > 1. A
        ' cancel during the wait skips both the connection and the hang-up, since no connection
        ' exists yet.
        If Wait8s Then
            dalbevio.WaitCancel(8000)
            If CancelRequest Then
                Timer1.Enabled = False
                GoTo ErrCancel
            End If
        End If
        ' First connection send, with command string "&" and step 0. Info receives the reply text,
        ' which is shown in the label once the send succeeds. A failed send goes to ErrExit
        ' without any hang-up attempt.
        xOK = Send_DalbeVio(Modem.xIP, Modem.xPort, Modem.DeviceTyp, Modem.DeviceSNumber, Modem.DeviceDesc, "&", 0, 0, False, Info)
        If Not xOK Then
            Timer1.Enabled = False
            GoTo ErrExit
        End If
        ' A cancel raised while the send was running is only noticed after it returns. A
        ' connection now exists, so the path jumps to HangUp rather than ErrExit.
        If CancelRequest Then
            Timer1.Enabled = False
            GoTo HangUp
        End If

        lblProgdevInfo.Text = Info
        lblProgdevInfo.Refresh()

        ' Settle time before programming: type "0B" waits 2000 ms and every other type 4000 ms.
        ' The timer bar stops here in both cases.
        If Modem.DeviceTyp = "0B" Then dalbevio.WaitCancel(2000) Else dalbevio.WaitCancel(4000)
        Timer1.Enabled = False
        If CancelRequest Then
            Timer1.Enabled = False
            GoTo HangUp
        End If

        ' The global flag is raised only around this call. Prog_TaggedDevices reads it together
        ' with modemconnectF_active to decide whether to copy the modem's IP data onto every
        ' device.
        ModemProgIsActive = True
        ' The modem number is the whole device list; for example, modem 7 gives "7". When
        ' Get_TaggedDevices reports it as a modem, the IsModem branch expands it to the devices
        ' behind it.
        Result = Prog_TaggedDevices(CStr(ModemNr))
        ModemProgIsActive = False
        ' A failed or cancelled programming run still hangs up but leaves the result False, which
        ' Prog_ModemDevices counts as a modem error.
        If Not Result Then GoTo HangUp
        '
        Dim Tbl, Where, Sql As String
        ' After success, the modem's row in quadalin.Devices gets DX_T2 set to the database's
        ' now(*). The update is skipped when ConnectAsQuadalin fails, and either way the result is
        ' unaffected.
        Tbl = "quadalin.Devices" : Where = "where DeviceNr=" & CStr(ModemNr)
        If ConnectAsQuadalin() Then
            Sql = "update " & Tbl & " set DX_T2=now(*) " & Where
            SQL_ExecUpdateStatement(Tbl, "", "", Sql, 0, xOK, "", -1, True)
        End If
        ' Runs even when ConnectAsQuadalin failed.
        DisconnectQuadalin()
        ' Set before falling through into HangUp, so a successful run still closes the connection;
        ' the hang-up outcome does not alter this value.
        DialAndProg = True

' Reached on success, on a programming failure and on a cancel after the connection was made. The
' bar restarts as a 60-tick countdown for the disconnect.
HangUp:
        lblProgdevInfo.Text = vbCrLf & using1S(LG(834), Modem.DeviceDesc) & "..."
        lblProgdevInfo.Refresh()
        pbProgdev.Value = 0
        pbProgdev.Maximum = 60
        Timer1.Interval = 1000
        Timer1.Enabled = True
        '
        System.Windows.Forms.Application.DoEvents()

        ' The whole form is disabled and Esc hidden while the disconnect send runs, so this step
        ' cannot be cancelled from the form; both are restored after the send.
        Me.Enabled = False
        cmdEsc.Visible = False
        System.Windows.Forms.Application.DoEvents()

        ' Disconnect send with command string "%". On success, the reply text, passed through
        ' RemoveDblCrLf, replaces the label.
        xOK = Send_DalbeVio(Modem.xIP, Modem.xPort, Modem.DeviceTyp, Modem.DeviceSNumber, Modem.DeviceDesc, "%", 0, 0, False, Info)

        If xOK Then
            lblProgdevInfo.Text = vbCrLf & RemoveDblCrLf(Info)
            lblProgdevInfo.Refresh()
            ' cmdEsc_Click may have set dalbevio.Cancel_Request during programming. It is cleared
            ' before the one-second WaitCancel instead of that wait starting with the Esc flag
            ' still raised.
            dalbevio.Cancel_Request = False
            dalbevio.WaitCancel(1000)
        End If

        Timer1.Enabled = False
        cmdEsc.Visible = True
        Me.Enabled = True

' Two labels share one spot: a cancel during the initial wait and a failure before or during the
' connection join the normal path here, which arrives by falling through after the hang-up.
ErrCancel:
ErrExit:
        lblProgdevInfo.Text = vbCrLf & ".........."
        lblProgdevInfo.Refresh()

        ' Runs on every exit path whenever Modem.RedoComm is set, independent of whether
        ' programming succeeded.
        If Modem.RedoComm Then Redo_Comm(Modem)
        pbProgdev.Value = 0


    End Function

    ''' <summary>
    ''' Dials each modem number listed in selectF.lvX, in order, and returns True for an empty list.
    ''' When a modem other than the last fails, the user is asked once. Yes stops all remaining
    ''' modems and returns False. No suppresses further questions, and later failures in the middle
    ''' then no longer affect the result. A failure on the last modem makes the result False.
    ''' ModemError records that any modem failed.
    ''' </summary>
    Private Function Prog_ModemDevices() As Boolean
        'Parameter-Keine
        Dim Asked As Boolean
        Dim ok As Boolean
        Dim i, ModemNr As Integer

        ok = True
        '
        'Tagged devices validieren
        With selectF.lvX
            If .ListItems.Count = 0 Then
                Prog_ModemDevices = True
                Exit Function
            End If
            '
            For i = 1 To .ListItems.Count
                ' ListItems is zero-based while i counts from 1, hence i - 1. valI turns the item
                ' text into the modem number handed to DialAndProg.
                ModemNr = valI(.ListItems(i - 1).Text)
                ' i > 1 adds the eight-second wait for every modem except the first.
                If Not DialAndProg(ModemNr, i > 1) Then
                    ModemError = True
                    If i < .ListItems.Count Then
                        If Not Asked Then
                            If MsgBox1(LG(831), vbQuestion + vbYesNo, "") = MsgBoxResult.Yes Then
                                CancelRequest = True
                                ok = False
                                Exit For
                            Else
                                Asked = True
                            End If
                        End If
                    Else
                        ok = False
                    End If
                End If
            Next i
            ' The list is also cleared after a Yes answer breaks out early, so modems not yet
            ' dialed are dropped as well.
            .Clear(False)
        End With
        Prog_ModemDevices = ok
    End Function

    ''' <summary>
    ''' Decides whether any device is still usable after a step. It returns True when at least one
    ''' entry 1..TaggedDevices is "ok" or "done", and turns each "done" back into "ok" so devices
    ''' that finished early in the F passes take part in the next step. Example: states done, error,
    ''' ok give True, and the first becomes ok; all error, or TaggedDevices 0, give False. When
    ''' DbError is True the loop is skipped and the result stays False.
    ''' </summary>
    Private Function Check_Device_Ok(ByVal DbError As Boolean) As Boolean
        Dim i As Integer
        '
        If Not DbError Then
            '
            Check_Device_Ok = False
            '
            For i = 1 To TaggedDevices
                Select Case xdevice(i).DeviceTypDesc
                    Case "done" : xdevice(i).DeviceTypDesc = "ok" : Check_Device_Ok = True
                    Case "ok" : Check_Device_Ok = True
                End Select
            Next i
            Exit Function
        End If
        '
    End Function

    ''' <summary>
    ''' Main programming routine. It loads the devices for DeviceList into xdevice, narrows or
    ''' replaces that list for modems and handhelds, runs the step loop, and commits or rolls back
    ''' the database work at ExitProg. Every later exit goes through ExitProg; only the DbError and
    ''' empty-list checks right after Get_TaggedDevices return False directly. The result is True
    ''' only when ExitProg finds no DbError, no failed commit, and none of CancelRequest, ProgErr or
    ''' ModemCancel.
    ''' </summary>
    Private Function Prog_TaggedDevices(ByVal DeviceList As String) As Boolean
        'Parameter:
        '- Komma-separierte Liste mit den anzuzeigenden Devices (für Modems und Handheld-Ersatz)
        'Return:
        'True: Programmierung war komplett bzw. ohne Fehler
        Dim StepNr, ProcessCount As Integer
        Dim MatchCode, ChooseText As String
        Dim Step2Modus As String
        Dim DeleteCmd As Boolean
        Dim LastIndex As Integer
        Dim DbError As Boolean
        Dim AreaProg, ZuoSelected, DoStep As Boolean
        Dim LastDevice, DevCount As Integer
        Dim Stamm_Cancel, Info_Cancel As Boolean
        Dim FTagAnz As Integer
        Dim Device As CONSTS.DeviceType
        Dim AreaDevCount As Integer
        Dim i, j, OkDevices As Integer
        Dim PDA16, Regi00 As Boolean
        Dim StepCount, DevKeyCount As Integer
        Dim InfoX As String
        Dim IgnoreRS232 As Boolean
        Dim TotalSteps, MaxNormArea As Integer
        Dim Msg As String
        Dim ProgOk As Boolean
        Dim OldPerc, NewPerc As Integer
        Dim Info2 As String
        Dim Step2OkDev As Boolean
        Dim ProgVersion2, OkSteps, DelProgCount As Integer
        Dim ModemCancel, HhDummy, ModemDummy As Boolean
        Dim cntZuodev, MaxSteps As Integer
        Dim ScrMap, LoginMode, PDAstr As String

        Device.Initialize()

        ' Both flags are reset per call because DialAndProg calls this once per modem, and the
        ' fields survive between calls.
        CancelRequest = False
        ProgErr = False

        Dim AreaDevices As String = ""
        Step2Modus = "" : InfoX = "" : Info2 = ""
        '
        'Programmierung vorbereiten
        TaggedDevices = 0
        ' Fills xdevice(1..TaggedDevices) and sets IsHandheld, IsModem and DbError. The final
        ' False differs from the True used when the H step reloads the area devices.
        Get_TaggedDevices(DeviceList, TaggedDevices, IsHandheld, IsModem, DbError, False)

        If DbError Then Exit Function
        ' An empty selection shows a message and returns False without reaching ExitProg.
        If TaggedDevices = 0 Then
            MsgBox1(LG(609), vbInformation, "")
            Exit Function
        End If

        ' For a modem, xdevice(1) is the modem itself. Get_ZuodevDevicesOrAreas replaces the list
        ' with the entries for that device, and the user picks from them in ChooseDevices_lv. A
        ' non-zero result continues at ExecProg, skipping the IP copy below; zero counts as a
        ' cancel.
        If IsModem Then
            Device = xdevice(1)
            Get_ZuodevDevicesOrAreas(False, Device, 0, TaggedDevices, DbError)
            If DbError Or TaggedDevices = 0 Then GoTo ExitProg
            '
            MatchCode = LG(322)
            ChooseText = using1S(LG(612), Device.DeviceDesc)
            If ChooseDevices_lv(TaggedDevices, 6110, MatchCode, ChooseText, -1, 0, True) <> 0 Then GoTo ExecProg
            CancelRequest = True
            GoTo ExitProg
        End If
        '
        If Not IsHandheld AndAlso (ModemProgIsActive And modemconnectF_active) Then
            modemconnectF.Get_Modem_IP_Data(Device.IP_Adresse, Device.IP_Port)
            For i = 1 To TaggedDevices
                xdevice(i).IP_Adresse = Device.IP_Adresse
                xdevice(i).IP_Port = Device.IP_Port
            Next i
        End If

ExecProg:
        ' ScrMap is the device summary text placed above each status message. It is rebuilt after
        ' DeviceTypDesc values change so the label follows the device states.
        ScrMap = Build_xxDev(TaggedDevices)

        ' A handheld is programmed as a single target. Its own record goes to
        ' dalbevio.Set_HandheldDevice with type and serial number parsed from hex, and the devices
        ' whose data it receives are collected separately in AreaDevices.
        If IsHandheld Then
            'Handheld-Ersatz behandeln
            '
            Device = xdevice(1)
            'DalbeVio-vorbereiten
            dalbevio.Set_HandheldDevice(valHexStrB(Device.DeviceTyp.Value), valHexStrI(Device.DeviceSNr.Value))
            '
            Regi00 = Device.DeviceTyp.Value = "06" Or Device.DeviceTyp.Value = "07"
            ' Regi00 covers type codes "06" and "07", PDA16 covers "08" and "09"; both flags
            ' choose limits, checks and pass counts further down.
            PDA16 = Device.DeviceTyp.Value = "08" Or Device.DeviceTyp.Value = "09"

            ' Checkbox 5 drives the assignment part for handhelds; without it, the handheld path
            ' skips the version query and the area selection.
            ZuoSelected = progselF.chkSelect(5).CheckState = System.Windows.Forms.CheckState.Checked
            '
            If ZuoSelected Then
                If Regi00 Then
                    ' Regi00 handhelds are not queried; their version is taken as 28, which passes
                    ' the "< 28" check below without a warning.
                    ProgVersion2 = 28
                Else
                    InfoX = LG(1066) & ".........."
                    SetLabelCaption(lblProgdevInfo, ScrMap & InfoX)
                    ' The version is read from the handheld itself. ModemCancel reports a cancel
                    ' during that read and ends the run through ExitProg, where it counts as a
                    ' cancel. The value is kept in Device.ProgFlag.
                    ProgVersion2 = Get_HandheldVersion2(Device, ModemCancel)
                    If ModemCancel Then GoTo ExitProg
                    SetLabelCaption(lblProgdevInfo, vbCrLf & "..........")
                    Device.ProgFlag = ProgVersion2
                End If
                '
                MatchCode = LG(322)
                If USE_AREA_ZUO Then
                    If Not PDA16 Then
                        ' Under USE_AREA_ZUO a low version only warns: non-PDA handhelds below 28
                        ' and PDA16 handhelds below 32. Programming continues in both cases.
                        If ProgVersion2 < 28 Then
                            Msg = ScrMap & vbCrLf
                            Msg &= using2S(LG(1070), "2", "8") & vbCrLf
                            Msg &= LG(1071)
                            MsgBox1(Msg, MsgBoxStyle.Exclamation, "")
                        End If
                    ElseIf ProgVersion2 < 32 Then
                        ' PDAstr splits the two-digit version into a dotted form; for example, 31
                        ' gives "3" & "." & "1" = "3.1".
                        PDAstr = Mid(ProgVersion2, 1, 1) & "." & Mid(ProgVersion2, 2, 1)
                        Msg = ScrMap & vbCrLf
                        Msg &= using1S(LG(1435), PDAstr) & vbCrLf
                        Msg &= using2I(LG(1436), 3, 2) & Space(16) & vbCrLf & vbCrLf
                        Msg &= LG(1437)
                        MsgBox1(Msg, MsgBoxStyle.Information, "")
                    End If
                    '
                    If Regi00 Then
                        ' Upper limit for the number of area devices: 200 for Regi00 and PDA16
                        ' handhelds, 125 for the others.
                        MaxNormArea = 200
                    ElseIf PDA16 Then
                        MaxNormArea = 200
                    Else
                        MaxNormArea = 125
                    End If
                    '
                    'Area-Devices abrufen
                    SetLabelCaption(lblProgdevInfo, vbCrLf & LG(1032) & " ..........")
CalcArDevices:
                    ' SelectAreaDevices fills AreaDevices and returns how many devices were
                    ' chosen. A DbError or a count of 0 ends the run through ExitProg.
                    OkDevices = SelectAreaDevices(Device, MatchCode, AreaDevices, TaggedDevices, DbError)
                    If DbError Or OkDevices = 0 Then GoTo ExitProg
                    ' Too many devices: the message shows the count and the limit, and the
                    ' selection is repeated from CalcArDevices until the count fits or reaches 0.
                    If OkDevices > MaxNormArea Then
                        Msg = LG(955) & vbCrLf
                        Msg &= using1I(LG(954), OkDevices) & vbCrLf & vbCrLf
                        Msg &= using1I(LG(1069), MaxNormArea)
                        MsgBox1(Msg, MsgBoxStyle.Exclamation, "")
                        GoTo CalcArDevices
                    End If

                    SetLabelCaption(lblProgdevInfo, vbCrLf & "..........")
                ElseIf NEW_STANDARD_PROG Then
                    '
                    AreaProg = ProgVersion2 >= 28 Or PDA16
                    Get_ZuodevDevicesOrAreas(False, Device, 0, TaggedDevices, DbError)
                    If DbError Then GoTo ExitProg
                    '
                    If TaggedDevices = 0 Then
                        MsgBox1(ScrMap & LG(369), vbInformation, "")
                        GoTo ExitProg
                    End If
                    If AreaProg Then
                        ChooseText = using1S(LG(612), Device.DeviceDesc)
                        If ChooseDevices_lv(TaggedDevices, 6110, MatchCode, ChooseText, -1, 0, True) = 0 Then GoTo ExitProg
                    End If
                    'Liste der ausgewählten Devices aufbauen
                    For i = 1 To TaggedDevices
                        If xdevice(i).DeviceTypDesc = "ok" Then
                            If AreaDevices = "" Then
                                AreaDevices = CStr(xdevice(i).DeviceNr)
                            Else
                                AreaDevices = AreaDevices & "," & CStr(xdevice(i).DeviceNr)
                            End If
                        End If
                    Next i
                    ' AreaDevCount keeps the size of the full loaded list, not the number marked
                    ' ok. The end of the run compares it with the count of devices programmed
                    ' successfully.
                    AreaDevCount = TaggedDevices
                End If
            End If

            ' From here the handheld is the only entry: xdevice(1) gets Device, including
            ' ProgFlag, and TaggedDevices becomes 1 until the H step reloads the area devices.
            xdevice(1) = Device
            TaggedDevices = 1
        End If

        ProgOk = True
        '
        MousePointer = 13
        '
        If IsHandheld AndAlso progselF.chkSelect(5).CheckState = System.Windows.Forms.CheckState.Checked Then
            ' With assignment selected, checkboxes 3 and 4 are forced on so their steps run.
            ' Stamm_Cancel and Info_Cancel remember that the user had them off; this switches the
            ' status texts and is passed on to Prepare_DeviceDesc and Prepare_TrspndrDesc. The
            ' checkboxes are not set back in this method.
            If progselF.chkSelect(3).CheckState = System.Windows.Forms.CheckState.Unchecked Then Stamm_Cancel = True : progselF.chkSelect(3).CheckState = System.Windows.Forms.CheckState.Checked
            If progselF.chkSelect(4).CheckState = System.Windows.Forms.CheckState.Unchecked Then Info_Cancel = True : progselF.chkSelect(4).CheckState = System.Windows.Forms.CheckState.Checked
        End If

        ' Choosing the first step: checkbox 6 starts at D and also sets Step2OkDev for the H step.
        ' Otherwise checkbox 5 starts at C8 or S1 for handhelds and at H for other devices. Shown
        ' returns early unless checkbox 5 or 6 is checked, so on that path one of these branches
        ' applies.
        If progselF.chkSelect(6).CheckState = System.Windows.Forms.CheckState.Checked Then
            Step2OkDev = True
            DelProgCount = 1
            Step2Modus = "D"
        ElseIf progselF.chkSelect(5).CheckState = System.Windows.Forms.CheckState.Checked Then
            If IsHandheld Then
                If USE_AREA_ZUO Or NEW_STANDARD_PROG Then
                    DelProgCount = 6
                    Step2Modus = "C8"
                Else
                    DelProgCount = 4
                    Step2Modus = "S1"
                End If
            Else
                DelProgCount = 6
                Step2Modus = "H"
            End If
        End If

        ' Step machine: each round runs the step named by Step2Modus if checkbox DelProgCount - 1
        ' is checked. The transition block at the bottom then does the step's follow-up work and
        ' picks the next step. Order from D: D, L, K, then C8 for area handhelds or S1, then S2,
        ' H, F; C8 leads to S1 for handhelds. After F, or any other value, the Else branch leaves
        ' the loop.
        Do
            ' Mapping: D uses checkbox 0, L 1, K 2, S1 3 and S2 4; C8, H and F all use checkbox 5,
            ' so those three run together or not at all.
            DoStep = (progselF.chkSelect(DelProgCount - 1).CheckState = System.Windows.Forms.CheckState.Checked)

            If Not DoStep Then
                ' A skipped step sends nothing, but the transition block below still runs its
                ' follow-up work, such as the logouts after D or the per-type configuration after
                ' L.
                OkSteps = 0
            Else
                pbProgdev.Value = 0
                pause(100)

                Select Case Step2Modus
                    Case "D"
                        'Sommerzeit
                        InfoX = LG(353) & vbCrLf & LG(611)
                        SetLabelCaption(lblProgdevInfo, ScrMap & InfoX)
                        ' D sends one pass when Prepare_Sommerzeit returns True and none
                        ' otherwise.
                        If Prepare_Sommerzeit() Then OkSteps = 1 Else OkSteps = 0

                    Case "L"
                        'Zeitzonen
                        InfoX = LG(354) & vbCrLf & LG(611)
                        SetLabelCaption(lblProgdevInfo, ScrMap & InfoX)
                        Prepare_Zeitzonen(IsHandheld, OkSteps)

                    Case "K"
                        'Feiertage
                        InfoX = LG(355) & vbCrLf & LG(611)
                        SetLabelCaption(lblProgdevInfo, ScrMap & InfoX)
                        ' Handhelds prepare one holiday calendar here; other devices call
                        ' Prepare_Feiertage per device inside the pass loop. Either way K sends
                        ' one pass.
                        If IsHandheld Then Prepare_Feiertage(Device.FTagKalenderNr, FTagAnz)
                        OkSteps = 1

                    Case "S1"
                        'Devicebeschriftungen
                        If Stamm_Cancel Then LoginMode = LG(67) Else LoginMode = LG(336)
                        InfoX = LoginMode & " .........." & vbCrLf & LG(611)
                        SetLabelCaption(lblProgdevInfo, ScrMap & InfoX)
                        '
                        If USE_AREA_ZUO Or NEW_STANDARD_PROG Then
                            ' Area modes prepare descriptions for the whole AreaDevices list; the
                            ' other handheld path passes only the handheld's own number, with True
                            ' as the second argument.
                            Prepare_DeviceDesc(AreaDevices, False, Stamm_Cancel, PDA16, OkSteps)
                        Else
                            Prepare_DeviceDesc(CStr(Device.DeviceNr), True, Stamm_Cancel, PDA16, OkSteps)
                        End If

                    Case "S2"
                        If Info_Cancel Then LoginMode = LG(1008) Else LoginMode = LG(337)
                        InfoX = LoginMode & " .........." & vbCrLf & LG(611)
                        SetLabelCaption(lblProgdevInfo, ScrMap & InfoX)
                        '
                        MousePointer = 11
                        ' Esc is disabled while Prepare_TrspndrDesc runs under the wait cursor, so
                        ' this preparation cannot be interrupted. A failure leaves via ExitProg
                        ' with ProgErr set, before the cursor and Esc are restored.
                        cmdEsc.Enabled = False
                        System.Windows.Forms.Application.DoEvents()
                        If USE_AREA_ZUO Or NEW_STANDARD_PROG Then
                            If Not Prepare_TrspndrDesc(Device.DeviceNr, Device.DeviceDesc, AreaDevices, 0, Info_Cancel, OkSteps) Then
                                ProgErr = True
                                GoTo ExitProg
                            End If
                        Else
                            If Not Prepare_TrspndrDesc(Device.DeviceNr, Device.DeviceDesc, "", 0, Info_Cancel, OkSteps) Then
                                ProgErr = True
                                GoTo ExitProg
                            End If
                        End If
                        '
                        MousePointer = 13
                        cmdEsc.Enabled = True
                        xSetFocus(cmdEsc, False)
                        System.Windows.Forms.Application.DoEvents()

                    Case "C8"
                        If Info_Cancel Then
                            LoginMode = LG(613)
                        Else
                            LoginMode = LG(243)
                        End If
                        If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then LoginMode = Format2(LoginMode, LG(1371))

                        InfoX = LoginMode & " .........." & vbCrLf & LG(611)
                        SetLabelCaption(lblProgdevInfo, ScrMap & InfoX)
                        ' C8 writes a single value into the device memory. The address is set to
                        ' 1, and the buffer holds "02" with two passes for types 04, 05, 08 and
                        ' 09, otherwise "01" with one pass. The second pass changes the buffer
                        ' inside the send loop.
                        dalbevio.Set_EpromAddr(1, -1)
                        'SP1-Devices beginnen mit Kopfdaten d.h. mit Adr=2
                        If Device.DeviceTyp.Value = "04" Or Device.DeviceTyp.Value = "05" _
                            Or Device.DeviceTyp.Value = "08" Or Device.DeviceTyp.Value = "09" Then
                            dalbevio.Set_EpromHexBuf("02")
                            OkSteps = 2
                        Else
                            dalbevio.Set_EpromHexBuf("01")
                            OkSteps = 1
                        End If

                    Case "H"
                        SetLabelCaption(lblProgdevInfo, vbCrLf & "..........")
                        '
                        If IsHandheld Then
                            If USE_AREA_ZUO Or NEW_STANDARD_PROG Then
                                ' Area handhelds: xdevice is reloaded from AreaDevices, so
                                ' TaggedDevices goes from 1 to the list size. The later steps and
                                ' the final handheldF list then work on those devices, and H
                                ' itself sends nothing.
                                TaggedDevices = 0
                                Get_TaggedDevices(AreaDevices, TaggedDevices, HhDummy, ModemDummy, DbError, True)
                                If DbError Then GoTo ExitProg
                                OkSteps = 0
                            Else
                                'u.U. neuen Speicher anmelden
                                Get_ZuodevDevicesOrAreas(False, Device, 0, TaggedDevices, DbError)
                                If DbError Then GoTo ExitProg
                                '
                                If TaggedDevices = 0 Then
                                    ' Setting Step2Modus to F here, with OkSteps 0, makes the
                                    ' transition block take its Else branch and leave the loop.
                                    ' The F step therefore does not run when no device is assigned
                                    ' or the chooser is cancelled.
                                    Step2Modus = "F"
                                    OkSteps = 0
                                Else
                                    MatchCode = LG(322)
                                    ChooseText = using1S(LG(612), Device.DeviceDesc)
                                    If ChooseDevices_lv(TaggedDevices, 6110, MatchCode, ChooseText, -1, 0, True) = 0 Then
                                        Step2Modus = "F"
                                        OkSteps = 0
                                    Else
                                        OkSteps = 1
                                    End If
                                End If
                            End If
                            '
                            If Step2OkDev Then
                                ' Step2OkDev comes from checkbox 6. After each Config call,
                                ' Check_Device_Ok must still find a usable device; if none is
                                ' left, the run fails with ProgErr.
                                If IsHandheld Then Config_PDA_SPSData(Device, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                If CancelRequest Then GoTo ExitProg
                                If Not Check_Device_Ok(DbError) Then
                                    ProgErr = True
                                    GoTo ExitProg
                                End If
                            End If
                            '
                            If IsHandheld Then Config_PDA_BUTData(Device, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                            If CancelRequest Then GoTo ExitProg
                            If Not Check_Device_Ok(DbError) Then
                                ProgErr = True
                                GoTo ExitProg
                            End If
                        Else
                            ' Non-handheld devices are logged out here unless the D follow-up
                            ' already did so and set IgnoreRS232, so a run that began with D skips
                            ' this second round.
                            If Not IgnoreRS232 Then
                                For i = 1 To TaggedDevices
                                    If xdevice(i).DeviceTypDesc = "ok" Then
                                        Send_Logout(i, TaggedDevices, lblProgdevInfo, pbProgdev)
                                        If CancelRequest Then Exit For
                                    End If
                                Next i
                                If CancelRequest Then GoTo ExitProg
                                If Not Check_Device_Ok(DbError) Then
                                    ProgErr = True
                                    GoTo ExitProg
                                End If
                                IgnoreRS232 = True
                            End If

                            ' Non-handheld H sends one pass, with Step2Modus "H", to every "ok"
                            ' device.
                            OkSteps = 1
                        End If

                        If OkSteps = 1 Then
                            LoginMode = LG(613)
                            If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then LoginMode = Format2(LoginMode, LG(1371))
                            InfoX = LoginMode & " .........." & vbCrLf & LG(611)
                            SetLabelCaption(lblProgdevInfo, ScrMap & InfoX)
                        End If

                    Case "F"
                        ' F with no devices sends nothing. Otherwise OkSteps ends up as the
                        ' largest pass count any ok device needs, and at least 1.
                        If TaggedDevices = 0 Then
                            OkSteps = 0
                        Else
                            If IsHandheld Then
                                LoginMode = LG(614)
                            Else
                                LoginMode = LG(615)
                            End If
                            If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then LoginMode = Format2(LoginMode, LG(1371))

                            InfoX = LoginMode & " .........." & vbCrLf & LG(611)
                            SetLabelCaption(lblProgdevInfo, ScrMap & InfoX)

                            OkSteps = 0
                            pbProgdev.Value = 0
                            pbProgdev.Maximum = 100
                            OldPerc = 0
                            pause(100)

                            dalbevio.DeviceCount = TaggedDevices
                            ' KeyCount is Get_Count's result for quadalin.Stamms, called with
                            ' MAX_PERSON, plus 10. A database error here ends the run with a
                            ' rollback at ExitProg.
                            dalbevio.KeyCount = Get_Count("quadalin.Stamms", "", MAX_PERSON, DbError) + 10
                            If DbError Then GoTo ExitProg

                            For i = 1 To TaggedDevices
                                If xdevice(i).DeviceTypDesc = "ok" Then
                                    ' Each ok device leaves its needed pass count in StepNr, and
                                    ' OkSteps keeps the maximum over all devices.
                                    Prepare_DeviceTransponder(PDA16, i, xdevice(i).DeviceNr, 0, StepNr)
                                    If OkSteps < StepNr Then OkSteps = StepNr
                                End If
                                ' Integer division keeps the bar in whole percent; for example,
                                ' three devices give 33, 66 and 100.
                                NewPerc = i * 100 \ TaggedDevices
                                If NewPerc <> OldPerc Then
                                    OldPerc = NewPerc
                                    If OldPerc <= pbProgdev.Maximum Then
                                        pbProgdev.Value = OldPerc
                                        System.Windows.Forms.Application.DoEvents()
                                    End If
                                End If
                                ' A cancel during this preparation leaves before any F data is
                                ' sent.
                                If CancelRequest Then GoTo ExitProg
                            Next i
                            If OkSteps = 0 Then OkSteps = 1
                        End If
                End Select

                ' Pass section: TotalSteps = ok devices x OkSteps, e.g. 4 devices x 3 passes = 12.
                ' ProcessCount counts sends, and the bar shows ProcessCount * 100 \ TotalSteps.
                If OkSteps <> 0 Then
                    pbProgdev.Value = 0
                    pbProgdev.Maximum = 100
                    OldPerc = 0
                    ProcessCount = 0
                    TotalSteps = Get_Ok_Devices(TaggedDevices) * OkSteps
                    '
                    xTimer3(800, 1)
                    ' xTimer3 was started with (800, 1) just above. After the passes, the code
                    ' polls xTimer3(0, 2) until it returns True, and only then checks the devices.
                    StepNr = 0

                    ' Runs at least once and repeats while StepNr < OkSteps, so OkSteps = 3 gives
                    ' passes 1, 2 and 3.
                    Do
                        StepNr += 1
                        DoStep = False
                        cntZuodev = 0

                        ' Handhelds skip this first round: one connection serves all entries, so
                        ' only the second round below sends. Other devices get a first send here,
                        ' with 1 as the eighth argument, and a second send after Do_WaitData.
                        If IsHandheld Then
                            DoStep = True
                        Else
                            For i = 1 To TaggedDevices
                                If xdevice(i).DeviceTypDesc = "ok" Then
                                    If Step2Modus = "K" Then
                                        Select Case xdevice(i).DeviceTyp.Value
                                            Case "11", "12", "13", "14"
                                                Prepare_Feiertage(xdevice(i).FTagKalenderNr, FTagAnz)
                                        End Select
                                    ElseIf Step2Modus = "F" Then
                                        dalbevio.KeyDevice = i
                                        DevKeyCount = dalbevio.DeviceKeyCount
                                        '
                                        Select Case xdevice(i).DeviceTyp.Value
                                            Case "15" : MaxSteps = 5
                                            Case "16" : MaxSteps = 10
                                            Case "20", "21", "22" : MaxSteps = 5
                                            Case "32", "34", "36", "3E", "3F" : MaxSteps = 5
                                            Case "3C" : MaxSteps = 20
                                            Case "40", "41", "42", "49", "4B", "4D", "4F" : MaxSteps = 5
                                            Case Else : MaxSteps = 10
                                        End Select
                                        '
                                        StepCount = DevKeyCount \ MaxSteps + CBoolToAbsI(DevKeyCount Mod MaxSteps <> 0)
                                        ' A device whose passes are used up is marked done and
                                        ' skipped in later passes; Check_Device_Ok turns it back
                                        ' to ok after the step. The remaining OkSteps - StepNr
                                        ' units are added to ProcessCount so the bar still moves
                                        ' on; for example, OkSteps 6 at StepNr 4 adds 2.
                                        If StepCount < StepNr Then
                                            If StepNr < OkSteps Then
                                                ProcessCount += OkSteps - StepNr
                                                NewPerc = ProcessCount * 100 \ TotalSteps
                                                If NewPerc <> OldPerc Then
                                                    OldPerc = NewPerc
                                                    If OldPerc <= pbProgdev.Maximum Then pbProgdev.Value = OldPerc
                                                End If
                                            End If
                                            xdevice(i).DeviceTypDesc = "done"
                                            ScrMap = Build_xxDev(TaggedDevices)
                                            SetLabelCaption(lblProgdevInfo, ScrMap & InfoX)
                                            System.Windows.Forms.Application.DoEvents()
                                            Continue For
                                        End If
                                    End If

                                    ' Reaching here means the device takes part in this pass,
                                    ' counting one unit of progress per send.
                                    DoStep = True
                                    ProcessCount += 1
                                    NewPerc = ProcessCount * 100 \ TotalSteps
                                    If NewPerc <> OldPerc Then
                                        OldPerc = NewPerc
                                        If OldPerc <= pbProgdev.Maximum Then pbProgdev.Value = OldPerc
                                    End If
                                    'Send Daten an Device
                                    ProgOk = Send_DalbeVio( _
                                       xdevice(i).IP_Adresse, _
                                       xdevice(i).IP_Port, _
                                       xdevice(i).DeviceTyp.Value, _
                                       xdevice(i).DeviceSNr.Value, _
                                       xdevice(i).DeviceDesc, _
                                       Step2Modus, _
                                       StepNr, _
                                       1, _
                                       IsHandheld, _
                                       Info2)

                                    ' cntZuodev remembers the last index that accepted the send,
                                    ' for Do_WaitData. IPDeviceIncluded becomes True once any
                                    ' successful device has an IP address and is not reset in this
                                    ' method.
                                    If ProgOk Then
                                        cntZuodev = i
                                        xdevice(i).Step1Done = True
                                        If Not IPDeviceIncluded Then IPDeviceIncluded = xdevice(i).IP_Adresse <> ""
                                    End If
                                    If CancelRequest Then GoTo ExitProg
                                    ' A failed device is marked error and drops out of later
                                    ' passes and steps; the other devices continue.
                                    If Not ProgOk Then
                                        ProgErr = True
                                        xdevice(i).DeviceTypDesc = "error"
                                        ScrMap = Build_xxDev(TaggedDevices)
                                        SetLabelCaption(lblProgdevInfo, ScrMap & InfoX)
                                        System.Windows.Forms.Application.DoEvents()
                                    End If
                                End If
                            Next i
                        End If

                        If DoStep Then
                            ' For non-handhelds, Do_WaitData runs between the two rounds with the
                            ' step code and the last accepting index.
                            If Not IsHandheld Then Do_WaitData(Step2Modus, cntZuodev)
                            '
                            For i = 1 To TaggedDevices
                                If xdevice(i).DeviceTypDesc = "ok" Then
                                    ' Handheld F: each assigned device gets its own status line
                                    ' from LeserName. Its pass count uses a second MaxSteps table:
                                    ' 20 for the listed types, and for other types 20 with PDA16
                                    ' or 10 without.
                                    If IsHandheld Then
                                        ProcessCount += 1
                                        NewPerc = ProcessCount * 100 \ TotalSteps
                                        If NewPerc <> OldPerc Then
                                            OldPerc = NewPerc
                                            If OldPerc <= pbProgdev.Maximum Then pbProgdev.Value = OldPerc
                                        End If
                                        '
                                        If Step2Modus = "F" Then
                                            ScrMap = LeserName(xdevice(i).DeviceNr, xdevice(i).LeserNr, xdevice(i).DeviceDesc, xdevice(i).DeviceTyp.Value) & vbCrLf
                                            InfoX = LG(615) & " .........."
                                            SetLabelCaption(lblProgdevInfo, ScrMap & InfoX)
                                            System.Windows.Forms.Application.DoEvents()

                                            dalbevio.KeyDevice = i
                                            DevKeyCount = dalbevio.DeviceKeyCount
                                            '
                                            Select Case xdevice(i).DeviceTyp.Value
                                                Case "15" : MaxSteps = 20
                                                Case "16" : MaxSteps = 20
                                                Case "20", "21", "22" : MaxSteps = 20
                                                Case "32", "34", "36" : MaxSteps = 20
                                                Case "40", "41", "42", "49", "4B", "4D", "4F" : MaxSteps = 20
                                                Case Else
                                                    If PDA16 Then MaxSteps = 20 Else MaxSteps = 10
                                            End Select
                                            '
                                            StepCount = DevKeyCount \ MaxSteps + CBoolToAbsI(DevKeyCount Mod MaxSteps <> 0)
                                            If StepCount < StepNr Then
                                                If StepNr < OkSteps Then
                                                    ProcessCount += OkSteps - StepNr
                                                    NewPerc = ProcessCount * 100 \ TotalSteps
                                                    If NewPerc <> OldPerc Then
                                                        OldPerc = NewPerc
                                                        If OldPerc <= pbProgdev.Maximum Then pbProgdev.Value = OldPerc
                                                    End If
                                                End If
                                                xdevice(i).DeviceTypDesc = "done"
                                                Continue For
                                            End If
                                        End If
                                        '
                                        LastIndex = 0
                                    Else
                                        If Step2Modus = "K" Then
                                            Select Case xdevice(i).DeviceTyp.Value
                                                Case "15", "16", "18", _
                                                "20", "21", "22", "32", "34", "36", "3C", "3E", "3F", "40", "41", "42", "49", "4B", "4D", "4F"
                                                    Prepare_Feiertage(xdevice(i).FTagKalenderNr, FTagAnz)
                                            End Select
                                        ElseIf Step2Modus = "F" Then
                                            dalbevio.KeyDevice = i
                                        End If
                                        ' LastIndex is 0 for handheld sends and 2 for this second
                                        ' round of other devices; the first round passed 1 in the
                                        ' same position.
                                        LastIndex = 2
                                    End If
                                    '
                                    If Step2Modus = "C8" And StepNr = 2 Then
                                        ' Second C8 pass: types 04, 05, 08 and 09, the ones given
                                        ' two passes, switch the buffer from "02" to "01" before
                                        ' sending.
                                        If Device.DeviceTyp.Value = "04" Or Device.DeviceTyp.Value = "05" Or Device.DeviceTyp.Value = "08" Or Device.DeviceTyp.Value = "09" Then
                                            dalbevio.Set_EpromHexBuf("01")
                                        Else
                                            dalbevio.Set_EpromHexBuf("04")
                                        End If
                                    End If
                                    '
                                    If IsHandheld Then ' schreibt für jedes Device
                                        ' Handheld sends go through the handheld's own address and
                                        ' port but carry each assigned device's type, serial
                                        ' number and description.
                                        ProgOk = Send_DalbeVio(Device.IP_Adresse, Device.IP_Port, xdevice(i).DeviceTyp.Value, xdevice(i).DeviceSNr.Value, xdevice(i).DeviceDesc, Step2Modus, StepNr, LastIndex, IsHandheld, Info2)
                                    Else
                                        ProgOk = Send_DalbeVio(xdevice(i).IP_Adresse, xdevice(i).IP_Port, xdevice(i).DeviceTyp.Value, xdevice(i).DeviceSNr.Value, xdevice(i).DeviceDesc, Step2Modus, StepNr, LastIndex, IsHandheld, Info2)
                                    End If
                                    ' After Esc, the F step does not abort at once when the send
                                    ' succeeded or the target is a handheld. StepNr is set to
                                    ' OkSteps so the pass loop stops after this round, and the
                                    ' still-set CancelRequest is handled later. Other steps, and a
                                    ' failed non-handheld send, leave through ExitProg
                                    ' immediately.
                                    If CancelRequest Then
                                        If ProgOk Or IsHandheld Then 'Devicewechsel
                                            If Step2Modus = "F" Then
                                                StepNr = OkSteps
                                            Else
                                                GoTo ExitProg
                                            End If
                                        Else
                                            GoTo ExitProg
                                        End If
                                    End If
                                    '
                                    If Not ProgOk Then
                                        ProgErr = True
                                        ' A handheld failure marks every entry as error because
                                        ' they all share the one connection; for other devices
                                        ' only the failing entry is marked.
                                        If IsHandheld Then
                                            For j = 1 To TaggedDevices
                                                xdevice(j).DeviceTypDesc = "error"
                                            Next j
                                        Else
                                            xdevice(i).DeviceTypDesc = "error"
                                            ScrMap = Build_xxDev(TaggedDevices)
                                            SetLabelCaption(lblProgdevInfo, ScrMap & InfoX)
                                            System.Windows.Forms.Application.DoEvents()
                                        End If
                                    End If
                                End If
                            Next i
                        End If
                    Loop While StepNr < OkSteps

                    'warten auf Abschluss
                    Do While Not xTimer3(0, 2)
                        DoEvents(True)
                    Loop

                    ' After all passes, at least one device must be ok or done; otherwise the step
                    ' fails with ProgErr.
                    If Not Check_Device_Ok(DbError) Then
                        ProgErr = True
                        GoTo ExitProg
                    End If
                End If
            End If

            ' ProgOk holds the result of the most recent send, so a failure on the last device
            ' sent ends the run here even when earlier devices succeeded.
            If Not ProgOk Then
                ProgErr = True
                GoTo ExitProg
            End If

            ' Follow-up after D: the holiday counter is reset, each ok device is logged out, and
            ' IgnoreRS232 is set so H does not repeat the logouts.
            If Step2Modus = "D" Then
                '
                dalbevio.FTagCount = 0
                '
                For i = 1 To TaggedDevices
                    If xdevice(i).DeviceTypDesc = "ok" Then
                        Send_Logout(i, TaggedDevices, lblProgdevInfo, pbProgdev)
                        If CancelRequest Then Exit For
                    End If
                Next i
                If CancelRequest Then GoTo ExitProg
                '
                If Not Check_Device_Ok(DbError) Then
                    ProgErr = True
                    GoTo ExitProg
                End If
                '
                IgnoreRS232 = True
                Step2Modus = "L" : DelProgCount = 2
            ElseIf Step2Modus = "L" Then

                ' DeleteCmd collects whether any of the Delete_, Insert_ or Journalize_ calls
                ' report a change; only then does ExitProg call Commit.
                If Delete_HandheldCmd(IsHandheld, Device.DeviceNr, "ZE", TaggedDevices, OkSteps, DbError) Then DeleteCmd = True
                If DbError Then GoTo ExitProg
                '
                dalbevio.ZZoneCount = 0
                '
                For i = 1 To TaggedDevices
                    If xdevice(i).DeviceTypDesc = "ok" Then

                        ' Per-type configuration after L. Types 08 and 09 get Config_SPS_PDA for
                        ' four sub-types plus system data. The other listed types get their own
                        ' Config call, with 36, 3E and 3F also getting Config_ACM3 and 3C getting
                        ' Config_ACM3C. A cancel or database error stops the loop.
                        Select Case xdevice(i).DeviceTyp.Value
                            Case "08", "09"
                                'Zeitzonen HH
                                Config_SPS_PDA(i, "15", ProgVersion2, lblProgdevInfo, pbProgdev, DbError)
                                Config_SPS_PDA(i, "32", ProgVersion2, lblProgdevInfo, pbProgdev, DbError)
                                Config_SPS_PDA(i, "34", ProgVersion2, lblProgdevInfo, pbProgdev, DbError)
                                Config_SPS_PDA(i, "36", ProgVersion2, lblProgdevInfo, pbProgdev, DbError)
                                Config_SYSDATA_PDA(i, ProgVersion2, lblProgdevInfo, pbProgdev)
                            Case "12"
                                Config_SPS_MFS(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                If CancelRequest Or DbError Then Exit For
                            Case "15", _
                                 "32", "34", "36", "3C", "3E", "3F"
                                Config_SPS_OEM_ACM(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                If CancelRequest Or DbError Then Exit For
                                Select Case xdevice(i).DeviceTyp.Value
                                    Case "36", "3E", "3F"
                                        Config_ACM3(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                        If CancelRequest Or DbError Then Exit For
                                    Case "3C"
                                        Config_ACM3C(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                        If CancelRequest Or DbError Then Exit For
                                End Select
                            Case "18"
                                Config_PTG_IO(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                If CancelRequest Or DbError Then Exit For
                            Case "20", "21", "22"
                                Config_PRO_IO(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                If CancelRequest Or DbError Then Exit For
                            Case "40", "41", "42", "49", "4B", "4D", "4F"
                                Config_PRO_IO(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                If CancelRequest Or DbError Then Exit For
                        End Select
                    End If
                Next i

                If CancelRequest Then GoTo ExitProg
                '
                If Not Check_Device_Ok(DbError) Then
                    ProgErr = True
                    GoTo ExitProg
                End If
                '
                For i = 1 To TaggedDevices
                    ' Config_TTyp2 runs for every ok device regardless of type, after the per-type
                    ' pass.
                    If xdevice(i).DeviceTypDesc = "ok" Then
                        Config_TTyp2(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                        If CancelRequest Or DbError Then Exit For
                    End If
                Next i
                If CancelRequest Then GoTo ExitProg
                '
                If Not Check_Device_Ok(DbError) Then
                    ProgErr = True
                    GoTo ExitProg
                End If
                '
                Step2Modus = "K" : DelProgCount = 3
            ElseIf Step2Modus = "K" Then
                ' Follow-up after K: the "FE" handheld commands are deleted, holiday periods are
                ' configured per ok device, and the next step is C8 for area handhelds or S1
                ' otherwise.
                If Delete_HandheldCmd(IsHandheld, Device.DeviceNr, "FE", TaggedDevices, OkSteps, DbError) Then DeleteCmd = True
                If DbError Then GoTo ExitProg

                dalbevio.FTagCount = 0
                '
                For i = 1 To TaggedDevices
                    If xdevice(i).DeviceTypDesc = "ok" Then
                        FEIERTAG1.Config_Ferien(i, TaggedDevices, lblProgdevInfo, pbProgdev)
                        If CancelRequest Then Exit For
                    End If
                Next i
                If CancelRequest Then GoTo ExitProg
                '
                If Not Check_Device_Ok(DbError) Then
                    ProgErr = True
                    GoTo ExitProg
                End If
                '
                If IsHandheld And (USE_AREA_ZUO Or NEW_STANDARD_PROG) Then
                    Step2Modus = "C8"
                    DelProgCount = 6
                Else
                    Step2Modus = "S1"
                    DelProgCount = 4
                End If
            ElseIf Step2Modus = "C8" Then

                ' After C8 a handheld continues with S1; the non-handheld branch leads to H.
                If IsHandheld Then
                    Step2Modus = "S1"
                    DelProgCount = 4
                Else
                    Step2Modus = "H"
                    DelProgCount = 6
                End If
            ElseIf Step2Modus = "S1" Then

                ' S1 and S2 each delete their handheld command set, "DN" and then "SN". S2 also
                ' replaces the handheld's stored records through Delete_HandheldStamm and
                ' Insert_HandheldStamm_All before moving on to H.
                If Delete_HandheldCmd(IsHandheld, Device.DeviceNr, "DN", TaggedDevices, OkSteps, DbError) Then DeleteCmd = True
                If DbError Then GoTo ExitProg
                Step2Modus = "S2" : DelProgCount = 5
            ElseIf Step2Modus = "S2" Then

                If Delete_HandheldCmd(IsHandheld, Device.DeviceNr, "SN", TaggedDevices, OkSteps, DbError) Then DeleteCmd = True
                If DbError Then GoTo ExitProg
                '
                If Delete_HandheldStamm(Device.DeviceNr, 0, False, DbError) Then DeleteCmd = True
                If DbError Then GoTo ExitProg
                If Insert_HandheldStamm_All(Device.DeviceNr, Device.DeviceTyp.Value, False, DbError) Then DeleteCmd = True
                If DbError Then GoTo ExitProg
                '
                dalbevio.DescCount = 0

                Step2Modus = "H" : DelProgCount = 6
            ElseIf Step2Modus = "H" Then

                ' H always leads to F. F has no branch of its own and ends the loop through Else.
                Step2Modus = "F" : DelProgCount = 6
            Else
                Exit Do
            End If
        Loop

        ' Post-processing for checkbox 5 under the two PRO_TRSMODE switches: index or blacklist
        ' programming per device for types 36, 21, 22, 41, 49, 4B, 4D and 4F. Types 20, 40 and 42
        ' are passed over, and other types match no Case.
        If progselF.chkSelect(5).CheckState = System.Windows.Forms.CheckState.Checked Then
            If PRO_TRSMODE_INDIZIERT Then
                '
                If Not PDA16 Then
                    For i = 1 To TaggedDevices
                        If xdevice(i).DeviceTypDesc = "ok" Then
                            Select Case xdevice(i).DeviceTyp.Value
                                Case "36"
                                    PRO_ACM3_IndexProg(i, lblProgdevInfo, pbProgdev, DbError)
                                    If CancelRequest Or DbError Then Exit For
                                Case "20"
                                Case "40" : Continue For
                                Case "42" : Continue For
                                Case "21", "22", "41", "49", "4B", "4D", "4F"
                                    PRO_ACM3_IndexProg(i, lblProgdevInfo, pbProgdev, DbError)
                                    If CancelRequest Or DbError Then Exit For
                            End Select
                        End If
                    Next i
                    If CancelRequest Then GoTo ExitProg
                    If Not Check_Device_Ok(DbError) Then
                        ProgErr = True
                        GoTo ExitProg
                    End If
                End If
            End If

            If PRO_TRSMODE_INTELLIGENT Then
                '
                If PDA16 Then
                    ' For PDA16 the blacklist goes to the handheld record Device, not to the
                    ' xdevice entries. Success is judged by Device.DeviceTypDesc still reading
                    ' "ok" afterwards.
                    If Device.DeviceTypDesc = "ok" Then
                        PRO_PDA_BlacklistProg(Device, lblProgdevInfo, pbProgdev, DbError)
                        If Not Device.DeviceTypDesc = "ok" Then
                            ProgErr = True
                            GoTo ExitProg
                        End If
                    End If
                Else
                    For i = 1 To TaggedDevices
                        If xdevice(i).DeviceTypDesc = "ok" Then
                            Select Case xdevice(i).DeviceTyp.Value
                                Case "36"
                                    PRO_ACM3_BlacklistProg(i, lblProgdevInfo, pbProgdev, DbError)
                                    If CancelRequest Or DbError Then Exit For
                                Case "20"
                                Case "40" : Continue For
                                Case "42" : Continue For
                                Case "21", "22", "41", "49", "4B", "4D", "4F"
                                    PRO_ACM3_BlacklistProg(i, lblProgdevInfo, pbProgdev, DbError)
                                    If CancelRequest Or DbError Then Exit For
                            End Select
                        End If
                    Next i
                    If CancelRequest Then GoTo ExitProg
                    If Not Check_Device_Ok(DbError) Then
                        ProgErr = True
                        GoTo ExitProg
                    End If
                End If
            End If
        End If

        ' Runs only when the loop ended without a jump to ExitProg; its change flag joins
        ' DeleteCmd.
        If Journalize_Ok_Devices(IsHandheld, TaggedDevices, OkSteps, DbError) Then DeleteCmd = True

        If DbError Then GoTo ExitProg
        '
        If IsHandheld Then
            ' DevCount is the number of devices still ok after the run, or 0 when the last step
            ' sent nothing.
            If OkSteps = 0 Then
                DevCount = 0
            Else
                DevCount = Get_Ok_Devices(TaggedDevices)
            End If
            ' LastDevice keeps the real list size, because TaggedDevices may be replaced by -1
            ' just below and the handheldF list at ExitProg still needs it.
            LastDevice = TaggedDevices
            ' When every device succeeded and no mandant is selected, -1 is passed to the "ZU"
            ' delete instead of the count. Under NEW_STANDARD_PROG this also needs DevCount to
            ' equal AreaDevCount, meaning the whole loaded list, not only the chosen part, was
            ' programmed.
            If DevCount = TaggedDevices AndAlso Not mandant.MandantSel Then
                If USE_AREA_ZUO Then
                    TaggedDevices = -1
                ElseIf NEW_STANDARD_PROG Then
                    If DevCount = AreaDevCount Then
                        TaggedDevices = -1
                    End If
                Else
                    TaggedDevices = -1
                End If
            End If
            If Delete_HandheldCmd(IsHandheld, Device.DeviceNr, "ZU", TaggedDevices, OkSteps, DbError) Then DeleteCmd = True
        End If
        ' Every GoTo ExitProg skips this reset, so after an early exit dalbevio.DeviceCount keeps
        ' the value set in the F step.
        dalbevio.DeviceCount = 0

ExitProg:
        ' Outcome order: a database error rolls back. Otherwise Commit runs only when DeleteCmd is
        ' set, because AndAlso short-circuits, and a failed commit rolls back. A successful commit
        ' falls through to the next test, so a cancelled or failed handheld run still gets
        ' SetHhDeletedFlag after committing.
        If DbError Then
            Rollback()
        ElseIf DeleteCmd AndAlso Not Commit() Then
            Rollback()
        ElseIf CancelRequest Or ProgErr Or ModemCancel Then
            If IsHandheld Then SetHhDeletedFlag(Device.DeviceNr, True, True)
        Else
            If IsHandheld And progselF.chkSelect(5).CheckState = System.Windows.Forms.CheckState.Checked _
                And DevCount > 0 Then
                ' After a successful handheld assignment run with at least one device programmed,
                ' this form hides and handheldF is reloaded and shown modally. It lists each ok
                ' device up to LastDevice, and the checkbox 6 state is passed to each row.
                pause(100)
                If handheldF_loaded Then handheldF.Unload()
                handheldF.LoadForm()
                handheldF.Tag = "done" : handheldF.cmdEsc.Text = LG(379) 'Fertig
                ScrMap = using1S("<#>", Device.DeviceDesc)
                handheldF.Text = LG(332) & " " & ScrMap
                For i = 1 To LastDevice
                    If xdevice(i).DeviceTypDesc = "ok" Then
                        handheldF.xAdd_ZU_lv1(i, (progselF.chkSelect(6).CheckState = System.Windows.Forms.CheckState.Checked))
                    End If
                Next i
                Me.Hide()
                handheldF.ShowDialog()
                DoEvents(False)
            End If
            ' True is set only here. It also results when an earlier GoTo ExitProg ran with no
            ' DbError and no failure flag, such as an empty area selection.
            Prog_TaggedDevices = True
        End If
    End Function


    ''' <summary>
    ''' Three separate cancel flags are raised: the global DC_CancelRequest, this form's
    ''' CancelRequest, and dalbevio.Cancel_Request. The loops here poll CancelRequest between sends.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        DC_CancelRequest = True
        CancelRequest = True
        ' The wait cursor stays until the running loop reaches its next check. S2 sets 13 again
        ' after its preparation, and FormClosing restores the default.
        MousePointer = 11
        If Not dalbevio.Cancel_Request Then dalbevio.Cancel_Request = True
    End Sub

    Private Sub progdevF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only a bare F1 opens help, using context 6110, the same ID given to ChooseDevices_lv.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
        Select Case eventArgs.KeyCode
            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(6110)
        End Select
    End Sub


    ''' <summary>
    ''' All work runs from Shown, after the form is visible, so the label and bar can update while
    ''' the synchronous programming yields through DoEvents.
    ''' </summary>
    Private Sub progdevF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        ModemError = False
        CancelRequest = False
        ProgErr = False

        lblProgdevInfo.Text = vbCrLf & ".........."
        lblProgdevInfo.Refresh()

        Me.Refresh()

        MousePointer = 11

        ' Nothing is programmed unless checkbox 5 or 6 is checked; Prog_TaggedDevices relies on
        ' this to pick its first step.
        If progselF.chkSelect(5).CheckState = System.Windows.Forms.CheckState.Unchecked And progselF.chkSelect(6).CheckState = System.Windows.Forms.CheckState.Unchecked Then
            MsgBox1(LG(610), vbInformation, "")
            GoTo UnloadExit
            '
        End If
        '
        '
        If AUSSENSTELLEN AndAlso Not modemconnectF_active Then
            'externe Modem-Devices

            If Not Prog_ModemDevices() Then
                ' When the modems did not all succeed, the run ends if the user already cancelled,
                ' if Tag holds no local device list, or if the user confirms the question.
                ' Otherwise it continues with the local devices.
                If CancelRequest OrElse CStr(Me.Tag) = "" OrElse MsgBox1(LG(831), vbQuestion + vbYesNo, "") = MsgBoxResult.Yes Then
                    GoTo UnloadExit
                End If
            End If
        End If

        '**MAIN
        Select Case CStr(Me.Tag)
            ' Tag carries the device list; empty means there is nothing local to program.
            Case ""
                'Nichts tun
            Case Else
                ' The return value is not used; the outcome reaches FormClosing through
                ' CancelRequest and ProgErr.
                Prog_TaggedDevices(CStr(Me.Tag))
        End Select

UnloadExit:
        ' Every path ends here with ulCancel and DialogResult Cancel, whatever the outcome. For a
        ' form shown with ShowDialog this assignment closes it, and FormClosing then reports
        ' errors from the flags.
        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub progdevF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Guards against a second Load. The mode ulLoading still blocks closing until Shown
        ' finishes.
        If FormLoaded Then Exit Sub
        FormLoaded = True
        UnloadMode = UnloadModeEnum.ulLoading


        CenterToParent()
        Me.Top = Me.Top - 40 'das Formular um 40 Pixel nach oben verschieben
        Me.Text = ELS4_INFO & LG(616)
        lblProgdevInfo.Text = ""
        cmdEsc.Text = LG(10)


    End Sub

    ''' <summary>
    ''' Closing is refused unless the mode is ulCancel, ulOk or ulUnload, which blocks the title-bar
    ''' close while programming runs.
    ''' </summary>
    Private Sub progdevF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Select Case UnloadMode
            Case UnloadModeEnum.ulCancel, UnloadModeEnum.ulOk, UnloadModeEnum.ulUnload
            Case Else
                eventArgs.Cancel = True
                Exit Sub
        End Select
        MousePointer = 0

        Dim Txt As String

        ' A modem error takes priority: only its message is shown, even when CancelRequest or
        ' ProgErr are also set.
        If ModemError Then
            Txt = LG(838)
            MsgBoxDbg(Txt, MsgBoxStyle.Exclamation, "")
            Exit Sub
        Else
            ' The form closes silently when the run was neither cancelled nor failed; a cancel
            ' adds its line before the common message.
            If Not (CancelRequest Or ProgErr) Then Exit Sub


            If CancelRequest Then
                Txt = LG(382) & vbCrLf   '"Programmierung abgebrochen. "
            Else
                Txt = ""
            End If

            Txt = Txt & LG(384) '"Programmierung nicht OK. Bitte Programmierung wiederholen."
            MsgBoxDbg(Txt, MsgBoxStyle.Exclamation, "")
        End If

    End Sub


    ''' <summary>
    ''' After disposal, Unload does nothing and Load's guard no longer blocks.
    ''' </summary>
    Private Sub progdevF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub


    ''' <summary>
    ''' Advances the bar by one per tick and switches itself off at the maximum; with DialAndProg's
    ''' 1000 ms interval this is one step per second.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick

        ' A tick that was already queued when Timer1 was disabled is ignored.
        If Not Timer1.Enabled Then Exit Sub
        If pbProgdev.Value < pbProgdev.Maximum Then pbProgdev.Value += 1 Else Timer1.Enabled = False
    End Sub

End Class
