' Configures a NetManager unit for a connected device. It first locates the unit by UDP broadcast
' (or over a COM port when IsRS232IPConfig is set) and assigns its IP data, then exchanges
' two-letter commands with it over TCP port 19000. Set_DeviceData, Set_PSrvData and
' Set_DbServerNames fill the shared device, thekla and LineData structures that every SendThekla_*
' helper reads. NetManagerConfig then runs discovery, login, compare-and-update steps and logout,
' while NetManagerAlive only queries status. The length of TheklaPara (0, 14 or 46) is the
' progress state, waits spin DoEvents on tick timers, and every message goes to the log file.
Option Strict Off
Option Explicit On
Imports skwsock4
Imports skwcomm4

Imports FUNCS4 = sknetconf4.FUNCTIONS
Imports IPADDR4 = sknetconf4.IP_FCT
Imports CONSTS4 = sknetconf4.CONSTS

Imports System.Windows.Forms

Partial Public Class NETCONF
    ''' <summary>
    ''' Switch between the two discovery paths: SetThekla_IPAddrByBroadcast hands over to
    ''' SetThekla_IPAddrByRS232 only when this is True, so with False the UDP broadcast is always
    ''' used.
    ''' </summary>
    Private Const IsRS232IPConfig As Boolean = False
    '-------------------------------------------------------------------------------

    Private Const MAX_BUSYCNT As Integer = 3

    ''' <summary>
    ''' UDP socket for the discovery broadcasts. WithEvents lets wsock_xError log its errors, and
    ''' its LocalIP is the fallback local address in SelectNetworkCard.
    ''' </summary>
    Private WithEvents wsock As winsock
    Private AES As AES128
    Private IPF As IP_FCT

    ''' <summary>
    ''' Target configuration written by Set_DeviceData and read by every command builder.
    ''' NetManagerConfig and the key helpers also rewrite its TheklaPara and ProAESKey32 while they
    ''' work, which is why NetManagerConfig saves and restores them.
    ''' </summary>
    Private device As CONSTS.DeviceType 'these parameter are used by set/get function
    ''' <summary>
    ''' Identity of the NetManager itself (type, serial, version, label), filled from discovery
    ''' replies. Type plus serial is the addressing prefix of every command and the first 10
    ''' characters expected back in every reply.
    ''' </summary>
    Private thekla As CONSTS.TheklaType 'these parameters are GLOBAL
    ''' <summary>
    ''' PSrv address and port from Set_PSrvData, kept both as entered and as hex strings so the PSrv
    ''' set and get commands can send and compare them without converting again.
    ''' </summary>
    Private LineData As CONSTS.LineDataType 'these parameters are GLOBAL

    ''' <summary>
    ''' Only element 2 is read: it is the COM port number given to the serial object in
    ''' ClassInitialize and shown in the serial discovery log line.
    ''' </summary>
    Private xxCOM() As Integer = {0, 1, 2, 1}
    Private AppDir As String
    Private ELS4_Inifile As String
    Private LogFile As String
    Private ActionCmd As String
    Private LocalHostIP As String
    ''' <summary>
    ''' Push parameters from the ini file as 18 hex characters (four 4-digit groups and one 2-digit
    ''' group, dots removed), or empty when the value is malformed. It is filled by
    ''' ReadInifilePushPara and must be refreshed by it before a push command is sent.
    ''' </summary>
    Private PushPara18 As String
    Private DbServerNames As String
    ''' <summary>
    ''' Result counter for the broadcast phases: it is reset to 0 before the first broadcast and
    ''' checked after each wait, where -1 aborts, 0 means not found and exactly 1 lets configuration
    ''' continue.
    ''' </summary>
    Private DeviceFoundCnt As Integer
    ''' <summary>
    ''' UDP destination port chosen in Set_DeviceData from the NetManager kind: 19011 for RF, 19021
    ''' for ITT, otherwise 19001.
    ''' </summary>
    Private UDP_BroadcastPort As Integer
    ''' <summary>
    ''' True when NetManFlag is 3. It makes the device commands send placeholder type and serial
    ''' values, changes the AES key source and skips the event-mode status command.
    ''' </summary>
    Private TheklaComServer As Boolean
    ''' <summary>
    ''' True only for NetManFlag 2 together with device type 3F. It selects the TCP identity query
    ''' before broadcasting, the server-name upload, a zero label number and the CF type check.
    ''' </summary>
    Private ITTNetManager As Boolean
    ''' <summary>
    ''' True for NetManFlag 4. RF mode adds the device address to the status and alive commands and
    ''' replaces the device-data step with the Protector key query.
    ''' </summary>
    Private RFNetManager As Boolean

    ''' <summary>
    ''' Bit 1 of the OnlineStatus passed to Set_DeviceData. Together with device.OnlineStatus it
    ''' decides whether event mode is expected on and whether the link bits in the alive reply are
    ''' checked.
    ''' </summary>
    Private ELSLINE_ONLINE2 As Boolean

    ''' <summary>
    ''' Every message goes to the log file. The IsErrMsg flag is accepted but does not change the
    ''' output, so error and info lines are written alike.
    ''' </summary>
    Private Sub AddList(ByVal s As String, Optional ByVal IsErrMsg As Boolean = False)
        FUNCS4.WriteLogFile(Me.LogFile, s)
    End Sub

    Private Sub AddListFound(ByVal s As String)
    End Sub

    ''' <summary>
    ''' Turns an ErrObject into a four-part log block: module and function, the error number in hex
    ''' and decimal, the description, and a dashed separator line.
    ''' </summary>
    Private Sub LogWrite_ErrMsg(ByVal ErrObj As ErrObject, ByVal xModule As String, ByVal xFctName As String)
        Dim s As String
        Dim x As String
        Dim n As Integer
        Dim xErrMsg As String
        Dim xLastDLLerror As String
        n = ErrObj.Number
        xErrMsg = ErrObj.Description
        xLastDLLerror = ErrObj.Source
        ' Hex of a negative Integer gives eight digits, so a length above 4 picks out
        ' HRESULT-style values. For 80131500 a numeric Source replaces the number before masking.
        ' For any 8004xxxx value only the low 16 bits are kept, e.g. 0x80040005 is logged as 5.
        s = Hex(n)
        If (Len(s) > 4) Then 'wenn 0x80131500
            If (s = "80131500") Then 'win32-Fehler
                If (IsNumeric(xLastDLLerror)) Then
                    n = FUNCS4.valI(xLastDLLerror)
                End If
                n = (n And 65535)
            ElseIf (Left(s, 4) = "8004") Then
                n = (n And 65535)
            End If
        End If
        s = FUNCS4.Format2(("0x" + Hex(n)), CStr(n))
        x = xModule + ":" + xFctName + "()"
        Call AddList(x, True)
        x = FUNCS4.using1S("Fehler: #", s)
        Call AddList(x, True)
        Call AddList(xErrMsg, True)
        Call AddList(FUNCS4.StringS("-", 90), False)
    End Sub

    '--------------------------------------------------------------------------------------
    'DCS-Project:
    'EVENT-MODE: set via NetManager IP-Configuration
    'ELSLINE Level 1.2:
    'EVENT-MODE: automatic

    '////////////////////////////////////////////////////////////////////////////////////////////////

    Public Function Get_DeviceData(ByVal DeviceTyp2 As String, ByVal DeviceSNr8 As String, ByRef IP_Address As String, ByRef IP_SubnetMask As String, ByRef IP_Gateway As String, ByRef TheklaPara As String, ByRef ProAESKey32 As String, ByRef LabelNr As String, ByRef LabelNrI As Integer, ByRef AliveStatus As Integer, ByRef ErrorCode As Integer) As Boolean
        ' Read-back succeeds only for the exact type and serial last stored by Set_DeviceData. Any
        ' other pair returns False with 401 or 402 and leaves the other ByRef outputs unchanged.
        If (DeviceTyp2 <> device.DeviceTyp.Value) Then
            ErrorCode = 401
            'unbekannter DeviceTyp
            Get_DeviceData = False
            Exit Function
        End If
        If (DeviceSNr8 <> device.DeviceSNr.Value) Then
            ErrorCode = 402
            'unbekannte DeviceSNr
            Get_DeviceData = False
            Exit Function
        End If
        ' AliveStatus is the status byte stored by the last successful alive query, and LabelNr
        ' and LabelNrI come from the last discovery through Build_LabelNrI, so these values
        ' reflect the most recent NetManagerAlive or NetManagerConfig run.
        IP_Address = device.IP_Adresse
        IP_SubnetMask = device.IP_SubnetMask
        IP_Gateway = device.IP_Gateway
        TheklaPara = device.TheklaPara
        ProAESKey32 = device.ProAESKey32
        AliveStatus = device.AliveStatus
        LabelNr = thekla.LabelNr
        LabelNrI = thekla.LabelNrI
        Get_DeviceData = True
    End Function

    ''' <summary>
    ''' Stored as given; only SendThekla_SetDbServerNames reads it, and it sends nothing when the
    ''' value is empty.
    ''' </summary>
    Public Sub Set_DbServerNames(ByVal value As String)
        DbServerNames = value
    End Sub

    ''' <summary>
    ''' Validates and stores the target for NetManagerConfig and NetManagerAlive. It returns False
    ''' with a code from 101 to 110 for the first invalid field. On success it selects the local
    ''' network interface and derives the mode flags and broadcast port.
    ''' </summary>
    Public Function Set_DeviceData(ByVal DeviceTyp2 As String, ByVal DeviceSNr8 As String, ByVal IP_Address As String, ByVal IP_SubnetMask As String, ByVal IP_Gateway As String, ByVal TheklaPara As String, ByVal ProAESKey32 As String, ByVal NetManFlag As Integer, ByVal LineNr As Integer, ByVal OnlineStatus As Integer, ByRef ErrorCode As Integer) As Boolean
        'NetManFlag 2:DCS-Projekt mit ITT-NetManager
        'NetManFlag 3:DCS-Projekt mit Thekla-ComServer
        'NetManFlag 4:RF-NetManager

        'LineNr 0..16
        'OnlineStatus 0,1: nur mit LineNr 0
        'OnlineStatus 2,3: ELSLINE online
        ErrorCode = 0
        ' Both structures are cleared before validation, so a call that fails validation still
        ' discards the previous target and the previously discovered NetManager identity.
        Call device.Initialize()
        Call thekla.Initialize()

        ' Only the listed type codes are accepted, and any other value returns 101 before later
        ' fields are looked at. The checks run in a fixed order, so ErrorCode names only the first
        ' bad field.
        Select Case DeviceTyp2
            Case "11"
                '"Penta-Schalter Anwendung-Eingang"
            Case "12"
                '"Penta-Schalter Anwendung-Ausgang"
            Case "13"
                '"DOM Abschnitts-Schalter"
            Case "15"
                '"DOM Abschnitts-Schalter"
            Case "32"
                '"Extern-Start DOM-Teil (2)"
            Case "34"
                '"Extern-Start DOM-Teil (4)"
            Case "36"
                '"Extern-Start DOM-Teil (6)"
            Case "3C"
                '"Extern-Start DOM-Teil (12)"
            Case "3E"
                '"Extern-Start DOM-Teil (14)"
            Case "3F"
                '"Extern-Start DOM-Teil (15)"
            Case "4B"
                '"Schalttisch RF"
            Case "4F"
                '"Schalttisch RF Station"
            Case Else
                ErrorCode = 101
                'falscher DeviceTyp2
                Set_DeviceData = False
                Exit Function
        End Select

        ' The serial must be exactly 8 characters and must not evaluate to 0 through valHexStrI;
        ' both failures share code 102.
        If (Len(DeviceSNr8) <> 8) Then
            ErrorCode = 102
            'falsche DeviceSNr8
            Set_DeviceData = False
            Exit Function
        End If
        If (FUNCS4.valHexStrI(DeviceSNr8) = 0) Then
            ErrorCode = 102
            'falsche DeviceSNr8
            Set_DeviceData = False
            Exit Function
        End If

        If Not (IPF.IsIpAddr(IP_Address)) Then
            ErrorCode = 103
            'falsche IP_Address
            Set_DeviceData = False
            Exit Function
        End If
        If Not (IPF.IsIpAddr(IP_SubnetMask)) Then
            ErrorCode = 104
            'falsche IP_SubnetMask
            Set_DeviceData = False
            Exit Function
        End If
        If Not (IPF.IsIpAddr(IP_Gateway)) Then
            ErrorCode = 105
            'falsche IP_Gateway
            Set_DeviceData = False
            Exit Function
        End If

        ' Accepted lengths match the TheklaPara states: 0 for not yet discovered, 14 for type (2),
        ' serial (8) and version (4) only, 46 for those plus a 32-character key.
        Select Case Len(TheklaPara)
            Case 0, 14, 46
            Case Else
                ErrorCode = 106
                'falsche TheklaPara
                Set_DeviceData = False
                Exit Function
        End Select

        Select Case Len(ProAESKey32)
            Case 0, 32
            Case Else
                ErrorCode = 107
                'falsche ProAESKey32
                Set_DeviceData = False
                Exit Function
        End Select

        ' 2 is the ITT variant, 3 the ComServer variant and 4 the RF variant, as decoded into the
        ' mode flags below.
        Select Case NetManFlag
            Case 2, 3, 4
            Case Else
                ErrorCode = 108
                'falsche NetManFlag
                Set_DeviceData = False
                Exit Function
        End Select

        Select Case LineNr
            Case Is < 0, Is > 16
                ErrorCode = 109
                'falsche LineNr
                Set_DeviceData = False
                Exit Function
        End Select

        ' OnlineStatus packs two bits. Values 0 and 1 are allowed only when LineNr is 0, while 2
        ' and 3 are allowed on any line. For example, 3 stores device.OnlineStatus 1 and sets
        ' ELSLINE_ONLINE2, and 2 stores 0 with ELSLINE_ONLINE2 set.
        Select Case OnlineStatus
            Case 0, 1
                If (LineNr > 0) Then
                    ErrorCode = 110
                    'falsche OnlineStatus
                    Set_DeviceData = False
                    Exit Function
                End If
            Case 2, 3
            Case Else
                ErrorCode = 110
                'falsche OnlineStatus
                Set_DeviceData = False
                Exit Function
        End Select

        ' The local interface is chosen before the fields are stored, so LocalHostIP and the
        ' broadcast bind address fit the NetManager address for all later commands.
        Call SelectNetworkCard(IP_Address)
        device.DeviceTyp.Value = DeviceTyp2
        device.DeviceSNr.Value = DeviceSNr8
        device.IP_Adresse = IP_Address
        device.IP_SubnetMask = IP_SubnetMask
        device.IP_Gateway = IP_Gateway
        device.TheklaPara = TheklaPara
        device.ProAESKey32 = ProAESKey32
        device.NetManFlag = NetManFlag
        device.LineNr = LineNr
        device.OnlineStatus = (OnlineStatus And 1)
        Me.ELSLINE_ONLINE2 = ((OnlineStatus And 2) = 2)
        Me.ITTNetManager = False
        Me.RFNetManager = (device.NetManFlag = 4)
        ' Ports are derived from base 19001: RF adds 10 (19011), ITT adds 20 (19021), and every
        ' other case, ComServer included, stays at 19001. ITTNetManager needs both NetManFlag 2
        ' and type 3F.
        If Me.RFNetManager Then
            Me.UDP_BroadcastPort = FUNCS4.valI("19001") + 10
        Else
            Me.ITTNetManager = ((device.NetManFlag = 2) And (device.DeviceTyp.Value = "3F"))
            If Me.ITTNetManager Then
                Me.UDP_BroadcastPort = FUNCS4.valI("19001") + 20
            Else
                Me.UDP_BroadcastPort = FUNCS4.valI("19001")
            End If
        End If
        Me.TheklaComServer = (device.NetManFlag = 3)
        Set_DeviceData = True
    End Function

    ''' <summary>
    ''' Only the address is validated; the port is stored as given. The hex forms are derived once
    ''' here so the later set and get commands can build and compare payloads. On an invalid address
    ''' LineData stays cleared.
    ''' </summary>
    Public Function Set_PSrvData(ByVal ip As String, ByVal port As Integer, ByRef ErrorCode As Integer) As Boolean
        ErrorCode = 0
        Call LineData.Initialize()

        If Not (IPF.IsIpAddr(ip)) Then
            ErrorCode = 201
            'falsche ip
            Set_PSrvData = False
            Exit Function
        End If

        LineData.ip = ip
        LineData.port = port

        'zusaetzliche Parameter:
        LineData.ipHex8 = IPF.IpToString4Hex(LineData.ip)
        LineData.portHex4 = FUNCS4.hex0(LineData.port, 4)

        Set_PSrvData = True
    End Function

    ''' <summary>
    ''' Status check only. It needs a stored address and a 46-character TheklaPara from an earlier
    ''' configuration, sends one alive command (which may itself correct event mode), closes the
    ''' socket and returns the stored status byte. Errors: 323 no address, 324 no key in TheklaPara,
    ''' 325 query failed.
    ''' </summary>
    Public Function NetManagerAlive(ByRef AliveStatus As Integer, ByRef ErrorCode As Integer) As Boolean
        '------------------------------------------------------------------------------
        'NetManager wird angefragt, ob er da ist;
        'danach wird der TCP-Sock geschlossen
        '------------------------------------------------------------------------------
        AliveStatus = 0
        ErrorCode = 0

        If (device.IP_Adresse = "") Then
            ErrorCode = 323
            'fehlerhafte IP_Adresse im NetManager
            NetManagerAlive = False
            Exit Function
        End If
        Dim TheklaPara As String = device.TheklaPara

        Select Case Len(TheklaPara)
            Case 46
            Case Else
                ErrorCode = 324
                'fehlerhafte TheklaPara (ohne Key)
                NetManagerAlive = False
                Exit Function
        End Select
        ' The socket is closed on both the failure and the success path, so each alive check
        ' leaves no TCP connection open.
        If Not Me.SendThekla_AliveCmd(TheklaPara) Then
            Call DC.CloseSock(DC.xSock1)
            ErrorCode = 325
            'Fehler beim Senden
            NetManagerAlive = False
            Exit Function
        End If

        Call DC.CloseSock(DC.xSock1)
        AliveStatus = device.AliveStatus
        NetManagerAlive = True
    End Function

    ''' <summary>
    ''' Main entry; Set_DeviceData and Set_PSrvData must have run first. It returns True when
    ''' something was written to the NetManager or a new Protector key was taken over. ErrorCode
    ''' from 302 to 321 names the failed step, and the socket is closed on every exit.
    ''' </summary>
    Public Function NetManagerConfig(ByRef ErrorCode As Integer) As Boolean
        ErrorCode = 0
        If (device.IP_Adresse = "") Then
            ErrorCode = 301
            'fehlerhafte IP_Adresse im NetManager
            NetManagerConfig = False
            Exit Function
        End If
        ' The old values are kept because the discovery and key helpers overwrite
        ' device.TheklaPara and device.ProAESKey32. They are put back when a run ends without a
        ' saved change.
        Dim OldTheklaPara As String = device.TheklaPara
        Dim ProAESKey32 As String = device.ProAESKey32
        Dim TheklaPara As String = device.TheklaPara
        Dim ChangeDeviceTheklaPara As Boolean
        Dim LoginDone As Boolean
        Dim EnableNewInitOtherError As Boolean
        Dim flgDataFetched As Boolean
        Dim flgAESKeyDone As Boolean
        Dim getData As Boolean
        Dim PushParaDone As Boolean
        Dim IsAESError As Boolean
        Dim enableEventMode As Boolean
        Dim x As Boolean
        Dim x1 As String = ""

        ' Any unexpected length is treated as undiscovered, so the loop starts with discovery.
        Select Case Len(TheklaPara)
            Case 0, 14, 46
            Case Else
                TheklaPara = ""
        End Select

        ' The loop is a small state machine on Len(TheklaPara). Length 0 runs discovery and yields
        ' 14 characters. Length 14 runs first-time setup and always leaves the function. Length 46
        ' logs in and leaves the loop for the compare-and-update pass. A login that demands
        ' re-initialisation shortens TheklaPara to 14 or to empty, and the loop starts again.
        Do
            If (Len(TheklaPara) = 0) Then
                ' ITT NetManagers are first asked over TCP for their identity. If that fails, or
                ' for other kinds, the broadcast path assigns the IP data. The pauses give the
                ' unit time before the TCP login that follows.
                If Me.ITTNetManager AndAlso Me.SendDOMITT_GetSerialNrCmd(TheklaPara) Then
                    Call pause(1000)
                Else
                    If Not Me.SetThekla_IPAddrByBroadcast(TheklaPara) Then
                        ErrorCode = 302
                        'fehlerhafte TheklaPara (Init)
                        GoTo NetManagerConfig_End
                    End If
                    If Me.RFNetManager Then
                        Call pause(3000)
                    Else
                        Call pause(2000)
                    End If
                End If
            End If

            If (Len(TheklaPara) = 14) Then
                ' LoginDone makes EnableNewInitOtherError True only for the first login of this
                ' call. A unit that still fails after one re-initialisation therefore ends with an
                ' error instead of looping forever.
                EnableNewInitOtherError = Not LoginDone
                LoginDone = True
                If Not Me.SendThekla_LoginCmd(TheklaPara, True, EnableNewInitOtherError, flgDataFetched) Then
                    ErrorCode = 303 'Login fehlerhaft
                    GoTo NetManagerConfig_End
                End If
                ' A login that requested re-initialisation has already shortened TheklaPara, so
                ' the loop restarts in that shorter state.
                If flgDataFetched Then
                    flgDataFetched = False
                    Continue Do
                End If
                ' First-time setup. Installing the AES key also rewrites device.TheklaPara to
                ' include the key through WriteThekla_TypSNrVer, and the alive query after logout
                ' reads that value. A failed key install sets 304 and goes straight to logout
                ' without saving.
                If Not Me.SendThekla_SetAESKeyCmd(TheklaPara) Then
                    ErrorCode = 304
                Else
                    ' RF NetManagers skip the device-data step: the Protector key is fetched
                    ' instead and setup continues at the PSrv step.
                    If Me.RFNetManager Then
                        x1 = ""
                        If Me.SendThekla_GetProAESKeyCmd(TheklaPara, flgAESKeyDone, x1) Then
                            GoTo SetPSrvIPPara
                        End If
                        ErrorCode = 305
                        'ProAESKey32 nicht ok
                        GoTo LogoutThekla
                    End If
                    If Not Me.SendThekla_SetDeviceCmd(TheklaPara) Then
                        ErrorCode = 306
                        'Device-Daten Set fehlerhaft
                        GoTo LogoutThekla
                    End If
SetPSrvIPPara:
                    If Not Me.SendThekla_SetPSrvIPParaCmd(TheklaPara) Then
                        ErrorCode = 307 'PSRV-IP-Daten Set fehlerhaft
                    Else
                        ' Event mode is requested only when ELSLINE_ONLINE2 is set and
                        ' device.OnlineStatus is non-zero; ComServer setups skip the status
                        ' command entirely.
                        If Not Me.TheklaComServer Then
                            x = Me.ELSLINE_ONLINE2
                            enableEventMode = (x And Not (device.OnlineStatus = 0))

                            If Not Me.SendThekla_StatusCmd(TheklaPara, enableEventMode, False) Then
                                ErrorCode = 308
                                GoTo LogoutThekla
                            End If
                        End If

                        ' Reaching this point marks the setup as changed, so logout saves even if
                        ' the server-name or push step fails afterwards; those failures only set
                        ' 309 or 310. The push step runs only when the ini file holds a valid
                        ' 18-character parameter string.
                        ChangeDeviceTheklaPara = True
                        If Me.ITTNetManager AndAlso Not Me.SendThekla_SetDbServerNames(TheklaPara) Then
                            ErrorCode = 309 'DbServerNames Set fehlerhaft
                        ElseIf Me.ReadInifilePushPara() AndAlso (Len(PushPara18) = 18) AndAlso Not Me.SendThekla_SetPushParaCmd(TheklaPara) Then
                            ErrorCode = 310 'PushPara-IP-Daten Set fehlerhaft
                        End If
                    End If
                End If

' Every first-time path ends here with a logout. After a saving logout the socket is closed and,
' after one second, the new key-bearing device.TheklaPara is used for an alive query with
' JustConfigured set, which suppresses only the PSrv link error.
LogoutThekla:
                '-----------------------------------------------------
                If Me.SendThekla_LogoutCmd(TheklaPara, ChangeDeviceTheklaPara) Then
                    If ChangeDeviceTheklaPara Then
                        Call DC.CloseSock(DC.xSock1)
                        Call pause(1000)
                        TheklaPara = device.TheklaPara
                        Call SendThekla_AliveCmd(TheklaPara, True)
                    End If
                End If
                ' Without a completed setup the run returns False, and the saved TheklaPara and
                ' key are put back, undoing what WriteThekla_TypSNrVer and the key query wrote.
                If ChangeDeviceTheklaPara Then
                    NetManagerConfig = True
                    GoTo NetManagerConfig_End
                End If
                device.TheklaPara = OldTheklaPara
                device.ProAESKey32 = ProAESKey32
                GoTo NetManagerConfig_End
            End If

            If Not (Len(TheklaPara) = 46) Then
                GoTo NetManagerConfig_End
            End If

            '------------------------------------------------------------------------------------------------

            IsAESError = False
            ChangeDeviceTheklaPara = False
            x1 = ""
            EnableNewInitOtherError = Not LoginDone
            LoginDone = True
            ' Regular login with the stored key. If it demands re-initialisation, flgDataFetched
            ' is set and the loop runs again with the shortened TheklaPara. Otherwise the loop
            ' ends with an open session.
            If Not Me.SendThekla_LoginCmd(TheklaPara, True, EnableNewInitOtherError, flgDataFetched) Then
                ErrorCode = 311 'Login fehlerhaft
                GoTo NetManagerConfig_End
            End If
            If Not flgDataFetched Then
                Exit Do
            End If
            flgDataFetched = False
        Loop

        '--------------------------------------------------------------------
        If Me.RFNetManager Then
            ' RF NetManagers have no device-data step. A failed Protector key query counts as an
            ' AES error, which later skips the alive query after logout.
            If Me.SendThekla_GetProAESKeyCmd(TheklaPara, flgAESKeyDone, x1) Then
                GoTo GetIPConfig
            End If
            IsAESError = True
            ErrorCode = 312
            'ProAESKey32 nicht ok
            GoTo LogoutThekla2
        End If
        ' Compare-and-update pass: each Get helper compares the NetManager's stored values with
        ' the target and sets getData when they differ, then the matching Set helper writes them.
        ' getData is cleared after each write because the Get helpers only ever set it.
        ' ChangeDeviceTheklaPara records that something was written, so logout saves.
        If Not Me.SendThekla_GetDeviceCmd(TheklaPara, getData, x1) Then
            ErrorCode = 313
            'Device-Daten Get fehlerhaft
            GoTo LogoutThekla2
        End If
        If getData Then
            If Not Me.SendThekla_SetDeviceCmd(TheklaPara) Then
                ErrorCode = 314
                'Device-Daten Set fehlerhaft
                GoTo LogoutThekla2
            End If
            getData = False
            ChangeDeviceTheklaPara = True
        End If
GetIPConfig:
        ' Errors 315, 317, 319 and 320 only skip the remaining steps; execution still falls
        ' through to the logout below, while failed Set steps jump there directly.
        If Not Me.SendThekla_GetIPParaCmd(TheklaPara, getData, x1) Then
            ErrorCode = 315
            'NetManager-IP-Daten Get fehlerhaft
        Else
            If getData Then
                If Not Me.SendThekla_SetIPParaCmd(TheklaPara, device.IP_Adresse, device.IP_SubnetMask, device.IP_Gateway) Then
                    ErrorCode = 316
                    'NetManager-IP-Daten Set fehlerhaft
                    GoTo LogoutThekla2
                End If
                getData = False
                ChangeDeviceTheklaPara = True
            End If

            '------------------------------------------------------------------------------------------------

            If Not Me.SendThekla_GetPSrvIPParaCmd(TheklaPara, getData, x1) Then
                ErrorCode = 317
                'PSRV-IP-Daten Get fehlerhaft
            Else
                If getData Then
                    If Not Me.SendThekla_SetPSrvIPParaCmd(TheklaPara) Then
                        ErrorCode = 318
                        'PSRV-IP-Daten Set fehlerhaft
                        GoTo LogoutThekla2
                    End If
                    getData = False
                    ChangeDeviceTheklaPara = True
                End If

                '------------------------------------------------------------------------------------------------

                If Me.ITTNetManager AndAlso Not Me.SendThekla_SetDbServerNames(TheklaPara) Then
                    ErrorCode = 319 'DbServerNames Set fehlerhaft
                ElseIf Not (Me.SendThekla_GetPushParaCmd(TheklaPara, getData, x1)) Then
                    ErrorCode = 320 'PushPara-IP-Daten Get fehlerhaft
                Else
                    If getData Then
                        If Not Me.SendThekla_SetPushParaCmd(TheklaPara) Then
                            ErrorCode = 321
                            'PushPara-IP-Daten Set fehlerhaft
                            GoTo LogoutThekla2
                        End If
                        getData = False
                        ChangeDeviceTheklaPara = True
                    End If
                    ' PushParaDone is set whenever the push step completes, even without writing.
                    ' It makes logout save, and it is the result when nothing else changed.
                    PushParaDone = True
                End If
            End If
        End If

LogoutThekla2:
        '--------------------------------------------------------------------
        If Me.SendThekla_LogoutCmd(TheklaPara, (ChangeDeviceTheklaPara Or PushParaDone)) Then
            If IsAESError Then
                GoTo NetManagerConfig_End
            End If
            Call DC.CloseSock(DC.xSock1)
            Call Me.pause(1000)
            Call Me.SendThekla_AliveCmd(TheklaPara)
        End If
        '--------------------------------------------------------------------

        If (ChangeDeviceTheklaPara Or flgAESKeyDone) Then
            ' Success means data was written or a new Protector key was taken over. Otherwise the
            ' saved TheklaPara and key are restored and the result is PushParaDone.
            NetManagerConfig = True
        Else
            device.TheklaPara = OldTheklaPara
            device.ProAESKey32 = ProAESKey32
            NetManagerConfig = PushParaDone
        End If

' Every exit, including errors and early GoTo jumps, passes through here, so the TCP socket is
' always closed.
NetManagerConfig_End:
        Call DC.CloseSock(DC.xSock1)
    End Function

    ''' <summary>
    ''' Builds the numeric label from thekla.LabelNr, which discovery reads from the unit. ITT
    ''' NetManagers always get 11 zeros and 0. For others an empty label is built from serial
    ''' characters 1-2, then '??05' for RF or '??01' otherwise, then a 5-digit decimal made from
    ''' serial characters 5-8 read as hex.
    ''' </summary>
    Private Function Build_LabelNrI() As Integer
        If (Me.ITTNetManager) Then
            thekla.LabelNr = FUNCS4.StringS("0", 11)
            thekla.LabelNrI = 0
            Build_LabelNrI = thekla.LabelNrI
            Exit Function
        End If
        If (thekla.LabelNr = "") Then
            If Me.RFNetManager Then
                thekla.LabelNr = Mid(thekla.SerienNr.Value, 1, 2) + "??05"
            Else
                thekla.LabelNr = Mid(thekla.SerienNr.Value, 1, 2) + "??01"
            End If
            thekla.LabelNr = thekla.LabelNr + FUNCS4.str0(FUNCS4.valHexStrI(Mid(thekla.SerienNr.Value, 5, 4)), 5)
        End If
        Dim xsPC As String
        ' The 8-digit hex key is label characters 1-2, then characters 3-4 or '00' when they are
        ' '??', then characters 7-11 in hex0 form; characters 5-6 are not used. For example, label
        ' '12??0100042' gives '1200' followed by the hex0 form of 42, which valHexStrI turns into
        ' LabelNrI.
        xsPC = Mid(thekla.LabelNr, 1, 2)
        If (Mid(thekla.LabelNr, 3, 2) = "??") Then
            xsPC = xsPC + "00"
        Else
            xsPC = xsPC + Mid(thekla.LabelNr, 3, 2)
        End If
        xsPC = xsPC + FUNCS4.hex0(FUNCS4.valI(Mid(thekla.LabelNr, 7, 5)), 4)
        thekla.LabelNrI = FUNCS4.valHexStrI(xsPC)
        Build_LabelNrI = thekla.LabelNrI
    End Function

    ''' <summary>
    ''' Rebuilds device.TheklaPara from thekla's type, serial and version (14 characters). It
    ''' appends the key only when the key has 32 characters: unchanged when ELS2KeyDone is True,
    ''' otherwise after AES.Encrypt4_32 with AES.ELS2Key. It also refreshes the label number and
    ''' returns True on every path.
    ''' </summary>
    Private Function WriteThekla_TypSNrVer(Optional ByVal AESKey32 As String = "", Optional ByVal ELS2KeyDone As Boolean = False) As Boolean
        Dim x As Integer
        Dim xThekla As String = thekla.Typ.Value & thekla.SerienNr.Value & thekla.Version.Value
        If Len(AESKey32) = 32 Then
            If (ELS2KeyDone = True) Then
                xThekla = xThekla & AESKey32
            Else
                xThekla = xThekla & AES.Encrypt4_32(AESKey32, AES.ELS2Key)
            End If
        End If
        x = Build_LabelNrI()
        device.TheklaPara = xThekla
        WriteThekla_TypSNrVer = True
    End Function

    ''' <summary>
    ''' Finds the NetManager and assigns its IP data with two UDP broadcasts. The first is a 'D'
    ''' query carrying the configured device type, serial and discovery parameters. The second is a
    ''' 'P' command with the NetManager's type and serial and the hex target address, mask and
    ''' gateway. On success thekla holds the identity, device.TheklaPara is rebuilt, and TheklaPara
    ''' gets the 14-character type+serial+version.
    ''' </summary>
    Private Function SetThekla_IPAddrByBroadcast(ByRef TheklaPara As String) As Boolean
        Dim s As String = ""
        Dim s2 As String
        Dim xIP2Addr As String = ""
        If Not IsRS232IPConfig Then GoTo GetIPAddr
        SetThekla_IPAddrByBroadcast = SetThekla_IPAddrByRS232(TheklaPara)
        Exit Function
GetIPAddr:
        On Error GoTo Log_ErrMsg
        wsock.Protocol = System.Net.Sockets.ProtocolType.Udp
        wsock.RemoteHost = "255.255.255.255"
        wsock.RemotePort = Me.UDP_BroadcastPort

        ' Binding to the address chosen by SelectNetworkCard sends the broadcast from that adapter
        ' when several exist; with one adapter LocalHostIP2 is empty and the default binding is
        ' used.
        Dim xLocalHostIP2 As String
        xLocalHostIP2 = DC.xSock1.LocalHostIP2
        If (xLocalHostIP2 = "") Then
            wsock.Bind(wsock.LocalPort, "")
        Else
            wsock.Bind(wsock.LocalPort, xLocalHostIP2)
        End If
        Me.DeviceFoundCnt = 0
        ' With TheklaComServer set nothing is broadcast and the function returns False.
        If Me.TheklaComServer Then
        Else
            Me.ActionCmd = "D"
            'DEVICE FINDEN !!!
            Dim xThekla As String = device.DeviceTyp.Value & device.DeviceSNr.Value
            Call Get_DlgTypAndRS232Para(device.DeviceTyp.Value, s, xIP2Addr)
            xThekla = xThekla & s & xIP2Addr
            xThekla = Me.BuildTheklaCmd(xThekla)
            Call xTimer1(4000, 1) 'KeyData Timeout
            Call wsock.SendData(xThekla)
            Call AddList(wsock.LocalIP + " -> 255.255.255.255:" + CStr(wsock.RemotePort) + " - (Broadcast: Device ?)")
            ' DoEvents keeps socket events and the window running while the 4-second window
            ' elapses; DeviceFoundCnt is read only after the window closes and the socket is
            ' closed.
            While (Not xTimer1(0, 2))
                System.Windows.Forms.Application.DoEvents()
            End While
            Call wsock.xClose()
            ' Only exactly one found unit continues. A count of -1 ends silently, 0 logs that the
            ' device was not found, and counts above 1 end without a message. A unit that already
            ' holds the target address is only logged, not treated as an error.
            If (Me.DeviceFoundCnt <> -1) Then
                If (Me.DeviceFoundCnt > 0) Then
                    If (Me.DeviceFoundCnt = 1) Then
                        If (thekla.IP_Adresse = device.IP_Adresse) Then
                            Dim xxNetMan2 As String = thekla.IP_Adresse
                            Dim xxDev2 As String = thekla.Typ.Value + "." + thekla.SerienNr.Value
                            s2 = FUNCS4.using2S("IP-Adresse: # ist bereits DOM NetManager: '#' zugeordnet.", xxNetMan2, xxDev2)
                            s2 = Me.RenameIfRFOrITTNM(device.DeviceTyp.Value, s2)
                            Call AddList(s2, False)
                            Call AddList(FUNCS4.StringS("-", 90), False)
                        End If
                        ActionCmd = "P"
                        xThekla = thekla.Typ.Value + thekla.SerienNr.Value
                        xThekla = xThekla + Me.IPF.IpToString4Hex(device.IP_Adresse) + Me.IPF.IpToString4Hex(device.IP_SubnetMask) + Me.IPF.IpToString4Hex(device.IP_Gateway)
                        xThekla = Me.BuildTheklaCmd(xThekla)
                        Call xTimer1(4000, 1) 'KeyData Timeout
                        wsock.RemoteHost = "255.255.255.255"
                        wsock.RemotePort = Me.UDP_BroadcastPort
                        Call wsock.SendData(xThekla)
                        s2 = "(Broadcast: Set NetManager IP data)"
                        Call AddList(wsock.LocalIP + " -> 255.255.255.255:" + CStr(wsock.RemotePort) + " - " + s2)
                        While (Not xTimer1(0, 2))
                            System.Windows.Forms.Application.DoEvents()
                        End While
                        Call wsock.xClose()
                        ' If the count is still exactly 1 after the second window, the missing
                        ' confirmation is logged and followed by a 2-second pause. The identity is
                        ' still accepted and TheklaPara is returned.
                        If (Me.DeviceFoundCnt <> -1) Then
                            If (Me.DeviceFoundCnt = 1) Then
                                Dim xxDev3 As String = thekla.Typ.Value + "." + thekla.SerienNr.Value
                                s2 = FUNCS4.using1S("Keine Rückbestätigung vom DOM NetManager: '#' erhalten.!", xxDev3)
                                s2 = Me.RenameIfRFOrITTNM(device.DeviceTyp.Value, s2)
                                Call AddList(s2, False)
                                Call AddList(FUNCS4.StringS("-", 90), False)
                                Me.pause(2000)
                            End If
                            If Me.WriteThekla_TypSNrVer() = False Then
                                GoTo GetIPAddr_End
                            End If
                            TheklaPara = thekla.Typ.Value + thekla.SerienNr.Value + thekla.Version.Value
                            SetThekla_IPAddrByBroadcast = True
                        End If
                    End If
                Else
                    s2 = FUNCS4.using2S("DOM NetManager mit Gerät: '#.#' wurde nicht gefunden.!", device.DeviceTyp.Value, device.DeviceSNr.Value)
                    s2 = Me.RenameIfRFOrITTNM(device.DeviceTyp.Value, s2)
                    Call AddList(s2, False)
                    Call AddList(FUNCS4.StringS("-", 90), False)
                End If
            End If
        End If

' Shared exit: the socket is closed again under Resume Next so any error from closing is ignored,
' and ActionCmd is cleared.
GetIPAddr_End:
        On Error Resume Next
        Call wsock.xClose()
        ActionCmd = ""
        Exit Function
' Runtime errors are logged with this function's name, and control resumes at the shared exit.
Log_ErrMsg:
        Call LogWrite_ErrMsg(Err(), "NETCONF", "SetThekla_IPAddrByBroadcast")
        Resume GetIPAddr_End
    End Function

    ''' <summary>
    ''' Serial alternative to the broadcast. It sends 'V_' with serial FFFFFFFF and the expected
    ''' NetManager type (C1 for RF, CF for ITT, else C0). It expects a 36-character reply and parses
    ''' type (2), serial (8), version (4) and a hex-encoded label from character 15. No IP data is
    ''' sent on this path.
    ''' </summary>
    Private Function SetThekla_IPAddrByRS232(ByRef TheklaPara As String) As Boolean
        Dim s As String
        Dim xThekla As String = ""
        Dim xCmd As String
        Dim xRS232Para4 As String
        Dim TypOK As Boolean

        On Error GoTo Log_ErrMsg

        Call Set_DalbeVioAES_Thekla(TheklaPara)

        s = "COM" & CStr(xxCOM(2)) & " - "
        s = s & "(Virgin ?)"
        Call AddList(s)

        xCmd = "V_"
        If (Me.RFNetManager) Then
            xRS232Para4 = "C1"
        ElseIf (Me.ITTNetManager) Then
            xRS232Para4 = "CF"
        Else
            xRS232Para4 = "C0"
        End If
        If Not (DC.Send_DalbeVio("", "", xRS232Para4, "FFFFFFFF", thekla.Description, xCmd, -1, xThekla)) Then
            If (xThekla <> "") Then
                Call AddList(xThekla, True)
                Call AddList(FUNCS4.StringS("-", 90), False)
            Else
                s = "DOM NetManager wurde nicht gefunden.!"
                s = Me.RenameIfRFOrITTNM(device.DeviceTyp.Value, s)
                Call AddList(s, False)
                Call AddList(FUNCS4.StringS("-", 90), False)
            End If
            Exit Function
        End If
        If (Len(xThekla) <> 36) Then
            Call AddList(FUNCS4.Format2("Auswertefehler in den empfangenen Daten.!", xThekla), True)
            Call AddList(FUNCS4.StringS("-", 90), False)
            Exit Function
        End If

        thekla.Typ.Value = Mid(xThekla, 1, 2)
        thekla.SerienNr.Value = Mid(xThekla, 3, 8)
        thekla.Version.Value = Mid(xThekla, 11, 4)
        thekla.LabelNr = FUNCS4.Hex2StringToString(Mid(xThekla, 15))

        s = FUNCS4.using2S("DOM NetManager: '#.#' wurde gefunden.", thekla.Typ.Value, thekla.SerienNr.Value)
        s = Me.RenameIfRFOrITTNM(device.DeviceTyp.Value, s)
        Dim s3 As String
        s3 = "V" & CStr(FUNCS4.valHexStrB(Mid(thekla.Version.Value, 1, 2))) & "." & CStr(FUNCS4.valHexStrB(Mid(thekla.Version.Value, 3, 2)))
        s = s & " - " & s3
        s3 = "Label-Nr.: " & thekla.LabelNr
        s = s & " - " & s3
        Call AddList(s)

        ' The reported type must fit the mode. C0 is accepted whenever RF is off, C1 only with RF,
        ' and CF only with ITT. Any other type leaves TypOK False, and the expected code is
        ' logged.
        Select Case thekla.Typ.Value
            Case "C0"
                TypOK = Not Me.RFNetManager
            Case "C1"
                TypOK = Me.RFNetManager
            Case "CF"
                TypOK = Me.ITTNetManager
        End Select
        If Not TypOK Then
            s = "Fehler: Gerätetyp-Nr. = " & thekla.Typ.Value
            Call AddList(s, True)

            If Me.RFNetManager Then
                s = "DOM RF NetManager"
                s3 = "C1"
            ElseIf Me.ITTNetManager Then
                s = "DOM ITT NetManager"
                s3 = "CF"
            Else
                s = "DOM NetManager"
                s3 = "C0"
            End If
            s = FUNCS4.Format2(s, s3)
            s = "(OK = " & s & ")"
            Call AddList(s, False)
            Call AddList(FUNCS4.StringS("-", 90), False)
            Exit Function
        End If

        Call AddList(FUNCS4.StringS("-", 90), False)
        'keine Dialogparas
        If Me.WriteThekla_TypSNrVer() = False Then
            Exit Function
        End If
        TheklaPara = thekla.Typ.Value + thekla.SerienNr.Value + thekla.Version.Value
        SetThekla_IPAddrByRS232 = True

SetThekla_IPAddrByRS232_End:
        Exit Function
Log_ErrMsg:
        Call LogWrite_ErrMsg(Err(), "NETCONF", "SetThekla_IPAddrByRS232")
        Resume SetThekla_IPAddrByRS232_End
    End Function

    ''' <summary>
    ''' Recognises the exact error text for a key mismatch, sets IsAESError and logs that
    ''' re-initialisation follows. Any other text returns False and leaves IsAESError untouched.
    ''' </summary>
    Private Function CheckTheklaNewInit(ByVal retinfo As String, ByRef IsAESError As Boolean) As Boolean
        If (retinfo = "Error message: <AES> received.!") Then
            'falscher AES-Key
            IsAESError = True
            Dim s As String
            s = Me.RenameIfRFOrITTNM(device.DeviceTyp.Value, "Verbindung mit DOM NetManager ist vorhanden.")
            Call AddList(s, False)
            s = "Jedoch stimmt die Verschlüsselung nicht mehr.!"
            Call AddList(s, False)
            s = Me.RenameIfRFOrITTNM(device.DeviceTyp.Value, "Soll der DOM NetManager neu initialisiert werden.?") & " -> OK"
            Call AddList(s, False)
            CheckTheklaNewInit = True
        End If
    End Function

    ''' <summary>
    ''' Counts busy replies in the caller's BusyCnt and returns True for each one. The message is
    ''' logged only when the count passes MAX_BUSYCNT, and the retry decision stays with the caller.
    ''' </summary>
    Private Function CheckTheklaBusy(ByVal retinfo As String, ByRef BusyCnt As Integer) As Boolean
        If (retinfo = "Error message: <BSY> received.!") Then
            BusyCnt = BusyCnt + 1
            If (BusyCnt > MAX_BUSYCNT) Then
                Dim s As String
                s = Me.RenameIfRFOrITTNM(device.DeviceTyp.Value, "Verbindung mit DOM NetManager ist vorhanden.")
                Call AddList(s, False)
                s = "Jedoch kann zur Zeit keine Verbindung hergestellt werden (BUSY).!"
                Call AddList(s, False)
            End If
            CheckTheklaBusy = True
        End If
    End Function

    ''' <summary>
    ''' Logs in with 'I_', and a reply equal to thekla type+serial means success. A busy reply is
    ''' retried after one second until MAX_BUSYCNT is exceeded. With EnableNewInitAESError, a key
    ''' error cuts TheklaPara to 14 characters and sets NewInitRequired. No reply, or any other
    ''' error, empties TheklaPara for full re-initialisation, but only when EnableNewInitOtherError
    ''' is set. Re-initialisation returns True so the caller can continue.
    ''' </summary>
    Private Function SendThekla_LoginCmd(ByRef TheklaPara As String, ByVal EnableNewInitAESError As Boolean, ByVal EnableNewInitOtherError As Boolean, ByRef NewInitRequired As Boolean) As Boolean
        Dim s As String
        Dim IP_Addr As String
        Dim IP_Port As String
        Dim xThekla As String, xtemp As String
        Dim IsAESError As Boolean
        Dim NewTheklaPara As String
        Dim BusyCnt As Integer

        '-----------------------------------------------------

        xThekla = ""
        Call Set_DalbeVioAES_Thekla(TheklaPara)

SendLoginThekla:
        s = LocalHostIP + " -> " + device.IP_Adresse + ":19000 - "
        s = s & "(TCP: Login)"
        IP_Addr = device.IP_Adresse
        IP_Port = "19000"
        Call AddList(s)

        If DC.Send_DalbeVio(IP_Addr, IP_Port, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, "I_", -1, xThekla) Then
            GoTo SendLoginThekla_OKSend
        End If
        ' An empty reply text means no answer at all: the busy and key checks are skipped and
        ' control goes straight to the re-initialisation decision.
        If (xThekla = "") Then
            GoTo SendLoginThekla_NewInit
        End If

        Call AddList(xThekla)
        Call AddList(FUNCS4.StringS("-", 90), False)

        If Me.CheckTheklaBusy(xThekla, BusyCnt) Then
            'bei BusyCnt > MAX_BUSYCNT Fehlermeldung
            If (BusyCnt > MAX_BUSYCNT) Then
                GoTo SendLoginThekla_End
            End If
            Call pause(1000)
            GoTo SendLoginThekla
        End If

        If (EnableNewInitAESError) Then
            NewInitRequired = Me.CheckTheklaNewInit(xThekla, IsAESError)
            If NewInitRequired Then
                'bei AESKey-Fehler muss der alte AES-Key entfernt werden
                NewTheklaPara = Mid(TheklaPara, 1, 14)
                TheklaPara = NewTheklaPara 'auf 14 kuerzen (ohne AES-Key)
                SendThekla_LoginCmd = True
                GoTo SendLoginThekla_End
            ElseIf (IsAESError) Then
                GoTo SendLoginThekla_End
            End If
        End If

SendLoginThekla_NewInit:
        If Not EnableNewInitOtherError Then
            GoTo SendLoginThekla_End
        End If

        s = Me.RenameIfRFOrITTNM(device.DeviceTyp.Value, "Soll der DOM NetManager neu initialisiert werden.?") & " -> OK"
        Call AddList(s, False)

        NewInitRequired = True
        TheklaPara = "" 'neuer AES-Key
        SendThekla_LoginCmd = True
        GoTo SendLoginThekla_End

SendLoginThekla_OKSend:
        '-----------------------------------------------------
        xtemp = thekla.Typ.Value + thekla.SerienNr.Value
        If (Not (xThekla = xtemp)) Then
            Call AddList(FUNCS4.Format2("Auswertefehler in den empfangenen Daten.!", xThekla), True)
            Call AddList("(OK = " + xtemp + ")", False)
            Call AddList(FUNCS4.StringS("-", 90), False)
        Else
            Call AddList("Login -> OK", False)
            Call AddList(FUNCS4.StringS("-", 90), False)
            SendThekla_LoginCmd = True
        End If

SendLoginThekla_End:
    End Function

    ''' <summary>
    ''' Ends the session with 'O_' and a one-byte save flag. CInt(True) is -1, so Math.Abs gives 1
    ''' and the flag is '01' to save and '00' otherwise. Success needs the reply to echo type,
    ''' serial and that flag.
    ''' </summary>
    Private Function SendThekla_LogoutCmd(ByVal TheklaPara As String, ByVal SaveConfig As Boolean) As Boolean
        Dim s As String
        Dim xHexBuf As String
        Dim IP_Addr As String
        Dim IP_Port As String
        Dim xThekla As String, xtemp As String

        '-----------------------------------------------------
        xThekla = ""
        Call Set_DalbeVioAES_Thekla(TheklaPara)

        s = LocalHostIP + " -> " + device.IP_Adresse + ":19000 - "
        s = s & FUNCS4.using1I("(TCP: Logout(#))", CShort(CStr(Math.Abs(CInt(SaveConfig)))))
        IP_Addr = device.IP_Adresse
        IP_Port = "19000"
        Call AddList(s)

        xHexBuf = FUNCS4.hex0(Math.Abs(CInt(SaveConfig)), 2)     '0x00-0x01 max. 1-Byte
        Call DC.dalbevio.Set_EpromAddr(1, -1)
        Call DC.dalbevio.Set_EpromHexBuf(xHexBuf)

        If Not (DC.Send_DalbeVio(IP_Addr, IP_Port, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, "O_", -1, xThekla)) Then
            If (xThekla = "") Then
                'keine Antwort vom Netmanager
            Else
                Call AddList(xThekla, True)
                Call AddList(FUNCS4.StringS("-", 90), False)
            End If
            Exit Function
        End If
        xtemp = thekla.Typ.Value + thekla.SerienNr.Value + xHexBuf
        If (Not (xThekla = xtemp)) Then
            Call AddList(FUNCS4.Format2("Auswertefehler in den empfangenen Daten.!", xThekla), True)
            Call AddList("(OK = " + xtemp + ")", False)
            Call AddList(FUNCS4.StringS("-", 90), False)
        Else
            xtemp = "Logout"
            Call AddList(xtemp + " -> OK", False)
            Call AddList(FUNCS4.StringS("-", 90), False)
            SendThekla_LogoutCmd = True
        End If
    End Function

    ''' <summary>
    ''' Switches event mode with 'B_' and a one-byte flag. RF NetManagers get a 6-byte buffer naming
    ''' the device (type, serial, flag) and answer with 22 characters that also echo the device;
    ''' others get just the flag. With DoLogInOut the command gets its own login and logout, and
    ''' that logout saves only when no error occurred.
    ''' </summary>
    Private Function SendThekla_StatusCmd(ByVal TheklaPara As String, ByVal SetActive As Boolean, ByVal DoLogInOut As Boolean) As Boolean
        Dim s As String
        Dim xHexBuf As String
        Dim IP_Addr As String
        Dim IP_Port As String
        Dim xThekla As String = "", xtemp As String
        Dim xCmd As String

        Dim flgDevAddressing As Boolean
        Dim IsError As Boolean
        Dim sTypeA As String = ""
        Dim sSerialNrA As String = ""
        Dim sTypeU As String = ""
        Dim sSerialNrU As String = ""
        Dim sDevAddTheklaPara As String = ""
        Dim x As String
        '-----------------------------------------------------
        'EventMode 1--> don't change status / Lineserver active
        'EventMode 2--> don't change status / Lineserver not active
        If DoLogInOut Then
            Call AddList(FUNCS4.StringS("-", 90), False)
            If (Not Me.SendThekla_LoginCmd(TheklaPara, False, False, flgDevAddressing)) Then
                Exit Function
            End If
            ' If that login demanded re-initialisation, the status change is abandoned and False
            ' is returned without a logout.
            If (flgDevAddressing) Then
                Exit Function
            End If
        End If

        'NetManager loggedin

        If SetActive Then
            s = "(TCP: EnableEventMode)"
        Else
            s = "(TCP: DisableEventMode)"
        End If

        Call AddList(LocalHostIP + " -> " + device.IP_Adresse + ":19000 - " + s)

        IP_Addr = device.IP_Adresse
        IP_Port = "19000"

        xCmd = "B_"
        xHexBuf = FUNCS4.hex0(Math.Abs(CInt(SetActive)), 2)     '0x00-0x01 max. 1-Byte

        If Me.RFNetManager Then
            sTypeA = device.DeviceTyp.Value
            sSerialNrA = device.DeviceSNr.Value
            sDevAddTheklaPara = sTypeA + sSerialNrA
            Call DC.dalbevio.Set_EpromAddr(6, -1)
            xCmd = sDevAddTheklaPara + xHexBuf
            Call DC.dalbevio.Set_EpromHexBuf(xCmd)
        Else
            sTypeA = "" : sSerialNrA = "" : sDevAddTheklaPara = ""
            Call DC.dalbevio.Set_EpromAddr(1, -1)
            Call DC.dalbevio.Set_EpromHexBuf(xHexBuf)
        End If

        If Not DC.Send_DalbeVio(IP_Addr, IP_Port, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, "B_", -1, xThekla) Then
            If (xThekla = "") Then
                'keine Antwort vom Netmanager
            Else
                Call AddList(xThekla, True)
                Call AddList(FUNCS4.StringS("-", 90), False)
            End If
            IsError = True
            GoTo STATUS_Event_End
        End If

        ' An RF reply of 22 characters whose first 10 match is examined further. A different
        ' device type or serial, or 'FF' in characters 21-22 (logged as the device not being set
        ' up), is reported on its own. Any other difference ends in the generic mismatch message
        ' below.
        If Me.RFNetManager Then
            xtemp = thekla.Typ.Value + thekla.SerienNr.Value + sDevAddTheklaPara + xHexBuf
            If Not (xThekla = xtemp) Then
                If (Len(xThekla) = 22) AndAlso (Mid(xThekla, 1, 10) = Mid(xtemp, 1, 10)) Then
                    sTypeU = Mid(xThekla, 11, 2)
                    sSerialNrU = Mid(xThekla, 13, 8)
                    If ((sTypeU <> sTypeA) Or (sSerialNrU <> sSerialNrA)) Then
                        x = sTypeU + "." + sSerialNrU
                        s = "Fehler: Gerätetyp/-Serien-Nr. = " & x
                        Call AddList(s, True)
                        Call AddList(FUNCS4.StringS("-", 90), False)
                        IsError = True
                        GoTo STATUS_Event_End
                    End If
                    If (Mid(xThekla, 21, 2) = "FF") Then
                        s = FUNCS4.using2S("Gerät: '#.#' ist nicht angelegt.", device.DeviceTyp.Value, device.DeviceSNr.Value)
                        Call AddList(s, DoLogInOut)
                        Call AddList(FUNCS4.StringS("-", 90), False)
                        IsError = True
                        GoTo STATUS_Event_End
                    End If
                End If
            End If
        Else
            xtemp = thekla.Typ.Value + thekla.SerienNr.Value + xHexBuf
        End If

        If (Not (xThekla = xtemp)) Then
            Call AddList(FUNCS4.Format2("Auswertefehler in den empfangenen Daten.!", xThekla), True)
            Call AddList("(OK = " + xtemp + ")", False)
            Call AddList(FUNCS4.StringS("-", 90), False)
            IsError = True
        Else
            If SetActive Then
                xtemp = "Ereignis-Modus ist eingeschaltet."
            Else
                xtemp = "Ereignis-Modus ist ausgeschaltet."
            End If
            Call AddList(xtemp + " -> OK", False)
            Call AddList(FUNCS4.StringS("-", 90), False)
        End If
STATUS_Event_End:

        If DoLogInOut Then
            If (Not Me.SendThekla_LogoutCmd(TheklaPara, Not IsError)) Then
                Exit Function
            End If
        End If
        'NetManager loggedout
        SendThekla_StatusCmd = Not IsError
    End Function

    ''' <summary>
    ''' Queries status with 'A_'; RF adds the device type and serial as a 5-byte buffer. The
    ''' 12-character reply is type+serial plus a status byte stored in device.AliveStatus: value 1
    ''' event mode, 2 device link, 4 PSrv link. A set event bit is an error when ELSLINE_ONLINE2 is
    ''' off or OnlineStatus is 0. A clear bit is an error when both are on and TheklaComServer is
    ''' off.
    ''' </summary>
    Private Function SendThekla_AliveCmd(ByVal TheklaPara As String, Optional ByVal JustConfigured As Boolean = False) As Boolean
        Dim s As String
        Dim IP_Addr As String
        Dim IP_Port As String
        Dim xThekla As String, xtemp As String
        Dim BatState As Byte
        Dim EventModeOff As Boolean
        Dim EventModeOn As Boolean
        Dim x As Boolean
        Dim s2 As String

        '-----------------------------------------------------
        xThekla = ""
        Call Set_DalbeVioAES_Thekla(TheklaPara)

        s = LocalHostIP + " -> " + device.IP_Adresse + ":19000 - "
        s = s & "(TCP: Alive)"
        IP_Addr = device.IP_Adresse
        IP_Port = "19000"
        Call AddList(s)

        If Me.RFNetManager Then
            s2 = device.DeviceTyp.Value + device.DeviceSNr.Value
            Call DC.dalbevio.Set_EpromAddr(5, -1)
            Call DC.dalbevio.Set_EpromHexBuf(s2)
        Else
            s2 = ""
        End If

        If Not (DC.Send_DalbeVio(IP_Addr, IP_Port, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, "A_", -1, xThekla)) Then
            If (xThekla = "") Then
                'keine Antwort vom Netmanager
            Else
                Call AddList(xThekla, True)
                Call AddList(FUNCS4.StringS("-", 90), False)
            End If
            Exit Function
        End If

        xtemp = thekla.Typ.Value + thekla.SerienNr.Value
        ' The reply must be exactly 12 characters starting with type+serial; the OK line shows
        ' 'XX' where the status byte goes.
        If (Not (Left(xThekla, 10) = xtemp)) Or (Not (Len(xThekla) = 12)) Then
            Call AddList(FUNCS4.Format2("Auswertefehler in den empfangenen Daten.!", xThekla), True)
            xtemp = xtemp + "XX"
            Call AddList("(OK = " + xtemp + ")", False)
            Call AddList(FUNCS4.StringS("-", 90), False)
            Exit Function
        End If

        ' Example: a status byte of 05 means event mode on, device link down and PSrv link up. In
        ' ELSLINE online mode with OnlineStatus 1 and no ComServer, this logs one device-link
        ' error and sends no status command.
        BatState = FUNCS4.valHexStrB(Mid(xThekla, 11, 2))
        device.AliveStatus = BatState
        x = Me.ELSLINE_ONLINE2

        s = ""
        If ((BatState And 1) = 1) Then
            If (Not x Or (device.OnlineStatus = 0)) Then
                s = "Fehler: "
                EventModeOff = True
            End If
            Call AddList(s + "Ereignis-Modus ist eingeschaltet.", Not (s = ""))
        Else
            If (x And Not (device.OnlineStatus = 0) And Not TheklaComServer) Then
                s = "Fehler: "
                EventModeOn = True
            End If
            Call AddList(s + "Ereignis-Modus ist ausgeschaltet.", Not (s = ""))
        End If
        If (x And Not (device.OnlineStatus = 0) And Not TheklaComServer) Then
            If ((BatState And 2) = 2) Then
                Call AddList("Verbindung mit Gerät ist ok.")
            Else
                s = "Fehler: "
                Call AddList(s + "Verbindung mit Gerät ist nicht ok.", True)
            End If
        End If
        If (x And Not (device.OnlineStatus = 0) And Not TheklaComServer) Then
            If ((BatState And 4) = 4) Then
                Call AddList(FUNCS4.using1S("Verbindung mit <#> ist ok.", "ELS4 PSRV"))
            Else
                ' JustConfigured suppresses only the PSrv-link error line; NetManagerConfig sets
                ' it for the alive query that follows first-time setup.
                If Not JustConfigured Then
                    s = "Fehler: "
                    Call AddList(s + FUNCS4.using1S("Verbindung mit <#> ist nicht ok.", "ELS4 PSRV"), True)
                End If
            End If
        End If
        ' After this separator, a wrong event mode is corrected with SendThekla_StatusCmd, which
        ' does its own login and logout. A failed correction makes the alive query return False
        ' even though the query itself succeeded.
        Call AddList(FUNCS4.StringS("-", 90), False)

        'Auswertung:
        If EventModeOff AndAlso Not (Me.SendThekla_StatusCmd(TheklaPara, False, True)) Then
            Exit Function
        End If
        If EventModeOn AndAlso Not (Me.SendThekla_StatusCmd(TheklaPara, True, True)) Then
            Exit Function
        End If
        SendThekla_AliveCmd = True
    End Function

    ''' <summary>
    ''' Installs a new key with 'K_' and a 16-byte buffer. The key comes from AES.get_TheklaKey,
    ''' called with the NetManager type and serial for ComServer setups and with a fixed string
    ''' otherwise. The reply must echo type, serial and key. WriteThekla_TypSNrVer then stores the
    ''' key in device.TheklaPara after AES.Encrypt4_32.
    ''' </summary>
    Private Function SendThekla_SetAESKeyCmd(ByVal TheklaPara As String) As Boolean
        Dim s As String
        Dim IP_Addr As String
        Dim IP_Port As String
        Dim xThekla As String, xtemp As String
        Dim ProAESKey32 As String
        Dim sProAESKey32 As String

        '-----------------------------------------------------
        xThekla = ""
        Call Set_DalbeVioAES_Thekla(TheklaPara)

        If (Me.TheklaComServer) Then
            Dim ComServer_AESKeyPara As String
            ComServer_AESKeyPara = thekla.Typ.Value & thekla.SerienNr.Value
            ProAESKey32 = Me.AES.get_TheklaKey(True, True, ComServer_AESKeyPara)
        Else
            ProAESKey32 = Me.AES.get_TheklaKey(True, False, "..........")
        End If

        s = LocalHostIP & " -> " & device.IP_Adresse & ":19000 - "
        s = s & "(TCP: Set NetManager AES key)"
        IP_Addr = device.IP_Adresse
        IP_Port = "19000"
        Call AddList(s)

        Call DC.dalbevio.Set_EpromAddr(16, -1)
        Call DC.dalbevio.Set_EpromHexBuf(ProAESKey32)
        If Not (DC.Send_DalbeVio(IP_Addr, IP_Port, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, "K_", -1, xThekla)) Then
            If (xThekla = "") Then
                'keine Antwort vom Netmanager
            Else
                Call AddList(xThekla, True)
                Call AddList(FUNCS4.StringS("-", 90), False)
            End If
            Exit Function
        End If

        xtemp = thekla.Typ.Value & thekla.SerienNr.Value & ProAESKey32
        If (Not (xThekla = xtemp)) Then
            Call AddList(FUNCS4.Format2("Auswertefehler in den empfangenen Daten.!", xThekla), True)
            Call AddList(FUNCS4.StringS("-", 90), False)
            Exit Function
        End If

        sProAESKey32 = "NetManager AES key"
        Call AddList(sProAESKey32 & " -> OK", False)
        Call AddList(FUNCS4.StringS("-", 90), False)

        If Me.WriteThekla_TypSNrVer(ProAESKey32) = False Then
            Exit Function
        End If

        SendThekla_SetAESKeyCmd = True
    End Function

    ''' <summary>
    ''' Writes the PSrv port and address with 'Q_'. The byte count is 2 for the port plus half the
    ''' hex address length, so an 8-character ipHex8 gives 6 bytes for the 12 hex characters of
    ''' portHex4+ipHex8. The reply must echo type, serial and that buffer. LineData supplies the
    ''' values, so Set_PSrvData must have run first.
    ''' </summary>
    Private Function SendThekla_SetPSrvIPParaCmd(ByVal TheklaPara As String) As Boolean
        '--------------------------------------------------------------------------------------
        Dim s As String
        Dim IP_Addr As String
        Dim IP_Port As String
        Dim xThekla As String, xtemp As String

        '-----------------------------------------------------

        xThekla = ""
        Call Set_DalbeVioAES_Thekla(TheklaPara)

        s = LocalHostIP + " -> " + device.IP_Adresse + ":19000 - "
        s = s & FUNCS4.using1S("(TCP: Set <#> IP data)", "ELS4 PSRV")
        IP_Addr = device.IP_Adresse
        IP_Port = "19000"
        Call AddList(s)

        Call DC.dalbevio.Set_EpromAddr(2 + Len(LineData.ipHex8) \ 2, -1)
        Call DC.dalbevio.Set_EpromHexBuf(LineData.portHex4 + LineData.ipHex8)

        If Not DC.Send_DalbeVio(IP_Addr, IP_Port, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, "Q_", -1, xThekla) Then
            If (xThekla = "") Then
                'keine Antwort vom Netmanager
            Else
                Call AddList(xThekla, True)
                Call AddList(FUNCS4.StringS("-", 90), False)
            End If
            Exit Function
        End If

        xtemp = thekla.Typ.Value + thekla.SerienNr.Value + LineData.portHex4 + LineData.ipHex8
        If (Not (xThekla = xtemp)) Then
            Call AddList(FUNCS4.Format2("Auswertefehler in den empfangenen Daten.!", xThekla), True)
            Call AddList("(OK = " + xtemp + ")", False)
            Call AddList(FUNCS4.StringS("-", 90), False)
            Exit Function
        End If

        xtemp = FUNCS4.using1S("IP-Adresse=#", LineData.ip) + " / " + FUNCS4.using1I("Port=#", LineData.port)
        Call AddList(xtemp + " -> OK", False)
        Call AddList(FUNCS4.StringS("-", 90), False)
        SendThekla_SetPSrvIPParaCmd = True
    End Function

    ''' <summary>
    ''' Writes the device identity and serial parameters with 'S_': device type (2), serial (8),
    ''' discovery type (2) and RS232 parameter (2), i.e. 14 hex characters sent as 7 bytes.
    ''' ComServer setups send FF and FFFFFFFF instead of the configured device. The reply must echo
    ''' type, serial and the whole buffer.
    ''' </summary>
    Private Function SendThekla_SetDeviceCmd(ByVal TheklaPara As String) As Boolean
        '--------------------------------------------------------------------------------------
        Dim xThekla As String, str2 As String
        Dim sDeviceTyp As String, sDeviceSNr As String
        Dim str_DlgTypeDiscovery As String = ""
        Dim str_RS232Para As String = ""
        Dim s As String
        Dim IP_Addr As String
        Dim IP_Port As String
        Dim xtemp As String
        Dim xThekla2 As String

        '-----------------------------------------------------

        xThekla = ""

        Call Set_DalbeVioAES_Thekla(TheklaPara)

        s = LocalHostIP + " -> " + device.IP_Adresse + ":19000 - "
        s = s & "(TCP: Set device data)"
        IP_Addr = device.IP_Adresse
        IP_Port = "19000"
        Call AddList(s)

        Call Get_DlgTypAndRS232Para(device.DeviceTyp.Value, str_DlgTypeDiscovery, str_RS232Para)
        If Me.TheklaComServer Then
            sDeviceTyp = "FF"
            sDeviceSNr = "FFFFFFFF"
        Else
            sDeviceTyp = device.DeviceTyp.Value
            sDeviceSNr = device.DeviceSNr.Value
        End If

        str2 = sDeviceTyp + sDeviceSNr
        xtemp = str2 + str_DlgTypeDiscovery + str_RS232Para
        Call DC.dalbevio.Set_EpromAddr(Len(xtemp) \ 2, -1)
        Call DC.dalbevio.Set_EpromHexBuf(xtemp)

        If Not (DC.Send_DalbeVio(IP_Addr, IP_Port, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, "S_", -1, xThekla)) Then
            If (xThekla = "") Then
                'keine Antwort vom Netmanager
            Else
                Call AddList(xThekla, True)
                Call AddList(FUNCS4.StringS("-", 90), False)
            End If
            Exit Function
        End If

        xThekla2 = thekla.Typ.Value + thekla.SerienNr.Value + xtemp
        If (Not (xThekla = xThekla2)) Then
            Call AddList(FUNCS4.Format2("Auswertefehler in den empfangenen Daten.!", xThekla), True)
            Call AddList("(OK = " + xThekla2 + ")", False)
            Call AddList(FUNCS4.StringS("-", 90), False)
            Exit Function
        End If
        Call AddList("Gerätetyp/-Serien-Nr./RS232-Konfiguration -> OK", False)
        Call AddList(FUNCS4.StringS("-", 90), False)

        SendThekla_SetDeviceCmd = True
    End Function

    ''' <summary>
    ''' Writes the NetManager's own address, mask and gateway with 'T_'. The byte count is half the
    ''' hex length, 12 for three 8-character values. The arguments are sent, and NetManagerConfig
    ''' passes the device fields.
    ''' </summary>
    Private Function SendThekla_SetIPParaCmd(ByVal TheklaPara As String, ByVal xIPAddr As String, ByVal xIPMask As String, ByVal xIPGate As String) As Boolean
        '--------------------------------------------------------------------------------------
        Dim s As String
        Dim xHexBuf As String
        Dim IP_Addr As String
        Dim IP_Port As String
        Dim xThekla As String, xtemp As String

        '-----------------------------------------------------

        xThekla = ""
        Call Set_DalbeVioAES_Thekla(TheklaPara)

        s = LocalHostIP + " -> " + device.IP_Adresse + ":19000 - "
        s = s & "(TCP: Set NetManager IP data)"
        IP_Addr = device.IP_Adresse
        IP_Port = "19000"
        Call AddList(s)

        xHexBuf = Me.IPF.IpToString4Hex(xIPAddr) + Me.IPF.IpToString4Hex(xIPMask) + Me.IPF.IpToString4Hex(xIPGate)
        Call DC.dalbevio.Set_EpromAddr(Len(xHexBuf) \ 2, -1)
        Call DC.dalbevio.Set_EpromHexBuf(xHexBuf)

        If Not (DC.Send_DalbeVio(IP_Addr, IP_Port, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, "T_", -1, xThekla)) Then
            If (xThekla = "") Then
                'keine Antwort vom Netmanager
            Else
                Call AddList(xThekla, True)
                Call AddList(FUNCS4.StringS("-", 90), False)
            End If
            Exit Function
        End If
        xtemp = thekla.Typ.Value + thekla.SerienNr.Value + xHexBuf
        If (Not (xThekla = xtemp)) Then
            Call AddList(FUNCS4.Format2("Auswertefehler in den empfangenen Daten.!", xThekla), True)
            Call AddList("(OK = " + xtemp + ")", False)
            Call AddList(FUNCS4.StringS("-", 90), False)
            Exit Function
        End If

        Dim xStr1 As String
        Dim xStr2 As String
        Dim xStr3 As String
        xStr1 = FUNCS4.using1S("IP-Adresse=#", xIPAddr)
        xStr2 = "Subnet Mask=" & xIPMask
        xStr3 = "Standard-Gateway=" & xIPGate
        xtemp = xStr1 & " / " & xStr2 & " / " & xStr3 & " -> OK"
        Call AddList(xtemp, False)
        Call AddList(FUNCS4.StringS("-", 90), False)
        SendThekla_SetIPParaCmd = True
    End Function

    ''' <summary>
    ''' Uploads DbServerNames with '1_' as hex text from StringToHex2x, with a byte count of half
    ''' its length. It returns True without sending when the NetManager is not ITT or when no names
    ''' were set through Set_DbServerNames.
    ''' </summary>
    Private Function SendThekla_SetDbServerNames(ByVal TheklaPara As String) As Boolean
        Dim xTemp1 As String
        Dim xTemp2 As String
        Dim x As String
        Dim xThekla As String
        Dim IP_Addr As String
        Dim IP_Port As String
        Dim s As String

        If Not Me.ITTNetManager Then
            SendThekla_SetDbServerNames = True
            Exit Function
        End If
        xTemp1 = Me.DbServerNames
        If (xTemp1 = "") Then
            SendThekla_SetDbServerNames = True
            Exit Function
        End If

        xTemp2 = FUNCS4.StringToHex2x(xTemp1, False)
        '-----------------------------------------------------

        xThekla = ""
        Call Set_DalbeVioAES_Thekla(TheklaPara)

        s = LocalHostIP + " -> " + device.IP_Adresse + ":19000 - "
        s = s & "(TCP: Set ITT NetManager server names)"
        IP_Addr = device.IP_Adresse
        IP_Port = "19000"
        Call AddList(s)

        Call DC.dalbevio.Set_EpromAddr(Len(xTemp2) \ 2, -1)
        Call DC.dalbevio.Set_EpromHexBuf(xTemp2)

        If Not (DC.Send_DalbeVio(IP_Addr, IP_Port, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, "1_", -1, xThekla)) Then
            If (xThekla = "") Then
                'keine Antwort vom Netmanager
            Else
                Call AddList(xThekla, True)
                Call AddList(FUNCS4.StringS("-", 90), False)
            End If
            Exit Function
        End If

        x = thekla.Typ.Value + thekla.SerienNr.Value + xTemp2
        If (Not (xThekla = x)) Then
            Call AddList(FUNCS4.Format2("Auswertefehler in den empfangenen Daten.!", xThekla), True)
            Call AddList("(OK = " + x + ")", False)
            Call AddList(FUNCS4.StringS("-", 90), False)
            Exit Function
        End If
        x = "Database server names = " + xTemp1
        Call AddList(x + " -> OK", False)
        Call AddList(FUNCS4.StringS("-", 90), False)

        SendThekla_SetDbServerNames = True
    End Function

    ''' <summary>
    ''' Writes PushPara18 with 'L_', 9 bytes for its 18 hex characters, so ReadInifilePushPara must
    ''' have filled it first. The OK line puts the dots back in the 4.4.4.4.2 grouping, read from
    ''' the reply.
    ''' </summary>
    Private Function SendThekla_SetPushParaCmd(ByVal TheklaPara As String) As Boolean
        '--------------------------------------------------------------------------------------
        Dim s As String
        Dim IP_Addr As String
        Dim IP_Port As String
        Dim xThekla As String, xtemp As String

        xThekla = ""
        Call Set_DalbeVioAES_Thekla(TheklaPara)

        s = LocalHostIP + " -> " + device.IP_Adresse + ":19000 - "
        s = s & "(TCP: Set NetManager push parameter)"
        IP_Addr = device.IP_Adresse
        IP_Port = "19000"
        Call AddList(s)

        Call DC.dalbevio.Set_EpromAddr(Len(PushPara18) \ 2, -1)
        Call DC.dalbevio.Set_EpromHexBuf(PushPara18)

        If Not (DC.Send_DalbeVio(IP_Addr, IP_Port, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, "L_", -1, xThekla)) Then
            If (xThekla = "") Then
                'keine Antwort vom Netmanager
            Else
                Call AddList(xThekla, True)
                Call AddList(FUNCS4.StringS("-", 90), False)
            End If
            Exit Function
        End If

        xtemp = thekla.Typ.Value + thekla.SerienNr.Value + PushPara18
        If (Not (xThekla = xtemp)) Then
            Call AddList(FUNCS4.Format2("Auswertefehler in den empfangenen Daten.!", xThekla), True)
            Call AddList("(OK = " + xtemp + ")", False)
            Call AddList(FUNCS4.StringS("-", 90), False)
            Exit Function
        End If

        xtemp = "Parameter=" & Mid(xThekla, 11, 4) & "." & Mid(xThekla, 15, 4) & "." & Mid(xThekla, 19, 4) & "." & Mid(xThekla, 23, 4) & "." & Mid(xThekla, 27, 2)
        Call AddList(xtemp + " -> OK", False)
        Call AddList(FUNCS4.StringS("-", 90), False)
        SendThekla_SetPushParaCmd = True
    End Function

    ''' <summary>
    ''' Reads device data with 'G_' and compares it with the expected type, serial, discovery type
    ''' and RS232 parameter. The reply has 24 characters: a 10-character prefix plus 14. A
    ''' well-formed reply that differs in identity or in the RS232 part sets NewDataRequired, adds a
    ''' change line to ConfigMsg and returns True. Any other mismatch is logged as a parse error and
    ''' returns False.
    ''' </summary>
    Private Function SendThekla_GetDeviceCmd(ByVal TheklaPara As String, ByRef NewDataRequired As Boolean, ByRef ConfigMsg As String) As Boolean
        Dim s As String
        Dim IP_Addr As String
        Dim IP_Port As String
        Dim xThekla As String, xtemp As String
        Dim str_RS232Para As String = ""
        Dim str_DlgTypeDiscovery As String
        Dim str_DlgTypSNr As String
        Dim sSerialNrH As String
        Dim sDeviceTyp As String
        Dim sDeviceSNr As String
        Dim sSerialNr As String

        '-----------------------------------------------------
        xThekla = "" : str_DlgTypeDiscovery = ""
        Call Set_DalbeVioAES_Thekla(TheklaPara)

        s = LocalHostIP + " -> " + device.IP_Adresse + ":19000 - "
        s = s & "(TCP: Get device data)"
        IP_Addr = device.IP_Adresse
        IP_Port = "19000"
        Call AddList(s)

        If Not (DC.Send_DalbeVio(IP_Addr, IP_Port, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, "G_", -1, xThekla)) Then
            If (xThekla = "") Then
                'keine Antwort vom Netmanager
            Else
                Call AddList(xThekla, True)
                Call AddList(FUNCS4.StringS("-", 90), False)
            End If
            Exit Function
        End If

        Call Get_DlgTypAndRS232Para(device.DeviceTyp.Value, str_DlgTypeDiscovery, str_RS232Para)
        If Me.TheklaComServer Then
            sDeviceTyp = "FF"
            sDeviceSNr = "FFFFFFFF"
        Else
            sDeviceTyp = device.DeviceTyp.Value
            sDeviceSNr = device.DeviceSNr.Value
        End If
        str_DlgTypSNr = sDeviceTyp + sDeviceSNr
        Dim sSNrH As String
        Dim sTypH As String
        xtemp = thekla.Typ.Value + thekla.SerienNr.Value + str_DlgTypSNr + str_DlgTypeDiscovery + str_RS232Para
        If (Not (xThekla = xtemp)) Then
            If (Len(xThekla) = 24) AndAlso (Mid(xThekla, 1, 10) = Mid(xtemp, 1, 10)) Then
                sTypH = Mid(xThekla, 11, 2)
                sSNrH = Mid(xThekla, 13, 8)
                If ((sTypH <> sDeviceTyp) Or (sSNrH <> sDeviceSNr)) Then
                    sSerialNr = sTypH + "." + sSNrH
                    sSerialNrH = sDeviceTyp + "." + sDeviceSNr
                    s = "Gerätetyp/-Serien-Nr.: " & sSerialNr & " -> " & sSerialNrH
                    Call AddList(s, False)
                    ConfigMsg = FUNCS4.AddByVbCrLf(ConfigMsg, s)
                    NewDataRequired = True
                    SendThekla_GetDeviceCmd = True
                    GoTo SendThekla_GetDeviceCmd_End
                ElseIf (Mid(xThekla, 21, 2) <> str_DlgTypeDiscovery) Or (Mid(xThekla, 23, 2) <> str_RS232Para) Then
                    sSerialNr = Mid(xThekla, 21, 4) : sSerialNrH = str_DlgTypeDiscovery + str_RS232Para
                    s = "RS232-Konfiguration: " & sSerialNr & " -> " & sSerialNrH
                    Call AddList(s, False)
                    ConfigMsg = FUNCS4.AddByVbCrLf(ConfigMsg, s)
                    NewDataRequired = True
                    SendThekla_GetDeviceCmd = True
                    GoTo SendThekla_GetDeviceCmd_End
                End If
            End If
            Call AddList(FUNCS4.Format2("Auswertefehler in den empfangenen Daten.!", xThekla), True)
            Call AddList("(OK = " + xtemp + ")", False)
            Call AddList(FUNCS4.StringS("-", 90), False)
        Else
            xtemp = ">>>>: " & sDeviceTyp & "." & sDeviceSNr & " (" & str_DlgTypeDiscovery & str_RS232Para & ")"
            Call AddList(xtemp, False)
            xtemp = "Gerätetyp/-Serien-Nr./RS232-Konfiguration -> OK"
            Call AddList(xtemp, False)
            xtemp = FUNCS4.StringS("-", 90)
            Call AddList(xtemp, False)
            SendThekla_GetDeviceCmd = True
        End If
SendThekla_GetDeviceCmd_End:
    End Function

    ''' <summary>
    ''' Reads the NetManager's IP data with 'H_': 34 characters of prefix plus address, mask and
    ''' gateway, 8 hex digits each. Only mask and gateway can trigger an update. Characters 1-18
    ''' (prefix and address) are compared as a whole, so a differing address falls through to the
    ''' parse-error path.
    ''' </summary>
    Private Function SendThekla_GetIPParaCmd(ByVal TheklaPara As String, ByRef NewDataRequired As Boolean, ByRef ConfigMsg As String) As Boolean
        Dim s As String
        Dim IP_Addr As String
        Dim IP_Port As String
        Dim xThekla As String, xtemp As String
        Dim sIPMask As String
        Dim sGateway As String
        Dim x As Integer

        xThekla = ""
        Call Set_DalbeVioAES_Thekla(TheklaPara)

        s = LocalHostIP + " -> " + device.IP_Adresse + ":19000 - "
        s = s & "(TCP: Get NetManager IP data)"
        IP_Addr = device.IP_Adresse
        IP_Port = "19000"
        Call AddList(s)

        If Not (DC.Send_DalbeVio(IP_Addr, IP_Port, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, "H_", -1, xThekla)) Then
            If (xThekla = "") Then
                'keine Antwort vom Netmanager
            Else
                Call AddList(xThekla, True)
                Call AddList(FUNCS4.StringS("-", 90), False)
            End If
            Exit Function
        End If

        xtemp = thekla.Typ.Value + thekla.SerienNr.Value
        xtemp = xtemp + Me.IPF.IpToString4Hex(device.IP_Adresse)
        xtemp = xtemp + Me.IPF.IpToString4Hex(device.IP_SubnetMask)
        xtemp = xtemp + Me.IPF.IpToString4Hex(device.IP_Gateway)
        If (Not (xThekla = xtemp)) Then
            If (Len(xThekla) = 34) AndAlso (Mid(xThekla, 1, 18) = Mid(xtemp, 1, 18)) Then
                sIPMask = Mid(xThekla, 19, 8)
                x = FUNCS4.valHexStrI(sIPMask)
                sIPMask = Me.IPF.LongToIP(x)
                If sIPMask <> device.IP_SubnetMask Then
                    s = "Subnet Mask: " & sIPMask & " -> " & device.IP_SubnetMask
                    Call AddList(s, False)
                    ConfigMsg = FUNCS4.AddByVbCrLf(ConfigMsg, s)
                    NewDataRequired = True
                End If
                sGateway = Mid(xThekla, 27, 8)
                x = FUNCS4.valHexStrI(sGateway)
                sGateway = Me.IPF.LongToIP(x)
                If sGateway <> device.IP_Gateway Then
                    s = "Standard-Gateway: " & sGateway & " -> " & device.IP_Gateway
                    Call AddList(s, False)
                    ConfigMsg = FUNCS4.AddByVbCrLf(ConfigMsg, s)
                    NewDataRequired = True
                End If
                ' If the reply differs but mask and gateway decode to the configured values, no
                ' update is flagged and the reply is reported as a parse error.
                If NewDataRequired Then
                    SendThekla_GetIPParaCmd = True
                    GoTo SendThekla_GetIPParaCmd_End
                End If
            End If
            Call AddList(FUNCS4.Format2("Auswertefehler in den empfangenen Daten.!", xThekla), True)
            Call AddList("(OK = " + xtemp + ")", False)
            Call AddList(FUNCS4.StringS("-", 90), False)
        Else
            xtemp = ">>>>: " + device.IP_Adresse + ", " + device.IP_SubnetMask + ", " + device.IP_Gateway
            Call AddList(xtemp, False)
            xtemp = "IP-Adresse, Subnet Mask, Standard-Gateway -> OK"
            Call AddList(xtemp, False)
            xtemp = FUNCS4.StringS("-", 90)
            Call AddList(xtemp, False)
            SendThekla_GetIPParaCmd = True
        End If
SendThekla_GetIPParaCmd_End:
    End Function

    Private Function SendThekla_GetPSrvIPParaCmd(ByVal TheklaPara As String, ByRef NewDataRequired As Boolean, ByRef ConfigMsg As String) As Boolean
        Dim s As String
        Dim IP_Addr As String
        Dim IP_Port As String
        Dim xThekla As String, xtemp As String

        Dim sIPAddr As String
        Dim sPort As String
        Dim xPort As Integer
        Dim x As Integer

        'bei ELSLINE: ELS4_PSrv nicht manuell enablen
        If (device.LineNr = 0) AndAlso Me.ELSLINE_ONLINE2 AndAlso Not Me.TheklaComServer Then
            SendThekla_GetPSrvIPParaCmd = True
            GoTo SendThekla_GetPSrvIPParaCmd_End
        End If

        xThekla = ""
        Call Set_DalbeVioAES_Thekla(TheklaPara)

        s = LocalHostIP + " -> " + device.IP_Adresse + ":19000 - "
        s = s & FUNCS4.using1S("(TCP: Get <#> IP data)", "ELS4 PSRV")
        IP_Addr = device.IP_Adresse
        IP_Port = "19000"
        Call AddList(s)

        If Not (DC.Send_DalbeVio(IP_Addr, IP_Port, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, "R_", -1, xThekla)) Then
            If (xThekla = "") Then
                'keine Antwort vom Netmanager
            Else
                Call AddList(xThekla, True)
                Call AddList(FUNCS4.StringS("-", 90), False)
            End If
            Exit Function
        End If

        xtemp = thekla.Typ.Value + thekla.SerienNr.Value
        xtemp = xtemp + LineData.portHex4 + LineData.ipHex8
        If (Not (xThekla = xtemp)) Then
            If (Len(xThekla) >= 22) AndAlso (Mid(xThekla, 1, 10) = Mid(xtemp, 1, 10)) Then
                sPort = Mid(xThekla, 11, 4)
                xPort = FUNCS4.valHexStrI(sPort)
                sIPAddr = Mid(xThekla, 15, 8)
                x = FUNCS4.valHexStrI(sIPAddr)
                sIPAddr = Me.IPF.LongToIP(x)

                ' A difference in either port or address flags an update; a differing reply whose
                ' values decode equal ends in the parse-error message.
                If ((xPort <> LineData.port) Or (sIPAddr <> LineData.ip)) Then
                    s = "ELS4 PSRV - " + "IP-Adresse:Port: " + sIPAddr + ":" + CStr(xPort) + " -> "
                    s = s + LineData.ip + ":" + CStr(LineData.port)
                    Call AddList(s, False)
                    ConfigMsg = FUNCS4.AddByVbCrLf(ConfigMsg, s)
                    NewDataRequired = True
                    SendThekla_GetPSrvIPParaCmd = True
                    GoTo SendThekla_GetPSrvIPParaCmd_End
                End If
            End If
            Call AddList(FUNCS4.Format2("Auswertefehler in den empfangenen Daten.!", xThekla), True)
            Call AddList("(OK = " + xtemp + ")", False)
            Call AddList(FUNCS4.StringS("-", 90), False)
        Else
            xtemp = ">>>>: " + LineData.ip + ":" + CStr(LineData.port)
            Call AddList(xtemp, False)
            xtemp = "IP-Adresse, Port -> OK"
            Call AddList(xtemp, False)
            xtemp = FUNCS4.StringS("-", 90)
            Call AddList(xtemp, False)
            SendThekla_GetPSrvIPParaCmd = True
        End If
SendThekla_GetPSrvIPParaCmd_End:
    End Function

    ''' <summary>
    ''' Reads NetManagerPushPara from the Settings section and returns False only when the key is
    ''' missing (default '@'). A present value is accepted only as five dot-separated hex groups of
    ''' 4, 4, 4, 4 and 2 digits. For example, '0001.0002.0003.0004.05' becomes '000100020003000405'.
    ''' A malformed value leaves PushPara18 empty but still returns True.
    ''' </summary>
    Private Function ReadInifilePushPara() As Boolean
        Dim a() As String
        Dim n As Integer
        Dim xOK As Boolean

        PushPara18 = FUNCS4.SearchIniString(ELS4_Inifile, "Settings", "NetManagerPushPara", "@")
        If PushPara18 = "@" Then
            PushPara18 = ""
        Else
            a = Split(PushPara18, ".", -1, vbTextCompare)
            xOK = (UBound(a) = 4)
            If xOK Then
                For n = 0 To 4
                    If xOK Then
                        If n = 4 Then
                            xOK = (Len(a(n)) = 2)
                        Else
                            xOK = (Len(a(n)) = 4)
                        End If
                    End If
                    ' The '&H' prefix makes IsNumeric test the group as a hex literal, so
                    ' decimal-only checking would not reject letters A-F.
                    If xOK Then xOK = IsNumeric("&H" + a(n))
                Next
            End If
            PushPara18 = ""
            If xOK Then
                For n = 0 To 4
                    PushPara18 = PushPara18 + a(n)
                Next
            End If
            ReadInifilePushPara = True
        End If
    End Function

    ''' <summary>
    ''' Reads push parameters with 'J_', but only when the ini key exists; otherwise it returns True
    ''' without sending. The reply must have 28 characters: a 10-character prefix plus 18 parameter
    ''' digits. With a valid PushPara18, a difference sets NewDataRequired. With an empty PushPara18
    ''' (malformed ini value), the unit's value is only logged.
    ''' </summary>
    Private Function SendThekla_GetPushParaCmd(ByVal TheklaPara As String, ByRef NewDataRequired As Boolean, ByRef ConfigMsg As String) As Boolean
        Dim s As String
        Dim IP_Addr As String
        Dim IP_Port As String
        Dim xThekla As String, xtemp As String
        Dim x As Boolean

        'die Push-Parameter werden aus dem Inifile gelesen
        x = Me.ReadInifilePushPara()
        If Not x Then SendThekla_GetPushParaCmd = True : Exit Function

        xThekla = ""
        Call Set_DalbeVioAES_Thekla(TheklaPara)

        s = LocalHostIP + " -> " + device.IP_Adresse + ":19000 - "
        s = s & "(TCP: Get NetManager push parameter)"
        IP_Addr = device.IP_Adresse
        IP_Port = "19000"
        Call AddList(s)

        If Not (DC.Send_DalbeVio(IP_Addr, IP_Port, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, "J_", -1, xThekla)) Then
            If (xThekla = "") Then
                'keine Antwort vom Netmanager
            Else
                Call AddList(xThekla, True)
                Call AddList(FUNCS4.StringS("-", 90), False)
            End If
            Exit Function
        End If

        xtemp = thekla.Typ.Value + thekla.SerienNr.Value
        If (Not (Left(xThekla, 10) = xtemp)) Or (Not (Len(xThekla) = 28)) Then
            Call AddList(FUNCS4.Format2("Auswertefehler in den empfangenen Daten.!", xThekla), True)
            Call AddList(FUNCS4.StringS("-", 90), False)
            Exit Function
        End If

        If (Not (PushPara18 = "")) Then
            If Not (Mid(xThekla, 11) = PushPara18) Then
                s = "Parameter: " & Mid(xThekla, 11) & " -> " & PushPara18
                Call AddList(s, False)
                ConfigMsg = FUNCS4.AddByVbCrLf(ConfigMsg, s)
                NewDataRequired = True
                SendThekla_GetPushParaCmd = True
                GoTo SendThekla_GetPushParaCmd_End
            End If
        End If

        xtemp = Mid(xThekla, 11, 4) & "." & Mid(xThekla, 15, 4)
        xtemp = xtemp & "." & Mid(xThekla, 19, 4) & "." & Mid(xThekla, 23, 4)
        xtemp = xtemp & "." & Mid(xThekla, 27, 2)
        s = ">>>>: " & xtemp
        Call AddList(s, False)
        If x Then
            xtemp = "Parameter"
            s = xtemp + " -> OK"
            Call AddList(s, False)
        End If
        s = FUNCS4.StringS("-", 90)
        Call AddList(s, False)
        SendThekla_GetPushParaCmd = True

SendThekla_GetPushParaCmd_End:
        Exit Function
    End Function

    ''' <summary>
    ''' Asks with 'W_' for the Protector key of the configured device, sending a 5-byte type+serial
    ''' buffer. The 44-character reply holds the prefix, a 2-digit speed value that must be a power
    ''' of two from 1 to 128, and the key from character 13. A speed field of FF is reported as a
    ''' device that is not set up.
    ''' </summary>
    Private Function SendThekla_GetProAESKeyCmd(ByVal TheklaPara As String, ByRef CommitRequired As Boolean, ByRef ConfigMsg As String) As Boolean
        Dim s As String
        Dim IP_Addr As String
        Dim IP_Port As String
        Dim xThekla As String
        Dim ProAESKey32 As String
        Dim WrongData As Boolean
        Dim device_Speed As Integer
        '-----------------------------------------------------
        xThekla = ""
        Call Set_DalbeVioAES_Thekla(TheklaPara)

        s = LocalHostIP + " -> " + device.IP_Adresse + ":19000 - "
        s = s & "(TCP: Get Protector AES key)"
        IP_Addr = device.IP_Adresse
        IP_Port = "19000"
        Call AddList(s)

        Dim x1 As String = device.DeviceTyp.Value + device.DeviceSNr.Value
        Call DC.dalbevio.Set_EpromAddr(5, -1)
        Call DC.dalbevio.Set_EpromHexBuf(x1)
        If Not (DC.Send_DalbeVio(IP_Addr, IP_Port, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, "W_", -1, xThekla)) Then
            If (xThekla = "") Then
                'keine Antwort vom Netmanager
            Else
                Call AddList(xThekla, True)
                Call AddList(FUNCS4.StringS("-", 90), False)
            End If
            Exit Function
        End If

        If (Left(xThekla, 12) = (thekla.Typ.Value + thekla.SerienNr.Value + "FF")) And (Len(xThekla) = 44) Then
            s = FUNCS4.using2S("Gerät: '#.#' ist nicht angelegt.", device.DeviceTyp.Value, device.DeviceSNr.Value)
            Call AddList(s, True)
            Call AddList(FUNCS4.StringS("-", 90), False)
            GoTo SendThekla_GetProAESKeyCmd_End
        End If

        WrongData = False
        device_Speed = FUNCS4.valHexStrI(Mid(xThekla, 11, 2))
        Select Case device_Speed
            Case 1, 2, 4, 8, 16, 32, 64, 128
            Case Else
                WrongData = True
        End Select

        x1 = thekla.Typ.Value + thekla.SerienNr.Value
        If (Not (Left(xThekla, 10) = x1)) Or WrongData Or (Not (Len(xThekla) = 44)) Then
            Call AddList(FUNCS4.Format2("Auswertefehler in den empfangenen Daten.!", xThekla), True)
            Call AddList(FUNCS4.StringS("-", 90), False)
            GoTo SendThekla_GetProAESKeyCmd_End
        End If

        x1 = Mid(xThekla, 13)
        ' The received key goes through AES.Encrypt4_32 with AES.ELS2Key before comparison, so
        ' device.ProAESKey32 holds that form. A difference replaces it and sets CommitRequired,
        ' which NetManagerConfig counts as a change. Log lines show only dots, never key
        ' characters. A change line goes to ConfigMsg only when a previous key existed and
        ' TheklaPara is already 46 characters.
        ProAESKey32 = Me.AES.Encrypt4_32(x1, Me.AES.ELS2Key)
        If Not (ProAESKey32 = device.ProAESKey32) Then
            If (Len(TheklaPara) = 46) Then
                If (device.ProAESKey32 = "") Then
                    s = "Protector AES key: " & FUNCS4.StringS(".", 16)
                    Call AddList(s, False)
                Else
                    s = "Protector AES key: " & FUNCS4.StringS(".", 16) & " -> " & FUNCS4.StringS(".", 16)
                    Call AddList(s, False)
                    ConfigMsg = FUNCS4.AddByVbCrLf(ConfigMsg, s)
                End If
            End If
            device.ProAESKey32 = ProAESKey32
            CommitRequired = True
        End If

        If (Len(TheklaPara) = 46) Then
            If CommitRequired = False Then
                x1 = FUNCS4.StringS(".", 16)
                s = ">>>>: " + x1
                Call AddList(s, False)
            End If
        End If
        x1 = "Protector AES key"
        Call AddList(x1 + " -> OK", False)
        s = FUNCS4.StringS("-", 90)
        Call AddList(s, False)
        SendThekla_GetProAESKeyCmd = True

SendThekla_GetProAESKeyCmd_End:
        Exit Function

    End Function

    ''' <summary>
    ''' ITT-only identity query with '0_'. Where thekla is blank it uses the defaults CF, FFFFFFFF
    ''' and 0000, and it names the configured device. The reply holds type (1-2), serial (3-10),
    ''' version (11-14), mask (15-22), gateway (23-30) and a hex-encoded label from 31. Unlike the
    ''' Get helpers, a differing mask or gateway is copied into device, not pushed to the unit.
    ''' </summary>
    Private Function SendDOMITT_GetSerialNrCmd(ByRef TheklaPara As String) As Boolean
        Dim s As String
        Dim IP_Addr As String
        Dim IP_Port As String
        Dim xThekla As String
        Dim sTyp As String
        Dim sSerial As String
        Dim sVersion As String
        Dim sTheklaPara As String
        '-----------------------------------------------------
        Dim s2 As String
        Dim s3 As String
        Dim x As Integer
        Dim CommitRequired As Boolean = False
        Dim TypOK As Boolean = False

        If Trim(thekla.Typ.Value) = "" Then
            sTyp = "CF"
        Else
            sTyp = thekla.Typ.Value
        End If
        If Trim(thekla.SerienNr.Value) = "" Then
            sSerial = "FFFFFFFF"
        Else
            sSerial = thekla.SerienNr.Value
        End If
        If Trim(thekla.Version.Value) = "" Then
            sVersion = "0000"
        Else
            sVersion = thekla.Version.Value
        End If

        xThekla = ""
        sTheklaPara = sTyp & sSerial & sVersion
        Call Set_DalbeVioAES_Thekla(sTheklaPara)

        s = LocalHostIP + " -> " + device.IP_Adresse + ":19000 - "
        s = s & "(TCP: Get device data)"
        IP_Addr = device.IP_Adresse
        IP_Port = "19000"
        Call AddList(s)

        Call DC.dalbevio.Set_EpromAddr(5, -1)
        Call DC.dalbevio.Set_EpromHexBuf(device.DeviceTyp.Value + device.DeviceSNr.Value)
        If Not (DC.Send_DalbeVio(IP_Addr, IP_Port, thekla.Typ.Value, thekla.SerienNr.Value, thekla.Description, "0_", -1, xThekla)) Then
            If (xThekla = "") Then
                'keine Antwort vom Netmanager
            Else
                Call AddList(xThekla, True)
                Call AddList(FUNCS4.StringS("-", 90), False)
            End If
            Exit Function
        End If

        thekla.Typ.Value = Mid(xThekla, 1, 2)
        thekla.SerienNr.Value = Mid(xThekla, 3, 8)
        thekla.Version.Value = Mid(xThekla, 11, 4)
        Dim xThekla2 As String

        xThekla2 = Mid(xThekla, 15, 8)
        x = FUNCS4.valHexStrI(xThekla2)
        xThekla2 = IPF.LongToIP(x)
        If (device.IP_SubnetMask <> xThekla2) Then
            s = "Subnet Mask: " & device.IP_SubnetMask & " -> " & xThekla2
            Call AddList(s, False)
            device.IP_SubnetMask = xThekla2
            CommitRequired = True
        End If
        xThekla2 = Mid(xThekla, 23, 8)
        x = FUNCS4.valHexStrI(xThekla2)
        xThekla2 = IPF.LongToIP(x)
        If (device.IP_Gateway <> xThekla2) Then
            s = "Standard-Gateway: " & device.IP_Gateway & " -> " & xThekla2
            Call AddList(s, False)
            device.IP_Gateway = xThekla2
            CommitRequired = True
        End If
        thekla.LabelNr = FUNCS4.Hex2StringToString(Mid(xThekla, 31))
        s2 = FUNCS4.using2S("DOM NetManager: '#.#' wurde gefunden.", thekla.Typ.Value, thekla.SerienNr.Value)
        s2 = Me.RenameIfRFOrITTNM(device.DeviceTyp.Value, s2)
        s3 = "V" & CStr(FUNCS4.valHexStrB(Mid(thekla.Version.Value, 1, 2))) & "." & CStr(FUNCS4.valHexStrB(Mid(thekla.Version.Value, 3, 2)))
        s2 = s2 & " - " & s3
        s3 = "Label-Nr.: " & thekla.LabelNr
        s2 = s2 & " - " & s3
        Call AddList(s2)

        ' Only type CF with ITTNetManager set is accepted. On failure thekla already holds the
        ' reply values, but TheklaPara stays unchanged and False is returned, so NetManagerConfig
        ' falls back to the broadcast.
        Select Case thekla.Typ.Value
            Case "CF"
                TypOK = Me.ITTNetManager
        End Select
        If Not TypOK Then
            s2 = "Fehler: Gerätetyp-Nr. = " & thekla.Typ.Value
            Call AddList(s2, True)

            Dim x2 As String, x3 As String
            x2 = "DOM ITT NetManager" : x3 = "CF"
            s2 = "(OK = " + FUNCS4.Format2(x2, x3) + ")"
            Call AddList(s2, False)
            Call AddList(FUNCS4.StringS("-", 90), False)
            Exit Function
        End If

        s2 = "Gerätetyp/-Serien-Nr. -> OK"
        Call AddList(s2, False)
        s2 = FUNCS4.StringS("-", 90)
        Call AddList(s2, False)
        'keine Dialogparas
        If Me.WriteThekla_TypSNrVer() = False Then
            Exit Function
        End If
        TheklaPara = thekla.Typ.Value + thekla.SerienNr.Value + thekla.Version.Value
        SendDOMITT_GetSerialNrCmd = True
    End Function

    Private Sub SelectNetworkCard(ByVal DestIP As String)
        Dim c As Integer
        Dim n As Integer
        Dim nLen As Integer
        Dim nMax As Integer
        Dim nIdx As Integer
        Dim nCnt As Integer
        Dim s1 As String
        Dim s2 As String

        s1 = FUNCS4.Get_ComputerName()
        s2 = ""
        Dim xIP(3) As String

        For c = 0 To 3
            xIP(c) = Me.IPF.Get_RemoteIP(s1, c)
            If (xIP(c) = "") Then
                Exit For
            End If
            nLen = 1
            nMax = FUNCS4.MinI(Len(DestIP), Len(xIP(c)))
            For n = nLen To nMax
                If Not (Mid(DestIP, n, 1) = Mid(xIP(c), n, 1)) Then
                    Exit For
                End If
                If (nIdx < n) Then
                    nIdx = n
                    s2 = xIP(c)
                End If
            Next n
            nCnt = c + 1
        Next c
        Erase xIP

        'zuordnen eines SubNet's ueber die DestIP
        If (s2 = "") Then
            ' When no address shares even the first character, the socket's own LocalIP is used
            ' for the log lines.
            LocalHostIP = wsock.LocalIP
        Else
            LocalHostIP = s2
        End If
        ' LocalHostIP2 is set only when more than one address was found, so the broadcast binds to
        ' a specific adapter only on machines with several.
        If (nCnt > 1) Then
            DC.xSock1.LocalHostIP2 = LocalHostIP
        Else
            DC.xSock1.LocalHostIP2 = ""
        End If
    End Sub

    '////////////////////////////////////////////////////////////////////////////////////////////////////////////////

    Private Function xTimer1(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        ' Mode 1 stores the start tick and the duration in Static locals, and mode 2 returns True
        ' once that many milliseconds have passed. Because the storage is Static, only one
        ' countdown can run at a time. A start tick greater than the current tick counts as
        ' expired, e.g. after the tick counter wraps.
        Static tm1DelayA As Integer
        Static tm1MSecTime As Integer
        Dim tm1Cur As Integer
        Select Case mode
            Case 1
                tm1DelayA = FUNCS4.Get_TickCount()
                tm1MSecTime = msec
            Case 2
                tm1Cur = FUNCS4.Get_TickCount()
                If tm1DelayA > tm1Cur OrElse (tm1Cur - tm1DelayA) >= tm1MSecTime Then
                    tm1DelayA = tm1Cur
                    Return True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Busy-waits with DoEvents until PauseTimer reports expiry, so window messages and socket
    ''' events keep being processed during the wait.
    ''' </summary>
    Private Sub pause(ByVal msec As Integer)
        Call PauseTimer(msec, 1)
        While Not (PauseTimer(0, 2))
            System.Windows.Forms.Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Same scheme as xTimer1 but with its own Static state, so a pause does not disturb a running
    ''' xTimer1 window. After expiry tmP_msec is 0, which makes further mode-2 checks return True at
    ''' once until the next mode-1 call.
    ''' </summary>
    Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static tmP_Delay As Integer
        Static tmP_msec As Integer
        Dim tmP_Cur As Integer
        Select Case mode
            Case 1
                tmP_Delay = FUNCS4.Get_TickCount()
                tmP_msec = msec
            Case 2
                tmP_Cur = FUNCS4.Get_TickCount()
                If tmP_Delay > tmP_Cur OrElse (tmP_Cur - tmP_Delay) >= tmP_msec Then
                    tmP_msec = 0
                    PauseTimer = True
                End If
        End Select
    End Function

    ''' <summary>
    ''' Adapts log text to the device type: 3F inserts ITT and 4B or 4F inserts RF into the
    ''' NetManager name. Other types, and texts without the name, are returned unchanged.
    ''' </summary>
    Private Function RenameIfRFOrITTNM(ByVal DeviceTyp As String, ByVal txt As String) As String
        Select Case DeviceTyp
            Case "3F"
                If InStr(1, txt, "DOM NetManager", vbTextCompare) > 0 Then
                    RenameIfRFOrITTNM = Replace(txt, "DOM NetManager", "DOM ITT NetManager", 1, -1, vbBinaryCompare)
                Else
                    RenameIfRFOrITTNM = txt
                End If
            Case "4B", "4F"
                If InStr(1, txt, "DOM NetManager", vbTextCompare) > 0 Then
                    RenameIfRFOrITTNM = Replace(txt, "DOM NetManager", "DOM RF NetManager", 1, -1, vbBinaryCompare)
                Else
                    RenameIfRFOrITTNM = txt
                End If
            Case Else
                RenameIfRFOrITTNM = txt
        End Select
    End Function

    ''' <summary>
    ''' Returns the discovery type and RS232 parameter for a device type. For ComServer setups
    ''' without NetManagerDCSDevice=1 in the ini file, it returns '00' with A2 for type 18 or 1A
    ''' otherwise. With that flag, the normal table is used and only the discovery type is forced to
    ''' '00'. Types not listed, such as 12 and 13, get 02 and 1A.
    ''' </summary>
    Private Sub Get_DlgTypAndRS232Para(ByVal DeviceTyp As String, ByRef dlgTyp2 As String, ByRef RS232Para2 As String)
        Dim a As Boolean
        Dim x1 As String

        If Me.TheklaComServer Then
            x1 = "NetManagerDCSDevice"
            a = (FUNCS4.SearchIniString(ELS4_Inifile, "Settings", x1, "0") = "1")
        End If
        If (Not a) AndAlso Me.TheklaComServer Then
            'ohne Interaktion Umleitung auf Default-Com
            dlgTyp2 = "00"
            Select Case DeviceTyp
                Case "18"
                    RS232Para2 = "A2"
                Case Else 'all other dlgs
                    RS232Para2 = "1A"
            End Select
            Exit Sub
        End If
        '/////////////////////////////////////////////
        Select Case DeviceTyp
            Case "11" '"Penta-Schalter Anwendung-Eingang"
                dlgTyp2 = "03"
                RS232Para2 = "1A"
            Case "15", "32", "34", "36", "3C", "3E", "3F" '"DOM Abschnitts-Schalter", "Extern-Start DOM-Teil"
                dlgTyp2 = "01"
                RS232Para2 = "42"
            Case "4B", "4F" '"Schalttisch RF"
                dlgTyp2 = "FF"
                RS232Para2 = "42"
            Case "16"
                dlgTyp2 = "10"
                RS232Para2 = "42"
            Case "18"
                dlgTyp2 = "20"
                RS232Para2 = "A2"
            Case Else
                dlgTyp2 = "02"
                RS232Para2 = "1A"
        End Select

        If Me.TheklaComServer Then
            dlgTyp2 = "00"
        End If
    End Sub

    ''' <summary>
    ''' Socket errors reported through the winsock event are logged as error lines with their number
    ''' and description.
    ''' </summary>
    Private Sub wsock_xError(ByVal Number As Integer, ByVal Description As String, ByVal Source As String) Handles wsock.xError
        AddList(FUNCS4.using1I("Fehler: #", Number) + " - " + Description, True)
    End Sub

    ''' <summary>
    ''' Builds the file paths from the application directory (ini, log and error file), clears the
    ''' shared structures and creates the helper objects. The constructor runs it, so it always
    ''' happens before any public member is used.
    ''' </summary>
    Private Sub ClassInitialize()
        Me.AppDir = FUNCS4.Add_BS(My.Application.Info.DirectoryPath)
        Me.ELS4_Inifile = AppDir + "els4.ini"
        Me.LogFile = AppDir + "sknetconf4.txt"
        FUNCS4.ErrFile = AppDir + "sknetconf4.err"

        Me.ActionCmd = ""

        Me.device = New CONSTS4.DeviceType()
        Call Me.device.Initialize()
        Me.thekla = New CONSTS.TheklaType()
        Call Me.thekla.Initialize()
        Me.LineData = New CONSTS4.LineDataType()
        Call Me.LineData.Initialize()
        Me.AES = New AES128
        Me.IPF = New IP_FCT
        Me.wsock = New winsock
        ' dalbevio is given the comm and socket objects before any command is sent, and xxCOM(2)
        ' selects the serial port.
        DC.xComm1 = New xcomm
        DC.xSock1 = New xsock
        DC.dalbevio = New dalvobex.dalbevio
        DC.dalbevio.CommObject = DC.xComm1
        DC.dalbevio.SockObject = DC.xSock1
        ' xxCOM(2) holds 2, so port 2 is used; the connect timeout and the THK_AESCount reset are
        ' set once here for all later commands.
        DC.xComm1.CommPort = Me.xxCOM(2)
        DC.xSock1.ConnectTimeout = 10
        DC.dalbevio.THK_AESCount = 0
    End Sub

    Public Sub New()
        MyBase.New()
        Call Me.ClassInitialize()
    End Sub

End Class
