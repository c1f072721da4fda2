' Sends one command to a device through the shared dalbevio object and turns its numeric return
' code into a message for the user. Send_DalbeVio is the guarded entry point: a module-level busy
' flag rejects overlapping calls, and then Send_DalbeVioX does the work. A non-empty IP selects
' the network path, and the shared xSock1 is retargeted only when the address or port differs from
' LastIP and LastPort; an empty IP uses the serial xComm1. When there is error text, a device
' header is put in front of it and the result is shown in a message box.
Option Strict Off
Option Explicit On

Module DALBEVIO1

    ''' <summary>
    ''' Shared command object used by Send_DalbeVioX. Return code -9 is reported with a message
    ''' saying its xComm is not initialized.
    ''' </summary>
    Public dalbevio As dalvobex.dalbevio

    ''' <summary>
    ''' Serial and socket endpoints shared across the module. Send_DalbeVioX retargets xSock1 and
    ''' closes xComm1 after some serial failures.
    ''' </summary>
    Public xComm1 As skwcomm4.xcomm
    Public xSock1 As skwsock4.xsock

    ''' <summary>
    ''' Target of the last socket setup. Send_DalbeVioX changes xSock1 only when the address or port
    ''' differs from these.
    ''' </summary>
    Dim LastIP As String = ""
    Dim LastPort As String = ""


    'first functions >>>
    Public IsRS232IPConfig As Boolean

    ''' <summary>
    ''' Stays set while Send_DalbeVio runs. A second call that arrives in that time, for example
    ''' through message pumping in MsgBox1 or DoEvents, returns at once with a busy text and does
    ''' not send.
    ''' </summary>
    Private DC_Busy As Boolean


    ''' <summary>
    ''' Asks IP_FCT for the addresses of PCName at indexes 0 to 3 and stops at the first empty one.
    ''' IPfoundIdx gets the index whose address equals SearchForIP, or stays -1. Example: two
    ''' addresses leave Idx at 1, so a two-element array is returned.
    ''' </summary>
    Public Function NetworkIpv4Cards(ByVal PCName As String _
                            , ByVal SearchForIP As String _
                            , ByRef IPfoundIdx As Integer) As String()

        Dim i As Integer
        Dim RetVal(3) As String
        Dim Idx As Integer
        Dim IP_Local As New IP_FCT

        Idx = -1 : IPfoundIdx = -1

        For i = 0 To 3
            RetVal(i) = IP_Local.Get_RemoteIP(PCName, i)
            If RetVal(i) = "" Then Exit For
            If RetVal(i) = SearchForIP Then IPfoundIdx = i

            Idx = i

        Next i

        IP_Local = Nothing

        ' If the first lookup is empty, Idx stays -1 and ReDim Preserve to -1 leaves a zero-length
        ' array.
        ReDim Preserve RetVal(Idx)

        NetworkIpv4Cards = RetVal

    End Function

    ''' <summary>
    ''' Closes the serial port only if it is open. Any error is shown through Display_ErrMsg and
    ''' then swallowed.
    ''' </summary>
    Public Sub CloseComm(ByVal xcomm As skwcomm4.xcomm)
        On Error GoTo Err_Handler
        With xcomm
            If .PortOpen Then .PortOpen = False

        End With

ExitPoint:
        Exit Sub

Err_Handler:
        Display_ErrMsg(Err, "DALBEVIO1", "CloseComm")
        Resume ExitPoint

    End Sub

    ''' <summary>
    ''' Pumps pending messages first unless Do_Events is False, then closes the socket if it is
    ''' open. Errors are shown and swallowed.
    ''' </summary>
    Public Sub CloseSock(ByVal xsock As skwsock4.xsock, Optional ByVal Do_Events As Boolean = True)
        On Error GoTo Err_Handler

        If Do_Events Then DoEvents()

        With xsock
            If .PortOpen Then .PortOpen = False

        End With

ExitPoint:
        Exit Sub

Err_Handler:
        Display_ErrMsg(Err, "DALBEVIO1", "CloseSock")
        Resume ExitPoint

    End Sub

    ''' <summary>
    ''' Builds the header placed above error text. Type and serial number are joined as "typ.snr" by
    ''' the "#.#" pattern; that result and the trimmed description are filled into the LG(38)
    ''' pattern, followed by a blank line.
    ''' </summary>
    Private Function Build_SendDeviceDesc(ByVal DeviceTyp As String _
                                        , ByVal DeviceSNumber As String _
                                        , ByVal DeviceDesc As String) As String

        '.03.2011
        Dim InfoStr As String

        InfoStr = using2S("#.#", DeviceTyp, DeviceSNumber)
        InfoStr = using2S(LG(38), Trim(DeviceDesc), InfoStr)

        Build_SendDeviceDesc = InfoStr & vbNewLine & vbNewLine

    End Function

    Public Function Send_DalbeVio(ByVal xIP As String _
                              , ByVal xPort As String _
                              , ByVal DeviceTyp As String _
                              , ByVal DeviceSNumber As String _
                              , ByVal DeviceDesc As String _
                              , ByVal cmd2 As String _
                              , ByRef retinfo As String) As Boolean

        ' The busy check comes before On Error, so this early exit leaves DC_Busy set for the call
        ' that owns it.
        If DC_Busy Then retinfo = "<Send_DalbeVio() already in use.!>" : Exit Function
        DC_Busy = True

        On Error GoTo Err_Handler


        ' Send_DalbeVioX has no handler of its own, so its runtime errors land here. They are
        ' shown, retinfo is cleared, and ExitPoint releases DC_Busy.
        Send_DalbeVio = Send_DalbeVioX(xIP, xPort, DeviceTyp, DeviceSNumber, DeviceDesc, cmd2, retinfo)

ExitPoint:
        DC_Busy = False

        Exit Function

Err_Handler:
        Display_ErrMsg(Err, "DALBEVIO1", "Send_DalbeVio", DeviceDesc)
        retinfo = ""
        Resume ExitPoint

    End Function

    ''' <summary>
    ''' Encodes cmd2, chooses a timeout, retargets the socket if needed, calls dalbevio.Send_Command
    ''' and maps the return code to retinfo. The result is True only when no message was produced;
    ''' for parameter reads it is True only when RetCode is 0.
    ''' </summary>
    Public Function Send_DalbeVioX(ByVal xIP As String _
                              , ByVal xPort As String _
                              , ByVal DeviceTyp As String _
                              , ByVal DeviceSNr As String _
                              , ByVal DeviceDesc As String _
                              , ByVal cmd2 As String _
                              , ByRef retinfo As String) As Boolean
        '27.01.2011

        Dim DeviceNr As Integer, Nix1 As Byte, cmd1 As String
        Dim SubNr As Integer, tout As Integer, RetCode As Integer
        Dim SkipAcknRead As Boolean
        Dim RF5ms As Boolean, RF500 As Boolean, RF1000 As Boolean, RF4000 As Boolean
        Dim ReadParamString As Boolean
        Dim replyInfo As String

        Send_DalbeVioX = False
        retinfo = ""
        tout = 600
        ' This flag is passed to Send_Command and also decides socket setup, the timeouts and
        ' which endpoint appears in the -6 message.
        RF5ms = (xIP <> "") 'new 02.06.2016 : Ipconfig über LAN

        'new code slower ...
        If Len(cmd2) >= 2 Then
            cmd1 = Mid$(cmd2, 1, 1)
            If Mid$(cmd2, 2, 1) = "8" Then cmd1 = Chr(Asc(cmd1) Or 128)
        Else
            cmd1 = cmd2
        End If

        ' A second character "_" marks a parameter-string read. It gets 4000 for "I_", 500 on the
        ' network path and 1000 on serial; every other command keeps 600.
        ReadParamString = (Mid$(cmd2, 2, 1) = "_")  '12.04.2011


        ' new code 12.04.2011
        If ReadParamString Then
            If cmd2 = "I_" Then 'wegen MKR-I_ timeOut = 4 sek
                tout = 4000
            ElseIf RF5ms Then
                tout = 500
            Else
                tout = 1000
            End If
        End If

        If RF5ms Then
            ' The socket is closed before Settings and CommPort change. LastIP and LastPort are
            ' then updated, so repeated calls to the same device reuse the socket as it is.
            If xIP <> LastIP Or xPort <> LastPort Then
                CloseSock(xSock1)
                With xSock1
                    .Settings = xIP
                    .CommPort = valI(xPort)
                End With
                LastIP = xIP
                LastPort = xPort
            End If
        End If

        ' Both values are hex text, for example "1F" gives 31. Invalid text shows a DEBUG box and
        ' gives 0.
        Nix1 = valHexStrB(DeviceTyp)
        DeviceNr = valHexStrI(DeviceSNr)
        ' -1 means no sub-number. RF1000 and RF4000 are read again after the call: RF1000 for code
        ' -5 and RF4000 before closing the serial port.
        SubNr = -1  'no SubNr

        'set paramters
        SkipAcknRead = False
        RF1000 = False
        RF4000 = False

        'send and wait for defined param-string.
        RF500 = False 'noParamstring
        replyInfo = ""

        With dalbevio
            '02.06.2016
            'Adresse adjustiert.
            RetCode = .Send_Command(Nix1, DeviceNr, cmd1, SubNr, 0, tout, 0, SkipAcknRead _
                           , RF1000, RF4000, RF5ms, RF500, replyInfo)
        End With

        'fehler analysieren ===>
        Select Case RetCode
            ' Each listed non-zero code, and any unknown one, fills retinfo. Codes 0 and -4 leave
            ' it empty, so the code after this block treats them as success.
            Case -10
                ' A reply of exactly three characters is filled into the LG(35) pattern; any other
                ' reply is shown as it is.
                If Len(replyInfo) = 3 Then
                    retinfo = using1S(LG(35), replyInfo)
                Else
                    retinfo = replyInfo
                End If
            Case -9
                retinfo = "dalbevio.xComm not initialized.!"
            Case -8
                retinfo = LG(39)
                If replyInfo <> "" Then
                    retinfo = retinfo & vbNewLine & vbNewLine & "(" & replyInfo & ")"
                End If
            Case -6
                ' The message names the endpoint that failed: IP and port on the network path,
                ' otherwise the serial port number.
                If RF5ms Then
                    retinfo = using2S(LG(40), xIP, xPort)
                Else
                    retinfo = using1I(LG(41), xComm1.CommPort)
                End If
                'exchanged 04.03.2011
                If replyInfo <> "" Then retinfo = retinfo & vbNewLine & vbNewLine & replyInfo
            ' When the command is "V", the function leaves here with False and shows no message.
            Case -5
                '28.01.2011
                If cmd1 = "V" Then  'Version ?
                    'new code 12.04.2011
                    Exit Function
                Else
                    If RF1000 Then
                        retinfo = LG(42)
                    Else
                        retinfo = LG(43)
                        If replyInfo <> "" Then retinfo = retinfo & vbNewLine & vbNewLine & "(" & replyInfo & ")"

                    End If
                End If
                'end of code
            Case -4


            Case -1
                retinfo = using1S("INTERNER FEHLER: Kommando: # wurde in 'DALBEVIO' nicht gefunden.!", cmd2)
                If replyInfo <> "" Then retinfo = retinfo & vbNewLine & vbNewLine & "(" & replyInfo & ")"
            Case 0 'no Error

            Case 2
                retinfo = LG(44) & vbNewLine
                retinfo = retinfo & "(" & LG(45) & ")"
            Case Else
                retinfo = "Unknown ReturnCode: " & RetCode & " received from dalbevio.Send_Command()."

        End Select
        'ende analyse


        If retinfo <> "" Then  'fehler ...
            'err message
            If RF4000 And Not RF5ms Then CloseComm(xComm1)

            Dim ErrMsg1 As String = Build_SendDeviceDesc(DeviceTyp, DeviceSNr, DeviceDesc)
            ErrMsg1 = ErrMsg1 & retinfo

            MsgBox1(ErrMsg1, MsgBoxStyle.Exclamation, LG(46))
        Else
            'retinfo leer...
            'hier falsche Parameter erkennen / melden
            If ReadParamString Then
                retinfo = replyInfo
                If (RetCode <> 0) Then
                    Select Case cmd2
                        Case "U_"

                        Case Else
                            BeepZ()

                    End Select

                End If

                Send_DalbeVioX = (RetCode = 0)

            Else
                Send_DalbeVioX = True

            End If


        End If

    End Function

End Module
