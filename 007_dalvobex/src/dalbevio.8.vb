' Sends one command to an attached device and turns the reply into a return code (retcode) and an
' info string (retinfo). KDS, PTG and Thekla devices are handed to their own send routines. For
' Butler devices the command is run as a sequence of 6-byte BI frames through Send_BI_Command, and
' the reply data is collected step by step. All other devices, PRO included, get one framed
' command written to Comm_Output. Get_CommData is then polled until the length announced in the
' reply header is reached or xTimer expires, and the frame is checked and decoded per command. The
' method shares sendbuf, sendbufX, recvbuf, recvbufX and the device flags with the rest of the
' class, and Option Compare Text makes the command-letter tests case-insensitive.
Option Compare Text
Option Explicit On
Option Strict Off

Imports SerialPortTools
Imports System.Net.Sockets
Imports skwcommVB.skwcomm
Imports skwsockVB.skwsockclt
Imports Thekla
Imports UsbGsmDeviceTools

Partial Public Class dalbevio

    ''' <summary>
    ''' Returns True only when a reply was received, passed every check and was decoded into
    ''' retinfo. Otherwise it returns False, with retcode set to 0 or a device status, or to a
    ''' negative code: -1 unknown command, -2/-5 no complete frame, -3/-8 bad frame, -4 no data or
    ''' not supported, -7 handheld answered only "a". block is always used as Math.Abs(block), and
    ''' xwait is the receive timeout given to xTimer.
    ''' </summary>
    Private Function Send_Data_Request(ByVal cmd1 As String, ByVal block As Integer, ByVal xwait As Integer, _
                                       ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, _
                                       ByVal IsHandheld As Boolean, ByVal UseIRDongle As Boolean, _
                                       ByRef retcode As Integer, ByRef retinfo As String) As Boolean

        Dim i As Integer
        Dim crc16 As Short
        Dim myCrcHi As Byte, myCrcLo As Byte
        Dim xtime As Integer
        Dim rc As Boolean, Valid As Boolean, ValidAES As Boolean
        Dim rcx As Integer, rclen As Integer
        Dim dummy As Integer, ctr As Integer
        Dim TestData1 As String, TestData2 As String
        Dim LenZV As Integer, ChunkLen As Integer, xoffset As Integer
        Dim DataOK As Boolean
        Dim RxData As String
        Dim DoCancel As Boolean
        Dim BI_OptionCmd As Byte
        Dim DoubleDataLenBase As Integer
        Dim dcnt As Integer
        Dim IsExtendedCmd As Boolean
        Dim IsExtendedOptionCmd As Boolean
        Dim IsDoorStateCmd As Boolean
        Dim IsSerialCmd As Boolean
        Dim IsDateTimeCmd As Boolean
        Dim SendOptionCmd As Boolean
        Dim SendWB_DoorStateCmd As Boolean
        Dim RetCode_BED As Integer
        Dim RetInfo_BED As String
        Dim IsWriteModeCmd As Boolean
        Dim IsReadModeCmd As Boolean
        Dim Default1Byte As Boolean

        RxData = ""
        TestData1 = ""
        RetInfo_BED = ""
        TestData2 = ""

        ' Starts at 0, so a fully successful request reports 0 unless a device status byte of 1 or
        ' 2 overwrites it below.
        retcode = 0

        xtime = xwait
        ' Both receive buffers are zeroed so that bytes from an earlier, longer reply cannot
        ' satisfy the index-based checks on a shorter one.
        System.Array.Clear(recvbuf, 0, recvbuf.Length)
        System.Array.Clear(recvbufX, 0, recvbufX.Length)

        ' These three device kinds return straight away, before Clear_Comm and before any frame is
        ' built here.
        If IsKdsDevice Then
            Return SendToKDS(cmd1, xwait, block, DeviceSNr, retcode, retinfo)
        End If

        If IsPtgDevice Then
            Return SendToPTG(cmd1, xwait, block, DeviceSNr, retcode, retinfo)
        End If

        If IsThekla Then
            Return SendToTHK(cmd1, xwait, DeviceTyp, DeviceSNr, retcode, retinfo)
        End If

        Clear_Comm()

        ' When Default1Byte stays True and the call is not from a handheld, the frame built later
        ' carries command Chr(&H5A) with block 0 instead of cmd1. It starts False for device type
        ' 21, ACM and PRO devices, and the Select below clears it for "R", &HCA and &HCB.
        Default1Byte = Not ((DeviceTyp = 21) Or IsAcmDevice Or IsProDevice)

        ' PRO devices skip both the command classification and the Butler sequence.
        If IsProDevice Then GoTo PRODEVICE

        ' DoubleDataLenBase is added to the length byte of a reply to give the expected total
        ' frame length. It is 10 for standard frames and is reset to 6 or 9 on the PRO path.
        DoubleDataLenBase = 10

        ' For Butler devices the command letter only sets one sequence flag, which the chunk loop
        ' uses to choose the option command for each step. For other devices, only the
        ' Default1Byte changes here have any effect.
        Select Case cmd1
            Case "4" '--------------(TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                If IsButDevice Then
                    SendWB_DoorStateCmd = True
                End If
            Case "B" '--------------(TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                If IsButDevice Then
                    IsWriteModeCmd = True
                End If
            Case "D" '--------------(TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                If IsButDevice Then
                    IsWriteModeCmd = True
                End If
            Case "E" '--------------(TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                If IsButDevice Then
                    IsDateTimeCmd = True
                End If
            Case "M" '--------------(TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                If IsButDevice Then
                    IsExtendedCmd = True
                End If
            Case "N" '--------------(TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                If IsButDevice Then
                    IsSerialCmd = True
                End If
            Case "Q" '--------------(TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                If IsButDevice Then
                    IsExtendedOptionCmd = True
                End If
            Case "R" '--------------(TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                Default1Byte = False
                If IsButDevice Then
                    SendOptionCmd = True
                End If
            Case "U" '--------------(TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                If IsButDevice Then
                    IsReadModeCmd = True
                End If

            Case Chr(&HCA)
                Default1Byte = False

            Case Chr(&HCB)
                Default1Byte = False
        End Select

BUTLERDEVICE:

        ' Build_BI_Command fills sendbufX from index 1 with sendbufXLen bytes, built from the
        ' command, serial number and block. Each loop pass sends one 4-byte group of those bytes
        ' as a separate BI frame.
        If IsButDevice Then

            Build_BI_Command(cmd1, DeviceSNr, Math.Abs(block), BI_OptionCmd)
            TestData1 = ""

            ' xoffset runs 1, 5, 9, ..., and ctr = (xoffset + 3) \ 4 turns it into the step
            ' number: 1→1, 5→2, 9→3.
            For xoffset = 1 To sendbufXLen Step 4

                ctr = (xoffset + 3) \ 4

                ' Door-state sequence: step 1 writes the object id using the WAIT_OK timeout, and
                ' step 2 writes the IDG id after a 200 ms pause. Each flag block jumps past the
                ' others, so only the first flag that is set chooses the option command.
                If SendWB_DoorStateCmd = True Then
                    Select Case ctr
                        Case 1
                            xwait = WAIT_OK
                            BI_OptionCmd = BI_CMD_WRITE_OBJECT_ID
                        Case 2
                            DoWait(200)
                            System.Windows.Forms.Application.DoEvents()
                            BI_OptionCmd = BI_CMD_WRITE_IDG_ID
                    End Select
                    GoTo WB_DoorState
                End If

                ' Read-mode sequence: step 1 reads the IDG type. Each later pair of steps
                ' overwrites the group's first byte with an index 1..10, then reads the object id
                ' and the IDG id for it. For example, ctr 4 and ctr 5 both send index 2. Steps
                ' beyond 21 keep the last option command.
                If IsReadModeCmd = True Then
                    Select Case ctr
                        Case 1
                            xwait = WAIT_OK
                            BI_OptionCmd = BI_CMD_READ_IDG_TYP
                        Case 2, 4, 6, 8, 10, 12, 14, 16, 18, 20
                            DoWait(20)
                            System.Windows.Forms.Application.DoEvents()
                            sendbufX(xoffset + 0) = ctr \ 2
                            BI_OptionCmd = BI_CMD_READ_OBJECT_ID
                        Case 3, 5, 7, 9, 11, 13, 15, 17, 19, 21
                            DoWait(20)
                            System.Windows.Forms.Application.DoEvents()
                            sendbufX(xoffset + 0) = (ctr - 1) \ 2
                            BI_OptionCmd = BI_CMD_READ_IDG_ID
                    End Select
                    GoTo WB_DoorState
                End If

                ' "M" sequence: option 20, then test mode on, then door state after 100 ms, then
                ' test mode off. IsDoorStateCmd is set only during step 3, so a failure at that
                ' step is recorded instead of ending the request.
                If IsExtendedCmd = True Then
                    Select Case ctr
                        Case 1
                            BI_OptionCmd = 20
                        Case 2
                            BI_OptionCmd = BI_CMD_TESTMODE_RDR_ON
                        Case 3
                            DoWait(100)
                            System.Windows.Forms.Application.DoEvents()
                            IsDoorStateCmd = True
                            BI_OptionCmd = BI_CMD_SET_DOORSTATE
                        Case 4
                            IsDoorStateCmd = False
                            BI_OptionCmd = BI_CMD_TESTMODE_RDR_OFF
                    End Select
                    GoTo WB_DoorState
                End If

                ' "Q": step 1 uses option 8 and step 3 reads the STG version. Step 2 keeps option
                ' 8, because nothing resets BI_OptionCmd between steps.
                If IsExtendedOptionCmd = True Then
                    Select Case ctr
                        Case 1
                            BI_OptionCmd = 8
                        Case 3
                            BI_OptionCmd = BI_CMD_READ_STG_VERSION
                    End Select
                    GoTo WB_DoorState
                End If

WB_DoorState:

                ' Extra timing per command. "R" pauses 100 ms before step 1, and from step 2 on it
                ' switches to option 21, which then persists. "E" pauses 200 ms before step 2.
                ' Write-mode commands pause 200 ms before step 7 and 10 ms before every step.
                If ctr = 1 Then
                    If SendOptionCmd = True Then
                        DoWait(100)
                        System.Windows.Forms.Application.DoEvents()
                    End If
                ElseIf ctr = 2 Then
                    If SendOptionCmd = True Then
                        BI_OptionCmd = 21
                    End If
                    If IsDateTimeCmd = True Then
                        DoWait(200)
                        System.Windows.Forms.Application.DoEvents()
                    End If
                ElseIf ctr = 7 Then
                    If IsWriteModeCmd = True Then
                        DoWait(200)
                        System.Windows.Forms.Application.DoEvents()
                    End If
                End If

                If IsWriteModeCmd = True Then
                    DoWait(10)
                    System.Windows.Forms.Application.DoEvents()
                End If

                ' BI frame layout: byte 0 is the fixed length 6, byte 1 the option command, and
                ' bytes 2..5 the current 4-byte group.
                sendbuf(0) = 6             '-------------- LNG
                sendbuf(1) = BI_OptionCmd     '-------------- CMD
                sendbuf(2) = sendbufX(xoffset + 0)
                sendbuf(3) = sendbufX(xoffset + 1)
                sendbuf(4) = sendbufX(xoffset + 2)
                sendbuf(5) = sendbufX(xoffset + 3)

                ' DoCancel allows exactly one retry per step. It is cleared on the first retry, so
                ' a second failure falls through.
                DoCancel = True

back_door_ex:
                If Send_BI_Command(cmd1, xwait, retcode, RxData, retinfo) Then
                    GoTo end_button
                End If

                ' A step that failed with -8, -5 or 2 is resent once, except for option 23.
                If DoCancel Then
                    If retcode = -8 Or retcode = -5 Or retcode = 2 Then
                        DoCancel = False
                        If BI_OptionCmd <> 23 Then GoTo back_door_ex
                    End If
                End If

                ' A failed door-state step stores its code and info for the "M" result and
                ' discards the collected data. It then moves xoffset so that the Next adds 4 and
                ' lands on the last group. For example, with sendbufXLen 16, xoffset becomes 9
                ' then 13, which is step 4, test mode off.
                If IsDoorStateCmd = True Then
                    RetCode_BED = retcode
                    RetInfo_BED = retinfo
                    xoffset = sendbufXLen - 7
                    TestData1 = ""
                    RxData = ""
                Else
                    ' Any other failure ends the request with its code, except 20. For 20, option
                    ' 21 is sent with zero data and then option 20 with either bytes 1,2,3,4 (for
                    ' "N") or the encoded serial number. If that succeeds, retcode becomes -4 for
                    ' "0" and 20 otherwise. The method returns False in every case.
                    If retcode <> 20 Then GoTo end_send_request

                    sendbuf(1) = 21
                    sendbuf(2) = 0
                    sendbuf(3) = 0
                    sendbuf(4) = 0
                    sendbuf(5) = 0
                    Send_BI_Command("9", xwait, retcode, RxData, retinfo)
                    DoWait(100)
                    System.Windows.Forms.Application.DoEvents()

                    sendbuf(1) = 20
                    If IsSerialCmd Then
                        sendbuf(2) = 1
                        sendbuf(3) = 2
                        sendbuf(4) = 3
                        sendbuf(5) = 4
                    Else
                        Insert_DeviceSNr(BI_EncodeSerialNr(DeviceSNr), 2, sendbuf)
                    End If
                    If Send_BI_Command("9", xwait, retcode, RxData, retinfo) Then
                        If cmd1 = "0" Then
                            retcode = -4
                        Else
                            retcode = 20
                        End If
                        DoWait(100)
                        System.Windows.Forms.Application.DoEvents()
                    End If
                    GoTo end_send_request
                End If

' Reached only after a successful step. Option 20/21 and test-mode steps just pause, and other
' steps append their reply to TestData1. An empty reply to a read-object-id step ends the loop, so
' read mode stops at the first index that returns nothing.
end_button:
                Select Case BI_OptionCmd
                    Case 20, 21
                        DoWait(100)
                        System.Windows.Forms.Application.DoEvents()
                    Case BI_CMD_TESTMODE_RDR_ON, BI_CMD_TESTMODE_RDR_OFF
                        DoWait(100)
                        System.Windows.Forms.Application.DoEvents()
                    Case BI_CMD_READ_OBJECT_ID
                        If RxData = "" Then Exit For
                        TestData1 = TestData1 & RxData
                    Case Else
                        TestData1 = TestData1 & RxData
                End Select

                ' For "I" and "W", the first two bytes of the group just sent are appended after
                ' each reply, so the sent values stay paired with the answers.
                If cmd1 = "I" Or cmd1 = "W" Then
                    TestData1 = TestData1 & Chr(sendbufX(xoffset + 0)) & Chr(sendbufX(xoffset + 1))
                End If
            Next xoffset

            ' Maps the collected TestData1 to retinfo for each command. Commands that set retcode
            ' -4 return False even when every step succeeded. Commands that only set retinfo reach
            ' rc = True, and unknown commands get -1.
            Select Case cmd1

                Case "0" '------------------------------ not used  (TYP_BUTLER_WRITER)
                    retcode = -4
                    GoTo end_send_request
                Case "1" '------------------------------ not used  (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                    retcode = -4
                    GoTo end_send_request
                Case "2" '------------------------------ not used  (TYP_BUTLER_WRITER)
                    retcode = -4
                    GoTo end_send_request
                Case "3" '------------------------------ ok 3      (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                    retinfo = TestData1

                Case "4" '------------------------------ ok 4      (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                    retcode = -4
                    GoTo end_send_request
                Case "5" '------------------------------ not used  (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                    retcode = -4
                    GoTo end_send_request
                Case "6" '------------------------------ not used  (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                    retcode = -4
                    GoTo end_send_request
                Case "9" '------------------------------ ok 9      (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                    retinfo = TestData1

                Case "B" '------------------------------ not used  (TYP_BUTLER_WRITER)
                    retcode = -4
                    GoTo end_send_request
                Case "C" '------------------------------ ok C
                    retinfo = Build_EpromData_BUT(TestData1)
                Case "D" '------------------------------ not used  (TYP_BUTLER_WRITER)
                    retcode = -4
                    GoTo end_send_request
                Case "E" '------------------------------ ok E
                    retinfo = Build_DateTime_BUT(TestData1)
                Case "F" '------------------------------ not used  (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                    retcode = -4
                    GoTo end_send_request
                Case "G" '------------------------------ not used  (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                    retcode = -4
                    GoTo end_send_request
                Case "H" '------------------------------ not used
                    retcode = -4
                    GoTo end_send_request
                Case "I" '------------------------------ ok I
                    retinfo = TestData1
                Case "K" '------------------------------ not used
                    retcode = -4
                    GoTo end_send_request
                Case "M" '------------------------------ ok M
                    ' "M" never returns True. It reports the stored code and info from a failed
                    ' door-state step, or -4 when that step did not fail.
                    If RetCode_BED <> 0 Then
                        retcode = RetCode_BED
                        retinfo = RetInfo_BED
                    Else
                        retcode = -4
                    End If
                    GoTo end_send_request

                Case "N" '------------------------------ ok N
                    retinfo = Build_SerialNo_BUT(TestData1)
                Case "L" '------------------------------ not used
                    retcode = -4
                    GoTo end_send_request
                Case "Q" '------------------------------ ok Q
                    retinfo = Build_Version_BUT(TestData1)
                Case "R" '------------------------------ ok R
                    retinfo = Build_EpromData_BUT(TestData1)
                Case "T" '------------------------------ ok T
                    retinfo = TestData1
                ' If Build_Key_BUT returns an empty string, the request ends with retcode 2 and
                ' False.
                Case "U" '------------------------------ ok U
                    retinfo = Build_Key_BUT(TestData1)
                    If retinfo = "" Then
                        retcode = 2
                        GoTo end_send_request
                    End If
                Case "V" '------------------------------ ok V
                    retinfo = Build_Pointer_BUT(TestData1)
                Case "W" '------------------------------ ok W
                    retinfo = TestData1

                Case Chr(&HD0) '------------------------- not used
                    retcode = -4
                    GoTo end_send_request

                Case Chr(&HD1) '------------------------- reserved for MULTIBATCH
                    ' &HD1 returns the raw collected data only while Eprom_dLen is 0. Otherwise it
                    ' answers -4.
                    If Eprom_dLen = 0 Then
                        retinfo = TestData1
                    Else
                        retcode = -4
                        GoTo end_send_request
                    End If
                Case Else
                    retcode = -1
                    GoTo end_send_request
            End Select

            rc = True
            GoTo end_send_request
        End If

PRODEVICE:

        ' PRO frames: test mode builds the frame with Build_PRO_TestCmd, which also receives
        ' xwait. Normal mode uses Build_PRO_Command with the absolute block, device type and
        ' serial number.
        If IsProDevice Then

            If ProTestModeEnabled Then
                DoubleDataLenBase = 6     'LNG PC DEV RC D2 CMD CRC16 ETX  (len=6+len(DATA))
                Build_PRO_TestCmd(cmd1, xwait)
            Else
                DoubleDataLenBase = 9    '(LNG PC DEV SNr RC Dlen) DATA (CRC CRC) ETX) x*16
                Build_PRO_Command(cmd1, Math.Abs(block), DeviceTyp, DeviceSNr)
            End If

        ElseIf Default1Byte And (IsHandheld = False) Then
            ' The single-command frame ignores cmd1, block and UseIRDongle handling for handhelds.
            ' The reply is still checked against cmd1 further down.
            Build_Command(Chr(&H5A), 0, DeviceTyp, DeviceSNr, False, UseIRDongle)
        Else
            Build_Command(cmd1, Math.Abs(block), DeviceTyp, DeviceSNr, IsHandheld, UseIRDongle)
        End If

        ' sendbufX(0) holds the frame length, and bytes 1..n are copied into a string for output.
        For i = 1 To sendbufX(0)
            TestData1 = TestData1 & Chr(sendbufX(i))
        Next i


        ' Encoded path used when TheklaAESIndex > 0. The frame is passed through THK_Encode_1_15,
        ' and the reply is decoded chunk by chunk with THK_Decode_1_15. A chunk longer than 240
        ' characters or one that fails to decode leaves the marker "LEN" or "AES" in TestData1 and
        ' clears DataOK, so it ends up in the hex dump of an invalid frame.
        If (TheklaAESIndex > 0) Then

            TestData1 = THK_Encode_1_15(TestData1)
            Comm_Output = TestData1
            System.Windows.Forms.Application.DoEvents()

            ' The timer is re-armed with xwait after every chunk that arrives, so the wait limits
            ' the gap between chunks rather than the whole reply.
            xTimer(xwait, 1)
            DataOK = True
            LenZV = -1
            TestData2 = ""
            TestData1 = ""
            Do
                rcx = Get_CommData(TestData2)
                If rcx < 0 Then
                    retinfo = TestData2
                    retcode = rcx
                    GoTo end_send_request
                ElseIf rcx > 0 Then
                    ChunkLen = Len(TestData2)
                    If ChunkLen > 240 Then
                        TestData1 = "LEN"
                        rclen = Len(TestData1)
                        DataOK = False
                        Exit Do
                    End If

                    ' Only chunks whose length is a multiple of 16 are decoded. Any other chunk
                    ' stays in TestData2 undecoded.
                    If (ChunkLen Mod 16) = 0 Then
                        RxData = THK_Decode_1_15(TestData2, ValidAES)
                        If RxData = "" Then
                            TestData1 = "AES"
                            rclen = Len(TestData1)
                            DataOK = False
                            Exit Do
                        End If

                        TestData1 = TestData1 & RxData
                        rclen = Len(TestData1)  'pck overlenght

                        TestData2 = ""

                        ' The expected length comes from the 8th decoded character plus
                        ' DoubleDataLenBase. The reply counts as complete only when decoding
                        ' reported ValidAES and the length matches exactly.
                        If (LenZV = -1) And (rclen > 7) Then
                            LenZV = Asc(Mid(TestData1, 8, 1)) + DoubleDataLenBase
                        End If

                        If ValidAES = True Then
                            If rclen = LenZV Then
                                DataOK = False
                                Exit Do
                            End If
                        End If
                    End If
                    xTimer(xwait, 1)
                Else
                    System.Windows.Forms.Application.DoEvents()
                End If
                If xTimer(0, 2) Then Exit Do
            Loop

        Else

            ' A handheld addressing device type 4 or 5, or a handheld of type 4 or 5, must first
            ' get a short acknowledgement through Send_ShortAck1_Request. If that fails, the
            ' method returns False with its retcode and retinfo.
            If IsHandheld Then
                If (DeviceTyp = 4) Or (DeviceTyp = 5) Then
                    If Not Send_ShortAck1_Request(retcode, retinfo) Then
                        Return False
                    End If
                ElseIf (HandheldTyp = 4) Or (HandheldTyp = 5) Then
                    If Not Send_ShortAck1_Request(retcode, retinfo) Then
                        Return False
                    End If
                End If
            End If

            '### send command ####

            Comm_Output = TestData1
            ' In PRO test mode, "µ" is only written out, and the method returns -4 without waiting
            ' for a reply.
            If IsProDevice Then
                If ProTestModeEnabled Then
                    If cmd1 = "µ" Then    'terminate ProTestMode
                        System.Windows.Forms.Application.DoEvents()
                        retcode = -4
                        GoTo end_send_request
                    End If
                End If
            End If

            ' Collects the plain reply into TestData1. A reply longer than 255 characters stops
            ' collection with DataOK cleared, so it is reported as an invalid frame.
            System.Windows.Forms.Application.DoEvents()
            xTimer(xwait, 1)
            DataOK = True
            LenZV = -1
            TestData1 = ""
            Do
                rcx = Get_CommData(TestData1)
                If rcx < 0 Then
                    retinfo = TestData1
                    retcode = rcx
                    GoTo end_send_request
                ElseIf rcx > 0 Then
                    rclen = Len(TestData1)  'pck overlenght
                    If rclen > 255 Then
                        DataOK = False
                        Exit Do
                    End If
                    If IsProDevice Then
                        If ProTestModeEnabled Then
                            ' Test-mode PRO frames carry their length in the 3rd character, and 6
                            ' is added to it. For example, a byte value of 4 means a 10-character
                            ' frame.
                            If rclen > 2 Then
                                If LenZV = -1 Then
                                    LenZV = Asc(Mid(TestData1, 3, 1))
                                    LenZV = LenZV + DoubleDataLenBase
                                End If
                                If rclen = LenZV Then
                                    DataOK = False
                                    Exit Do
                                End If
                            End If
                        Else
                            ' Normal PRO frames carry the data length L in the 8th character. The
                            ' block is 2 + L + 2 bytes rounded up to a multiple of 16 (16 when L
                            ' is 0), and 9 is added for the header. For example, L=5 gives 9→16→25
                            ' characters, and L=13 gives 17→32→41.
                            If rclen > 7 Then
                                If LenZV = -1 Then
                                    LenZV = Asc(Mid(TestData1, 8, 1))
                                    If LenZV = 0 Then
                                        LenZV = 16
                                    Else
                                        ctr = 2 + LenZV + 2
                                        If (ctr Mod 16) = 0 Then
                                            LenZV = (ctr \ 16) * 16
                                        Else
                                            LenZV = ((ctr \ 16) + 1) * 16
                                        End If
                                    End If
                                    LenZV = LenZV + DoubleDataLenBase
                                End If
                                If rclen = LenZV Then
                                    DataOK = False
                                    Exit Do
                                End If
                            End If
                        End If
                    Else
                        ' Standard frames: the 8th character plus 10. For example, a length byte
                        ' of 3 means the reply is complete at 13 characters.
                        If rclen > 7 Then
                            If LenZV = -1 Then
                                LenZV = Asc(Mid(TestData1, 8, 1)) + DoubleDataLenBase
                            End If
                            If rclen = LenZV Then
                                DataOK = False
                                Exit Do
                            End If
                        End If
                        ' A handheld's single "a" shortens the remaining wait to 400 at most, so
                        ' that short answer does not hold the caller for the full timeout.
                        If IsHandheld Then
                            If (rclen = 1) Then
                                If (TestData1 = "a") Then
                                    If (xwait > 400) Then
                                        xwait = 400
                                    End If
                                End If
                            End If
                        End If
                    End If
                    xTimer(xwait, 1)
                Else
                    System.Windows.Forms.Application.DoEvents()
                End If
                If xTimer(0, 2) = True Then Exit Do
            Loop

        End If

        ' DataOK still True here means the loop ended on the timer without reaching the expected
        ' length. A handheld reply of just "a" gives -7. Any other partial reply is returned as
        ' hex with -5 for PRO/ACM/OEM devices and -2 otherwise.
        If DataOK = True Then
            If IsHandheld Then
                If TestData1 = "a" Then     '(TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                    retinfo = TestData1
                    retcode = -7
                    GoTo end_send_request
                End If
            End If
            retinfo = HexAsciiStr(TestData1)
            If IsProDevice Or IsAcmDevice Or IsOemDevice Then
                retcode = -5
            Else
                retcode = -2
            End If
            GoTo end_send_request
        End If

        If Not IsProDevice Then
            DoWait(20)
        End If
        System.Windows.Forms.Application.DoEvents()

        ' The reply is capped at 250 bytes and its length stored at index 0. Each character is
        ' copied as a byte to index 1.. of both buffers, so recvbufX keeps the received bytes
        ' while recvbuf may be decrypted in place.
        If rclen > 250 Then rclen = 250
        recvbuf(0) = rclen
        recvbufX(0) = rclen

        For i = 1 To rclen
            recvbuf(i) = Asc(Mid(TestData1, i, 1))
            recvbufX(i) = recvbuf(i)
        Next i

        If IsProDevice Then  ' PRO

            If ProTestModeEnabled Then
                DisableProSNrCheck = True
                dcnt = 2
            Else
                ' Normal PRO replies are decrypted in 16-byte blocks from index 9 onwards, reading
                ' from recvbufX and writing into recvbuf. For example, rclen 25 gives one block
                ' (9..24), and rclen 41 gives two (9 and 25). N, O, R, &HCA and &HDA use
                ' AES.ProKey(False). Others use ProtectorAESKey with a last argument of 10 over
                ' TCP and 2 otherwise.
                dcnt = 7

                Dim LineX As Byte()
                For ctr = 9 To rclen - 1 Step 16

                    ReDim LineX(15)
                    For dummy = 0 To 15
                        LineX(dummy) = recvbufX(ctr + dummy)
                    Next dummy

                    Select Case cmd1
                        Case "N", "O", "R", Chr(&HCA), Chr(&HDA)
                            AES.Decrypt4(LineX, AES.ProKey(False), 10)
                        Case Else
                            Dim minAesBlock As Integer = 2
                            If (IsTCP) Then
                                minAesBlock = 10
                            End If
                            AES.Decrypt4(LineX, ProtectorAESKey, minAesBlock)
                    End Select

                    For dummy = 0 To 15
                        recvbuf(ctr + dummy) = LineX(dummy)
                    Next dummy
                Next ctr
            End If

            ' Byte 1 must be "a". Unless DisableProSNrCheck is set, as it always is in test mode,
            ' byte 2 must be the device type and the serial number starting at byte 3 must match.
            ' The flag is cleared after each use.
            DataOK = (recvbuf(1) = Asc("a"))
            If DataOK And (DisableProSNrCheck = False) Then DataOK = (recvbuf(2) = DeviceTyp)
            If DataOK And (DisableProSNrCheck = False) Then DataOK = (DeviceSNr = Extract_DeviceSNr(3, recvbuf))
            DisableProSNrCheck = False

            ' The status byte sits at index 2 (test mode) or 7. A value of 0 lets decoding
            ' continue. A value of 2, or also 1 outside test mode, is copied to retcode and marks
            ' Valid, so the method returns False once the frame checks pass. Any other value fails
            ' the frame.
            If DataOK Then
                If ProTestModeEnabled Then
                    Select Case recvbuf(dcnt)
                        Case 0
                        Case 2
                            retcode = recvbuf(dcnt)
                            Valid = True
                        Case Else
                            DataOK = False
                    End Select
                Else
                    Select Case recvbuf(dcnt)
                        Case 0
                        Case 1, 2
                            retcode = recvbuf(dcnt)
                            Valid = True
                        Case Else
                            DataOK = False
                    End Select
                End If
            End If

            ' The next byte is the data length and is kept in ctr. Outside test mode, bytes 9 and
            ' 10 must equal sendbuf 10 and 9, in swapped order.
            dcnt += 1
            ctr = recvbuf(dcnt)
            If ProTestModeEnabled = False Then
                If DataOK Then DataOK = (recvbuf(9) = sendbuf(10))
                If DataOK Then DataOK = (recvbuf(10) = sendbuf(9))
            End If

            dcnt += 1
            ' The CRC runs from the byte after the length to rclen-3. Feeding in the two received
            ' CRC bytes (rclen-2, rclen-1) must then leave 0.
            If DataOK Then ' PRO CHECKSUM
                crc16 = 0
                For i = dcnt To rclen - 3
                    crc16 = M16C_crc16(recvbuf(i), crc16)
                Next i
                myCrcHi = recvbuf(rclen - 2)
                myCrcLo = recvbuf(rclen - 1)
                crc16 = M16C_crc16(myCrcHi, crc16)
                crc16 = M16C_crc16(myCrcLo, crc16)
                DataOK = (crc16 = 0)
            End If

            ' The last byte of every valid PRO frame must be 13.
            If DataOK Then  'ENDZ
                DataOK = recvbuf(rclen) = 13
            End If

        Else

            xoffset = 6 'skip Zone Code

            ' Crypto is keyed by the handheld's type and serial number when Crypto_Handheld is
            ' set, and by the target device's otherwise. The same choice decides which type and
            ' serial number the reply must carry below.
            If Crypto_Handheld Then
                Crypto(HandheldTyp, HandheldSNr, recvbufX, recvbuf, xoffset)
            Else
                Crypto(DeviceTyp, DeviceSNr, recvbufX, recvbuf, xoffset)
            End If

            DataOK = (recvbuf(1) = Asc("a"))
            If DataOK Then
                If Crypto_Handheld Then
                    DataOK = (recvbuf(2) = HandheldTyp)
                Else
                    DataOK = (recvbuf(2) = DeviceTyp)
                End If
            End If

            If DataOK Then
                If Crypto_Handheld Then
                    DataOK = (HandheldSNr = Extract_DeviceSNr(3, recvbuf))
                Else
                    DataOK = (DeviceSNr = Extract_DeviceSNr(3, recvbuf))
                End If
            End If
            ' Byte 7 must equal the command code plus TYP_BSL_PRO_20. Byte 8 must equal rclen -
            ' 10, so a 13-byte reply carries 3. Byte 9 must equal the second-to-last byte of the
            ' frame that was sent.
            If DataOK Then
                DataOK = (recvbuf(7) = (Asc(cmd1) + TYP_BSL_PRO_20))
            End If
            If DataOK Then
                DataOK = (recvbuf(8) = (rclen - DoubleDataLenBase))
            End If
            If DataOK Then
                DataOK = (recvbuf(9) = sendbuf(sendbuf(0) - 1))
            End If

            ' The status byte at index 10 is handled as on the PRO path: 0 continues, 1 or 2
            ' become retcode with Valid set, and anything else fails the frame.
            If DataOK Then ' ACK ERR
                Select Case recvbuf(10)
                    Case 0
                    Case 1, 2
                        retcode = recvbuf(10)
                        Valid = True
                    Case Else
                        DataOK = False
                End Select
            End If

            ' The checksum is the sum of bytes 2..rclen-2, keeping the low 8 bits, and must equal
            ' byte rclen-1. For example, a sum of &H1A3 must be matched by &HA3.
            If DataOK Then ' CHECKSUM
                ctr = 0
                For i = 2 To rclen - 2
                    ctr = ctr + recvbuf(i)
                Next
                ctr = ctr And &HFF
                DataOK = (recvbuf(rclen - 1) = ctr)
            End If

            ' A missing trailing 13 is tolerated only for command &HD2.
            If DataOK Then  'ENDZ
                DataOK = (recvbuf(rclen) = 13)
                If (DataOK = False) Then
                    If cmd1 = Chr(&HD2) Then
                        DataOK = True
                    End If
                End If
            End If
        End If

        ' For an invalid frame, retinfo gets the hex of recvbuf after decryption, with -8 for
        ' PRO/ACM/OEM devices and -3 otherwise.
        If DataOK = False Then  'get hexdata
            TestData1 = ""
            For ctr = 1 To rclen
                TestData1 = TestData1 & (Chr(recvbuf(ctr)))
            Next ctr

            retinfo = HexAsciiStr(TestData1)
            If IsProDevice Or IsAcmDevice Or IsOemDevice Then
                retcode = -8
            Else
                retcode = -3
            End If
            GoTo end_send_request
        End If

        ' A status of 1 or 2 ends here with retcode holding that status and False returned.
        If Valid = True Then GoTo end_send_request

        If IsProDevice Then  ' PRO

            ' A test-mode data length of 0 is reported as "(Dialog: OK)" with -4. Otherwise the
            ' data bytes from index 4 onwards are hex-encoded. For example, ctr 3 gives bytes 4, 5
            ' and 6.
            If ProTestModeEnabled Then
                If ctr = 0 Then
                    retinfo = "(Dialog: OK)"
                    retcode = -4
                    GoTo end_send_request
                Else
                    retinfo = hex0(recvbuf(4), 2)
                    For i = 2 To ctr
                        retinfo = retinfo & hex0(recvbuf(3 + i), 2)
                    Next i
                End If
            Else
                ' In normal PRO mode a zero data length counts as a mismatch, except for "R".
                ' Otherwise Build_PRO_ReturnData decodes recvbuf for the command using that
                ' length.
                If (ctr = 0) And (cmd1 <> "R") Then
                    retcode = -4 'ERR_MISSMATCH
                    GoTo end_send_request
                End If
                retinfo = Build_PRO_ReturnData(cmd1, ctr)
            End If
            rc = True
            GoTo end_send_request

        ElseIf rclen = 12 Then

            ' A 12-byte standard reply carries no payload. OEM "U" maps it to 2, the same code an
            ' empty Butler key gives, and every other case gets -4.
            If (IsOemDevice) And (cmd1 = "U") Then

                retcode = 2
            Else
                retcode = -4
            End If

            GoTo end_send_request
        End If


        ' Decodes the validated standard reply in recvbuf per command. Several commands only
        ' hex-dump the buffer, and unknown commands get -1 and return False.
        Select Case cmd1
            Case "3" '------------------------------ ok 3      (TYP_BUTLER_WRITER, TYP_BUTLER_READER) Testmode
                retinfo = Build_HexBufData(recvbuf)
            Case "4" '------------------------------ ok 4      (TYP_BUTLER_WRITER, TYP_BUTLER_READER) Doors 1
                retinfo = Build_HexBufData(recvbuf)
            Case "7" '------------------------------ ok 7      (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_DeviceInfo75(recvbuf)
            Case "C" '------------------------------ ok C      (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_EpromData(recvbuf)
            Case "E" '------------------------------ ok E      (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_DateTime(recvbuf)
            Case "I", "V" '--------------------------- ok V      (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_X_Level(recvbuf)
            Case "J", "W" '--------------------------- ok W      (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_X_Level(recvbuf)
            Case "M" '------------------------------ ok M      (TYP_BUTLER_WRITER, TYP_BUTLER_READER) Doors 2
                retinfo = Build_HexBufData(recvbuf)
            Case "N" '------------------------------ ok N      (TYP_BUTLER_WRITER, TYP_BUTLER_READER) Doors 2
                retinfo = Build_HexBufData(recvbuf)
            Case "R" '------------------------------ ok R      (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                ' "R" returns the bytes at index TYP_ISDN_TA and 12 as two hex digits each. ACM
                ' and OEM devices add the bytes at 13, TYP_BUTLER_READER, 15 and 16.
                retinfo = hex0(recvbuf(TYP_ISDN_TA), 2) & hex0(recvbuf(12), 2)
                If IsAcmDevice Or IsOemDevice Then
                    retinfo = retinfo & hex0(recvbuf(13), 2) & hex0(recvbuf(TYP_BUTLER_READER), 2)
                    retinfo = retinfo & hex0(recvbuf(15), 2) & hex0(recvbuf(16), 2)
                End If
            Case "Q" '------------------------------ ok Q      (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_Version(recvbuf)
            Case "S" '------------------------------ ok S      (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_HexBufData(recvbuf)
            Case "T" '------------------------------ ok T      (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                If IsAcmDevice Or IsOemDevice Then
                    retinfo = Build_Keys_OEM(recvbuf)
                Else
                    retinfo = Build_Keys(recvbuf)
                End If
            Case "U" '------------------------------ ok U      (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_Key(recvbuf)
            Case "Y" '------------------------------ ok Y      (TYP_BUTLER_WRITER, TYP_BUTLER_READER) U-Com
                retinfo = Build_HexBufData(recvbuf)
            Case Chr(&HC1) '------------------------- ok C1     (TYP_BUTLER_WRITER, TYP_BUTLER_READER) U-Com
                retinfo = Build_DeviceInfo65(recvbuf)
            Case Chr(&HC2) '------------------------- ok C2     (TYP_BUTLER_WRITER, TYP_BUTLER_READER) Doors 3
                retinfo = Build_Devices_5X(recvbuf)
            Case Chr(&HC4) '------------------------- ok C4     (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_HexBufData(recvbuf)
            Case Chr(&HC5) '------------------------- ok C5     (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_TransponderInfo(recvbuf)
            Case Chr(&HC8) '------------------------- ok C8     (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_HexBufData(recvbuf)
            Case Chr(&HC9) '------------------------- ok C9     (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_HexBufData(recvbuf)
            Case Chr(&HCB) '------------------------- ok CB     (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                If IsAcm3Device Then
                    retinfo = Build_HexBufData(recvbuf)
                Else
                    retinfo = Build_EpromData(recvbuf)
                End If
            Case Chr(&HCC) '------------------------- ok CC     (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_HexBufData(recvbuf)
            Case Chr(&HCE) '------------------------- ok CE     (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_HexBufData(recvbuf)
            Case Chr(TYP_THEKLA_F) '----------------- ok        (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_Devices_5X(recvbuf)
            Case Chr(&HD0) '------------------------- ok D0     (TYP_BUTLER_WRITER, TYP_BUTLER_READER) Doors 4
                retinfo = Build_Devices_6X(recvbuf)
            Case Chr(&HD1) '------------------------- ok D1     (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_ServiceData(recvbuf)
            Case Chr(&HD3) '------------------------- ok D3     (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_AddOnConfigData(recvbuf)
            Case Chr(&HD6) '------------------------- ok D6     (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_HexBufData(recvbuf)
            Case Chr(&HD9) '------------------------- ok D9     (TYP_BUTLER_WRITER, TYP_BUTLER_READER)
                retinfo = Build_HexBufData(recvbuf)
            Case Else
                retcode = -1
                GoTo end_send_request
        End Select
        ' Besides the Butler and PRO success exits, this is the only place a standard reply sets
        ' rc to True.
        rc = True

end_send_request:

        ' Every failure path jumps here with rc still False, and retcode and retinfo already set.
        Return rc
    End Function

End Class
