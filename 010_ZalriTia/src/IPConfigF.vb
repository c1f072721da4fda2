' Configures the IP address, subnet mask and gateway of a DOM NetManager or DOM RF NetManager over
' a serial port or the LAN, and appends a log line for each successful run. The OK handler checks
' the three addresses and identifies the device, either by a serial "V_" query or by a UDP
' broadcast search followed by a broadcast programming frame. It then runs login, IP read,
' optional IP write, two read-only queries and logout through DALBEVIO1.Send_DalbeVio, all driven
' by the shared thekla record. Broadcast frames are built by BuildTheklaCmd and answered in
' wsock_DataArrival1, which talks to the waiting loop only through DeviceFoundCnt, ActionCmd and
' the WaitTimer state. Every step is written to lstInfo, with failures marked so SearchListErrItem
' can scroll to the first one.
Option Explicit On

Imports System.IO
Imports System.IO.Ports

Public Class IPConfigF

    ''' <summary>
    ''' UDP socket used only for the broadcast search and programming steps; its DataArrival and
    ''' xError events feed wsock_DataArrival1 and wsock_xError.
    ''' </summary>
    Private WithEvents wsock As skwsock4.winsock
    Private IPF As IP_FCT
    Private AES As AES128
    ''' <summary>
    ''' Device record filled step by step during one OK run (target addresses, then type, serial,
    ''' version, label and the address the device answered from) and read by every command builder
    ''' and reply check.
    ''' </summary>
    Private thekla As CONSTS.TheklaType
    Private PC_NAME As String
    ''' <summary>
    ''' Local address shown in the TCP log lines; starts as the socket's own address and is replaced
    ''' by the cbLocalIP selection.
    ''' </summary>
    Private LocalHostIP As String
    ''' <summary>
    ''' Letter of the broadcast command in flight ("V" search, "P" program); wsock_DataArrival1
    ''' compares each reply against it and may switch it to "E".
    ''' </summary>
    Private ActionCmd As String
    ''' <summary>
    ''' Busy flag read as a Boolean by the click and closing handlers: any non-zero value (11 while
    ''' OK runs) makes them return at once.
    ''' </summary>
    Private FormMousePtr As Integer
    Private UDP_BroadcastPort As Integer
    ''' <summary>
    ''' Shared with wsock_DataArrival1: counts valid replies during a broadcast wait, and -1 means a
    ''' reply failed a check, which the caller treats as failure.
    ''' </summary>
    Private DeviceFoundCnt As Integer
    ''' <summary>
    ''' Kept in step with cbSolnoRio by its change handler; True selects the RF variant (type "C1",
    ''' broadcast port 19011, device query "G_" with a one-byte buffer).
    ''' </summary>
    Private RFNetManager As Boolean

    ''' <summary>
    ''' Mode 1 stores the start tick and the length; mode 2 returns True once that many milliseconds
    ''' have passed, then restarts from now. The Static variables make a single shared timer, so
    ''' mode 1 from the reply handler also changes what the broadcast loops are waiting for. When
    ''' not yet elapsed, Nothing converts to False.
    ''' </summary>
    Private Function WaitTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static TimeVal As Integer
        Static TimeDif As Integer
        Dim n As Integer
        Select Case mode
            Case 1               'Start Time
                TimeVal = FUNCTIONS.Get_TickCount
                TimeDif = msec
            Case 2               'Check End
                n = FUNCTIONS.Get_TickCount
                ' A start tick larger than the current one means the tick counter wrapped, so the
                ' wait is treated as over rather than hanging.
                If TimeVal > n OrElse n - TimeVal >= TimeDif Then
                    TimeVal = n
                    Return True
                End If
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' Only 0, 11 and 13 are accepted; any other value raises error 5. Setting 0 at the end of a
    ''' run is what clears the busy flag.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            Return FormMousePtr
        End Get
        Set(ByVal msg_value As Integer)
            FormMousePtr = msg_value
            Select Case FormMousePtr
                Case 0 : Me.Cursor = Cursors.Default
                Case 11 : Me.Cursor = Cursors.WaitCursor
                Case 13 : Me.Cursor = Cursors.AppStarting
                Case Else : Err.Raise(5)
            End Select
        End Set
    End Property

#Region " AddListItem "
    Public Delegate Sub AddListCallback(ByVal s As String, ByVal IsErrMsg As Boolean)
    ''' <summary>
    ''' Reply events can arrive off the UI thread, so the call re-enters itself through Invoke
    ''' before touching the list. New items are selected so the list scrolls to the latest line;
    ''' ItemData 1 marks an error line.
    ''' </summary>
    Private Sub AddList(ByVal s As String, Optional ByVal IsErrMsg As Boolean = False)
        If Me.lstInfo.InvokeRequired Then
            Dim d As New AddListCallback(AddressOf AddList)
            Me.Invoke(d, New Object() {s, IsErrMsg})
        Else
            lstInfo.AddItem(s)
            lstInfo.ListIndex = lstInfo.ListCount - 1
            If IsErrMsg Then lstInfo.ItemData(lstInfo.ListIndex) = 1
        End If
    End Sub
    Public Delegate Sub AddListFoundCallback(ByVal s As String)
    ''' <summary>
    ''' Stores one raw search reply per found device; SelectTheklaDevice parses these strings by
    ''' fixed positions.
    ''' </summary>
    Private Sub AddListFound(ByVal s As String)
        If Me.lstFound.InvokeRequired Then
            Dim d As New AddListFoundCallback(AddressOf AddListFound)
            Me.Invoke(d, New Object() {s})
        Else
            lstFound.AddItem(s)
        End If
    End Sub
    ''' <summary>
    ''' Selects the first item marked as an error so it scrolls into view after a run; the short
    ''' pause lets the list finish updating first. With no error items nothing changes.
    ''' </summary>
    Private Sub SearchListErrItem()
        For i As Integer = 0 To lstInfo.ListCount - 1
            If lstInfo.ItemData(i) <> 0 Then
                FUNCTIONS.Pause(200)
                lstInfo.ListIndex = i
                Exit For
            End If
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Only type "C1" changes the text, replacing the plain device name with the RF name; "C0" and
    ''' any other type return the text unchanged. The search is case-insensitive.
    ''' </summary>
    Private Function RenameIfRFNetManager(ByVal DeviceTyp As String, ByVal txt As String) As String
        Select Case DeviceTyp
            Case "C0"
                Return txt
            Case "C1"
                If InStr(1, txt, "DOM NetManager", CompareMethod.Text) > 0 Then
                    Return Replace(txt, "DOM NetManager", "DOM RF NetManager")
                End If
                Return txt
        End Select
        Return txt
    End Function

    ''' <summary>
    ''' Fills the shared selectF dialog with one row per lstFound entry and lets the user pick one
    ''' device. After an OK and a Yes in the confirmation box, the row's type, serial, version,
    ''' label and reply address are copied into thekla and True is returned; a cancel or a No
    ''' returns False and leaves thekla as it was.
    ''' </summary>
    Private Function SelectTheklaDevice() As Boolean
        Dim res As DialogResult
        Dim i, ii As Integer
        Dim Item As ListViewItem
        ' Column widths in pixels for the six columns, which together fit the 480-pixel dialog
        ' width set below.
        Const col1 = 90
        Const col2 = 28
        Const col3 = 62
        Const col4 = 40
        Const col5 = 80
        Const col6 = 94

        With selectF
            .Text = RenameIfRFNetManager(thekla.Typ.Value, LOAD_LG.LG(1))
            Dim s As String = LOAD_LG.LG(2)
            s = FUNCTIONS.Format2(s, LOAD_LG.LG(3) & "!")
            .lblSelect.Text = s
            .lvSelect.Clear(True)
            With .lvSelect
                .ColumnHeaders.Add(LOAD_LG.LG(4), col1)
                .ColumnHeaders.Add(LOAD_LG.LG(5), col2)
                .ColumnHeaders.Add(LOAD_LG.LG(6), col3)
                .ColumnHeaders.Add(LOAD_LG.LG(7), col4)
                .ColumnHeaders.Add(LOAD_LG.LG(3), col5)
                .ColumnHeaders.Add(LOAD_LG.LG(8), col6)
                .MultiSelect = False
            End With
        End With

        Dim WasFound As Boolean
        Dim Typ, Nr, Ver, LNo, IpAddr As String
        For i = 0 To lstFound.Items.Count - 1
            Dim s As String = lstFound.List(i)
            'xxYYYYxxxx.........
            '1111222233334444..5
            Typ = Mid$(s, 1, 2)
            ' Each entry is the search reply payload without its command byte, followed by the
            ' sender's address: 2 type, 8 serial, 4 version and 22 label hex digits make 36
            ' characters, so the address starts at position 37.
            Nr = Mid$(s, 3, 8)
            Ver = Mid$(s, 11, 4)
            LNo = FUNCTIONS.Hex2StringToString(Mid$(s, 15, 22))
            IpAddr = Mid$(s, 37)

            With selectF.lvSelect
                Dim txt As String = RenameIfRFNetManager(thekla.Typ.Value, "DOM NetManager")
                ' Every row shows the same device name; Index of the item just added addresses its
                ' sub-items, whose columns 1 to 5 hold the parsed fields.
                Item = .ListItems.Add(txt, 2) : ii = Item.Index 'Find Last
                .xSubItems(ii, 1) = Typ
                .xSubItems(ii, 2) = Nr
                .xSubItems(ii, 3) = Ver
                .xSubItems(ii, 4) = LNo
                .xSubItems(ii, 5) = IpAddr
            End With

        Next

        selectF.Width = 480
        FUNCTIONS.CenterForm(selectF)
        res = selectF.ShowDialog()
        FUNCTIONS.DoEvents(False)
        ' SubItems(1) to (5) follow the column order used when filling the rows, so the
        ' index-to-field mapping here must match the fill loop.
        If res = DialogResult.OK Then
            'Replace data found from Server
            Item = selectF.lvSelect.SelectedItem
            Dim s As String = Item.Text & ": " & _
                              FUNCTIONS.Format2(Item.SubItems(1).Text & "." & Item.SubItems(2).Text, _
                                      Item.SubItems(4).Text)
            If FUNCTIONS.MsgBox1(FUNCTIONS.using1S(LOAD_LG.LG(9), s), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes Then
                thekla.Typ.Value = Item.SubItems(1).Text
                thekla.SerienNr.Value = Item.SubItems(2).Text
                thekla.Version.Value = Item.SubItems(3).Text
                thekla.LabelNr = Item.SubItems(4).Text
                ' IP_AddrNM is the address the device answered from; the caller compares it with
                ' IP_Addr to decide whether programming is needed.
                thekla.IP_AddrNM = Item.SubItems(5).Text
                WasFound = True
            End If
        End If
        selectF.Unload()
        Return WasFound
    End Function

    ''' <summary>
    ''' Builds one UDP frame: the command letter as a hex byte, then the hex parameter string,
    ''' padded with "00" to whole 15-byte blocks (at most two, as the comment notes), each block
    ''' prefixed by a length byte and AES-encrypted to 16 bytes. A 16-bit CRC over the encrypted
    ''' bytes is appended, and the frame is wrapped in STX and ETX.
    ''' </summary>
    Private Function BuildTheklaCmd(ByVal para As String) As String       'Create one (or max 2) Command Packages
        ' Example: ActionCmd "V" has character code 86, so the text begins "56"; with no
        ' parameters it is one data byte and is padded to 30 hex digits.
        Dim cmd As String = hex0(Asc(ActionCmd), 2) & para  'Real CMD -> Verify (Answer?)

        ' Number of real data bytes before padding; it decides the length byte of the last block.
        Dim DataCnt As Integer = Len(cmd) \ 2
        Do Until Len(cmd) Mod 30 = 0
            cmd = cmd & "00"
        Loop

        '-------------------------

        Dim AESBuf As String = AES(False) 'Send Data
        ' One 16-byte block: byte 0 is the length code, bytes 1 to 15 are command data.
        Dim header(15) As Byte

        Dim out As String = "" : Dim Len1, Len2, i, j, n As Integer : Dim CMD_CrcSum As Short : Dim xH As Integer
        Len1 = Len(cmd) : n = Len1 \ 30 : xH = 0 : CMD_CrcSum = 0 : Dim ii As Integer = 1
        ' Length codes: a block that is not the last gets 15; the last gets 16 plus its own
        ' data-byte count, so the high nibble marks the last block and the low nibble holds the
        ' count. Example "P": 1 command byte, 1 type byte, 4 serial bytes and three 4-byte
        ' addresses make 18 bytes, so two blocks are coded 15 and 16+3=19. wsock_DataArrival1
        ' checks replies with the same rule.
        For i = 1 To n                                              'Create CMD-TXT/HEX-Packages (max 2 @ 30byte), all Packages are encrypted (16byte)
            xH = xH + 1
            If xH = n Then
                Len2 = 16 + DataCnt
            Else
                Len2 = 15
                DataCnt = DataCnt - 15
            End If
            header(0) = Len2
            For j = 1 To 15                                         'First add cmd
                header(j) = FUNCTIONS.valHexStrB(Mid$(cmd, ii, 2)) : ii = ii + 2
            Next

            ' The block is encrypted in place, so the bytes copied to the output and fed to the
            ' CRC below are the encrypted ones.
            AES.Encrypt4(header, AESBuf, 10)
            For j = 0 To 15
                out = out & Chr(header(j))
                CMD_CrcSum = CONSTS.M16C_crc16(header(j), CMD_CrcSum)           '16xCRCsum (Word)
            Next
        Next

        'Out : STX(02) LenTxt(03)..LenTxt+2(n)
        'CRC  : LBC(m) HBC(m+1) (LenTxt..LBC)

        cmd = hex0(CMD_CrcSum, 4)
        ' The first two hex digits of the sum are its high byte and the last two its low byte; the
        ' frame below sends the low byte first and then the high byte, the same order
        ' wsock_DataArrival1 reads.
        Dim LBC_crc As Byte = valHexStrB(Mid$(cmd, 1, 2))
        Dim HBC_crc As Byte = valHexStrB(Mid$(cmd, 3, 2))

        ' The length byte counts the encrypted blocks plus the two CRC bytes, e.g. 16+2=18 for one
        ' block; with STX, the length byte and ETX the whole frame is 21 bytes, i.e. the length
        ' byte plus 3.
        cmd = Chr(2) & Chr((xH * 16) + 2)
        cmd = cmd & out & Chr(HBC_crc) & Chr(LBC_crc) & Chr(3)
        BuildTheklaCmd = cmd
    End Function

    ''' <summary>
    ''' Two-phase broadcast. A "V" frame is broadcast and replies are collected for four seconds.
    ''' The user picks a device. If it already answers on the target address, nothing more is sent;
    ''' otherwise a "P" frame carrying type, serial, address, mask and gateway is broadcast and its
    ''' confirmation awaited. Returns True only if the device was already on the target address or
    ''' the program reply arrived; DeviceFoundCnt -1 from the reply handler, no device, a cancelled
    ''' choice or a runtime error all end with False and a closed socket.
    ''' </summary>
    Private Function SetThekla_IPAddrByBroadcast() As Boolean
        lstFound.Items.Clear()
        On Error GoTo L2

        '-----------------------------------------------
        Dim s As String
        ' The socket is set to UDP and aimed at the limited broadcast address on the port chosen
        ' by cmdOk_Click (19001 or 19011).
        wsock.Protocol = System.Net.Sockets.ProtocolType.Udp
        wsock.RemoteHost = "255.255.255.255"
        wsock.RemotePort = UDP_BroadcastPort
        ' LocalHostIP2 is only non-empty when more than one local interface exists (see
        ' cbLocalIP_SelectedIndexChanged); otherwise the socket binds without a specific address.
        Dim LocalIP As String = DALBEVIO1.xSock1.LocalHostIP2
        If LocalIP = "" Then
            wsock.Bind(wsock.LocalPort, "")
        Else
            wsock.Bind(wsock.LocalPort, LocalIP)
        End If
        DeviceFoundCnt = 0  'Init Variables
        ActionCmd = "V"
        Dim Cmds As String = BuildTheklaCmd("")   'Action=Virgin
        ' The timer must be started before sending so the four-second window includes the earliest
        ' replies.
        WaitTimer(4000, 1)
        wsock.SendData(Cmds)
        AddList(wsock.LocalIP & " -> 255.255.255.255:" & wsock.RemotePort & " - (Broadcast: Virgin ?)")
        ' DoEvents lets the socket raise DataArrival during the wait; each valid "V" reply adds an
        ' lstFound entry and bumps DeviceFoundCnt.
        Do
            If WaitTimer(0, 2) Then Exit Do
            FUNCTIONS.DoEvents(True)
        Loop
        wsock.xClose()
        If DeviceFoundCnt = -1 Then GoTo L1

        If DeviceFoundCnt = 0 Then 'None was found
            s = LOAD_LG.LG(10)
            s = RenameIfRFNetManager(thekla.Typ.Value, s)
            AddList(s)
            AddList(StringS("-", 150))
        Else 'Devices was found
            If SelectTheklaDevice() = False Then GoTo L1 'No device found by user selected
            DeviceFoundCnt = 1

            ' Target address equals the address the device answered from, so there is nothing to
            ' program and the run continues as a success.
            If thekla.IP_AddrNM = thekla.IP_Addr Then
                Cmds = thekla.IP_Addr : Dim s1 As String = thekla.Typ.Value & "." & thekla.SerienNr.Value
                s = using2S(LOAD_LG.LG(11), Cmds, s1)
                s = RenameIfRFNetManager(thekla.Typ.Value, s)
                AddList(s)
                AddList(StringS("-", 150))
                SetThekla_IPAddrByBroadcast = True
                GoTo L1
            End If

            ' From here DeviceFoundCnt starts at 1; a valid "P" reply raises it to 2 and also
            ' shortens the wait to its next check.
            ActionCmd = "P"
            Cmds = thekla.Typ.Value & thekla.SerienNr.Value
            Cmds = Cmds & IPF.IpToString4Hex(thekla.IP_Addr) & IPF.IpToString4Hex(thekla.IP_Mask) & IPF.IpToString4Hex(thekla.IP_Gate)
            Cmds = BuildTheklaCmd(Cmds)

            WaitTimer(4000, 1)
            wsock.RemoteHost = "255.255.255.255"
            wsock.RemotePort = UDP_BroadcastPort
            ' The socket was closed after the search, so it is bound again to the same local address.
            wsock.Bind(wsock.LocalPort, LocalIP)
            wsock.SendData(Cmds) 'Action=Program
            Dim tekst As String = "(Broadcast: Set NetManager IP data)"
            AddList(wsock.LocalIP & " -> 255.255.255.255:" & wsock.RemotePort & " - " & tekst)
            Do
                If WaitTimer(0, 2) Then Exit Do
                FUNCTIONS.DoEvents(True)
            Loop
            wsock.xClose()
            If DeviceFoundCnt = -1 Then GoTo L1

            ' Still 1 means no confirming reply arrived within four seconds.
            If DeviceFoundCnt = 1 Then
                Cmds = thekla.Typ.Value & "." & thekla.SerienNr.Value
                s = using1S(LOAD_LG.LG(12), Cmds)
                s = RenameIfRFNetManager(thekla.Typ.Value, s)
                AddList(s)
                AddList(StringS("-", 150))
            Else
                SetThekla_IPAddrByBroadcast = True
            End If
        End If
        '-----------------------------------------------

L1:     wsock.xClose()
        ' Cleared so late replies after this function no longer match a command.
        ActionCmd = ""

        Exit Function
' Runtime errors are shown and routed through the same close path, so the function returns False.
L2:     FUNCTIONS.Display_ErrMsg(Err, Me.Name, "SetThekla_IPAddrByBroadcast", "", False)
        Resume L1
        Resume Next
    End Function

    ''' <summary>
    ''' Serial-port identification: sends "V_" with type "C0" or "C1" (from RFNetManager) and serial
    ''' "FFFFFFFF", expects 36 hex characters (2 type, 8 serial, 4 version, 22 label) and stores
    ''' them in thekla. It also moves cbSolnoRio to the type the device reports. Returns False after
    ''' logging on send failure, wrong reply length or a runtime error.
    ''' </summary>
    Private Function GetThekla_TypSNrVersionByRS232() As Boolean
        Dim out As String = ""
        Dim s1, s As String
        On Error GoTo L1
        s1 = LOAD_LG.LG(13) & DALBEVIO1.xComm1.CommPort & " - "
        s1 = s1 & "(Virgin ?)"
        AddList(s1)

        'Init EPROM
        s = "V_"                             'Get: EPROM Read Command

        Dim typ As String
        If RFNetManager Then
            typ = "C1"
        Else
            typ = "C0"
        End If
        ' A failed send with reply text logs that text; a failed send with no reply text logs the
        ' no-answer message and beeps.
        If DALBEVIO1.Send_DalbeVio("", "", typ, "FFFFFFFF", thekla.Description, s, out) = False Then
            If out <> "" Then
                AddList(out, True)
                AddList(StringS("-", 150))
                Exit Function
            Else
                s = LOAD_LG.LG(14)
                s = RenameIfRFNetManager(thekla.Typ.Value, s)
                AddList(s, True)
                AddList(StringS("-", 150))
                BeepZ()
                Exit Function
            End If
        End If
        If Len(out) <> 2 + 8 + 4 + 22 Then
            AddList(Format2(LOAD_LG.LG(15), out), True)
            AddList(StringS("-", 150))
            BeepZ()
            Exit Function
        End If
        thekla.Typ.Value = Mid$(out, 1, 2)
        thekla.SerienNr.Value = Mid$(out, 3, 8)
        thekla.Version.Value = Mid$(out, 11, 4)
        ' The label is the 22 hex digits from position 15, turned into text by Hex2StringToString.
        thekla.LabelNr = Hex2StringToString(Mid$(out, 15))

        s1 = using2S(LOAD_LG.LG(16), thekla.Typ.Value, thekla.SerienNr.Value)
        s1 = RenameIfRFNetManager(thekla.Typ.Value, s1)
        ' Version shown as V plus two decimal bytes, e.g. version hex "0105" gives "V1.5".
        Dim s2 As String = "V" & valHexStrB(Mid$(thekla.Version.Value, 1, 2)) & "." & valHexStrB(Mid$(thekla.Version.Value, 3, 2))
        s1 = s1 & " - " & s2
        s2 = LOAD_LG.LG(3) & ": " & thekla.LabelNr
        s1 = s1 & " - " & s2
        AddList(s1)
        AddList(StringS("-", 150))
        ' When the device type disagrees with the combo box, the index is changed; its change
        ' handler then updates RFNetManager, which later decides between the RF and plain device
        ' queries.
        Select Case thekla.Typ.Value
            Case "C0"
                If RFNetManager Then
                    cbSolnoRio.SelectedIndex = 0
                    FUNCTIONS.DoEvents(False)
                End If
            Case "C1"
                If RFNetManager = False Then
                    cbSolnoRio.SelectedIndex = 1
                    FUNCTIONS.DoEvents(False)
                End If
        End Select

        GetThekla_TypSNrVersionByRS232 = True

L0:     Exit Function
' Errors are reported and the function leaves through L0, returning False.
L1:     FUNCTIONS.Display_ErrMsg(Err, "DALBEVIO1", "GetThekla_TypSNrVersionByRS232", "", False)
        Resume L0
    End Function

    ''' <summary>
    ''' Returns True only for the exact busy reply text, counting it in the caller's BusyCnt; once
    ''' the count passes 3 the user is told once with a message box. Any other text returns False.
    ''' </summary>
    Private Function CheckTheklaBusy(ByVal TheklaTyp As String, ByVal retinfo As String, ByRef BusyCnt As Integer) As Boolean
        If retinfo = "Error message: <BSY> received.!" Then
            BusyCnt = BusyCnt + 1
            If BusyCnt > 3 Then
                Dim txt As String = RenameIfRFNetManager(TheklaTyp, LOAD_LG.LG(17)) + vbCrLf
                txt = txt & LOAD_LG.LG(18) + vbCrLf + vbCrLf
                txt = txt & LOAD_LG.LG(19)
                MsgBox1(txt, MsgBoxStyle.Information, "")
            End If
            CheckTheklaBusy = True
        End If
    End Function
    ''' <summary>
    ''' Sends the login command "I_" over the serial port or to the device's new address on TCP port
    ''' 19000. Busy replies are retried after one second, and the fourth busy reply gives up.
    ''' Success requires the reply to equal type plus serial, e.g. "C0" and "12345678" must come
    ''' back as "C012345678".
    ''' </summary>
    Private Function SendThekla_LoginCmd() As Boolean
        Dim ret As String = ""
        Dim txt, out As String
        Dim BusyCnt As Integer
        Dim s As String
        Do
            ' In serial mode host and port are empty strings, so Send_DalbeVio is given no network
            ' target; in LAN mode the port is the text "19000".
            If DALBEVIO1.IsRS232IPConfig Then 'COMM
                txt = LOAD_LG.LG(13) & DALBEVIO1.xComm1.CommPort & " - "
                txt = txt & "(Login)"
                out = ""
                s = ""
            Else 'WSOCK
                txt = LocalHostIP & " -> " & thekla.IP_Addr & ":" & 19000 & " - "
                txt = txt & "(TCP: Login)"
                out = thekla.IP_Addr
                s = 19000
            End If
            AddList(txt)

            If DALBEVIO1.Send_DalbeVio(out, s, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, _
                                   "I_", ret) = False Then        'Login: Thekla.Description !!!
                If ret <> "" Then
                    AddList(ret)
                    AddList(StringS("-", 150))
                    If CheckTheklaBusy(thekla.Typ.Value, ret, BusyCnt) Then
                        If BusyCnt > 3 Then Exit Function
                        FUNCTIONS.Pause(1000)
                        Continue Do
                    Else
                        Exit Function
                    End If
                Else
                    ' False with no reply text is a timeout; nothing further is logged here.
                    Exit Function 'Timeout
                End If
            End If
            Exit Do 'No Error
        Loop

        If ret <> thekla.Typ.Value & thekla.SerienNr.Value Then
            s = Format2(LOAD_LG.LG(15), ret)
            AddList(s, True)
            s = "(" & LOAD_LG.LG(21) & " = " & thekla.Typ.Value & thekla.SerienNr.Value & ")"
            AddList(s)
        Else
            AddList(LOAD_LG.LG(22) & " -> " & LOAD_LG.LG(21))
            AddList(StringS("-", 150))
            SendThekla_LoginCmd = True
        End If
    End Function
    ''' <summary>
    ''' Logout sends "O_" with a one-byte buffer: "01" when SaveConfig is True (CInt(True) is -1,
    ''' Abs gives 1), "00" otherwise. The reply must echo type, serial and that byte.
    ''' </summary>
    Private Function SendThekla_LogoutCmd(ByVal SaveConfig As Boolean) As Boolean
        Dim ret As String = ""
        Dim txt, out As String
        Dim s As String

        If DALBEVIO1.IsRS232IPConfig Then 'COMM
            txt = LOAD_LG.LG(13) & DALBEVIO1.xComm1.CommPort & " - "
            txt = txt & using1I("(Logout(#))", Math.Abs(CInt(SaveConfig)))
            out = ""
            s = ""
        Else 'WSOCK
            txt = LocalHostIP & " -> " & thekla.IP_Addr & ":" & 19000 & " - "
            txt = txt & using1I("(TCP: Logout(#))", Math.Abs(CInt(SaveConfig)))
            out = thekla.IP_Addr
            s = 19000
        End If
        AddList(txt)

        Dim EpromData As String = hex0(Math.Abs(CInt(SaveConfig)), 2)
        ' The first argument is the buffer length in bytes and matches the one hex byte set next;
        ' the buffer must be set before Send_DalbeVio, which uses it.
        DALBEVIO1.dalbevio.Set_EpromAddr(1, -1)
        DALBEVIO1.dalbevio.Set_EpromHexBuf(EpromData)
        If DALBEVIO1.Send_DalbeVio(out, s, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, _
                                    "O_", ret) = False Then
            If ret <> "" Then
                AddList(ret, True)
                AddList(StringS("-", 150))
            End If
            Exit Function
        End If

        s = thekla.Typ.Value & thekla.SerienNr.Value & EpromData 'Check rec Data
        If ret <> s Then
            ret = Format2(LOAD_LG.LG(15), ret)
            AddList(ret, True)
            s = "(" & LOAD_LG.LG(21) & " = " & s & ")"
            AddList(s)
            Exit Function
        End If

        '---------------
        s = "Logout"
        AddList(s & " -> " & LOAD_LG.LG(21))
        AddList(StringS("-", 150))
        SendThekla_LogoutCmd = True
        '---------------
    End Function
    ''' <summary>
    ''' Reads the current address, mask and gateway with "H_". The reply must be 34 hex characters:
    ''' 10 for type plus serial and three 8-digit addresses. NewDataRequired is set when any of the
    ''' three differs from thekla's targets. With CheckEqual a difference is a failure; without it
    ''' the values are just shown and True is returned, so the caller can write the new data.
    ''' </summary>
    Private Function SendThekla_GetIPParaCmd(ByVal CheckEqual As Boolean, ByRef NewDataRequired As Boolean) As Boolean
        Dim ret As String = ""
        Dim txt, out As String
        Dim s As String
        NewDataRequired = False
        If DALBEVIO1.IsRS232IPConfig Then 'COMM
            txt = LOAD_LG.LG(13) & DALBEVIO1.xComm1.CommPort & " - "
            txt = txt & "(Get NetManager IP data)"
            out = ""
            s = ""
        Else 'WSOCK
            txt = LocalHostIP & " -> " & thekla.IP_Addr & ":" & 19000 & " - "
            txt = txt & "(TCP: Get NetManager IP data)"
            out = thekla.IP_Addr
            s = 19000
        End If
        AddList(txt)

        If DALBEVIO1.Send_DalbeVio(out, s, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, _
                                    "H_", ret) = False Then 'Get: EPROM14 Readcommand
            If ret <> "" Then
                AddList(ret, True)
                AddList(StringS("-", 150))
            End If
            Exit Function
        End If
        If ret.Length <> 34 Then 'Check received Cmd / Data
            s = Format2(LOAD_LG.LG(15), ret)
            AddList(s, True)
            Exit Function
        End If
        s = thekla.Typ.Value & thekla.SerienNr.Value
        Dim s1 As String = Mid$(ret, 1, 10)
        ' The first 10 characters must be this device's type and serial; a reply from another unit
        ' is rejected.
        If s1 <> s Then
            s = Format2(LOAD_LG.LG(15), ret)
            AddList(s, True)
            s = "(" & LOAD_LG.LG(21) & " = " & thekla.Typ.Value & thekla.SerienNr.Value & "..........)"
            AddList(s)
            Exit Function
        End If
        'from here is data identical from the selected module
        Dim st_ip, st_mask, st_gate As String
        Dim ip_hex As String
        Dim laddr As Integer

        Dim ipConv As New IP_FCT
        ip_hex = Mid$(ret, 11, 8)
        laddr = valHexStrI(ip_hex)
        st_ip = ipConv.LongToIP(laddr)

        ip_hex = Mid$(ret, 19, 8)
        laddr = valHexStrI(ip_hex)
        st_mask = ipConv.LongToIP(laddr)

        ip_hex = Mid$(ret, 27, 8)
        laddr = valHexStrI(ip_hex)
        st_gate = ipConv.LongToIP(laddr)
        ipConv = Nothing

        ' All three match: skip the mismatch handling with NewDataRequired still False.
        If st_ip = thekla.IP_Addr AndAlso st_mask = thekla.IP_Mask AndAlso st_gate = thekla.IP_Gate Then
            GoTo L3
        End If

        NewDataRequired = True
        If CheckEqual Then
            s = st_ip & ", " & st_mask & ", " & st_gate
            s = Format2(LOAD_LG.LG(15), s)
            AddList(s, True)
            s = thekla.IP_Addr & ", " & thekla.IP_Mask & ", " & thekla.IP_Gate
            s = "(" & LOAD_LG.LG(21) & " = " & s & ")"
            AddList(s, True)
            Exit Function
        End If
L3:     s = ">>>>: " & st_ip & ", " & st_mask & ", " & st_gate
        AddList(s)
        ' The confirmation line is only logged when the read values already match the targets.
        If CheckEqual OrElse NewDataRequired = False Then
            s = LOAD_LG.LG(8) & ", " & LOAD_LG.LG(23) & ", " & LOAD_LG.LG(24) & " -> " & LOAD_LG.LG(21)
            AddList(s)
        End If
        s = StringS("-", 150)
        AddList(s)
        SendThekla_GetIPParaCmd = True
    End Function
    ''' <summary>
    ''' Writes the target address, mask and gateway with "T_". The buffer holds all three as hex,
    ''' its byte count is half its hex length, and the reply must echo type, serial and the same hex
    ''' data exactly.
    ''' </summary>
    Private Function SendThekla_SetIPParaCmd() As Boolean
        Dim ret As String = ""
        Dim txt, out As String
        Dim s As String

        If DALBEVIO1.IsRS232IPConfig Then 'COMM
            txt = LOAD_LG.LG(13) & DALBEVIO1.xComm1.CommPort & " - "
            txt = txt & "(Set NetManager IP data)"
            out = ""
            s = ""
        Else 'WSOCK
            txt = LocalHostIP & " -> " & thekla.IP_Addr & ":" & 19000 & " - "
            txt = txt & "(TCP: Set NetManager IP data)"
            out = thekla.IP_Addr
            s = 19000
        End If
        AddList(txt)

        Dim EpromData As String = IPF.IpToString4Hex(thekla.IP_Addr) & IPF.IpToString4Hex(thekla.IP_Mask) & IPF.IpToString4Hex(thekla.IP_Gate)
        DALBEVIO1.dalbevio.Set_EpromAddr(Len(EpromData) \ 2, -1)
        DALBEVIO1.dalbevio.Set_EpromHexBuf(EpromData)
        If DALBEVIO1.Send_DalbeVio(out, s, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, _
                                    "T_", ret) = False Then
            If ret <> "" Then
                AddList(ret, True)
                AddList(StringS("-", 150))
            End If
            Exit Function
        End If

        s = thekla.Typ.Value & thekla.SerienNr.Value & EpromData  'Check rec Data
        If ret <> s Then
            AddList(Format2(LOAD_LG.LG(15), ret), True)
            AddList("(" & LOAD_LG.LG(21) & " = " & thekla.Typ.Value & thekla.SerienNr.Value & EpromData & ")")
            AddList(StringS("-", 150))
            BeepZ()
            Exit Function
        End If

        '---------------
        Dim s1 As String = using1S(LOAD_LG.LG(25), thekla.IP_Addr)
        Dim s2 As String = LOAD_LG.LG(23) & "=" & thekla.IP_Mask
        Dim s3 As String = LOAD_LG.LG(24) & "=" & thekla.IP_Gate
        s = s1 & " / " & s2 & " / " & s3
        AddList(s & " -> " & LOAD_LG.LG(21))
        AddList(StringS("-", 150))
        SendThekla_SetIPParaCmd = True
        '---------------
    End Function
    ''' <summary>
    ''' Reads "R_" and shows a port and address from the reply. At least 22 hex characters are
    ''' needed: 10 identity, 4 port, 8 address. Example: port digits "0050" give port 80.
    ''' </summary>
    Private Function SendThekla_GetPSrvIPParaCmd() As Boolean
        Dim laddr, port As Integer
        Dim ret As String = ""
        Dim txt, out As String
        Dim s As String

        If DALBEVIO1.IsRS232IPConfig Then 'COMM
            txt = LOAD_LG.LG(13) & DALBEVIO1.xComm1.CommPort & " - "
            txt = txt & "(Get <ELS4 PSRV> IP data)"
            out = ""
            s = ""
        Else 'WSOCK
            txt = LocalHostIP & " -> " & thekla.IP_Addr & ":" & 19000 & " - "
            txt = txt & "(TCP: Get <ELS4 PSRV> IP data)"
            out = thekla.IP_Addr
            s = 19000
        End If
        AddList(txt)

        If DALBEVIO1.Send_DalbeVio(out, s, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, _
                                    "R_", ret) = False Then
            If ret <> "" Then
                AddList(ret, True)
                AddList(StringS("-", 150))
            End If
            Exit Function
        End If
        If ret.Length < 2 + 8 + 4 + 8 Then 'Check tkCmd / Data
            s = Format2(LOAD_LG.LG(15), ret)
            AddList(s, True)
            Exit Function
        End If
        Dim s1 As String = thekla.Typ.Value & thekla.SerienNr.Value
        If Mid$(ret, 1, 10) <> s1 Then
            s = Format2(LOAD_LG.LG(15), ret)
            AddList(s, True)
            s = "(" & LOAD_LG.LG(21) & " = " & thekla.Typ.Value & thekla.SerienNr.Value & "..........)"
            AddList(s)
            Exit Function
        End If

        Dim hex_data, IpStr As String
        hex_data = Mid$(ret, 11, 4)
        ' Characters 11 to 14 hold the port and 15 to 22 the address; anything after position 22
        ' is ignored.
        port = valHexStrI(hex_data)
        hex_data = Mid$(ret, 15, 8)
        laddr = valHexStrI(hex_data)
        IpStr = IPF.LongToIP(laddr)
        s = ">>>>: " & IpStr & ":" & port
        AddList(s)
        s = StringS("-", 150)
        AddList(s)
        SendThekla_GetPSrvIPParaCmd = True
    End Function
    ''' <summary>
    ''' RF-variant device query: sends "G_" with a one-byte buffer "01" and expects exactly 22 hex
    ''' characters. The two digits after the identity are skipped; the next two are shown as a
    ''' number and the last eight as a label.
    ''' </summary>
    Private Function SendThekla_GetProDeviceCmd() As Boolean
        Dim ret As String = ""
        Dim txt, out As String
        Dim s As String

        If DALBEVIO1.IsRS232IPConfig Then 'COMM
            txt = LOAD_LG.LG(13) & DALBEVIO1.xComm1.CommPort & " - "
            txt = txt & "(Get device data)"
            out = ""
            s = ""
        Else 'WSOCK
            txt = LocalHostIP & " -> " & thekla.IP_Addr & ":" & 19000 & " - "
            txt = txt & "(TCP: Get device data)"
            out = thekla.IP_Addr
            s = 19000
        End If
        AddList(txt)

        Dim EpromData As String = hex0(1, 2)
        DALBEVIO1.dalbevio.Set_EpromAddr(1, -1)
        DALBEVIO1.dalbevio.Set_EpromHexBuf(EpromData)
        If DALBEVIO1.Send_DalbeVio(out, s, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, _
                                    "G_", ret) = False Then
            If ret <> "" Then
                AddList(ret, True)
                AddList(StringS("-", 150))
            End If
            Exit Function
        End If
        If ret.Length <> 2 + 8 + 2 + 2 + 8 Then 'Check tkCmd / Data
            s = Format2(LOAD_LG.LG(15), ret)
            AddList(s, True)
            Exit Function
        End If
        Dim s1 As String = thekla.Typ.Value & thekla.SerienNr.Value
        If Mid$(ret, 1, 10) <> s1 Then
            s = Format2(LOAD_LG.LG(15), ret)
            AddList(s, True)
            s = "(" & LOAD_LG.LG(21) & " = " & thekla.Typ.Value & thekla.SerienNr.Value & "..........)"
            AddList(s)
            Exit Function
        End If

        Dim ProNr As String = Mid$(ret, 1 + 12, 2)
        Dim Label As String = Mid$(ret, 1 + 14, 8)
        s = ">>>>: " & ProNr & "." & Label
        AddList(s)
        s = StringS("-", 150)
        AddList(s)
        SendThekla_GetProDeviceCmd = True
    End Function
    ''' <summary>
    ''' Plain-variant device query: sends "G_" with an empty buffer (length 0) and expects exactly
    ''' 24 hex characters: identity, 2-digit number, 8-digit label, then two 2-digit fields shown
    ''' joined in brackets.
    ''' </summary>
    Private Function SendThekla_GetDeviceCmd() As Boolean
        Dim ret As String = ""
        Dim txt, out As String
        Dim s As String

        If DALBEVIO1.IsRS232IPConfig Then 'COMM
            txt = LOAD_LG.LG(13) & DALBEVIO1.xComm1.CommPort & " - "
            txt = txt & "(Get device data)"
            out = ""
            s = ""
        Else 'WSOCK
            txt = LocalHostIP & " -> " & thekla.IP_Addr & ":" & 19000 & " - "
            txt = txt & "(TCP: Get device data)"
            out = thekla.IP_Addr
            s = 19000
        End If
        AddList(txt)

        'Init EPROM
        DALBEVIO1.dalbevio.Set_EpromAddr(0, -1)
        If DALBEVIO1.Send_DalbeVio(out, s, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, _
                                    "G_", ret) = False Then
            If ret <> "" Then
                AddList(ret, True)
                AddList(StringS("-", 150))
            End If
            Exit Function
        End If
        If ret.Length <> 2 + 8 + 2 + 8 + 2 + 2 Then 'Check tkCmd / Data
            s = Format2(LOAD_LG.LG(15), ret)
            AddList(s, True)
            Exit Function
        End If
        Dim s1 As String = thekla.Typ.Value & thekla.SerienNr.Value
        If Mid$(ret, 1, 10) <> s1 Then
            s = Format2(LOAD_LG.LG(15), ret)
            AddList(s, True)
            s = "(" & LOAD_LG.LG(21) & " = " & thekla.Typ.Value & thekla.SerienNr.Value & "..........)"
            AddList(s)
            Exit Function
        End If

        Dim proNr, label, proAdr, proLen As String
        ' Offsets count from the end of the 10-character identity: positions 11-12, 13-20, 21-22
        ' and 23-24.
        proNr = Mid$(ret, 1 + 10, 2)
        label = Mid$(ret, 1 + 12, 8)
        proAdr = Mid$(ret, 1 + 20, 2)
        proLen = Mid$(ret, 1 + 22, 2)
        s = ">>>>: " & proNr & "." & label & " (" & proAdr & proLen & ")"
        AddList(s)
        s = StringS("-", 150)
        AddList(s)
        SendThekla_GetDeviceCmd = True
    End Function

    ''' <summary>
    ''' Runs one full configuration. The cursor value 11 doubles as the busy flag that blocks other
    ''' buttons and closing. Any failing step jumps to L2, which closes the TCP socket in LAN mode,
    ''' scrolls to the first error and re-enables the form. The save flag given at logout is True
    ''' only when new IP data was written.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        If MousePointer Then Exit Sub
        Dim NewDataRequired As Boolean
        Dim StoreNewData As Boolean
        Dim Aes_128_key_hex As String

        Dim s As String
        frmX.Enabled = False
        MousePointer = 11
        ClearTheklaText()
        lstInfo.Items.Clear()

        FUNCTIONS.Pause(200)
        'Check first the ip addresses
        s = txtIPAddr.Text
        ' Each box is checked and then rewritten with the LongToIP form of its parsed value, so
        ' thekla, later comparisons and the log use one spelling.
        If s = "" OrElse IPF.IsIpAddr(s) = False Then
            xSetFocus(txtIPAddr, False)
            BeepZ() : GoTo L2
        End If
        s = IPF.LongToIP(IPF.IpToLong(s))
        txtIPAddr.Text = s

        s = txtIPMask.Text
        If s = "" OrElse IPF.IsIpAddr(s) = False Then
            xSetFocus(txtIPMask, False)
            BeepZ() : GoTo L2
        End If
        s = IPF.LongToIP(IPF.IpToLong(s))
        txtIPMask.Text = s

        s = txtGateway.Text
        If s = "" OrElse IPF.IsIpAddr(s) = False Then
            xSetFocus(txtGateway, False)
            BeepZ() : GoTo L2
        End If
        s = IPF.LongToIP(IPF.IpToLong(s))
        txtGateway.Text = s

        ' The key returned by AES(True) is given to dalbevio with its counter reset, so each run
        ' starts the encrypted session from zero.
        Aes_128_key_hex = AES(True)
        DALBEVIO1.dalbevio.THK_AESCount = 0
        DALBEVIO1.dalbevio.THK_SetAESKeyBuf32(Aes_128_key_hex, False)

        ' thekla is reset before each run so values from an earlier device cannot leak into this
        ' one.
        thekla.Initialize()
        thekla.IP_Addr = txtIPAddr.Text
        thekla.IP_Mask = txtIPMask.Text
        thekla.IP_Gate = txtGateway.Text
        thekla.Description = "DOM NetManager"

        If DALBEVIO1.IsRS232IPConfig Then 'COMM
            If GetThekla_TypSNrVersionByRS232() = False Then GoTo L2
        Else 'WSOCK
            ' The broadcast port and expected type follow the selected variant: 19011 with "C1"
            ' for RF, 19001 with "C0" otherwise.
            If RFNetManager Then
                UDP_BroadcastPort = 19011
                thekla.Typ.Value = "C1"
            Else
                UDP_BroadcastPort = 19001
                thekla.Typ.Value = "C0"
            End If
            If SetThekla_IPAddrByBroadcast() = False Then GoTo L2
            ' After the device takes a new address it gets 3 s (RF) or 2 s (plain) before the TCP
            ' login to that address.
            If thekla.IP_AddrNM <> thekla.IP_Addr Then
                If RFNetManager Then
                    Pause(3000)
                Else
                    Pause(2000)
                End If
            End If
        End If
        If SendThekla_LoginCmd() = False Then GoTo L2
        'LOGIN -> ALL ok

        '*********************************************************************************************************
        '''''Is data == data to be programmed ? If not PrgNewData
        '*********************************************************************************************************
        StoreNewData = False
        ' CheckEqual False: a differing read is not an error, it only sets NewDataRequired.
        If SendThekla_GetIPParaCmd(False, NewDataRequired) = False Then GoTo L2 'Get old data
        If NewDataRequired Then                             'If old data differ

            If SendThekla_SetIPParaCmd() = False Then GoTo L2     'then program new   data
            ' Short pause after writing before the next query.
            Pause(600)
        End If
        If SendThekla_GetPSrvIPParaCmd() = False Then GoTo L2

        If RFNetManager Then
            If SendThekla_GetProDeviceCmd() = False Then GoTo L2
        Else
            If SendThekla_GetDeviceCmd() = False Then GoTo L2
        End If

L1:     StoreNewData = NewDataRequired
        ' Logout with 1 tells the device to store what was written; with 0 nothing is stored.
        If SendThekla_LogoutCmd(StoreNewData) = False Then GoTo L2  'Logout/Store if new data 1/0
        Pause(200)

        'All OK
        txtTheklaTyp.Text = thekla.Typ.Value
        ' The identity is only displayed and logged after every step, including logout, succeeded.
        txtTheklaSNr.Text = thekla.SerienNr.Value
        txtTheklaVxx.Text = thekla.Version.Value
        txtTheklaLNo.Text = thekla.LabelNr
        pbOk.Visible = True
        WriteLogFile()

' Reached on success and on every failure alike, so the busy state is always cleared here.
L2:     If DALBEVIO1.IsRS232IPConfig = False Then DALBEVIO1.CloseSock(DALBEVIO1.xSock1, True)
        SearchListErrItem()    'Search Error Item if exist & scroll
        frmX.Enabled = True
        MousePointer = 0
    End Sub

    Private Sub cmdOpenLogFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOpenLogFile.Click
        If MousePointer Then Exit Sub
        OpenLogFile()
    End Sub
    ''' <summary>
    ''' After OK in the language dialog, the language code is read back from the saved settings
    ''' (default "GR"); texts and the flag image change only if loading that language succeeds.
    ''' </summary>
    Private Sub cmdLanguage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLanguage.Click
        If MousePointer Then Exit Sub
        Dim f As New languageF
        Dim res As DialogResult = f.ShowDialog()
        FUNCTIONS.Pause(100)
        f.Close()
        If res <> Windows.Forms.DialogResult.OK Then Exit Sub

        Dim lang As String = GetSetting("SolnoRio-IPConfig", "Settings", "Language", "GR")
        If LOAD_LG.LoadLanguage(lang) Then
            LoadFormText()
            cmdLanguage.Image = img16.Images(lang)
        End If
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        If MousePointer Then Exit Sub
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lists serial ports, keeps only COM names and /dev/ttyS devices, and converts the latter to
    ''' COM numbers. With none found, the address frame, device frame and OK are disabled. Otherwise
    ''' the saved port number is selected again, or the first port.
    ''' </summary>
    Private Sub Fill_cbCOM()
        cbCOM.Clear()
        Dim Coms() As String = SerialPort.GetPortNames()
        ' Mono lists devices: /dev/ttyS<n-1> is COM port n, as skwcomm4.xcomm opens it; other
        ' devices have no COM number.
        Coms = Array.ConvertAll(Array.FindAll(Coms, Function(c) c.StartsWith("COM") OrElse c.StartsWith("/dev/ttyS")), Function(c) If(c.StartsWith("COM"), c, "COM" & (valI(Mid(c, 10)) + 1)))
        If Coms.Length = 0 Then 'NO COM-Ports
            frmIP.Enabled = False : frmThekla.Enabled = False : cmdOk.Enabled = False
            Exit Sub
        End If

        Dim numArr(Coms.Length - 1) As Integer
        Dim i As Integer
        For i = 0 To Coms.Length - 1
            numArr(i) = valI(Mid(Coms(i), 4))
        Next
        ' Sorting the names by their numeric part puts COM2 before COM10, which a plain string
        ' sort would not; ItemData keeps the number for the change handler and for saving.
        Array.Sort(numArr, Coms)

        For i = 0 To Coms.Length - 1
            cbCOM.AddItem(Coms(i), i)
            cbCOM.ItemData(i) = numArr(i)
        Next
        Dim olds As String = GetSetting("SolnoRio-IPConfig", "Settings", "CommPort", "")
        If olds = "" Then
            cbCOM.SelectedIndex = 0
            Exit Sub
        End If

        Dim oldi As Integer = valI(olds)
        For i = 0 To Coms.Length - 1
            If numArr(i) = oldi Then
                cbCOM.SelectedIndex = i
                Exit Sub
            End If
        Next
        cbCOM.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Lists this PC's IPv4 interfaces. With none found the same controls as for missing COM ports
    ''' are disabled. The saved local address is selected again when it is still in the list,
    ''' otherwise the first entry.
    ''' </summary>
    Private Sub Fill_cbLocalIP()
        cbLocalIP.Clear()
        Dim Coms() As String
        Dim i As Integer

        Coms = DALBEVIO1.NetworkIpv4Cards(PC_NAME, wsock.LocalIP, -1)
        If Coms.Length < 1 Then 'NO Local-Ips?
            frmIP.Enabled = False : frmThekla.Enabled = False : cmdOk.Enabled = False
            Exit Sub
        End If

        For i = 0 To Coms.Length - 1
            cbLocalIP.AddItem(Coms(i), -1)
        Next

        Dim olds As String = GetSetting("SolnoRio-IPConfig", "Settings", "LocalIP", "")
        If olds = "" Then
            cbLocalIP.SelectedIndex = 0
            Exit Sub
        End If

        For i = 0 To cbLocalIP.ListCount - 1
            If cbLocalIP.List(i) = olds Then
                cbLocalIP.SelectedIndex = i
                Exit Sub
            End If
        Next
        cbLocalIP.SelectedIndex = 0
    End Sub


    Private Sub ClearTheklaText()
        pbOk.Visible = False
        txtTheklaTyp.Text = "" : txtTheklaSNr.Text = ""
        txtTheklaVxx.Text = "" : txtTheklaLNo.Text = ""
    End Sub
    ''' <summary>
    ''' Ensures the log folder and today's file exist so the open dialog can preselect it, then
    ''' opens the chosen file in Notepad; a failure to start Notepad is shown with the command line.
    ''' </summary>
    Private Sub OpenLogFile()
        Dim path As String = My.Application.Info.DirectoryPath
        If Microsoft.VisualBasic.Strings.Right(path, 1) <> "\" Then path = path & "\" 'Install DIR from Program
        Dim s1 As String = path & "SolnoRio-IPLogData" 'Log File directory
        Dim d As New DirectoryInfo(s1)
        If d.Exists = False Then d.Create()
        ' DateString is MM-dd-yyyy, so the file is named SolnoRio-yyyy-MM-dd.txt. WriteLogFile must
        ' build the same name.
        Dim ds As String = DateString
        Dim s2 As String = s1 & "\SolnoRio-" & Mid$(ds, 7, 4) & "-" & Mid$(ds, 1, 2) & "-" & Mid$(ds, 4, 2) & ".txt"
        Dim f As New FileInfo(s2)
        If f.Exists = False Then 'Create a new File
            Dim fi As FileStream = f.Create()
            fi.Close()
        End If
        Dim res As DialogResult
        Dim fd As New OpenFileDialog
        With fd
            .RestoreDirectory = True
            .InitialDirectory = d.FullName
            .FileName = f.Name
            res = .ShowDialog()            'Open or create File (UserSelection)
        End With
        If res <> Windows.Forms.DialogResult.OK Then Exit Sub

        s2 = fd.FileName
        s1 = "notepad.exe " & Chr(34) & s2 & Chr(34)     'SHELL
        Try : Shell(s1, AppWinStyle.NormalFocus, False, -1)
        Catch ex As Exception : s2 = ex.Message()
            MsgBox1(s1 & vbCrLf & "-> " & s2, MsgBoxStyle.Exclamation, "")
        End Try
    End Sub
    ''' <summary>
    ''' Appends three lines per successful run to today's file (created if missing): the three
    ''' addresses in brackets, the time with type, serial, version and label, and a separator of 12
    ''' dashes, 8 X and 30 dashes (50 characters).
    ''' </summary>
    Private Sub WriteLogFile()
        Dim path As String = My.Application.Info.DirectoryPath
        If Microsoft.VisualBasic.Strings.Right(path, 1) <> "\" Then path = path & "\" 'Install DIR from Program
        Dim s1 As String = path & "SolnoRio-IPLogData" 'Log File directory
        Dim d As New DirectoryInfo(s1)
        If d.Exists = False Then d.Create()
        Dim ds As String = DateString
        Dim s2 As String = s1 & "\SolnoRio-" & Mid$(ds, 7, 4) & "-" & Mid$(ds, 1, 2) & "-" & Mid$(ds, 4, 2) & ".txt"
        Dim f As New FileInfo(s2)

        Dim sw As StreamWriter = f.AppendText
        s1 = "[" & thekla.IP_Addr & "] [" & thekla.IP_Mask & "] [" & thekla.IP_Gate & "]"
        sw.WriteLine(s1)
        s1 = TimeString & " " & thekla.Typ.Value & " " & thekla.SerienNr.Value & " " & thekla.Version.Value & " " & thekla.LabelNr
        sw.WriteLine(s1)
        s1 = StringS("-", 12) & StringS("X", 8) & StringS("-", 30)
        sw.WriteLine(s1)
        sw.Close()
    End Sub
    ''' <summary>
    ''' In serial mode with no port selected, focus moves to the port list with a beep.
    ''' </summary>
    Private Sub IPConfigF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If DALBEVIO1.IsRS232IPConfig AndAlso cbCOM.SelectedIndex = -1 Then    'Focus -> Comm
            Pause(100)
            xSetFocus(cbCOM, False)
            BeepZ()
        End If
    End Sub

    ''' <summary>
    ''' Applies the loaded language texts to every label and button; the device frame title is
    ''' fixed. It also clears the device fields and the tick image.
    ''' </summary>
    Private Sub LoadFormText()
        Dim txt As String = LOAD_LG.LG(26)
        frmCOM.Text = txt
        chkLAN.Text = txt & " >>> LAN"
        lblCOM.Text = LOAD_LG.LG(27) & " :"
        lblLocalIP.Text = LOAD_LG.LG(48) & " :"

        frmIP.Text = LOAD_LG.LG(28)
        lblIPAddr.Text = LOAD_LG.LG(8) & " :"
        lblIPMask.Text = LOAD_LG.LG(23) & " :"
        lblGateway.Text = LOAD_LG.LG(24) & " :"

        frmThekla.Text = "DOM NetManager"
        lblTheklaTypSNr.Text = LOAD_LG.LG(29) & " / " & LOAD_LG.LG(6) & " :"
        lblTheklaVerLNo.Text = LOAD_LG.LG(7) & " / " & LOAD_LG.LG(3) & " :"
        ClearTheklaText()

        cmdOk.Text = LOAD_LG.LG(21)
        cmdOpenLogFile.Text = "&" & LOAD_LG.LG(30) & " ..."
        cmdLanguage.Text = LOAD_LG.LG(36) & " ..."
        cmdEsc.Text = LOAD_LG.LG(31)
    End Sub
    ''' <summary>
    ''' DALBEVIO1 objects are created and linked before any setting is applied, because the change
    ''' handlers fired below already use them.
    ''' </summary>
    Private Sub IPConfigF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Init Globals
        IPF = New IP_FCT
        ' The DALBEVIO1 command object is given the serial and socket objects before any setting
        ' below can fire a handler that uses them.
        AES = New AES128

        DALBEVIO1.dalbevio = New dalvobex.dalbevio
        DALBEVIO1.xComm1 = New skwcomm4.xcomm
        DALBEVIO1.xSock1 = New skwsock4.xsock
        DALBEVIO1.dalbevio.CommObject = DALBEVIO1.xComm1
        DALBEVIO1.dalbevio.SockObject = DALBEVIO1.xSock1

        ' TCP connect timeout of 10 seconds for the device commands.
        DALBEVIO1.xSock1.ConnectTimeout = 10 '10sec. Timeout
        DALBEVIO1.xSock1.xProtocol = CType(0, skwsock4.xsock.ProtocolEnum)

        wsock = New skwsock4.winsock

        LocalHostIP = wsock.LocalIP
        PC_NAME = My.Computer.Name

        LoadFormSettings(Me)
        Me.Text = "SolnoRio-IPConfig"
        frmX.Text = ""
        LoadFormText()

        lblLocalIP.Enabled = False
        cbLocalIP.Enabled = False
        cbSolnoRio.AddItem("DOM NetManager", 0)
        cbSolnoRio.AddItem("DOM RF NetManager", 1)

        ' Setting the index fires cbSolnoRio_SelectedIndexChanged, which sets RFNetManager.
        Dim s1 As String = GetSetting("SolnoRio-IPConfig", "Settings", "IPConfigRF", "0")
        ' The saved RF choice is applied before the LAN/serial choice, so RFNetManager is already
        ' set when later handlers run.
        If s1 = "0" Then
            cbSolnoRio.SelectedIndex = 0
        Else
            cbSolnoRio.SelectedIndex = 1
        End If

        ' "0" selects serial mode with the port list filled here; "1" checks chkLAN, whose change
        ' handler fills the interface list and switches to LAN mode.
        s1 = GetSetting("SolnoRio-IPConfig", "Settings", "IPConfigLAN", "0")
        If s1 = "0" Then
            Fill_cbCOM()
            DALBEVIO1.IsRS232IPConfig = True
        Else
            chkLAN.Checked = True
        End If

        txtIPAddr.Text = GetSetting("SolnoRio-IPConfig", "Settings", "IPAddr", "")
        txtIPMask.Text = GetSetting("SolnoRio-IPConfig", "Settings", "IPMask", "255.255.255.0")
        txtGateway.Text = GetSetting("SolnoRio-IPConfig", "Settings", "IPGate", "0.0.0.0")
        ClearTheklaText()

        s1 = GetSetting("SolnoRio-IPConfig", "Settings", "Language", "GR")
        cmdLanguage.Image = img16.Images.Item(s1)
    End Sub

    ''' <summary>
    ''' Closing is refused while a run is in progress. Otherwise the port number, RF and LAN
    ''' choices, the three addresses and the form layout are saved for the next start.
    ''' </summary>
    Private Sub IPConfigF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If MousePointer Then
            e.Cancel = True
            Exit Sub
        End If
        Dim i As Integer = cbCOM.SelectedIndex
        Dim s1 As String
        If i >= 0 Then
            s1 = CStr(cbCOM.ItemData(i))
            SaveSetting("SolnoRio-IPConfig", "Settings", "CommPort", s1)
        End If

        If cbSolnoRio.SelectedIndex = 0 Then
            s1 = "0"
        Else
            s1 = "1"
        End If
        SaveSetting("SolnoRio-IPConfig", "Settings", "IPConfigRF", s1)

        If chkLAN.Checked Then
            s1 = "1"
        Else
            s1 = "0"
        End If
        SaveSetting("SolnoRio-IPConfig", "Settings", "IPConfigLAN", s1)

        SaveSetting("SolnoRio-IPConfig", "Settings", "IPAddr", txtIPAddr.Text)
        SaveSetting("SolnoRio-IPConfig", "Settings", "IPMask", txtIPMask.Text)
        SaveSetting("SolnoRio-IPConfig", "Settings", "IPGate", txtGateway.Text)

        SaveFormSettings(Me)
    End Sub

    ''' <summary>
    ''' Address boxes accept only digits, dot and backspace; any other key beeps and is cancelled by
    ''' setting the code to 0.
    ''' </summary>
    Private Sub txtXX_KeyPressX(ByRef KeyAscii As Integer) Handles txtIPAddr.KeyPressX, txtIPMask.KeyPressX, txtGateway.KeyPressX
        Select Case Chr(KeyAscii)
            Case vbBack, "."
            Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
            Case Else
                BeepZ() : KeyAscii = 0
        End Select
    End Sub
    ''' <summary>
    ''' The open port is closed before its number changes, so the next command opens the newly
    ''' chosen port. The choice is saved at once.
    ''' </summary>
    Private Sub cbCOM_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbCOM.SelectedIndexChanged
        Dim i As Integer = cbCOM.SelectedIndex
        If i < 0 Then Exit Sub
        DALBEVIO1.CloseComm(DALBEVIO1.xComm1)
        Dim num As Integer = cbCOM.ItemData(i)
        SaveSetting("SolnoRio-IPConfig", "Settings", "CommPort", CStr(num))
        DALBEVIO1.xComm1.CommPort = num
    End Sub

    ''' <summary>
    ''' The device socket is released before the local address changes. A specific bind address is
    ''' set only when several interfaces exist; with one, the empty value makes the sockets use the
    ''' default.
    ''' </summary>
    Private Sub cbLocalIP_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbLocalIP.SelectedIndexChanged
        If cbLocalIP.SelectedIndex < 0 Then Exit Sub
        DALBEVIO1.CloseSock(DALBEVIO1.xSock1, True) 'Close/Release WinSock
        LocalHostIP = cbLocalIP.Text
        SaveSetting("SolnoRio-IPConfig", "Settings", "LocalIP", LocalHostIP)
        If cbLocalIP.ListCount > 1 Then
            DALBEVIO1.xSock1.LocalHostIP2 = LocalHostIP
        Else
            DALBEVIO1.xSock1.LocalHostIP2 = ""
        End If
    End Sub

    Private Sub cbSolnoRio_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSolnoRio.SelectedIndexChanged
        RFNetManager = (cbSolnoRio.SelectedIndex = 1)
    End Sub

    ''' <summary>
    ''' Switching modes re-enables the controls that an empty list may have disabled, then fills
    ''' only the list of the active mode and sets IsRS232IPConfig, which every command function
    ''' checks.
    ''' </summary>
    Private Sub chkLAN_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLAN.CheckedChanged
        frmIP.Enabled = True : frmThekla.Enabled = True : cmdOk.Enabled = True
        If chkLAN.Checked Then
            cbCOM.Clear()
            lblCOM.Enabled = False : cbCOM.Enabled = False
            lblLocalIP.Enabled = True : cbLocalIP.Enabled = True
            Fill_cbLocalIP()
            DALBEVIO1.IsRS232IPConfig = False
            If cbLocalIP.SelectedIndex = -1 Then    'Focus -> IP
                Pause(100)
                xSetFocus(cbLocalIP, False)
                BeepZ()
            End If
        Else
            cbLocalIP.Clear()
            lblLocalIP.Enabled = False : cbLocalIP.Enabled = False
            lblCOM.Enabled = True : cbCOM.Enabled = True
            Fill_cbCOM()
            DALBEVIO1.IsRS232IPConfig = True
            If cbCOM.SelectedIndex = -1 Then    'Focus -> Comm
                Pause(100)
                xSetFocus(cbCOM, False)
                BeepZ()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks and decodes one broadcast reply. The frame is STX, a length byte, one or two 16-byte
    ''' encrypted blocks, two CRC bytes and ETX. After CRC and decryption the block headers and
    ''' command letter are checked, then the "V", "P" or "E" payload is handled. Any failed check
    ''' logs the sender and sets DeviceFoundCnt to -1, which makes the waiting caller fail.
    ''' </summary>
    Private Sub wsock_DataArrival1(ByVal bytesTotal As Integer) Handles wsock.DataArrival
        Dim Len2, i, n, hdr As Integer
        Dim header(15), header_ctrlack(15) As Byte
        Dim XHB_crc As Short
        Dim LBC, HBC As Byte
        Dim ret, msgtxt, iv As String
        Dim Errline As Integer
        Dim Data_Stream As String = ""
        Dim Read_Data As String
        Dim s As String
        Dim s1 As String
        On Error GoTo L1
        wsock.GetData(Data_Stream)
        Len2 = Len(Data_Stream)

        'get data length from module
        n = Len2 - 5
        ' Five framing bytes (STX, length, two CRC bytes, ETX) are removed, and the rest must be
        ' whole 16-byte blocks; example: 37 bytes leave 32, which is two blocks.
        If n Mod 16 <> 0 Then
            msgtxt = "Error: DataLen"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
            DeviceFoundCnt = -1
            Exit Sub
        End If
        ' Only one or two blocks are valid; the first byte must be STX (2).
        n = n \ 16 : If n = 0 Or n > 2 Then
            msgtxt = "Error: DataLen"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
            DeviceFoundCnt = -1
            Exit Sub
        End If

        'STX
        If Mid$(Data_Stream, 1, 1) <> Chr(2) Then
            msgtxt = "Error: STX"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
            DeviceFoundCnt = -1
            Exit Sub
        End If

        'Len
        i = Asc(Mid$(Data_Stream, 2, 1))
        ' The length byte counts blocks plus CRC bytes, so it must equal the total length minus 3
        ' (STX, itself, ETX).
        If i <> Len2 - 3 Then
            msgtxt = "Error: LEN"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
            DeviceFoundCnt = -1
            Exit Sub
        End If

        ' The CRC runs over the encrypted blocks and then the two received CRC bytes; a correct
        ' frame leaves a remainder of 0.
        XHB_crc = 0 : Errline = 3
        For i = 0 To 15
            header(i) = Asc(Mid$(Data_Stream, Errline, 1)) : Errline = Errline + 1
            XHB_crc = CONSTS.M16C_crc16(header(i), XHB_crc)
        Next

        If n = 2 Then
            For i = 0 To 15
                header_ctrlack(i) = Asc(Mid$(Data_Stream, Errline, 1)) : Errline = Errline + 1
                XHB_crc = CONSTS.M16C_crc16(header_ctrlack(i), XHB_crc)
            Next
        End If

        LBC = Asc(Mid$(Data_Stream, Errline, 1))
        HBC = Asc(Mid$(Data_Stream, Errline + 1, 1))
        XHB_crc = CONSTS.M16C_crc16(LBC, XHB_crc)
        XHB_crc = CONSTS.M16C_crc16(HBC, XHB_crc)
        If XHB_crc <> 0 Then
            msgtxt = "Error: CRC"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
            DeviceFoundCnt = -1
            Exit Sub
        End If

        If Mid$(Data_Stream, Len2, 1) <> Chr(3) Then
            msgtxt = "Error: ETX"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
            DeviceFoundCnt = -1
            Exit Sub
        End If

        'decode aes
        s = AES(False)
        ' Both blocks are decrypted in place with the same string the sender uses in
        ' BuildTheklaCmd.
        AES.Decrypt4(header, s, 10)
        If n = 2 Then AES.Decrypt4(header_ctrlack, s, 10)

        'check aes
        hdr = header(0)
        ' Same length codes as BuildTheklaCmd: a single block must have 1 in its high nibble; with
        ' two, the first must be exactly 15 and the second must have 1 in its high nibble.
        If n = 1 Then
            If (hdr And 240) <> 16 Then
                msgtxt = "Error: AES-1"
                AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
                DeviceFoundCnt = -1
                Exit Sub
            End If
        Else
            If hdr <> 15 Then
                msgtxt = "Error: AES-1"
                AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
                DeviceFoundCnt = -1
                Exit Sub
            End If
            hdr = header_ctrlack(0)
            If (hdr And 240) <> 16 Then
                msgtxt = "Error: AES-1"
                AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
                DeviceFoundCnt = -1
                Exit Sub
            End If
        End If
        ' The low nibble is the byte count of the last block; with two blocks the first block's 15
        ' bytes are added. A count of 0 is rejected.
        Len2 = hdr And 15
        If Len2 = 0 Then
            msgtxt = "Error: AES-2"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
            DeviceFoundCnt = -1
            Exit Sub
        End If
        If n = 2 Then
            Len2 = Len2 + 15
        End If

        'decode Text and Ctrl Header
        Read_Data = ""
        ' Read_Data is the payload as hex, command byte first; only the first Len2 bytes are used
        ' and padding is dropped.
        For i = 1 To MinI(15, Len2)
            Read_Data = Read_Data & hex0(header(i), 2)
        Next
        If n = 2 Then
            For i = 1 To Len2 - 15
                Read_Data = Read_Data & hex0(header_ctrlack(i), 2)
            Next
        End If

        ' The reply command byte differs from the sent letter by bit 0x20, e.g. 0x76 becomes 0x56,
        ' "V". An "E" reply switches ActionCmd to "E" for this and later replies.
        If Chr(header(1) Xor &H20) <> ActionCmd Then 'Virgin/Program/Verify !!!
            If Chr(header(1) Xor &H20) = "E" Then
                ActionCmd = "E"
            Else
                msgtxt = "Error: CMD"
                AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
                DeviceFoundCnt = -1
                AddList("Data: " & Read_Data)
                Exit Sub
            End If
        End If

        Select Case ActionCmd
            Case "E" 'Error
                ' Error reply of 9 bytes: command, type, four serial bytes and three bytes logged
                ' as characters; it always ends the wait as a failure.
                If Len2 <> 1 + 8 Then
                    msgtxt = "Error: DATALEN"
                    AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
                    DeviceFoundCnt = -1
                    AddList("Data: " & Read_Data)
                    Exit Sub
                End If
                Dim s10 As String = using2S(LOAD_LG.LG(16), Mid$(Read_Data, 1 + 2, 2), Mid$(Read_Data, 3 + 2, 8))
                s10 = RenameIfRFNetManager(Mid$(Read_Data, 1 + 2, 2), s10)
                s10 = s10 & " - " & using1S(LOAD_LG.LG(25), wsock.RemoteHostIP)
                AddList(s10)
                msgtxt = Chr(header(1 + 6)) & Chr(header(8)) & Chr(header(9))
                Dim s11 As String = using1S(LOAD_LG.LG(33), msgtxt)
                s11 = RenameIfRFNetManager(Mid$(Read_Data, 1 + 2, 2), s11)
                AddList(s11)
                AddList(StringS("-", 150))
                DeviceFoundCnt = -1
            Case "P" 'Program ok
                ' Program confirmation of 18 bytes: command, type, four serial bytes, then
                ' address, mask and gateway, each checked against thekla.
                If Len2 <> 1 + 17 Then
                    msgtxt = "Error: DATALEN"
                    AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
                    DeviceFoundCnt = -1
                    AddList("Data: " & Read_Data)
                    Exit Sub
                End If

                'Module-Type
                msgtxt = hex0(header(1 + 1), 2)
                If msgtxt <> thekla.Typ.Value Then
                    msgtxt = "Error: MODULETYPE"
                    AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
                    DeviceFoundCnt = -1
                    AddList("Data: " & Read_Data)
                    Exit Sub
                End If

                'Module-Nr
                iv = ""
                ' Serial bytes 3 to 6 become 8 hex digits, compared with the serial chosen in
                ' SelectTheklaDevice.
                For i = 1 + 2 To 1 + 5
                    iv = iv & hex0(header(i), 2)
                Next
                If iv <> thekla.SerienNr.Value Then
                    msgtxt = "Error: MODULESNR"
                    AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
                    DeviceFoundCnt = -1
                    AddList("Data: " & Read_Data)
                    Exit Sub
                End If

                'ip1.ip2.ip3.ip4
                For i = 1 + 6 To 1 + 9
                    If i = 1 + 6 Then
                        msgtxt = header(i)
                    Else
                        msgtxt = msgtxt & "." & header(i)
                    End If
                Next
                If msgtxt <> thekla.IP_Addr Then
                    msgtxt = "Error: IP-ADDRESS"
                    AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
                    DeviceFoundCnt = -1
                    AddList("Data: " & Read_Data)
                    Exit Sub
                End If

                'ip1.ip2.ip3.ip4
                For i = 11 To 14
                    If i = 11 Then
                        msgtxt = header(i)
                    Else
                        msgtxt = msgtxt & "." & header(i)
                    End If
                Next
                If msgtxt <> thekla.IP_Mask Then
                    msgtxt = "Error: IP-SUBNETMASK"
                    AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
                    DeviceFoundCnt = -1
                    AddList("Data: " & Read_Data)
                    Exit Sub
                End If

                'ip1.ip2.ip3.ip4
                msgtxt = header(15)
                ' The gateway spans both blocks: its first byte is the last of the first block,
                ' the other three open the second.
                For i = 1 To 3
                    msgtxt = msgtxt & "." & header_ctrlack(i)
                Next
                If msgtxt <> thekla.IP_Gate Then
                    msgtxt = "Error: IP-GATEWAY"
                    AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
                    DeviceFoundCnt = -1
                    AddList("Data: " & Read_Data)
                    Exit Sub
                End If
                '----------------------

                DeviceFoundCnt = DeviceFoundCnt + 1
                msgtxt = thekla.IP_Addr
                iv = thekla.Typ.Value & "." & thekla.SerienNr.Value
                ret = using2S(LOAD_LG.LG(34), msgtxt, iv)
                ret = RenameIfRFNetManager(thekla.Typ.Value, ret)
                AddList(ret)
                ret = "(" & LOAD_LG.LG(23) & ": " & thekla.IP_Mask & " - " & LOAD_LG.LG(24) & ": " & thekla.IP_Gate & ")"
                AddList(ret)
                AddList(StringS("-", 150))
                ' Restarting the shared timer with 0 ms makes the caller's next check end its wait
                ' at once.
                WaitTimer(0, 1) 'Wait until the following scroll cmds are ready
            Case "V" 'Virgin ok
                ' Search reply of 19 bytes: command, type, four serial bytes, two version bytes
                ' and eleven label bytes.
                If Len2 <> 1 + 18 Then
                    msgtxt = "Error: DATALEN"
                    AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
                    DeviceFoundCnt = -1
                    AddList("Data: " & Read_Data)
                    Exit Sub
                End If

                ' Stored without the command byte and with the sender's address appended; this is
                ' the layout SelectTheklaDevice parses.
                AddListFound(Mid$(Read_Data, 1 + 2) & wsock.RemoteHostIP)
                DeviceFoundCnt = DeviceFoundCnt + 1
                Dim s10 As String = using2S(LOAD_LG.LG(16), Mid$(Read_Data, 1 + 2, 2), Mid$(Read_Data, 3 + 2, 8))
                s10 = RenameIfRFNetManager(Mid$(Read_Data, 1 + 2, 2), s10)
                ' Version shown as V plus the two version bytes in decimal, e.g. 1 and 5 give
                ' "V1.5".
                ret = s10 & " - V" & header(1 + 6) & "." & header(1 + 7)
                ret = ret & " - " & using1S(LOAD_LG.LG(25), wsock.RemoteHostIP)
                AddList(ret)
                AddList(StringS("-", 150))
            Case Else
                msgtxt = "Error: CMD"
                AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msgtxt)
                DeviceFoundCnt = -1
                AddList("Data: " & Read_Data)
                Exit Sub
        End Select
L0:     Exit Sub

' Runtime errors while parsing are logged with their number and text but do not change
' DeviceFoundCnt.
L1:     Errline = Err.Number : s1 = Err.Description
        msgtxt = using1I(LOAD_LG.LG(35), Errline) & " - " & s1
        AddList(msgtxt)
        Resume L0
    End Sub

    ''' <summary>
    ''' Socket errors are logged as error lines, so SearchListErrItem can find them after the run.
    ''' </summary>
    Private Sub wsock_xError(ByVal Number As Integer, ByVal Description As String, ByVal Source As String) Handles wsock.xError
        Dim ret As String = using1I(LOAD_LG.LG(35), Number) & " - " & Description
        AddList(ret, True)
    End Sub
End Class
