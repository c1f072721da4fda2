' Checks and configures networked devices of the Thekla types ("C0", "C1", "CF" and others). It
' sends two-letter commands such as "A_", "I_", "B_", "T_" and "O_" through Send_DalbeVio and
' compares each answer with the exact hex string it expects. SendTheklaAliveCmd_All drives the
' work: it picks the qualifying UDP2 entries of xDevice and polls them with "A_", through the DC
' threads or one by one. From the returned status byte it calls SetTheklaStatus, CheckTheklaPara
' or a rekeying sequence. Before any command that carries data, ONLINE1.dalbevio's EPROM address
' and hex buffer must be set, and each device session ends with SOCKET1.CloseLastSocket.
' Start_RALVAVEL launches ralvavel.exe through StartProgramm when UDP2 devices exist.
Option Explicit On

Module THEKLA1
    Private Const ModuleName As String = "THEKLA1"

    ''' <summary>
    ''' Udp2DeviceCnt set to 0 makes SendTheklaAliveCmd_All and Start_RALVAVEL return at once. When
    ''' it equals Udp4DeviceCnt, the start and end messages of the alive round are renamed as for
    ''' type "C1".
    ''' </summary>
    Public Udp2DeviceCnt As Integer
    Public Udp3DeviceCnt As Integer
    Public Udp4DeviceCnt As Integer

    ''' <summary>
    ''' Adjusts a display text to the Thekla type. "C0" and any text without "DOM NetManager"
    ''' (matched case-insensitively) come back unchanged. "CF" turns every occurrence into "DOM ITT
    ''' NetManager", and every other type, "C1" included, turns it into "DOM RF NetManager". For
    ''' example, ("C1", "DOM NetManager 4711 ") returns "DOM RF NetManager 4711 ".
    ''' </summary>
    Function RenameToRFOrITTNM(ByVal TheklaTyp2 As String, ByVal txt As String) As String
        Dim txtnew As String
        If TheklaTyp2 = "C0" Then
            RenameToRFOrITTNM = txt
            Return RenameToRFOrITTNM
        End If
        If InStr(1, txt, "DOM NetManager", CompareMethod.Text) = 0 Then
            RenameToRFOrITTNM = txt
            Return RenameToRFOrITTNM
        End If

        If TheklaTyp2 = "CF" Then
            txtnew = Replace(txt, "DOM NetManager", "DOM ITT NetManager", 1, -1, CompareMethod.Text)
            RenameToRFOrITTNM = txtnew
            Return RenameToRFOrITTNM
        End If

        ' Count -1 makes Replace substitute all occurrences, not just the first; this is the
        ' fall-through case for every type other than "C0" and "CF".
        txtnew = Replace(txt, "DOM NetManager", "DOM RF NetManager", 1, -1, CompareMethod.Text)
        RenameToRFOrITTNM = txtnew
    End Function

    ''' <summary>
    ''' Switches a device on or off in three exchanges: "I_" checks that the right unit answers,
    ''' "B_" sends the switch value, and "O_" ends the session with 01 or 00. It returns True only
    ''' when "B_" was echoed correctly and "O_" went through. It also returns True, without sending
    ''' anything, for a device that is not a UDP2 device with AESKeyOk.
    ''' </summary>
    Function SetTheklaStatus(ByVal dIdx As Integer, ByVal SetActive As Boolean) As Boolean
        Dim AnswerStr As String
        Dim Cmd As String
        Dim xCommand As String
        Dim xData As String
        Dim SNr As String
        Dim typ As String
        Dim Typ2 As String
        Dim Typ2SNr As String
        Dim xretry As Integer
        Dim x As CONFIG.DeviceType
        Dim xDeviceIndex As Integer
        Dim SendError As Boolean
        Dim ActSet As Boolean

        Dim TextMsg As String
        Dim Schalter As String


        x = New CONFIG.DeviceType
        x.Initialize()

        xDeviceIndex = dIdx

        ' Skipping to SetResult leaves SendError False, so a device that does not qualify yields
        ' True; the socket is still closed at ExitFunction.
        If Not (xDevice(xDeviceIndex).IsUdp2Device And xDevice(xDeviceIndex).AESKeyOk) Then GoTo SetResult

        ' typ and SNr are read before x's DeviceTyp and DeviceSNr are replaced by the Thekla
        ' values, because the "C1" branch of "B_" must send the attached device's own type and
        ' serial number.
        typ = xDevice(xDeviceIndex).DeviceTyp.Value
        SNr = xDevice(xDeviceIndex).DeviceSNr.Value
        x = xDevice(xDeviceIndex)

        ' From here on x carries the Thekla type and serial number, and Typ2SNr is the prefix
        ' every answer from this unit must start with or equal.
        x.DeviceTyp = x.TheklaTyp
        x.DeviceSNr = x.TheklaSNr

        Typ2SNr = x.DeviceTyp.Value & x.DeviceSNr.Value

        Dim xtext2 As String
        ' The description used in all messages of this session is the lg(260) text filled with the
        ' Thekla type and serial number, renamed per type, followed by the reader name.
        xtext2 = using2S(ONLINE1.lg(260), x.DeviceTyp.Value, x.DeviceSNr.Value) & " "
        xtext2 = RenameToRFOrITTNM(x.TheklaTyp.Value, xtext2)
        xtext2 = xtext2 & LeserNameX(xDevice(xDeviceIndex))

        x.DeviceDesc = xtext2

        x.IsUdp2Device = False
        x.IsUdp3Device = False
        ' x is sent as neither a UDP2 nor a UDP3 device, on port 19000, with OnlineStatus reset to
        ' -1 before each "I_" attempt.
        x.Port = "19000"
        If SetActive Then
            TextMsg = x.DeviceDesc & " - " & ONLINE1.lg(261) & "..."
        Else
            TextMsg = x.DeviceDesc & " - " & ONLINE1.lg(262) & "..."
        End If

        onlineF.AddToText(TextMsg, 9, False, False)

        ' A "<BSY>" error answer is retried after a 1000 ms pause while xretry is below 4, so at
        ' most four "I_" sends happen (xretry 1 to 4). Any other failure, or a fourth busy answer,
        ' leaves through ExitFunction with the result still False.
        xretry = 1
SendLoop1:
        Cmd = "I_"
        x.OnlineStatus = -1
        AnswerStr = vbNullString
        If Not Send_DalbeVio(x, Cmd, -1, 2, AnswerStr, False) Then
            If AnswerStr = "Error message: <BSY> received.!" Then
                If xretry < 4 Then
                    incrI(xretry, 1)
                    ONLINE1.pause(1000)
                    GoTo SendLoop1
                End If
            End If
            GoTo ExitFunction
        End If

        ' The identify answer must be exactly the Thekla type followed by its serial number, with
        ' nothing else.
        If AnswerStr = Typ2SNr Then GoTo NoError0 Else GoTo SendError0

SendError0:
        TextMsg = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), AnswerStr)
        onlineF.AddToText(TextMsg, 13, False, False)
        GoTo ExitFunction
NoError0:

        Cmd = "B_"
        ActSet = SetActive
        ' VB converts True to -1, so Abs(CInt(ActSet)) is 1 for True and 0 for False, and hex0
        ' writes it with width 2 as the switch byte.
        Schalter = ONLINE1.hex0(System.Math.Abs(CInt(ActSet)), 2)


        ' For "C1" the payload is the attached device's type and serial number plus the switch
        ' byte. The address 6 matches its byte count: 10 hex characters give 5 bytes, plus 1 for
        ' Schalter. Other types send only the switch byte with address 1.
        If x.TheklaTyp.Value = "C1" Then
            xCommand = typ & SNr
            ONLINE1.dalbevio.Set_EpromAddr(6, -1)

            xData = xCommand
            xData = xData & Schalter
            ONLINE1.dalbevio.Set_EpromHexBuf(xData)
        Else
            xCommand = vbNullString
            ONLINE1.dalbevio.Set_EpromAddr(1, -1)
            ONLINE1.dalbevio.Set_EpromHexBuf(Schalter)
        End If

        ' A failed "B_" does not abort: SendError is set and control still reaches the "O_" step,
        ' so the unit is told 00.
        If Not Send_DalbeVio(x, Cmd, -1, 2, AnswerStr, False) Then
            SendError = True
            GoTo NoError1
        End If

        ' The expected echo repeats the sent payload behind Typ2SNr, e.g. Typ2SNr & typ & SNr &
        ' Schalter for "C1".
        If x.TheklaTyp.Value = "C1" Then
            xData = Typ2SNr & xCommand
            xData = xData & Schalter
        Else
            xData = Typ2SNr & Schalter
        End If

        If AnswerStr = xData Then GoTo NoError1 Else GoTo SendError1

SendError1:
        TextMsg = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), AnswerStr)
        onlineF.AddToText(TextMsg, 13, False, False)
        SendError = True
NoError1:


        Cmd = "O_"
        ' "O_" carries 01 only when "B_" succeeded and 00 otherwise.
        ActSet = CBool(Not SendError)
        Schalter = ONLINE1.hex0(Math.Abs(CInt(ActSet)), 2)
        ONLINE1.dalbevio.Set_EpromAddr(1, -1)
        ONLINE1.dalbevio.Set_EpromHexBuf(Schalter)
        ' A failed or mismatched "O_" leaves through ExitFunction, so the function returns False
        ' even if "B_" worked.
        If Not Send_DalbeVio(x, Cmd, -1, 2, AnswerStr, False) Then GoTo ExitFunction

        xData = Typ2SNr & Schalter

        If AnswerStr = xData Then GoTo NoError2

        TextMsg = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), AnswerStr)
        onlineF.AddToText(TextMsg, 13, False, False)
        GoTo ExitFunction

NoError2:

SetResult:
        SetTheklaStatus = Not (SendError)

ExitFunction:
        ' Every path, including the early guard, ends here, so the connection opened by
        ' Send_DalbeVio is closed once per call.
        SOCKET1.CloseLastSocket()
    End Function

    ''' <summary>
    ''' Stores the given value in column DX_C1 of quadalin.Devices for the device's DeviceNr. It
    ''' returns False when SQL_ExecUpdateStatement fails and True otherwise. Callers pass the
    ''' EncryptELS2 result of a protector key read from a "C1" unit.
    ''' </summary>
    Private Function Write_ProAESKey(ByVal dIdx As Integer, ByVal AESKey32 As String) As Boolean
        Dim Feld As String
        Dim Tabelle As String
        Dim WhereC As String
        Dim UpdC As String
        Dim i As Integer
        Dim Nr As Boolean
        Dim Comment As String
        Dim xDeviceIndex As Integer

        xDeviceIndex = dIdx

        Write_ProAESKey = False
        Tabelle = "quadalin.Devices"
        Feld = "DX_C1"
        UpdC = USINGX.using1S("update # set ", Tabelle)
        UpdC = UpdC & Feld & "=" & AddHk(AESKey32)
        UpdC = UpdC & " where DeviceNr=" & xDevice(xDeviceIndex).DeviceNr
        Comment = LeserName20(xDevice(xDeviceIndex).DeviceNr, xDevice(xDeviceIndex).LeserNr, xDevice(xDeviceIndex).DeviceDesc, xDevice(xDeviceIndex).DeviceTyp.Value) & " : "
        ' The change comment logged with the update names the device but contains only the literal
        ' "Protector AES key=...", not the value written.
        Comment = AddByComma(Comment, "Protector AES key=...")
        If Not (SQL_ExecUpdateStatement(TBL_LESER, Comment, UpdC, 0, Nr, bediener, xDevice(xDeviceIndex).DeviceMndt, True)) Then
            Exit Function
        End If
        Write_ProAESKey = True
    End Function


    ''' <summary>
    ''' Compares the unit's stored parameters with the database and rewrites those that differ. It
    ''' returns True unless a step failed, and sets ConfigChanged when it wrote anything. After
    ''' "I_", a "C1" unit is asked with "W_" for its protector key, and other types are read with
    ''' "G_" and rewritten with "S_". Then "H_" is compared and "T_" rewrites the network data, "R_"
    ''' is compared and "Q_" rewrites the server port and address (only when PServIP is set), and
    ''' "O_" closes with 01 or 00.
    ''' </summary>
    Public Function CheckTheklaPara(ByVal dIdx As Integer, ByRef ConfigChanged As Boolean) As Boolean
        Dim AnswerStr As String
        Dim Cmd As String
        Dim xCommand As String
        Dim GatewayHex As String
        Dim sPort1Hex As String
        Dim sIp1Hex As String
        Dim xData As String
        Dim SNr As String
        Dim typ As String
        Dim Typ2 As String
        Dim Typ2SNr As String
        Dim Cmd3 As String
        Dim xDataX As String
        Dim xDataY As String
        Dim xPara As String
        Dim xPort1Hex As String
        Dim ip1 As Integer, ip2 As Integer, ip3 As String, ip4 As String, port1 As Integer, port2 As Integer
        Dim xret As Boolean
        Dim Ziel3 As String
        Dim xretry As Integer
        Dim x As CONFIG.DeviceType
        Dim xDeviceIndex As Integer
        Dim SendError As Boolean
        Dim HaveDomParaChanged As Boolean
        Dim AllParaChecked As Boolean

        Dim TextMsg As String
        Dim Schalter As String
        Dim xDlgTyp As String, xRS232Para As String

        Dim DomParaOk As Boolean, TheklaParaOk As Boolean
        Dim xRS232Para2 As String
        Dim xRS232Para3 As String
        Dim EnableGPRSPara As Boolean
        Dim xAESKey As String
        Dim GPRSPara As Boolean

        Dim xIPa As IP_FCT

        x = New CONFIG.DeviceType
        x.Initialize()
        xDeviceIndex = dIdx
        ' A device that is not a UDP2 device with AESKeyOk returns True with ConfigChanged False
        ' and no traffic.
        If Not (xDevice(xDeviceIndex).IsUdp2Device And xDevice(xDeviceIndex).AESKeyOk) Then GoTo SetResult

        x = xDevice(xDeviceIndex)
        x.DeviceTyp = x.TheklaTyp
        x.DeviceSNr = x.TheklaSNr

        Typ2SNr = x.DeviceTyp.Value & x.DeviceSNr.Value

        Dim xtext2 As String
        xtext2 = using2S(ONLINE1.lg(260), x.DeviceTyp.Value, x.DeviceSNr.Value) & " "
        xtext2 = RenameToRFOrITTNM(x.TheklaTyp.Value, xtext2)
        xtext2 = xtext2 & LeserNameX(xDevice(xDeviceIndex))
        x.DeviceDesc = xtext2

        x.IsUdp2Device = False
        x.IsUdp3Device = False
        x.Port = "19000"

        AnswerStr = using1S(ONLINE1.lg(256), x.DeviceDesc) & "..."
        onlineF.AddToText(AnswerStr, 3, False, False)

        ' Same identify step as in SetTheklaStatus: up to four "I_" sends on "<BSY>", 1000 ms
        ' apart. Any other failure exits with False and ConfigChanged unchanged.
        xretry = 1
SendLoop1:
        Cmd = "I_"
        x.OnlineStatus = -1
        AnswerStr = vbNullString
        If Not Send_DalbeVio(x, Cmd, -1, 2, AnswerStr, False) Then
            If AnswerStr = "Error message: <BSY> received.!" Then
                If xretry < 4 Then
                    incrI(xretry, 1)
                    ONLINE1.pause(1000)
                    GoTo SendLoop1
                End If
            End If
            GoTo ExitFunction
        End If

        If AnswerStr = Typ2SNr Then GoTo NoError1 Else GoTo SendError1

SendError1:
        AnswerStr = Format2(ONLINE1.lg(48), AnswerStr)
        AnswerStr = x.DeviceDesc & " - " & AnswerStr
        onlineF.AddToText(AnswerStr, 13, False, False)
        GoTo ExitFunction
NoError1:

        '********************************************************************************
        If x.TheklaTyp.Value = "C1" Then
            ' "W_" carries the attached device's type and serial number (10 hex characters, so
            ' address 5). The answer is Typ2SNr, a two-character byte and a 32-character key: 10 +
            ' 2 + 32 = 44 characters.
            Cmd = "W_"
            xCommand = xDevice(xDeviceIndex).DeviceTyp.Value & xDevice(xDeviceIndex).DeviceSNr.Value
            ONLINE1.dalbevio.Set_EpromAddr(5, -1)
            ONLINE1.dalbevio.Set_EpromHexBuf(xCommand)
            If Not Send_DalbeVio(x, Cmd, -1, 2, AnswerStr, False) Then
                SendError = True
                GoTo SendOCmd
            End If

            ' An answer of the full length 44 whose byte after Typ2SNr is "FF" is reported with
            ' lg(304) and counted as an error.
            xData = Typ2SNr & "FF"
            If Left(AnswerStr, 12) = xData And Len(AnswerStr) = 44 Then
                xCommand = x.DeviceDesc & " - " & using2S(ONLINE1.lg(304), xDevice(xDeviceIndex).DeviceTyp.Value, xDevice(xDeviceIndex).DeviceSNr.Value)
                onlineF.AddToText(xCommand, 13, False, False)
                SendError = True
                GoTo SendOCmd
            End If

            EnableGPRSPara = False
            ' The byte at positions 11 and 12 must be a single set bit (1, 2, 4 … 128). For
            ' example, "10" gives 16 and passes, while "03" gives 3 and "00" gives 0, and both
            ' fail.
            Dim GPRS_msec As Integer = valHexStrI(Mid(AnswerStr, 11, 2))
            Select Case GPRS_msec
                Case 1, 2, 4, 8, 16, 32, 64, 128
                Case Else
                    EnableGPRSPara = True
            End Select

            xData = Typ2SNr
            If Not (Left(AnswerStr, 10) = xData) Or EnableGPRSPara Or (Not (Len(AnswerStr) = 44)) Then
                xCommand = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), AnswerStr)
                onlineF.AddToText(xCommand, 13, False, False)
                SendError = True
                GoTo SendOCmd
            End If
            ' With the length checked to be 44, everything from position 13 on is the 32-character
            ' key.
            xAESKey = Mid(AnswerStr, 13)
            ' A changed key is logged with dots in place of both values and stored in the database
            ' first; PRO_AESKey32 is updated only after Write_ProAESKey succeeded.
            If Not (xAESKey = xDevice(xDeviceIndex).PRO_AESKey32.Value) Then

                xCommand = x.DeviceDesc & " - Protector AES key: " & StringS(".", 16) & " -> " & StringS(".", 16)
                onlineF.AddToText(xCommand, 9, False, False)
                xData = EncryptELS2(xAESKey)
                If Not (Write_ProAESKey(xDeviceIndex, xData)) Then
                    SendError = True
                    GoTo SendOCmd
                End If

                xDevice(xDeviceIndex).PRO_AESKey32.Value = xAESKey
            End If
        Else
            ' "G_" reads back the attached device number, dialog type and serial parameter, so the
            ' expected answer is Typ2SNr & xCommand & xDlgTyp & xPort1Hex.
            Cmd = "G_"
            If Not Send_DalbeVio(x, Cmd, -1, 2, AnswerStr, False) Then
                SendError = True
                GoTo SendOCmd
            End If
            xCommand = xDevice(xDeviceIndex).DeviceTyp.Value & xDevice(xDeviceIndex).DeviceSNr.Value
            xDlgTyp = vbNullString
            xPort1Hex = vbNullString
            ' xPort1Hex is filled here with the serial parameter code from Get_DlgTypAndRS232Para,
            ' not a port.
            Get_DlgTypAndRS232Para(xDevice(xDeviceIndex).DeviceTyp.Value, xDlgTyp, xPort1Hex)
            xData = Typ2SNr & xCommand & xDlgTyp & xPort1Hex
            If Not (AnswerStr = xData) Then
                ' Only the trailing dialog and serial codes may differ. A wrong prefix, a wrong
                ' length or a different device number at positions 11 to 20 is an error and
                ' nothing is written.
                If Not (Left(AnswerStr, 10) = Typ2SNr) Or Not (Len(AnswerStr) = Len(xData)) Or Not (Mid(AnswerStr, 11, 10) = xCommand) Then
                    xPara = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), AnswerStr)
                    onlineF.AddToText(xPara, 13, False, False)
                    SendError = True
                    GoTo SendOCmd
                End If

                ' The log shows the device number read back, split after its first two characters,
                ' next to xCommand.
                xRS232Para2 = Mid(AnswerStr, 11, 2) & "." & Mid(AnswerStr, 13, 8)
                xRS232Para3 = xCommand

                xPara = x.DeviceDesc & " - " & ONLINE1.lg(258) & ": " & xRS232Para2 & " -> " & xRS232Para3
                onlineF.AddToText(xPara, 9, False, False)

                Cmd = "S_"
                xRS232Para = xDevice(xDeviceIndex).DeviceTyp.Value & xDevice(xDeviceIndex).DeviceSNr.Value & xDlgTyp & xPort1Hex
                ' The address is the payload's byte count: 10 hex characters of device number plus
                ' 2 + 2 of codes give 14 characters, so 7.
                ONLINE1.dalbevio.Set_EpromAddr(Len(xRS232Para) \ 2, -1)
                ONLINE1.dalbevio.Set_EpromHexBuf(xRS232Para)
                If Not Send_DalbeVio(x, Cmd, -1, 2, AnswerStr, False) Then
                    SendError = True
                    GoTo SendOCmd
                Else
                    xData = Typ2SNr & xRS232Para
                    If Not (AnswerStr = xData) Then
                        xPara = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), AnswerStr)
                        onlineF.AddToText(xPara, 13, False, False)
                        SendError = True
                        GoTo SendOCmd
                    End If
                    ' Any successful rewrite sets HaveDomParaChanged, which the caller sees as
                    ' ConfigChanged and which makes "O_" send 01.
                    HaveDomParaChanged = True
                End If
            End If
        End If

        '********************************************************************************
        Cmd = "H_"
        ' "H_" reads the network data, which must equal Typ2SNr followed by the 24 hex characters
        ' from Get_IPSubnetMaskGateway.
        If Not Send_DalbeVio(x, Cmd, -1, 2, AnswerStr, False) Then
            SendError = True
            GoTo SendOCmd
        End If
        Ziel3 = vbNullString
        ' Failing to build the 24-character database value counts as an error and skips to "O_".
        If Not Get_IPSubnetMaskGateway(x.DeviceNr, Ziel3) Then
            SendError = True
            GoTo SendOCmd
        End If

        xData = Typ2SNr & Ziel3
        If Not (AnswerStr = xData) Then
            ' The first 18 characters, Typ2SNr plus the first 8-character group, must already
            ' match; only differences in the second and third groups lead to a rewrite.
            xPara = Typ2SNr & Mid(Ziel3, 1, 8)
            If Not (Left(AnswerStr, 18) = xPara) Or Not (Len(AnswerStr) = Len(xData)) Then
                xCommand = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), AnswerStr)
                onlineF.AddToText(xCommand, 13, False, False)
                SendError = True
                GoTo SendOCmd
            End If

            ' One IP_FCT is created on demand for the log conversions and released at
            ' ExitFunction.
            If xIPa Is Nothing Then xIPa = New IP_FCT

            '******************************
            '***** WLAN_IP
            xRS232Para2 = Mid(AnswerStr, 19, 8)
            xRS232Para3 = Mid(Ziel3, 9, 8)
            If Not (xRS232Para2 = xRS232Para3) Then
                ' For the log, each 8-character hex group is turned into a number with valHexStrI
                ' and shown through LongToIP; unchanged groups are not logged.
                ip1 = valHexStrI(xRS232Para2)
                ip2 = valHexStrI(xRS232Para3)
                xRS232Para2 = xIPa.LongToIP(ip1)
                xRS232Para3 = xIPa.LongToIP(ip2)

                xPara = x.DeviceDesc & " - " & ONLINE1.lg(254) & ": " & xRS232Para2 & " -> " & xRS232Para3
                onlineF.AddToText(xPara, 9, False, False)
            End If

            '******************************
            '***** WLAN_IP_Gateway
            xRS232Para2 = Mid(AnswerStr, 27, 8)
            xRS232Para3 = Mid(Ziel3, 17, 8)
            If Not (xRS232Para2 = xRS232Para3) Then
                ip1 = valHexStrI(xRS232Para2)
                ip2 = valHexStrI(xRS232Para3)
                xRS232Para2 = xIPa.LongToIP(ip1)
                xRS232Para3 = xIPa.LongToIP(ip2)

                xPara = x.DeviceDesc & " - " & ONLINE1.lg(255) & ": " & xRS232Para2 & " -> " & xRS232Para3
                onlineF.AddToText(xPara, 9, False, False)
            End If

            '******************************
            '***** TARGET
            Cmd = "T_"
            ' "T_" writes all 24 hex characters, so the address is 24 \ 2 = 12, and the echo must
            ' repeat them behind Typ2SNr.
            ONLINE1.dalbevio.Set_EpromAddr(Len(Ziel3) \ 2, -1)
            ONLINE1.dalbevio.Set_EpromHexBuf(Ziel3)
            If Not Send_DalbeVio(x, Cmd, -1, 2, AnswerStr, False) Then
                SendError = True
                GoTo SendOCmd
            Else
                xData = Typ2SNr & Ziel3
                If Not (AnswerStr = xData) Then
                    xPara = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), AnswerStr)
                    onlineF.AddToText(xPara, 13, False, False)
                    SendError = True
                    GoTo SendOCmd
                End If
                HaveDomParaChanged = True
            End If
        End If

        '********************************************************************************
        If PServIP = "" Then GoTo NoReset5

        ' When PServIP is empty, the "R_"/"Q_" pair is skipped entirely but AllParaChecked is
        ' still set.
        Cmd = "R_"
        If Not Send_DalbeVio(x, Cmd, -1, 2, AnswerStr, False) Then
            SendError = True
            GoTo SendOCmd
        End If

        xPort1Hex = vbNullString
        sIp1Hex = vbNullString
        ' The expected answer is Typ2SNr plus 4 hex characters of port plus 8 of address, so 10 +
        ' 4 + 8 = 22 characters.
        Get_PSrvPortAndIP(xPort1Hex, sIp1Hex)


        xData = Typ2SNr & xPort1Hex & sIp1Hex
        If AnswerStr = xData Then GoTo NoReset5

        If Not (Left(AnswerStr, 10) = Typ2SNr) Or Not (Len(AnswerStr) = Len(xData)) Then
            xCommand = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), AnswerStr)
            onlineF.AddToText(xCommand, 13, False, False)
            SendError = True
            GoTo SendOCmd
        End If

        If xIPa Is Nothing Then xIPa = New IP_FCT

        '********************************************************************************
        xRS232Para2 = Mid(AnswerStr, 11, 4)
        ' In the answer, positions 11 to 14 hold the port and the rest holds the address; both old
        ' and new values are logged before the rewrite.
        port1 = valHexStrI(xRS232Para2)
        port2 = valHexStrI(xPort1Hex)

        xRS232Para2 = Mid(AnswerStr, 15)
        xRS232Para3 = sIp1Hex
        ip1 = valHexStrI(xRS232Para2)
        ip2 = valHexStrI(xRS232Para3)
        xRS232Para2 = xIPa.LongToIP(ip1)
        xRS232Para3 = xIPa.LongToIP(ip2)

        xCommand = x.DeviceDesc & " - " & ONLINE1.lg(252) & ":" & ONLINE1.lg(253) & ": " & xRS232Para2 & ":" & CStr(port1) & " -> " & xRS232Para3 & ":" & CStr(port2)
        onlineF.AddToText(xCommand, 9, False, False)

        Cmd = "Q_"
        ' Integer division binds tighter than +, so this is 2 + (8 \ 2) = 6 bytes: 2 for the port
        ' and 4 for the address.
        ONLINE1.dalbevio.Set_EpromAddr(2 + Len(sIp1Hex) \ 2, -1)
        ONLINE1.dalbevio.Set_EpromHexBuf(xPort1Hex & sIp1Hex)
        If Not Send_DalbeVio(x, Cmd, -1, 2, AnswerStr, False) Then
            SendError = True
            GoTo SendOCmd
        End If

        xData = Typ2SNr & xPort1Hex & sIp1Hex

        If AnswerStr = xData Then GoTo NoError5

        xCommand = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), AnswerStr)
        onlineF.AddToText(xCommand, 13, False, False)
        SendError = True
        GoTo SendOCmd

NoError5:
        HaveDomParaChanged = True
        '********************************************************************************

NoReset5:
        ' Reached only when every comparison passed or every needed rewrite was confirmed.
        AllParaChecked = True

SendOCmd:
        Cmd = "O_"
        ' "O_" sends 01 when anything was written or everything was checked. It sends 00 only when
        ' a step broke off before any write; for example, a failed "H_" after a successful "S_"
        ' still gives 01.
        Schalter = ONLINE1.hex0(Math.Abs(CInt(HaveDomParaChanged Or AllParaChecked)), 2)
        ONLINE1.dalbevio.Set_EpromAddr(1, -1)
        ONLINE1.dalbevio.Set_EpromHexBuf(Schalter)
        ' A failed or mismatched "O_" skips SetResult, so the function returns False and
        ' ConfigChanged keeps the caller's value.
        If Not Send_DalbeVio(x, Cmd, -1, 2, AnswerStr, False) Then GoTo ExitFunction

        xData = Typ2SNr & Schalter
        If Not (AnswerStr = xData) Then
            xCommand = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), AnswerStr)
            onlineF.AddToText(xCommand, 13, False, False)
            GoTo ExitFunction
        End If

SetResult:
        ConfigChanged = HaveDomParaChanged
        CheckTheklaPara = (Not (SendError))

ExitFunction:
        ' Whether or not IP_FCT was needed, the socket is closed here on every path.
        If Not (xIPa Is Nothing) Then xIPa = Nothing
        SOCKET1.CloseLastSocket()
    End Function

    ''' <summary>
    ''' Runs one alive round over the UDP2 devices. It first finds the index range of devices that
    ''' qualify. If DC threads are available, "A_" goes to all eligible devices in parallel and the
    ''' status bytes are acted on. DialTechErrDevIdx marks the devices that need no further work. A
    ''' second, sequential loop then handles every remaining device in the range: it checks
    ''' parameters, polls with "A_" directly and, on an AES error, rekeys the unit and polls once
    ''' more.
    ''' </summary>
    Public Sub SendTheklaAliveCmd_All()
        Dim Cmd As String
        Dim RecvData As String
        Dim ActErrno As Integer
        Dim AesKey As AES128
        Dim i As Integer
        Dim xOK As Boolean
        Dim ActDeviceIndex As Integer
        Dim DialTechErrDevIdxMax As Integer
        Dim DialTechErrDevIdx() As Boolean
        Dim lastTheklaAdr As String
        Dim LastTheklaTAG As Integer
        Dim SockAddrSet(5) As Boolean
        Dim Loop2Flag As Boolean
        Dim ActD As Integer
        Dim ActDIdxMax As Integer
        Dim actdk As Integer
        Dim xOK2 As Boolean
        Dim IamZeroTyp As Boolean

        Dim ActDeviceIp4 As String
        Dim ActDeviceNr4 As String
        Dim ActDeviceIp As String
        Dim ActSystemNr As String
        Dim ActDeviceIP_4 As String
        Dim x As CONFIG.DeviceType

        Dim SendNow As Boolean
        Dim ShowMessageOk As Boolean
        Dim Msg1 As String
        Dim AktPort As String
        Dim EpromFeld As String
        Dim Schalter As String
        Dim xret As Boolean
        Dim ConfigChange As Boolean

        Dim TxtMsg As String
        Dim AktDeviceNr As String

        Dim sDlgTyp As String, sRS232Para As String
        Dim iDeviceType As Integer
        Dim DialTechErrDevFlag As Byte

        Dim AktTaste As String
        Dim AktState As Byte
        Dim ZielIp As String
        Dim ZielPort As String


        Dim EpromData As String
        Dim AktDeviceNr3 As String

        Dim SnrString As String
        Dim SnrBuf() As Byte

        Dim po1 As Integer
        Dim po2 As Integer

        Dim AktdNr As Integer
        Dim MitShow As Boolean

        Dim AnswerStr As String
        Dim AktTag1 As Integer
        Dim Typ2SNr As String
        Dim xCommand As String
        Dim xData As String
        Dim ByteVar As Integer
        Dim sIp1Hex As String
        Dim sPort1Hex As String
        Dim EnableGPRSPara As Boolean
        Dim xAESKey As String
        Dim SecondAttempt As Boolean

        x = New CONFIG.DeviceType
        x.Initialize()


        ' Without active devices or UDP2 devices there is nothing to poll and no start or end
        ' message is shown.
        If (ActiveDevices = 0) Or Udp2DeviceCnt = 0 Then
            Exit Sub
        End If

        AktDeviceNr3 = vbNullString
        ' At system start or after R1_CmdDone every UDP2 device with AESKeyOk counts; otherwise
        ' only those with OnlineStatus -1 or above 1. ActDIdxMax becomes the first such index and
        ' DialTechErrDevIdxMax the last. For example, qualifying devices 3 and 7 give the range 3
        ' to 7, and devices 4 to 6 are filtered again inside the loops.
        For i = 1 To ActiveDevices
            If xDevice(i).IsUdp2Device And xDevice(i).AESKeyOk Then
                If SystemStart Or R1_CmdDone Then
                    If ActDIdxMax = 0 Then ActDIdxMax = i
                    DialTechErrDevIdxMax = i
                Else
                    If ((xDevice(i).OnlineStatus = -1) Or (xDevice(i).OnlineStatus > 1)) Then
                        If ActDIdxMax = 0 Then ActDIdxMax = i
                        DialTechErrDevIdxMax = i
                    End If
                End If
            End If
        Next i

        ' ActDIdxMax still 0 means no device qualified.
        If ActDIdxMax = 0 Then
            Exit Sub
        End If

        ' SendNow decides only whether the start and end messages appear. It is True at start,
        ' after R1_CmdDone, or whenever SendAliveNone is not set.
        SendNow = SystemStart Or R1_CmdDone
        If Not (SendNow) Then SendNow = Not (SendAliveNone)
        If SendNow Then
            AnswerStr = lg(259) & "..."
            If Udp2DeviceCnt = Udp4DeviceCnt Then
                AnswerStr = RenameToRFOrITTNM("C1", AnswerStr)
            End If
            onlineF.AddToText(AnswerStr, 3, False, False)
        End If

        ' The array is indexed directly by device index, so it is sized to the last one; all
        ' entries start False, meaning the device still needs the sequential loop.
        ReDim DialTechErrDevIdx(DialTechErrDevIdxMax)

        ' Without threads, every device in the range is left to the sequential loop.
        If Not (DCThreadsAvailable(True)) Then GoTo ThreadsOFF

        ClearDCThreadsSendStrucAll()
        ' A device is queued for "A_" when it qualifies as above. Outside start and R1, it also
        ' needs OnlineStatus -1 and SendAliveNone unset, and unless SendAliveAll is set,
        ' TagesSekDiff of its TagesSek(1) must be at least 1200.
        For ActD = ActDIdxMax To DialTechErrDevIdxMax
            xOK = xDevice(ActD).IsUdp2Device And xDevice(ActD).AESKeyOk
            If Not (xOK) Then GoTo SetThreadSendStruc1
            xOK = SystemStart Or R1_CmdDone
            If Not (xOK) Then
                xOK = (xDevice(ActD).OnlineStatus = -1)
                If xOK Then xOK = Not (SendAliveNone)
                If xOK Then
                    If Not (SendAliveAll) Then
                        AktTag1 = TagesSekDiff(xDevice(ActD).TagesSek(1))
                        If AktTag1 < 1200 Then
                            xOK = False
                        End If
                    End If
                End If
            End If
SetThreadSendStruc1:
            If xOK Then
                SetDCThreadSendStruc(ActD, "A_", -1, True)
            End If
        Next

        RunDCThreads(False, 1, True)
        For ActD = ActDIdxMax To DialTechErrDevIdxMax
            ' A result of -1234 leaves the flag False, so such a device is handled again in the
            ' sequential loop.
            actdk = GetDCThreadResult(ActD)
            If Not (actdk = -1234) Then
                If (actdk = 0) Then
                    RecvData = GetDCThreadRecvData(ActD)
                    ' The threaded answer must be exactly two characters, the status byte alone;
                    ' anything else is reported and the device goes straight to flag setting.
                    If Len(RecvData) <> 2 Then
                        TxtMsg = using2S(ONLINE1.lg(260), xDevice(ActD).TheklaTyp.Value, xDevice(ActD).TheklaSNr.Value) & " "
                        TxtMsg = RenameToRFOrITTNM(xDevice(ActD).TheklaTyp.Value, TxtMsg)
                        TxtMsg = TxtMsg & using1S("<IP: #>", xDevice(ActD).IP_Adresse)
                        AnswerStr = TxtMsg & " - " & Format2(ONLINE1.lg(48), RecvData)
                        onlineF.AddToText(AnswerStr, 13, False, False)
                        GoTo SkipActError
                    End If

                    ' For "C1" the value 64 must be set in the status byte, or the byte is
                    ' ignored. With bit 1 clear, SetTheklaStatus(True) is called unless
                    ' OnlineStatus is already 0. With bit 1 set, SetTheklaStatus(False) is called
                    ' when OnlineStatus is 0. With bit 4 clear, and outside system start,
                    ' CheckTheklaPara runs.
                    ActErrno = valHexStrB(RecvData)
                    xOK = True
                    IamZeroTyp = (xDevice(ActD).TheklaTyp.Value = "C1")
                    If IamZeroTyp Then If (ActErrno And 64) = 0 Then xOK = False
                    If xOK Then
                        If (ActErrno And 1) = 0 Then
                            xOK = (xDevice(ActD).OnlineStatus = 0)
                            If Not (xOK) Then SetTheklaStatus(ActD, True)
                        Else
                            xOK = Not (xDevice(ActD).OnlineStatus = 0)
                            If Not (xOK) Then SetTheklaStatus(ActD, False)
                        End If
                        If (ActErrno And 4) = 0 Then If Not (SystemStart) Then CheckTheklaPara(ActD, ConfigChange)
                    End If
                End If
SkipActError:
                ' At start or after R1, a result of 0 or -6 marks the device done. Otherwise -6
                ' and -8 leave it for the sequential loop, and every other result marks it done.
                If SystemStart Or R1_CmdDone Then
                    DialTechErrDevIdx(ActD) = ((actdk = 0) Or (actdk = -6))
                Else
                    Select Case actdk
                        Case -6, -8
                            DialTechErrDevIdx(ActD) = False
                        Case Else
                            DialTechErrDevIdx(ActD) = True
                    End Select
                End If
            End If
        Next

ThreadsOFF:

        For ActD = ActDIdxMax To DialTechErrDevIdxMax
            If DialTechErrDevIdx(ActD) Then GoTo SetDeviceNR1

            xOK = xDevice(ActD).IsUdp2Device And xDevice(ActD).AESKeyOk
            If Not (xOK) Then GoTo SetDeviceNR1

            ' SockAddrSet records which steps of a rekeying attempt were confirmed: 1 "T_", 2
            ' "K_", 3 "W_" or "S_", 4 "Q_", 5 "O_". It is cleared for each device.
            ConfigChange = False

            Array.Clear(SockAddrSet, 0, SockAddrSet.Length)
            ' A device with OnlineStatus above 1 is only checked. If the check succeeds and
            ' changed something while OnlineStatus is above 2, OnlineStatus is set to 3.
            If xDevice(ActD).OnlineStatus > 1 Then
                xret = CheckTheklaPara(ActD, ConfigChange)
                If xret Then
                    If ConfigChange And xDevice(ActD).OnlineStatus > 2 Then xDevice(ActD).OnlineStatus = 3
                End If
            Else
                If SystemStart Or R1_CmdDone Then GoTo NoSysAndR1
                If (xDevice(ActD).OnlineStatus) <> -1 Then GoTo SetDeviceNR1
                If SendAliveNone Then GoTo SetDeviceNR1

                ' Outside start and R1, a device polled less than 1200 TagesSekDiff units ago is
                ' skipped; with DebugOn the skip is logged, using mmss60 for the time shown.
                If Not (SendAliveAll) Then
                    AktTag1 = TagesSekDiff(xDevice(ActD).TagesSek(1))
                    If AktTag1 < 1200 Then
                        If Not DebugOn Then GoTo SetDeviceNR1
                        ZielIp = mmss60(AktTag1)
                        Msg1 = Format2(AktTag1 & " " & ONLINE1.lg(107), ZielIp)
                        TxtMsg = using2S(ONLINE1.lg(260), xDevice(ActD).TheklaTyp.Value, xDevice(ActD).TheklaSNr.Value) & " "
                        TxtMsg = RenameToRFOrITTNM(xDevice(ActD).TheklaTyp.Value, TxtMsg)
                        TxtMsg = TxtMsg & LeserNameX(xDevice(ActD)) & " - "
                        AnswerStr = TxtMsg & using1S("Letzte Meldung # zuvor.", Msg1)
                        onlineF.AddToText(AnswerStr, 13, False, False)
                        GoTo SetDeviceNR1
                    End If
                End If

NoSysAndR1:
                ' A "C1" unit is skipped when an earlier device in the range with the same
                ' IP_Adresse is already flagged, so one address is handled once per round.
                If xDevice(ActD).TheklaTyp.Value = "C1" Then
                    If ActD > ActDIdxMax Then
                        For actdk = ActDIdxMax To (ActD - 1)
                            If StrEqual(xDevice(actdk).IP_Adresse, xDevice(ActD).IP_Adresse) Then
                                If DialTechErrDevIdx(actdk) Then
                                    GoTo SetDeviceNR1
                                End If
                            End If
                        Next

                    End If
                End If

                ' The flag is set before the attempt so that later "C1" entries sharing this
                ' address are skipped even if the attempt fails.
                DialTechErrDevIdx(ActD) = True

' Entry point for both the first poll and the single repeat after a successful rekeying.
AuchError:
                Cmd = "A_"
                x = xDevice(ActD)
                x.DeviceTyp = x.TheklaTyp
                x.DeviceSNr = x.TheklaSNr
                Typ2SNr = x.DeviceTyp.Value & x.DeviceSNr.Value

                Dim xtext2 As String
                xtext2 = using2S(ONLINE1.lg(260), xDevice(ActD).TheklaTyp.Value, xDevice(ActD).TheklaSNr.Value) & " "
                xtext2 = RenameToRFOrITTNM(xDevice(ActD).TheklaTyp.Value, xtext2)
                xCommand = xtext2 & LeserNameX(xDevice(ActD))

                x.DeviceDesc = xCommand

                x.IsUdp2Device = False
                x.IsUdp3Device = False
                x.Port = "19000"

                RecvData = vbNullString

                ' For "C1" the "A_" command carries the attached device's type and serial number
                ' (5 bytes); other types send it with xCommand empty.
                If x.TheklaTyp.Value = "C1" Then
                    xCommand = xDevice(ActD).DeviceTyp.Value & xDevice(ActD).DeviceSNr.Value
                    ONLINE1.dalbevio.Set_EpromAddr(5, -1)
                    ONLINE1.dalbevio.Set_EpromHexBuf(xCommand)
                Else
                    xCommand = ""
                End If

                If Send_DalbeVio(x, Cmd, -1, 2, RecvData, False) Then
                    ' A direct answer must be Typ2SNr plus the two-character status byte, 12
                    ' characters in all; the byte is then evaluated exactly as in the threaded
                    ' loop.
                    If Not ((Left(RecvData, 10) = Typ2SNr)) Or Not (Len(RecvData) = 12) Then
                        AnswerStr = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), RecvData)
                        onlineF.AddToText(AnswerStr, 13, False, False)
                        GoTo IAmNotFirst1
                    End If

                    xCommand = Mid(RecvData, 11, 2)
                    ActErrno = valHexStrB(xCommand)

                    xOK = True
                    IamZeroTyp = (x.TheklaTyp.Value = "C1")
                    If IamZeroTyp Then If (ActErrno And 64) = 0 Then xOK = False

                    If Not (xOK) Then GoTo IAmNotFirst1

                    If (ActErrno And 1) = 0 Then
                        xOK = (xDevice(ActD).OnlineStatus = 0)
                        If Not (xOK) Then SetTheklaStatus(ActD, True)
                    Else
                        xOK = Not (xDevice(ActD).OnlineStatus = 0)
                        If Not (xOK) Then SetTheklaStatus(ActD, False)
                    End If
                    If (ActErrno And 4) = 0 Then
                        If Not (SystemStart) Then xret = CheckTheklaPara(ActD, ConfigChange)
                    End If
                    GoTo IAmNotFirst1
                End If

                ' Of all failures, only OnlineStatus -4 together with the "<AES>" error answer
                ' goes on to rekeying. Any other failure outside start and R1 clears DeviceVersion
                ' and sets ReadVersionRequired.
                If Not (x.OnlineStatus = -4) Or Not (RecvData = "Error message: <AES> received.!") Then
                    If SystemStart Or R1_CmdDone Then GoTo IAmNotFirst1
                    xDevice(ActD).DeviceVersion = vbNullString
                    ReadVersionRequired = True
                    GoTo IAmNotFirst1
                End If

                ' A poll that fails again right after rekeying is not rekeyed a second time.
                If SecondAttempt Then GoTo IAmNotFirst1

                ' A "C1" unit that shares its IP_Adresse with any other "C1" entry in the whole
                ' device list is not rekeyed.
                If (xDevice(ActD).TheklaTyp.Value = "C1") Then
                    For actdk = 1 To ActiveDevices
                        If actdk <> ActD Then
                            If xDevice(actdk).TheklaTyp.Value = "C1" Then
                                If StrEqual(xDevice(actdk).IP_Adresse, xDevice(ActD).IP_Adresse) Then
                                    GoTo IAmNotFirst1
                                End If
                            End If
                        End If
                    Next
                End If

                ' Rekeying starts with "I_" under the key buffer loaded from AesKey(True), retried
                ' up to four times on "<BSY>" like the other identify steps.
                ByteVar = 1
ArpTryAgain:
                Cmd = "I_"
                x.OnlineStatus = -1
                If AesKey Is Nothing Then AesKey = New AES128
                ONLINE1.dalbevio.THK_SetAESKeyBuf32(AesKey(True), False)
                If Send_DalbeVio(x, Cmd, -1, 2, RecvData, False) = False Then
                    If RecvData = "Error message: <BSY> received.!" Then
                        If ByteVar < 4 Then
                            incrI(ByteVar, 1)
                            ONLINE1.pause(1000)
                            GoTo ArpTryAgain
                        End If
                    End If
                    GoTo IAmNotFirst1
                End If

                If RecvData = Typ2SNr Then GoTo NoError3 Else GoTo SendError3

SendError3:
                AnswerStr = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), RecvData)
                onlineF.AddToText(AnswerStr, 13, False, False)
                GoTo IAmNotFirst1
NoError3:
                '**************************************************************************************
                '**************************************************************************************
                EpromFeld = "T_"
                ' "T_" writes the 24 hex characters from Get_IPSubnetMaskGateway; if they cannot
                ' be built, the attempt ends without an "O_".
                lastTheklaAdr = vbNullString

                If Not Get_IPSubnetMaskGateway(x.DeviceNr, lastTheklaAdr) Then GoTo IAmNotFirst1

                ONLINE1.dalbevio.Set_EpromAddr(Len(lastTheklaAdr) \ 2, -1)
                ONLINE1.dalbevio.Set_EpromHexBuf(lastTheklaAdr)

                If Not (Send_DalbeVio(x, EpromFeld, -1, 2, RecvData, False)) Then GoTo DialTechErrDevSet

                xCommand = Typ2SNr & lastTheklaAdr
                If RecvData = xCommand Then GoTo NoError4

SendError4:
                AnswerStr = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), RecvData)
                onlineF.AddToText(AnswerStr, 13, False, False)
                GoTo DialTechErrDevSet
NoError4:
                SockAddrSet(1) = True
                '**************************************************************************************
                EpromFeld = "K_"
                ' The new key comes from AesKey.TheklaKey and is stored through WriteThekla_AESKey
                ' before "K_" sends it. Its 32 hex characters need address 16.
                AktDeviceNr3 = AesKey.TheklaKey(True, False, "..........")
                If Not WriteThekla_AESKey(ActD, AktDeviceNr3) Then GoTo DialTechErrDevSet
                ONLINE1.dalbevio.Set_EpromAddr(16, -1)
                ONLINE1.dalbevio.Set_EpromHexBuf(AktDeviceNr3)
                If Not (Send_DalbeVio(x, EpromFeld, -1, 2, RecvData, False)) Then GoTo DialTechErrDevSet

                xData = Typ2SNr & AktDeviceNr3
                If Not (RecvData = xData) Then
                    AnswerStr = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), RecvData)
                    onlineF.AddToText(AnswerStr, 13, False, False)
                    GoTo DialTechErrDevSet
                End If
                SockAddrSet(2) = True
                '**************************************************************************************
                '**************************************************************************************
                If (xDevice(ActD).TheklaTyp.Value = "C1") Then
                    ' For "C1" the protector key is read and stored exactly as in CheckTheklaPara.
                    EpromFeld = "W_"
                    AktDeviceNr = xDevice(ActD).DeviceTyp.Value & xDevice(ActD).DeviceSNr.Value
                    ONLINE1.dalbevio.Set_EpromAddr(5, -1)
                    ONLINE1.dalbevio.Set_EpromHexBuf(AktDeviceNr)
                    If Not (Send_DalbeVio(x, EpromFeld, -1, 2, RecvData, False)) Then GoTo DialTechErrDevSet

                    xData = Typ2SNr & "FF"

                    If Left(RecvData, 12) = xData And Len(RecvData) = 44 Then
                        xCommand = x.DeviceDesc & " - " & using2S(ONLINE1.lg(304), xDevice(ActD).DeviceTyp.Value, xDevice(ActD).DeviceSNr.Value)
                        onlineF.AddToText(xCommand, 13, False, False)
                        GoTo DialTechErrDevSet
                    End If

                    EnableGPRSPara = False
                    Dim GPRS_msec As Integer = valHexStrI(Mid(RecvData, 11, 2))

                    Select Case GPRS_msec
                        Case 1, 2, 4, 8, 16, 32, 64, 128
                        Case Else
                            EnableGPRSPara = True
                    End Select

                    xData = Typ2SNr
                    If Not (Left(RecvData, 10) = xData) Or EnableGPRSPara Or Not (Len(RecvData) = 44) Then
                        xCommand = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), RecvData)
                        onlineF.AddToText(xCommand, 13, False, False)
                        GoTo DialTechErrDevSet
                    End If

                    xAESKey = Mid(RecvData, 13)
                    If Not (xAESKey = xDevice(ActD).PRO_AESKey32.Value) Then

                        xCommand = x.DeviceDesc & " - Protector AES key: " & StringS(".", 16) & " -> " & StringS(".", 16)
                        onlineF.AddToText(xCommand, 9, False, False)
                        xData = EncryptELS2(xAESKey)
                        If Not (Write_ProAESKey(ActD, xData)) Then
                            GoTo DialTechErrDevSet
                        End If

                        xDevice(ActD).PRO_AESKey32.Value = xAESKey
                    End If

                    SockAddrSet(3) = True

                Else

                    ' Other types get the device number, dialog type and serial code written with
                    ' "S_" directly, without reading them first.
                    EpromFeld = "S_"
                    sDlgTyp = vbNullString
                    sRS232Para = vbNullString
                    Get_DlgTypAndRS232Para(xDevice(ActD).DeviceTyp.Value, sDlgTyp, sRS232Para)
                    AktDeviceNr = xDevice(ActD).DeviceTyp.Value & xDevice(ActD).DeviceSNr.Value

                    xData = Typ2SNr & AktDeviceNr & sDlgTyp & sRS232Para
                    xCommand = xDevice(ActD).DeviceTyp.Value & xDevice(ActD).DeviceSNr.Value & sDlgTyp & sRS232Para
                    ONLINE1.dalbevio.Set_EpromAddr(Len(xCommand) \ 2, -1)
                    ONLINE1.dalbevio.Set_EpromHexBuf(xCommand)
                    If Not (Send_DalbeVio(x, EpromFeld, -1, 2, RecvData, False) = True) Then GoTo DialTechErrDevSet

                    If Not (RecvData = xData) Then
                        xCommand = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), RecvData)
                        onlineF.AddToText(xCommand, 13, False, False)
                        GoTo DialTechErrDevSet
                    End If
                    SockAddrSet(3) = True
                End If
                '**************************************************************************************
                '**************************************************************************************
                EpromFeld = "Q_"
                ' The server port and address are written in the same 2 + 4 byte layout as in
                ' CheckTheklaPara.
                sIp1Hex = vbNullString
                sPort1Hex = vbNullString
                Get_PSrvPortAndIP(sPort1Hex, sIp1Hex)
                ONLINE1.dalbevio.Set_EpromAddr(2 + Len(sIp1Hex) \ 2, -1)
                ONLINE1.dalbevio.Set_EpromHexBuf(sPort1Hex & sIp1Hex)
                If Not (Send_DalbeVio(x, EpromFeld, -1, 2, RecvData, False) = True) Then GoTo DialTechErrDevSet

                xData = Typ2SNr & sPort1Hex & sIp1Hex
                If Not (RecvData = xData) Then
                    AnswerStr = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), RecvData)
                    onlineF.AddToText(AnswerStr, 13, False, False)
                    GoTo DialTechErrDevSet
                End If
                SockAddrSet(4) = True
                '**************************************************************************************

DialTechErrDevSet:
                ' Any failure from "T_" on lands here. "O_" sends 01 if at least one of the four
                ' writes was confirmed, and 00 otherwise.
                EpromFeld = "O_"
                If (SockAddrSet(1)) Or (SockAddrSet(2)) Or SockAddrSet(3) Or SockAddrSet(4) Then
                    SnrString = hex0(1, 2)
                Else
                    SnrString = hex0(0, 2)
                End If

                ONLINE1.dalbevio.Set_EpromAddr(1, -1)
                ONLINE1.dalbevio.Set_EpromHexBuf(SnrString)
                If Not (Send_DalbeVio(x, EpromFeld, -1, 2, RecvData, False) = True) Then GoTo SetNewKey

                xData = Typ2SNr & SnrString
                If RecvData = xData Then GoTo NoError7

SendError7:
                AnswerStr = x.DeviceDesc & " - " & Format2(ONLINE1.lg(48), RecvData)
                onlineF.AddToText(AnswerStr, 13, False, False)
                GoTo SetNewKey

NoError7:
                SockAddrSet(5) = True

SetNewKey:
                ' Once "K_" was confirmed, the new key is loaded into dalbevio and into the thread
                ' buffer for this device, even if later steps failed.
                If SockAddrSet(2) Then
                    ONLINE1.dalbevio.THK_SetAESKeyBuf32(AktDeviceNr3, False)
                    THREADS1.THREADS1_SetAESKeyBuf32(ActD, AktDeviceNr3, False)
                End If

                ' Only when all five steps were confirmed is success logged with lg(263), the
                ' socket closed and "A_" repeated after 500 ms; SecondAttempt stops this from
                ' looping.
                If Not (SockAddrSet(1) And SockAddrSet(2) And SockAddrSet(3) And SockAddrSet(4) And SockAddrSet(5)) Then GoTo IAmNotFirst1
                onlineF.AddToText(using1S(ONLINE1.lg(263), x.DeviceDesc), 9, False, False)

                SOCKET1.CloseLastSocket()
                ONLINE1.pause(500)
                SecondAttempt = True
                GoTo AuchError

' SecondAttempt is reset so that the next device may be rekeyed.
IAmNotFirst1:
                SecondAttempt = False
                SOCKET1.CloseLastSocket()
            End If
SetDeviceNR1:
            ' CancelProgram is checked after every device, and the end message is then suppressed.
            If CancelProgram Then GoTo ExitFunction1

        Next

ExitFunction1:
        If Not (AesKey Is Nothing) Then
            AesKey = Nothing
        End If
        If CancelProgram Then
            Exit Sub
        End If
        ' The end message mirrors the start message, with the same renaming when Udp2DeviceCnt
        ' equals Udp4DeviceCnt.
        If SendNow Then
            TxtMsg = lg(269)
            If Udp2DeviceCnt = Udp4DeviceCnt Then
                TxtMsg = RenameToRFOrITTNM("C1", TxtMsg)
            End If
            onlineF.AddToText(TxtMsg, 2, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Stores a Thekla AES key in column DX_C3. The existing value must start with 14 characters
    ''' whose first 10 are the Thekla type and serial number. The 32 hex characters of the key are
    ''' turned into 16 bytes and run through Encrypt4, then written back as hex behind those 14
    ''' characters. After the database update, the same hex goes to WriteRalvaVelFile followed by
    ''' "CLS", and the call waits through Wait2PSrvFileAtom. It returns True only when all of this
    ''' was reached.
    ''' </summary>
    Private Function WriteThekla_AESKey(ByVal dIdx As Integer, ByVal AESKey32 As String) As Boolean
        Dim feld As String
        Dim Tabelle As String
        Dim WhereC As String

        Dim AESKey16() As Byte
        Dim AesKey As AES128
        Dim AESKeyStr As String
        Dim i As Integer
        Dim j As Integer

        Dim Nr As Boolean
        Dim Comment As String
        Dim UpdateStr As String

        Dim SNrHexStr As String
        Dim BlueStr As String
        Dim xDeviceIndex As Integer
        Dim okok As Boolean
        Dim xerr As Boolean, TmpStr As String


        xDeviceIndex = dIdx

        WriteThekla_AESKey = False

        ReDim AESKey16(15)
        Tabelle = "quadalin.Devices"

        feld = "DX_C3"
        WhereC = "where DeviceNr=" & xDevice(xDeviceIndex).DeviceNr
        SNrHexStr = Get_Field(Tabelle, feld, WhereC, okok)
        ' When Get_Field sets okok, the function returns False without writing anything.
        If okok Then Exit Function

        ' If the stored value is shorter than 14 characters or belongs to another type and serial
        ' number, an error is logged and nothing is written.
        BlueStr = Mid(SNrHexStr, 1, 14)
        If Not (Len(BlueStr) = 14) Then GoTo SendError1
        TmpStr = xDevice(xDeviceIndex).TheklaTyp.Value & xDevice(xDeviceIndex).TheklaSNr.Value

        If Not (Mid(BlueStr, 1, 10) = TmpStr) Then GoTo SendError1
        GoTo AllOk1

SendError1:
        AESKeyStr = xDevice(xDeviceIndex).DeviceDesc & " - " & "Error reading TheklaData from Database.!"
        onlineF.AddToText(AESKeyStr, 13, False, False)
        Exit Function

AllOk1:
        '******************************************************************************
        '***** encrypt REAL AES-KEY

        j = 0
        ' i runs 1, 3, … 31, so the 16 two-character pairs of AESKey32 fill AESKey16(0) to
        ' AESKey16(15).
        For i = 1 To 32 Step 2
            AESKey16(j) = valHexStrB(Mid(AESKey32, i, 2))
            incrI(j, 1)
        Next

        AesKey = New AES128
        AesKey.Encrypt4(AESKey16, AesKey.ELS2Key, 10)
        AesKey = Nothing

        '******************************************************************************
        AESKeyStr = vbNullString

        ' Each byte becomes two hex characters, so AESKeyStr has 32 characters and the new DX_C3
        ' value 14 + 32 = 46.
        For i = 0 To 15
            AESKeyStr = AESKeyStr & hex0(AESKey16(i), 2)
        Next

        '******************************************************************************
        SNrHexStr = BlueStr & AESKeyStr

        '******************************************************************************

        UpdateStr = using1S("update # ", Tabelle)
        UpdateStr = UpdateStr & using2S("set DX_C3='#' where DeviceNr=#", SNrHexStr, CStr(xDevice(xDeviceIndex).DeviceNr))

        ' The logged comment contains only the literal "AES-Key=...", not the key.
        Comment = LeserName20(xDevice(xDeviceIndex).DeviceNr, xDevice(xDeviceIndex).DeviceTyp.Value, xDevice(xDeviceIndex).LeserNr, xDevice(xDeviceIndex).DeviceDesc) & " : "
        Comment = Comment & "AES-Key=..."

        If Not (SQL_ExecUpdateStatement(TBL_LESER, Comment, UpdateStr, 0, Nr, bediener, xDevice(xDeviceIndex).DeviceMndt, True)) Then
            Exit Function
        End If

        ' This runs only after a successful database update; these four calls' results do not
        ' affect the return value.
        Call WriteRalvaVelFile(dIdx, AESKeyStr)
        Call WriteRalvaVelFile(dIdx, "CLS")
        Call AddPSrvFileAtom()
        Call Wait2PSrvFileAtom()
        WriteThekla_AESKey = (True)
    End Function

    ''' <summary>
    ''' Maps a device type code to the dialog type and serial parameter code used in "S_". The GoTo
    ''' statements jump into the bodies of "3F" and "4F", so several codes share one assignment; for
    ''' example, "34" gives "01" and "42", and "4B" gives "FF" and "42". Codes not listed give "02"
    ''' and "1A".
    ''' </summary>
    Private Sub Get_DlgTypAndRS232Para(ByVal DeviceTyp As String, ByRef dlgTyp2 As String, ByRef RS232Para2 As String)

LoopBereich:
        Select Case DeviceTyp '01=V24, 02=F-Bus, 03=K-Bus, 04=X5, 
            Case "11" '3300 2400 1200
                dlgTyp2 = "03"
                RS232Para2 = "1A" 'BAUD_300

            Case "15"
                GoTo casev24
            Case "32"
                GoTo casev24
            Case "34"
                GoTo casev24
            Case "36"
                GoTo casev24
            Case "3C"
                GoTo casev24
            Case "3E"
                GoTo casev24
            Case "3F"
casev24:        '4800 
                dlgTyp2 = "01"
                RS232Para2 = "42" 'BAUD_4800

            Case "22"
                GoTo caseff
            Case "4B"
                GoTo caseff
            Case "4F"
caseff:         dlgTyp2 = "FF"
                RS232Para2 = "42" 'BAUD_4800

            Case "16" 'FBUS.
                dlgTyp2 = "10"
                RS232Para2 = "42" 'BAUD_4800

            Case "18" ' ACSII
                dlgTyp2 = "20"
                RS232Para2 = "A2" '19200

            Case Else
                dlgTyp2 = "02"
                RS232Para2 = "1A" '3300
        End Select

    End Sub

    ''' <summary>
    ''' Returns the PServIP address as hex via IpToString4Hex and PSrvPort as 4 hex characters via
    ''' hex0; callers expect 8 and 4 characters and send the port first.
    ''' </summary>
    Private Sub Get_PSrvPortAndIP(ByRef portHex4 As String, ByRef ipHex8 As String)
        Dim ip As New IP_FCT
        ipHex8 = ip.IpToString4Hex(PServIP)
        ip = Nothing

        portHex4 = ONLINE1.hex0(PSrvPort, 4)

    End Sub

    ''' <summary>
    ''' Builds the 24 hex characters sent with "T_" from the device's row in quadalin.Devices.
    ''' TCP_HostAdresse is resolved through Get_RemoteIP, DX_I1 and DX_I2 are read as integers and
    ''' turned into addresses with LongToIP, and each of the three is appended as 8 hex characters.
    ''' It returns False when the row cannot be read or any conversion raises an error.
    ''' </summary>
    Private Function Get_IPSubnetMaskGateway(ByVal DeviceNr As Integer, ByRef hexIPData24 As String) As Boolean
        Dim Feld As String
        Dim Feld2 As String
        Dim Tabelle As String
        Dim WhereC As String
        Dim DomIP As String
        Dim DomSubnetMask As String
        Dim DomIP_Gateway As String
        Dim xIPa As IP_FCT
        Dim LFDNR As String
        Dim SortStr As String
        Dim xData(,) As String
        Dim Eof1 As Boolean
        Dim ActRow1 As Integer
        Dim ActField1 As Boolean
        Dim Comment As String

        '“DOM-IP“, “WLAN_IP“, “WLAN_IP_Gateway“,
        Tabelle = "quadalin.Devices"
        Feld2 = "TCP_HostAdresse,DX_I1,DX_I2"
        WhereC = "where DeviceNr=" & DeviceNr
        SortStr = vbNullString

        ReDim xData(1, 3)
        ' One row with three fields is read into xData, indexed from 1; a failed read returns
        ' False with hexIPData24 untouched.
        If Not (ReadXRowsXFields(Tabelle, Feld2, WhereC, SortStr, 3, 1, xData, 0, Eof1, ActRow1, ActField1, 0)) Then
            xData = Nothing
            Exit Function
        End If

        ' Any runtime error in the conversions below is logged with the raw host field and returns
        ' False, since the return value is set only after all three groups are built.
        On Error GoTo HostAdresseNotValid

        xIPa = New IP_FCT

        DomIP = xIPa.Get_RemoteIP(xData(1, 1), 0)

        DomSubnetMask = xIPa.LongToIP(CInt(valI(xData(1, 2))))

        DomIP_Gateway = xIPa.LongToIP(CInt(valI(xData(1, 3))))

        hexIPData24 = xIPa.IpToString4Hex(DomIP)
        hexIPData24 = hexIPData24 & xIPa.IpToString4Hex(DomSubnetMask)
        hexIPData24 = hexIPData24 & xIPa.IpToString4Hex(DomIP_Gateway)

        Get_IPSubnetMaskGateway = True

ErrorReturn:
        xIPa = Nothing
        xData = Nothing
        Exit Function

HostAdresseNotValid:
        Comment = ONLINE1.lg(145) & ": " & ONLINE1.lg(252) & " -> " & xData(1, 1)
        onlineF.AddToText(Comment, 12, False, False)
        Resume ErrorReturn
    End Function


    ''' <summary>
    ''' Launches an external program and keeps the UI consistent. A nonzero ScreenMousePointer makes
    ''' a second call beep and return, the pointer is 11 while starting and 0 afterwards, and errors
    ''' are logged instead of raised. When the given form was in the foreground and not minimized,
    ''' the call waits longer and then brings the form back to the front.
    ''' </summary>
    Public Sub StartProgramm(ByVal f As System.Windows.Forms.Form, ByVal xFile As String, ByVal xPara As String, Optional ByVal WithFocus As Boolean = False)
        Dim xwait As Boolean
        Dim AktID As Integer
        Dim Comment As String
        Dim Handel As IntPtr

        If ScreenMousePointer <> 0 Then
            Beep()
            Exit Sub
        End If

        ScreenMousePointer = 11

        ' A minimized form leaves xwait False, so focus is not taken back later.
        If Not (f.WindowState = System.Windows.Forms.FormWindowState.Minimized) Then
            Handel = f.Handle
            xwait = (Handel.ToInt32 = GetForegroundWindow())
        End If

        On Error GoTo StartProgrammErr

        ' The started program takes its own folder from this path, which must therefore use the
        ' system's separator (Mono finds a file by a "\" path, but takes the folder from "/" only).
        xFile = Replace(xFile, "\", System.IO.Path.DirectorySeparatorChar)

        ' With focus, Shell waits up to 2000 ms for the program; without it, Shell returns at once
        ' and the call pauses 400 ms, plus 2000 ms when the form must regain the foreground.
        If WithFocus Then
            ' xFile and xPara are joined without a separator, so xPara must start with a space, as
            ' " /min" does.
            AktID = Shell(xFile & xPara, AppWinStyle.NormalFocus, True, 2000)
        Else
            AktID = Shell(xFile & xPara, AppWinStyle.NormalNoFocus, False)
            ONLINE1.pause(400)
            If (xwait) Then ONLINE1.pause(2000)
        End If

' The error handler resumes here too, so the pointer is reset and focus restored after a failed
' start as well.
StartProgrammExit:
        If (xwait) Then
            Handel = f.Handle
            SetForegroundWindow(Handel.ToInt32)
        End If

        ScreenMousePointer = 0
        Exit Sub

StartProgrammErr:

        Select Case (Err.Number)
            ' Error 53 is the runtime's file-not-found error and gets its own message with
            ' lg(250); every other error is logged with its number and description through
            ' lg(251).
            Case 53
                Comment = using1S(ONLINE1.lg(250), xFile)
                onlineF.AddToText(Comment, 12, False, False)
            Case Else
                Comment = Format2(CStr(Err.Number), Err.Description)
                Comment = using2S(ONLINE1.lg(251), Comment, xFile)
                onlineF.AddToText(Comment, 12, False, False)
        End Select
        Resume StartProgrammExit
    End Sub

    ''' <summary>
    ''' Starts ralvavel.exe once per line number; a window titled "ELS4 PSRV" plus xLineNr means it
    ''' is already running. Without UDP2 devices nothing starts and PServStartSek is reset to 0.
    ''' </summary>
    Public Sub Start_RALVAVEL()
        Dim xPara As String
        Dim hWnd As Integer

        If Udp2DeviceCnt = 0 Then
            PSRVTCP.PServStartSek = 0
            Exit Sub
        End If

        ' The window title checked is "ELS4 PSRV" followed by the line number, with no space.
        xPara = "ELS4 PSRV" & CStr(ONLINE1.xLineNr)

        If FindWindowByEnum(xPara, hWnd, False) Then Exit Sub

        onlineF.AddToText(using1S(ONLINE1.lg(249), xPara) & "...", 9, False, False)

        ' aufrufs-Parameter zusammenbasteln
        xPara = " /min"
        ' Debug mode passes " /debugmode" after " /min".
        If (ONLINE1.DebugOn) Then xPara = xPara & " /debugmode"

        ' Starten des Programms
        StartProgramm(onlineF, ONLINE1.AppDir & "ralvavel.exe", xPara, False)

        ' PServStartSek is set to TagesSekNow right after the launch attempt, even when
        ' StartProgramm only logged an error.
        PSRVTCP.PServStartSek = PSRVTCP.TagesSekNow
    End Sub


End Module
