' Sends commands and the date and time to the devices in the shared xDevice array, polls their
' status, and keeps their OnlineStatus, OfflineStatus, TuerStatus and CheckForMsg fields
' consistent. Send_DeviceCmd and Send_DateTime_All stage data through the EPROM address and buffer
' setters on dalbevio before each progdev or Send_DalbeVio exchange, always setting the address
' before the buffer. Send_Status_Command is the per-device poll. After repeated failures it hands
' the device to SetNoConnection, while Set_LoHi_CheckValue decides which message-check bits a
' device gets. Status values are shared with the threads started by RunDCThreads, so
' Send_DeviceCmd undoes its temporary status changes before it returns.
Option Strict Off
Option Explicit On

Partial Module DEVICE1

    ''' <summary>
    ''' Sends one command to a device given by number and stages data first for some command and
    ''' type pairs. For "M" it reads, modifies and writes back: the 32-character reply is patched
    ''' with a time value and sent to the device again.
    ''' </summary>
    Public Sub Send_DeviceCmd(ByVal DeviceNr As Integer, ByVal cmd As String, ByVal CmdDesc As String)
        Dim DevIdx As Integer
        Dim st As String
        Dim U$
        Dim DeviceTyp As String
        Dim irm As Boolean
        Dim online_ok As Boolean
        Dim aObj As AES128 = Nothing
        Dim dk As String = ""
        Dim devcmd As String
        Dim inidata As String
        ' Outside debug mode every runtime error is skipped and execution continues with the next
        ' statement, so the status restores at the end still run after a failed exchange. In debug
        ' mode errors surface instead.
        If DebugOn = False Then On Error Resume Next
        ' An index of zero or less means the number is not among the active devices. The failure
        ' is logged and shown, irm stays False and nothing is sent.
        DevIdx = Get_DeviceIndex(DeviceNr)
        If DevIdx <= 0 Then
            If CmdDesc <> "" Then
                st = Get_LeserName20(DeviceNr)
                onlineF.AddToText(using2S("# - #.", st, CmdDesc), 9, False, False)
            End If
            st = Get_LeserName(DeviceNr)
            DeviceTyp = Get_DeviceTyp(DeviceNr, False)
            Display_NotOnline(DeviceTyp, st)
        Else
            ' The "0³" command logs its description only when DebugOn is set, while every other
            ' command always logs it.
            If CmdDesc <> "" Then
                If cmd = "0³" Then
                    If DebugOn Then
                        st = LeserNameX20(xDevice(DevIdx))
                        onlineF.AddToText(using2S("# - #.", st, CmdDesc), 5, True, False)
                    End If
                Else
                    st = LeserNameX20(xDevice(DevIdx))
                    onlineF.AddToText(using2S("# - #.", st, CmdDesc), 9, False, False)
                End If
            End If
            ' A status of -2 is lifted to -1 for the duration of this command. online_ok records
            ' this so that -2 can be put back at the end if the status still reads -1.
            If xDevice(DevIdx).OnlineStatus = -2 Then
                xDevice(DevIdx).OnlineStatus = -1
                online_ok = True
            End If
            ' Only when SetOnlineProgDev returns True is irm set and the command sent. Otherwise
            ' the not-online notice is shown, and for "0³" it is shown only in debug mode.
            If SetOnlineProgDev(xDevice(DevIdx).DeviceTyp.Value, xDevice(DevIdx).OnlineStatus) = True Then
                irm = True
            Else
                If cmd = "0³" Then
                    If DebugOn Then Display_NotOnline(xDevice(DevIdx).DeviceTyp.Value, LeserNameX(xDevice(DevIdx)))
                Else
                    Display_NotOnline(xDevice(DevIdx).DeviceTyp.Value, LeserNameX(xDevice(DevIdx)))
                End If
            End If
        End If
        If irm Then
            devcmd = cmd
            ' Before the send, some commands stage a block at EPROM address 16, or at address 6
            ' for "0³". Other commands and types go out with nothing staged here.
            Select Case cmd
                Case "M"
                    Select Case xDevice(DevIdx).DeviceTyp.Value
                        ' For these types the block is encrypted with the key from CmdKey(False).
                        ' aObj and dk are kept alive because the reply is decrypted and
                        ' re-encrypted with the same key after the first exchange.
                        Case "34", "36", "3C", "3E", "3F"
                            aObj = New AES128
                            dk = aObj.CmdKey(False)
                            inidata = aObj.Encrypt4_32(str0(0, 32), dk)
                            dalbevio.Set_EpromAddr(16, -1)
                            dalbevio.Set_EpromHexBuf(inidata)
                        ' Alarm types send "M8°" in place of "M" with an unencrypted block and
                        ' clear ShutDownRF. devcmd keeps that substitution for the second exchange
                        ' as well.
                        Case "22", "4B", "4F" '// -- Alarmmeldungen
                            devcmd = "M8°"
                            inidata = str0(0, 32)
                            ShutDownRF = False
                            dalbevio.Set_EpromAddr(16, -1)
                            dalbevio.Set_EpromHexBuf(inidata)
                    End Select
                Case "0³"
                    Select Case xDevice(DevIdx).DeviceTyp.Value
                        Case "3F"
                            ' Only type 3F devices with a non-empty IP address get the extra block
                            ' at address 6, made of the fixed string followed by hex0(macsize, 2).
                            If xDevice(DevIdx).IP_Adresse <> "" Then
                                Dim mac As String
                                Dim macsize As Integer
                                mac = "FFFFFFFFFF"
                                macsize = 32
                                dalbevio.Set_EpromAddr(6, -1)
                                dalbevio.Set_EpromHexBuf(mac & hex0(macsize, 2))
                            End If
                    End Select
            End Select
            ' First exchange: U$ receives the device's reply, and ProgFailed(DevIdx) tells whether
            ' it failed.
            U$ = progdev(1, devcmd, -1)
            If ProgFailed(DevIdx) = False Then
                Select Case cmd
                    Case "M"
                        Select Case xDevice(DevIdx).DeviceTyp.Value
                            Case "34", "36", "3C", "3E", "3F"
                                ' The reply must be exactly 32 characters long. Any other length
                                ' leaves the staged data untouched, and no second exchange is
                                ' made.
                                If Len(U$) = 32 Then
                                    inidata = aObj.Decrypt4_32(U$, dk)
                                    ' Characters 27 to 32, the last six of the 32-character block,
                                    ' are overwritten in place by the six-character value built
                                    ' from TimeToLong. Positions 1 to 26 of the reply are kept,
                                    ' then the block is re-encrypted and written back.
                                    Mid(inidata, 27, 6) = str0(TimeToLong, 6)
                                    inidata = aObj.Encrypt4_32(inidata, dk)
                                    dalbevio.Set_EpromAddr(16, -1)
                                    dalbevio.Set_EpromHexBuf(inidata)
                                    ' Status -3 is set only for the follow-up exchange and is
                                    ' turned back into -1 after the command completes.
                                    xDevice(DevIdx).OnlineStatus = -3
                                    U$ = progdev(1, cmd, -1)
                                    inidata = aObj.Decrypt4_32(U$, dk)
                                End If
                            Case "22", "4B", "4F" '// -- Alarmmeldungen
                                If Len(U$) = 32 Then
                                    ' Same time patch as above, but applied to the plain reply and
                                    ' resent with devcmd, which is "M8°" for these types.
                                    inidata = U$
                                    Mid(inidata, 27, 6) = str0(TimeToLong, 6)
                                    dalbevio.Set_EpromAddr(16, -1)
                                    dalbevio.Set_EpromHexBuf(inidata)
                                    xDevice(DevIdx).OnlineStatus = -3
                                    U$ = progdev(1, devcmd, -1)
                                    inidata = U$
                                End If
                        End Select
                End Select
            End If
        End If
        ' This undoes the temporary promotion: a device that entered at -2 and still reads -1
        ' returns to -2. Any other status set during the exchange is kept.
        If online_ok = True Then
            If xDevice(DevIdx).OnlineStatus = -1 Then
                xDevice(DevIdx).OnlineStatus = -2
            End If
        End If
        ' Any -3 left from the follow-up exchange is cleared back to -1.
        If xDevice(DevIdx).OnlineStatus = -3 Then
            xDevice(DevIdx).OnlineStatus = -1
        End If
        If aObj IsNot Nothing Then
            aObj = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Sends the date and time to all online devices in two steps, a direct first send and a
    ''' threaded second send. It returns True when there are no active devices or after the run, and
    ''' False (the default) only when Prepare_Sommerzeit fails.
    ''' </summary>
    Public Function Send_DateTime_All() As Boolean
        Dim chk_modem As Integer
        If ActiveDevices = 0 Then
            Return True
        End If
        onlineF.AddToText(lg(95), 3, False, False)
        If Prepare_Sommerzeit() = False Then
            Exit Function
        End If
        Dim cmdcode As String
        Dim maxIdx_WaitData_OK As Integer
        Dim inidata As String = ""
        Dim i As Integer
        cmdcode = "D"   '// Datum-Uhrzeit
        maxIdx_WaitData_OK = 0
        ' Step 1 runs for each device that SetOnlineOnlineOk accepts. maxIdx_WaitData_OK ends as
        ' the highest index that succeeded: successes at 2 and 5 with 3 failing give 5, so later
        ' loops cover indices 1 to 5 and rely on the status check to skip the failures.
        For i = 1 To ActiveDevices
            If SetOnlineOnlineOk(xDevice(i).DeviceTyp.Value, xDevice(i).OnlineStatus, chk_modem) = True Then
                If Send_DalbeVio(xDevice(i), cmdcode, -1, 1, inidata, False) Then    '//Modem-prog: ohne warten..
                    maxIdx_WaitData_OK = i
                    xDevice(i).Step1Done = True
                Else
                    ' A device whose first send fails is set to status 0 while modem programming
                    ' is active, otherwise to 1.
                    If ModemProgIsActive Then
                        xDevice(i).OnlineStatus = 0
                    Else
                        xDevice(i).OnlineStatus = 1
                    End If
                End If

            End If
            ' Cancelling stops further first sends, but devices already sent to are still waited
            ' for and finished below.
            If CancelProgram Then
                Exit For
            End If
        Next
        ' Do_WaitData waits for the step-1 replies only up to the highest successful index.
        If maxIdx_WaitData_OK > 0 Then
            Do_WaitData(cmdcode, maxIdx_WaitData_OK)
        End If
        ' ShutDownRF is raised for the threaded part only when UDP4 devices exist, and it is
        ' cleared again before returning.
        If Udp4DeviceCnt > 0 Then
            ShutDownRF = True
        End If
        dalbevio.Set_EpromAddr(0, -1)
        SetDCThreadsSendDataAll()
        For i = 1 To maxIdx_WaitData_OK
            ' Step 2 skips type 17 and any device not at status -1. AndAlso makes Send_DalbeVio a
            ' fallback that runs only when SetDCThreadSendStruc returns False, and the device is
            ' marked 0 or 1 only if both fail.
            If xDevice(i).DeviceTyp.Value = "17" Then Continue For
            If xDevice(i).OnlineStatus <> -1 Then
                Continue For
            ElseIf SetDCThreadSendStruc(i, cmdcode, -1, False) = False AndAlso Send_DalbeVio(xDevice(i), cmdcode, -1, 2, inidata, False) = False Then
                If ModemProgIsActive Then
                    xDevice(i).OnlineStatus = 0
                Else
                    xDevice(i).OnlineStatus = 1
                End If
            End If

        Next
        ' This pass covers all active devices, not only those up to maxIdx_WaitData_OK, and it is
        ' done before RunDCThreads is called.
        For i = 1 To ActiveDevices
            If xDevice(i).OnlineStatus = -2 Then
                xDevice(i).OnlineStatus = -1 ' reason: changing ONLINE_ERR-> ONLINE_INIT (other threads may be started for programming but finishes first)
            End If
        Next

        RunDCThreads(False, 1, False)

        ShutDownRF = False
        If DebugOn Then
            ' chk_modem starts at 0 and is passed only to the SetOnlineOnlineOk calls; a 0 here
            ' after the loop produces the debug notice.
            If chk_modem = 0 Then onlineF.AddToText(vbTab & lg(159), 12, False, False)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Shared across calls: it is computed when the first device of a pass is handled and reused
    ''' for every later device until the next first device, unless LowHighDoAll forces it True.
    ''' </summary>
    Private az As Boolean

    ''' <summary>
    ''' Works out lvl, a bit mask of message checks (1, 2, or 3 for both), from the device type and
    ''' version, then merges it into CheckForMsg. A missing version on an online device sets
    ''' ReadVersionRequired. For example, DeviceVersion "V1.4" on type 12 takes Mid positions 2 and
    ''' 4, "1" and "4", so ivers is 14 and lvl becomes 3, while "V1.5" gives 15 and lvl stays 0
    ''' unless az is True.
    ''' </summary>
    Public Sub Set_LoHi_CheckValue(ByRef xdev As CONFIG.DeviceType, ByVal IsFirstDevice As Boolean)
        Dim lvl As Integer
        Dim ivers As Integer
        If LowHighDoAll Then
            az = True
        Else
            If IsFirstDevice Then
                ' CheckMsgDone is consumed here: az becomes True when the flag was not set since
                ' the last pass, and the flag is cleared for the next one.
                az = Not CheckMsgDone
                CheckMsgDone = False
            End If
        End If
        Select Case xdev.DeviceTyp.Value
            Case "11"
                If xdev.DeviceVersion = "" Then
                    If xdev.OnlineStatus = -1 Then
                        ReadVersionRequired = True
                    End If
                End If
                ' Type 11 always gets both checks, with or without a version.
                lvl = 3
            Case "12"
                If xdev.DeviceVersion = "" Then
                    If xdev.OnlineStatus = -1 Then
                        ReadVersionRequired = True
                    End If
                    lvl = 3
                Else
                    If az Then
                        lvl = 3
                    Else
                        ivers = valI(Mid$(xdev.DeviceVersion, 2, 1) & Mid$(xdev.DeviceVersion, 4, 1))
                        If ivers < 15 Then 'Wenn eromID <= 14
                            lvl = 3
                        End If
                    End If
                End If
            Case "13"
                If xdev.DeviceVersion = "" Then
                    If xdev.OnlineStatus = -1 Then
                        ReadVersionRequired = True
                    End If
                    lvl = 3
                Else
                    If az Then
                        lvl = 3
                    End If
                End If
            Case "14"
                If xdev.DeviceVersion = "" Then
                    If xdev.OnlineStatus = -1 Then
                        ReadVersionRequired = True
                    End If
                    lvl = 2
                Else
                    ' Type 14 gets lvl 2 in every case; az and the version value play no part.
                    lvl = 2
                End If
            Case "15", "32", "34", "36", "3C", "3E", "3F"
                If xdev.DeviceVersion = "" Then
                    If xdev.OnlineStatus = -1 Then
                        ReadVersionRequired = True
                    End If
                    lvl = 2
                Else
                    If az Then
                        lvl = 2
                    End If
                End If
            Case "16"
                If xdev.DeviceVersion = "" Then
                    If xdev.OnlineStatus = -1 Then
                        ReadVersionRequired = True
                    End If
                    lvl = 2
                Else
                    If az Then
                        lvl = 2
                    Else
                        ivers = valI(Mid$(xdev.DeviceVersion, 2, 1) & Mid$(xdev.DeviceVersion, 4, 1))
                        ' Type 16 uses the threshold 12: "V1.1" gives 11 and lvl 2, while "V1.2"
                        ' gives 12 and lvl 0 when az is False.
                        If ivers < 12 Then 'Wenn eromID <= 11
                            lvl = 2
                        End If
                    End If
                End If
            ' Type 17 never gets message checks: CheckForMsg is zeroed directly, and lvl 0 adds
            ' nothing below.
            Case "17"
                xdev.EpromType = "FF"
                xdev.CheckForMsg = 0
                lvl = 0
            Case "18"
                If xdev.DeviceVersion = "" Then
                    If xdev.OnlineStatus = -1 Then
                        ReadVersionRequired = True
                    End If
                    lvl = 2
                Else
                    If az Then
                        lvl = 2
                    End If
                End If
                If xdev.EpromType = "" Then xdev.EpromType = "FF"
            Case "22", "4B", "4F" '// -- Alarmmeldungen
                xdev.EpromType = "FF"
                If xdev.DeviceVersion = "" Then
                    If xdev.OnlineStatus = -1 Then
                        ReadVersionRequired = True
                    End If
                    lvl = 2
                Else
                    If az Then
                        lvl = 2
                    End If
                End If
        End Select
        ' UDP2 devices other than type 16 ignore lvl and have bits 1 and 2 cleared; the XOR runs
        ' only when the bit is set, so it can only clear. All other devices OR lvl in, so bits are
        ' added but never removed here, and CheckForMsg 1 with lvl 2 becomes 3. Types outside the
        ' list leave lvl at 0 and CheckForMsg unchanged.
        If xdev.IsUdp2Device Then
            If xdev.DeviceTyp.Value = "16" Then
                xdev.CheckForMsg = xdev.CheckForMsg Or lvl
            Else
                If xdev.CheckForMsg And 1 Then xdev.CheckForMsg = xdev.CheckForMsg Xor 1
                If xdev.CheckForMsg And 2 Then xdev.CheckForMsg = xdev.CheckForMsg Xor 2
            End If
        Else
            xdev.CheckForMsg = xdev.CheckForMsg Or lvl
        End If
    End Sub

    ''' <summary>
    ''' Marks a device as lost. It sets ONLINE_ERROR, restarts the OfflineStatus countdown at 4,
    ''' clears the busy and level state, and blanks the door status both in the store and in memory.
    ''' It returns the result of writing history event 257, with DoCommit passed through.
    ''' </summary>
    Public Function SetNoConnection(ByRef xdev As CONFIG.DeviceType, Optional ByVal DoCommit As Boolean = True) As Boolean
        xdev.OnlineStatus = ONLINE_ERROR
        xdev.OfflineStatus = 4
        xdev.BusyStatus = 0
        xdev.BusyPending = False
        xdev.LowHighLevelDone = 0
        Dim DevName As String = LeserNameX(xdev)
        onlineF.AddToText(using1S(lg(96), DevName), 12, False, False) ' Key-word: Timeoutfehler bei $1!
        Set_TuerStat(xdev.DeviceNr, "''", True)
        xdev.TuerStatus = ""
        SetNoConnection = Write_HistoryX(xdev, 257, "null", 0, DoCommit, True, "")
    End Function

    ''' <summary>
    ''' Polls one device and reacts to changes in its status string. Non-UDP2 devices are queried
    ''' with "R". UDP2 devices are not queried: their cached TuerStatus is used as the new value,
    ''' and recovery goes through a "D" date send. Status 0 returns at once, -1 and 1 poll, and any
    ''' other status only clears the door status of non-UDP2 devices.
    ''' </summary>
    Public Sub Send_Status_Command(ByRef xdev As CONFIG.DeviceType)
        Dim ans As String = ""
        Dim Getstatus As Boolean
        Dim getBusystat As Boolean
        Dim BewegungsMeldung As Boolean
        Dim StatusReadIO As Boolean
        Dim StstusReadDs6 As Boolean
        Dim getControlConfig As Boolean
        Dim getIOConfig As Boolean
        Dim getKDSConfig As Boolean
        Dim hval As Integer
        Dim b As Boolean
        Dim val1, val2 As Integer
        Dim lastout As String = ""
        Select Case xdev.OnlineStatus
            Case 0   '// keine Zeit verlieren!
                Exit Sub
            Case -1, 1
                If ModemProgIsActive = False AndAlso xdev.OnlineStatus = -1 Then
                    ' In normal online operation, a device with pending message checks and a known
                    ' door status is not polled.
                    If xdev.CheckForMsg <> 0 AndAlso xdev.TuerStatus <> "" Then Exit Sub
                    If xdev.IsUdp2Device = False Then
                        Dim LastTick As Integer = xdev.LastStatusTime
                        Dim tick As Integer = Get_TickCount
                        ' This throttles polling: a poll is skipped when fewer than 1000 ticks
                        ' have passed, as with last 5000 and now 5600. If the tick count is
                        ' smaller than the stored value, the check is bypassed and the poll runs.
                        If (LastTick <= tick) AndAlso (tick - LastTick) < 1000 Then
                            Exit Sub
                        End If
                        xdev.LastStatusTime = tick
                    End If
                End If
                If xdev.IsUdp2Device Then
                    Dim su As String
                    ' lastout starts as the cached status, or "----" when none is known.
                    If xdev.TuerStatus = "" Then xdev.TuerStatus = "----"
                    lastout = xdev.TuerStatus
                    ' OfflineStatus -2 on a UDP2 device triggers recovery. A successful date send
                    ' logs the status query, writes history event 258, puts the device back at -1
                    ' and requests a version read. A device that had no status gets a fixed status
                    ' stored.
                    If xdev.OfflineStatus = -2 Then
                        If Prepare_Sommerzeit() Then
                            If Send_DalbeVio(xdev, "D", -1, 0, ans, False) = True Then
                                lastout = xdev.TuerStatus
                                su = LeserNameX(xdev)
                                onlineF.AddToText(using1S(lg(160), su), 9, False, False)
                                Write_HistoryX(xdev, 258, "null", 0, True, True, "")
                                ReadVersionRequired = True
                                xdev.OnlineStatus = -1
                                xdev.LowHighLevelDone = 0

                                If lastout = "----" Then
                                    Set_TuerStat(xdev.DeviceNr, "'FFFF'", True)
                                End If
                            End If
                        End If
                    End If
                    ' A UDP2 device still at status 1 is dropped unless LastDCReturnCode is 2.
                    ' That code is reset, so only one such pass is excused.
                    If xdev.OnlineStatus = 1 Then
                        If xdev.LastDCReturnCode = 2 Then
                            xdev.LastDCReturnCode = 0
                        Else
                            SetNoConnection(xdev, True)
                            If xdev.UmStatus > 0 Then
                                Stop_PassControl(False)
                            End If
                            Exit Sub
                        End If
                    End If
                ElseIf Send_DalbeVio(xdev, "R", -1, 0, lastout, False) = False Then
                    xdev.OfflineStatus -= 1
                    If xdev.OfflineStatus <= 0 Then
                        SetNoConnection(xdev, True)
                        If xdev.UmStatus > 0 Then
                            Stop_PassControl(False)
                        End If
                    End If
                    Exit Sub
                End If
                If xdev.OnlineStatus = -1 Then
                    ' RepeatCmdCnt -1 starts a replay through Repeat_OnlineCmdFailed, repeated
                    ' while it returns True. The counter is set to 0 first, so the replay starts
                    ' only once.
                    If xdev.RepeatCmdCnt = -1 Then
                        xdev.RepeatCmdCnt = 0
                        Do While Repeat_OnlineCmdFailed(xdev) = True
                        Loop
                    End If
                ElseIf xdev.OnlineStatus = 1 Then
                    xdev.OnlineStatus = -1
                End If

                If xdev.IsUdp2Device Then
                    xdev.CheckForMsg = 0
                Else
                    ' A non-UDP2 device coming back from OfflineStatus -2 gets the recovery log
                    ' and history entry and a fresh CheckForMsg by type: 3 for 11 to 13, 2 for the
                    ' listed types, 0 for all others.
                    If xdev.OfflineStatus = -2 Then
                        Dim su As String
                        su = LeserNameX(xdev)
                        onlineF.AddToText(using1S(lg(160), su), 9, False, False) ' Kword: Statusabfrage: $1
                        Write_HistoryX(xdev, 258, "null", 0, True, True, "")
                        ReadVersionRequired = True
                        xdev.LowHighLevelDone = 0
                        Select Case xdev.DeviceTyp.Value
                            Case "11", "12", "13"
                                xdev.CheckForMsg = 3
                            Case "14", "15", "16", "18", "22", "32", "34"
                                xdev.CheckForMsg = 2
                            Case "36", "3C", "3E", "3F", "4B", "4F"
                                xdev.CheckForMsg = 2
                            Case Else
                                xdev.CheckForMsg = 0
                        End Select
                    End If
                End If
                ' Every poll that reaches this point resets the failure countdown to 4, the same
                ' start value SetNoConnection uses.
                xdev.OfflineStatus = 4  '// aktiv
                If DebugOn Then
                    If xdev.IsUdp2Device = False Then
                        If xdev.TuerStatDbg.Value <> lastout Then
                            onlineF.AddToText(xdev.DeviceTyp.Value & "." & xdev.DeviceSNr.Value & " - Status=" & lastout, 5, True, False)
                            xdev.TuerStatDbg.Value = lastout
                        End If
                    End If
                End If
                ' Type 17 runs its IO action on every poll that gets here, even without a status
                ' change.
                If xdev.DeviceTyp.Value = "17" Then
                    Execute_IO_Action3(xdev)
                End If
                ' The flags below select how a changed status is handled per type.
                If xdev.TuerStatus <> lastout Then
                    Select Case xdev.DeviceTyp.Value
                        Case "11"
                            Getstatus = True
                        Case "12"
                            Getstatus = True
                            getIOConfig = XXX_KDS_DEVICES
                        Case "13"
                            Getstatus = True
                            getIOConfig = XXX_KDS_DEVICES
                        Case "15"
                            getControlConfig = True
                            getIOConfig = XXX_KDS_DEVICES
                        Case "16"
                            BewegungsMeldung = True
                        Case "17"
                            getKDSConfig = True
                        Case "18"
                            StstusReadDs6 = True
                        Case "22"
                            StatusReadIO = True
                        Case "32"
                            getBusystat = True
                        Case "34"
                            getBusystat = True
                        Case "36", "3C", "3E", "3F"
                            getBusystat = True
                        Case "4B"
                            StatusReadIO = True
                        Case "4F"
                            StatusReadIO = True
                    End Select
                    ' hval is characters 3 and 4 of the new status read as hex. With "12C0", C0 is
                    ' 192, bit 128 is set, and 192 And 96 is 64, so a Getstatus type ORs 2 into
                    ' CheckForMsg. "12E0" gives 96 and sets CheckForMsg to 3, as does a value with
                    ' neither bit 32 nor 64.
                    hval = valHexStrI(Mid$(lastout, 3, 2))
                    b = (hval And 128) > 0 '   's5 -> statusMeldung
                    ' When bit 128 is set, TuerStatus is not replaced by lastout, so the
                    ' difference remains and the next poll handles the status again.
                    If b Then ' Statusmeldung
                        If Getstatus Then
                            If ((hval And 96) = 0) Or ((hval And 96) = 96) Then
                                xdev.CheckForMsg = 3
                            ElseIf (hval And 32) > 0 Then
                                xdev.CheckForMsg = xdev.CheckForMsg Or 1
                            ElseIf (hval And 64) > 0 Then
                                xdev.CheckForMsg = xdev.CheckForMsg Or 2
                            End If
                        ElseIf getControlConfig Or getBusystat Or StatusReadIO Then
                            xdev.CheckForMsg = 2
                        ElseIf BewegungsMeldung Then
                            xdev.CheckForMsg = 2
                        ElseIf StstusReadDs6 Then
                            Dim retVal1 As Integer
                            Dim retVal2 As Integer
                            Get_Events(2, xdev, "V", retVal1, retVal2)
                            xdev.CheckForMsg = 2
                        End If
                        If xdev.TuerStatus = "" Then xdev.TuerStatus = "----"
                    Else
                        ' Without bit 128 the new status is stored. For IO handling, the first
                        ' byte of the new status is compared with that of the old one when the old
                        ' status is valid hex, since IsNumeric accepts the &H prefix. Otherwise,
                        ' or when no old status exists, only the new byte is passed.
                        If getKDSConfig Or getIOConfig Then
                            val1 = valHexStrI(Mid$(lastout, 1, 2))
                            If xdev.TuerStatus <> "" Then
                                If IsNumeric("&H" & xdev.TuerStatus) Then
                                    val2 = valHexStrI(Mid$(xdev.TuerStatus, 1, 2))
                                    Execute_IO_Action(xdev, val1, val2)
                                Else
                                    Execute_IO_Action2(xdev, val1)
                                End If
                            Else
                                Execute_IO_Action2(xdev, val1)
                            End If
                        End If
                        xdev.TuerStatus = lastout
                        Set_TuerStat(xdev.DeviceNr, AddHk(lastout), True)
                    End If
                End If
            Case Else
                ' Any other status clears a stored door status, except on UDP2 devices.
                If xdev.IsUdp2Device = False AndAlso xdev.TuerStatus <> "" Then
                    Set_TuerStat(xdev.DeviceNr, "''", True)
                    xdev.TuerStatus = ""
                End If
        End Select  '// xdev.OnlineStatus ...
    End Sub


    ''' <summary>
    ''' In local programming mode, each device that is both selected and marked as failed has its
    ''' failed-command entries replaced by one "PR" entry. Both flags are then cleared, so the
    ''' device is recorded only once. The flags are indexed by device index, the failed-command
    ''' store by DeviceNr.
    ''' </summary>
    Private Sub Check_ProgFailed()
        If LocalProgIsActive = False Then Exit Sub
        For i As Integer = 1 To ActiveDevices
            If ProgDeviceX(i) Then
                If ProgFailed(i) Then
                    Delete_OnlineCmdFailed_Device(xDevice(i).DeviceNr)
                    Insert_OnlineCmdFailed(i, "PR", xDevice(i).DeviceNr, 0, "")
                    ProgFailed(i) = False
                    ProgDeviceX(i) = False
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Logs the start-of-commissioning message with the device's name appended and followed by
    ''' "...".
    ''' </summary>
    Private Sub Display_ProgStart(ByVal dIdx As Integer)
        Dim x As String
        Dim DevName = LeserNameX(xDevice(dIdx))
        x = using1S(lg(316), DevName) & "..." '// Kw: Inbetriebnahme von $1 ..
        onlineF.AddToText(x, 3, False, False)
    End Sub

    ''' <summary>
    ''' Logs the success counterpart of Display_ProgStart, passing 2 instead of 3 as the second
    ''' argument.
    ''' </summary>
    Private Sub Display_ProgOk(ByVal dIdx As Integer)
        Dim x As String
        Dim DevName = LeserNameX(xDevice(dIdx))
        x = using1S(lg(317), DevName) '// Kw: Inbetriebnahme von $1 erfolgreich
        onlineF.AddToText(x, 2, False, False)
    End Sub

End Module
