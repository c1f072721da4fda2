' Sends one command to each of many network devices in parallel and collects their answers.
' Callers reset the per-device slots in dcSendStruc, may attach EEPROM data with
' SetDCThreadsSendDataAll, and fill one command per device with SetDCThreadSendStruc. They then
' call RunDCThreads, which starts one background DCSendThread per filled slot and waits for the
' shared ThreadCount to fall to zero. Each thread builds a checksummed frame, scrambles it with
' Crypto, wraps it in AES blocks (or, for Thekla commands, in AES plus a CRC16 envelope),
' exchanges it over a non-blocking TCP or UDP socket, checks the reply and writes result, error
' number and text back into its own slot. RunDCThreads then evaluates every slot, logs failures,
' disables devices where asked and reruns timed-out slots until DC.MaxDialogRetry is reached.
' THREADS1_Initialize must run first, and THREADS1_SetAESKeyBuf32 must supply a key per device
' after it, because slots without a key are refused.
Option Strict Off
Option Explicit On
Imports System.Net
Imports System.Net.Sockets

Module THREADS1
    ''' <summary>
    ''' Marks a slot as having no outcome. ClearDCThreadsSendStrucAll sets it for every slot, and
    ''' DCSendThread sets it for an unknown command, which RunDCThreads then reports through its
    ''' "Unknown ReturnCode" branch.
    ''' </summary>
    Public Const THREAD_RESULT_NONE As Integer = -1234

    ''' <summary>
    ''' Winsock error numbers stored in ErrNumber. WSABASEERR also serves as the 10000-microsecond
    ''' (10 ms) timeout of every SelectError poll.
    ''' </summary>
    Private Const WSABASEERR As Integer = 10000
    Private Const WSAEWOULDBLOCK As Integer = 10035
    Private Const WSAEINPROGRESS As Integer = 10036
    Private Const WSAETIMEDOUT As Integer = 10060
    Private Const WSAECONNREFUSED As Integer = 10061
    Private Const WSANOTINITIALISED As Integer = 10093

    ''' <summary>
    ''' Indexed by device number, like DEVICE1.xDevice; the loops in this module run from 1.
    ''' </summary>
    Private SendSocks() As Socket
    Private SendThreads() As Threading.Thread

    ''' <summary>
    ''' Per-device job and result slot. An empty cmd means no job; block becomes the running number
    ''' of an X8 frame; dataLen, dataAdr and xdata carry EEPROM data; WaitReceive is the reply wait
    ''' in milliseconds; result, recvData, ErrNumber and ErrDesc are written by the thread and read
    ''' by RunDCThreads.
    ''' </summary>
    Private Structure dcSendStrucType
        Dim cmd As String
        Dim block As Integer
        Dim dataLen As Integer
        Dim dataAdr As Integer
        Dim xdata() As Byte
        Dim AESKey16 As String
        Dim IsTheklaCmd As Boolean
        Dim WaitReceive As Integer
        Dim result As Integer
        Dim recvData As String
        Dim ErrNumber As Integer
        Dim ErrDesc As String
    End Structure
    Private dcSendStruc() As dcSendStrucType

    ''' <summary>
    ''' AES serves the ELS2 key helpers. AES1 is only used for encoding, under AESSyncLock1, and
    ''' AES2 only for decoding, under AESSyncLock2, so concurrent threads serialize encoding and
    ''' decoding on separate instances.
    ''' </summary>
    Dim AES As New AES128
    Dim AES1 As New AES128
    Dim AES2 As New AES128
    Dim AESSyncLock1 As Object = New Object
    Dim AESSyncLock2 As Object = New Object

    ''' <summary>
    ''' DCSyncLock1 guards writes of a slot's result fields and DCSyncLock2 guards ThreadCount. The
    ''' two CRC locks serialize the M16C_crc16 loops for sending and for receiving.
    ''' </summary>
    Dim DCSyncLock1 As Object = New Object
    Dim DCSyncLock2 As Object = New Object
    Dim CRCSyncLock1 As Object = New Object
    Dim CRCSyncLock2 As Object = New Object


    ''' <summary>
    ''' Number of send threads started and not yet finished. It is raised before each Thread.Start
    ''' and lowered as the thread's last action.
    ''' </summary>
    Private ThreadCount As Integer
    ''' <summary>
    ''' Upper limit on the number of eligible devices for threaded sending, clamped to 0..128 by
    ''' THREADS1_Initialize.
    ''' </summary>
    Private MaxAcmThreads As Integer
    Private NetManagerDCSDevice As Boolean


    ''' <summary>
    ''' Sizes the slot, socket and thread arrays to the device table and loads two settings. The
    ''' arrays are rebuilt without Preserve, so keys stored earlier by THREADS1_SetAESKeyBuf32 are
    ''' lost and must be set again after this call.
    ''' </summary>
    Sub THREADS1_Initialize()
        Dim idx As Integer
        Dim idx1 As Integer

        If dcSendStruc IsNot Nothing Then SendThreads = Nothing : SendSocks = Nothing : dcSendStruc = Nothing

        idx1 = UBound(DEVICE1.xDevice)
        ReDim dcSendStruc(idx1)
        ReDim SendSocks(idx1)
        ReDim SendThreads(idx1)

        For idx = 1 To idx1
            SendSocks(idx) = Nothing
            SendThreads(idx) = Nothing
        Next idx

        ' Example: a missing or "0" entry is rewritten as 32, "200" is clamped to 128, and "-5"
        ' becomes 0. With 0, DCThreadsAvailable returns False for every device count, which turns
        ' threaded sending off.
        idx = valI(SearchIniString(ONLINE1.LINE_Inifile, "Settings", "MaxAcmThreads", "0"))
        If idx = 0 Then WriteIniString(LINE_Inifile, "Settings", "MaxAcmThreads", "32") : idx = 32
        If idx < 0 Then idx = 0
        If idx > 128 Then idx = 128
        MaxAcmThreads = idx

        ' Only the exact text "1" sets the flag.
        NetManagerDCSDevice = (SearchIniString(LINE_Inifile, "Settings", "NetManagerDCSDevice", "0") = "1")
    End Sub


    ''' <summary>
    ''' Refuses threaded sending while the modem program runs, when no device qualifies, or when
    ''' more devices qualify than MaxAcmThreads allows; there is no partial use. Thekla commands
    ''' count all Udp2 devices, while device commands exclude Udp4. Example: Udp2 10, Udp4 3 and
    ''' Udp3 5 with the NetManager flag give 10 - 3 + 5 = 12, which passes the default limit 32 but
    ''' fails a limit of 8.
    ''' </summary>
    Function DCThreadsAvailable(Optional ByVal IsTheklaCmd As Boolean = False) As Boolean
        Dim icnt As Integer

        If DC.ModemProgIsActive Then Return False

        If IsTheklaCmd Then
            icnt = THEKLA1.Udp2DeviceCnt
        Else
            icnt = THEKLA1.Udp2DeviceCnt - THEKLA1.Udp4DeviceCnt
        End If

        If NetManagerDCSDevice Then
            IncrI(icnt, THEKLA1.Udp3DeviceCnt)
        End If

        If icnt = 0 Or icnt > MaxAcmThreads Then Return False

        Return True
    End Function


    ''' <summary>
    ''' Resets the job and result fields of slots 1..ActiveDevices but keeps AESKey16, so keys
    ''' survive between runs. WaitReceive returns to 600 ms, the base that RunDCThreads raises by
    ''' 200 ms on each timeout retry.
    ''' </summary>
    Sub ClearDCThreadsSendStrucAll()
        Dim i As Integer

        For i = 1 To DEVICE1.ActiveDevices
            With dcSendStruc(i)
                .cmd = ""
                .block = -1
                .dataLen = 0
                .dataAdr = -1
                .xdata = Nothing
                .IsTheklaCmd = False
                .WaitReceive = 600

                .result = THREAD_RESULT_NONE
                .recvData = ""
                .ErrNumber = 0
                .ErrDesc = ""
            End With
        Next i
    End Sub


    ''' <summary>
    ''' Places a command into a slot only after checking that threading is available, that the
    ''' device has an address and a key, and that the device kind suits the command. On any refusal
    ''' it returns False and leaves the slot untouched.
    ''' </summary>
    Function SetDCThreadSendStruc(ByVal Index As Integer, ByVal cmd As String, ByVal block As Integer, Optional ByVal IsTheklaCmd As Boolean = False) As Boolean
        Dim i As Integer

        If Not DCThreadsAvailable(IsTheklaCmd) Then Return False

        If xDevice(Index).IP_Adresse = "" Then Return False

        If IsTheklaCmd Then
            If Not xDevice(Index).IsUdp2Device Then Return False
            ' For a C1 Thekla unit, the command is refused when a lower device index with the same
            ' address (compared by StrEqual) already holds the same command. Such an address
            ' therefore gets a given command from one slot per run.
            If xDevice(Index).TheklaTyp.Value = "C1" Then
                If Index > 1 Then
                    For i = 1 To Index - 1
                        If StrEqual(xDevice(i).IP_Adresse, xDevice(Index).IP_Adresse) Then
                            If dcSendStruc(i).cmd = cmd Then Return False
                        End If
                    Next i
                End If
            End If
        Else
            ' Device commands are allowed only for the listed types. A Udp2 device is accepted as
            ' is, a Udp3 device only with the NetManager setting, and any other transport is
            ' refused.
            Select Case xDevice(Index).DeviceTyp.Value
                Case "32", "34", "36", "3C", "3E"
                    If xDevice(Index).IsUdp2Device Then
                    ElseIf xDevice(Index).IsUdp3Device Then
                        If Not NetManagerDCSDevice Then Return False
                    Else
                        Return False
                    End If
                Case Else
                    Return False
            End Select
        End If

        ' A slot without a key is refused; see THREADS1_SetAESKeyBuf32.
        If dcSendStruc(Index).AESKey16 = "" Then Return False

        dcSendStruc(Index).cmd = cmd
        dcSendStruc(Index).block = block
        dcSendStruc(Index).IsTheklaCmd = IsTheklaCmd

        Return True
    End Function


    ''' <summary>
    ''' Copies the current EEPROM block into every slot of a listed device type that has an address.
    ''' Because it clears all slots first, it has to run before SetDCThreadSendStruc, or the
    ''' commands set there are wiped. dLen is a Byte, so the data holds at most 255 bytes; buf and
    ''' xdata are used from index 1.
    ''' </summary>
    Sub SetDCThreadsSendDataAll()
        Dim idx As Integer
        Dim i As Integer
        Dim dAdr As Integer
        Dim dLen As Byte
        Dim buf() As Byte

        If Not DCThreadsAvailable() Then Exit Sub

        ClearDCThreadsSendStrucAll()

        dalbevio.Get_EpromAddr(dLen, dAdr)

        ReDim buf(dLen)
        dalbevio.Get_EpromHexBuf(dLen, buf)

        For idx = 1 To DEVICE1.ActiveDevices
            If xDevice(idx).IP_Adresse <> "" Then
                Select Case xDevice(idx).DeviceTyp.Value
                    Case "32", "34", "36", "3C", "3E", "3F"
                    Case Else
                        Continue For
                End Select

                dcSendStruc(idx).dataLen = dLen
                dcSendStruc(idx).dataAdr = dAdr

                ReDim dcSendStruc(idx).xdata(dLen)
                For i = 1 To dLen
                    dcSendStruc(idx).xdata(i) = buf(i)
                Next i
            End If
        Next idx
    End Sub


    ''' <summary>
    ''' Result codes: 0 success, -4 acknowledgement without data, 1 or 2 device status, -5 timeout,
    ''' -6 failure before the request was fully sent, -8 bad reply, and THREAD_RESULT_NONE for unset
    ''' or unknown. No lock is taken here.
    ''' </summary>
    Function GetDCThreadResult(ByVal index As Integer) As Integer
        Return dcSendStruc(index).result
    End Function


    ''' <summary>
    ''' DCSendThread fills this with hex text for C, S8X, R² and Thekla replies and with version
    ''' text for Q; it does not write it for other commands.
    ''' </summary>
    Function GetDCThreadRecvData(ByVal Index As Integer) As String
        Return dcSendStruc(Index).recvData
    End Function


    ''' <summary>
    ''' Callers hold DCSyncLock2, so concurrent starts and finishes do not lose counter updates.
    ''' </summary>
    Private Sub SetThreadCount(ByVal incr As Boolean)
        If incr Then
            ThreadCount += 1
        Else
            ThreadCount -= 1
        End If
    End Sub


    ''' <summary>
    ''' Returns False at once if DCThreadsAvailable refuses; otherwise returns DialogIsOK. That flag
    ''' is cleared by connection failures, device status 1 or 2 (except for X8), unknown codes, and
    ''' device timeouts or data errors still present after the last retry. Thekla timeouts and data
    ''' errors are only logged. DisableIfError chooses between DEVICE1.SetNoConnection and setting
    ''' OnlineStatus to 1.
    ''' </summary>
    Function RunDCThreads(ByVal DisableIfError As Boolean, Optional ByVal FirstIndex As Integer = 1, Optional ByVal IsTheklaCmd As Boolean = False) As Boolean
        Dim ThreadsStoppuhr As Integer
        Dim ThreadCmdStr As String
        Dim ClientHadDataError As Boolean
        Dim ClientIsDisabled As Boolean
        Dim ClientSetLockError As Boolean
        Dim DialogIsOK As Boolean
        Dim idx As Integer
        Dim ix As Integer
        Dim cmd As String
        Dim DevName As String
        Dim DialogTimedOut As Boolean
        Dim ErrDesc As String
        Dim result As Integer
        Dim i As Integer
        Dim IP_Port As String
        Dim StartedThreads As Integer

        If Not DCThreadsAvailable(IsTheklaCmd) Then Exit Function

        DialogIsOK = True
        Dim DialogRetryCnt As Integer = 0

        '**** Start the first DCSendThread after the client before FirstIndex ****
        If FirstIndex > DEVICE1.ActiveDevices Then FirstIndex = DEVICE1.ActiveDevices
        ' Threads start at FirstIndex and wrap around. Example: with 5 active devices and
        ' FirstIndex 3, ix is 2 and the order is 3, 4, 5, 1, 2; FirstIndex 1 gives ix 5 and the
        ' order 1 to 5.
        ix = FirstIndex - 1
        If ix < 1 Then ix = DEVICE1.ActiveDevices

        CloseSockets()

' Start of each retry round. Only slots whose cmd is still set are started again, because the
' evaluation below clears cmd for finished slots and keeps it for timeouts and data errors.
RunThreds:
        ThreadCount = 0
        StartedThreads = 0
        ThreadCmdStr = ""
        DialogTimedOut = False
        ' Debug only: walks the slots in the same wrapped order, builds one log line listing every
        ' pending command, and starts the stopwatch that is read after the wait.
        If DebugOn Then
            i = ix
Next_dbg:
            i += 1
            If i > DEVICE1.ActiveDevices Then i = 1

            If xDevice(i).IP_Adresse <> "" Then
                If dcSendStruc(i).cmd <> "" Then
                    If ThreadCmdStr = "" Then ThreadCmdStr = "Send_ThreadCommand"
                    If dcSendStruc(i).IsTheklaCmd Then
                        ThreadCmdStr += " (" & xDevice(i).TheklaTyp.Value & ", " & xDevice(i).TheklaSNr.Value
                        ThreadCmdStr += ", " & dcSendStruc(i).cmd & ")"
                    Else
                        ThreadCmdStr += " (" & xDevice(i).DeviceTyp.Value & ", " & xDevice(i).DeviceSNr.Value
                        ThreadCmdStr += ", " & dcSendStruc(i).cmd & ", " & dcSendStruc(i).block & ")"
                    End If
                End If
            End If

            If i <> ix Then GoTo Next_dbg

            If ThreadCmdStr <> "" Then
                If DebugOn Then ThreadStoppuhr(1)
            End If
        End If

        idx = ix
Next_thd:
        idx += 1
        If idx > DEVICE1.ActiveDevices Then idx = 1

        If xDevice(idx).IP_Adresse <> "" Then
            If dcSendStruc(idx).cmd <> "" Then
                ' ThreadCount is raised before Start, so the wait loop cannot see zero while a
                ' thread is still about to run. IsBackground keeps these threads from holding the
                ' process open, and the 3 ms sleep spreads the starts.
                SendThreads(idx) = New Threading.Thread(AddressOf DCSendThread)
                SendThreads(idx).IsBackground = True
                SyncLock (DCSyncLock2)
                    SetThreadCount(True)
                End SyncLock
                SendThreads(idx).Start(idx)
                StartedThreads += 1

                Threading.Thread.Sleep(3)
            End If
        End If

        If idx <> ix Then GoTo Next_thd


        ' With no job at all the function returns True. Threads that have already finished
        ' count as started, so their results are evaluated below.
        If StartedThreads = 0 Then GoTo RunDone

        ' Both branches arm the same 20 s timer. ThreadTimer keeps its state in Static variables,
        ' so only one wait can be timed at a time.
        If DebugOn Then
            'Timeout 20 Sekunden!
            ThreadTimer(20000, 1)
        Else
            ThreadTimer(20000, 1)
        End If

        ' DoEvents keeps the UI working during the wait. The loop ends when every thread has
        ' lowered ThreadCount or when the timer expires.
        Do Until ThreadTimer(0, 2)
            DoEvents(True)
            If ThreadCount = 0 Then Exit Do
        Loop

        ' Threads still running after 20 s are aborted. They never reach CloseThread, so a
        ' timeout is stored for them and their socket is closed here.
        If ThreadCount > 0 Then
            ' Result -5 makes aborted slots look like a receive timeout, so the evaluation below
            ' may retry them.
            For idx = 1 To DEVICE1.ActiveDevices
                If SendThreads(idx) IsNot Nothing Then
                    If SendThreads(idx).ThreadState <> Threading.ThreadState.Stopped Then
                        SendThreads(idx).Abort()
                        Dim abortedSock As Socket = SendSocks(idx)
                        If abortedSock IsNot Nothing Then abortedSock.Close()
                        SyncLock (DCSyncLock1)
                            dcSendStruc(idx).result = -5
                            dcSendStruc(idx).ErrNumber = WSAETIMEDOUT
                            dcSendStruc(idx).ErrDesc = "<thread timed out>"
                        End SyncLock
                    End If
                End If
            Next idx
        End If

        ' Debug only: appends the measured time of this round to the command list and logs it.
        If DebugOn Then
            ThreadsStoppuhr = ThreadStoppuhr(2)

            ThreadCmdStr += vbTab & " - " & ThreadsStoppuhr & " mSek."

            onlineF.AddToText(ThreadCmdStr, 6, True, False)
        End If


        ' ErrNumber 0 covers results 0 and -4, so those slots are done and their cmd is cleared at
        ' once.
        For idx = 1 To DEVICE1.ActiveDevices
            If xDevice(idx).IP_Adresse <> "" Then
                If dcSendStruc(idx).cmd <> "" Then

                    If dcSendStruc(idx).ErrNumber = 0 Then
                        dcSendStruc(idx).cmd = ""
                        Continue For
                    End If

                    result = dcSendStruc(idx).result
                    ErrDesc = dcSendStruc(idx).ErrDesc

                    ' The device name in the messages depends on whether a Thekla command or a
                    ' device command was sent.
                    If dcSendStruc(idx).IsTheklaCmd Then
                        DevName = Using2S(lg(260), xDevice(idx).TheklaTyp.Value, xDevice(idx).TheklaSNr.Value)
                        DevName = THEKLA1.RenameToRFOrITTNM(xDevice(idx).TheklaTyp.Value, DevName)
                        DevName += " " & LeserNameX(xDevice(idx))
                    Else
                        DevName = LeserNameX20(xDevice(idx))
                    End If

                    If DebugOn Then
                        ThreadCmdStr = DevName & Using1S(" <IP: #>", xDevice(idx).IP_Adresse) & vbTab & " - "
                        ThreadCmdStr += Replace(ErrDesc, vbCrLf, " ", 1, -1, CompareMethod.Text)

                        onlineF.AddToText(ThreadCmdStr, 5, False, False)
                    End If

                    DevName += " - "

                    ' Results -8 (bad reply) and -5 (timeout) keep cmd set. For device commands
                    ' they also set DialogTimedOut, so the round is retried. Thekla commands are
                    ' only logged, but because their cmd stays set they are rerun too if another
                    ' device triggers a retry.
                    Select Case result
                        Case -8
                            If dcSendStruc(idx).IsTheklaCmd Then
                                ThreadCmdStr = DevName & lg(43)
                                onlineF.AddToText(ThreadCmdStr, 13, False, False)
                                Continue For
                            End If

                            ' ClientHadDataError is one flag for the whole call. Once any device
                            ' had a data error, every later final timeout is reported with lg(46)
                            ' instead of lg(47).
                            ClientHadDataError = True
                            DialogTimedOut = True
                            If DebugOn Then
                                DC.TOutCounter += 1
                                onlineF.stb2.Items.Item(8).Text = Using2I(" Busy: # - Timeout: # ", DC.BusyCounter, DC.TOutCounter)
                            End If
                            ' Only in the final round, when DialogRetryCnt equals
                            ' DC.MaxDialogRetry, is the failure reported and the device disabled
                            ' or marked with OnlineStatus 1. Earlier rounds retry silently.
                            If DialogRetryCnt = DC.MaxDialogRetry Then
                                ThreadCmdStr = DevName & lg(43)
                                onlineF.AddToText(ThreadCmdStr, 13, False, False)

                                If DisableIfError Then
                                    If DEVICE1.SetNoConnection(xDevice(idx), False) Then
                                        ClientIsDisabled = True
                                    Else
                                        ClientSetLockError = True
                                    End If
                                Else
                                    xDevice(idx).OnlineStatus = 1
                                End If
                            End If
                            Continue For
                        Case -5
                            If dcSendStruc(idx).IsTheklaCmd Then
                                ThreadCmdStr = DevName & lg(47)
                                onlineF.AddToText(ThreadCmdStr, 13, False, False)
                                Continue For
                            End If

                            ' Each timeout retry lengthens this slot's reply wait by 200 ms.
                            ' Example with MaxDialogRetry 2: the rounds wait 600, 800 and 1000 ms,
                            ' plus DC.AddTimeout2.
                            dcSendStruc(idx).WaitReceive += 200
                            DialogTimedOut = True
                            If DebugOn Then
                                DC.TOutCounter += 1
                                onlineF.stb2.Items.Item(8).Text = Using2I(" Busy: # - Timeout: # ", DC.BusyCounter, DC.TOutCounter)
                            End If
                            If DialogRetryCnt = DC.MaxDialogRetry Then
                                If ClientHadDataError Then
                                    ThreadCmdStr = DevName & lg(46)
                                Else
                                    ThreadCmdStr = DevName & lg(47)
                                End If
                                onlineF.AddToText(ThreadCmdStr, 13, False, False)

                                If DisableIfError Then
                                    If DEVICE1.SetNoConnection(xDevice(idx), False) Then
                                        ClientIsDisabled = True
                                    Else
                                        ClientSetLockError = True
                                    End If
                                Else
                                    xDevice(idx).OnlineStatus = 1
                                End If
                            End If
                            Continue For
                    End Select

                    ' From here the slot counts as finished. cmd is cleared unless Case 2 restores
                    ' it for a retry.
                    cmd = dcSendStruc(idx).cmd
                    dcSendStruc(idx).cmd = ""

                    Select Case result
                        ' -6 is the thread's starting value, so it covers any failure before the
                        ' request was fully sent: socket creation, bind, name resolution, connect
                        ' or send. Thekla commands always use port 19000, as in DCSendThread.
                        Case -6
                            IP_Port = xDevice(idx).Port
                            If dcSendStruc(idx).IsTheklaCmd Then
                                IP_Port = "19000"
                            End If
                            ThreadCmdStr = DevName & Using2S(lg(44), xDevice(idx).IP_Adresse, IP_Port)
                            onlineF.AddToText(ThreadCmdStr, 13, False, False)
                            If Not dcSendStruc(idx).IsTheklaCmd Then
                                If DisableIfError Then
                                    If DEVICE1.SetNoConnection(xDevice(idx), False) Then
                                        ClientIsDisabled = True
                                    Else
                                        ClientSetLockError = True
                                    End If
                                Else
                                    xDevice(idx).OnlineStatus = 1
                                End If
                            End If
                            DialogIsOK = False
                        Case -4
                            'Do nothing
                        Case 0
                            'Do nothing
                        Case 1
                            ' Device status 1 is reported, and the device is disabled or given
                            ' OnlineStatus 1 according to DisableIfError.
                            ThreadCmdStr = DevName & lg(54)
                            ThreadCmdStr += " (" & Using1S(lg(49), cmd) & ")"
                            onlineF.AddToText(ThreadCmdStr, 13, False, False)

                            If DisableIfError Then
                                If DEVICE1.SetNoConnection(xDevice(idx), False) Then
                                    ClientIsDisabled = True
                                Else
                                    ClientSetLockError = True
                                End If
                            Else
                                xDevice(idx).OnlineStatus = 1
                            End If
                            DialogIsOK = False
                        ' Status 2 on a "D" command is retried with a 200 ms longer wait while
                        ' retries remain; once they are used up it is reported, but the device is
                        ' not disabled. Status 2 on "X8" is neither logged nor counted as a
                        ' failure.
                        Case 2
                            If cmd = "D" AndAlso DialogRetryCnt < DC.MaxDialogRetry Then
                                dcSendStruc(idx).cmd = cmd
                                dcSendStruc(idx).WaitReceive += 200
                                DialogTimedOut = True
                            End If
                            If dcSendStruc(idx).cmd <> "" Then Continue For
                            ThreadCmdStr = DevName & lg(56)
                            ThreadCmdStr += " (" & Using1S(lg(49), cmd) & ")"
                            If cmd = "X8" Then
                            Else
                                onlineF.AddToText(ThreadCmdStr, 13, False, False)

                                If cmd <> "D" Then
                                    If DisableIfError Then
                                        If DEVICE1.SetNoConnection(xDevice(idx), False) Then
                                            ClientIsDisabled = True
                                        Else
                                            ClientSetLockError = True
                                        End If
                                    Else
                                        xDevice(idx).OnlineStatus = 1
                                    End If
                                End If
                                DialogIsOK = False
                            End If
                        ' Covers THREAD_RESULT_NONE from an unknown command and any other code.
                        ' For device commands the device is handled as after a connection failure.
                        Case Else
                            ThreadCmdStr = DevName & "Unknown ReturnCode: " & result & " received from DCSendThread()."
                            onlineF.AddToText(ThreadCmdStr, 13, False, False)

                            If Not dcSendStruc(idx).IsTheklaCmd Then
                                If DisableIfError Then
                                    If DEVICE1.SetNoConnection(xDevice(idx), False) Then
                                        ClientIsDisabled = True
                                    Else
                                        ClientSetLockError = True
                                    End If
                                Else
                                    xDevice(idx).OnlineStatus = 1
                                End If
                            End If
                            DialogIsOK = False
                    End Select
                End If
            End If
        Next idx

        ' DialogRetryCnt counts rounds for the whole call, not per device. Example with
        ' MaxDialogRetry 2: a timeout in the third round raises the count to 3, no further round
        ' runs, and the call returns False.
        If DialogTimedOut Then
            DialogRetryCnt += 1
            If DialogRetryCnt <= DC.MaxDialogRetry Then GoTo RunThreds
            DialogIsOK = False
        End If

        '**** Clear SendThreads(index) to release resources of Sockets ****
        For idx = 1 To DEVICE1.ActiveDevices
            If SendThreads(idx) IsNot Nothing Then SendThreads(idx) = Nothing
        Next idx

        ' Debug only: logs the received data of every slot whose result is 0.
        If DebugOn Then
            For idx = 1 To DEVICE1.ActiveDevices
                If dcSendStruc(idx).result = 0 Then
                    ErrDesc = dcSendStruc(idx).recvData
                    If dcSendStruc(idx).IsTheklaCmd Then
                        DevName = Using2S(lg(260), xDevice(idx).TheklaTyp.Value, xDevice(idx).TheklaSNr.Value)
                        DevName = THEKLA1.RenameToRFOrITTNM(xDevice(idx).TheklaTyp.Value, DevName)
                    Else
                        DevName = LeserNameX(xDevice(idx))
                    End If
                    ThreadCmdStr = DevName & Using1S(" <IP: #>", xDevice(idx).IP_Adresse) & vbTab & " - "
                    ThreadCmdStr += "data: " & ErrDesc

                    onlineF.AddToText(ThreadCmdStr, 5, False, False)
                End If
            Next idx
        End If


        ' Commit runs only if at least one device was disabled and no SetNoConnection call failed
        ' anywhere in this call.
        If ClientIsDisabled AndAlso Not ClientSetLockError Then
            Commit()
        End If

RunDone:
        Return DialogIsOK
    End Function


    ''' <summary>
    ''' The ELS2 key is read from AES on first use and kept in a Static variable. EncryptELS2 and
    ''' DecryptELS2 each keep their own copy.
    ''' </summary>
    Function EncryptELS2(ByVal AESKey32 As String) As String
        Static ELS2Key As String = ""

        If ELS2Key = "" Then ELS2Key = AES.ELS2Key
        EncryptELS2 = AES.Encrypt4_32(AESKey32, ELS2Key)
    End Function


    ''' <summary>
    ''' Reverse of EncryptELS2, using Decrypt4_32 with the same cached key.
    ''' </summary>
    Function DecryptELS2(ByVal AESKey32 As String) As String
        Static ELS2Key As String = ""

        If ELS2Key = "" Then ELS2Key = AES.ELS2Key
        DecryptELS2 = AES.Decrypt4_32(AESKey32, ELS2Key)
    End Function


    ''' <summary>
    ''' Turns 32 hex digits into the 16-character key string of a slot, one character per digit
    ''' pair; for example, "41" becomes Chr(65). With DecryptWithELS2Key, the 16 bytes are first
    ''' passed through AES.Decrypt4 with the ELS2 key, and the check for 32 "0" characters below is
    ''' skipped.
    ''' </summary>
    Sub THREADS1_SetAESKeyBuf32(ByVal Index As Integer, ByVal AESKey32 As String, Optional ByVal DecryptWithELS2Key As Boolean = False)
        Dim buf(15) As Byte
        Dim h As Byte
        Dim i As Integer
        Dim ii As Integer
        Dim sKey As New FixedLengthString(16)


        If DecryptWithELS2Key Then
            ii = 0
            For i = 1 To 32 Step 2
                h = valHexStrB(Mid(AESKey32, i, 2))
                buf(ii) = h
                ii += 1
            Next i

            AES.Decrypt4(buf, AES.ELS2Key, 10)

            ii = 1
            For i = 0 To 15
                Mid(sKey.Value, ii, 1) = Chr(buf(i))
                ii += 1
            Next i

            dcSendStruc(Index).AESKey16 = sKey.Value
            Exit Sub
        End If

        ' Input made of 32 "0" characters stores an empty key instead of a converted one, so
        ' SetDCThreadSendStruc refuses this slot.
        If AESKey32 = StringS("0", 32) Then
            dcSendStruc(Index).AESKey16 = ""
            Exit Sub
        End If

        ii = 1
        For i = 1 To 32 Step 2
            h = valHexStrB(Mid(AESKey32, i, 2))
            Mid(sKey.Value, ii, 1) = Chr(h)
            ii += 1
        Next i
        dcSendStruc(Index).AESKey16 = sKey.Value
    End Sub


    ''' <summary>
    ''' Writes the serial as four bytes, most significant first, at Buffer(idx) to Buffer(idx+3),
    ''' taking the hex0 text two digits at a time. Example: &amp;H12345678 gives &amp;H12, &amp;H34,
    ''' &amp;H56, &amp;H78.
    ''' </summary>
    Private Sub Insert_DeviceSNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
        Dim h As String
        Dim hstr As String
        Dim i As Integer

        hstr = hex0(DeviceSNr, 8)
        For i = 1 To 8 Step 2
            h = Mid(hstr, i, 2)
            Buffer(idx) = valHexStrB(h)
            idx += 1
        Next i
    End Sub


    ''' <summary>
    ''' Inverse of Insert_DeviceSNr: joins four bytes from Buffer(idx) as hex text, most significant
    ''' first, and parses it. Example: bytes &amp;H12 &amp;H34 &amp;H56 &amp;H78 give
    ''' &amp;H12345678.
    ''' </summary>
    Private Function Extract_DeviceSNr(ByVal idx As Integer, ByRef Buffer() As Byte) As Integer
        Dim ret As Integer
        Dim h As String
        Dim hstr As String = ""
        Dim i As Integer

        For i = idx To idx + 3
            h = hex0(Buffer(i), 2)
            hstr += h
        Next i
        ret = valHexStrI(hstr)

        Return ret
    End Function


    ''' <summary>
    ''' Copies sBuf(1..dLen) into tBuf starting at idx. A dLen of 0 copies nothing.
    ''' </summary>
    Private Sub Insert_BufArray(ByVal idx As Integer, ByVal dLen As Integer, ByRef sBuf() As Byte, ByRef tBuf() As Byte)
        Dim i As Integer

        For i = 1 To dLen
            tBuf(idx) = sBuf(i)
            idx += 1
        Next i
    End Sub


    ''' <summary>
    ''' Writes a 24-bit EEPROM address, least significant byte first. Example: &amp;H012345 is
    ''' written as &amp;H45, &amp;H23, &amp;H01.
    ''' </summary>
    Private Sub Insert_EpromAdr3(ByVal idx As Integer, ByVal Eprom_dAdr As Integer, ByRef Buffer() As Byte)
        Dim h As String
        Dim hstr As String

        hstr = hex0(Eprom_dAdr, 6)
        h = Mid(hstr, 5, 2)
        Buffer(idx) = valHexStrB(h)
        h = Mid(hstr, 3, 2)
        Buffer(idx + 1) = valHexStrB(h)
        h = Mid(hstr, 1, 2)
        Buffer(idx + 2) = valHexStrB(h)
    End Sub


    ''' <summary>
    ''' Reversible XOR scrambling: applying it twice with the same device type and serial restores
    ''' the data, so it both scrambles requests and unscrambles replies. bufX is cleared and
    ''' receives buf(0..buf(0)). The key is five bytes, the device type and the serial bytes, each
    ''' XORed with a fixed ASCII letter.
    ''' </summary>
    Private Sub Crypto(ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByRef buf() As Byte, ByRef bufX() As Byte, ByVal dLenOfs As Integer)
        Dim i As Integer
        Dim idx As Integer
        Dim akt As Integer
        Dim m(5) As Byte

        System.Array.Clear(bufX, 0, bufX.Length)
        For i = 0 To buf(0)
            bufX(i) = buf(i)
        Next i

        m(0) = DeviceTyp
        Insert_DeviceSNr(DeviceSNr, 1, m)

        m(0) = m(0) Xor Asc(UCase("h"))
        m(1) = m(1) Xor Asc("a")
        m(2) = m(2) Xor Asc("r")
        m(3) = m(3) Xor Asc("r")
        m(4) = m(4) Xor Asc("y")

        idx = 2
        akt = 4
        ' Runs buf(0)-3 times. At dLenOfs the index jumps by 3, so with dLenOfs 6, bytes 2 to 6
        ' and 9 to buf(0) are masked, while byte 1 and bytes 7 and 8 (command and length) stay
        ' plain. Example: a 10-byte Q frame has bytes 2 to 6, 9 and 10 masked.
        For i = 1 To bufX(0) - 3
            ' Key bytes are used from m(4) down to m(0).
            bufX(idx) = bufX(idx) Xor m(akt)

            If idx = dLenOfs Then
                idx += 3
            Else
                idx += 1
            End If

            ' After all five key bytes are used, the 40-bit key m(0)..m(4) is rotated left by 3
            ' bits. m(5) saves the old m(0), whose top 3 bits become the low 3 bits of m(4).
            If akt = 0 Then
                m(5) = m(0)
                m(0) = ((m(0) And 31) * 8) + ((m(1) And 224) \ 32)
                m(1) = ((m(1) And 31) * 8) + ((m(2) And 224) \ 32)
                m(2) = ((m(2) And 31) * 8) + ((m(3) And 224) \ 32)
                m(3) = ((m(3) And 31) * 8) + ((m(4) And 224) \ 32)
                m(4) = ((m(4) And 31) * 8) + ((m(5) And 224) \ 32)
                akt = 4
            Else
                akt -= 1
            End If
        Next i
    End Sub


    ''' <summary>
    ''' Right-aligns the hex digits in a field of stellen characters padded with spaces; longer
    ''' values keep only their last stellen digits. Example: hexS(5, 2) is " 5" and hexS(&amp;H1AB,
    ''' 2) is "AB".
    ''' </summary>
    Private Function hexS(ByVal x As Integer, ByVal stellen As Integer) As String
        Dim ret As String

        ret = Right(StringS(" ", stellen) & Hex(x), stellen)
        Return ret
    End Function


    ''' <summary>
    ''' Formats a Q reply from bytes 11 to 14; the two nibbles of byte 14 give the version digits.
    ''' Example: bytes &amp;H05, &amp;H12, &amp;H34, &amp;H23 give "V2.3 -  5.12.34".
    ''' </summary>
    Private Function Build_Version(ByRef Buffer() As Byte) As String
        Dim ret As String
        Dim Hard As String
        Dim Soft_d As String
        Dim Soft_m As String
        Dim Vers_h As String
        Dim Vers_l As String

        'VX.X - XX.XX.XX
        Hard = hexS(Buffer(11), 2)
        Soft_m = hex0(Buffer(12), 2)
        Soft_d = hex0(Buffer(13), 2)

        Vers_h = Hex(Buffer(14) \ 16)
        Vers_l = Hex(Buffer(14) And 15)

        ret = "V" & Vers_h & "." & Vers_l & " - " & Hard & "." & Soft_m & "." & Soft_d
        Return ret
    End Function


    ''' <summary>
    ''' Returns the bytes between status byte 10 and the checksum as hex text. Example: a 14-byte
    ''' reply yields bytes 11 and 12 as four hex digits, and a 12-byte reply yields "".
    ''' </summary>
    Private Function Build_RetData(ByRef Buffer() As Byte) As String
        Dim ret As String
        Dim i As Integer

        ret = ""
        For i = 11 To Buffer(0) - 2
            ret += hex0(Buffer(i), 2)
        Next i

        Return ret
    End Function


    ''' <summary>
    ''' Packs text into 16-byte AES blocks, each carrying 15 data bytes, with the text padded by NUL
    ''' to a multiple of 15. Every block but the last starts with 15; the last starts with 16 plus
    ''' its count of real bytes. Each block is then encrypted by AES1 with the slot's key. Example:
    ''' 20 characters give headers 15 and 21 and 32 output bytes; 15 characters give one block with
    ''' header 31. Callers hold AESSyncLock1.
    ''' </summary>
    Private Function Encode_1_15(ByVal Index As Integer, ByVal sData1 As String) As String
        Dim i As Integer
        Dim ii As Integer
        Dim x As Integer
        Dim ib As Integer
        Dim idx As Integer
        Dim lLen As Integer
        Dim l16 As Integer
        Dim bBlock(15) As Byte
        Dim emsg As String
        Dim AESKey16 As String

        Dim ret As String


        AESKey16 = dcSendStruc(Index).AESKey16

        lLen = Len(sData1)
        l16 = lLen
        Do While lLen Mod 15 <> 0
            sData1 &= vbNullChar
            lLen = Len(sData1)
        Loop

        emsg = ""
        idx = lLen \ 15

        ii = 0
        For i = 1 To lLen Step 15
            ii += 1
            If ii = idx Then
                bBlock(0) = 16 + l16
            Else
                bBlock(0) = 15
                l16 -= 15
            End If

            ib = 1
            For x = 0 To 14
                bBlock(ib) = Asc(Mid(sData1, i + x, 1))
                ib += 1
            Next x

            AES1.Encrypt4(bBlock, AESKey16, 10)

            For x = 0 To 15
                emsg = emsg & Chr(bBlock(x))
            Next x
        Next i

        ret = emsg
        Return ret
    End Function


    ''' <summary>
    ''' Reverse of Encode_1_15. It returns "" when the length is zero or not a multiple of 16, or
    ''' when a header is unexpected. Middle blocks must start with 15. A last block with header
    ''' &amp;H10..&amp;H1F yields its low nibble as the byte count, for example 5 bytes for
    ''' &amp;H15. A last header of 15 yields 15 bytes and sets LastAESBlockDone to False, meaning
    ''' more blocks follow. Callers hold AESSyncLock2.
    ''' </summary>
    Private Function Decode_1_15(ByVal Index As Integer, ByVal rData1 As String, ByRef LastAESBlockDone As Boolean) As String
        Dim i As Integer
        Dim x As Integer
        Dim ib As Integer
        Dim ii As Integer
        Dim lLen As Integer
        Dim l15 As Integer
        Dim bBlock(15) As Byte
        Dim emsg As String
        Dim AESKey16 As String

        Dim ret As String

        AESKey16 = dcSendStruc(Index).AESKey16

        LastAESBlockDone = True

        lLen = Len(rData1)
        If (lLen Mod 16 <> 0) Or (lLen = 0) Then Return ""

        emsg = ""
        ii = lLen \ 16

        x = 0
        For i = 1 To lLen Step 16
            For ib = 0 To 15
                bBlock(ib) = Asc(Mid(rData1, i + ib, 1))
            Next ib

            AES2.Decrypt4(bBlock, AESKey16, 10)

            x += 1
            If x = ii Then
                l15 = bBlock(0)
                If (l15 And 240) <> 16 Then
                    If l15 <> 15 Then Return ""
                    LastAESBlockDone = False
                End If
                l15 = l15 And 15
            Else
                If bBlock(0) <> 15 Then Return ""
                l15 = 15
            End If

            For ib = 1 To l15
                emsg = emsg & Chr(bBlock(ib))
            Next ib
        Next i

        ret = emsg
        Return ret
    End Function


    ''' <summary>
    ''' Accepts only text that splits at dots into exactly four numeric parts of 1 to 3 characters,
    ''' 15 characters in all; the range 0..255 is not checked here. Anything else returns False, and
    ''' DCSendThread then resolves the text by DNS.
    ''' </summary>
    Private Function IsIpAddr(ByVal ip As String) As Boolean
        Dim ar() As String
        Dim i As Integer

        If Len(ip) > 15 Then Exit Function

        ar = Split(ip, ".", -1, CompareMethod.Text)

        If UBound(ar) = 3 Then
            For i = 0 To 3
                Dim ipHat As String = ar(i)
                If (Len(ipHat) = 0) Or (Len(ipHat) > 3) Then Exit Function
                If Not IsNumeric(ipHat) Then Exit Function
            Next i
            Return True
        End If
    End Function


    ''' <summary>
    ''' Thread body for one slot; Para is the device index. Every path ends at CloseThread, which
    ''' publishes result, ErrNr and Err_Str and then lowers ThreadCount.
    ''' </summary>
    Private Sub DCSendThread(ByVal Para As Object)
        Dim Index As Integer
        Dim Byte1 As Byte
        Dim CrcByte As Byte
        Dim idx As Integer
        Dim idx1 As Integer
        Dim ix As Integer
        Dim LaufNrX As Byte
        Dim DeviceTyp As Byte
        Dim DeviceSNr As Integer
        Dim cmd As String
        Dim ErrNr As Integer
        Dim Err_Str As String
        Dim result As Integer
        Dim SentBytes As Integer
        Dim ChkSum As Integer
        Dim Eprom_dAdr As Integer

        Dim crc16 As Short
        Dim crc8H As Byte
        Dim crc8L As Byte
        Dim crcARR As String

        Dim szLen As Integer
        Dim lvLen As Integer
        Dim Len16 As Integer
        Dim Zeile As String
        Dim ZeileC As String
        Dim ZeileA As String
        Dim RetryCount As Integer
        Dim AESkeySend As Boolean
        Dim Delay0 As Integer
        Dim DataOfs As Integer
        Dim Start0 As Integer
        Dim Finish0 As Integer
        Dim szEmpty As Integer
        Dim ZeitE As Integer
        Dim JobStatusError As Boolean


        Dim hArr(255) As Byte
        Dim xArr(255) As Byte
        Dim rArr(255) As Byte
        Dim pcArr(255) As Byte
        Dim zr As String
        Dim ipAdr_valid As Boolean

        Dim DeviceTypStr As String

        Dim IsTheklaCmd As Boolean

        Dim ipAdr As String
        Dim TcpPort As Integer
        Dim Proto As ProtocolType


        Index = CType(Para, Integer)

        Err_Str = ""
        ' -6 remains the result for every failure until the send has completed; it becomes -5 once
        ' the reply wait begins.
        result = -6

        DeviceTyp = valHexStrB(xDevice(Index).DeviceTyp.Value)
        DeviceSNr = valHexStrI(xDevice(Index).DeviceSNr.Value)
        cmd = dcSendStruc(Index).cmd
        ' A negative block, such as the -1 set by ClearDCThreadsSendStrucAll, is sent as 0.
        LaufNrX = MaxI(dcSendStruc(Index).block, 0)
        szLen = dcSendStruc(Index).dataLen And &HFF
        Eprom_dAdr = dcSendStruc(Index).dataAdr
        ' The command byte is the first character, and a "8" in second place sets bit 7. Example:
        ' "X8" sends &HD8 ('X' &H58 Or &H80), and every reply must echo this byte plus 32.
        Byte1 = Asc(Mid(cmd, 1, 1))

        If Len(cmd) >= 2 Then
            If Mid(cmd, 2, 1) = "8" Then  'LONG command
                Byte1 = Byte1 Or &H80 'Set hby.b7 to 1
            End If
        End If


        IsTheklaCmd = dcSendStruc(Index).IsTheklaCmd
        ' Thekla frame: the hex text of command byte, Thekla type and serial (for a C1 unit also
        ' device type and serial) becomes bytes, is AES-encoded, and is enclosed as STX, length+2,
        ' ciphertext, CRC low, CRC high, ETX. Example: 32 bytes of ciphertext give a length byte
        ' of 34 and a 37-byte frame. "A_" is the only Thekla command accepted here.
        If IsTheklaCmd Then
            DeviceTypStr = hex0(Byte1, 2)
            DeviceTypStr += xDevice(Index).TheklaTyp.Value
            DeviceTypStr += xDevice(Index).TheklaSNr.Value
            Select Case cmd
                Case "A_"
                    If xDevice(Index).TheklaTyp.Value = "C1" Then
                        DeviceTypStr += xDevice(Index).DeviceTyp.Value
                        DeviceTypStr += xDevice(Index).DeviceSNr.Value
                    End If
                    If xDevice(Index).TheklaTyp.Value = "CF" Then
                        ' CF units get a 1200 ms reply wait for this command.
                        dcSendStruc(Index).WaitReceive = 1200
                    End If
                Case Else
                    ErrNr = -1
                    Err_Str = "DCSendThread - TheklaCommand: '" & cmd & "' not found.!"
                    result = THREAD_RESULT_NONE
                    GoTo CloseThread
            End Select
            zr = StringS("0", Len(DeviceTypStr) \ 2)
            ix = 1
            For idx = 1 To Len(DeviceTypStr) Step 2
                Mid(zr, ix, 1) = Chr(valHexStrB(Mid(DeviceTypStr, idx, 2)))
                ix += 1
            Next idx
            SyncLock (AESSyncLock1)
                crcARR = Encode_1_15(Index, zr)
            End SyncLock
            crc16 = 0
            lvLen = Len(crcARR)
            SyncLock (CRCSyncLock1)
                For idx = 1 To lvLen
                    CrcByte = Asc(Mid(crcARR, idx, 1))
                    crc16 = M16C_crc16(CrcByte, crc16)
                Next idx
            End SyncLock
            ' The 16-bit CRC is split through its 4-digit hex text into a high and a low byte; the
            ' frame carries the low byte first.
            ZeileC = hex0(crc16, 4)
            crc8H = valHexStrB(Mid(ZeileC, 1, 2))
            crc8L = valHexStrB(Mid(ZeileC, 3, 2))
            ZeileC = Chr(2) & Chr(lvLen + 2) & crcARR & Chr(crc8L) & Chr(crc8H) & Chr(3)
            lvLen = Len(ZeileC)
            For idx = 1 To lvLen
                xArr(idx) = Asc(Mid(ZeileC, idx, 1))
            Next idx
            ' xArr(0) holds the frame length, and Send transmits xArr(1..xArr(0)).
            xArr(0) = lvLen
            Proto = ProtocolType.Tcp
        Else
            ' Device frame layout: [0] total length N = 10 + payload length, [1] 'A', [2] device
            ' type, [3..6] serial, [7] command byte, [8] payload length, [9..N-2] payload, [N-1]
            ' checksum, [N] CR. Example: "C" carries 4 payload bytes (data length plus a 3-byte
            ' address), so N is 14.
            Select Case cmd
                Case "C"
                    hArr(0) = 14 : hArr(1) = Asc("A") : hArr(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, hArr)
                    hArr(7) = Byte1 : hArr(8) = 4 : hArr(9) = szLen
                    Insert_EpromAdr3(10, Eprom_dAdr, hArr)
                Case "D"
                    hArr(0) = 18 : hArr(1) = Asc("A") : hArr(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, hArr)
                    hArr(7) = Byte1 : hArr(8) = 8
                    'SetTime
                    Zeile = DateString
                    zr = TimeString
                    ' DateString is month-day-year, so the day comes from characters 4-5 and the
                    ' month from 1-2. The four-digit year is split into two bytes of two digits
                    ' each. Weekday with Monday first, minus 1, gives Monday 0 through Sunday 6,
                    ' and TimeString supplies hours, minutes and seconds.
                    hArr(9) = Val(Mid(Zeile, 4, 2))         'dd
                    hArr(10) = Val(Mid(Zeile, 1, 2))        'mm
                    hArr(11) = Val(Mid(Zeile, 7, 2))        'yy
                    hArr(12) = Val(Mid(Zeile, 9, 2))        'yy
                    hArr(13) = Weekday(Now, FirstDayOfWeek.Monday) - 1   'dow
                    hArr(14) = Val(Mid(zr, 1, 2))           'hh
                    hArr(15) = Val(Mid(zr, 4, 2))           'mm
                    hArr(16) = Val(Mid(zr, 7, 2))           'ss
                Case "Q", "S8X", "R²"
                    hArr(0) = 10 : hArr(1) = Asc("A") : hArr(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, hArr)
                    hArr(7) = Byte1 : hArr(8) = 0
                ' The X8 payload is the running number followed by szLen EEPROM bytes. Example: 16
                ' data bytes give N = 27.
                Case "X8"
                    'X8 cmd block data
                    hArr(0) = 11 + szLen : hArr(1) = Asc("A") : hArr(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, hArr)
                    hArr(7) = Byte1 : hArr(8) = 1 + szLen : hArr(9) = LaufNrX
                    Insert_BufArray(10, szLen, dcSendStruc(Index).xdata, hArr)
                Case Else
                    ErrNr = -1
                    Err_Str = "DCSendThread - DeviceCommand: '" & cmd & "' not found.!"
                    result = THREAD_RESULT_NONE
                    GoTo CloseThread
            End Select
            ' The checksum is the low byte of the sum of bytes 2 to N-2. Example: for Q (N 10) it
            ' sums bytes 2 to 8.
            ChkSum = 0
            For idx = 2 To hArr(0) - 2
                ChkSum = (ChkSum + hArr(idx))
            Next idx
            hArr(hArr(0) - 1) = (ChkSum And &HFF)
            hArr(hArr(0)) = &HD
            ' With a key, the scrambled frame is AES-encoded and sent by UDP; without a key, the
            ' scrambled frame itself goes out by TCP.
            Crypto(DeviceTyp, DeviceSNr, hArr, xArr, 6)
            If dcSendStruc(Index).AESKey16 <> "" Then
                zr = StringS("0", xArr(0))
                For idx = 1 To xArr(0)
                    Mid(zr, idx, 1) = Chr(xArr(idx))
                Next idx
                SyncLock (AESSyncLock1)
                    crcARR = Encode_1_15(Index, zr)
                End SyncLock
                For idx = 1 To Len(crcARR)
                    xArr(idx) = Asc((Mid(crcARR, idx, 1)))
                Next idx
                xArr(0) = Len(crcARR)
                Proto = ProtocolType.Udp
            Else
                Proto = ProtocolType.Tcp
            End If
        End If

        Try
            If Proto = ProtocolType.Tcp Then
                SendSocks(Index) = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            Else
                SendSocks(Index) = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            End If
        Catch ex As SocketException
            ErrNr = ex.ErrorCode : Err_Str = ex.Message
            GoTo CloseThread
        End Try

        Try
            ' In non-blocking mode Connect, Send and Receive return at once; the Poll loops below
            ' do the waiting.
            If SendSocks(Index).Blocking Then
                SendSocks(Index).Blocking = False
            End If
        Catch ex As SocketException
            ErrNr = ex.ErrorCode : Err_Str = ex.Message
            GoTo CloseThread
        End Try


        ' When both PSRVTCP.PServIP and SOCKET1.xsockUDP.LocalHostIP2 are set, the socket is bound
        ' to PServIP with port 0, so the system chooses the local port.
        If PSRVTCP.PServIP <> "" Then
            If SOCKET1.xsockUDP.LocalHostIP2 <> "" Then
                Try
                    Dim bind_IP As IPAddress
                    Dim bind_Endpoint As IPEndPoint

                    bind_IP = IPAddress.Parse(PSRVTCP.PServIP)
                    bind_Endpoint = New IPEndPoint(bind_IP, 0)

                    SendSocks(Index).Bind(bind_Endpoint)

                Catch ex As SocketException
                    ErrNr = ex.ErrorCode : Err_Str = ex.Message
                    GoTo CloseThread
                End Try
            End If
        End If


        'Connect
        ipAdr_valid = IsIpAddr(xDevice(Index).IP_Adresse)

        ' A name that is not a dotted address is resolved by DNS and its first IPv4 address is
        ' used. Finding no IPv4 entry is reported as error 10049.
        If Not ipAdr_valid Then
            Dim ipHostInfo As IPHostEntry
            Try
                ipHostInfo = Dns.GetHostEntry(xDevice(Index).IP_Adresse)
            Catch ex As SocketException
                ErrNr = ex.ErrorCode : Err_Str = ex.Message & " (" & xDevice(Index).IP_Adresse & ")"
                GoTo CloseThread
            End Try

            ipAdr = ""
            For idx1 = 0 To UBound(ipHostInfo.AddressList)
                If ipHostInfo.AddressList(idx1).AddressFamily = AddressFamily.InterNetwork Then
                    ipAdr = ipHostInfo.AddressList(idx1).ToString
                    Exit For
                End If
            Next
            If ipAdr = "" Then
                ErrNr = 10049 : Err_Str = "Resolve IPv4-Address failed (" & xDevice(Index).IP_Adresse & ")"
                GoTo CloseThread
            End If
        Else
            ipAdr = xDevice(Index).IP_Adresse
        End If

        ' Thekla commands always use port 19000; device commands use the device's stored port.
        If IsTheklaCmd Then
            TcpPort = valI("19000")
        Else
            TcpPort = valI(xDevice(Index).Port)
        End If

        Try
            Dim ipHost As IPAddress
            Dim ipEndPoint As IPEndPoint

            ipHost = IPAddress.Parse(ipAdr)
            ipEndPoint = New IPEndPoint(ipHost, TcpPort)
            SendSocks(Index).Connect(ipEndPoint)

        Catch ex As FormatException
            ErrNr = 10049 : Err_Str = ex.Message & " (" & ipAdr & ")" : GoTo CloseThread
        Catch ex As SocketException
            ' A non-blocking connect normally raises WSAEWOULDBLOCK. That code is expected, and
            ' the outcome is awaited below.
            If ex.ErrorCode <> WSAEWOULDBLOCK Then
                ErrNr = ex.ErrorCode : Err_Str = ex.Message : GoTo CloseThread
            End If
        End Try

        RetryCount = 0
RetryConnect:
        ' Each pass polls up to 90 ms for writability and then 10 ms for an error; 10 passes times
        ' 5 rounds give about 5 s before WSAETIMEDOUT. An error signal is recorded as
        ' WSAECONNREFUSED.
        For idx = 1 To 10

            Try
                If SendSocks(Index).Poll(90000, SelectMode.SelectWrite) Then GoTo Connected
            Catch ex As SocketException
                ' The Connected label is also reached with an error set; the check after it sends
                ' such cases to CloseThread.
                ErrNr = ex.ErrorCode : Err_Str = ex.Message : GoTo Connected
            End Try

            Try
                If SendSocks(Index).Poll(WSABASEERR, SelectMode.SelectError) Then
                    ErrNr = WSAECONNREFUSED : Err_Str = "<connect() refused>" : GoTo Connected
                End If
            Catch ex As SocketException
                ErrNr = ex.ErrorCode : Err_Str = ex.Message : GoTo Connected
            End Try

        Next idx

        RetryCount += 1
        If RetryCount < 5 Then GoTo RetryConnect

        ErrNr = WSAETIMEDOUT : Err_Str = "<connect() timed out>"
Connected:

        If ErrNr <> 0 Then GoTo CloseThread

        'Send Request
        Try
            ' Sends xArr(0) bytes starting at index 1.
            SentBytes = SendSocks(Index).Send(xArr, 1, xArr(0), SocketFlags.None)
        Catch ex As SocketException
            ErrNr = ex.ErrorCode : Err_Str = ex.Message : GoTo CloseThread
        End Try


' This loop has no pass limit. It ends only when the socket is writable, on an error other than
' WSAEINPROGRESS, or when RunDCThreads aborts the thread after its 20 s wait.
RepeatSendPoll:
        For idx = 1 To 10

            Try
                If SendSocks(Index).Poll(90000, SelectMode.SelectWrite) Then
                    GoTo Send_OK
                End If
            Catch ex As SocketException
                If ex.ErrorCode <> WSAEINPROGRESS Then
                    ErrNr = ex.ErrorCode : Err_Str = ex.Message
                    GoTo Send_OK
                End If
            End Try

            Try
                If SendSocks(Index).Poll(WSABASEERR, SelectMode.SelectError) Then
                    ErrNr = WSABASEERR : Err_Str = "<send() failed>"
                    GoTo Send_OK
                End If
            Catch ex As SocketException
                If ex.ErrorCode <> WSAEINPROGRESS Then
                    ErrNr = ex.ErrorCode : Err_Str = ex.Message
                    GoTo Send_OK
                End If
            End Try
        Next idx
        GoTo RepeatSendPoll

Send_OK:
        If ErrNr <> 0 Then GoTo CloseThread


        'Get Answer
        idx1 = 0 : Len16 = 0 : result = -5
        ' idx1 counts bytes received into pcArr from index 1, Len16 is the expected total once it
        ' is known, and DataOfs marks how much of pcArr already holds decoded plain data.
        DataOfs = 0

' Re-entered whenever more bytes are needed, and each entry restarts the full wait. Example:
' WaitReceive 600 with DC.AddTimeout2 -500 gives 100, which is raised to the 200 ms floor; with
' AddTimeout2 0 the wait stays 600.
Next_Puffer:
        Delay0 = dcSendStruc(Index).WaitReceive
        If DC.AddTimeout2 <> 0 Then
            Delay0 += DC.AddTimeout2
            If Delay0 < 200 Then Delay0 = 200
        End If

        Start0 = Get_TickCount()

Wait_for_Rec:
        Try
            szLen = SendSocks(Index).Available
        Catch ex As SocketException
            ErrNr = ex.ErrorCode : Err_Str = ex.Message : GoTo CloseThread
        End Try

        ' Checks every 5 ms for waiting data, and a tick count below the start ends the wait at
        ' once. If the wait runs out after part of a reply has arrived, the reply counts as broken
        ' (-8); with nothing received it is a timeout (-5).
        If szLen = 0 Then
            Threading.Thread.Sleep(5)
            Finish0 = Get_TickCount()
            If (Start0 <= Finish0) AndAlso (Finish0 - Start0 < Delay0) Then GoTo Wait_for_Rec

            If idx1 > 0 Then
                ErrNr = -1 : Err_Str = "[" & idx1 & "] <Error in received data>"
                result = -8 : GoTo CloseThread
            End If
            ErrNr = WSAETIMEDOUT : Err_Str = "<recv() timed out>"
        End If
        If ErrNr <> 0 Then GoTo CloseThread

        szEmpty = 0
        ZeitE = 5
' Appends whatever has arrived at pcArr(idx1 + 1). It tries up to 5 rounds of 10 passes, each a 90
' ms read poll and a 10 ms error poll, before reporting a timeout.
RepeatPoll:
        For idx = 1 To 10
            Try
                If SendSocks(Index).Poll(90000, SelectMode.SelectRead) Then
                    szLen = SendSocks(Index).Receive(pcArr, (idx1 + 1), (pcArr.Length - (idx1 + 1)), SocketFlags.None)
                    idx1 += szLen
                    GoTo Poll_Done
                End If
            Catch ex As SocketException
                ErrNr = ex.ErrorCode : Err_Str = ex.Message
                GoTo Poll_Done
            End Try


            Try
                If SendSocks(Index).Poll(WSABASEERR, SelectMode.SelectError) Then
                    ErrNr = WSABASEERR : Err_Str = "<recv() failed>"
                    GoTo Poll_Done
                End If
            Catch ex As SocketException
                ErrNr = ex.ErrorCode : Err_Str = ex.Message
                GoTo Poll_Done
            End Try
        Next idx

        szEmpty += 1
        If szEmpty < ZeitE Then GoTo RepeatPoll

        ErrNr = WSAETIMEDOUT : Err_Str = "<recv() timed out (Poll)>"

Poll_Done:
        If ErrNr <> 0 Then GoTo CloseThread


        ' In a Thekla reply, byte 2 is the ciphertext length plus 2 and must give a positive
        ' multiple of 16; the expected total adds 5 for STX, the length byte, two CRC bytes and
        ' ETX. Example: byte 2 = 34 means 32 cipher bytes and 37 bytes in all. A shorter reply
        ' goes back to Next_Puffer.
        If IsTheklaCmd Then
            If Len16 = 0 AndAlso idx1 > 1 Then
                Len16 = pcArr(2) - 2
                If (Len16 < 1) Or (Len16 Mod 16 <> 0) Then
                    ErrNr = -1 : Err_Str = "[" & idx1 & "] <Error in received data>" : result = -8 : GoTo CloseThread
                End If
                Len16 += 5
            End If

            If idx1 <> Len16 Then GoTo Next_Puffer

            ' The frame must start with STX (2) and end with ETX (3), and the CRC run over the
            ' ciphertext and both CRC bytes must come out as 0.
            ipAdr_valid = (pcArr(1) = 2)
            If ipAdr_valid Then ipAdr_valid = (pcArr(Len16) = 3)
            If ipAdr_valid Then
                crc16 = 0
                SyncLock (CRCSyncLock2)
                    For idx = 3 To Len16 - 1
                        CrcByte = pcArr(idx)
                        crc16 = M16C_crc16(CrcByte, crc16)
                    Next idx
                End SyncLock
                ipAdr_valid = (crc16 = 0)
            End If

            zr = ""
            If ipAdr_valid Then
                ' Copies the ciphertext, bytes 3 to Len16-3, for decoding.
                ZeileC = StringS("0", Len16 - 5)
                ix = 1
                For idx = 3 To Len16 - 3
                    Mid(ZeileC, ix, 1) = Chr(pcArr(idx))
                    ix += 1
                Next idx
                SyncLock AESSyncLock2
                    zr = Decode_1_15(Index, ZeileC, AESkeySend)
                End SyncLock
                Len16 = Len(zr)
                ipAdr_valid = (Len16 > 0)
            End If
            If Not ipAdr_valid Then
                ErrNr = -1 : Err_Str = "[" & idx1 & "] <Error in received data>" : result = -8 : GoTo CloseThread
            End If

            Zeile = StringS("0", Len16 * 2)
            ix = 1
            For idx = 1 To Len16
                rArr(idx) = Asc((Mid(zr, idx, 1)))
                Mid(Zeile, ix, 2) = hex0(Asc(Mid(zr, idx, 1)), 2)
                ix += 2
            Next
            rArr(0) = Len16

            ' The decoded reply must start with the command byte plus 32, the Thekla type and the
            ' 8 hex digits of the Thekla serial; otherwise it is logged as a hex and ASCII dump.
            ' recvData receives the hex text from character 13 on, which is everything after those
            ' 6 bytes.
            ipAdr_valid = (Mid(Zeile, 1, 2) = hex0(Byte1 + 32, 2))
            If ipAdr_valid Then ipAdr_valid = (Mid(Zeile, 3, 2) = xDevice(Index).TheklaTyp.Value)
            If ipAdr_valid Then ipAdr_valid = (Mid(Zeile, 5, 8) = xDevice(Index).TheklaSNr.Value)

            If Not ipAdr_valid Then
                ZeileC = "[" & Len16 & "]" : ZeileA = ""
                For idx = 1 To Len16
                    ZeileC &= "." & hex0(rArr(idx), 2)
                    If rArr(idx) < 32 Or rArr(idx) > 126 Then
                        ZeileA &= "."
                    Else
                        ZeileA &= Chr(rArr(idx))
                    End If
                Next idx

                ErrNr = -1 : Err_Str = ZeileC & " - " & ZeileA
                result = -8 : GoTo CloseThread
            End If

            SyncLock DCSyncLock1
                dcSendStruc(Index).recvData = Mid(Zeile, 13)
            End SyncLock
            result = 0 : GoTo CloseThread
        End If


        'Copy data for AES-Decode
        If dcSendStruc(Index).AESKey16 <> "" Then
            ' A reply longer than 240 bytes is not decoded. Instead a 15-byte frame with payload
            ' length 5 and the letters "LEN" is built and scrambled into pcArr; the checks below
            ' reject it as a data error, and its dump shows the letters.
            If idx1 > 240 Then
                Array.Clear(rArr, 1, idx1)
                rArr(0) = 15 : rArr(8) = 5 : rArr(11) = Asc("L") : rArr(12) = Asc("E") : rArr(13) = Asc("N")
                Crypto(DeviceTyp, DeviceSNr, rArr, pcArr, 6)
                idx1 = rArr(0)
            Else
                ' Only whole 16-byte blocks after DataOfs are decoded; otherwise more data is
                ' awaited.
                If ((idx1 - DataOfs) Mod 16) <> 0 Then GoTo Next_Puffer

                zr = StringS("0", idx1 - DataOfs)
                For idx = 1 To idx1 - DataOfs
                    Mid(zr, idx, 1) = Chr(pcArr(idx + DataOfs))
                Next idx

                SyncLock AESSyncLock2
                    ZeileC = Decode_1_15(Index, zr, AESkeySend)
                End SyncLock
                ' A failed decode is turned into the same kind of rejected frame, marked "AES".
                If ZeileC = "" Then
                    Array.Clear(rArr, 1, idx1)
                    rArr(0) = 15 : rArr(8) = 5 : rArr(11) = Asc("A") : rArr(12) = Asc("E") : rArr(13) = Asc("S")
                    Crypto(DeviceTyp, DeviceSNr, rArr, pcArr, 6)
                    idx1 = rArr(0)
                ElseIf Not AESkeySend Then
                    GoTo Next_Puffer
                Else
                    ' The ciphertext after DataOfs is replaced by its plain text, and DataOfs
                    ' moves to its end, so later data is decoded as a separate run. Example: 32
                    ' cipher bytes holding 20 data bytes leave idx1 and DataOfs at 20.
                    Array.Clear(pcArr, 1 + DataOfs, idx1 - DataOfs)
                    idx1 = Len(ZeileC) + DataOfs

                    For idx = 1 + DataOfs To idx1
                        pcArr(idx) = Asc(Mid(ZeileC, idx - DataOfs, 1))
                    Next idx
                    DataOfs = idx1
                End If

            End If
        End If

        ' Byte 8, the payload length, is not masked by Crypto, so the expected size (payload + 10)
        ' is known once 8 bytes are in. Example: a byte 8 of 4 expects 14 bytes.
        If idx1 >= 8 Then
            If Len16 = 0 Then Len16 = pcArr(8) + 10
            If idx1 < Len16 Then GoTo Next_Puffer
        Else
            GoTo Next_Puffer
        End If

        ' Receiving more bytes than expected is a data error.
        If idx1 > Len16 Then
            ErrNr = -1 : Err_Str = "[" & idx1 & "] <Error in received data>" : result = -8 : GoTo CloseThread
        End If
        pcArr(0) = idx1


        Crypto(DeviceTyp, DeviceSNr, pcArr, rArr, 6)

        ' The checks run in this order: the 'a' marker, device type, serial, command byte plus 32,
        ' a payload length that matches the received size, the echo of the request's checksum, and
        ' a status byte of 0, 1 or 2.
        ipAdr_valid = (rArr(1) = Asc("a"))
        If ipAdr_valid Then ipAdr_valid = (rArr(2) = DeviceTyp)
        If ipAdr_valid Then ipAdr_valid = (DeviceSNr = Extract_DeviceSNr(3, rArr))
        If ipAdr_valid Then ipAdr_valid = (rArr(7) = (Byte1 + 32))
        If ipAdr_valid Then ipAdr_valid = (rArr(8) = idx1 - 10)
        If ipAdr_valid Then ipAdr_valid = (rArr(9) = hArr(hArr(0) - 1))
        If ipAdr_valid Then
            Select Case rArr(10)
                Case 0
                ' Status 1 or 2 becomes the result but is reported as an error below.
                Case 1, 2
                    result = rArr(10)
                    JobStatusError = True
                Case Else
                    ipAdr_valid = False
            End Select
        End If


        ' Applies the request's checksum rule to bytes 2 to idx1-2.
        If ipAdr_valid Then
            ChkSum = 0
            For idx = 2 To idx1 - 2
                ChkSum = ChkSum + rArr(idx)
            Next idx
            ChkSum = ChkSum And &HFF
            ipAdr_valid = (rArr(idx1 - 1) = ChkSum)
        End If


        ' A closing CR is required unless the command byte is 'R' with bit 7 set.
        If ipAdr_valid Then
            ipAdr_valid = (rArr(idx1) = &HD)
            If Not ipAdr_valid Then
                If Byte1 = (Asc("R") Or &H80) Then ipAdr_valid = True
            End If
        End If

        If Not ipAdr_valid Then
            'data error
            ZeileC = "[" & idx1 & "]" : ZeileA = ""
            For idx = 1 To idx1
                ZeileC &= "." & hex0(rArr(idx), 2)
                If rArr(idx) < 32 Or rArr(idx) > 126 Then
                    ZeileA &= "."
                Else
                    ZeileA &= Chr(rArr(idx))
                End If
            Next idx

            ErrNr = -1 : Err_Str = ZeileC & " - " & ZeileA
            result = -8
        ElseIf JobStatusError Then
            ErrNr = -1 : Err_Str = "<Status error: " & result & ">"
        ElseIf idx1 = 12 Then
            result = -4
        Else
            ' recvData is written only for C, Q, S8X and R²; D and X8 replies store nothing.
            SyncLock (DCSyncLock1)
                Select Case cmd
                    Case "C"
                        dcSendStruc(Index).recvData = Build_RetData(rArr)
                    Case "Q"
                        dcSendStruc(Index).recvData = Build_Version(rArr)
                    Case "S8X"
                        dcSendStruc(Index).recvData = Build_RetData(rArr)
                    Case "R²"
                        dcSendStruc(Index).recvData = Build_RetData(rArr)
                End Select
            End SyncLock
            result = 0
        End If

' Results are written under DCSyncLock1 before ThreadCount is lowered, so once the count reaches 0
' every slot holds its thread's final values.
CloseThread:
        If SendSocks(Index) IsNot Nothing Then SendSocks(Index).Close() : SendSocks(Index) = Nothing


        SyncLock (DCSyncLock1)
            dcSendStruc(Index).result = result
            dcSendStruc(Index).ErrNumber = ErrNr
            dcSendStruc(Index).ErrDesc = Err_Str
        End SyncLock
        SyncLock (DCSyncLock2)
            SetThreadCount(False)
        End SyncLock
    End Sub


    ''' <summary>
    ''' One shared countdown. Mode 1 stores the start tick and the length. Mode 2 returns True, and
    ''' clears the length, once the time has passed or the tick count has dropped below the start;
    ''' otherwise it returns False, as does any other mode.
    ''' </summary>
    Private Function ThreadTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static msec_startValue As Integer
        Static msec_wait As Integer
        Dim msec_actTime As Integer

        Select Case mode
            Case 1
                msec_startValue = Get_TickCount()
                msec_wait = msec

            Case 2
                msec_actTime = Get_TickCount()

                If (msec_startValue <= msec_actTime) AndAlso (msec_actTime - msec_startValue < msec_wait) Then
                    'It is not yet time
                Else
                    msec_wait = 0
                    Return True
                End If
        End Select

        Return Nothing
    End Function


    ''' <summary>
    ''' Stopwatch on 28-bit tick values: action 1 stores the start, and any other action returns the
    ''' milliseconds since then. Masking with &amp;HFFFFFFF lets a wrap be undone by adding
    ''' &amp;H10000000. Example: a start of &amp;HFFFFF00 and a current value of &amp;H100 give
    ''' &amp;H200, which is 512 ms.
    ''' </summary>
    Private Function ThreadStoppuhr(ByVal aktion As Integer) As Integer
        Static Stoppuhr_startValue As Integer
        Dim Stoppuhr_msec As Integer
        Dim Stoppuhr_actTime As Integer

        If aktion = 1 Then
            Stoppuhr_startValue = Get_TickCount()
            Stoppuhr_startValue = Stoppuhr_startValue And &HFFFFFFF
        Else
            Stoppuhr_actTime = Get_TickCount()
            Stoppuhr_actTime = Stoppuhr_actTime And &HFFFFFFF

            If (Stoppuhr_startValue > Stoppuhr_actTime) Then
                Stoppuhr_msec = &H10000000 + Stoppuhr_actTime - Stoppuhr_startValue
            Else
                Stoppuhr_msec = Stoppuhr_actTime - Stoppuhr_startValue
            End If

            Return (Stoppuhr_msec)
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Same stopwatch as ThreadStoppuhr, with its own Static start value, so the two can time
    ''' different spans.
    ''' </summary>
    Private Function ThreadStoppuhr2(ByVal aktion As Integer) As Integer
        Static Stoppuhr2_startValue As Integer
        Dim Stoppuhr2_msec As Integer
        Dim Stoppuhr2_actTime As Integer

        If aktion = 1 Then
            Stoppuhr2_startValue = Get_TickCount()
            Stoppuhr2_startValue = Stoppuhr2_startValue And &HFFFFFFF
        Else
            Stoppuhr2_actTime = Get_TickCount()
            Stoppuhr2_actTime = Stoppuhr2_actTime And &HFFFFFFF

            If (Stoppuhr2_startValue > Stoppuhr2_actTime) Then
                Stoppuhr2_msec = &H10000000 + Stoppuhr2_actTime - Stoppuhr2_startValue
            Else
                Stoppuhr2_msec = Stoppuhr2_actTime - Stoppuhr2_startValue
            End If

            Return (Stoppuhr2_msec)
        End If

        Return Nothing
    End Function

End Module
