' The rest of PSRVTCP1: the device and socket records and the constants that the port server's
' files use and that no file of the project holds.
Partial Module PSRVTCP1

    ' QBColor indices of the log window (as elbemex's onlineF uses them).
    Public Const CONST_BLACK% = COL_SCHWARZ
    Public Const CONST_xD1% = COL_D_BLAU
    Public Const CONST_MAGENTA% = COL_D_VIOLETT
    Public Const CONST_BLUE% = COL_BLAU
    Public Const CONST_ERR% = COL_ROT

    ' Connection messages shown in debug mode before they close again.
    Public Const CONST_AUTOCLOSE_SHOWDEBUG% = 10
    ' Receive slots 1..32 (slot 0 answers busy).
    Public Const CONST_LSERV_CONNECTIONS_MAX% = MAX_RCVSOCKS
    ' Timer1 works once per slot of 5 seconds, 12 slots a minute.
    Public Const CONST_SECS_START_STOP_EVENTS% = 5

    ''' <summary>
    ''' One device of psrv-dx(n).dat: type and serial as hex text, active flag, UDP flag, IP,
    ''' description and AES key; the rest is the state of its connections.
    ''' </summary>
    Public Structure DeviceType
        Dim DeviceTyp As String
        Dim DeviceSNr As String
        Dim AkStatus As Boolean
        Dim IsUdpDevice As Boolean
        Dim IPAddr As String
        Dim DeviceDesc As String
        Dim DeviceKey As String
        Dim ReceiveErrPort As Integer
        Dim Cancel6ErrCnt2 As Integer
        Dim Cancel6NextOk As Boolean
        Dim CancelTimer As Integer
    End Structure

    ''' <summary>
    ''' One receive slot: the peer, the device it was bound to and the last block 0 received.
    ''' </summary>
    Public Structure CtrlSockType
        Dim Connected As Boolean
        Dim HasBeenUsed As Boolean
        Dim IPAddr As String
        Dim IPPort As Integer
        Dim DeviceIndex As Integer
        Dim IPData As String
    End Structure

End Module
