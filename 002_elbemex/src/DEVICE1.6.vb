' Programs the configured devices through a fixed series of data steps, each sending one command
' through progdev. Prog_Devices either runs the whole series for the first device flagged in
' ProgGeraetDX, or dials one device flagged in ProgModemDX. The Prog_* routines take DeviceNr -1
' for devices marked in ProgDeviceX, 0 for all active devices, or a single device number. They
' prepare data and call progdev, which sends the command in two phases to every device whose
' OnlineStatus is -3 and repeats for the requested number of blocks. Failures land in ProgFailed
' and are either queued with Insert_OnlineCmdFailed or, while LocalProgIsActive is set, left for
' Check_ProgFailed.
Imports skwsock4.sktcp1
Imports skwcomm4.COMMON4
Imports VB = Microsoft.VisualBasic

Partial Module DEVICE1

    ''' <summary>
    ''' Each call handles at most one locally flagged device or one modem device. If more are still
    ''' flagged afterwards, ProgDeviceWaiting is set to 2 and the remaining flags are kept for a
    ''' later call.
    ''' </summary>
    Public Sub Prog_Devices()
        '................................................................................................ 
        Dim i As Integer
        Dim xdev As Integer
        ' Set only when the device is dropped after the Prog_Sommerzeit step. In that case the
        ' whole run ends early.
        Dim CancelProg As Boolean
        ' True when a device flagged in ProgGeraetDX was found. Local programming then takes
        ' priority over any modem device.
        Dim FirstProgDev As Boolean
        '...............................................................................
        DC.ProgIsActive = True


        DC.ShutDownRF = False
        '......................................... 
        If (XXX_PTG_DEVICES Or XXX_ACM_DEVICES) Then Stop_PassControl(False)
        '--------------------------------------------------------------------
        For i = 1 To ActiveDevices
            ' Only the lowest flagged index is taken. Any others stay flagged and are picked up by
            ' later calls.
            If (ProgGeraetDX(i) = True) Then
                xdev = i
                FirstProgDev = True
                Exit For
            End If
        Next i
        ' Static, so it keeps the time of the last modem dial between calls. TagesSekDiff measures
        ' the gap against it.
        Static LastModemIndex As Integer
        Dim ModemWaitTime As Integer
        Dim ModemDevices As Integer

        ' In the modem branch, one device is dialed per call. Finding a second flagged device sets
        ' ProgDeviceWaiting = 2 and leaves that device flagged.
        If (FirstProgDev = False) Then
            ModemDevices = 0

            For i = 1 To ActiveDevices
                If (ProgModemDX(i) = True) Then
                    incrI(ModemDevices, 1)
                    If (ModemDevices > 1) Then
                        ProgDeviceWaiting = 2
                        Exit For
                    End If
                    ' IsReplace is True when the last dial was less than 8 of these units ago. For
                    ' example, a difference of 5 gives True, while 8 or more gives False.
                    ModemWaitTime = TagesSekDiff(LastModemIndex)
                    Dim IsReplace As Boolean
                    IsReplace = (ModemWaitTime < 8)
                    DC.DialAndProg(xDevice(i).DeviceNr, IsReplace)
                    ' Clearing the flag before the next loop pass keeps the same device from being
                    ' dialed again.
                    ProgModemDX(i) = False
                    LastModemIndex = TagesSekNow()
                    If (CancelProgram = True) Then Exit For
                End If
            Next i
            ' The flag arrays are only erased when nothing is left waiting. Otherwise the pending
            ' flags must survive for the next call.
            If (ProgDeviceWaiting = 0) Then
                Erase ProgGeraetDX
                Erase ProgModemDX
            End If

        Else
            ' A fresh ProgDeviceX holds only this device. Every Prog_* step called with -1
            ' therefore targets just xdev.
            ReDim ProgDeviceX(ActiveDevices)
            ProgDeviceX(xdev) = True
            ProgGeraetDX(xdev) = False
            ' While this is set, Prog_Ferien and Prog_Feiertage mark an offline device in
            ' ProgFailed instead of queuing a failed-command entry. Check_ProgFailed then handles
            ' it.
            LocalProgIsActive = True

            ReDim ProgFailed(ActiveDevices)
            Display_ProgStart(xdev)


            ' Steps run in a fixed order. After each one, the next runs only while
            ' ProgDeviceX(xdev) is still True, so a dropped device skips all later steps. Only a
            ' drop here sets CancelProg.
            Prog_Sommerzeit(-1)
            Check_ProgFailed()
            If (ProgDeviceX(xdev) = False) Then CancelProg = True
            If (CancelProg = False) Then
                Prog_Feiertage(-1)
                Check_ProgFailed()
                If (ProgDeviceX(xdev) = True) Then
                    Prog_Ferien(-1)
                    Check_ProgFailed()
                End If
                If (ProgDeviceX(xdev) = True) Then
                    If (Get_Zeitzonen_XX = True) Then

                        ' Zone numbers 1 to 31 are tried. Only those marked in ZzoneDa are sent,
                        ' each as its own string argument.
                        For i = 1 To 31
                            If (ZzoneDa(i) = True) Then
                                Prog_Zeitzone(-1, CStr(i))
                                Check_ProgFailed()
                            End If
                        Next i
                    End If
                End If
                If (ProgDeviceX(xdev) = True) Then
                    Prog_SPS_Config(-1, False)
                    Check_ProgFailed()
                End If
                If (ProgDeviceX(xdev) = True) Then
                    Prog_tTyp2_Config(-1)
                    Check_ProgFailed()
                End If
                If (ProgDeviceX(xdev) = True) Then
                    ' Existing Stamm data is deleted before the Check_Stamm* routines run and
                    ' Insert_Stamm_All rewrites it. Reversing this order would remove the freshly
                    ' inserted data.
                    Delete_Stamm_All(-1)
                    Check_ProgFailed()
                End If
                If (ProgDeviceX(xdev) = True) Then
                    Check_StammGueltigVon()
                    Check_StammGueltigBis()
                    Check_StammGueltigX()
                    Check_StammTempRechteBis()
                    Check_StammTempRechteVon()
                    Insert_Stamm_All(-1)
                    Check_ProgFailed()
                End If
                If (ProgDeviceX(xdev) = True) Then
                    ' The transfer mode flags choose between index and blacklist programming. If
                    ' neither flag is set, only Check_ProgFailed runs.
                    If (PRO_TRSMODE_INDIZIERT) Then
                        PRO_IndexProg(xdev)
                    ElseIf (PRO_TRSMODE_INTELLIGENT) Then
                        PRO_BlacklistProg(xdev)
                    End If
                    Check_ProgFailed()
                End If
                ' Reached only if every earlier step kept the device, so success is displayed only
                ' for a complete run.
                If (ProgDeviceX(xdev) = True) Then
                    PRO_ShutDownRF(xdev)
                    Display_ProgOk(xdev)
                End If
            End If
            LocalProgIsActive = False
            Erase ProgFailed
            Dim ModemWait As Boolean
            ModemWait = False
            ' Any device still flagged for local or modem programming keeps the flag arrays and
            ' sets ProgDeviceWaiting = 2.
            For i = 1 To ActiveDevices
                If (ProgGeraetDX(i) = True) Or (ProgModemDX(i) = True) Then

                    ModemWait = True
                    Exit For
                End If
            Next i
            If (ModemWait = True) Then
                ProgDeviceWaiting = 2
            Else
                Erase ProgGeraetDX
                Erase ProgModemDX
            End If
            Erase ProgDeviceX
            ' A cancelled run returns here, so the LowHighLevelDone reset and Set_LoHi_CheckValue
            ' below are skipped.
            If (CancelProg = True) Then
                DC.ProgIsActive = False
                Exit Sub
            End If
        End If
        '.............................................................................
        CheckMsgDone = False
        ' Each device's LowHighLevelDone is reset to 0. Set_LoHi_CheckValue gets True only for
        ' index 1.
        For i = 1 To ActiveDevices
            If (xDevice(i).LowHighLevelDone <> 0) Then
                xDevice(i).LowHighLevelDone = 0
            End If
            Set_LoHi_CheckValue(xDevice(i), (i = 1))
        Next i
        DC.ProgIsActive = False

    End Sub


    ''' <summary>
    ''' Writes an "O" journal entry to TBL_LESER. The entry holds the device name with the lg(147)
    ''' text, the operator name in lower case inside angle brackets, and the device's DeviceMndt.
    ''' </summary>
    Public Sub Journalize_Ok_Device(ByRef xdev As CONFIG.DeviceType)
        '.....................................................................................
        Dim lgtext As String

        lgtext = LeserName20(xdev.DeviceNr, xdev.DeviceTyp.Value, xdev.LeserNr, xdev.DeviceDesc) & " : " & lg(147)
        Dim lgbed As String
        lgbed = "<" & LCase(bediener) & ">"
        Write_Journal("O", TBL_LESER, lgtext, lgbed, xdev.DeviceMndt, True)
    End Sub

    ''' <summary>
    ''' Runs xblock passes, with xRetryCount going from 1 to xblock. Each pass sends step 1 to every
    ''' device with OnlineStatus -3, waits with Do_WaitData, then sends step 2. xblock = 0 sends
    ''' nothing and returns "". The return value is filled only for M, M8°, S8X, R8° and V8.
    ''' </summary>
    Public Function progdev(ByVal xblock As Integer, ByVal cmd As String, Optional ByVal OptEepAdr As Integer = -1) As String
        Dim xResult As String = ""
        progdev = ""
        Dim ModemAccess As Boolean
        Dim ActDevice As Integer
        If (xblock <> 0) Then
            '.....................................................................................
            ReDim ProgFailed(ActiveDevices)
            ModemAccess = False
            Dim xRetryCount As Integer
            Dim xProgDevice As Integer
            Dim Keyline As String = ""
            Dim SngKeyCount As Integer
            Dim TotalKeyCount As Integer
            Dim TeileX As Integer
            Dim AnzProgVorgaenge As Integer
            Do
                xRetryCount += 1
                xProgDevice = 0
                For ActDevice = 1 To ActiveDevices
                    If (xDevice(ActDevice).OnlineStatus = -3) Then
                        Select Case cmd
                            Case "B"
                                dalbevio.Set_EpromAddr(xEpromLen, xEpromAdr)
                                dalbevio.Set_EpromHexBuf(xEpromBuf)
                            Case "F8", "G8"
                                ' For F8 and G8, the pass number picks which SPS_EpromLen and
                                ' SPS_EpromBuf entry is sent in that pass.
                                dalbevio.Set_EpromAddr(SPS_EpromLen(xRetryCount), OptEepAdr)
                                dalbevio.Set_EpromHexBuf(SPS_EpromBuf(xRetryCount))
                            Case "G", "F"
                                dalbevio.KeyDevice = ActDevice
                                TotalKeyCount = dalbevio.DeviceKeyCount
                                Select Case xDevice(ActDevice).DeviceTyp.Value
                                    Case "15", "22", "32", "34", "36", "3E", "3F", "4B", "4F"
                                        If (cmd = "F") Then
                                            AnzProgVorgaenge = 5
                                        Else
                                            AnzProgVorgaenge = 20
                                        End If
                                    Case "3C"
                                        If (cmd = "F") Then
                                            AnzProgVorgaenge = 20
                                        Else
                                            AnzProgVorgaenge = 50
                                        End If
                                    Case Else
                                        AnzProgVorgaenge = 10
                                End Select
                                ' TeileX is the number of parts needed to send all keys, rounded
                                ' up. CBool(True) converts to -1 and Math.Abs makes it 1. For
                                ' example, 47 keys with AnzProgVorgaenge = 20 gives 2 + 1 = 3
                                ' parts.
                                TeileX = TotalKeyCount \ AnzProgVorgaenge + Math.Abs(CInt(CBool(TotalKeyCount Mod AnzProgVorgaenge <> 0)))
                                ' Once the pass number exceeds the part count, here on pass 4 of
                                ' that example, status -2 excludes the device from all further
                                ' sends in this call.
                                If (TeileX < xRetryCount) Then
                                    xDevice(ActDevice).OnlineStatus = -2
                                End If
                            Case "M"
                                ModemAccess = True
                            Case "M8°"
                                ModemAccess = True
                        End Select
                        If (xDevice(ActDevice).OnlineStatus <> -2) Then
                            If (Send_DalbeVio(xDevice(ActDevice), cmd, xRetryCount, 1, Keyline, ModemAccess) = True) Then
                                xProgDevice = ActDevice
                                xDevice(ActDevice).Step1Done = True
                                If (IPDeviceIncluded = False) Then
                                    IPDeviceIncluded = (xDevice(ActDevice).IP_Adresse <> "")
                                End If
                            Else
                                ' A failed device leaves status -3: it becomes 0 during modem
                                ' programming and 1 otherwise. Later passes and phases then skip
                                ' it.
                                If (ModemProgIsActive = True) Then
                                    xDevice(ActDevice).OnlineStatus = 0
                                Else
                                    xDevice(ActDevice).OnlineStatus = 1
                                End If
                                ProgFailed(ActDevice) = True
                            End If
                        End If
                    End If
                Next ActDevice
                '.............................................................................. 
                If (xProgDevice > 0) Then
                    ' xProgDevice holds the highest index that accepted step 1. Only that index is
                    ' passed to Do_WaitData.
                    Do_WaitData(cmd, xProgDevice)
                End If

                '.............................................................................. 
                For ActDevice = 1 To xProgDevice
                    If (xDevice(ActDevice).OnlineStatus = -3) Then
                        Select Case cmd
                            Case "G", "F"
                                dalbevio.KeyDevice = ActDevice
                            Case "U°", "V°"
                                dalbevio.KeyDevice = ActDevice
                        End Select
                        If (Send_DalbeVio(xDevice(ActDevice), cmd, xRetryCount, 2, Keyline, ModemAccess) = True) Then
                            ' For M, M8°, S8X and R8°, each success overwrites xResult, so the
                            ' last device and pass win. For V8, the Keyline values from all
                            ' devices and passes are concatenated.
                            Select Case cmd
                                Case "M"
                                    xResult = Keyline
                                Case "M8°"
                                    xResult = Keyline
                                Case "S8X"
                                    xResult = Keyline
                                Case "R8°"
                                    xResult = Keyline
                                Case "V8"
                                    xResult = xResult & Keyline
                            End Select
                        Else
                            If (ModemProgIsActive = True) Then
                                xDevice(ActDevice).OnlineStatus = 0
                            Else
                                xDevice(ActDevice).OnlineStatus = 1
                            End If
                            ProgFailed(ActDevice) = True
                        End If
                    End If
                Next ActDevice
            Loop While (xRetryCount < xblock)
        End If
        '.....................................................................................
        For ActDevice = 1 To ActiveDevices
            ' Statuses -3 and -2 both end as -1. For command F during ProgIsActive, the device's
            ' failed-command entry is deleted and a success is journaled.
            If (xDevice(ActDevice).OnlineStatus < -1) Then
                xDevice(ActDevice).OnlineStatus = -1
                If (ProgIsActive = True) Then
                    If (cmd = "F") Then
                        Delete_OnlineCmdFailed_Device(xDevice(ActDevice).DeviceNr)
                        Journalize_Ok_Device(xDevice(ActDevice))
                    End If
                End If
            End If
        Next ActDevice
        progdev = xResult
        '....................................................................................... 
    End Function


    ''' <summary>
    ''' Only the listed device types take this data. Any other type is skipped, or ends the sub when
    ''' a single device number is given.
    ''' </summary>
    Public Sub Prog_Ferien(ByVal DeviceNr As Integer)
        '...................................................................................
        '...................................................................................
        Dim i As Integer
        Dim lgtext As String
        ' When CancelProgram is set, the sub returns before any device is touched.
        If (CancelProgram = True) Then Exit Sub
        Dim ModemAccess As Boolean
        Select Case DeviceNr
            Case -1
                For i = 1 To ActiveDevices
                    If (ProgDeviceX(i) = True) Then
                        Select Case xDevice(i).DeviceTyp.Value
                            Case "15", "16", "22", "32", "34", "36", "3C", "3E", "3F", "4B", "4F"
                            Case Else
                                Continue For
                        End Select
                        lgtext = LeserNameX20(xDevice(i))
                        onlineF.AddToText(using1S(lg(98), lgtext), 9, False, False)


                        If (SetOnlineProgDev(xDevice(i).DeviceTyp.Value, xDevice(i).OnlineStatus) = True) Then
                            ' If preparing the data fails, or a failed-command entry can't be
                            ' inserted, the whole sub ends and any remaining devices in the loop
                            ' are not programmed.
                            If (Prepare_Ferien(xDevice(i).FTagKalenderNr) = False) Then Exit Sub
                            ' One block of P8 is sent. progdev reaches every device whose status
                            ' is -3, and ProgFailed(i) then reflects only this send.
                            progdev(1, "P8")

                            If (ProgFailed(i) = True) Then
                                If (Insert_OnlineCmdFailed(i, "FN", xDevice(i).DeviceNr, 0, "") = False) Then Exit Sub
                            End If

                        Else
                            lgtext = LeserNameX(xDevice(i))
                            If (Display_NotOnline(xDevice(i).DeviceTyp.Value, lgtext) = True) Then
                                ' During a local run, an offline device is only marked in
                                ' ProgFailed and no FN entry is queued.
                                If (LocalProgIsActive = True) Then
                                    ProgFailed(i) = True
                                Else
                                    Insert_OnlineCmdFailed(i, "FN", xDevice(i).DeviceNr, 0, "")
                                End If
                            End If
                        End If
                    End If
                Next i
            ' Mode 0 ignores ProgDeviceX and always queues an FN entry for offline devices,
            ' whether or not a local run is active.
            Case 0
                For i = 1 To ActiveDevices
                    Select Case xDevice(i).DeviceTyp.Value
                        Case "15", "16", "22", "32", "34", "36", "3C", "3E", "3F", "4B", "4F"
                        Case Else
                            Continue For
                    End Select
                    lgtext = LeserNameX20(xDevice(i))
                    onlineF.AddToText(using1S(lg(98), lgtext), 9, False, False)


                    If (SetOnlineProgDev(xDevice(i).DeviceTyp.Value, xDevice(i).OnlineStatus) = True) Then

                        If (Prepare_Ferien(xDevice(i).FTagKalenderNr) = False) Then Exit Sub
                        progdev(1, "P8")

                        If (ProgFailed(i) = True) Then
                            If (Insert_OnlineCmdFailed(i, "FN", xDevice(i).DeviceNr, 0, "") = False) Then Exit Sub
                        End If

                    Else
                        lgtext = LeserNameX(xDevice(i))
                        If (Display_NotOnline(xDevice(i).DeviceTyp.Value, lgtext) = True) Then
                            Insert_OnlineCmdFailed(i, "FN", xDevice(i).DeviceNr, 0, "")
                        End If
                    End If
                Next i
            Case Else
                ' Get_DeviceIndex returns 0 or less when the number isn't among the active
                ' devices. That case is handled as offline using name and type lookups by number.
                i = Get_DeviceIndex(DeviceNr)
                If (i > 0) Then
                    Select Case xDevice(i).DeviceTyp.Value
                        Case "15", "16", "22", "32", "34", "36", "3C", "3E", "3F", "4B", "4F"
                        Case Else
                            Exit Sub
                    End Select
                    lgtext = LeserNameX20(xDevice(i))
                    onlineF.AddToText(using1S(lg(98), lgtext), 9, False, False)


                    If (SetOnlineProgDev(xDevice(i).DeviceTyp.Value, xDevice(i).OnlineStatus) = True) Then
                        If (Prepare_Ferien(xDevice(i).FTagKalenderNr) = False) Then Exit Sub
                        progdev(1, "P8")
                        If (ProgFailed(i) = True) Then
                            If (Insert_OnlineCmdFailed(i, "FN", xDevice(i).DeviceNr, 0, "") = False) Then Exit Sub
                        End If
                    Else
                        lgtext = LeserNameX(xDevice(i))
                        If (Display_NotOnline(xDevice(i).DeviceTyp.Value, lgtext) = True) Then
                            Insert_OnlineCmdFailed(i, "FN", xDevice(i).DeviceNr, 0, "")
                        End If
                    End If
                Else
                    lgtext = Get_LeserName20(DeviceNr)
                    onlineF.AddToText(using1S(lg(98), lgtext), 9, False, False)


                    lgtext = Get_LeserName(DeviceNr)
                    Dim xDeviceTyp As String
                    xDeviceTyp = Get_DeviceTyp(DeviceNr, ModemAccess)
                    If (Display_NotOnline(xDeviceTyp, lgtext) = True) Then
                        ' The device index 0 is used here because the device has no slot in
                        ' xDevice.
                        Insert_OnlineCmdFailed(0, "FN", DeviceNr, 0, "")
                    End If
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Follows the same pattern as Prog_Ferien, using command K and failed code FE. The type
    ''' filters differ by mode: -1 has none, 0 skips 0A, 0B and 17, and a single device skips only
    ''' 17.
    ''' </summary>
    Public Sub Prog_Feiertage(ByVal DeviceNr As Integer)
        '....................................................................................
        '....................................................................................
        Dim i As Integer
        Dim lgtext As String
        If (CancelProgram = True) Then Exit Sub
        '..................................................................................... 
        Dim ModemAccess As Boolean
        Select Case DeviceNr
            Case -1
                For i = 1 To ActiveDevices
                    If (ProgDeviceX(i) = True) Then
                        lgtext = LeserNameX20(xDevice(i))
                        ' The FTagKalenderNr of the device is shown in the progress text. An
                        ' unknown device shows an empty value instead.
                        onlineF.AddToText(using2S(lg(97), CStr(xDevice(i).FTagKalenderNr), lgtext), 9, False, False)


                        If (SetOnlineProgDev(xDevice(i).DeviceTyp.Value, xDevice(i).OnlineStatus) = True) Then

                            If (Prepare_Feiertage(xDevice(i).FTagKalenderNr) = False) Then Exit Sub
                            progdev(1, "K")
                            If (ProgFailed(i) = True) Then
                                If (Insert_OnlineCmdFailed(i, "FE", xDevice(i).DeviceNr, 0, "") = False) Then Exit Sub
                            End If
                        Else
                            lgtext = LeserNameX(xDevice(i))
                            If (Display_NotOnline(xDevice(i).DeviceTyp.Value, lgtext) = True) Then
                                If (LocalProgIsActive = True) Then
                                    ProgFailed(i) = True
                                Else
                                    Insert_OnlineCmdFailed(i, "FE", xDevice(i).DeviceNr, 0, "")
                                End If
                            End If
                        End If
                    End If
                Next i
            Case 0
                For i = 1 To ActiveDevices
                    Select Case xDevice(i).DeviceTyp.Value
                        Case "0A", "0B", "17"
                            Continue For
                    End Select
                    lgtext = LeserNameX20(xDevice(i))
                    onlineF.AddToText(using2S(lg(97), CStr(xDevice(i).FTagKalenderNr), lgtext), 9, False, False)


                    If (SetOnlineProgDev(xDevice(i).DeviceTyp.Value, xDevice(i).OnlineStatus) = True) Then
                        If (Prepare_Feiertage(xDevice(i).FTagKalenderNr) = False) Then Exit Sub
                        progdev(1, "K")
                        If (ProgFailed(i) = True) Then
                            If (Insert_OnlineCmdFailed(i, "FE", xDevice(i).DeviceNr, 0, "") = False) Then Exit Sub
                        End If
                    Else
                        lgtext = LeserNameX(xDevice(i))
                        If (Display_NotOnline(xDevice(i).DeviceTyp.Value, lgtext) = True) Then
                            Insert_OnlineCmdFailed(i, "FE", xDevice(i).DeviceNr, 0, "")
                        End If
                    End If
                Next i
            Case Else
                Dim xDevIdx As Integer
                xDevIdx = Get_DeviceIndex(DeviceNr)
                If (xDevIdx > 0) Then
                    Select Case xDevice(xDevIdx).DeviceTyp.Value
                        Case "17"
                        Case Else
                            lgtext = LeserNameX20(xDevice(xDevIdx))
                            onlineF.AddToText(using2S(lg(97), CStr(xDevice(xDevIdx).FTagKalenderNr), lgtext), 9, False, False)
                            If (SetOnlineProgDev(xDevice(xDevIdx).DeviceTyp.Value, xDevice(xDevIdx).OnlineStatus) = True) Then
                                If (Prepare_Feiertage(xDevice(xDevIdx).FTagKalenderNr) = False) Then Exit Sub
                                progdev(1, "K")
                                If (ProgFailed(xDevIdx) = True) Then
                                    If (Insert_OnlineCmdFailed(xDevIdx, "FE", xDevice(xDevIdx).DeviceNr, 0, "") = False) Then Exit Sub
                                End If
                            Else
                                lgtext = LeserNameX(xDevice(xDevIdx))
                                If (Display_NotOnline(xDevice(xDevIdx).DeviceTyp.Value, lgtext) = True) Then
                                    Insert_OnlineCmdFailed(xDevIdx, "FE", xDevice(xDevIdx).DeviceNr, 0, "")
                                End If
                            End If
                    End Select
                Else

                    Dim xDeviceTyp As String
                    xDeviceTyp = Get_DeviceTyp(DeviceNr, ModemAccess)
                    ' For an unknown device that Get_DeviceTyp reports as modem access, nothing is
                    ' displayed or queued.
                    If (ModemAccess = True) Then Exit Sub
                    If (xDeviceTyp <> "17") Then
                        lgtext = Get_LeserName20(DeviceNr)
                        onlineF.AddToText(using2S(lg(97), "", lgtext), 9, False, False)
                        lgtext = Get_LeserName(DeviceNr)
                        If (Display_NotOnline(xDeviceTyp, lgtext) = True) Then
                            Insert_OnlineCmdFailed(0, "FE", DeviceNr, 0, "")
                        End If
                    End If
                End If
        End Select

    End Sub

End Module
