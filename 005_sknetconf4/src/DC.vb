Imports skwcomm4
Imports skwsock4
Imports dalvobex

Module DC

    Public dalbevio As dalbevio

    Public xComm1 As xcomm
    Public xSock1 As xsock

    ''' <summary>
    ''' Set only while Send_DalbeVio runs. A second call during that time returns False with a busy
    ''' message instead of sharing the link.
    ''' </summary>
    Public DC_Busy As Boolean

    ''' <summary>
    ''' Last TCP host and port set on the socket, and that socket. A serial call clears them, and a
    ''' new socket (each NETCONF gives DC one) doesn't have them, so the next TCP call always
    ''' reconfigures the socket.
    ''' </summary>
    Private LastIP As String = ""
    Private LastPort As String = ""
    Private LastSock As xsock

    Public Sub CloseComm(ByVal xcomm As xcomm)
        On Error GoTo ErrorHandler
        With xcomm
            If Not .PortOpen Then
                Exit Sub
            End If
            .PortOpen = False
        End With
ProcExit:
        Exit Sub
ErrorHandler:
        ErrWrite_ErrMsg(Err, "DC", "CloseComm", "")
        Resume ProcExit
    End Sub

    Public Sub CloseSock(ByVal xsock As xsock)
        On Error GoTo ErrorHandler
        With xsock
            If Not .PortOpen Then
                Exit Sub
            End If
            .PortOpen = False
        End With
ProcExit:
        Exit Sub
ErrorHandler:
        ErrWrite_ErrMsg(Err, "DC", "CloseSock", "")
        Resume ProcExit
    End Sub

    Public Function Send_DalbeVio(ByVal xIP As String, ByVal xPort As String, _
            ByVal DeviceTyp As String, _
            ByVal DeviceSNumber As String, _
            ByVal DeviceDesc As String, _
            ByVal cmd As String, _
            ByVal BlockNr As Integer, _
            ByRef retinfo As String) As Boolean
        'xIP:           Host-IP (Sock) ODER '' (Comm)
        'xPort:         Host-Port (Sock) ODER '' (Comm)
        'DeviceTyp/DeviceSNumber/DeviceDesc: Clienten-Info
        'cmd/BlockNr, retinfo:
        'Liefert Status
        If DC_Busy Then
            ' The function value stays False here, and DC_Busy is left untouched because this call
            ' never set it.
            retinfo = "<Send_DalbeVio() already in use.!>"
            Exit Function
        End If
        DC_Busy = True
        On Error GoTo ErrorHandler
        Send_DalbeVio = Send_DalbeVioX(xIP, xPort, _
            DeviceTyp, DeviceSNumber, DeviceDesc, cmd, BlockNr, retinfo)
ProcExit:
        ' Reached both on success and after an error, so the busy flag is always released.
        DC_Busy = False
        Exit Function
ErrorHandler:
        ErrWrite_ErrMsg(Err, "DC", "Send_DalbeVio", DeviceDesc)
        retinfo = ""
        Resume ProcExit
    End Function

    Private Function Send_DalbeVioX(ByVal xIP As String, ByVal xPort As String, _
            ByVal DeviceTyp As String, _
            ByVal DeviceSNr As String, _
            ByVal DeviceDesc As String, _
            ByVal cmd2 As String, _
            ByVal BlockNr As Integer, _
            ByRef retinfo As String) As Boolean
        'xIP:           Host-IP (Sock) ODER '' (Comm)
        'xPort:         Host-Port (Sock) ODER '' (Comm)
        'DeviceTyp/DeviceSNumber/DeviceDesc: Clienten-Info
        'cmd/BlockNr, retinfo:
        'Liefert Status
        retinfo = ""
        Dim cmd As String
        ' A second character "8" sets the high bit of the first one, so "A8" sends Chr(&HC1).
        ' Strings shorter than two characters are sent as given.
        If Len(cmd2) >= 2 Then
            cmd = Mid(cmd2, 1, 1)
            If Mid(cmd2, 2, 1) = "8" Then
                cmd = Chr(Asc(cmd) Or &H80)
            End If
        Else
            cmd = cmd2
        End If
        Dim xError As Boolean
        Dim ReturnCode As Integer
        Dim sData As String = ""
        Dim timeout_ms As Integer = 600
        ' A "_" in second position marks a block procedure such as "I_". Only these get the
        ' timeouts below; all other commands keep 600 ms.
        Dim BlockVerlauf As Boolean = Mid(cmd2, 2, 1) = ul_1
        Dim pr_IsTCP As Boolean = xIP <> sp_0
        If BlockVerlauf Then
            If cmd2 = "I_" Then
                timeout_ms = 4000
            Else
                If pr_IsTCP Then
                    timeout_ms = 500
                Else
                    timeout_ms = 1000
                End If
            End If
        End If
        With dalbevio
            If pr_IsTCP Then
                ' The socket is closed and retargeted only when host, port or socket changes. The
                ' AES count is reset only then, and never for block procedures.
                If xIP <> LastIP Or xPort <> LastPort Or xSock1 IsNot LastSock Then
                    CloseSock(xSock1)
                    xSock1.Settings = xIP
                    xSock1.CommPort = valI(xPort)
                    'siehe DALBEVIO!:
                    If Not BlockVerlauf Then
                        .THK_AESCount = 0
                    End If
                    LastIP = xIP
                    LastPort = xPort
                    LastSock = xSock1
                End If
            Else
                ' Clearing LastIP forces a socket reconfigure on the next TCP call, even to the
                ' same host.
                If LastIP <> sp_0 Then
                    LastIP = sp_0
                    LastPort = sp_0
                End If
                ' The serial link always uses COM 1. The port is closed before switching to it.
                Dim iP As Integer = 1
                If xComm1.CommPort <> iP Then
                    CloseComm(xComm1)
                    xComm1.CommPort = iP
                End If
                If Not BlockVerlauf Then
                    .THK_AESCount = 0
                End If
            End If
            ReturnCode = .Send_Command(valHexStrB(DeviceTyp), valHexStrI(DeviceSNr), _
                                       cmd, BlockNr, 0, timeout_ms, 0, False, False, False, pr_IsTCP, False, _
                            sData)
        End With
        Select Case ReturnCode
            Case -9
                retinfo = "dalbevio.xComm not initialized.!"
            Case -8
                retinfo = "Auswertefehler in der Antwort auf die Kommandosequenz.!"
            Case -6
                If pr_IsTCP Then
                    retinfo = using2S("Verbindung mit Host: # - Port: # konnte nicht aufgebaut werden.!", _
                                    xIP, xPort)
                Else
                    retinfo = using1I("COM # kann nicht geöffnet werden.!", _
                                    xComm1.CommPort)
                End If
            Case -5
                ' A timeout on block command "V" exits with an empty retinfo, a False result and
                ' no log entry.
                If Not BlockVerlauf Then
                ElseIf cmd = "V" Then
                    'Lesen-Version:
                    'Verbindung aufgebaut, aber keine Versions-Nr empfangen:
                    GoTo jump_1
                End If
                If xError Then
                    retinfo = "Zeitüberschreitung (Daten-Kommunikation) mit Auswertefehler.!"
                Else
                    retinfo = "Zeitüberschreitung (Daten-Kommunikation).!"
                End If
            Case -4
                'Kein Fehler:
            Case -1
                retinfo = using1S("INTERNER FEHLER: Kommando: # wurde in 'DALBEVIO' nicht gefunden.!", cmd2)
            Case 0
            Case 2
                retinfo = "Antwortet mit Fehlercode: 2.!" & vbCrLf
                retinfo = retinfo & "(Datenübernahme nicht möglich.!)"
            Case Else
                retinfo = "Unexpected ReturnCode: " & ReturnCode & " received from dalbevio.Send_Command()."
        End Select
        ' Any message closes the serial port and is logged with a separator line. The result stays
        ' False.
        If retinfo <> sp_0 Then
            If Not pr_IsTCP Then CloseComm(xComm1)
            WriteLogFile(ErrFile, "DC:" & using1S("Send_DalbeVioX(#)", DeviceDesc))
            WriteLogFile(ErrFile, retinfo)
            WriteLogFile(ErrFile, StringS("-", 90))
        ElseIf BlockVerlauf Then
            'BlockProzedur:
            'retinfo ist ein Par-Puffer der mehrmals verwendet wird 
            '(s. dalbevio.Send_Command())
            retinfo = sData
            ' Only 0 counts as success here. A -4 also passes sData back but yields False.
            Send_DalbeVioX = ReturnCode = 0
        Else
            'SingleProzedur:
            retinfo = sData
            ' Non-block commands succeed for both 0 and -4.
            Send_DalbeVioX = True
        End If
jump_1:
        Exit Function
    End Function

End Module
