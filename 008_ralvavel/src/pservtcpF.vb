Friend Class pservtcpF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Window message and system-command numbers that WndProc compares against: session query,
    ''' session end, system-menu command and its close command.
    ''' </summary>
    Const WM_QUERYENDSESSION As Integer = &H11
    Const WM_ENDSESSION As Integer = &H16
    Const WM_SYSCOMMAND As Integer = &H112
    Const SC_CLOSE As Integer = &HF060
    ''' <summary>
    ''' Handle_IPData uses this instance for two things: Decrypt4 decrypts each 16-byte block, and
    ''' the default member, called with False, supplies the key for telegrams with identifier 0xFF.
    ''' </summary>
    Dim AES As New AES128
    ''' <summary>
    ''' Held around each Handle_IPData call, so receive threads process telegrams one at a time; the
    ''' static EvtFill flag and the event-file writes depend on this.
    ''' </summary>
    Dim FileLock As New Object
    ''' <summary>
    ''' Held while a new connection's endpoint is recorded and Check_IPConnection runs, so two
    ''' connections from one address are compared one after the other and not at the same moment.
    ''' </summary>
    Dim CheckLock As New Object
    ''' <summary>
    ''' Held while a finished connection's slot is cleared and its device's ReceiveErrPort is set.
    ''' </summary>
    Dim ExitLock As New Object
    ''' <summary>
    ''' RcvSocks and RcvThreads run in parallel with CtrlSocks and are indexed 0 to 32;
    ''' ListenerThread picks the index with GetNextFreeRcvSock.
    ''' </summary>
    Dim RcvSocks(32) As System.Net.Sockets.Socket
    Dim RcvThreads(32) As System.Threading.Thread
    ''' <summary>
    ''' StartListener creates this listener; ListenerThread stops it and sets it to Nothing on exit,
    ''' so the next StartListener builds a new one.
    ''' </summary>
    Dim LstSock As System.Net.Sockets.TcpListener
    ''' <summary>
    ''' A foreground thread running ListenerThread; DisconnectRcvSocks aborts it while the form
    ''' closes.
    ''' </summary>
    Dim LstThread As System.Threading.Thread

    ''' <summary>
    ''' Backing value of the MousePointer property, kept as a VB6 cursor number.
    ''' </summary>
    Dim FrmMousePtr As Integer 'MousePointerConstants
    ''' <summary>
    ''' FormClosing sets this flag; ListenerThread, StartListener, Timer1 and UnloadTimer each check
    ''' it and stop or do nothing once it is set.
    ''' </summary>
    Dim ExitRequest As Boolean
    ''' <summary>
    ''' Makes sure InitProgram is scheduled only once: Activated sets it, and Load sets it when Load
    ''' calls InitProgram itself.
    ''' </summary>
    Dim InitDone As Boolean
    ''' <summary>
    ''' Set by a plain F10 press in KeyDown, so KeyUp acts only on an F10 release whose press this
    ''' form saw.
    ''' </summary>
    Dim GotF10Down As Boolean
    ''' <summary>
    ''' True while ListenerThread is inside its accept loop; Timer1 waits for it to drop after
    ''' requesting a stop, and restarts the listener only while it is False.
    ''' </summary>
    Dim ListenerRunning As Boolean
    ''' <summary>
    ''' Set by Timer1, by ReceiveThread on an unexpected exception and by Handle_IPData when event
    ''' storage returns 3; ListenerThread clears it when it starts and ends its loop when it sees it
    ''' set.
    ''' </summary>
    Dim StopListenerRequest As Boolean
    ''' <summary>
    ''' True between a WM_QUERYENDSESSION that carries the logoff flag and the WM_ENDSESSION that
    ''' follows it.
    ''' </summary>
    Dim IsUserLogoff As Boolean
    ''' <summary>
    ''' Marks a close the user asked for, from the system menu or from Alt+F4 on Windows 8;
    ''' FormClosing reads and clears it to decide whether to cancel the close.
    ''' </summary>
    Dim IsUserClose As Boolean
    ''' <summary>
    ''' Counts how many more connection closings get connection debug lines; it is set to
    ''' CONST_AUTOCLOSE_SHOWDEBUG at load and after a socket error other than a timeout.
    ''' </summary>
    Dim ReceiveShowCnt As Integer

    ''' <summary>
    ''' Maps VB6 cursor numbers to WinForms cursors: 0 gives Default, 11 WaitCursor, 13 AppStarting.
    ''' </summary>
    Private Property MousePointer() As Integer 'MousePointerConstants
        Get
            MousePointer = FrmMousePtr
        End Get
        Set(ByVal Value As Integer)
            FrmMousePtr = Value
            Select Case FrmMousePtr
                Case 0      'Default
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11     'Hourglass
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13     'AppStarting
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    ' Raises run-time error 5 for any other number; FrmMousePtr already holds that
                    ' number at this point.
                    Err.Raise(5)
            End Select
        End Set
    End Property
    '*********************************************************
    'Overrides,which handle the Message, the same as WM_QUERYENDSESSION
    'and WM_ENDSESSION would handle under VC++ and MFC.
    '*********************************************************
    <System.Diagnostics.DebuggerStepThrough()> _
    Protected Overloads Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Watches session and close messages and passes each of them on to the base handler,
        ' except the two session answers returned in service mode.
        Select Case m.Msg
            Case WM_QUERYENDSESSION
                ' Only a logoff sets the flag (ENDSESSION_LOGOFF in lParam); a shutdown leaves it
                ' False and the message falls through to the base handler.
                IsUserLogoff = (m.LParam.ToInt32 = &H80000000)
                If IsUserLogoff Then
                    ' In service mode a logoff must not end the program: the form minimizes,
                    ' answers the query with 1 itself and skips the base handler.
                    If RUN_SERVICE Then
                        If Me.WindowState <> FormWindowState.Minimized Then Me.WindowState = FormWindowState.Minimized
                        'you should return true (you can see the definition of
                        'Messages in MSDN,not return 1), it prevents Message dispatching again.
                        m.Result = New IntPtr(1)
                        Exit Sub
                    End If
                End If
            Case WM_ENDSESSION
                ' The WM_ENDSESSION that follows a logoff query clears the flag and, in service
                ' mode, is answered the same way, so the running server is left alone.
                If IsUserLogoff Then
                    IsUserLogoff = False
                    If RUN_SERVICE Then
                        m.Result = New IntPtr(1)
                        Exit Sub
                    End If
                End If
            Case WM_SYSCOMMAND
                ' On Windows 8 a close with a zero lParam does not count as a user close; Alt+F4
                ' is caught in KeyDown instead.
                If m.WParam.ToInt32 = SC_CLOSE Then
                    If WINDOWS_8 Then 'Win8: Kom. über Task-Switcher
                        If m.LParam.ToInt32 <> 0 Then
                            IsUserClose = True
                        End If
                    Else
                        IsUserClose = True
                    End If
                End If
        End Select
        ' Every message not answered above still reaches the form's normal processing, including
        ' the SC_CLOSE that raises FormClosing.
        MyBase.WndProc(m)
    End Sub

    '***********************************************************************************************
    '* ReceiveThread: Receive Socket Data from one connection
    '***********************************************************************************************
    Protected Sub ReceiveThread(ByVal Para As Object)
        ' Serves one accepted connection in slot Para until the peer closes, a receive fails or
        ' times out, or Handle_IPData asks to cancel, and then clears the slot so it can be used
        ' again.
        Dim DataFinished As Boolean
        Dim i As Integer, msg As String, DevIndex As Integer
        ' Para carries the slot index passed to Thread.Start; one Receive fills at most 512 bytes,
        ' and Handle_IPData rejects anything over 241.
        Dim Index As Integer = Para, ReceiveData(511) As Byte
        Dim tmpLoc As String, ReceiveErrNr As Integer
        Dim ConnectionOk As Boolean

        SyncLock CheckLock
            Dim ep As System.Net.IPEndPoint = RcvSocks(Index).RemoteEndPoint
            Dim DevAddr As Net.IPAddress = ep.Address
            ' CtrlSocks keeps the peer's address and port, which Check_IPConnection, DisplayIP and
            ' Handle_IPData read.
            CtrlSocks(Index).IPAddr = DevAddr.ToString
            CtrlSocks(Index).IPPort = ep.Port

            If DO_DEBUGMODE AndAlso ReceiveShowCnt > 0 Then
                msg = "<<" & Index & ">> " & "Connection request: " & CtrlSocks(Index).IPAddr & " - Port: " & CtrlSocks(Index).IPPort
                AddToText(msg, CONST_xD1)
            End If

            ' Runs inside CheckLock, so a second connection from the same address sees this slot's
            ' address already recorded.
            ConnectionOk = Check_IPConnection(Index)
        End SyncLock

        ' A rejected connection gets no reply byte; it is closed in the cleanup below.
        If ConnectionOk Then
            While True
                ' With a 5000 ms timeout, a silent peer raises SocketException 10060, which ends
                ' the loop below.
                RcvSocks(Index).ReceiveTimeout = 5000
                Try
                    i = RcvSocks(Index).Receive(ReceiveData, 0, ReceiveData.Length, Net.Sockets.SocketFlags.None)
                    ' Receive returns 0 when the peer has closed its side.
                    If i = 0 Then
                        Exit While
                    End If
                    If DO_DEBUGMODE AndAlso ReceiveShowCnt > 0 Then
                        msg = "<<" & Index & ">> " & "Data received: " & i & " Bytes"
                        AddToText(msg, CONST_xD1)
                    End If

                    SyncLock FileLock
                        Handle_IPData(Index, ReceiveData, i, DataFinished)
                    End SyncLock

                    ' DataFinished is Handle_IPData's CancelConnection flag; it is set after a
                    ' run-time error and in the status-6 cases.
                    If DataFinished Then Exit While

                Catch ex As Net.Sockets.SocketException
                    ' Any socket error, the 10060 timeout included, leaves ReceiveErrNr nonzero;
                    ' the cleanup then stores this port on the device, and Check_IPConnection
                    ' rejects the next connection from that device on the same port once.
                    ReceiveErrNr = ex.ErrorCode

                    If DO_DEBUGMODE Then
                        Call DisplayIP(Index, CONST_ERR)
                        If ex.ErrorCode = 10060 Then
                            msg = vbTab & lg(42)    'Keine Telegramme mehr erhalten - Verbindung wurde seitens IP beendet./No more data received - Connection was closed by IP.
                        Else
                            ' Errors other than the timeout reset the debug countdown, so the next
                            ' CONST_AUTOCLOSE_SHOWDEBUG connections are traced again.
                            ReceiveShowCnt = CONST_AUTOCLOSE_SHOWDEBUG
                            tmpLoc = "0x" & Hex(ReceiveErrNr) & " (" & ex.ErrorCode & ")"
                            msg = vbTab & using1S(lg(1), tmpLoc) & " - " & ex.Message  'Data receive error (xx)
                        End If
                        AddToText(msg, CONST_ERR)
                    End If
                    Exit While

                Catch ex As Exception
                    msg = ex.Message
                    ' Any other exception asks the listener to stop as well; Timer1 may start it
                    ' again on a later tick.
                    StopListenerRequest = True
                    If DO_DEBUGMODE Then
                        Call DisplayIP(Index, CONST_ERR)
                    End If
                    Call PSRV_FCT.Display_ErrMsg(-1, msg, Me.Name, "ReceiveThread", "")
                    Exit While
                End Try
            End While
        End If

        SyncLock ExitLock
            ' Only connections that passed Check_IPConnection reach the receive loop, so
            ' DeviceIndex is set whenever ReceiveErrNr is nonzero.
            If ReceiveErrNr <> Nothing Then
                DevIndex = CtrlSocks(Index).DeviceIndex
                xDevice(DevIndex).ReceiveErrPort = CtrlSocks(Index).IPPort
            End If

            ' Clearing Connected and the address takes the slot out of the duplicate-address check
            ' and out of Timer1's count; HasBeenUsed stays True.
            RcvSocks(Index).Close()
            CtrlSocks(Index).DeviceIndex = Nothing
            CtrlSocks(Index).IPPort = Nothing
            CtrlSocks(Index).IPAddr = ""
            CtrlSocks(Index).IPData = ""
            CtrlSocks(Index).Connected = False
        End SyncLock

        ' Each closing lowers the debug countdown by one; when it reaches zero a last line tells
        ' that connection tracing has ended.
        If DO_DEBUGMODE AndAlso ReceiveShowCnt > 0 Then
            msg = "<<" & Index & ">> " & "Connection closed"
            AddToText(msg, CONST_xD1)
            ReceiveShowCnt = ReceiveShowCnt - 1
            If ReceiveShowCnt = 0 Then
                msg = "(Connection Debug Info closed)"
                AddToText(msg, CONST_xD1)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Polls Pending every 10 ms instead of blocking in AcceptSocket, so it sees ExitRequest and
    ''' StopListenerRequest; each accepted socket goes into a free slot with its own background
    ''' ReceiveThread. The loop ends on a stop request, when no numbered slot is left, or on an
    ''' exception that is not a socket error, and every exit runs Fin, which stops the listener.
    ''' </summary>
    Protected Sub ListenerThread()
        Dim msg, strErrDesc As String
        Dim Index As Integer

        ListenerRunning = True
        ' Clearing the request here means only a request made after the thread started counts.
        StopListenerRequest = False

        Do
            Try
                While True
                    If ExitRequest Or StopListenerRequest Then GoTo Fin
                    If LstSock.Pending Then Exit While
                    Threading.Thread.Sleep(10)
                End While

                ' GetNextFreeRcvSock may return 0; slot 0 is still used, and Handle_IPData answers
                ' every telegram on it with 11.
                Index = GetNextFreeRcvSock()
                ' Drops the reference left by the slot's previous connection before the new
                ' accept.
                If RcvSocks(Index) IsNot Nothing Then RcvSocks(Index) = Nothing
                RcvSocks(Index) = LstSock.AcceptSocket
                ' Check_IPConnection stops scanning at the first slot never used, so this flag
                ' marks how far its duplicate search reaches.
                CtrlSocks(Index).HasBeenUsed = True
                CtrlSocks(Index).Connected = True
                ' Counts accepts since the last Timer1 tick, so a connection that opens and closes
                ' between two ticks still shows in the status bar.
                xConnectCnt += 1

                'Start new ReceiveThread:
                RcvThreads(Index) = New System.Threading.Thread(AddressOf ReceiveThread)
                ' A background thread does not keep the process alive while it waits in Receive.
                RcvThreads(Index).IsBackground = True
                RcvThreads(Index).Start(Index)

                ' When no numbered slot is left, the listener stops instead of accepting
                ' connections it cannot serve; Timer1 restarts it once GetNextFreeRcvSock returns
                ' more than 0.
                Index = GetNextFreeRcvSock()
                If Index = 0 Then Exit Do
            Catch ex As System.Net.Sockets.SocketException
                If DO_DEBUGMODE Then
                    strErrDesc = "0x" & Hex(ex.ErrorCode) & " (" & ex.ErrorCode & ")"
                    msg = using1S(lg(1), strErrDesc) & " - " & ex.Message  'Data receive error (xx)
                    AddToText(msg, CONST_ERR)
                End If
            Catch ex As Exception
                msg = ex.Message
                Call PSRV_FCT.Display_ErrMsg(-1, msg, Me.Name, "ListenerThread", "")
                Exit Do
            End Try
        Loop
Fin:
        If DO_DEBUGMODE Then
            msg = "Listener stopped"
            AddToText(msg, CONST_xD1)
        End If

        ' Stopping frees the port, and setting LstSock to Nothing lets StartListener bind a new
        ' listener.
        If LstSock IsNot Nothing Then
            LstSock.Stop()
            LstSock = Nothing
        End If
        ListenerRunning = False
    End Sub

    ''' <summary>
    ''' Returns True when EventDiff is zero or TcpEvent2Ptr.ptrDONE has moved since the previous
    ''' call, and resets DoneCnter in that case. While the pointer stays still and EventDiff is
    ''' nonzero, the first five such calls return True only if FindWindowByEnum finds the window
    ''' named by the string and xLineNr. On the sixth call DoneCnter would pass 5, is held at 5, and
    ''' the result is False; it stays False until ptrDONE moves or EventDiff becomes zero. The
    ''' static values persist between calls from Timer1.
    ''' </summary>
    Private Function CheckLineActive(ByVal EventDiff As Integer) As Boolean
        Dim Hwnd As Integer
        Static DoneCnter As Integer
        Static LDoneLast As Integer

        ' Comparing with Nothing is a test for zero here.
        If EventDiff <> Nothing AndAlso TcpEvent2Ptr.ptrDONE = LDoneLast Then
            'Line-Server DONE
            incrI(DoneCnter, 1)
            If DoneCnter > 5 Then
                DoneCnter = 5
            Else
                If FindWindowByEnum("ELS4 LINE" & xLineNr, Hwnd, False) Then
                    CheckLineActive = True
                End If
            End If
        Else
            DoneCnter = 0
            CheckLineActive = True
        End If
        ' Stored after every call, so the next call compares against the latest pointer.
        LDoneLast = TcpEvent2Ptr.ptrDONE
    End Function

    ''' <summary>
    ''' Logs two error lines: first the form and function with the extra info in brackets, then the
    ''' code in hex and decimal with its description, e.g. errNr 255 gives "0xFF (255)". Outside
    ''' debug mode error 40020 logs nothing.
    ''' </summary>
    Private Sub xsockErrMsg(ByVal Index As Integer, ByVal errNr As Integer, ByVal errDesc As String, ByVal xFctName As String, Optional ByVal AdditionalInfo As String = "")
        Dim strErrDesc As String, msg As String

        Select Case errNr
            Case 40020 'Unknown address family! (nur bei geschlossener Verb.!)
                If Not DO_DEBUGMODE Then Exit Sub
            Case Else
        End Select

        Call DisplayIP(Index, CONST_ERR)
        msg = vbTab & Me.Name & ":" & xFctName & " "
        If AdditionalInfo <> "" Then
            msg = msg & "(" & AdditionalInfo & ")"
        Else
            msg = msg & "()"
        End If
        Call AddToText(msg, CONST_ERR)
        strErrDesc = "0x" & Hex(errNr) & " (" & errNr & ")"
        msg = vbTab & using1S(lg(1), strErrDesc) & " - " & errDesc  'Data receive error (xx)
        Call AddToText(msg, CONST_ERR)
    End Sub

    ''' <summary>
    ''' Logs a header with host, port and length, then every byte from index 0 to bLen, which is
    ''' bLen+1 bytes as the "(+1)" says. Handle_IPData passes DataLen = bCount-1, so all received
    ''' bytes appear: bCount 17 prints the identifier and one 16-byte block. A bLen of -1 prints
    ''' "--".
    ''' </summary>
    Private Sub DisplayIPData(ByVal xIPAddr As String, ByVal xIPPort As String, ByVal bLen As Integer, ByRef bData() As Byte)
        Dim xLoc As Integer
        Dim msg As String
        msg = vbTab & using2S("Remote Host: # - Port: # - DataLen: ", xIPAddr, xIPPort) & bLen & " (+1)"
        AddToText(msg, CONST_xD1)
        If bLen = -1 Then
            msg = "Data (Hex): " & "--" 'Invalid Data.!
        Else
            For xLoc = 0 To bLen
                If xLoc = 0 Then
                    msg = "Data (Hex): " & hex0(bData(xLoc), 2)
                Else
                    msg = msg & ", " & hex0(bData(xLoc), 2)
                End If
            Next xLoc
        End If
        Call AddToText(vbTab & msg, CONST_xD1)
    End Sub

    ''' <summary>
    ''' Writes a "&lt;&lt;index&gt;&gt;" line with the slot's address and port, or a placeholder
    ''' once the slot's address has been cleared.
    ''' </summary>
    Private Sub DisplayIP(ByVal Index As Integer, ByVal SelCol As Integer)
        Dim msg As String
        msg = "<<" & Index & ">> "
        If CtrlSocks(Index).IPAddr = "" Then
            msg = msg & "<No IP-Address for this connection>"
        Else
            msg = msg & using2S(lg(39), CtrlSocks(Index).IPAddr, CtrlSocks(Index).IPPort) 'IP-Connection: xx - Port: xx
        End If
        Call AddToText(msg, SelCol)
    End Sub

    ''' <summary>
    ''' Shows and restores the form, then brings it to the foreground; the SetForegroundWindow
    ''' result is ignored.
    ''' </summary>
    Private Sub SetFormToVisible()
        Dim lResult As Integer

        Me.Visible = True
        Me.WindowState = FormWindowState.Normal
        lResult = SetForegroundWindow(Me.Handle.ToInt32)
    End Sub

    ''' <summary>
    ''' FormClosing calls this in service mode just before ExitProcess ends the process.
    ''' </summary>
    Private Sub DeleteIcon()
        ' Ikone entfernen
        NotifyIcon1.Visible = False

        ' Ressourcen freigeben
        NotifyIcon1.Dispose()
    End Sub

    ''' <summary>
    ''' Shows the tray icon with the form's icon and the padded title, then sets DesktopOk from
    ''' TaskbarExists; Load uses DesktopOk to decide whether to run hidden.
    ''' </summary>
    Private Sub NotifyIcon()
        With NotifyIcon1
            ' Icon unserer Form verwenden
            .Icon = Me.Icon
            .Text = " " & AppTitle & " "
            .Visible = True
        End With
        DesktopOk = TaskbarExists()
    End Sub
    ''' <summary>
    ''' Reloads the log text kept from the last run; any error, such as a missing file, is ignored
    ''' and the box stays as it was.
    ''' </summary>
    Private Sub Load_TextRTF()
        On Error Resume Next
        txt1.LoadFile(PSrvRtfFile, RichTextBoxStreamType.RichText)
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Saves the log text, ignoring errors; F10, the SAVE_PSRV_RTF atom in Timer1 and FormClosing
    ''' call it.
    ''' </summary>
    Private Sub Save_TextRTF()
        On Error Resume Next
        txt1.SaveFile(PSrvRtfFile, RichTextBoxStreamType.RichText)
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' May be called from any thread: off the UI thread it calls itself again through
    ''' AddTextCallback with Invoke, which blocks the caller until the UI thread has written the
    ''' line. On the UI thread it trims the box, formats the line, writes it to the log file and
    ''' then inserts it in colour.
    ''' </summary>
    Public Sub AddToText(ByVal msg As String, ByVal SelCol As Integer)
        Dim msgSav As String

        If txt1.InvokeRequired Then
            Dim d As New AddTextCallback(AddressOf AddToText)
            Me.Invoke(d, New Object() {[msg], [SelCol]})
        Else
            Dim SofortWrite, LogOkay As Boolean
            Dim pos As Integer
            Dim xTime As String
            Dim msglen As Integer
            Dim xmsg As String

            '- Inhalt der Textbox auf max. 60000 Bytes begrenzen!
            msgSav = ""
            msglen = Len(txt1.Text)
            ' Above 60000 characters, text is cut from the start up to the first line feed at or
            ' after position 6000. With 60010 characters and that line feed at 6042, the first
            ' 6042 go and 53968 stay; with no line feed the box is cleared.
            If msglen > 60000 Then
                ' Hidden with layout suspended so the deletion does not redraw; ReadOnly is lifted
                ' for the edit and set again afterwards.
                txt1.Visible = False
                txt1.SuspendLayout()
                txt1.ReadOnly = False
                xmsg = txt1.Text
                pos = InStr(6000, xmsg, Chr(10), CompareMethod.Text)
                If pos > 0 Then
                    txt1.SelectionStart = 0
                    txt1.SelectionLength = pos
                    txt1.SelectedText = ""
                Else
                    txt1.Text = ""
                End If
                msglen = Len(txt1.Text)
                txt1.SelectionStart = msglen
                txt1.ReadOnly = True
                txt1.ResumeLayout(False)
                txt1.PerformLayout()
                txt1.Visible = True
                xmsg = ""
            End If

            ' An empty message still triggers the trimming above but writes nothing.
            If msg = "" Then Exit Sub
            ' A line starting with a tab is a continuation line, written as it is in the given
            ' colour. Any other line gets " HH:mm:ss - " with a leading hour zero turned into a
            ' space, so 09:05:03 becomes " 9:05:03".
            If Mid(msg, 1, 1) = vbTab Then
                xmsg = msg & vbCrLf 'msg
                SofortWrite = True
            Else
                xTime = Microsoft.VisualBasic.Compatibility.VB6.Support.Format(Now, "HH:mm:ss")
                If Mid(xTime, 1, 1) = "0" Then Mid(xTime, 1, 1) = " "
                xmsg = " " & xTime & " - " & msg & vbCrLf
            End If

            ' If WriteLogFile returns False, the loop below runs a second time and shows whatever
            ' it left in msgSav as a tab line in the error colour.
            LogOkay = PSRV_FCT.WriteLogFile(xmsg, msgSav)
            ' Runs once, or twice when the log write failed; the second pass sets LogOkay, so it
            ' cannot go on.
            Do
                If SofortWrite Then
                    txt1.SelectionStart = msglen
                    ' SelCol is a QBColor palette index (0 to 15), turned into a Color through its
                    ' OLE value.
                    txt1.SelectionColor = ColorTranslator.FromOle(QBColor(SelCol))
                    txt1.SelectedText = xmsg
                Else
                    ' The first 9 characters, the space and the time, go in magenta; the rest,
                    ' from " - " on, goes in SelCol.
                    txt1.SelectionStart = msglen
                    txt1.SelectionColor = ColorTranslator.FromOle(QBColor(CONST_MAGENTA))
                    txt1.SelectedText = Mid(xmsg, 1, 9)
                    txt1.SelectionStart = msglen + 9
                    txt1.SelectionColor = ColorTranslator.FromOle(QBColor(SelCol))
                    Try
                        txt1.SelectedText = Mid(xmsg, 10)
                    Catch ex As IndexOutOfRangeException When ex.TargetSite.Name = "UpdateCaret"
                        ' Mono's RichTextBox has put the text in and failed only in its caret update
                        ' (at some word-wrap positions): the caret to the end, scrolled and drawn.
                        txt1.SelectionStart = Len(txt1.Text) : txt1.ScrollToCaret() : txt1.Invalidate()
                    End Try
                End If
                If LogOkay Then Exit Do
                msglen = Len(txt1.Text)
                LogOkay = True
                xmsg = vbTab & msgSav & vbCrLf
                SofortWrite = True
                SelCol = CONST_ERR
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Does nothing and returns True while exiting, while already running or while an unload is
    ''' pending. Otherwise it picks a local IPv4 address, shows host and address in stb1, binds to
    ''' that address on xPortNr and starts ListenerThread. It returns False when there is no IPv4
    ''' address and also after a run-time error, because L3 resumes at L2 with the result still
    ''' unset.
    ''' </summary>
    Private Function StartListener() As Boolean
        Dim Index, xPos As Integer, LclMaxIP As Integer
        Dim msg As String
        Dim LclIPAdr() As System.Net.IPAddress

        On Error GoTo L3

        If ExitRequest Then Return True
        If ListenerRunning Then Return True
        If StartUnloadTimer Then Return True
        If DO_DEBUGMODE Then Call AddToText("StartListener...", CONST_xD1)

        ' GetHostEntry("") gives the addresses of the local host, which can include IPv6 ones.
        Dim LclIpEntry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry("")
        LclMaxIP = UBound(LclIpEntry.AddressList)
        If LclMaxIP = -1 Then
            Call MsgBoxDbg("Error getting LocalIP.!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
            Return False
        End If
        ' Sized for all addresses; only the first xPos+1 entries get IPv4 addresses.
        ReDim LclIPAdr(LclMaxIP)
        Dim LocalAddr As System.Net.IPAddress
        Dim Hostname As String = ""
        xPos = -1
        LocalAddr = Nothing
        For Index = 0 To LclMaxIP           'Find All "InterNetwork"-Addresses
            If LclIpEntry.AddressList(Index).AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                xPos = xPos + 1
                LclIPAdr(xPos) = LclIpEntry.AddressList(Index)
            End If
        Next
        If xPos = -1 Then                   'No InterNetwork-Address
            Call MsgBoxDbg("Error getting LocalIP.!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
            Return False
        End If
        ' With no PServIP set the first IPv4 address is used. If PServIP does not match, the
        ' mismatch is logged and the first address is used anyway, so the listener still starts.
        If PServIP = "" Then                'Take first address
            LocalAddr = LclIPAdr(0)
            Hostname = LocalAddr.ToString
        ElseIf xPos = 0 Then                'Only one address
            LocalAddr = LclIPAdr(0)
            Hostname = LocalAddr.ToString
            If Hostname <> PServIP Then
                msg = lg(38) & ": " & PServIP  'Invalid IP-Address
                AddToText(msg, CONST_ERR)
            End If
        Else
            For Index = 0 To xPos           'Find PserIP-Address
                LocalAddr = LclIPAdr(Index)
                Hostname = LocalAddr.ToString
                If Hostname = PServIP Then Exit For
                Hostname = ""
            Next
            If Hostname = "" Then           'PserIP nicht gefunden
                msg = lg(38) & ": " & PServIP  'Invalid IP-Address
                AddToText(msg, CONST_ERR)
                LocalAddr = LclIPAdr(0)
                Hostname = LocalAddr.ToString
            End If
        End If

        stb1.Items(0).Text = "PC: " & System.Net.Dns.GetHostName()     'GetHostEntry("").HostName stays empty under Mono
        stb1.Items(1).Text = "IP: " & Hostname
        ' Binds to the chosen address only, not to all interfaces.
        LstSock = New System.Net.Sockets.TcpListener(LocalAddr, xPortNr)
        LstSock.Start()

        If DO_DEBUGMODE Then
            msg = using2S("Listener <#> started on Port: #", Hostname, CStr(xPortNr))
            AddToText(msg, CONST_xD1)
        End If

        LstThread = New Threading.Thread(AddressOf ListenerThread)
        ' Foreground, unlike the receive threads; it ends through ExitRequest or the Abort in
        ' DisconnectRcvSocks.
        LstThread.IsBackground = False
        LstThread.Start()

        ' Black address text means the listener is running; the code that stops it turns it gray.
        stb1.Items(1).ForeColor = Drawing.Color.Black
        Return True
L2:
        Exit Function
' Error path: the error is reported, and the function returns with its default result.
L3:
        Index = Err.Number
        msg = Err.Description
        Call PSRV_FCT.Display_ErrMsg(Index, msg, Me.Name, "StartListener", "")
        Resume L2
    End Function
    ''' <summary>
    ''' Aborts the listener thread, then closes each connected slot from 32 down to 0 and drops
    ''' every socket reference.
    ''' </summary>
    Private Sub DisconnectRcvSocks()
        Dim i As Integer

        ' Each failing step is reported in debug mode, and Resume Next goes on, so one bad slot
        ' does not leave the others open.
        On Error GoTo L0
        If LstThread IsNot Nothing Then
            If LstThread.IsAlive Then LstThread.Abort()
            LstThread = Nothing
        End If
        For i = 32 To 0 Step -1
            If CtrlSocks(i).Connected Then
                RcvSocks(i).Close()
                ' Lets waiting UI work run, such as AddToText calls that receive threads are
                ' making through Invoke, while the sockets close.
                System.Windows.Forms.Application.DoEvents()
                CtrlSocks(i).Connected = False
            End If
            If RcvSocks(i) IsNot Nothing Then RcvSocks(i) = Nothing
        Next i
        Exit Sub
L0:
        If DO_DEBUGMODE Then
            Dim errNr As Integer, errDesc As String
            errNr = Err.Number
            errDesc = Err.Description
            Call PSRV_FCT.Display_ErrMsg(errNr, errDesc, Me.Name, "DisconnectRcvSocks", CStr(i))
        End If
        Resume Next
    End Sub
    ''' <summary>
    ''' Reads a random-access file of 4-byte records: record 1 is a date number, records 2 and 3 are
    ''' EventsToday and StatusEventsToday. The counters are taken only when the stored date equals
    ''' today's dateI value; a file from another day leaves them as they were, and an empty file
    ''' sets both to 0.
    ''' </summary>
    Private Sub LoadCounter()
        Dim xDateNr As Integer
        On Error GoTo L1
        Dim k As Integer, errNr As Integer, errDesc As String
        Dim xTcpCnt As Long
        Dim xToday As Integer
        xToday = PSRV_FCT.dateI()
        k = FreeFile()
        FileOpen(k, PServEvCntFile, OpenMode.Random, , , 4)

        ' LOF gives the length in bytes; 0 means there are no records yet.
        xTcpCnt = LOF(k)
        If xTcpCnt > 0 Then
            FileGet(k, xDateNr, 1)
            If xDateNr = xToday Then
                FileGet(k, EventsToday, 2)
                FileGet(k, StatusEventsToday, 3)
            End If
        Else
            EventsToday = 0
            StatusEventsToday = 0
        End If
' Both the normal path and the error path close the file here; an error while closing is ignored.
Fin:
        On Error Resume Next
        FileClose(k)
        Exit Sub
L1:
        errNr = Err.Number
        errDesc = Err.Description
        Call PSRV_FCT.Display_ErrMsg(errNr, errDesc, Me.Name, "LoadCounter", PServEvCntFile)
        Resume Fin
    End Sub

    ''' <summary>
    ''' Writes today's date number and both counters to records 1 to 3; it returns True only when no
    ''' error happened, and Timer1 skips the rest of its pass on False.
    ''' </summary>
    Private Function SaveCounter() As Boolean
        On Error GoTo L1
        Dim k As Integer, xDateNr As Integer
        Dim errNr As Integer, errDesc As String

        k = FreeFile()
        FileOpen(k, PServEvCntFile, OpenMode.Random, , , 4)
        xDateNr = PSRV_FCT.dateI()
        FilePut(k, xDateNr, 1)
        FilePut(k, EventsToday, 2)
        FilePut(k, StatusEventsToday, 3)
        SaveCounter = True
Fin:
        On Error Resume Next
        FileClose(k)
        Exit Function
L1:
        errNr = Err.Number
        errDesc = Err.Description
        Call PSRV_FCT.Display_ErrMsg(errNr, errDesc, Me.Name, "SaveCounter", PServEvCntFile)
        Resume Fin
    End Function

    ''' <summary>
    ''' The click only starts SetVisibleTimer for 10 ms, so the form is shown after the click
    ''' handler has returned.
    ''' </summary>
    Private Sub NotifyIcon1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.Click
        SetVisibleTimer.Interval = 10
        SetVisibleTimer.Enabled = True
    End Sub


    ''' <summary>
    ''' Only the first activation counts; InitTimer runs InitProgram 100 ms later, once the form is
    ''' on screen.
    ''' </summary>
    Private Sub pservtcpF_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        If InitDone Then Exit Sub
        InitDone = True
        InitTimer.Interval = 100
        InitTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns False when either data file check fails or StartListener fails, and the callers then
    ''' end the application. The listener starts only with more than 1000 of headroom below 64000:
    ''' xTcpCnt1 62999 gives 1001 and starts it; 63000 gives 1000 and leaves it to Timer1. On
    ''' success it fills the status bar and starts the one-second Timer1.
    ''' </summary>
    Private Function InitProgram() As Boolean
        Dim xTcpCnt1 As Integer

        If Not CheckTcpEventDat() Then Exit Function
        If Not CheckPSrvFileDat() Then Exit Function

        Call LoadCounter()

        xTcpCnt1 = GetDiffTcpEventDat(True)
        If 64000 - xTcpCnt1 > 1000 Then
            If Not StartListener() Then Exit Function
        End If

        stb2.Items(0).Text = " 0 "
        stb2.Items(1).Text = " 0 "
        stb2.Items(2).Text = " " & EventsToday & " "
        stb2.Items(3).Text = " " & CLng(TcpEvent1Ptr.count) & " " 'long !!!
        stb2.Items(5).Text = " " & xTcpCnt1 & " "
        stb2.Items(6).Text = TagDatumZeit()

        ' Tag holds the title set in Load, so the suffix is added only once.
        If DO_DEBUGMODE Then Me.Text = CStr(Me.Tag) & " (DEBUG)"

        InitProgramDone = True
        Timer1.Interval = 1000
        Timer1.Enabled = True

        Return True
    End Function

    ''' <summary>
    ''' A plain F10 press arms GotF10Down. On Windows 8, Alt+F4 marks a user close here, because
    ''' WndProc does not count an SC_CLOSE with zero lParam there.
    ''' </summary>
    Private Sub pservtcpF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        With eventArgs

            If Not (.Shift Or .Control Or .Alt) Then
                If .KeyCode = Keys.F10 Then GotF10Down = True
            End If
            If WINDOWS_8 AndAlso (.Alt And Not (.Shift Or .Control)) Then
                If .KeyCode = Keys.F4 Then
                    IsUserClose = True
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Releasing F10 after its press saves the log and runs CaptPSrvExeFile with the log path,
    ''' waiting up to 2000 ms for it. A failed start shows lg(43) with the error number and program
    ''' path.
    ''' </summary>
    Private Sub pservtcpF_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim msg As String
        With eventArgs

            If Not (.Shift Or .Control Or .Alt) Then
                If .KeyCode = Keys.F10 Then
                    If GotF10Down Then
                        GotF10Down = False
                        Save_TextRTF()
                        On Error GoTo L1
                        Call Shell(CaptPSrvExeFile & " " & PSrvRtfFile, AppWinStyle.NormalFocus, True, 2000)
                    End If
                End If
            End If
        End With
L0:
        Exit Sub
L1:
        msg = using2S(lg(43), CStr(Err.Number), CaptPSrvExeFile) & vbCrLf
        msg = msg & "(" & Err.Description & ")"
        Call MsgBox1(msg, MsgBoxStyle.Exclamation, "")
        Resume L0
    End Sub

    ''' <summary>
    ''' Sets the title, with the line number in multi-line mode and " - SERVICE" in service mode;
    ''' Tag keeps it for InitProgram. It restores the saved placement, fills the status bars, writes
    ''' start lines to the log, then decides whether initialization runs now or later.
    ''' </summary>
    Private Sub pservtcpF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim msg2 As String
        Dim minstart As String = ""
        If RUN_SERVICE Then minstart = " - SERVICE"

        If IsMultiLine Then
            Me.Text = using2S("[#] #", CStr(xLineNr), AppTitle) & minstart
        Else
            Me.Text = AppTitle & minstart
        End If
        Me.Tag = Me.Text
        Me.BackColor = txt1.BackColor
        txt1.Dock = System.Windows.Forms.DockStyle.Fill

        ' Stored values are in twips, converted by CPixelsX/CPixelsY; FormClosing writes them back
        ' through CTwipsX/CTwipsY. With no stored value the defaults 1000, 1000, 6500 and 4000 are
        ' used.
        Me.Left = CPixelsX(CInt(GetSetting(AppTitle, "Settings", "pservtcpF_Left", CStr(1000))))
        Me.Top = CPixelsY(CInt(GetSetting(AppTitle, "Settings", "pservtcpF_Top", CStr(1000))))
        Me.Width = CPixelsX(CInt(GetSetting(AppTitle, "Settings", "pservtcpF_Width", CStr(6500))))
        Me.Height = CPixelsY(CInt(GetSetting(AppTitle, "Settings", "pservtcpF_Height", CStr(4000))))
        ' Keeps the window reachable: a start beyond the screen goes to 0, a size larger than the
        ' screen shrinks to it, and negative values become 0 or a fixed size.
        If Me.Left > ScreenWidth() Then Me.Left = 0
        If Me.Top > ScreenHeight() Then Me.Top = 0
        If Me.Width > ScreenWidth() Then Me.Width = ScreenWidth()
        If Me.Height > ScreenHeight() Then Me.Height = ScreenHeight()
        If Me.Left < 0 Then Me.Left = 0
        If Me.Top < 0 Then Me.Top = 0
        If Me.Width < 0 Then Me.Width = 579
        If Me.Height < 0 Then Me.Height = 363

        stb1.Items(0).ToolTipText = lg(3)
        stb1.Items(1).ToolTipText = lg(4)
        stb1.Items(2).ToolTipText = lg(5)
        stb1.Items(3).ToolTipText = lg(6) & " " & AppTitle
        stb1.Items(1).ForeColor = Drawing.Color.Gray

        stb2.Items(0).ToolTipText = lg(7)
        stb2.Items(1).ToolTipText = lg(8)
        stb2.Items(2).ToolTipText = lg(9)
        stb2.Items(3).ToolTipText = lg(10)
        stb2.Items(5).ToolTipText = lg(11) & xLineNr 'Empfangene Events der Lineserver-#
        stb2.Items(0).AutoSize = True
        stb2.Items(1).AutoSize = True '@1.4.4c
        stb2.Items(2).AutoSize = True
        stb2.Items(3).AutoSize = True
        stb2.Items(5).AutoSize = True
        stb1.Items(2).Text = "Port: " & xPortNr

        ' Only Major.Minor of the assembly version is shown.
        With My.Application.Info.Version
            msg2 = "V " & .Major & "." & .Minor
        End With
        stb1.Items(3).Text = msg2
        If DO_DEBUGMODE Then
            ReceiveShowCnt = CONST_AUTOCLOSE_SHOWDEBUG
        End If

        Call Load_TextRTF()
        Call AddToText(StringS("-", 70), CONST_BLACK)
        Call AddToText(DateGR() & " - " & using1S(lg(2), AppTitle) & " ...", CONST_BLACK)
        ' Marks the program as running in the registry; FormClosing sets it back to "0".
        SaveSetting(AppTitle, "Settings", "pservtcpF_Running", "1")
        ' Without a desktop, or when starting minimized outside service mode, InitProgram runs
        ' here right away and InitDone blocks the Activated path; otherwise Activated starts it
        ' through InitTimer. In service mode without a desktop the form is also hidden.
        If RUN_SERVICE Then
            Call NotifyIcon()
            If Not DesktopOk Then   'Kein Desktop/Taskbar -> Closed
                InitDone = True
                If Not InitProgram() Then
                    Call System.Windows.Forms.Application.[Exit]()
                    Exit Sub
                End If
                Me.WindowState = FormWindowState.Minimized
                Me.Visible = False
                Exit Sub
            End If
        Else
            DesktopOk = TaskbarExists()
            If StartMinimized Or Not DesktopOk Then 'StartMinimized oder -> Closed
                InitDone = True
                If Not InitProgram() Then
                    Call System.Windows.Forms.Application.Exit()
                    Exit Sub
                End If
                Me.WindowState = FormWindowState.Minimized
                Exit Sub
            End If
        End If
        ' FormClosing writes 0 (Normal) to this setting.
        Me.WindowState = CType(CInt(GetSetting(AppTitle, "Settings", "pservtcpF_WindowState", CStr(0))), FormWindowState)
    End Sub

    ''' <summary>
    ''' Takes the one-time IsUserClose flag. Outside debug mode, a user close from the system menu
    ''' or Alt+F4 is cancelled with a warning and the server keeps running. Any other close stops
    ''' the timer and sockets, saves counters and placement, handles the Windows service state in
    ''' service mode and finally saves the log.
    ''' </summary>
    Private Sub pservtcpF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim xClose As Boolean
        If IsUserClose Then
            IsUserClose = False
            xClose = True
        End If
        Dim result As Integer
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        ' Written at every close attempt, including a cancelled one.
        AddToText(lg(12), 9)
        If UnloadMode = CloseReason.UserClosing Then
            If Not DO_DEBUGMODE Then
                If xClose Then
                    AddToText(using1S(lg(13), AppTitle), 3) 'WARNING: # service is still running.!
                    eventArgs.Cancel = True
                    Exit Sub
                End If
            End If
        End If

        MousePointer = 13
        ExitRequest = True
        Timer1.Enabled = False
        ' Gives ListenerThread, which checks ExitRequest every 10 ms, time to leave its loop
        ' before the sockets are closed.
        Call pause(200)
        Call DisconnectRcvSocks()
        Call SaveCounter()

        If Me.WindowState = FormWindowState.Normal Then
            SaveSetting(AppTitle, "Settings", "pservtcpF_Left", CStr(CTwipsX(Me.Left)))
            SaveSetting(AppTitle, "Settings", "pservtcpF_Top", CStr(CTwipsY(Me.Top)))
            SaveSetting(AppTitle, "Settings", "pservtcpF_Width", CStr(CTwipsX(Me.Width)))
            SaveSetting(AppTitle, "Settings", "pservtcpF_Height", CStr(CTwipsY(Me.Height)))
        End If
        'kein Translate, da hier ein Integer gefordert wird!
        SaveSetting(AppTitle, "Settings", "pservtcpF_WindowState", CStr(0))
        SaveSetting(AppTitle, "Settings", "pservtcpF_Running", "0")

        If RUN_SERVICE Then

            ' Only states 3 and 4 go on; any other state jumps straight to the final log line.
            result = CurrentServiceState()
            Select Case result
                Case 3
                Case 4
                Case Else
                    GoTo CheckBlank
            End Select
            If result = 3 Then
                Call ServiceStateStopOk()
            Else
                Call ServiceHandler(129)
            End If

            '----- Timer 20 Sekunden
            PSRVTCP1.xTimer1(20000, 1)
            While Not PSRVTCP1.xTimer1(0, 2)
                System.Windows.Forms.Application.DoEvents()
                result = CurrentServiceState()
                If result = 3 Then              '3=STOP!,2=STOP_PENDING
                    ' ServiceStateStopOk is called again on each pass while the state stays 3.
                    Call ServiceStateStopOk()
                ElseIf result = 1 Then
                    '----- Timer 200 millisekunden
                    PSRVTCP1.xTimer1(200, 1)
                    While Not PSRVTCP1.xTimer1(0, 2)
                        System.Windows.Forms.Application.DoEvents()
                    End While
                    Exit While
                End If
            End While
        End If
CheckBlank:
        AddToText(DateGR() & " - " & using1S(lg(14), AppTitle) & " ...", CONST_BLACK)
        Save_TextRTF()
        MousePointer = 0
        If RUN_SERVICE Then
            DeleteIcon()
            ' In service mode the process ends right here, after the log has been saved.
            Call ExitProcess(0)
        End If
    End Sub

    ''' <summary>
    ''' xState keeps the previous window state between calls. Minimizing hides the form in service
    ''' mode, where the tray icon brings it back; restoring from minimized moves the caret to the
    ''' end of the log.
    ''' </summary>
    Private Sub pservtcpF_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        Static xState As System.Windows.Forms.FormWindowState

        Select Case Me.WindowState
            Case FormWindowState.Minimized
                If RUN_SERVICE Then Me.Visible = False
                xState = FormWindowState.Minimized
            Case FormWindowState.Maximized
                xState = FormWindowState.Maximized
            Case Else
                If xState = FormWindowState.Minimized Then
                    'Positioniert einen Textcursor (falls vorhanden) am Ende der MultiLine-Box!
                    txt1.Visible = False 'Workaround statt txt1.SetFocus
                    txt1.SelectionStart = 0
                    txt1.SelectionStart = Len(txt1.Text)
                    txt1.Visible = True
                End If
                xState = FormWindowState.Normal
        End Select
    End Sub
    ''' <summary>
    ''' Ctrl+A, Ctrl+E and Ctrl+R are marked handled, so the text box does not act on them.
    ''' </summary>
    Private Sub txt1_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txt1.KeyDown
        With eventArgs
            If .Control Then
                If .KeyCode = Keys.A Or .KeyCode = Keys.E Or .KeyCode = Keys.R Then
                    .Handled = True
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Finds the first xDevice entry with the peer's address. An entry with an empty DeviceKey
    ''' rejects the connection; otherwise the slot's DeviceIndex is set. If the device still has a
    ''' ReceiveErrPort equal to this peer port, the value is cleared and the connection refused
    ''' once, so a second attempt from that port passes. Finally the connection is refused if
    ''' another connected slot from 1 up already serves the same address.
    ''' </summary>
    Private Function Check_IPConnection(ByVal Index As Integer) As Boolean
        Dim AKey_Message As Boolean, DevIndex As Integer, msg As String, ix As Integer

        For ix = 1 To LineDeviceCount
            If xDevice(ix).IPAddr = CtrlSocks(Index).IPAddr Then
                If xDevice(ix).DeviceKey = "" Then
                    AKey_Message = True
                    Exit For
                End If
                CtrlSocks(Index).DeviceIndex = ix
                DevIndex = ix
                ' ReceiveErrPort is used as a Boolean here: any nonzero port counts as set.
                If xDevice(ix).ReceiveErrPort Then
                    If xDevice(ix).ReceiveErrPort = CtrlSocks(Index).IPPort Then
                        'Letzte Verbindung mit ReceiveError, Port vom gleichen Gerät identisch:
                        'Verbindung vorzeitig beenden.!
                        If DO_DEBUGMODE Then
                            Call DisplayIP(Index, CONST_MAGENTA)
                            msg = vbTab & "Verbindung wird vorzeitig beendet.! (Zuvor ReceiveError)"
                            AddToText(msg, CONST_MAGENTA)
                        End If
                        ' Cleared before the rejection, so only one connection is refused per
                        ' recorded error.
                        xDevice(ix).ReceiveErrPort = Nothing
                        Return False
                    End If
                    xDevice(ix).ReceiveErrPort = Nothing
                End If
                Exit For
            End If
        Next ix

        ' DevIndex stays 0 both when no entry matched and when the matching entry had no key,
        ' since that branch leaves before DevIndex is set.
        If DevIndex = 0 Then
            If DO_DEBUGMODE Then
                Call DisplayIP(Index, CONST_MAGENTA)
                If AKey_Message Then
                    msg = vbTab & "Verbindung wird vorzeitig beendet.! (AES-Key nicht gesetzt)"
                Else
                    msg = vbTab & "Verbindung wird vorzeitig beendet.! (Unbekannte IP-Adresse)"
                End If
                AddToText(msg, CONST_MAGENTA)
            End If
            Return False
        End If

        ' Slot 0 and this slot are skipped; the scan ends at the first slot never used.
        For ix = 1 To CONST_LSERV_CONNECTIONS_MAX
            If ix <> Index Then
                If Not CtrlSocks(ix).HasBeenUsed Then Exit For
                If CtrlSocks(ix).Connected Then
                    If CtrlSocks(ix).IPAddr = CtrlSocks(Index).IPAddr Then
                        'Existing Connection with same IP in use
                        'Neue Verbindung vorzeitig beenden.!
                        If DO_DEBUGMODE Then
                            Call DisplayIP(Index, CONST_MAGENTA)
                            msg = vbTab & "Verbindung wird vorzeitig beendet.! (Verbindung zu IP-Adresse besteht bereits)"
                            AddToText(msg, CONST_MAGENTA)
                        End If
                        Return False
                    End If
                End If
            End If
        Next ix
        Return True
    End Function

    ''' <summary>
    ''' A telegram is one identifier byte followed by up to 15 AES blocks of 16 bytes, so bCount 49
    ''' gives DataLen 48 and three blocks. The blocks are decrypted and their payload joined into
    ''' Block0Data, then checked against the device's type, serial and the rules for the identifier.
    ''' The payload is cut into records, stored through PutIntoTcpEventDat, and the result goes back
    ''' as one byte. Validation failures before the device checks end without a reply and leave
    ''' CancelConnection False, so ReceiveThread waits for more data.
    ''' </summary>
    Private Sub Handle_IPData(ByVal Index As Integer, ByRef bData() As Byte, ByVal bCount As Integer, ByRef CancelConnection As Boolean)

        '****************************************************************************************************************
        'LSERV->PC:             ReturnCode (1 Byte)
        '                       01  FILE BUSY
        '                       02  FILE OVERFLOW
        '                       03  FILE OTHER ERROR
        '                       11  SocketNextBusy
        '                       101 Invalid / Valid-Failed IP-Address
        '                       102 Invalid Device Type Data
        '                       103 Invalid Device Type Data
        '                       104 Invalid Device SNr.
        '                       105 Invalid Data
        '                       106 Wrong Event Modulo
        '                       107 Inactive Device
        '****************************************************************************************************************

        Static EvtFill As Boolean

        Dim DeviceTyp As Byte, DeviceMschNr As Integer, DeviceKey As String, DeviceAkStatus As Boolean
        Dim RetCode As Integer, uBsy As Boolean, xDoReplace As Boolean
        Dim A1, A2, A1start, A2start As Byte
        Dim BlockNr, NewDevSNr As Integer, NewDevTyp As Byte
        Dim i As Integer
        Dim Loc(15) As Byte
        On Error GoTo L10
        Dim DataLen, BlockCnt, LocIx, FirstByte, FoundIx, DevIndex, BlockLen, SubMaxLen, MaxLen, sel As Integer
        Dim SendResponse() As Byte
        Dim DateNow, TimeNow, str3 As String
        Dim errNr As Integer, errDesc As String
        Dim msg, msg1, tmp, str, Str1, Str2 As String
        Dim Block0Data As String
        Dim tmpPos, tmpl As Integer
        Dim xevent As PSTCP_ER.TcpEventType
        ReDim xevent.xevent(15)
        Dim IPAddr, IPPort As String

        DeviceKey = ""
        Block0Data = ""
        CancelConnection = False

        IPAddr = CtrlSocks(Index).IPAddr
        IPPort = CtrlSocks(Index).IPPort

        ' DataLen counts only the block bytes; both the upper bound and the modulo test must pass
        ' before any decryption.
        DataLen = bCount - 1
        If DataLen > 240 Then     '15 * 16 max
            If DO_DEBUGMODE Then Call AddToText("DATA-Error (DataLen > 241)", CONST_xD1)
            Exit Sub
        End If
        If DataLen Mod 16 <> 0 Then
            If DO_DEBUGMODE Then
                msg = "AES-Error (Block modulo 16 failed)"
                AddToText(msg, CONST_xD1)
                Call DisplayIPData(IPAddr, IPPort, DataLen, bData)
            End If
            Exit Sub
        End If
        FoundIx = 0
        'Entschluesseln: Key von Konfiguration laden!
        If bData(0) = &HFF Then
            DeviceTyp = &HFF
            DeviceMschNr = -1
            DeviceKey = AES(False)
            DeviceAkStatus = True
        Else
            DevIndex = CtrlSocks(Index).DeviceIndex
            If DevIndex > 0 Then
                If DevIndex <= LineDeviceCount Then
                    If xDevice(DevIndex).IPAddr = IPAddr Then
                        DeviceTyp = valHexStrB(xDevice(DevIndex).DeviceTyp)
                        DeviceMschNr = valHexStrI(xDevice(DevIndex).DeviceSNr)
                        DeviceKey = xDevice(DevIndex).DeviceKey
                        DeviceAkStatus = xDevice(DevIndex).AkStatus
                        FoundIx = DevIndex
                    End If
                End If
            End If
            If FoundIx = 0 Then
                ' 101 goes back through FIN as the one-byte reply.
                RetCode = 101     'Invalid / Valid-Failed IP-Address
                GoTo FIN
            End If
        End If

        ' Only identifiers 0x00 to 0x0C and 0xFF are processed; any other one ends without a
        ' reply.
        Select Case bData(0)
            Case &H0, &H1, &H2, &H3, &H4, &H5, &H6, &H7, &H8, &H9, &HA, &HB, &HC, &HFF
            Case Else
                If DO_DEBUGMODE Then
                    msg = using2S("Unknown Message Identifier: 0x# (#) received.!", hex0(bData(0), 2), CStr(bData(0)))
                    AddToText(msg, CONST_xD1)
                    Call DisplayIPData(IPAddr, IPPort, DataLen, bData)
                End If
                Exit Sub
        End Select

        BlockCnt = DataLen \ 16
        ' BlockLen is the index of each block's first byte: 1, 17, 33 and so on, because byte 0
        ' holds the identifier.
        For BlockLen = 1 To DataLen Step 16
            BlockNr = BlockNr + 1
            For i = 0 To 15
                Loc(i) = bData(BlockLen + i)
            Next i
            ' Decrypted in place in Loc with the device key.
            AES.Decrypt4(Loc, DeviceKey, 10)
            ' In the decrypted first byte, high nibble 1 marks the last block and high nibble 0 a
            ' block that is followed by more; the low nibble is the number of bytes used in the
            ' block. A middle block must use all 15 and must not be last; a final block must use 1
            ' to 15 and must be the last by count.
            FirstByte = Loc(0)
            LocIx = FirstByte And &HF           'Restlänge
            If (FirstByte And &HF0) > 0 Then    'Erstes Nibble gesetzt?
                If (FirstByte And &HF0) <> &H10 Then   '1. Nibble <> 0x01?
                    If DO_DEBUGMODE Then
                        msg = "AES-Error (Bit4 not set in first Byte)"
                        AddToText(msg, CONST_xD1)
                        Call DisplayIPData(IPAddr, IPPort, DataLen, bData)
                    End If
                    Exit Sub
                End If
                If LocIx = 0 Then                   'Restlänge = 0?
                    If DO_DEBUGMODE Then
                        msg = "AES-Error (Blocklen=0 in first Byte)"
                        AddToText(msg, CONST_xD1)
                        Call DisplayIPData(IPAddr, IPPort, DataLen, bData)
                    End If
                    Exit Sub
                End If
                ' With and without debug mode this ends without a reply; only the logging differs.
                If BlockNr <> BlockCnt Then         '1.2.14
                    If DO_DEBUGMODE Then
                        msg = "AES-Error (Block not last block)"
                        AddToText(msg, CONST_xD1)
                        Call DisplayIPData(IPAddr, IPPort, DataLen, bData)
                        Exit Sub
                    Else
                        GoTo Done
                    End If
                End If
            Else
                If LocIx <> 15 Then                 'Restlänge <> 15?
                    If DO_DEBUGMODE Then
                        msg = "AES-Error (Blocklen <> 15)"
                        AddToText(msg, CONST_xD1)
                        Call DisplayIPData(IPAddr, IPPort, DataLen, bData)
                    End If
                    Exit Sub
                End If
                If BlockNr = BlockCnt Then          '1.2.14
                    If DO_DEBUGMODE Then
                        msg = "AES-Error (Block should be not the last block)"
                        AddToText(msg, CONST_xD1)
                        Call DisplayIPData(IPAddr, IPPort, DataLen, bData)
                    End If
                    Exit Sub
                End If
            End If

            ' Block 1 carries the device type in byte 1 and the serial starting at byte 2, with
            ' payload from byte 6. A single final block with first byte 0x17 gives payload bytes 6
            ' and 7, two characters; first byte 0x15 gives none. Later blocks carry payload from
            ' byte 1.
            If BlockNr = 1 Then
                NewDevTyp = Loc(1)                          'Device-Typ
                NewDevSNr = Extract_DeviceSNr(2, Loc)       'Device Mschn-Nr
                For i = 6 To LocIx
                    Block0Data = Block0Data & Chr(Loc(i))
                Next i
            Else
                For i = 1 To LocIx
                    Block0Data = Block0Data & Chr(Loc(i))
                Next i
            End If
        Next BlockLen

        'MASCHINEN_TYP
        Select Case NewDevTyp
            ' For these types, a decrypted type or serial that differs from the slot's device
            ' starts a search of later xDevice entries with the same address. The stored texts are
            ' compared, with type as 2 hex digits and serial as 8; a match switches the slot to
            ' that entry, with its active flag.
            Case &H22, &H4B, &H4F
                If NewDevTyp <> DeviceTyp OrElse NewDevSNr <> DeviceMschNr Then
                    Str2 = hex0(NewDevTyp, 2)
                    Str1 = hex0(NewDevSNr, 8)
                    For DevIndex = FoundIx + 1 To LineDeviceCount
                        If xDevice(DevIndex).IPAddr = IPAddr Then
                            If xDevice(DevIndex).DeviceTyp = Str2 Then
                                If xDevice(DevIndex).DeviceSNr = Str1 Then
                                    DeviceTyp = NewDevTyp
                                    DeviceMschNr = NewDevSNr
                                    DeviceAkStatus = xDevice(DevIndex).AkStatus
                                    CtrlSocks(Index).DeviceIndex = DevIndex
                                    FoundIx = DevIndex
                                    Exit For
                                End If
                            End If
                        End If
                    Next DevIndex
                End If
        End Select

        ' A type mismatch gives 102 for the first list of types and 103 for every other value.
        If NewDevTyp <> DeviceTyp Then
            Select Case NewDevTyp
                Case &H11, &H12, &H13, &H15, &H16, &H18, &H22, &H32, &H34, &H36, &H3C, &H3E, &H3F, &H4B, &H4F
                    RetCode = 102     'Invalid Device Type Data
                    GoTo FIN
                Case &H14, &H17, &H19, &H1B, &H1C, &H1D, &H1E, &H1F, &H20, &H21, &H23, &H25, &H26, &H27, &H28, &H29, _
                     &H2A, &H2B, &H2C, &H2D, &H2E, &H2F, &H30, &H31, &H33, &H35, &H37, &H39, &H3A, &H3B, &H3D, &H40, _
                     &H42, &H43, &H44, &H45, &H46, &H47, &H48, &H49, &H4A, &H4C, &H4E
                    RetCode = 103     'Invalid Device Type Data
                    GoTo FIN
                Case Else
                    RetCode = 103     'Invalid Device Type Data
                    GoTo FIN
            End Select
        End If
        'MASCHINEN_NR!!!
        If NewDevSNr <> DeviceMschNr Then
            RetCode = 104     'Invalid Device SNr
            GoTo FIN
        End If

        'DATA_NR   !!! nur bei Alarm relevant!
        If bData(0) > 0 Then    'bData(0) = EventDatenTyp
            Select Case bData(0)
                ' Length rules by identifier: 1, 3, 7 and 9 allow no payload; 5 and 2, 4, 6, 8, A
                ' need exactly two bytes, kept as the alarm-number pair; B and C allow no payload
                ' and only types 22, 4B and 4F; 0xFF needs 48 bytes. xDoReplace is set for 5, 6
                ' and 0xFF and passed to PutIntoTcpEventDat.
                Case &H1, &H3, &H7, &H9     'Mehrere Alarme
                    If Len(Block0Data) <> 0 Then
                        RetCode = 105     'Invalid Data
                        GoTo FIN
                    End If
                    '--------------------------------------------------------------------------------------------------
                Case &H5        'SingleAlarm mit Startpuffer-Nr.
                    If Len(Block0Data) <> 2 Then
                        RetCode = 105     'Invalid Data
                        GoTo FIN
                    End If
                    'DATA_NR
                    A1start = Asc(Mid(Block0Data, 1, 1))
                    A2start = Asc(Mid(Block0Data, 2, 1))
                    xDoReplace = True
                    '--------------------------------------------------------------------------------------------------
                Case &H2, &H4, &H6, &H8, &HA    'Single Alarm
                    If Len(Block0Data) = 2 Then
                        'DATA_NR
                        A1 = Asc(Mid(Block0Data, 1, 1))
                        A2 = Asc(Mid(Block0Data, 2, 1))
                    Else
                        RetCode = 105     'Invalid Data
                        GoTo FIN
                    End If
                    If bData(0) = &H6 Then xDoReplace = True
                    '--------------------------------------------------------------------------------------------------
                Case &HB, &HC   'Status oder Keep-Alive
                    If Len(Block0Data) <> 0 Then
                        RetCode = 105     'Invalid Data
                        GoTo FIN
                    End If
                    Select Case DeviceTyp
                        Case &H22, &H4B, &H4F
                        Case Else
                            RetCode = 105    'Invalid Data
                            GoTo FIN
                    End Select
                    '--------------------------------------------------------------------------------------------------
                Case &HFF       'Maschinen+Signatur Daten lesen
                    If Len(Block0Data) <> 48 Then
                        RetCode = 105     'Invalid Data
                        GoTo FIN
                    End If
                    xDoReplace = True
                    '--------------------------------------------------------------------------------------------------
                Case Else
                    RetCode = 105     'Invalid Data
                    GoTo FIN
            End Select

            ' For identifiers other than 0xFF, the payload is replaced by the identifier plus
            ' seven bytes from DateString (MM-dd-yyyy) and TimeString. Each two-digit pair becomes
            ' one character through valB, so 13:45:09 ends in the values 13, 45 and 9.
            If bData(0) <> &HFF Then
                Block0Data = Chr(bData(0))      '=Status
                'Datum/Zeit: Jahr Monat Tag Stunden Minuten Sekunden
                DateNow = DateString
                str3 = Mid(DateNow, 7, 4) & Mid(DateNow, 1, 2) & Mid(DateNow, 4, 2)
                TimeNow = TimeString
                str3 = str3 & Mid(TimeNow, 1, 2) & Mid(TimeNow, 4, 2) & Mid(TimeNow, 7, 2)
                For i = 1 To Len(str3) Step 2
                    Block0Data = Block0Data & Chr(valB(Mid(str3, i, 2)))
                Next i
                ' The padding makes the record exactly SubMaxLen long: 1+7+2 = 10 for the first
                ' list, 1+7+6 = 14 for 22, 4B and 4F, and 8 with none, so each such telegram gives
                ' one record.
                Select Case DeviceTyp
                    Case &H15, &H16, &H18, &H32, &H34, &H36, &H3C, &H3E, &H3F
                        Block0Data = Block0Data & Chr(0) & Chr(0)
                    Case &H22, &H4B, &H4F
                        Block0Data = Block0Data & StringC(Chr(0), 6)
                    Case Else
                End Select
            End If
        End If
        ' Any identifier other than 6 resets the device's status-6 state. A first 6 is stored and
        ' arms Cancel6NextOk. A second one in a row is not stored: it starts CancelTimer, cancels
        ' the connection and raises Cancel6ErrCnt2, and more than 3 of these set StartUnloadTimer.
        ' While CancelTimer is above 0, every 6 cancels the connection at once. None of these
        ' cancelling paths sends a reply.
        If FoundIx > 0 Then
            DevIndex = FoundIx
            If bData(0) <> &H6 Then
                xDevice(DevIndex).Cancel6ErrCnt2 = 0
                xDevice(DevIndex).Cancel6NextOk = False
                xDevice(DevIndex).CancelTimer = 0
            Else    'bData(0) = &H6
                If xDevice(DevIndex).CancelTimer > 0 Then      'Wurde Timer bereits gesetzt?
                    If DO_DEBUGMODE Then
                        Call DisplayIP(Index, CONST_MAGENTA)
                        msg = vbTab & "Verbindung wird vorzeitig beendet.! (Zuvor zweimal Status=6 empfangen)"
                        msg = msg & using1I(" - Ok in # Sek.", xDevice(DevIndex).CancelTimer * CONST_SECS_START_STOP_EVENTS)
                        AddToText(msg, CONST_MAGENTA)
                    End If
                    CancelConnection = True
                    Exit Sub
                End If
                If xDevice(DevIndex).Cancel6NextOk Then
                    If DO_DEBUGMODE Then
                        Call DisplayIP(Index, CONST_MAGENTA)
                        msg = vbTab & "Wird wegen zweitem Status=6 einmal geschlossen.!"
                        AddToText(msg, CONST_MAGENTA)
                    End If
                    ' CancelTimer counts Timer1 passes, which happen once per
                    ' CONST_SECS_START_STOP_EVENTS seconds, so AcceptCancelTimer is converted from
                    ' seconds into passes.
                    xDevice(DevIndex).CancelTimer = AcceptCancelTimer \ CONST_SECS_START_STOP_EVENTS
                    xDevice(DevIndex).Cancel6NextOk = False
                    CancelConnection = True
                    incrI(xDevice(DevIndex).Cancel6ErrCnt2, 1)
                    If xDevice(DevIndex).Cancel6ErrCnt2 > 3 Then
                        Call DisplayIP(Index, CONST_ERR)
                        If xLG_PG = 1 Then 'Deutsch
                            msg = vbTab & "Zu viele Verbindungsfehler.!"
                        Else               'Else: 1.2.28
                            msg = vbTab & "Connection error count too high.!"
                        End If
                        AddToText(msg, CONST_ERR)
                        StartUnloadTimer = True
                        Exit Sub
                    End If
                    GoTo Done
                End If
                If DO_DEBUGMODE Then
                    Call DisplayIP(Index, CONST_MAGENTA)
                    msg = vbTab & "Status=6 wird einmal weitergeleitet."
                    AddToText(msg, CONST_MAGENTA)
                End If
                xDevice(DevIndex).Cancel6NextOk = True
            End If
        End If

        ' SubMaxLen is the length of one record of payload for each device type; 0xFF uses 8, so a
        ' 48-byte 0xFF payload gives 6 records.
        Select Case DeviceTyp
            Case &H15, &H16, &H18, &H32, &H34, &H36, &H3C, &H3E, &H3F
                SubMaxLen = 10
            Case &H22, &H4B, &H4F
                SubMaxLen = 14
            Case &H17, &H19, &H1B, &H1C, &H1D, &H1E, &H1F, &H20, &H21, &H23, &H25, &H26, &H27, &H28, &H29, _
                 &H2A, &H2B, &H2C, &H2D, &H2E, &H2F, &H30, &H31, &H33, &H35, &H37, &H39, &H3A, &H3B, &H3D, &H40, _
                 &H42, &H43, &H44, &H45, &H46, &H47, &H48, &H49, &H4A, &H4C, &H4E
                SubMaxLen = 8
            Case Else
                SubMaxLen = 8
        End Select

        MaxLen = Len(Block0Data)
        ' With 10-byte records, 48 bytes leave 8 over and give 106.
        If MaxLen Mod SubMaxLen <> 0 Then
            RetCode = 106     'Wrong Modulo
            GoTo FIN
        End If

        ' EvtFill is Static, so it is one flag for this form, shared by all receive threads
        ' whose callers hold FileLock. It is cleared at L6 and at L10. Any exit added between here
        ' and L6 must pass through L6, or every later telegram is answered with 1 (FILE BUSY).
        If EvtFill Then
            RetCode = 1
            GoTo FIN
        End If
        EvtFill = True

        'Zweites Datenpaket innerhalb einer Verbindung: identische Daten werden verworfen
        If CtrlSocks(Index).IPData <> "" Then
            If DO_DEBUGMODE Then
                Call DisplayIP(Index, CONST_xD1)    '1.2.32
                msg = vbTab & "2 Datenpakete innerhalb einer Verbindung empfangen.!"
                AddToText(msg, CONST_xD1)
            End If
            If CtrlSocks(Index).IPData = Block0Data Then
                If DO_DEBUGMODE Then
                    msg = vbTab & "Datenpakete sind identisch."
                    AddToText(msg, CONST_xD1)
                    msg = vbTab & "2. Datenpaket wird verworfen."
                    AddToText(msg, CONST_xD1)
                    RetCode = 0
                    GoTo L6
                Else
                    GoTo L4
                End If
            End If
            If DO_DEBUGMODE Then
                msg = vbTab & "Datenpakete sind unterschiedlich."
                AddToText(msg, CONST_xD1)
                msg = vbTab & "2. Datenpaket wird verarbeitet."
                AddToText(msg, CONST_xD1)
            End If
        End If
L4:
        ' Record layout: byte 0 type, the serial from index 1 on, record data from byte 5 (at most
        ' 10 bytes, as the loop stops at 9), and byte 15 the identifier. For a 10-byte record,
        ' bytes 13 and 14 hold the padding zeros, which the alarm pair overwrites for identifiers
        ' 5, 2, 4, 6, 8 and A.
        CtrlSocks(Index).IPData = Block0Data
        xevent.xevent(0) = DeviceTyp
        Call Insert_DeviceSNr(DeviceMschNr, 1, xevent.xevent)

        For tmpPos = 1 To MaxLen Step SubMaxLen
            For tmpl = 0 To SubMaxLen - 1
                xevent.xevent(5 + tmpl) = Asc(Mid(Block0Data, tmpPos + tmpl, 1))
                If tmpl = 9 Then Exit For
            Next tmpl
            xevent.xevent(15) = bData(0)
            Select Case bData(0)
                Case &H5    'SingleAlarm mit Startpuffer-Nr.
                    xevent.xevent(13) = A1start
                    xevent.xevent(14) = A2start
                Case &H2, &H4, &H6, &H8, &HA    'Single Alarm
                    xevent.xevent(13) = A1
                    xevent.xevent(14) = A2
            End Select

            ' The first nonzero result stops the remaining records and becomes the reply; 3 also
            ' asks the listener to stop.
            RetCode = PutIntoTcpEventDat(xevent, xDoReplace)
            If RetCode <> 0 Then
                If RetCode = 3 Then   '1.2.36
                    StopListenerRequest = True
                End If
                Exit For
            End If
        Next tmpPos
' Both the normal path and the duplicate path release EvtFill here.
L6:
        EvtFill = False
FIN:
        ' A telegram that passed every check is still answered with 107 for an inactive device,
        ' and with 11 on slot 0, which overrides 107.
        If RetCode = Nothing Then
            If Not DeviceAkStatus Then
                RetCode = 107   'Inactive Device
            End If
            If Index = Nothing Then
                RetCode = 11    'NextBusy: Jede andere Verbindung ungültig!
            End If
        End If
        If RetCode <> Nothing Then
            Select Case RetCode
                ' 11 and 107 are logged only in debug mode; every other nonzero code is always
                ' logged in the error colour.
                Case 11, 107        'Suppress
                    tmp = lg(36) & " - "        '36: Ignoring
                    sel = 4
                Case Else
                    tmp = lg(26) & " - "        '26: Socket error
                    sel = CONST_ERR
                    uBsy = True                 '1.4.9
            End Select
            If DO_DEBUGMODE Or uBsy Then
                Call DisplayIP(Index, sel)
                msg = vbTab & tmp & Me.Name & using2I(":xsock_DataArrival (Index=#, ReturnCode=#)", Index, RetCode)
                AddToText(msg, sel)
            End If
            str = hex0(NewDevTyp, 2) & "." & hex0(NewDevSNr, 8)
            Select Case RetCode
                Case 1
                    msg1 = "FILE BUSY"
                Case 2
                    msg1 = "FILE OVERFLOW"
                Case 3
                    msg1 = "FILE OTHER ERROR"
                Case 11
                    msg1 = using1S("SOCKET NEXT BUSY - IP: #", IPAddr)
                Case 101
                    msg1 = lg(38) & ": " & IPAddr        'Invalid IP-Address
                Case 102
                    msg1 = using1S(lg(40), str)          'DeviceTyp.DeviceSNr
                Case 103
                    msg1 = using1S("INVALID DEVICE TYPE: #", str) 'DeviceTyp.DeviceSNr
                Case 104
                    msg1 = using1S(lg(41), str)          'Invalid Device MSchNr
                Case 105
                    msg1 = using1S("INVALID DATA - DEVICE: #", str) 'DeviceTyp.DeviceSNr
                Case 106
                    msg1 = using1S("WRONG EVENT MODULO - DEVICE: #", str) 'DeviceTyp.DeviceSNr
                Case 107
                    msg1 = using1S("INACTIVE DEVICE: #", str)            'DeviceTyp.DeviceSNr
                Case Else
                    msg1 = using2S("UNKNOWN ERROR: # - DEVICE: #", CStr(RetCode), str) 'can't Occur!
            End Select
            If DO_DEBUGMODE Or uBsy Then
                msg = vbTab & "(" & lg(37) & ": " & msg1 & ")" '37=Error
                AddToText(msg, sel)
            End If
        End If
        ' The only reply: one byte holding the low 8 bits of RetCode, 0 meaning stored.
        ReDim SendResponse(0)
        SendResponse(0) = CByte(RetCode And &HFF)
        RcvSocks(Index).Send(SendResponse, 1, Net.Sockets.SocketFlags.None)
Done:
        Exit Sub
' A run-time error anywhere clears EvtFill, logs the slot and byte count, and cancels the
' connection without a reply.
L10:
        EvtFill = False
        errNr = Err.Number
        errDesc = Err.Description
        Call xsockErrMsg(Index, errNr, errDesc, "Handle_IPData", using2I("Index=#, BytesTotal=#", Index, bCount))
        CancelConnection = True
        Resume Done
    End Sub

    '***** TIMER ******************************************************************************************

    Private Sub UnloadTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UnloadTimer.Tick
        ' Runs once; it ends the application unless a close is already under way.
        UnloadTimer.Enabled = False
        If ExitRequest Then Exit Sub

        System.Windows.Forms.Application.[Exit]()
    End Sub

    ''' <summary>
    ''' InProgress guards against a second tick entering while DoEvents runs in the wait loops
    ''' below. Each tick refreshes the connection counts; the rest runs once per
    ''' CONST_SECS_START_STOP_EVENTS bucket of the current second. That pass handles the atoms,
    ''' minute and half-hour work, status-6 timers, event-file headroom, listener restart and
    ''' network changes.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        Static mySeqNoDone(11) As Integer
        Static InProgress As Boolean, once As Boolean, CheckLineCnt As Integer
        Static LineDone, Save_RTF, Umloff As String
        Dim LineNotActive As Boolean
        Dim xC, ix As Integer
        Dim AtomNr As Short
        Dim LstItmText, msg As String
        Dim pEvtCntMax As Integer
        Dim ii, Index As Integer

        If InProgress Then Exit Sub
        InProgress = True

        If ExitRequest Then
            Timer1.Enabled = False
            Exit Sub
        End If
        ' In service mode the application ends as soon as the service is no longer in state 4.
        If RUN_SERVICE Then
            If CurrentServiceState() <> 4 Then  'ServiceStateRunning = 4
                Timer1.Enabled = False
                System.Windows.Forms.Application.[Exit]()
                Exit Sub
            End If
        End If

        For ii = 0 To CONST_LSERV_CONNECTIONS_MAX
            If CtrlSocks(ii).HasBeenUsed Then ix = ix + 1
            If CtrlSocks(ii).Connected Then xC = xC + 1
        Next ii
        ' Shows whichever is larger: slots connected now, or accepts since the last tick.
        xC = MaxI(xC, xConnectCnt)
        xConnectCnt = Nothing
        stb2.Items(0).Text = " " & ix & " "
        stb2.Items(1).Text = " " & xC & " "
        stb2.Items(2).Text = " " & EventsToday & " "
        stb2.Items(3).Text = " " & CLng(TcpEvent1Ptr.count) & " " 'long !!!

        ' Atom names are built once with a trailing NUL, as the global atom functions receive
        ' them.
        If Not once Then
            LineDone = using1I("CHECK_PSRV_FILE_#", xLineNr) & vbNullChar
            Save_RTF = using1I("SAVE_PSRV_RTF_#", xLineNr) & vbNullChar
            Umloff = using1I("LINE_#_UMMELD", xLineNr) & vbNullChar
            once = True
        End If
        ' The LineDone atom means the PSERV file must be checked again: the listener is asked to
        ' stop, with up to 1 s to do so, and the file is checked. On failure the pass ends and the
        ' atom stays, so the next pass retries; on success the atom is deleted and the listener
        ' can restart below.
        AtomNr = GlobalFindAtom(LineDone) 'Atom checked
        If AtomNr <> 0 Then           'Line is not running, PSERV-file invalid!
            StopListenerRequest = True
            xTimer2(1000, 1)
            While Not xTimer2(0, 2)
                System.Windows.Forms.Application.DoEvents()
                If Not ListenerRunning Then Exit While
            End While
            stb1.Items(1).ForeColor = Drawing.Color.Gray
            If Not CheckPSrvFileDat() Then GoTo State3
            AtomNr = GlobalDeleteAtom(AtomNr)
        End If

        ' The current second divided by the bucket size gives the slot in mySeqNoDone. The first
        ' tick in a bucket clears all marks and does the full pass; later ticks in the same bucket
        ' only refresh the event count and skip to State3.
        Index = valI(Microsoft.VisualBasic.Right(TimeString, 2)) \ CONST_SECS_START_STOP_EVENTS
        If mySeqNoDone(Index) = 0 Then
            Array.Clear(mySeqNoDone, 0, mySeqNoDone.Length)
            mySeqNoDone(Index) = 1
        Else
            pEvtCntMax = GetDiffTcpEventDat(False)
            stb2.Items(5).Text = " " & pEvtCntMax & " "
            GoTo State3
        End If

        pEvtCntMax = GetDiffTcpEventDat(True)
        stb2.Items(5).Text = " " & pEvtCntMax & " "

        ' Bucket 0 is the start of each minute.
        If Index = 0 Then
            CheckLogFile = True
            LstItmText = TagDatumZeit()
            stb2.Items(6).Text = LstItmText
            If Microsoft.VisualBasic.Right(LstItmText, 5) = "00:00" Then
                ' The log reports events minus status events, and then both counters start again
                ' from 0. With EventsToday 120 and StatusEventsToday 20 it reports 100.
                EventsToday = EventsToday - StatusEventsToday
                If EventsToday < 0 Then EventsToday = 0
                Call AddToText(DateGR() & " - " & lg(15), 3) 'EOD - EVENTS COUNTER RESET
                Call AddToText(using1I(lg(16), EventsToday), CONST_BLUE)
                EventsToday = Nothing
                StatusEventsToday = Nothing
                stb2.Items(2).Text = " " & EventsToday & " "
            End If
            ' When the time text ends in 00 or 30, devices with no running CancelTimer lose their
            ' status-6 counts, and the counters are saved; a failed save skips the rest of the
            ' pass.
            If Microsoft.VisualBasic.Right(LstItmText, 2) = "30" Or Microsoft.VisualBasic.Right(LstItmText, 2) = "00" Then
                For ii = 1 To LineDeviceCount
                    If xDevice(ii).CancelTimer = Nothing Then
                        xDevice(ii).Cancel6ErrCnt2 = Nothing
                        xDevice(ii).Cancel6NextOk = False
                    End If
                Next ii
                If Not SaveCounter() Then GoTo State3
            End If
        End If

        'SaveRtf Handling
        AtomNr = GlobalFindAtom(Save_RTF)
        If AtomNr <> 0 Then
            Save_TextRTF()
            AtomNr = GlobalDeleteAtom(AtomNr)
        End If

        'Line-Server Handle
        AtomNr = GlobalFindAtom(Umloff)      'UmladeIn-Line-Meld. Status +
        If AtomNr = 0 Then     'UmladeIn-Line-Meld. Status -
            CheckLineCnt = Nothing
        ElseIf CheckLineActive(pEvtCntMax) Then
            CheckLineCnt = Nothing
        Else
            incrI(CheckLineCnt, 1)
            If CheckLineCnt > 24 Then
                If DO_DEBUGMODE Then
                    msg = "Status: UM+ wird zurückgesetzt."
                    AddToText(msg, CONST_xD1)
                End If
                AtomNr = GlobalDeleteAtom(AtomNr)
                CheckLineCnt = Nothing
            Else
                If ListenerRunning Then         '1.2.32
                    If DO_DEBUGMODE Then
                        msg = "Status: UM+, jedoch Line-Server nicht verfügbar.!"
                        AddToText(msg, CONST_xD1)
                    End If
                    StopListenerRequest = True
                    xTimer2(1000, 1)
                    While Not xTimer2(0, 2)
                        System.Windows.Forms.Application.DoEvents()
                        If Not ListenerRunning Then Exit While
                    End While
                    stb1.Items(1).ForeColor = Drawing.Color.Gray
                End If
                LineNotActive = True
            End If
        End If

        'CancelTimer decrementieren
        For ii = 1 To LineDeviceCount
            If xDevice(ii).CancelTimer > 0 Then
                incrI(xDevice(ii).CancelTimer, -1)
            End If
        Next

        ' Less than 1000 of headroom below 64000 stops the listener: pEvtCntMax 63500 leaves 500
        ' and stops it. With more room, a stopped listener restarts only if the line is active and
        ' a numbered slot is free.
        If 64000 - pEvtCntMax < 1000 Then
            StopListenerRequest = True
            xTimer2(1000, 1)
            While Not xTimer2(0, 2)
                System.Windows.Forms.Application.DoEvents()
                If Not ListenerRunning Then Exit While
            End While
            stb1.Items(1).ForeColor = Drawing.Color.Gray
        ElseIf Not ListenerRunning Then
            If Not LineNotActive Then
                If GetNextFreeRcvSock() > 0 Then        '1.2.34
                    If Not StartListener() Then
                        GoTo State3
                    End If
                End If
            End If
        End If

        If RUN_SERVICE Then DesktopOk = TaskbarExists()
        ' When the network comes back, creating the LineDone atom makes the next full pass stop
        ' the listener and check the PSERV file again.
        If NetworkStateChanged Then
            If NetworkAvailable Then
                If GlobalFindAtom(LineDone) = 0 Then       'LineServer is not running!
                    Call GlobalAddAtom(LineDone)
                End If
                LstItmText = lg(44) & " ..."        'Network connection is available.
                Call AddToText(LstItmText, 9)
            Else
                LstItmText = lg(45)                 'Network connection is not available.
                Call AddToText(LstItmText, CONST_ERR)
            End If
            NetworkStateChanged = False
        End If
' Every early exit of the pass comes here; a pending unload logs UnloadErrMsg, starts UnloadTimer
' for 1 s and stops this timer.
State3:
        If StartUnloadTimer Then
            If UnloadErrMsg <> "" Then Call AddToText(UnloadErrMsg, CONST_ERR)
            UnloadTimer.Interval = 1000
            UnloadTimer.Enabled = True
            Timer1.Enabled = False
        End If
        ' Cleared only on this path; the early Exit Subs above also disable the timer.
        InProgress = False
    End Sub

    ''' <summary>
    ''' Runs once after the tray-icon click and shows the form.
    ''' </summary>
    Private Sub SetVisibleTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SetVisibleTimer.Tick
        SetVisibleTimer.Enabled = False
        SetFormToVisible()
    End Sub

    ''' <summary>
    ''' Runs once; shows the hourglass during initialization, and on failure waits 2 s before ending
    ''' the application.
    ''' </summary>
    Private Sub InitTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InitTimer.Tick
        InitTimer.Enabled = False
        Me.MousePointer = 11
        If Not InitProgram() Then
            pause(2000)
            Call System.Windows.Forms.Application.[Exit]()
        End If
        Me.MousePointer = 0
    End Sub

    ''' <summary>
    ''' Has the same signature as AddToText, so AddToText can pass itself to Invoke when it is
    ''' called off the UI thread.
    ''' </summary>
    Public Delegate Sub AddTextCallback(ByVal msg As String, ByVal SelCol As Integer)
End Class
