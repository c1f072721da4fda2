' Sends commands to attached devices over a serial port, a dial-up modem or TCP, and checks their
' replies. Send_Command sorts the device type into family flags, drops or adjusts the
' short-acknowledge step, and handles the "&" and "%" commands through Modem_Connect and
' Modem_Disconnect, which drive Modem_Send with AT command strings. For other commands it picks
' serial port settings or scales the timeouts, then calls Send_ShortAck_Request and
' Send_Data_Request. Send_BI_Command frames sendbuf with an XOR checksum, reads the reply into
' recvbuf, checks its length, echo bytes and checksum, and extracts xdata. All waits poll shared
' timers while calling DoEvents, so the UI keeps running during a transfer.
Option Compare Text
Option Strict Off
Partial Public Class dalbevio

    ''' <summary>
    ''' Device type code matched against the first reply byte in the device-type read of
    ''' Send_BI_Command, where it maps to xdata Chr(5).
    ''' </summary>
    Private Const TYP_BSL_PRO_20 As Integer = 32
    ''' <summary>
    ''' Upper bound of the range that starts at &amp;H40, so codes 64..79 count as Pro devices in
    ''' Send_Command.
    ''' </summary>
    Private Const TYP_PRO_F As Integer = 79
    ''' <summary>
    ''' Codes 192..207 inclusive count as Thekla devices in Send_Command's Case Else branch.
    ''' </summary>
    Private Const TYP_THEKLA_0 As Integer = 192
    Private Const TYP_THEKLA_F As Integer = 207

    Private r As Integer

    'Erklärung Array - Bereich:
    'Array ist in Vorzeichen- und Daten - Teil geteilt.
    'Bei Beginn kommt erst in Vorzeichen - Teil: Byte mit Länge des Datenteils;
    'anschließend (und zugleich Beginn des Daten-Teils des Arrays) kommt Byte mit Befehls-Typ,
    'dann Befehls-Info;
    'ggf. weitere Datenbytes (z. B. Verrechnungs-Daten)
    'abschließend (und zugleich Ende Daten-Teil) Byte mit Berechneter Prüfsumme

    Private Sub Insert_BufArray(ByVal idx As Integer, ByVal dLen As Integer, ByRef sBuf() As Byte, ByRef tBuf() As Byte)
        Dim i As Integer
        ' Copies sBuf(1..dLen) into tBuf from position idx upward, skipping sBuf(0), which fits
        ' the layout above where index 0 holds the length byte. idx is ByVal, so the caller's
        ' index does not move. A dLen of 0 or less copies nothing. Example: idx=5, dLen=3 writes
        ' tBuf(5), tBuf(6) and tBuf(7) from sBuf(1..3).
        For i = 1 To dLen
            tBuf(idx) = sBuf(i)
            idx += 1
        Next
    End Sub

    Private Function MinI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a < b Then MinI = a Else MinI = b
    End Function

    Private Function MaxI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a > b Then MaxI = a Else MaxI = b
    End Function

    ''' <summary>
    ''' Arms pTimer for msec (mode 1), then polls for expiry (mode 2) while pumping messages; a
    ''' cancel request does not shorten this wait.
    ''' </summary>
    Private Sub pause(ByVal msec As Integer)

        pTimer(msec, 1)
        Do While Not pTimer(0, 2)
            System.Windows.Forms.Application.DoEvents()
        Loop

    End Sub

    ''' <summary>
    ''' Works like pause but on wTimer, and returns early once CancelRequest is set, which event
    ''' handlers run by DoEvents can do during the wait.
    ''' </summary>
    Public Sub WaitCancel(ByVal msec As Integer)

        wTimer(msec, 1)
        Do While Not wTimer(0, 2)
            If CancelRequest Then Exit Sub
            System.Windows.Forms.Application.DoEvents()
        Loop

    End Sub

    Private Function RemoveDblCr(ByVal s As String) As String
        Dim p As Integer
        Dim x As String
        Dim y As String

        If s = "" Then RemoveDblCr = "" : Exit Function
        x = s
        Do
            ' Repeats until no CR CR pair is left. A pair inside the string loses one CR, so "a"
            ' CR CR CR "b" becomes "a" CR CR "b" and then "a" CR "b". A pair at the very start is
            ' removed entirely.
            p = InStr(1, x, vbCr & vbCr, CompareMethod.Text)
            If p = 0 Then
                Exit Do
            ElseIf p = 1 Then
                y = Mid(x, 3)
            Else
                y = Mid(x, 1, p - 1) & Mid(x, p + 1)
            End If
            x = y
        Loop
        RemoveDblCr = x

    End Function

    Private Function RemoveDblCrLf(ByVal s As String) As String
        Dim p As Integer
        Dim x As String
        Dim y As String

        If s = "" Then RemoveDblCrLf = "" : Exit Function
        x = s
        Do
            ' At position p > 1, the first CR LF of the doubled pair is cut, so "A" CR LF CR LF
            ' "B" (p=2) becomes "A" CR LF "B". A doubled pair at the start is dropped entirely.
            ' Single CRs left doubled are then collapsed by RemoveDblCr.
            p = InStr(1, x, vbCr & vbLf & vbCr & vbLf, CompareMethod.Text)
            If p = 0 Then
                Exit Do
            ElseIf p = 1 Then
                y = Mid(x, 5)
            Else
                y = Mid(x, 1, p - 1) & Mid(x, p + 2)
            End If
            x = y
        Loop
        RemoveDblCrLf = RemoveDblCr(x)

    End Function

    ''' <summary>
    ''' Returns True only when recv appears in the collected reply; every early Exit Function leaves
    ''' the default False. retinfo receives the echoed and received text with doubled line breaks
    ''' collapsed.
    ''' </summary>
    Private Function Modem_Send(ByVal send As String, ByVal recv As String, ByVal xwait As Integer, ByRef retinfo As String) As Boolean
        Dim eflag As Integer
        Dim lenrecv As Integer
        Dim i As Integer
        Dim a As String
        Dim s As String
        Dim b As String
        Dim compok As Boolean

        retinfo = ""
        If CancelRequest Then Exit Function
        Clear_Comm()

        On Error GoTo err_Modem_Send
        ' The escape string is sent as three separate "+" characters, with a 1400 ms silence
        ' before and 300 ms gaps between. All other strings go out with CR LF appended.
        If send = "+++" Then
            pause(1400)
            b = send
            Comm_Output = "+"
            pause(300)
            Comm_Output = "+"
            pause(300)
            Comm_Output = "+"
            retinfo = send
        Else
            b = send & vbCrLf
            Comm_Output = b
        End If

        ' A match needs recv followed by CR LF at the end of the buffer.
        a = recv & vbCrLf
        lenrecv = Len(a)

        Do
            ' Each outer pass re-arms the timer with the full xwait. Inside, any received data
            ' that does not yet end in the expected text re-arms it to 400 ms, so the pass ends
            ' 400 ms after the last data that did not match.
            xTimer(xwait, 1)
            compok = True
            System.Windows.Forms.Application.DoEvents()
            s = ""
            Do
                eflag = Get_CommData(s)
                ' A negative result from Get_CommData is a read failure. Its text is returned in
                ' retinfo and the function returns False.
                If eflag < 0 Then
                    retinfo = s
                    Exit Function
                ElseIf eflag > 0 Then
                    If Right(s, lenrecv) = a Then
                        compok = False
                        Exit Do
                    Else
                        xTimer(400, 1)
                    End If
                Else
                    System.Windows.Forms.Application.DoEvents()
                End If
                If xTimer(0, 2) Then Exit Do
                ' On cancel, a CR LF is sent before returning False with an empty retinfo.
                If CancelRequest Then
                    Comm_Output = vbCrLf
                    retinfo = ""
                    Exit Function
                End If
            Loop

            If s <> "" Then
                If Right(s, 1) = vbCr Then s = s & vbLf
            End If
            ' If the pass ended without a match and the buffer is exactly the echo of what was
            ' sent, the echo is kept in retinfo and another full xwait pass waits for the real
            ' answer. Any other text ends the loop.
            If compok Then
                If s = b Then
                    retinfo = RemoveDblCrLf(s)
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If

        Loop

        ' Reached both after a match and after a timeout with non-echo text, so the final result
        ' depends only on whether recv occurs anywhere in s.
        If InStr(1, s, recv, CompareMethod.Text) = 0 Then
            ' Abbruch, da anderer String empfangen
            retinfo = RemoveDblCrLf(retinfo & s)
            Exit Function
        End If

        retinfo = RemoveDblCrLf(retinfo & s)
        Modem_Send = True
exit_Modem_Send:
        Exit Function

' A runtime error ends the function with False, keeping whatever retinfo held at that point.
err_Modem_Send:
        i = Err.Number
        s = Err.Description
        Resume exit_Modem_Send

    End Function

    Private Function Modem_Connect(ByVal DeviceTyp As Byte, ByRef retinfo As String) As Integer
        Dim i As Integer
        Dim s As String
        Dim b As String = ""

        s = ""
        retinfo = ""
        ' sendbuf(0) must carry the dial string length plus 200, for example 207 for a 7-character
        ' string. The subtraction rewrites the buffer, so a second call on the same buffer returns
        ' -20.
        If sendbuf(0) <= 200 Then Modem_Connect = -20 : Exit Function
        sendbuf(0) = sendbuf(0) - 200
        For i = 1 To sendbuf(0)
            s = s & Chr(sendbuf(i))
        Next i

        ' "AT" is tried up to three times; -21 is returned only after the third failure.
        For i = 1 To 3
            If Modem_Send("AT", "OK", WAIT_OK, retinfo) Then
                Exit For
            ElseIf i = 3 Then
                Modem_Connect = -21
                Exit Function
            End If
        Next i

        pause(100)
        ' The dial string is sent as it is and must be answered with CONNECT within WAIT_CONNECT.
        ' On failure, an empty line is sent to end the attempt, and its answer is appended to
        ' retinfo.
        If Not Modem_Send(s, "CONNECT", WAIT_CONNECT, retinfo) Then
            ' Modem mit Kommunikations - Verbindung auflegen;
            ' evtl. vorhandene HayesCmds ("CONNECT 4800" etc.)
            Modem_Send("", "", WAIT_OK, b)
            retinfo = RemoveDblCrLf(retinfo & b)
            Modem_Connect = -22
        Else
            ' IsModem stays set after this call returns, so later Send_Command calls skip port
            ' configuration and multiply their timeouts.
            IsModem = True
            Modem_Connect = 0
        End If

    End Function

    Private Function Modem_Disconnect(ByVal DeviceTyp As Byte, ByRef retinfo As String) As Integer
        Dim j As Integer, i As Integer
        Dim s As String
        Dim b As String

        s = "" : b = ""
        ' Up to three escape attempts, each followed by up to three ATH attempts, so at most 9 ATH
        ' commands are sent. The first accepted ATH returns 0.
        For j = 1 To 3
            If Modem_Send("+++", "OK", 4000, s) Then
                For i = 1 To 3
                    If Modem_Send("ATH", "OK", 4000, b) Then
                        retinfo = b
                        Modem_Disconnect = 0
                        Exit Function
                    End If
                Next i
            End If
        Next j
        retinfo = RemoveDblCrLf(s & b)
        Modem_Disconnect = -23

    End Function

    Public Function Send_Command(ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByVal cmd1 As String, ByVal xblock As Integer, ByVal timeout1 As Integer, ByVal timeout2 As Integer, ByVal waitdata As Integer, ByVal ShortAck As Boolean, ByVal IncludeDataRequest As Boolean, ByVal IsHandheld As Boolean, ByVal SendViaTCP As Boolean, ByVal UseIRDongle As Boolean, ByRef retinfo As String) As Integer
        Dim code As Integer
        Dim y As Integer
        Dim ModemConnect As Boolean
        Dim ModemDisconnect As Boolean
        Dim s As String

        'enhance Timeouts (ms)
        Const XTRA_TIMEOUT = 1000
        Const XTRA_TIMEOUT_SPEC = 3000
        Const XTRA_TIMEOUT_M015 = 1200
        Dim pts As Integer

        ' All family flags are cleared on every call, so they describe only the current DeviceTyp.
        IsOemDevice = False : IsButReader = False : IsButDevice = False : IsKdsDevice = False : IsPtgDevice = False : IsThekla = False : IsProDevice = False : IsAcmReader = False : IsAcmDevice = False : IsAcm3Reader = False : IsAcm3Device = False
        ' Types 8 and 9, or a handheld whose HandheldTyp is 8 or 9, count as OEM regardless of the
        ' other checks.
        If DeviceTyp = 8 Or DeviceTyp = 9 OrElse (IsHandheld AndAlso (HandheldTyp = 8 Or HandheldTyp = 9)) Then
            IsOemDevice = True
        Else
            IsButReader = DeviceTyp = TYP_BUTLER_READER
            If IsButReader Then
                ' A Butler reader is handled from here on as type 22.
                DeviceTyp = 22
                IsButDevice = True
            Else
                IsProDevice = (DeviceTyp >= &H40) And (DeviceTyp <= TYP_PRO_F)
                If IsProDevice Then GoTo fin
                Select Case DeviceTyp
                    Case 21 : IsOemDevice = True : GoTo fin
                    Case 22 : IsButDevice = True : GoTo fin
                    Case 23 : IsKdsDevice = True : GoTo fin
                    Case 24 : IsPtgDevice = True : GoTo fin
                    Case 32, 33, 34 : IsProDevice = True : GoTo fin
                    ' Reader types clear IsHandheld. The parameter is ByVal, so this changes only
                    ' the later pauses and calls within this method.
                    Case 49, 51 : IsAcmReader = True : IsAcmDevice = True : IsHandheld = False : GoTo fin
                    Case 50, 52 : IsAcmDevice = True : GoTo fin
                    Case 53, 59, 61 : IsAcmReader = True : IsAcmDevice = True : IsAcm3Reader = True : IsAcm3Device = True : IsHandheld = False : GoTo fin
                    Case 54, 60, 62, 63 : IsAcmDevice = True : IsAcm3Device = True : GoTo fin
                    ' Any type not matched above leaves every flag False unless it falls in
                    ' 192..207. Such a type gets the default 9600,e,8,1 port settings and no
                    ' short-ack adjustment.
                    Case Else : IsThekla = (DeviceTyp >= TYP_THEKLA_0) And (DeviceTyp <= TYP_THEKLA_F)
                End Select
            End If
        End If
fin:

        If IsProDevice OrElse IsAcmDevice OrElse IsOemDevice OrElse IsThekla OrElse IsPtgDevice OrElse IsButDevice OrElse IsKdsDevice Then
            If ShortAck Then
                ' For Pro, ACM and OEM devices only ">" keeps the short acknowledge. For other
                ' commands, and for every command to the other families, the call either returns 0
                ' at once (no data request follows) or skips straight to the data request.
                ' Example: a Pro device, cmd1 "A", ShortAck True and IncludeDataRequest False
                ' returns 0 before the port is even touched.
                If IsProDevice OrElse IsAcmDevice OrElse IsOemDevice Then
                    If cmd1 <> ">" Then
                        If Not IncludeDataRequest Then
                            Send_Command = 0
                            Exit Function
                        End If
                        ShortAck = False
                    End If
                ElseIf Not IncludeDataRequest Then
                    Send_Command = 0
                    Exit Function
                Else
                    ShortAck = False
                End If
            End If
        End If

        ' modem control
        Select Case cmd1
            ' IsModem is cleared before dialing or hanging up. It becomes True again only when
            ' Modem_Connect succeeds.
            Case "&" : ModemConnect = True : IsModem = False
            Case "%" : ModemDisconnect = True : IsModem = False
        End Select

        retinfo = ""
        Crypto_Handheld = False
        CancelRequest = False

        IsTCP = SendViaTCP
        If IsTCP Then
            ' -9 is returned when the transport object chosen by SendViaTCP does not exist.
            If TcpObject Is Nothing Then Send_Command = -9 : Exit Function
        Else
            If ComObject Is Nothing Then Send_Command = -9 : Exit Function
        End If

        If Not Comm_PortOpen Then
            If Not Open_Comm(retinfo) Then
                ' Port konnte nicht geöffnet werden
                Send_Command = -6
                Exit Function
            Else
                ' Only a port opened in this call over TCP gets the settle wait: 2 units before
                ' ">", 20 before any other command.
                If IsTCP Then
                    If cmd1 = ">" Then
                        DoWait(2)
                    Else
                        DoWait(20)
                    End If
                    System.Windows.Forms.Application.DoEvents()
                End If
            End If
        End If

        ' Befehle für Modem/Telefon-Verbindungen
        If ModemConnect Then

            Send_Command = Modem_Connect(DeviceTyp, retinfo)

        ElseIf ModemDisconnect Then

            Send_Command = Modem_Disconnect(DeviceTyp, retinfo)

        Else

            ' -1 is passed to the short request as 0, while Send_Data_Request receives the
            ' original xblock.
            If xblock = -1 Then y = 0 Else y = xblock
            If IsModem Or IsTCP Then
                ' nichts konfigurieren bei Modem oder TCP
                If IsModem Then
                    ' Example: timeout1 500 and timeout2 1000 become 2000 and 6000 on a modem
                    ' link.
                    timeout1 = timeout1 * 4
                    timeout2 = timeout2 * 6
                ElseIf IsTCP Then
                    ' Over TCP the listed families get only timeout2 doubled. KDS and unclassified
                    ' types get timeout1 doubled and timeout2 tripled.
                    If IsProDevice OrElse IsAcmDevice OrElse IsOemDevice OrElse IsThekla OrElse IsButDevice OrElse IsPtgDevice Then
                        timeout2 = timeout2 * 2
                    Else
                        timeout1 = timeout1 * 2
                        timeout2 = timeout2 * 3
                    End If
                End If
            Else
                ' Port konfigurieren
                If IsOemDevice Then
                    s = OEM_ComSettings
                    If Comm_Settings <> s Then Comm_Settings = s
                ElseIf IsButDevice Then
                    s = BUT_ComSettings
                    If Comm_Settings <> s Then Comm_Settings = s
                ElseIf IsKdsDevice Then
                    s = KDS_ComSettings
                    If Comm_Settings <> s Then Comm_Settings = s
                ElseIf IsPtgDevice Then
                    s = PTG_ComSettings
                    If Comm_Settings <> s Then Comm_Settings = s
                ElseIf IsAcmDevice Then
                    s = ACM_ComSettings
                    If Comm_Settings <> s Then Comm_Settings = s
                ElseIf IsThekla Then
                    s = THK_ComSettings
                    If Comm_Settings <> s Then Comm_Settings = s
                ElseIf IsProDevice Then
                    s = PRO_ComSettings
                    If Comm_Settings <> s Then Comm_Settings = s
                Else
                    If Comm_Settings <> "9600,e,8,1" Then Comm_Settings = "9600,e,8,1"
                End If
            End If

            If ShortAck Then

                ' ECOM-Short-SendRequest und ggf. SendData_Request()
                If Not Send_ShortAck_Request(cmd1, y, timeout1, DeviceTyp, DeviceSNr, IsHandheld, UseIRDongle, code, pts, retinfo) Then
                    ' Short-ack codes 5 and 8 are tolerated when a data request follows, and the
                    ' data request then decides the result. Any other failure code is returned
                    ' directly.
                    If code = 5 Or code = 8 Then
                        If Not IncludeDataRequest Then
                            Send_Command = code : Exit Function
                        End If
                    Else
                        Send_Command = code : Exit Function
                    End If
                End If

                If IncludeDataRequest Then
                    ' Handhelds get no pause. Other devices wait waitdata plus an extra 1000, 3000
                    ' or 1200 ms for commands F, G or H, or else plus the pts value reported by
                    ' the short request.
                    If Not IsHandheld Then
                        Select Case cmd1
                            Case "F" : pause(waitdata + XTRA_TIMEOUT)
                            Case "G" : pause(waitdata + XTRA_TIMEOUT_SPEC)
                            Case "H" : pause(waitdata + XTRA_TIMEOUT_M015)
                            Case Else : pause(waitdata + pts)
                        End Select
                    End If
                Else
                    ' Without a data request the call ends here with 0, after waiting pts if it is
                    ' positive, otherwise 2 units for ">" or 20 for other commands.
                    If pts > 0 Then
                        DoWait(pts)
                    ElseIf cmd1 = ">" Then
                        DoWait(2)
                    Else
                        DoWait(20)
                    End If
                    System.Windows.Forms.Application.DoEvents()
                    Send_Command = 0
                    Exit Function
                End If

            End If

            If Send_Data_Request(cmd1, xblock, timeout2, DeviceTyp, DeviceSNr, IsHandheld, UseIRDongle, code, retinfo) Then
                Send_Command = 0
            Else
                Send_Command = code
            End If

        End If

    End Function

    Private Function Send_BI_Command(ByVal cmd1 As String, ByVal xwait As Integer, ByRef retcode As Integer, ByRef xdata As String, ByRef retinfo As String) As Boolean
        Dim a As String
        Dim i As Integer
        Dim s, x As String
        Dim q As String
        Dim n, m As Integer
        Dim explen As Integer
        Dim bcc As Integer
        Dim lenrecv As Integer
        Dim prevresp As Boolean
        Dim crflag As Boolean

        q = "" : s = "" : retcode = 0 ' 20070430
        xdata = ""
        ' A command byte of 10 (&HA) expects a 12-character reply, matching the eight data bytes
        ' extracted from recvbuf(4..11) below. All other commands expect 6.
        If sendbuf(1) = 10 Then explen = 12 Else explen = 6
        ' sendbuf(0) is the frame length including the checksum slot. The XOR of bytes 1..n-1 is
        ' written into sendbuf(n). Example: length 4 with 1, 2, 4 stores 7 in sendbuf(4).
        bcc = 0 : For n = 1 To sendbuf(0)
            If n < sendbuf(0) Then
                bcc = bcc Xor sendbuf(n)
            Else
                sendbuf(n) = bcc
            End If
            q = q & Chr(sendbuf(n))
        Next n

        Clear_Comm()
        ' Encrypted path: the frame is encoded before sending and the reply is decoded in
        ' 16-character blocks.
        If TheklaAESIndex > 0 Then
            'Fall Thekla / AES
            q = THK_Encode_1_15(q)
            Comm_Output = q
            xTimer(xwait, 1)
            prevresp = True
            System.Windows.Forms.Application.DoEvents()
            a = "" : s = ""
            Do
                i = Get_CommData(a)
                If i < 0 Then
                    retinfo = a
                    retcode = i
                    Exit Function
                ElseIf i > 0 Then
                    ' Empfangs - Datenmenge >0; neuer Aufruf von Get_Commdata nach xwait
                    ' nur, falls entschlüsselte Daten  i. Verdacht auf Satzende haben
                    lenrecv = Len(a)
                    ' More than 240 buffered characters abort with the marker "LEN". The marker
                    ' then fails the length check below, so the caller gets -8 with the marker in
                    ' hex.
                    If lenrecv > 15 * 16 Then
                        ' bei  i. Normalbetrieb bereits ca. 31 - 45 Zeichen !
                        s = "LEN"
                        m = Len(s)
                        prevresp = False
                        Exit Do
                    ElseIf lenrecv Mod 16 = 0 Then
                        x = THK_Decode_1_15(a, crflag)
                        If x = "" Then
                            s = "AES" ' Fehler AES Entschlüsselung
                            m = Len(s)
                            prevresp = False
                            Exit Do
                        End If
                        s = s & x
                        m = Len(s)
                        a = ""
                        ' The loop stops only when the decoded data has reached the CR flag and
                        ' holds at least explen characters; otherwise it keeps reading until the
                        ' timer expires.
                        If crflag AndAlso m >= explen Then
                            ' Cr empfangen und m >= ganzer Datensatz
                            prevresp = False
                            Exit Do
                        End If
                    End If
                    xTimer(xwait, 1)
                Else
                    ' keine Empfangs - Daten vorhanden; ggf. neuer Aufruf nach xwait
                    System.Windows.Forms.Application.DoEvents()
                End If
                If xTimer(0, 2) Then Exit Do
            Loop

        Else
            'Klassische Geräte

            If _ProgReaderActive Then RaiseEvent BI_BeforeSendData(q)

            Comm_Output = q

            System.Windows.Forms.Application.DoEvents()
            xTimer(xwait, 1)

            prevresp = True
            s = ""
            Do
                i = Get_CommData(s)
                If i < 0 Then
                    retinfo = s
                    retcode = i
                    Exit Function

                ElseIf i > 0 Then

                    ' Classic path: reading stops as soon as explen characters are present. Each
                    ' receipt re-arms the timer, so xwait counts from the last received data.
                    m = Len(s)
                    If m >= explen Then prevresp = False : Exit Do
                    xTimer(xwait, 1)

                Else
                    System.Windows.Forms.Application.DoEvents()
                End If
                If xTimer(0, 2) Then Exit Do
            Loop

            If _ProgReaderActive Then RaiseEvent BI_ReceivedData(s)

        End If

        ' prevresp still True means the timer expired before a full reply arrived, and m is the
        ' count received so far.
        If prevresp Then
            ' Empfangsdaten incomplete, bestimme Fehler - Code
            If (explen = 12 And m = 6) AndAlso Asc(Mid(s, 1, 1)) = &H85 Then
                retcode = 20 ' Sperrzeit verstrichen
            Else
                ' auch bei zuwenig empfangenen Zeichen alle empfangenen Zeichen ausgeben
                retinfo = HexAsciiStr(s)
                retcode = -5
            End If
        Else

            ' Empfangsdaten sind vollständig
            ' -> prüfe/werte Daten aus
            If m > 255 Then m = 255
            recvbuf(0) = m
            For n = 1 To m
                recvbuf(n) = Asc(Mid(s, n, 1))
            Next n

            ' The reply is accepted only if its length equals explen exactly and its first byte
            ' echoes the command byte.
            prevresp = m = explen
            If prevresp Then
                prevresp = recvbuf(1) = sendbuf(1)
            End If

            If Not prevresp Then
                ' On a failed echo or length check, some first-byte values return a code at once.
                ' &H81, &H84 and all other values fall through to the -8 result below.
                Select Case recvbuf(1)
                    Case &H81 ' Command not understood
                    Case &H84 ' command not understood
                    Case &H85 ' Sperrzeit (RF Intervall) verstrichen
                        retcode = 20 : Exit Function
                    Case &H86
                        retcode = 2 : Exit Function
                    Case &H87 ' 135 RF-Sendefehler oder Fehlercode
                        retcode = -5 : Exit Function
                    Case &H88
                        retcode = 2 : Exit Function
                End Select
            End If

            If prevresp Then
                ' Parameter echo checks per command; cmd1 "9" skips them. &H5E expects recvbuf(2)
                ' one less than sendbuf(2). A failed check here returns 2, except in Case Else,
                ' where a mismatch of bytes 2 or 3 leads to -8.
                If cmd1 <> "9" Then
                    Select Case sendbuf(1)
                        Case &H46
                        Case &H55
                            prevresp = recvbuf(2) = BI_CMD_TESTMODE_RDR_ON
                            If Not prevresp Then retcode = 2 : Exit Function
                        Case &H56
                        Case BI_CMD_READ_IDG_PRODDATA '&H51
                        Case &H5C
                        Case &H5E
                            prevresp = recvbuf(2) = sendbuf(2) - 1
                            If Not prevresp Then retcode = 2 : Exit Function
                        Case &H50
                            prevresp = recvbuf(2) = sendbuf(2)
                            If Not prevresp Then retcode = 2 : Exit Function

                        Case BI_CMD_READ_OBJECT_ID '&H5d
                        Case BI_CMD_READ_IDG_ID '&H5F
                        Case Else
                            prevresp = recvbuf(2) = sendbuf(2)
                            If prevresp Then prevresp = recvbuf(3) = sendbuf(3)
                    End Select
                End If
            End If

            If prevresp Then
                ' The last byte must equal the XOR of all bytes before it. Example: a reply of 5,
                ' 3, 6 is valid, since 5 Xor 3 = 6.
                bcc = 0
                For n = 1 To m - 1
                    bcc = bcc Xor recvbuf(n)
                Next n
                prevresp = recvbuf(m) = bcc
            End If

            ' Length, echo or checksum failures return -8, with every received byte converted by
            ' HexAsciiStr into retinfo.
            If Not prevresp Then
                ' Empfangsdaten nicht korrekt / nachvollziehbar
                ' auch bei Bcc - Fehler alle Zeichen ausgeben
                s = ""
                For n = 1 To m
                    s = s & Chr(recvbuf(n))
                Next n
                retinfo = HexAsciiStr(s)
                retcode = -8
            Else
                ' Empfangsdaten OK, rückgabe ggf. benötigter Werte
                If cmd1 = "9" Then
                    ' Rückgabe von 4 Bytes erst in BI_ReadIdgProdDat()
                    xdata = Chr(recvbuf(2)) & Chr(recvbuf(3)) & Chr(recvbuf(4)) & Chr(recvbuf(5))
                Else
                    Select Case sendbuf(1)
                        ' Each command defines which reply bytes go into xdata. Other commands
                        ' return recvbuf(4) and recvbuf(5).
                        Case &H1, &H8
                            xdata = Chr(recvbuf(4))
                        Case &HA
                            xdata = Chr(recvbuf(4)) & Chr(recvbuf(5)) & Chr(recvbuf(6)) & Chr(recvbuf(7))
                            xdata = xdata & Chr(recvbuf(8)) & Chr(recvbuf(9)) & Chr(recvbuf(10)) & Chr(recvbuf(11))

                        Case &H18 ' 24 ACM-Reader - Reset
                            ' ACM - Reset bereits im Vor-Off verarbeitet
                            ' -> ignore Rückgabedaten; warte Resetzeit ab
                            Do
                                If xTimer(0, 2) Then
                                    Exit Do
                                Else
                                    DoWait(100)
                                    System.Windows.Forms.Application.DoEvents()
                                End If
                            Loop

                        Case BI_CMD_READ_STG_VERSION
                            xdata = Chr(recvbuf(2)) & Chr(recvbuf(3)) & Chr(recvbuf(4)) & Chr(recvbuf(5))
                        Case BI_CMD_READ_IDG_TYP '&H56
                            ' Maps the first reply byte to a one-character code: 32→5, &H40→2 (or
                            ' &HF2 when recvbuf(5) is &HFF), &H60→3, &H80→4, and &HFF followed by
                            ' three &HFF→1. Other values are accepted as 1 only while
                            ' _ProgReaderActive; otherwise the function returns 2.
                            Select Case recvbuf(2)
                                Case TYP_BSL_PRO_20
                                    xdata = Chr(5)
                                Case &H40
                                    xdata = Chr(2)
                                    If recvbuf(5) = &HFF Then xdata = Chr(&HF2)
                                Case &H60
                                    xdata = Chr(3)
                                Case &H80
                                    xdata = Chr(4)
                                Case &HFF
                                    If recvbuf(3) = &HFF And recvbuf(4) = &HFF And recvbuf(5) = &HFF Then
                                        ' Incompatible device 
                                        xdata = Chr(1)
                                    Else
                                        If _ProgReaderActive Then
                                            xdata = Chr(1) ' Thekla
                                        Else
                                            retcode = 2
                                            Exit Function
                                        End If
                                    End If
                                Case Else
                                    If _ProgReaderActive Then
                                        xdata = Chr(1) ' Schweiz
                                    Else
                                        retcode = 2
                                        Exit Function
                                    End If
                            End Select
                        Case BI_CMD_READ_IDG_PRODDATA '&H51
                            ' This command is validated only here. Sub-code 1 returns three bytes,
                            ' sub-code 2 returns two, and any other sub-code or a missing echo
                            ' returns 2.
                            If recvbuf(2) = sendbuf(2) Then
                                ' Produktions - Datum zurück
                                If recvbuf(2) = 1 Then
                                    xdata = Chr(recvbuf(3)) & Chr(recvbuf(4)) & Chr(recvbuf(5))
                                ElseIf recvbuf(2) = 2 Then
                                    ' Seriennummer zurück
                                    xdata = Chr(recvbuf(3)) & Chr(recvbuf(4))
                                Else
                                    retcode = 2
                                    Exit Function
                                End If
                            Else
                                retcode = 2
                                Exit Function
                            End If
                        Case BI_CMD_READ_OBJECT_ID '&H5d
                            ' The reply must carry sendbuf(2) minus 1. Three &HFF bytes mean no
                            ' record and give an empty xdata with success.
                            If recvbuf(2) = sendbuf(2) - 1 Then
                                If recvbuf(3) = &HFF And recvbuf(4) = &HFF And recvbuf(5) = &HFF Then
                                    ' kein ID - Record
                                    xdata = ""
                                Else
                                    xdata = Chr(recvbuf(3)) & Chr(recvbuf(4)) & Chr(recvbuf(5))
                                End If
                            Else
                                retcode = 2
                                Exit Function
                            End If
                        Case BI_CMD_READ_IDG_ID '&H5F
                            If recvbuf(2) = sendbuf(2) - 1 Then
                                xdata = Chr(recvbuf(3)) & Chr(recvbuf(4))
                            Else
                                retcode = 2
                                Exit Function
                            End If
                        Case Else
                            xdata = Chr(recvbuf(4)) & Chr(recvbuf(5))
                    End Select
                End If
                ' Success is reported only after all checks pass. Every return of retcode 2 above
                ' leaves the function False even though the checksum was valid.
                Send_BI_Command = True
            End If
        End If

    End Function


End Class
