' Sends commands to access devices and handhelds through one shared dalbevio object, over a serial
' port or a socket. Send_DalbeVio gates each call and hands it to Send_DalbeVioX, which derives
' timeouts from the device type and command, and prepares the link: a socket target, protocol and
' AES key, or a COM port and IR dongle. It then calls dalbevio.Send_Command and turns the return
' code into retries, operator prompts and the text in retinfo. Module fields and static locals
' carry link, key and timing state between calls. Create_DalbeVio must run before anything that
' uses xComm1, xSock1 or dalbevio.
Imports dalvobex
Imports skwcomm4
Imports skwsock4
Imports exccom4
Imports els4.DATABASE

Partial Module DC

    ''' <summary>
    ''' Created once by Create_DalbeVio; every command, key load and handheld query goes through
    ''' this instance.
    ''' </summary>
    Public dalbevio As dalvobex.dalbevio

    ''' <summary>
    ''' Send_DalbeVioX reads index 1 as the handheld COM port and index 2 as the device COM port.
    ''' </summary>
    Public xxCOM(3) As Integer
    ''' <summary>
    ''' Serial port object made by Create_DalbeVio and shared by Init_IR_Dongle, Send_IR_Burst and
    ''' the serial path of Send_DalbeVioX, which switches its CommPort between xxCOM(1) and xxCOM(2)
    ''' only when the wanted port differs.
    ''' </summary>
    Public xComm1 As skwcomm4.xcomm
    ''' <summary>
    ''' Socket object made by Create_DalbeVio; Send_DalbeVioX sets its target, port and protocol
    ''' only when the IP or port differs from LastIP/LastPort, so repeated calls to one device reuse
    ''' the open link.
    ''' </summary>
    Public xSock1 As skwsock4.xsock
    ''' <summary>
    ''' Last socket target. An empty LastIP means the serial path is active; Send_DalbeVioX clears
    ''' LastIP to force a reconnect and a fresh key load.
    ''' </summary>
    Public LastIP As String = ""
    ''' <summary>
    ''' Compared together with LastIP; a change in either one makes Send_DalbeVioX close the socket
    ''' and reconnect.
    ''' </summary>
    Public LastPort As String = ""

    ''' <summary>
    ''' Extra milliseconds added to the reply timeout of every command when non-zero; it may be
    ''' negative, and the result is floored at 100, so a 300 ms timeout with -250 becomes 100.
    ''' </summary>
    Public AddTimeout2 As Integer
    ''' <summary>
    ''' Reset to TCP_CLOSECOUNT at the end of every Send_DalbeVio call while a socket target is
    ''' remembered in LastIP.
    ''' </summary>
    Public TCP_CloseCounter As Integer

    ''' <summary>
    ''' 400 ms: passed to dalbevio.Send_Command as its first timeout, and reused as the pause
    ''' between many retries and as the ACK wait in Send_IR_Burst.
    ''' </summary>
    Public Const MAX_TIMEOUT1 As Integer = 400
    ''' <summary>
    ''' 1000 ms: default data wait per send, lower clamp for the IR burst time and pause between
    ''' status-1 retries.
    ''' </summary>
    Public Const MAX_WAITDATA As Integer = 1000
    ''' <summary>
    ''' Default reply timeout that Send_DalbeVioX starts from before the per-device and per-command
    ''' overrides.
    ''' </summary>
    Const MAX_TIMEOUT2 As Integer = 600
    ''' <summary>
    ''' Longer handheld reply timeouts: L1 for most handheld reads and D8, L2 for F, H, S1, S2, C8
    ''' and F8 on handhelds that match none of the recognised kinds.
    ''' </summary>
    Const MAX_TIMEOUT2_L1 As Integer = 4000
    Const MAX_TIMEOUT2_L2 As Integer = 30000
    ''' <summary>
    ''' Retry limits in Send_DalbeVioX: TIMEOUT1 for return codes -8 and 20, TIMEOUT2 for -7,
    ''' TIMEOUT2x for -3, STATUS1 for return code 1, AUSWERT1 for -5 and AUSWERT2 for -2.
    ''' </summary>
    Const MAX_TIMEOUT1_RETRY As Integer = 3
    Const MAX_TIMEOUT2_RETRY As Integer = 3
    Const MAX_TIMEOUT2x_RETRY As Integer = 3
    Const MAX_STATUS1_RETRY As Integer = 7
    Const MAX_AUSWERT1_RETRY As Integer = 3
    Const MAX_AUSWERT2_RETRY As Integer = 3

    ''' <summary>
    ''' Also the re-init window of Init_IR_Dongle, in the units TimeToInteger6 returns, and the
    ''' padding width in the retry prompts.
    ''' </summary>
    Const TCP_CLOSECOUNT As Integer = 10
    ''' <summary>
    ''' Dongle modes for the handheld side (IRDongle1) and the device side (IRDongle2). Zero
    ''' disables IR burst handling, and Init_IR_Dongle runs its line-toggling sequence only for mode
    ''' 1.
    ''' </summary>
    Public IRDongle1 As Integer
    Public IRDongle2 As Integer
    ''' <summary>
    ''' Set when the operator cancels a prompt; cleared at the start of every Send_DalbeVio call
    ''' and checked before each send.
    ''' </summary>
    Public DC_CancelRequest As Boolean
    ''' <summary>
    ''' Guard against re-entry: the wait loops call DoEvents, which can let the UI start another
    ''' Send_DalbeVio while one is running.
    ''' </summary>
    Public DC_Busy As Boolean
    ''' <summary>
    ''' When set, Init_IR_Dongle and Send_IR_Burst return True at once, device-side IR bursts are
    ''' not awaited, Get_WaitData adds 300 ms, and PRO and PTG H commands get short timeouts.
    ''' </summary>
    Public ModemProgIsActive As Boolean
    ''' <summary>
    ''' Adds 300 ms in the next Get_WaitData call without a data request; every Get_WaitData call
    ''' clears it, so it lasts for one call.
    ''' </summary>
    Public IPDeviceIncluded As Boolean


    ''' <summary>
    ''' Closes the port only if it is open; any error is shown to the user outside debug mode and is
    ''' never raised to the caller.
    ''' </summary>
    Sub CloseComm(xcomm As xcomm)

        On Error GoTo ErrorHandler

        If xcomm.PortOpen Then xcomm.PortOpen = False

ExitHere:
        Exit Sub

ErrorHandler:
        If Not DO_DEBUGMODE Then Display_ErrMsg(Err, "DC", "CloseComm")
        Resume ExitHere

    End Sub

    ''' <summary>
    ''' Same as CloseComm for the socket, optionally pumping pending events before closing.
    ''' </summary>
    Sub CloseSock(xsock As xsock, Optional Do_Events As Boolean = True)

        On Error GoTo ErrorHandler

        If Do_Events Then DoEvents(False)

        If xsock.PortOpen Then xsock.PortOpen = False

ExitHere:
        Exit Sub

ErrorHandler:
        If Not DO_DEBUGMODE Then Display_ErrMsg(Err, "DC", "CloseSock")
        Resume ExitHere

    End Sub

    ''' <summary>
    ''' Writes the three secret-key blocks with command 9, trying each block up to four times 200 ms
    ''' apart and comparing the hex of the reply with the block just written. Always returns True; a
    ''' failed block only shows a message in debug mode.
    ''' </summary>
    Private Function Write_SecretKey_Unused(ByRef xdev As DeviceType, IsHandheld As Boolean) As Boolean

        Dim x As Integer
        Dim Key1, Key2 As String
        Dim Success, WasSet As Boolean

        Dim retinfo As String = ""
        ' The EEPROM address is set once here; the second and third blocks are sent without
        ' setting it again.
        dalbevio.Set_EpromAddr(4, -1)

        '1 -- Write Bytes 0-3 ....
        Key1 = "00457386"
        dalbevio.Set_EpromHexBuf(Key1)
        For x = 1 To 4
            If Not Send_DalbeVio(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, "9", 96, 2, IsHandheld, retinfo) Then GoTo ErrExit
            Key2 = StringToHex2x(retinfo, False)
            WasSet = (Key2 = Key1)
            If WasSet Then Exit For
            Pause(200)
        Next
        If Not WasSet Then GoTo ErrExit

        Pause(40)

        '2 -- Write Bytes 4-7 ....
        Key1 = "01235377"
        dalbevio.Set_EpromHexBuf(Key1)
        For x = 1 To 4
            If Not Send_DalbeVio(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, "9", 96, 2, IsHandheld, retinfo) Then GoTo ErrExit
            Key2 = StringToHex2x(retinfo, False)
            WasSet = (Key2 = Key1)
            If WasSet Then Exit For
            Pause(200)
        Next
        If Not WasSet Then GoTo ErrExit

        Pause(40)

        '3 -- Write Bytes 8-11 ....
        Key1 = "02659200"
        dalbevio.Set_EpromHexBuf(Key1)
        For x = 1 To 4
            If Not Send_DalbeVio(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, "9", 96, 2, IsHandheld, retinfo) Then GoTo ErrExit
            Key2 = StringToHex2x(retinfo, False)
            ' Only the first six hex digits (three bytes) of the third block are compared. A reply
            ' with BBBB at digits 5-8 sets Success, which the debug message reports as a key
            ' already written.
            WasSet = (Mid(Key2, 1, 6) = Mid(Key1, 1, 6))
            If Not WasSet AndAlso Mid(Key2, 5, 4) = "BBBB" Then
                Success = True
                Exit For
            End If
            If WasSet Then Exit For
            Pause(200)
        Next
        If Not WasSet Then GoTo ErrExit

        Pause(40)

ExitTrue:
        Return True

ErrExit:
        If Not DO_DEBUGMODE Then GoTo ExitTrue
        Dim retxt As String
        If Success Then
            retxt = "Secret-Key konnte nicht in den ID-Geber geschrieben werden.!" & vbNewLine
            retxt &= "(Secret-Key ist bereits geschrieben.)"
        Else
            retxt = "Secret-Key konnte nicht in den ID-Geber geschrieben werden.!"
        End If
        MsgBox1(retxt, MsgBoxStyle.Exclamation, "DEBUG")
        GoTo ExitTrue

    End Function

    ''' <summary>
    ''' Runs the whole three-block write up to four times, pausing MAX_TIMEOUT1 between rounds; a
    ''' readback mismatch restarts from block 1. Always returns True, and only debug mode shows that
    ''' the key was not written.
    ''' </summary>
    Function Write_SecretKey(ByRef xdev As DeviceType, IsHandheld As Boolean) As Boolean

        Dim Success, WasSet As Boolean
        Dim retxt As String
        Dim Result As String
        Dim Key1, Key2 As String
        Dim Retries As Integer = 4

        ' ----------------------------------------------------------------------------------------
        ' (R)  write secret-key four times - to compensate transmission errors ...
        ' (R)  fix: 22.04.13 ...
        ' ----------------------------------------------------------------------------------------

        Do
            Result = ""
            ' Called on every round, so a restart begins with the same address setting as the
            ' first round.
            dalbevio.Set_EpromAddr(4, -1)

            '1 -- Write Bytes 0-3 ....
            Key1 = "00457386"
            dalbevio.Set_EpromHexBuf(Key1)
            If Not Send_DalbeVio(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, "9", 96, 2, IsHandheld, Result) Then
                ' A send failure sets Retries to 1, so the decrement at NextTry ends the loop with
                ' no further round.
                Retries = 1
                GoTo NextTry
            End If
            Key2 = StringToHex2x(Result, False)
            WasSet = (Key2 = Key1)
            If Not WasSet Then GoTo NextTry

            Pause(40)

            '2 -- Write Bytes 4-7 ....
            Key1 = "01235377"
            dalbevio.Set_EpromHexBuf(Key1)
            If Not Send_DalbeVio(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, "9", 96, 2, IsHandheld, Result) Then
                Retries = 1
                GoTo NextTry
            End If
            Key2 = StringToHex2x(Result, False)
            WasSet = (Key2 = Key1)
            If Not WasSet Then GoTo NextTry

            Pause(40)

            '3 -- Write Bytes 8-11 ....
            Key1 = "02659200"
            dalbevio.Set_EpromHexBuf(Key1)
            If Not Send_DalbeVio(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, "9", 96, 2, IsHandheld, Result) Then
                Retries = 1
                GoTo NextTry
            End If
            Key2 = StringToHex2x(Result, False)
            ' The third readback must equal the key's first six hex digits followed by
            ' TYP_ZYL_PRO_42, so with 02659200 it must read 02659242; that match returns at once.
            WasSet = (Key2 = Mid(Key1, 1, 6) & TYP_ZYL_PRO_42)
            If WasSet Then GoTo ExitTrue
            ' A reply with BBBB at digits 5-8 stops retrying and sets Success for the debug
            ' message.
            If Mid(Key2, 5, 4) = "BBBB" Then
                Success = True
                Exit Do
            End If

NextTry:
            Retries -= 1
            If Retries > 0 Then Pause(MAX_TIMEOUT1)

        Loop While Retries > 0

        If DO_DEBUGMODE Then
            If Success Then
                retxt = "Secret-Key konnte nicht in den ID-Geber geschrieben werden.!" & vbNewLine
                retxt &= "(Secret-Key ist bereits geschrieben.)"
            Else
                retxt = "Secret-Key konnte nicht in den ID-Geber geschrieben werden.!"
            End If
            MsgBox1(retxt, MsgBoxStyle.Exclamation, "DEBUG")
        End If

ExitTrue:
        Write_SecretKey = True
        Exit Function

    End Function

    ''' <summary>
    ''' Picks TCP when the device's DX_S0 value is 2, 3 or 4, and UDP for any other value; the Err
    ''' flag from the lookup is not consulted, so the returned value alone decides.
    ''' </summary>
    Private Sub Set_IPProtocol(DeviceTyp As String, DeviceSNumber As String)

        Dim Err As Boolean
        Dim Result As Integer
        Dim sWhere As String = Using2S("where DeviceTyp='#' and DeviceSerienNr='#'", DeviceTyp, DeviceSNumber)

        Result = Get_Result("quadalin.Devices", "DX_S0", sWhere, Err)

        If Result = 2 Or Result = 3 Or Result = 4 Then
            xSock1.xProtocol = xsock.ProtocolEnum.TCP
        Else
            xSock1.xProtocol = xsock.ProtocolEnum.UDP
        End If

    End Sub

    ''' <summary>
    ''' Loads the per-device AES key into dalbevio for TCP links. Returns False, leaving dalbevio's
    ''' THK state unchanged, when the stored field does not have the expected length.
    ''' </summary>
    Private Function THK_SetAES128Key(DeviceTyp As String, DeviceSNr As String) As Boolean

        Dim sWhere, Result, sField As String
        Dim Err As Boolean

        Select Case DeviceTyp
            ' These types take the PRO key instead: THK_AESCount is zeroed and the PRO lookup
            ' result is returned.
            Case TYP_BSL_PRO_22,
                 TYP_ZYL_PRO_4B,
                 TYP_ZYL_PRO_4F
                Dim ProResult As Boolean = PRO_SetAES128Key(DeviceTyp, DeviceSNr, False)
                dalbevio.THK_AESCount = 0
                Return ProResult
            Case Else
        End Select

        '1 -- Read THK-Key ....
        sWhere = Using2S("where DeviceTyp='#' and DeviceSerienNr='#'", DeviceTyp, DeviceSNr)
        sField = Get_Field("quadalin.Devices", "DX_C3", sWhere, Err, False)

        ' A usable DX_C3 value is exactly 46 characters; its last 32 characters, from position 15,
        ' are the hex key, loaded as the single entry at index 1.
        If Len(sField) = 46 Then
            '2 -- Clear AES-Key in dalbevio
            dalbevio.THK_AESCount = 1
            dalbevio.THK_AESIndex = 1
            '3 -- Set AES-Key in dalbevio
            Result = Mid(sField, 15, 32)
            dalbevio.THK_SetAESKeyBuf32(Result, True)

            Return True
        End If

    End Function

    ''' <summary>
    ''' Loads the PRO AES key for one device into dalbevio and caches which device it belongs to in
    ''' static locals, so repeated calls for the same device skip the database. A blank DeviceTyp
    ''' clears the cache. With CheckForLastDevice set, it only reports whether the cached key is
    ''' this device's, returning False instead of loading; Send_DalbeVioX uses that to force a
    ''' reconnect.
    ''' </summary>
    Public Function PRO_SetAES128Key(DeviceTyp As String, DeviceSNr As String, Optional CheckForLastDevice As Boolean = False) As Boolean

        Static LastDeviceTyp As String = ""
        Static LastDeviceSNr As String = ""
        Static AES128Key As String = ""
        Dim Err As Boolean
        Dim FieldName As String
        Dim sWhere As String

        If Trim(DeviceTyp) = "" Then
            LastDeviceTyp = ""
            LastDeviceSNr = ""
            AES128Key = ""
            Return True
        End If

        If DeviceTyp = LastDeviceTyp AndAlso DeviceSNr = LastDeviceSNr Then Return True
        If CheckForLastDevice Then Return False

        '1 -- Read PRO-Key ....
        sWhere = Using2S("where DeviceTyp='#' and DeviceSerienNr='#'", DeviceTyp, DeviceSNr)
        FieldName = "DX_C1"
        AES128Key = Get_Field("quadalin.Devices", FieldName, sWhere, Err, False)

        ' A 34-character value ending in xx is accepted by dropping the suffix, so 32 hex digits
        ' plus xx become the 32 digits.
        If Len(AES128Key) = 34 Then
            Dim ex = "xx"
            If Right(AES128Key, 2) = ex Then
                ex = Left(AES128Key, 32)
                AES128Key = ex
            End If
        End If

        ' On a bad key, dalbevio's buffer is overwritten and the cache cleared, so the previous
        ' device's key is not reused and the next call retries the lookup.
        If Len(AES128Key) <> 32 Then
            AES128Key = StringS("0", 32)
            '2 -- Clear AES-Key in dalbevio
            dalbevio.PRO_SetAESKeyBuf32(AES128Key, False)
            LastDeviceTyp = ""
            LastDeviceSNr = ""
            AES128Key = ""
            Return False
        Else
            '2 -- Set AES-Key in dalbevio
            dalbevio.PRO_SetAESKeyBuf32(AES128Key, True)
            LastDeviceTyp = DeviceTyp
            LastDeviceSNr = DeviceSNr
            Return True
        End If

    End Function

    ''' <summary>
    ''' Reconfigures the serial port for the IR dongle of the chosen side and returns True at once
    ''' in modem mode. With DoTimeCheck it skips all work when the last init was less than
    ''' TCP_CLOSECOUNT time units ago for the same DeviceTyp and a matching side. A skipped call
    ''' returns False, because only the full path sets the result.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function Init_IR_Dongle(DeviceTyp As String, IsPDA As Boolean, DoTimeCheck As Boolean) As Boolean

        If ModemProgIsActive Then Return True

        Static DeviceTyp_last As String
        Static WasCheckedAt As Integer
        Static LastIsPDA As Integer

        Dim wSetting As String
        Dim NrOfSyncs, IntCounter As Integer
        Dim TimeVal As Integer

        If DoTimeCheck Then
            TimeVal = TimeToInteger6()
            ' A stored time later than now counts as stale and forces a re-init; otherwise the
            ' elapsed difference decides. The side check skips when IsPDA is set and the last side
            ' was 1, or whenever the last side was 2.
            If Not (WasCheckedAt > TimeVal Or (TimeVal - WasCheckedAt >= TCP_CLOSECOUNT)) Then
                If DeviceTyp = DeviceTyp_last Then
                    If IsPDA And LastIsPDA = 1 Then
                        GoTo ExitTrue
                    ElseIf LastIsPDA = 2 Then
                        GoTo ExitTrue
                    End If
                End If
            End If
        End If

        ' The port is closed before reconfiguring. For dongle modes other than 1 it stays closed,
        ' yet the time and type are still recorded below.
        If xComm1.PortOpen Then
            xComm1.PortOpen = False
            DoWait(100)
        End If

        Dim IRDongle As Integer

        If IsPDA Then
            IRDongle = IRDongle1
            LastIsPDA = 1
        Else
            IRDongle = IRDongle2
            LastIsPDA = 2
        End If

        Select Case IRDongle
            Case 1 'IrDA-Snooper-Dongle ...
                If DeviceTyp = TYP_STG_OEM Then
                    wSetting = dalbevio.OEM_ComSettings
                ElseIf DeviceTyp = TYP_STG_BUT Then
                    wSetting = dalbevio.BUT_ComSettings
                Else
                    wSetting = dalbevio.ACM_ComSettings
                End If

                DisplayDebug(Format2("Init_IR_Dongle", wSetting))

                ' The first four characters of the settings string choose the number of RTS
                ' pulses: 1920 gives 1, 5760 gives 2, 1152 gives 3, 3840 gives 4 and anything else
                ' none, so a setting beginning 5760 gets two low/high RTS pulses.
                Select Case Left(wSetting, 4)
                    Case "1920" : NrOfSyncs = 1
                    Case "5760" : NrOfSyncs = 2
                    Case "1152" : NrOfSyncs = 3
                    Case "3840" : NrOfSyncs = 4
                    Case Else : NrOfSyncs = 0
                End Select

                ' The port is opened with RTS and DTR low, then both are raised, DTR is pulsed
                ' once and RTS is pulsed; the wanted line settings are applied only after this
                ' sequence.
                xComm1.RTSEnable = False
                xComm1.DTREnable = False
                xComm1.PortOpen = True
                DoWait(1)

                xComm1.RTSEnable = True
                xComm1.DTREnable = True
                DoWait(100)

                xComm1.DTREnable = False
                DoWait(1)
                xComm1.DTREnable = True
                DoWait(1)

                For IntCounter = 1 To NrOfSyncs
                    xComm1.RTSEnable = False
                    DoWait(1)
                    xComm1.RTSEnable = True
                    DoWait(1)
                Next

                xComm1.Settings = wSetting
                DoWait(50)
                DoEvents(False)

        End Select

        ' Recorded only after a full init, so the time check above compares against the last real
        ' reconfiguration.
        DeviceTyp_last = DeviceTyp
        WasCheckedAt = TimeToInteger6()
        Init_IR_Dongle = True

ExitTrue:

    End Function

    ''' <summary>
    ''' Sends a long fill pattern on the serial port to the PRO/BSL cylinder types and waits up to
    ''' MAX_TIMEOUT1 for ACK in the reply. Any other type, a cancel request, an IRDongle2 of 0 or a
    ''' closed port returns True without sending.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function Send_IR_Burst(DeviceTyp As String) As Boolean

        If ModemProgIsActive Then Return True

        Static BuffLen As Integer
        Dim IR_Burst_Time As Integer
        Dim WtBuf As String

        Select Case DeviceTyp
            Case TYP_BSL_PRO_20,
                 TYP_BSL_PRO_21,
                 TYP_BSL_PRO_22,
                 TYP_ZYL_PRO_40,
                 TYP_ZYL_PRO_41,
                 TYP_ZYL_PRO_42,
                 TYP_ZYL_PRO_49,
                 TYP_ZYL_PRO_4B,
                 TYP_ZYL_PRO_4D,
                 TYP_ZYL_PRO_4F
            Case Else
                Return True
        End Select

        If DC_CancelRequest Then Return True
        If IRDongle2 = 0 Then Return True
        If Not xComm1.PortOpen Then Return True

        DisplayDebug("IR-Burst...")

        ' The pattern length is computed once and kept in a static. The IR_Burst_Time setting
        ' (default 2000) is clamped to 1000..5000 ms, saved back and scaled by 3890/1000, then
        ' rounded up to even: 2000 gives 7780, and 1500 gives 5835, bumped to 5836.
        If BuffLen = 0 Then

            IR_Burst_Time = valI(GetSetting(AppTitle, "Settings", "IR_Burst_Time", 2000))

            If IR_Burst_Time < MAX_WAITDATA Then IR_Burst_Time = MAX_WAITDATA
            If IR_Burst_Time > 5000 Then IR_Burst_Time = 5000
            SaveSetting(AppTitle, "Settings", "IR_Burst_Time", IR_Burst_Time)

            BuffLen = CInt(IR_Burst_Time / 1000 * 3890)
            If BuffLen Mod 2 = 1 Then BuffLen += 1

        End If

        ' The buffer holds BuffLen bytes of alternating 255/165 pairs, then five tail bytes
        ' written at BuffLen+1, which fill the extra five spaces exactly.
        Dim WriteBuf As String = StringS(" ", BuffLen + 5)
        Dim xcount As Integer
        For xcount = 1 To BuffLen Step 2
            Mid(WriteBuf, xcount + 0, 1) = Chr(255)
            Mid(WriteBuf, xcount + 1, 1) = Chr(165)
        Next
        Mid(WriteBuf, xcount, 5) = Chr(203) & Chr(255) & Chr(203) & Chr(255) & Chr(203)

        WtBuf = ""
        ' Pending input is drained first, so the ACK search below only sees bytes received after
        ' this burst.
        Do Until xComm1.InBufferCount = 0
            WtBuf &= xComm1.Input
            Pause(40)
        Loop

        If DO_DEBUGMODE Then
            IR_Burst_Time = Len(WtBuf)
            If IR_Burst_Time > 0 Then
                WtBuf = StringToHex2x(WtBuf, True)
                If Len(WtBuf) > 59 Then WtBuf = Using2S("[#]....... #", CStr(IR_Burst_Time), Right(WtBuf, 59))
                DisplayDebug("Received (before): " & WtBuf)
            End If
        End If

        xComm1.Output = WriteBuf

        WtBuf = ""
        Dim Waitfor As String = "ACK"
        xTimer2(MAX_TIMEOUT1, 1)

        ' Polls with DoEvents until xTimer2 expires. The whole accumulated buffer is searched each
        ' time, so an ACK split across reads is still found.
        Do
            If xTimer2(0, 2) Then
                DisplayDebug("IR-Burst failed.!")
                If DO_DEBUGMODE Then
                    IR_Burst_Time = Len(WtBuf)
                    If IR_Burst_Time > 0 Then
                        WtBuf = StringToHex2x(WtBuf, True)
                        If Len(WtBuf) > 59 Then WtBuf = Using2S("[#]....... #", CStr(IR_Burst_Time), Right(WtBuf, 59))
                        DisplayDebug("Received: " & WtBuf)
                    End If
                End If
                Return False
            Else
                DoEvents(True)
            End If
            If xComm1.InBufferCount > 0 Then
                WtBuf &= xComm1.Input
                If InStr(1, WtBuf, Waitfor) > 0 Then
                    DisplayDebug("IR-Burst ok.")
                    Pause(40)
                    Return True
                End If
            End If
        Loop

    End Function

    ''' <summary>
    ''' Creates the serial, socket and dalbevio objects in that order. fname and fnick name the
    ''' object being created, so the error message identifies which library failed; the result stays
    ''' False on any failure.
    ''' </summary>
    Public Function Create_DalbeVio() As Boolean

        On Error GoTo ErrorHandling

        Dim fname As String = "xComm"
        Dim fnick As String = "skwcomm4.dll"
        xComm1 = New xcomm

        fname = "xsock"
        fnick = "skwsock4.dll"
        xSock1 = New xsock

        fname = "dalbevio"
        fnick = "dalvobex.dll"
        dalbevio = New dalvobex.dalbevio

        Create_DalbeVio = True

ExitHere:
        Exit Function

ErrorHandling:
        Dim ex = Err.Description
        MsgBoxDbg(Using2S(LG(851), fname, fnick) & vbNewLine & "(" & ex & ")", MsgBoxStyle.Exclamation, "")
        Resume ExitHere

    End Function

    ''' <summary>
    ''' Among the first Step1Index entries of xdevice flagged Step1Done, picks the one with the
    ''' lowest hex type code and clears all those flags. It then blocks with DoEvents for
    ''' Get_WaitData of that type without a data request. If no entry is flagged, entry Step1Index's
    ''' type is used. Flagged types 12 and 15 wait for type 12 (hex 18 &lt; 21).
    ''' </summary>
    Public Sub Do_WaitData(cmd As String, Step1Index As Integer)

        If Step1Index = 0 Then Exit Sub

        Dim xi, MaxDeviceTyp As Integer
        Dim DevIndex As Integer
        Dim WaitData As Integer = 255
        MaxDeviceTyp = Step1Index

        For xi = 1 To Step1Index
            If xdevice(xi).Step1Done Then
                DevIndex = valHexStrI(xdevice(xi).DeviceTyp.Value)
                If DevIndex < WaitData Then
                    WaitData = DevIndex
                    MaxDeviceTyp = xi
                End If
                xdevice(xi).Step1Done = False
            End If
        Next

        Dim h As Integer = Get_WaitData(xdevice(MaxDeviceTyp).DeviceTyp.Value, cmd, False)

        If h > 0 Then
            xTimer1(h, 1)
            Do
                'Waiting for DeviceReaction ...
                If xTimer1(0, 2) Then Exit Do
                DoEvents(True)
            Loop
        End If

    End Sub

    ''' <summary>
    ''' Returns a wait in ms as WaitDevice + WaitData. With a data request WaitDevice is 200;
    ''' otherwise it depends on the command (F by type, G 3000, H 1200, G8 200, others 0), plus 300
    ''' in modem or IP mode. WaitData depends on the type, and several type groups zero both parts.
    ''' F to TYP_KNAUFZYLINDER without modem gives 300 + 700 = 1000; TYP_STG_V10 with a data request
    ''' gives 200 + 400 = 600.
    ''' </summary>
    Public Function Get_WaitData(DeviceTyp As String, cmd2 As String, DataRequestIncluded As Boolean) As Integer

        Dim WaitDevice, WaitData As Integer

        If DataRequestIncluded Then
            WaitDevice = 200
        Else
            Select Case cmd2
                Case "F"
                    Select Case DeviceTyp
                        Case TYP_KNAUFZYLINDER : WaitDevice = 300
                        Case TYP_STG_MFS : WaitDevice = 200
                        Case TYP_LESESTEUEREINHEIT : WaitDevice = 0
                        Case TYP_STG_V10 : WaitDevice = 0
                        Case Else : WaitDevice = 0
                    End Select
                Case "G" : WaitDevice = 3000
                Case "H" : WaitDevice = 1200
                Case "G8" : WaitDevice = 200 'STG_Encoder / GenKey ...
            End Select
            If ModemProgIsActive Or IPDeviceIncluded Then WaitDevice += 300 '! addtl_sleep für Handy-APN/IP-Anwahl ...
        End If

        Select Case DeviceTyp
            Case TYP_HHELD_08, TYP_HHELD_09 : WaitData = 0 : WaitDevice = 0
            Case TYP_KNAUFZYLINDER : WaitData = 700
            Case TYP_STG_MFS : WaitData = 500 ' V09-Wert = 100
            Case TYP_LESESTEUEREINHEIT : WaitData = 300
            Case TYP_STG_V10 : WaitData = MAX_TIMEOUT1
            Case TYP_STG_OEM, TYP_STG_BUT, TYP_PTG_RDR : WaitData = 0 : WaitDevice = 0
            Case TYP_BSL_PRO_20, TYP_BSL_PRO_21, TYP_BSL_PRO_22 : WaitData = 0 : WaitDevice = 0
            Case TYP_STG_ACM1, TYP_STG_ACM2, TYP_STG_ACM3, TYP_PTG_ACM3C, TYP_STG_ACM3E, TYP_ACM3_DOM_ITT : WaitData = 0 : WaitDevice = 0
            Case TYP_ZYL_PRO_40, TYP_ZYL_PRO_41, TYP_ZYL_PRO_42, TYP_ZYL_PRO_49, TYP_ZYL_PRO_4B, TYP_ZYL_PRO_4D, TYP_ZYL_PRO_4F : WaitData = 0 : WaitDevice = 0
            Case Else : WaitData = MAX_WAITDATA
        End Select

        ' Cleared on every call, so IPDeviceIncluded affects only one wait.
        IPDeviceIncluded = False
        Get_WaitData = WaitData + WaitDevice

    End Function

    ''' <summary>
    ''' Builds the heading of operator messages. For handheld commands F, G, H, I, J, T and G8, the
    ''' handheld attached to dalbevio is looked up and described under the target device; DBA users
    ''' also see type.serial codes. A database error returns an empty string, and a successful build
    ''' ends with a blank line.
    ''' </summary>
    Private Function Build_SendDeviceDesc(cmd2 As String, DeviceTyp As String, DeviceSNumber As String, DeviceDesc As String, IsHandheld As Boolean, ByRef DbError As Boolean) As String

        Dim erg, xDevType, ADevDesc, DeviceKey As String
        Dim RF_Key, DTrp, DTDomC As String
        Dim xIdx As Integer

        DTrp = ""
        DTDomC = ""
        If IsHandheld Then
            Select Case cmd2
                Case "F", "G", "H", "I", "J", "T", "G8"
                    Dim hhSNr, hhGNr As Integer
                    Dim hhDTyp As Byte
                    dalbevio.Get_HandheldDevice(hhDTyp, hhSNr, hhGNr)
                    DeviceKey = hex0(hhSNr, 8)
                    xDevType = hex0(hhDTyp, 2)
                    If UserIsDBA Then
                        DTDomC = Using2S("#.#", xDevType, DeviceKey)
                        DTrp = Using2S("#.#", DeviceTyp, DeviceSNumber)
                    End If
                    xIdx = DEVICE1.Get_GeraetDeviceNr(xDevType, DeviceKey, DbError)
                    If DbError Then Return ""
                    ADevDesc = DEVICE1.Get_DeviceDesc(CStr(xIdx), DbError)
                    If DbError Then Return ""
                    If UserIsDBA Then
                        erg = "(" & Using2S(LG(759), Trim(DeviceDesc), DTrp) & ")" & vbNewLine & vbNewLine
                        erg &= Using2S(LG(759), Trim(ADevDesc), DTDomC)
                    Else
                        erg = "(" & Using1S(LG(758), Trim(DeviceDesc)) & ")" & vbNewLine & vbNewLine
                        erg &= Using1S(LG(758), Trim(ADevDesc))
                    End If
                Case Else
                    If UserIsDBA Then
                        DTrp = Using2S("#.#", DeviceTyp, DeviceSNumber)
                        erg = Using2S(LG(759), Trim(DeviceDesc), DTrp)
                    Else
                        erg = Using1S(LG(758), Trim(DeviceDesc))
                    End If
            End Select
        Else
            If UserIsDBA Then
                DTrp = Using2S("#.#", DeviceTyp, DeviceSNumber)
                erg = Using2S(LG(759), Trim(DeviceDesc), DTrp)
            Else
                erg = Using1S(LG(758), Trim(DeviceDesc))
            End If
            ' For TYP_PTG_RDR the reader number is the hex value of serial characters 7-8, so 0A
            ' there shows 10.
            If DeviceTyp = TYP_PTG_RDR Then
                RF_Key = CStr(valHexStrB(Mid(DeviceSNumber, 7, 2)))
                erg &= vbNewLine & "[" & leser & ": " & RF_Key & "]"
            End If
        End If
        Return erg & vbNewLine & vbNewLine

    End Function

    ''' <summary>
    ''' True only when dalbevio's handheld is type 08 or 09 with a third value of at least 21.
    ''' </summary>
    Private Function HheldInDalbevioIsPdaV21() As Boolean

        Dim Result As Boolean
        Dim GNr As Integer
        Dim hhDTyp As Byte
        Dim FWVer As Integer

        dalbevio.Get_HandheldDevice(hhDTyp, GNr, FWVer)
        Select Case hex0(hhDTyp, 2)
            Case TYP_HHELD_08, TYP_HHELD_09
                Result = (FWVer >= 21)
        End Select
        Return Result

    End Function

    ''' <summary>
    ''' Entry point for every device command. It refuses the call, setting retinfo and returning
    ''' False, in ELSLINE_ONLINE2 mode for a non-handheld device without modem or direct connect
    ''' unless cmd is listed, and while another call runs. It then remaps some commands, calls
    ''' Send_DalbeVioX and clears DC_Busy afterwards.
    ''' </summary>
    Public Function Send_DalbeVio(xIP As String, xPort As String, DeviceTyp As String, DeviceSNumber As String, DeviceDesc As String, cmd As String, BlockNr As Integer, DataRequest As Integer, IsHandheld As Boolean, ByRef retinfo As String) As Boolean

        If ELSLINE_ONLINE2 AndAlso Not IsHandheld AndAlso Not (modemconnectF_active Or directconnectF_active) Then
            Select Case cmd
                Case "B", "F8", "G8", "A_", "B_", "G_", "H_", "I_", "K_", "O_", "Q_", "R_", "S_", "T_", "J_", "L_", "W_", "N8°", "3³", "0_", "1_", "U_" '<-- Direktbefehl [F8]
                Case Else
                    retinfo = "<Send_DalbeVio() not available.!>"
                    Return False
            End Select

        End If
        If DC_Busy Then
            retinfo = "<Send_DalbeVio() already in use.!>"
            Return False
        End If

        DC_CancelRequest = False
        DC_Busy = True

        ' A handheld F becomes D8 for the listed device groups, and for any other type when the
        ' attached handheld is a PDA of version 21 or later.
        Select Case cmd
            Case "F"
                If IsHandheld Then
                    Select Case DeviceTyp
                        Case TYP_STG_OEM, TYP_STG_BUT : cmd = "D8"
                        Case TYP_BSL_PRO_20, TYP_BSL_PRO_21, TYP_BSL_PRO_22 : cmd = "D8"
                        Case TYP_STG_ACM1, TYP_STG_ACM2, TYP_STG_ACM3, TYP_PTG_ACM3C, TYP_STG_ACM3E, TYP_ACM3_DOM_ITT : cmd = "D8"
                        Case TYP_ZYL_PRO_40, TYP_ZYL_PRO_41, TYP_ZYL_PRO_42, TYP_ZYL_PRO_49, TYP_ZYL_PRO_4B, TYP_ZYL_PRO_4D, TYP_ZYL_PRO_4F : cmd = "D8"
                        Case Else : If HheldInDalbevioIsPdaV21() Then cmd = "D8"
                    End Select
                End If
        End Select

        ' TYP_PTG_ACM3C gets its own codes for F, G and H; this runs after the D8 remap, so a
        ' handheld F to that type stays D8.
        If DeviceTyp = TYP_PTG_ACM3C Then
            Select Case cmd
                Case "F" : cmd = "O8³"
                Case "G" : cmd = "E8³"
                Case "H" : cmd = "G8³"
            End Select
        End If

        ' Errors raised inside Send_DalbeVioX are shown, clear retinfo and return False through
        ' ExitHere, so DC_Busy is still reset.
        On Error GoTo ErrorHandler

        Dim Result As Boolean = Send_DalbeVioX(xIP, xPort, DeviceTyp, DeviceSNumber, DeviceDesc, cmd, BlockNr, DataRequest, IsHandheld, retinfo)

ExitHere:
        DC_Busy = False
        If LastIP <> "" Then TCP_CloseCounter = TCP_CLOSECOUNT
        Return Result

ErrorHandler:
        Display_ErrMsg(Err, "DC", "Send_DalbeVio", DeviceDesc)
        retinfo = ""
        Resume ExitHere

    End Function

    ''' <summary>
    ''' Performs one command exchange and all its retries. Timeouts come from the device kind, the
    ''' command and the link, which is a socket when xIP is non-empty and a serial port otherwise.
    ''' The code from dalbevio.Send_Command is mapped at Check_RetCode to retries (back to
    ''' Retry_Send or ReAllowToSend), prompts or a message. The final block then sets retinfo, and
    ''' the result stays False unless a success path sets it.
    ''' </summary>
    Public Function Send_DalbeVioX(xIP As String, xPort As String, DeviceTyp As String, DeviceSNr As String, DeviceDesc As String, cmd2 As String, BlockNr As Integer, DataRequest As Integer, IsHandheld As Boolean, ByRef retinfo As String) As Boolean

        Dim NoDataReceived As Boolean
        Dim xCount, xCount2 As Integer
        Dim DoNotWait, FatalError, DbError, AskRetry As Boolean
        Dim cmdix As Integer
        Dim hhDTyp As Byte
        Dim FirstRun, ReceivedIRBurstOkay As Boolean
        Dim IsHHeldV21, IsPROgeber, IsAccessReader As Boolean
        Dim IsOEM, IsPRO, IsPTG, IsACM3, IsBSL As Boolean
        Dim WaitDataRetry, HandHeldAT4, status1Retry, Status1IsRetriedAt As Integer
        Dim WaitIRBurst As Boolean
        Dim WaitForData As Integer

        retinfo = ""

        Dim DataRequestNeeded As Boolean
        Dim WaitNeeded, WaitTimeOut As Boolean
        Dim xIRBurstCount, xRetcode, rcT As Integer
        Dim cmd1 As String
        Dim cmd3 As Byte
        Dim cmd4 As Integer
        Dim xCOM As Integer
        Dim NoDataReceivedOkay As Boolean
        Dim WaitXDuration As Integer
        Dim TempBuf As String = ""

        WaitXDuration = MAX_TIMEOUT2

        ' A non-empty IP selects the socket path; this flag stands for that choice throughout.
        DataRequestNeeded = (Len(xIP) > 0)

        ' Two-character codes whose second character is 8 send the first character with bit 7 set,
        ' so D8 sends Chr(&HC4). Other suffixes such as °, ³ or _ are dropped, and only the first
        ' character is sent.
        If Len(cmd2) >= 2 Then
            cmd1 = Mid(cmd2, 1, 1)
            If Mid(cmd2, 2, 1) = "8" Then
                cmd1 = Chr(Asc(cmd1) Or &H80)   'set-bit7
            End If
        Else
            cmd1 = cmd2
        End If

        ' -------------------------------------------------------------------------------------------------------
        ' -- Gerätetyp bestimmen und weitere Befehle vorbereiten ...
        ' -------------------------------------------------------------------------------------------------------
        If Not IsHandheld Then
            ' Handheld type codes are treated as handheld even when the caller passed False.
            Select Case DeviceTyp
                Case TYP_HHELD_04, TYP_HHELD_05, TYP_HHELD_06, TYP_HHELD_07, TYP_HHELD_08, TYP_HHELD_09
                    IsHandheld = True
            End Select
        End If

        If IsHandheld Then
            IsHHeldV21 = (DeviceTyp = TYP_HHELD_08 Or DeviceTyp = TYP_HHELD_09)
            IsPROgeber = (DeviceTyp = TYP_BUT_LESER)
            IsAccessReader = (DeviceTyp = TYP_ACM1_RDR Or DeviceTyp = TYP_ACM2_RDR Or DeviceTyp = TYP_ACM3_RDR Or DeviceTyp = TYP_ACM3D_RDR)
            ' For other handheld-side types, dalbevio is asked which handheld is attached. cmdix
            ' and cmd4 are scratch here; cmd4 is overwritten before sending.
            If Not (IsHHeldV21 Or IsPROgeber Or IsAccessReader) Then
                ' Only the type byte is used; the two integers returned with it are discarded
                ' here.
                dalbevio.Get_HandheldDevice(hhDTyp, cmdix, cmd4)
                Select Case hex0(hhDTyp, 2)
                    Case TYP_HHELD_08, TYP_HHELD_09 : IsHHeldV21 = True
                End Select
            End If
            ' IR burst waiting is used only on the serial path, and only with a handheld-side
            ' dongle configured.
            If IsHHeldV21 Or IsPROgeber Or IsAccessReader Then
                If IRDongle1 > 0 Then WaitIRBurst = Not DataRequestNeeded
            End If
        Else
            Select Case DeviceTyp
                Case TYP_STG_OEM : IsOEM = True
                Case TYP_STG_BUT : IsPRO = True
                Case TYP_PTG_RDR : IsPTG = True
                Case TYP_BSL_PRO_20, TYP_BSL_PRO_21, TYP_BSL_PRO_22
                    IsBSL = True
                    ' On the serial path outside ELSLINE_ONLINE2, these types switch the
                    ' device-side dongle on and persist that to the ini file, so the IR burst is
                    ' used from then on.
                    If Not (ELSLINE_ONLINE2 Or DataRequestNeeded) Then
                        If IRDongle2 = 0 Then
                            IRDongle2 = 1
                            WriteIniString(ELS4_Inifile, "Settings", DeviceXX_IRDongle, IRDongle2)
                        End If
                    End If
                Case TYP_STG_ACM1, TYP_STG_ACM2, TYP_STG_ACM3, TYP_PTG_ACM3C, TYP_STG_ACM3E, TYP_ACM3_DOM_ITT : IsACM3 = True
                Case TYP_ZYL_PRO_40, TYP_ZYL_PRO_41, TYP_ZYL_PRO_42, TYP_ZYL_PRO_49, TYP_ZYL_PRO_4B, TYP_ZYL_PRO_4D, TYP_ZYL_PRO_4F
                    IsBSL = True
                    If Not (ELSLINE_ONLINE2 Or DataRequestNeeded) Then
                        If IRDongle2 = 0 Then
                            IRDongle2 = 1
                            WriteIniString(ELS4_Inifile, "Settings", DeviceXX_IRDongle, IRDongle2)
                        End If
                    End If
            End Select
            If (IsOEM Or IsPRO Or IsACM3 Or IsBSL) AndAlso IRDongle2 > 0 Then WaitIRBurst = Not (DataRequestNeeded Or ModemProgIsActive)
        End If

        ' -------------------------------------------------------------------------------------------------------
        ' -- Timeouts für verschiedene Befehle setzen
        ' -------------------------------------------------------------------------------------------------------
        If IsHandheld Then
            Select Case cmd2
                Case "F", "H", "S1", "S2", "C8", "F8"
                    If IsHHeldV21 Then
                        If cmd2 = "C8" Then
                            If DataRequestNeeded Then
                                WaitXDuration = 2500
                            Else
                                WaitXDuration = 5000
                            End If
                        Else
                            WaitXDuration = MAX_TIMEOUT2_L1
                        End If
                    ElseIf IsPROgeber Or IsOEM Or IsPRO Or IsAccessReader Or IsACM3 Or IsBSL Then
                        WaitXDuration = 2000
                    Else
                        WaitXDuration = MAX_TIMEOUT2_L2
                    End If
                Case "D8"
                    WaitXDuration = MAX_TIMEOUT2_L1
                Case Else
                    If Not (IsHHeldV21 Or IsOEM Or IsAccessReader Or IsACM3 Or IsBSL) Then
                        If IsPROgeber Or IsPRO Then
                            Select Case cmd2
                                Case "3", "5", "6"
                                    WaitXDuration = 2000
                            End Select
                        Else
                            'F, H, CSS ...
                            WaitXDuration = MAX_TIMEOUT2_L1
                        End If
                    End If
            End Select
            ' Over a socket a V21 PDA never waits less than 1500 ms.
            If IsHHeldV21 And DataRequestNeeded AndAlso WaitXDuration < 1500 Then WaitXDuration = 1500
            Select Case DeviceTyp
                Case TYP_ACM3_RDR
                    Select Case cmd2
                        Case "1³" 'Arg90-Befehl ...
                            WaitXDuration = 3000
                    End Select
            End Select
        Else
            ' Device-side overrides. PRO command 9 on blocks 28, 85 and 86 gets 1200 ms and jumps
            ' past the remaining overrides.
            If IsPRO Then
                Select Case cmd2
                    Case "H"
                        If ModemProgIsActive Then
                            WaitXDuration = 1333
                        ElseIf DataRequestNeeded Then
                            WaitXDuration = MAX_TIMEOUT2_L1
                        Else
                            WaitXDuration = 8000
                        End If
                    Case "9"
                        Select Case BlockNr
                            Case 28, 85, 86
                                WaitXDuration = 1200
                                GoTo WaitX_isSet
                        End Select
                    Case "3", "5", "6"
                        WaitXDuration = 2000
                    Case Else
                End Select
            ElseIf IsPTG Then
                If cmd2 = "H" Then
                    If ModemProgIsActive Then
                        WaitXDuration = 133
                    ElseIf DataRequestNeeded Then
                        WaitXDuration = MAX_TIMEOUT1
                    Else
                        WaitXDuration = 800
                    End If
                End If
            ElseIf IsACM3 Then
                Select Case cmd2
                    Case "X"
                        WaitXDuration = 20
                End Select
                ' The ACM3 DOM ITT type multiplies its timeouts by 2 over a socket and by 4 over
                ' serial, so D over serial becomes 1500 × 4 = 6000 ms.
                Dim Faktor As Integer = 1
                Select Case DeviceTyp
                    Case TYP_STG_ACM3, TYP_PTG_ACM3C, TYP_STG_ACM3E, TYP_ACM3_DOM_ITT
                        If DeviceTyp = TYP_ACM3_DOM_ITT Then
                            If DataRequestNeeded Then Faktor = 2 Else Faktor = 4
                        End If
                        Select Case cmd2
                            Case "D" : WaitXDuration = 1500 * Faktor
                            Case "K" : WaitXDuration = 1500 * Faktor
                            Case "L", "P8" : WaitXDuration = MAX_WAITDATA * Faktor
                            Case "F", "G" : WaitXDuration = MAX_WAITDATA * Faktor
                            Case "G8³" : WaitXDuration = 4900 '1900[min]
                            Case "C8³" : WaitXDuration = 4900 '2300[min!]
                            Case "J8³" : WaitXDuration = 4900
                        End Select
                End Select
            ElseIf IsBSL Then
                Select Case cmd2
                    Case "H" : WaitXDuration = MAX_TIMEOUT1
                    Case "F8°" : WaitXDuration = 4900
                    Case "W°" : WaitXDuration = 4900 'Lesetest
                    Case "H8°" : WaitXDuration = 4900
                    Case Else : WaitXDuration = 300
                End Select
                ' Both statements belong to the If. Without IR burst, BSL timeouts become (value +
                ' 2700) \ 2, so H gives (400 + 2700) \ 2 = 1550 and the default 300 gives 1500.
                If Not WaitIRBurst Then WaitXDuration += 2700 : WaitXDuration \= 2
            End If
        End If

WaitX_isSet:
        ' Sets WaitTimeOut, the flag that lets Send_Command wait for a reply. DataRequest 2 clears
        ' it, and > always sets it and re-inits the device-side dongle. R on handhelds, V10 or PTG
        ' units or IR-burst devices, M on handhelds and Q on PTG return LG(351) and True without
        ' sending.
        Select Case cmd2
            Case ">"
                If WaitIRBurst Then
                    If xComm1.CommPort <> xxCOM(2) Then
                        CloseComm(xComm1)
                        xComm1.CommPort = xxCOM(2)
                    End If
                    Init_IR_Dongle(DeviceTyp, IsHandheld, False)
                End If
                '! WaitData wird bei [>] gesondert angesprungen ...
                WaitTimeOut = True
            Case "R"
                If IsHandheld Or DeviceTyp = TYP_STG_V10 Or DeviceTyp = TYP_PTG_RDR Then
                    retinfo = LG(351)
                    Send_DalbeVioX = True
                    GoTo ExitTrue
                ElseIf WaitIRBurst And (IsOEM Or IsPRO Or IsACM3 Or IsBSL) Then
                    retinfo = LG(351)
                    Send_DalbeVioX = True
                    GoTo ExitTrue
                Else
                    WaitTimeOut = False
                End If
            Case "M"
                If IsHandheld Then
                    retinfo = LG(351)
                    Send_DalbeVioX = True
                    GoTo ExitTrue
                Else
                    WaitTimeOut = (DataRequest <> 2)
                End If
            Case "Q"
                If IsPTG Then
                    retinfo = LG(351)
                    Send_DalbeVioX = True
                    GoTo ExitTrue
                Else
                    WaitTimeOut = (DataRequest <> 2)
                End If
            Case Else
                WaitTimeOut = (DataRequest <> 2)
        End Select

        ' A second character of _ marks a CSS command. I_ waits 4000 ms and the others 500 ms over
        ' a socket or 1000 ms on serial, overriding everything above.
        Dim IsCSS As Boolean = (Mid(cmd2, 2, 1) = "_")

        If IsCSS Then
            Select Case cmd2
                Case "I_" : WaitXDuration = MAX_TIMEOUT2_L1
                Case Else
                    If DataRequestNeeded Then WaitXDuration = 500 Else WaitXDuration = MAX_WAITDATA
            End Select
        End If

        ' Reply data is awaited only with DataRequest 0. DataRequest 1 gives WaitTimeOut without
        ' WaitNeeded, which for most types returns True before sending.
        WaitNeeded = WaitTimeOut And DataRequest = 0

        ' -------------------------------------------------------------------------------------------------------
        ' -- // ASSIGNMENT des Leser (hier => IP-Address) ...
        ' -------------------------------------------------------------------------------------------------------

        If DataRequestNeeded Then

            ' When the socket would be reused for a BSL device whose key is not the cached one,
            ' LastIP is cleared, so the block below reconnects and reloads the key.
            If IsBSL AndAlso (xIP = LastIP And xPort = LastPort) Then
                If Not PRO_SetAES128Key(DeviceTyp, DeviceSNr, True) Then LastIP = ""
            End If

            'IP neu?
            If Not (xIP = LastIP) Or Not (xPort = LastPort) Then

                ' New target: close, set address, port and protocol, then load the THK key for
                ' TCP. LastIP and LastPort are updated only after that succeeds, so a failed key
                ' load makes the next call reconnect.
                CloseSock(xSock1, True)

                xSock1.Settings = xIP
                xSock1.CommPort = valI(xPort)
                Set_IPProtocol(DeviceTyp, DeviceSNr)

                If xSock1.xProtocol = skwsock4.xsock.ProtocolEnum.TCP Then
                    'THK-TCP ...
                    If Not THK_SetAES128Key(DeviceTyp, DeviceSNr) Then
                        ' Without a key the command is not sent. M and M8° report STATUS 1 and
                        ' return True, D returns True only when a reply was expected, and other
                        ' commands return False.
                        Dim xtra = Build_SendDeviceDesc(cmd2, DeviceTyp, DeviceSNr, DeviceDesc, IsHandheld, DbError) & DEVICE2.RenameIfRFOrITTNM(DeviceTyp, LG(1307))
                        MsgBox1(xtra, MsgBoxStyle.Exclamation, "")
                        Select Case cmd2
                            Case "M", "M8°"
                                retinfo = "STATUS 1"
                                Send_DalbeVioX = True
                                GoTo ExitTrue
                            Case "D"
                                If WaitNeeded Then
                                    Send_DalbeVioX = True
                                End If
                        End Select
                        GoTo ExitTrue
                    End If
                ElseIf Not IsCSS Then
                    ' UDP links run with the THK key count at zero, except CSS commands, which
                    ' leave the count as it was.
                    dalbevio.THK_AESCount = 0
                End If

                LastIP = xIP
                LastPort = xPort

            End If

        Else

            'IP -> COM ...

            If LastIP <> "" Then
                ' Forgetting the socket target makes the next IP call reconnect.
                LastIP = ""
                LastPort = ""
            End If

            If IsHandheld Then
                xCOM = xxCOM(1)
            Else
                xCOM = xxCOM(2)
            End If

            ' The COM port is switched only when it differs, and the dongle is re-initialised only
            ' on such a switch.
            If xComm1.CommPort <> xCOM Then
                CloseComm(xComm1)
                xComm1.CommPort = xCOM
                If WaitIRBurst Then Init_IR_Dongle(DeviceTyp, IsHandheld, False)
            End If

            'tollcollect
            If Not IsCSS Then dalbevio.THK_AESCount = 0

            ' A BSL device whose PRO key cannot be loaded only accepts N, O° and R°, which are
            ' sent without a key. Other commands return True silently when no reply was expected,
            ' or prompt and return like the TCP key failure above.
            If IsBSL AndAlso Not PRO_SetAES128Key(DeviceTyp, DeviceSNr, False) Then

                ' ----------------------------------------------------------------------------------------
                ' (R)  write ACM3-key if it has not been written - add [O°] instead of [O] command ..
                ' (R)  fix: 22.04.13 ...
                ' ----------------------------------------------------------------------------------------

                Select Case cmd2
                    Case "N", "O°", "R°"
                    Case Else
                        If WaitTimeOut And Not WaitNeeded Then Return True
                        Dim sx = Build_SendDeviceDesc(cmd2, DeviceTyp, DeviceSNr, DeviceDesc, IsHandheld, DbError) & LG(1262) & "!" & vbNewLine
                        sx &= "(" & LG(1180) & " ? / " & LG(207) & " ?)"
                        MsgBox1(sx, MsgBoxStyle.Exclamation, "")
                        Select Case cmd2
                            Case "M", "M8°"
                                retinfo = "STATUS 1"
                                Send_DalbeVioX = True
                                GoTo ExitTrue
                            Case "D"
                                If WaitNeeded Then
                                    Send_DalbeVioX = True
                                End If
                        End Select
                        GoTo ExitTrue
                End Select

            End If

        End If

        If AddTimeout2 <> 0 Then
            incrI(WaitXDuration, AddTimeout2)
            If WaitXDuration < 100 Then WaitXDuration = 100
        End If

        ' A command without a wait returns True here without sending, except for the listed types
        ' and the > command.
        If WaitTimeOut And Not WaitNeeded Then
            Select Case DeviceTyp
                Case TYP_HHELD_04,
                     TYP_HHELD_05,
                     TYP_KNAUFZYLINDER,
                     TYP_STG_MFS,
                     TYP_LESESTEUEREINHEIT
                Case Else : If cmd2 <> ">" Then Return True
            End Select
        End If

' Re-entry point after an operator retry. When a BSL device with IR burst has had no good reply
' for over 2000 ms, the dongle is re-initialised and control jumps into the -5 handling with
' HandHeldAT4 at 1, so an IR burst is sent before the command. With no reply yet, the unset start
' mark makes the interval the whole tick count.
ReAllowToSend:
        If IsBSL Then
            If WaitIRBurst AndAlso StopTimer1(2) > 2000 Then
                FirstRun = True
                Init_IR_Dongle(DeviceTyp, IsHandheld, True)
                HandHeldAT4 = 1
                xRetcode = -5
                GoTo Check_RetCode
            End If
        End If

Retry_Send:

        ' Every retry comes back here, so a cancel stops the loop before the next send.
        If DC_CancelRequest Then GoTo ExitTrue

        WaitForData = MAX_WAITDATA
        If Not IsHandheld AndAlso WaitTimeOut AndAlso WaitNeeded Then WaitForData = Get_WaitData(DeviceTyp, cmd2, True)
        ' This runs on every pass, so the BSL timeout grows by 100 ms per retry: 300, then 400,
        ' then 500.
        If IsBSL AndAlso WaitIRBurst Then WaitXDuration += 100

        If DO_DEBUGMODE Then
            If BlockNr = -1 Then
                DisplayDebug("Command: " & cmd2 & " ..........")
            Else
                DisplayDebug("Command: " & cmd2 & " {" & CStr(BlockNr) & "} ..........")
            End If
            If Not IsBSL Then SendTimer1(1)
        End If

        ' Type and serial are parsed as hex into the byte and integer dalbevio expects.
        cmd3 = valHexStrB(DeviceTyp)
        cmd4 = valHexStrI(DeviceSNr)

        '////////////////////////////////////////////////////////////////////////////////////////////////////////
        '// Sende Befehl über DALBEVIO (dalbevio.Send_Command)
        '////////////////////////////////////////////////////////////////////////////////////////////////////////

        xRetcode = dalbevio.Send_Command(cmd3, cmd4, cmd1, BlockNr, MAX_TIMEOUT1, WaitXDuration, WaitForData, WaitTimeOut, WaitNeeded, IsHandheld, DataRequestNeeded, WaitIRBurst, TempBuf)

        ' Only a 0 or -4 reply restarts the BSL timer that ReAllowToSend checks.
        If IsBSL AndAlso (xRetcode = 0 Or xRetcode = -4) Then StopTimer1(1)

        If DO_DEBUGMODE Then
            DisplayDebug("Command: " & cmd2 & " - rc: " & CStr(xRetcode) & " - data: " & AsciiStr(TempBuf))
            DisplayDebug("SendBuf: " & dalbevio.Get_SendBufDebug())
            DisplayDebug("RecvBuf: " & dalbevio.Get_RecvBufDebug())
            If Not (xRetcode = 0 Or xRetcode = -4) Then BeepZ()
        End If

        ' After a cancel only codes 0 and -4 are still processed; anything else exits with the
        ' result unset.
        If DC_CancelRequest Then
            Select Case xRetcode
                Case 0, -4
                Case Else
                    GoTo ExitTrue
            End Select
        End If

        ' ACM3 X commands return True whatever the reply code.
        If IsACM3 Then
            'V-Transmission ...?
            If cmd2 = "X" Then Send_DalbeVioX = True : GoTo ExitTrue
        End If

        ' Return code 2 on Z, Z8 and 1³ is retried as -5 after 100 ms while HandHeldAT4 is below
        ' 3; the -5 handling shares that counter.
        If xRetcode = 2 Then
            Select Case cmd2
                Case "Z", "Z8", "1³"
                    If HandHeldAT4 < 3 Then Pause(100) : xRetcode = -5 'hold it, just retry ...
            End Select
        End If

' Codes 0 and -4 pass through without setting retinfo. Any branch that leaves retinfo non-empty
' ends in the failure block below.
Check_RetCode:
        Select Case xRetcode
            ' Codes -21 to -23 are fatal; on serial the failure block closes the port.
            Case -23
                retinfo = LG(835)
                FatalError = True
                If UserIsDBA Then If TempBuf <> "" Then retinfo &= vbNewLine & vbNewLine & TempBuf
            Case -22
                retinfo = LG(833)
                FatalError = True
                If UserIsDBA Then If TempBuf <> "" Then retinfo &= vbNewLine & vbNewLine & TempBuf
            Case -21
                If DataRequestNeeded Then retinfo = LG(833) Else retinfo = LG(836)
                FatalError = True
                If UserIsDBA Then If TempBuf <> "" Then retinfo &= vbNewLine & vbNewLine & TempBuf
            Case -20
                retinfo = LG(837)
            Case -10
                ' A three-character buffer is placed into the LG(772) text; any other length is
                ' shown as it is.
                If Len(TempBuf) = 3 Then
                    retinfo = Using1S(LG(772), TempBuf)
                Else
                    retinfo = TempBuf
                End If
            Case -9
                retinfo = "dalbevio.xComm not initialized.!"
            Case -8
                ' On handhelds that are not V21 or readers, -8 gives LG(744). Otherwise it retries
                ' up to three times after 400 ms, except for CSS, V21 over a socket and BSL, and
                ' DoNotWait then switches later timeout texts to LG(748) or LG(752).
                If IsHandheld And Not (IsHHeldV21 Or IsPROgeber Or IsAccessReader) Then
                    retinfo = LG(744)
                Else
                    If Not IsCSS AndAlso Not (IsHHeldV21 And DataRequestNeeded) AndAlso Not IsBSL Then
                        xCount += 1
                        If xCount <= MAX_TIMEOUT1_RETRY Then
                            'Buggy DeviceReaction ....!!
                            Pause(MAX_TIMEOUT1)
                            DoNotWait = True
                            GoTo Retry_Send '<-- hier kein loop-check setzen da möglicherw. NoDataBack *Bug ...
                        End If
                    End If
                    retinfo = LG(745)
                End If
                If UserIsDBA And DO_DEBUGMODE Then
                    If TempBuf <> "" Then
                        retinfo &= vbNewLine & vbNewLine & "(" & TempBuf & ")"
                    End If
                End If
            Case -7 'E-Commands - Signaturfehler
                ' -7 retries with waiting forced on. Its count is shared with -8 through xCount,
                ' so there are three retries in total across both codes.
                xCount += 1
                If xCount <= MAX_TIMEOUT2_RETRY Then
                    WaitTimeOut = True
                    WaitNeeded = True
                    DoNotWait = True
                    GoTo Retry_Send
                Else
                    retinfo = LG(749)
                End If
            Case -6
                If DataRequestNeeded Then retinfo = Using2S(LG(746), xIP, xPort) Else retinfo = Using1I(LG(747), xComm1.CommPort)
                If UserIsDBA And DO_DEBUGMODE Then
                    If TempBuf <> "" Then retinfo &= vbNewLine & vbNewLine & TempBuf
                End If
            Case -5
                ' -5 is a reply timeout. The first one with IR burst re-inits the dongle, sets
                ' HandHeldAT4 to 1 and retries.
                If WaitIRBurst And HandHeldAT4 = 0 Then
                    Init_IR_Dongle(DeviceTyp, IsHandheld, True)
                    HandHeldAT4 += 1
                    GoTo Retry_Send
                End If
                If IsBSL AndAlso WaitIRBurst Then
                    ' For BSL with IR burst, HandHeldAT4 1 sends up to three bursts (one for R°)
                    ' 2000 ms apart, after a 1000 ms wait unless FirstRun. An acknowledged burst
                    ' retries the command, and HandHeldAT4 counts on through 2 and 3, giving up to
                    ' three more sends. It is one more send for N, O°, R° and in debug mode, where
                    ' it jumps to 4. With no ACK, HandHeldAT4 becomes 3 and the failure text
                    ' follows.
                    Select Case HandHeldAT4
                        Case 1
                            If Not FirstRun Then
                                DisplayDebug("Waiting 1000 ms ...")
                                Pause(MAX_WAITDATA)
                            End If
                            Dim xMax As Integer
                            If cmd2 = "R°" Then
                                xMax = 1
                            Else
                                xMax = 3
                            End If
                            For xIRBurstCount = 1 To xMax
                                If Send_IR_Burst(DeviceTyp) Then
                                    If DO_DEBUGMODE Then
                                        HandHeldAT4 = 3
                                    ElseIf cmd2 = "N" OrElse cmd2 = "O°" OrElse cmd2 = "R°" Then
                                        HandHeldAT4 = 3
                                    End If
                                    ReceivedIRBurstOkay = True
                                    Exit For
                                Else
                                    If DO_DEBUGMODE Then BeepZ()
                                End If
                                If xIRBurstCount < xMax Then
                                    DisplayDebug("Waiting 2000 ms ...")
                                    Pause(2000)
                                End If
                            Next
                            If xIRBurstCount <= xMax Then
                                HandHeldAT4 += 1
                                GoTo Retry_Send
                            End If
                            HandHeldAT4 = 3 'End / now try it without WaitIRBurst ...
                        Case Is <= 3
                            HandHeldAT4 += 1
                            GoTo Retry_Send
                    End Select
                ElseIf IsCSS Then
                    ' A CSS V command that times out exits quietly with False.
                    If cmd1 = "V" Then GoTo ExitTrue 'VODAFONE
                ElseIf Not (IsHHeldV21 And DataRequestNeeded) Then
                    HandHeldAT4 += 1
                    If HandHeldAT4 <= MAX_AUSWERT1_RETRY AndAlso cmd2 <> "R" Then
                        Pause(MAX_TIMEOUT1)
                        'Waiting 400 msec, then try-cmd [#cmd2#] again...
                        GoTo Retry_Send
                    End If
                End If
                ' Failure text: LG(748) after a -8, -7 or -3 retry, LG(1369) when a BSL IR burst
                ' was never acknowledged, LG(749) otherwise.
                If DoNotWait Then
                    retinfo = LG(748)
                Else
                    If IsBSL And WaitIRBurst And Not ReceivedIRBurstOkay Then
                        retinfo = LG(1369)
                    Else
                        retinfo = LG(749)
                    End If
                    Select Case cmd2
                        Case "R", "S8"
                        Case Else
                            ' Handheld and IR-burst sends may ask the operator once. Cancel sets
                            ' DC_CancelRequest and exits; OK clears the text, resets HandHeldAT4
                            ' and restarts at ReAllowToSend with NoDataReceived set, so the prompt
                            ' is not shown again. For BSL the prompt appears only when no IR burst
                            ' was acknowledged, and never for N, O° and R°.
                            If (IsHandheld Or WaitIRBurst) And Not NoDataReceived Then
                                Select Case cmd2
                                    Case "N", "O°", "R°" : NoDataReceivedOkay = (Not IsBSL)
                                    Case Else
                                        If IsBSL Then
                                            NoDataReceivedOkay = Not ReceivedIRBurstOkay
                                        Else
                                            NoDataReceivedOkay = True
                                        End If
                                End Select
                                If NoDataReceivedOkay Then
                                    Dim erg = Build_SendDeviceDesc(cmd2, DeviceTyp, DeviceSNr, DeviceDesc, IsHandheld, DbError)
                                    If WaitIRBurst Then
                                        erg &= LG(1179)
                                    Else
                                        erg &= LG(750)
                                    End If
                                    If MsgBox1(retinfo & vbNewLine & erg & Space(TCP_CLOSECOUNT), MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, LG(760)) = MsgBoxResult.Cancel Then
                                        DC_CancelRequest = True
                                        GoTo ExitTrue
                                    Else
                                        retinfo = ""
                                        HandHeldAT4 = 0
                                        NoDataReceived = True
                                        GoTo ReAllowToSend
                                    End If
                                End If
                            End If
                    End Select
                End If
                If UserIsDBA And DO_DEBUGMODE Then
                    If TempBuf <> "" Then
                        retinfo &= vbNewLine & vbNewLine & "(" & TempBuf & ")"
                    End If
                End If
            Case -4
            Case -3
                ' -3 asks the operator on handhelds; on devices it retries up to three times with
                ' waiting turned off.
                If IsHandheld Then
                    AskRetry = True
                Else
                    xCount2 += 1
                    If xCount2 <= MAX_TIMEOUT2x_RETRY Then
                        WaitTimeOut = False
                        WaitNeeded = False
                        DoNotWait = True
                        GoTo Retry_Send
                    End If
                End If
                retinfo = LG(751)
                If UserIsDBA And DO_DEBUGMODE Then
                    If TempBuf <> "" Then
                        retinfo &= vbNewLine & vbNewLine & "(" & TempBuf & ")"
                    End If
                End If
            Case -2
                ' On devices, -2 retries up to three times with waiting off. After that, a [0]
                ' buffer restarts the cycle with waiting on, at most three times, so there are up
                ' to 16 sends in all. Handhelds ask the operator instead.
                If IsHandheld Then
                    AskRetry = True
                Else
                    status1Retry += 1
                    If status1Retry <= MAX_AUSWERT2_RETRY AndAlso cmd2 <> "R" Then
                        If WaitTimeOut Then
                            WaitTimeOut = False
                            WaitNeeded = False
                        End If
                        GoTo Retry_Send
                    Else
                        If cmd2 <> "R" AndAlso TempBuf = "[0]" Then
                            Status1IsRetriedAt += 1
                            If Status1IsRetriedAt <= 3 Then
                                WaitTimeOut = True
                                WaitNeeded = True
                                status1Retry = 0
                                GoTo Retry_Send
                            End If
                        End If
                    End If
                End If
                If DoNotWait Then
                    retinfo = LG(752)
                Else
                    If cmd2 = "R" Then
                        retinfo = LG(753)
                    Else
                        retinfo = LG(754)
                    End If
                End If
                If UserIsDBA And DO_DEBUGMODE Then
                    If TempBuf <> "" Then
                        retinfo &= vbNewLine & vbNewLine & "(" & TempBuf & ")"
                    End If
                End If
            Case -1
                retinfo = Using1S("INTERNER FEHLER: Kommando: # wurde in 'DALBEVIO' nicht gefunden.!", cmd2)
                If UserIsDBA And DO_DEBUGMODE Then
                    If TempBuf <> "" Then
                        retinfo &= vbNewLine & vbNewLine & "(" & TempBuf & ")"
                    End If
                End If
            Case 0
            Case 1
                Select Case cmd2
                    Case "H"
                        Pause(2000)
                        ' For H, status 1 is followed 2000 ms later by a T command that waits for
                        ' a reply. A -4 answer ends the retries as accepted, and anything else
                        ' retries H. The type and serial are parsed from hex here as well.
                        rcT = dalbevio.Send_Command(CByte("&H" & DeviceTyp), CInt("&H" & DeviceSNr), "T", 0, MAX_TIMEOUT1, WaitXDuration, WaitForData, True, True, IsHandheld, DataRequestNeeded, WaitIRBurst, TempBuf)
                        If rcT = -4 Then
                            xRetcode = -4
                            NoDataReceivedOkay = False
                        Else
                            NoDataReceivedOkay = True
                        End If
                    Case "M" 'STG-ACM3...
                        NoDataReceivedOkay = False
                    Case Else
                        NoDataReceivedOkay = True
                End Select
                ' Retries wait 1000 ms, up to seven times, with waiting switched on for commands
                ' other than R; after that LG(755) reports the failure. M is never retried.
                If NoDataReceivedOkay Then
                    Pause(MAX_WAITDATA)
                    WaitDataRetry += 1
                    If WaitDataRetry <= MAX_STATUS1_RETRY Then
                        If cmd2 = "R" Then
                            'Retry without WaitForData ...
                            GoTo Retry_Send
                        Else
                            If Not WaitTimeOut Then WaitTimeOut = True : WaitNeeded = True
                            GoTo Retry_Send
                        End If
                    Else
                        retinfo = LG(755)
                    End If
                End If
            Case 2
                ' Return code 2 on event reads becomes code 0 with EVENT_NO_DATA. W8 exits with
                ' False and empty text.
                If IsHandheld Then
                    Select Case cmd2
                        Case "I", "J", "S", "U", "Y", "L8"
                            'Event-Handheld 0, nodata
                            xRetcode = 0
                            TempBuf = EVENT_NO_DATA
                        Case "W8"
                            GoTo ExitTrue
                        Case Else
                            retinfo = LG(756) & vbNewLine
                            retinfo &= "(" & LG(1261) & ")"
                    End Select
                Else
                    'ELS
                    Select Case cmd2
                        Case "S", "U", "3", "Y", "L8"
                            'Handheld/OEM: V-Events (Buttonpressed on OEM)
                            xRetcode = 0
                            TempBuf = EVENT_NO_DATA
                        Case "W8"
                            GoTo ExitTrue
                        ' E returns code 0 but still sets retinfo, so it ends in the failure block
                        ' with the LG(757) text.
                        Case "E" 'BC-95-Modul?
                            xRetcode = 0
                            retinfo = LG(757)
                        Case "4", "6"
                            retinfo = "[" & LG(242) & "]" & vbNewLine & vbNewLine
                            retinfo &= LG(269) & vbNewLine
                            retinfo &= LG(374)
                        Case Else
                            retinfo = LG(756) & vbNewLine
                            retinfo &= "(" & LG(1261) & ")"
                    End Select
                End If
            Case 5
                xRetcode = 0
            Case 8
                'Koppelobjekt PRO23 ...
                Pause(MAX_TIMEOUT1)
                xRetcode = 0
            ' Code 20 retries after 100 ms, up to MAX_TIMEOUT1_RETRY times, counted on
            ' HandHeldAT4.
            Case 20
                'writing: Lesezugriff verweigert.
                HandHeldAT4 += 1
                If HandHeldAT4 <= MAX_TIMEOUT1_RETRY Then
                    Pause(100)
                    GoTo Retry_Send
                End If
                retinfo = "Read/Write access denied.!"
            Case Else
                retinfo = "Unknown ReturnCode: " & xRetcode & " received from dalbevio.Send_Command()."
        End Select

        ' Any retinfo means failure: the result stays False, fatal errors on serial close the
        ' port, and the operator is told for all commands except R and S8. With AskRetry, OK
        ' clears the error and resends with waiting on.
        If retinfo <> "" Then

            If FatalError And Not DataRequestNeeded Then CloseComm(xComm1)

            Select Case cmd2
                Case "R", "S8"
                Case Else
                    Dim erg = Build_SendDeviceDesc(cmd2, DeviceTyp, DeviceSNr, DeviceDesc, IsHandheld, DbError)
                    If AskRetry Then
                        erg &= LG(750) & Space(TCP_CLOSECOUNT)
                        If MsgBoxDbg(retinfo & vbNewLine & erg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, LG(760)) = MsgBoxResult.Ok Then
                            AskRetry = False
                            retinfo = ""
                            WaitTimeOut = True
                            WaitNeeded = True
                            GoTo Retry_Send
                        End If
                    Else
                        erg &= retinfo
                        MsgBoxDbg(erg, MsgBoxStyle.Exclamation, LG(760))
                    End If
            End Select

        ElseIf WaitTimeOut AndAlso Not WaitNeeded Then
            Send_DalbeVioX = True
        ElseIf IsCSS Then
            retinfo = TempBuf
            If xRetcode <> 0 Then
                Select Case cmd2
                    Case "U_" 'Events
                    Case Else : BeepZ()
                End Select
            End If
            Send_DalbeVioX = (xRetcode = 0)
        Else

            ' BSL devices return the buffer and True for every command but E, whatever the code.
            If IsBSL Then
                Select Case cmd2 'Command ...
                    Case "E"
                    Case Else
                        retinfo = TempBuf
                        Send_DalbeVioX = True
                        GoTo ExitTrue
                End Select
            End If
            ' Per-command result. Commands that GoTo ExitTrue return False; only those reaching
            ' the end return True. For many reads, code 0 gives the data and True, -4 gives True
            ' with an empty retinfo, and other codes give the buffer with False.
            Select Case cmd2
                Case "&", "%" 'MA-Kartennummer, Seriennummer/Desc < > ...
                    retinfo = TempBuf
                Case "B", "C", "Q8", "S8X"
                    retinfo = TempBuf
                Case "M"
                    Select Case DeviceTyp
                        Case TYP_STG_ACM2, TYP_STG_ACM3, TYP_PTG_ACM3C, TYP_STG_ACM3E, TYP_ACM3_DOM_ITT
                            retinfo = TempBuf
                        Case Else
                            retinfo = "STATUS 1"
                    End Select
                Case "R"
                    If IsOEM Or IsACM3 Or IsBSL Then
                        ' Keeps characters 1-2 and 9-10, so AB123456CD gives ABCD.
                        retinfo = Mid(TempBuf, 1, 2) & Mid(TempBuf, 9, 2)
                    Else
                        retinfo = TempBuf
                    End If
                Case "9", "N", "Q"
                    retinfo = TempBuf
                Case "E"
                    ' A 43-character E reply that begins with a digit 0-6 and a space has that
                    ' digit replaced by wTag of it, so 3 followed by text gives wTag(3), a space
                    ' and the text.
                    Select Case Len(TempBuf)
                        Case 43
                            Select Case Mid(TempBuf, 1, 2)
                                Case "0 ", "1 ", "2 ", "3 ", "4 ", "5 ", "6 "
                                    Dim xTerminal As Integer
                                    xTerminal = valI(Mid(TempBuf, 1, 1))
                                    retinfo = wTag(xTerminal) & " " & Mid(TempBuf, 3)
                                Case Else
                                    retinfo = TempBuf
                            End Select
                        Case Else
                            retinfo = TempBuf
                    End Select
                ' -4 returns True with an empty retinfo, after a 400 ms pause for PRO devices; any
                ' other code returns the buffer with False.
                Case "D", "K", "P8"
                    'EventReference-Showing ...
                    If xRetcode <> -4 Then
                        retinfo = TempBuf
                        GoTo ExitTrue
                    Else
                        If IsPRO Then
                            If Not IsHandheld Then Pause(MAX_TIMEOUT1)
                        End If
                    End If
                ' For these commands any code but -4 returns the buffer with False, and -4 returns
                ' True with an empty retinfo.
                Case "F", "G", "H", "D8"
                    If xRetcode <> -4 Then
                        retinfo = TempBuf
                        GoTo ExitTrue
                    End If
                Case "L", "S1", "S2", "F8", "G8"
                    If xRetcode <> -4 Then
                        retinfo = TempBuf
                        GoTo ExitTrue
                    End If
                Case "V", "W"
                    'Lesetest ...
                    Select Case xRetcode
                        Case 0
                            retinfo = TempBuf
                        Case -4
                        Case Else
                            '-1,-3
                            'READ-Error!
                            retinfo = TempBuf
                            GoTo ExitTrue
                    End Select
                ' -4 returns data and True on V21 handhelds, and EVENT_NO_DATA and True at block
                ' 0; otherwise it ends with the buffer and False.
                Case "I", "J" 'Begehungsspeicher lesen ...
                    Select Case xRetcode
                        Case 0
                            retinfo = TempBuf
                        Case -4
                            retinfo = TempBuf
                            If IsHHeldV21 Then
                            ElseIf BlockNr = 0 Then
                                'Wait 4 next damage/&event
                                retinfo = EVENT_NO_DATA
                            Else
                                GoTo ExitTrue 'no more data...!
                            End If
                        Case Else
                            'READ-Error!
                            retinfo = TempBuf
                            GoTo ExitTrue
                    End Select
                Case "T" 'Info
                    Select Case xRetcode
                        Case 0
                            retinfo = TempBuf
                        Case -4
                        Case Else
                            'Not Stored
                            retinfo = TempBuf
                            GoTo ExitTrue
                    End Select
                Case "S", "U", "B8", "C8", "O8"
                    Select Case xRetcode
                        Case 0
                            retinfo = TempBuf
                        Case -4
                        Case Else
                            '-1,-3
                            'READ-Error!
                            retinfo = TempBuf
                            GoTo ExitTrue
                    End Select
                Case "3" 'PTG-ASetting / ACM1-ASetting ...
                    Select Case xRetcode
                        Case 0
                            retinfo = TempBuf
                        Case -4
                        Case Else
                            '-1,-3
                            'READ-Error!
                            retinfo = TempBuf
                            GoTo ExitTrue
                    End Select
                Case "A8", "E8", "7"
                    Select Case xRetcode
                        Case 0
                            retinfo = TempBuf
                        Case -4
                        Case Else
                            '-1,-3
                            'READ-Error!
                            retinfo = TempBuf
                            GoTo ExitTrue
                    End Select
                Case "S8", "0", "1", "2", "4", "5", "6"
                    If xRetcode = -4 Then
                    Else
                        retinfo = TempBuf
                        GoTo ExitTrue
                    End If
                Case "P8X"
                    retinfo = TempBuf
                ' The buffer is always returned; only code 0 gives True.
                Case "Y", "L8", "V8"
                    retinfo = TempBuf
                    If xRetcode <> 0 Then GoTo ExitTrue
                Case "U8", "T8", "Z", "Z8", "M8", "W8"
                    If xRetcode = -4 Then
                    Else
                        retinfo = TempBuf
                        GoTo ExitTrue
                    End If
                Case "J8³", "M8³"
                    If xRetcode = -4 Then
                    Else
                        retinfo = TempBuf
                        GoTo ExitTrue
                    End If
                Case "O8³", "G8³"
                    If xRetcode = -4 Then
                    Else
                        retinfo = TempBuf
                        GoTo ExitTrue
                    End If
                Case "B8³", "C8³", "O³"
                    If xRetcode = -4 Then
                    Else
                        retinfo = TempBuf
                        GoTo ExitTrue
                    End If
                Case "3³", "4³" '(Settings read/write)
                    Select Case xRetcode
                        Case 0
                            retinfo = TempBuf
                        Case -4
                        Case Else
                            '-1,-3
                            'READ-Error!
                            retinfo = TempBuf
                            GoTo ExitTrue
                    End Select
                Case "1³" 'R-Arg90 - Timerintervall...
                    If xRetcode = -4 Then
                    Else
                        retinfo = TempBuf
                        GoTo ExitTrue
                    End If
                ' Unlisted commands return the buffer with False.
                Case Else
                    retinfo = TempBuf
                    GoTo ExitTrue
            End Select

            Send_DalbeVioX = True

        End If

' Every exit lands here; the result is whatever was assigned before, False by default.
ExitTrue:

    End Function

    ''' <summary>
    ''' Uppercases a description into a restricted alphabet. Space, digits, &lt; &gt; and A-Z are
    ''' kept, Ä, Ö, Ü and ß become two letters, and anything else becomes a comma. The work buffer
    ''' is twice the input so two-letter expansions fit, and its unused tail is spaces, so Ab-1 with
    ''' maxlen 6 gives AB,1 plus two spaces.
    ''' </summary>
    Public Function Rebuild_Desc(s1 As String, maxlen As Integer) As String
        Dim x, c As Integer
        Dim a, b As String
        b = Space(Len(s1) * 2)
        For x = 1 To Len(s1)
            a = UCase(Mid(s1, x, 1))
            c += 1
            Select Case a
                Case " " : Mid(b, c, 1) = a
                Case "0" To "9" : Mid(b, c, 1) = a
                Case "<", ">" : Mid(b, c, 1) = a
                Case "A" To "Z" : Mid(b, c, 1) = a
                Case "Ä" : Mid(b, c, 1) = "A" : c += 1 : Mid(b, c, 1) = "E"
                Case "Ö" : Mid(b, c, 1) = "O" : c += 1 : Mid(b, c, 1) = "E"
                Case "Ü" : Mid(b, c, 1) = "U" : c += 1 : Mid(b, c, 1) = "E"
                Case "ß" : Mid(b, c, 1) = "S" : c += 1 : Mid(b, c, 1) = "S"
                Case Else : Mid(b, c, 1) = ","
            End Select
        Next
        Rebuild_Desc = Mid(b, 1, maxlen)
    End Function

    ''' <summary>
    ''' action 1 stores the current tick; any other value returns the ms elapsed since then. A
    ''' negative difference, from a wrapped tick counter, returns the current tick instead.
    ''' </summary>
    Private Function StopTimer1(action As Integer) As Integer
        Static StartTimer1 As Integer
        Dim my_interval, tick2 As Integer
        If action = 1 Then
            StartTimer1 = Get_TickCount()
        Else
            tick2 = Get_TickCount()
            my_interval = tick2 - StartTimer1
            If my_interval < 0 Then my_interval = tick2
            Return my_interval
        End If
    End Function

    ''' <summary>
    ''' Same pattern as StopTimer1, with its own start mark.
    ''' </summary>
    Private Function SendTimer1(action As Integer) As Integer
        Static SendTimer1Start As Integer
        Dim my_interval, tick2 As Integer
        If action = 1 Then
            SendTimer1Start = Get_TickCount()
        Else
            tick2 = Get_TickCount()
            my_interval = tick2 - SendTimer1Start
            If my_interval < 0 Then my_interval = tick2
            Return my_interval
        End If
    End Function

End Module
