' Keeps a pool of TCP xsock objects, with slots 1 to xSocketCnt allocated on demand and slot 0
' reused once the pool is full, plus one UDP socket. A parallel xSocket table records the IP and
' port each slot was last aimed at. Callers look up a matching slot with FindTcpSocket, retarget a
' closed one with FindClosedTcpSocket, or allocate with SetTcpSocket; CloseSockets tears the pool
' down and resets the counters. SendRtfFile separately sends an RTF file over a plain .NET socket,
' using a 4-byte length header and an ACK! reply. Errors in the public routines are shown on
' onlineF only when DebugOn is set.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports skwsock4

Module SOCKET1
    Public Const TCP_CLOSECOUNT As Integer = 10
    ''' <summary>
    ''' Arrays declared with MAX_SOCKETS hold indexes 0 to 31: slot 0 is the overflow slot and 1 to
    ''' 31 form the pool.
    ''' </summary>
    Public Const MAX_SOCKETS As Integer = 31
    Public xsockTCP(MAX_SOCKETS) As xsock
    Public xsockUDP As xsock
    Public LastIP As String
    Public LastPort As String
    Public LastXSIndex As Integer
    Public TCP_CloseCounter As Integer
    Public DoCloseSockets As Boolean
    ''' <summary>
    ''' xSocket mirrors the target of each xsockTCP slot for lookups; xSocketCnt is the highest
    ''' allocated slot.
    ''' </summary>
    Private xSocket(MAX_SOCKETS) As xSocketType
    Private xSocketCnt As Integer

    Public Structure xSocketType
        Dim xIP As String
        Dim xPort As Integer
    End Structure

    ''' <summary>
    ''' Closes only the slot recorded in LastXSIndex; -1 means there is none. Errors are swallowed.
    ''' </summary>
    Public Sub CloseLastSocket()
        On Error GoTo ex1
        Dim i As Integer, s As String
        i = LastXSIndex
        If i < 0 Then Exit Sub
        If xsockTCP(i).PortOpen = True Then xsockTCP(i).PortOpen = False
ex0:
        Exit Sub
ex1:
        If DebugOn = True Then
            s = USING2I("Fehler: # in CloseLastSocket(#)", Err.Number, i)
            onlineF.AddToText(s, 5, True, False)
            s = vbTab & Err.Description
            onlineF.AddToText(s, 5, True, False)
        End If
        Resume ex0
    End Sub

    ''' <summary>
    ''' Pool slots are closed and released from the top down. Slot 0 and the UDP socket are only
    ''' closed, keeping their objects. The tracking is then reset, so the next SetTcpSocket
    ''' allocates slot 1 again. An error jumps to ex1 and skips the remaining steps.
    ''' </summary>
    Public Sub CloseSockets()
        On Error GoTo ex1
        Dim i As Integer, s As String
        DoCloseSockets = False
        If Not dalbevio Is Nothing Then dalbevio.SockObject = Nothing
        If xSocketCnt <> 0 Then
            For i = xSocketCnt To 1 Step -1
                If xsockTCP(i).PortOpen = True Then xsockTCP(i).PortOpen = False
                xsockTCP(i) = Nothing
            Next
        End If
        If xsockTCP(0).PortOpen = True Then xsockTCP(0).PortOpen = False
        If xsockUDP.PortOpen = True Then xsockUDP.PortOpen = False
        LastIP = ""
        LastPort = ""
        LastXSIndex = -1
        Array.Clear(xSocket, 0, xSocket.Length)
        xSocketCnt = 0
ex0:
        Exit Sub
ex1:
        If DebugOn = True Then
            s = USING1I("Fehler: # in CloseSockets()", Err.Number)
            onlineF.AddToText(s, 5, True, False)
            s = vbTab & Err.Description
            onlineF.AddToText(s, 5, True, False)
        End If
        Resume ex0
    End Sub

    ''' <summary>
    ''' Round-robin search that starts after the slot matched last time (static cnt), wraps from
    ''' xSocketCnt to 1, and stops after one full cycle. With xSocketCnt 3 and cnt 2 it checks 3, 1,
    ''' 2. No match, or an empty pool, returns 0; slot 0 is never searched.
    ''' </summary>
    Public Function FindTcpSocket(xIP As String, xPort As Integer) As Integer
        Static cnt As Integer
        Dim i As Integer
        If xSocketCnt = 0 Then
            cnt = 1
        Else
            If cnt = 0 Then
                cnt = 1
            End If
            i = cnt
            Do
                incrI(i, 1)
                If i > xSocketCnt Then
                    i = 1
                End If
                If xSocket(i).xIP = xIP AndAlso xSocket(i).xPort = xPort Then
                    cnt = i
                    FindTcpSocket = i
                    Exit Function
                End If
            Loop Until i = cnt
        End If
    End Function

    ''' <summary>
    ''' Same walk with its own cursor. It takes the first slot whose port is closed, aims it at the
    ''' new IP and port in both xsockTCP and xSocket, and returns it; 0 means every slot is open or
    ''' none exists.
    ''' </summary>
    Public Function FindClosedTcpSocket(xIP As String, xPort As Integer) As Integer
        Static cnt As Integer
        Dim i As Integer
        If xSocketCnt = 0 Then
            cnt = 1
        Else
            If cnt = 0 Then
                cnt = 1
            End If
            i = cnt
            Do
                incrI(i, 1)
                If i > xSocketCnt Then
                    i = 1
                End If
                If xsockTCP(i).PortOpen = False Then
                    xsockTCP(i).Settings = xIP
                    xsockTCP(i).CommPort = xPort
                    xSocket(i).xIP = xIP
                    xSocket(i).xPort = xPort
                    cnt = i
                    FindClosedTcpSocket = i
                    Exit Function
                End If
            Loop Until i = cnt
        End If
    End Function

    ''' <summary>
    ''' Allocates the next slot while the count stays within MAX_SOCKETS. With 31 slots in use, i
    ''' becomes 32, so slot 0 is reused; it is closed first only if its target differs. Slot 0 is
    ''' never created here, so its object must already exist.
    ''' </summary>
    Public Function SetTcpSocket(xIP As String, xPort As Integer) As Integer
        Dim i As Integer
        i = xSocketCnt
        incrI(i, 1)
        If i > MAX_SOCKETS Then
            If xsockTCP(0).Settings <> xIP Or xsockTCP(0).CommPort <> xPort Then
                If xsockTCP(0).PortOpen = True Then xsockTCP(0).PortOpen = False
            End If
            i = 0
        Else
            xSocketCnt = i
            xsockTCP(i) = New xsock
            xsockTCP(i).xProtocol = xsock.ProtocolEnum.TCP
            xsockTCP(i).ConnectTimeout = 5
            xsockTCP(i).ReceiveTimeout = 5
        End If
        xsockTCP(i).Settings = xIP
        xsockTCP(i).CommPort = xPort
        xSocket(i).xIP = xIP
        xSocket(i).xPort = xPort
        SetTcpSocket = i
    End Function

    ''' <summary>
    ''' The UDP port is closed before being retargeted.
    ''' </summary>
    Public Sub SetUdpSocket(xIP As String, xPort As Integer)
        If xsockUDP.PortOpen = True Then xsockUDP.PortOpen = False
        xsockUDP.Settings = xIP
        xsockUDP.CommPort = xPort
    End Sub

    Public Sub SendRtfFile(CmdPara As String)
        On Error GoTo ex1
        SendRtfFileX(CmdPara)
ex0:
        Exit Sub
ex1:
        If DebugOn = True Then
            Dim s As String
            s = "Error: " & Err.Number & " - SendRtfFile(" & CmdPara & ") - " & Err.Description
            onlineF.AddToText(s, 5, True, False)
        End If
        Resume ex0
    End Sub

    Private Sub SendRtfFileX(CmdPara As String)
        Dim Tcpcmd As String, hexs As String
        Dim Addr As String, Port As Integer
        Dim aix As Integer, nAvail As Integer
        Dim FilePath As String
        Dim FileLen As Long
        Dim s As FileInfo
        Dim SckAdr As IPAddress
        Dim Sck As Socket
        Dim snd(0 To 3) As Byte
        Tcpcmd = Mid$(CmdPara, 1, 1)
        Select Case Tcpcmd
            Case "A" : FilePath = AppDir & "elbemex.rtf"
            Case "B" : FilePath = AppDir & USING1I("ralvavel#.rtf", xLineNr)
            Case Else : Err.Raise(5)
        End Select
        aix = InStr(2, CmdPara, ":")
        If aix < 9 Then Err.Raise(5)
        Addr = Mid$(CmdPara, 2, aix - 2)
        Port = valI(Mid$(CmdPara, aix + 1))

        If Tcpcmd = "A" Then
            onlineF.txt1.SaveFile(FilePath, RichTextBoxStreamType.RichText)
        Else
            ' For B a global atom named after the line is added, and then GlobalFindAtom is polled
            ' until it no longer finds it or xTimer3, armed with 8000, expires. If the atom is
            ' still present, it is deleted and nothing is sent.
            Dim atom1 As Short, atomtxt As String
            atomtxt = USING1I("SAVE_PSRV_RTF_#", xLineNr)
            atom1 = GlobalAddAtom(atomtxt)
            xTimer3(8000, 1)
            Do Until xTimer3(0, 2)
                atom1 = GlobalFindAtom(atomtxt)
                If atom1 = 0 Then Exit Do
            Loop
            If atom1 <> 0 Then
                atom1 = GlobalDeleteAtom(atom1)
                Exit Sub
            End If
        End If
        s = My.Computer.FileSystem.GetFileInfo(FilePath)
        FileLen = s.Length
        Sck = Nothing
        SckAdr = IPAddress.Parse(Addr)
        Sck = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        ' A failed connect closes the socket and re-raises the socket error code, which
        ' SendRtfFile catches.
        Try
            Sck.Connect(SckAdr, Port)
        Catch ex As SocketException
            Sck.Close()
            Sck = Nothing
            Err.Raise(ex.ErrorCode, , ex.Message)
            Exit Sub
        End Try
        ' The length is sent as 4 bytes, most significant first: 70000 is hex 11170, padded to
        ' "00011170", giving 00 01 11 70. Right$ keeps only the low 8 hex digits.
        hexs = Right$("00000000" & Hex(FileLen), 8)
        snd(0) = valHexStrB(Mid$(hexs, 1, 2))
        snd(1) = valHexStrB(Mid$(hexs, 3, 2))
        snd(2) = valHexStrB(Mid$(hexs, 5, 2))
        snd(3) = valHexStrB(Mid$(hexs, 7, 2))
        Try
        Sck.Send(snd, 4, SocketFlags.None)
        ' Polls for the reply for up to 4000 while pumping events, reusing snd as the receive
        ' buffer. Only exactly 4 available bytes are read; more than 4 ends the wait unread, so
        ' the ACK! check fails and no file is sent.
        xTimer3(4000, 1)
        Do Until xTimer3(0, 2)
            DoEvents(True)
            nAvail = Sck.Available
            If nAvail >= 4 Then
                If nAvail = 4 Then nAvail = Sck.Receive(snd, 4, SocketFlags.None)
                Exit Do
            End If
        Loop
        If nAvail = 4 AndAlso snd(0) = Asc("A") AndAlso snd(1) = Asc("C") AndAlso snd(2) = Asc("K") _
            AndAlso snd(3) = Asc("!") Then
            Sck.SendFile(FilePath)
        End If
        Finally
        ' Closing here covers every outcome after a successful connect.
        Sck.Close()
        Sck = Nothing
        End Try
    End Sub

End Module
