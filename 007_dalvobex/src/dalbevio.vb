' Holds the settings, buffers and transport selection this class uses to exchange data with
' access-control devices, over a serial comm object or a TCP socket object. The Comm_* properties
' forward each read and write to whichever of the two objects IsTCP selects at the moment of the
' call. Public sizing properties (DeviceCount, KeyCount, FTagCount, ZZoneCount, DescCount,
' THK_AESCount) redimension the buffers that the matching Set_ methods fill by index. A sizing
' property must therefore be set before its Set_ method, and a later resize clears everything
' stored so far. THK_AESIndex picks the slot that THK_SetAESKeyBuf32 writes, and KeyDevice picks
' the entry that DeviceKeyCount reads.
Option Compare Text

Imports Microsoft.VisualBasic.Compatibility

<System.Runtime.InteropServices.ProgId("dalbevio_NET.dalbevio")> Partial Public Class dalbevio


    ''' <summary>
    ''' Blocks the calling thread for the given number of milliseconds; Thread.Sleep throws for any
    ''' negative value other than -1.
    ''' </summary>
    Private Sub DoWait(ByVal dwMilliseconds As Integer)
        System.Threading.Thread.Sleep(dwMilliseconds)
    End Sub

    Public Event BI_BeforeSendData As BI_BeforeSendDataEventHandler
    Public Event BI_ReceivedData As BI_ReceivedDataEventHandler

    ''' <summary>
    ''' Has the same value as TYP_MODEM, so the two cannot be told apart by value alone.
    ''' </summary>
    Private Const TTYP_BUTLER As Integer = 10

    ''' <summary>
    ''' Device type codes; the numbering has gaps, so a code outside this list has no constant here.
    ''' </summary>
    Private Const TYP_PC_03 As Integer = 3
    Private Const TYP_HHELD_04 As Integer = 4
    Private Const TYP_HHELD_05 As Integer = 5
    Private Const TYP_HHELD_06 As Integer = 6
    Private Const TYP_HHELD_07 As Integer = 7
    Private Const TYP_HHELD_08 As Integer = 8
    Private Const TYP_HHELD_09 As Integer = 9
    Private Const TYP_MODEM As Integer = 10
    Private Const TYP_ISDN_TA As Integer = 11
    Private Const TYP_BUTLER_READER As Integer = 14
    Private Const TYP_ZYLINDER As Integer = 17
    Private Const TYP_SWITCHBOX As Integer = 18
    Private Const TYP_READER_UNIT As Integer = 19
    Private Const TYP_STG_V10 As Integer = 20
    Private Const TYP_STG_OEM As Integer = 21
    Private Const TYP_STG_BUT As Integer = 22
    Private Const TYP_STG_KDS As Integer = 23
    Private Const TYP_PTG_RDR As Integer = 24
    Private Const TYP_ACM1_READER As Integer = 49
    Private Const TYP_STG_ACM1 As Integer = 50
    Private Const TYP_ACM2_READER As Integer = 51
    Private Const TYP_STG_ACM2 As Integer = 52
    Private Const TYP_ACM3_READER_35 As Integer = 53
    Private Const TYP_STG_ACM3 As Integer = 54
    Private Const TYP_ACM3_READER_3B As Integer = 59
    Private Const TYP_PTG_ACM3C As Integer = 60
    Private Const TYP_ACM3_READER_3D As Integer = 61
    Private Const TYP_ACM3_TERMINAL As Integer = 62
    Private Const TYP_ACM3_DOM_ITT As Integer = 63
    ''' <summary>
    ''' Has no As clause, so the constant takes the type of its literal, Integer.
    ''' </summary>
    Private Const TYP_PRO_0 = 64

    ''' <summary>
    ''' Command codes for the device protocol, grouped by range: memory access below 10, session and
    ''' door control in the 20s, test modes in the 60s, and identity data from 80 upward.
    ''' </summary>
    Private Const BI_CMD_READ_RAM_16 As Integer = 0
    Private Const BI_CMD_READ_RAM_8 As Integer = 1
    Private Const BI_CMD_WRITE_RAM_16 As Integer = 2
    Private Const BI_CMD_WRITE_RAM_8 As Integer = 3
    Private Const BI_CMD_READ_EEPROM_8 As Integer = 8
    Private Const BI_CMD_WRITE_EEPROM_8 As Integer = 9
    Private Const BI_CMD_READ_EVENT As Integer = 10
    Private Const BI_CMD_LOGIN As Integer = 20
    Private Const BI_CMD_LOGOUT As Integer = 21
    Private Const BI_CMD_SET_HARDWARE As Integer = 22
    Private Const BI_CMD_READ_INPUTS As Integer = 23
    Private Const BI_CMD_DEL_ALLKEYS As Integer = 24
    Private Const BI_CMD_SET_DOORSTATE As Integer = 25
    Private Const BI_CMD_SET_DOORSTATE_AC As Integer = 26
    Private Const BI_CMD_TESTMODE_STG_ON As Integer = 64
    Private Const BI_CMD_TESTMODE_STG_OFF As Integer = 65
    Private Const BI_CMD_TESTMODE_RDR_ON As Integer = 66
    Private Const BI_CMD_TESTMODE_RDR_OFF As Integer = 67
    Private Const BI_CMD_READ_STG_VERSION As Integer = 70
    Private Const BI_CMD_WRITE_IDG_PRODDATA As Integer = 80
    Private Const BI_CMD_READ_IDG_PRODDATA As Integer = 81
    Private Const BI_CMD_READ_IDG_SW_VERSION As Integer = 82
    Private Const BI_CMD_WRITE_IDG_TYP As Integer = 85
    Private Const BI_CMD_READ_IDG_TYP As Integer = 86
    Private Const BI_CMD_READ_MID_COUNTER As Integer = 89
    Private Const BI_CMD_WRITE_OBJECT_ID_5B As Integer = 91
    Private Const BI_CMD_WRITE_OBJECT_ID As Integer = 92
    Private Const BI_CMD_READ_OBJECT_ID As Integer = 93
    Private Const BI_CMD_WRITE_IDG_ID As Integer = 94
    Private Const BI_CMD_READ_IDG_ID As Integer = 95
    Private Const BI_CMD_WRITE_SECRETKEY As Integer = 96
    Private Const BI_CMD_WRITE_MASTER_ID As Integer = 101
    Private Const BI_CMD_READ_MASTER_ID As Integer = 102
    Private Const BI_CMD_INITIALIZE_IDG As Integer = 105
    Private Const BI_CMD_READ_RDR_VERSION As Integer = 113
    Private Const BI_CMD_READ_RDR_SW_VERSION As Integer = 114
    Private Const BI_CMD_INITIALIZE_RDR As Integer = 121

    ''' <summary>
    ''' If read as milliseconds, the unit DoWait takes, these are 2 s for an OK, 60 s for a connect
    ''' and 4 s each for cancel and hang-up.
    ''' </summary>
    Private Const WAIT_OK As Integer = 2000
    Private Const WAIT_CONNECT As Integer = 60000
    Private Const WAIT_CANCEL As Integer = 4000
    Private Const WAIT_HANGUP As Integer = 4000

    Private Const TIMER_START As Integer = 1
    Private Const TIMER_DONE As Integer = 2

    ''' <summary>
    ''' Only one of these two objects is used at a time; the Comm_* properties choose between them
    ''' by IsTCP. The one that is chosen must be assigned through CommObject or SockObject first.
    ''' </summary>
    Private ComObject As skwcomm4.xcomm
    Private TcpObject As skwsock4.xsock

    ''' <summary>
    ''' Must refer to an instance before THK_SetAESKeyBuf32 is called with DecryptWithELS2Key set,
    ''' or the Decrypt4 call fails with a NullReferenceException.
    ''' </summary>
    Private AES As AES128

    ''' <summary>
    ''' Indexed as (device, key); DeviceCount sets the first bound and KeyCount sets both.
    ''' </summary>
    Private xKeyBuf(,) As xKeyType
    Private xFTagBuf() As xFTagType
    Private xZzoneBuf() As xZzoneType
    Private xDescBuf() As xDescType
    Private xDevKeyCntBuf() As Integer

    ''' <summary>
    ''' Each entry is a 16-character string in which every character carries one key byte;
    ''' THK_AESCount sizes it to Count+1 slots.
    ''' </summary>
    Private TheklaAESKey16Buf() As String

    Private PTGUnknownData As String
    Private ProtectorAESKey As String

    Private HandheldSNr As Integer
    Private AnlagenSNr As Integer
    Private Eprom_dAdr As Integer
    Private MaxPtgCardNr As Integer
    Private xFTagCnt As Integer
    Private xZzoneCnt As Integer
    Private xDescCnt As Integer
    Private xDevCnt As Integer
    Private xdev As Integer
    Private TheklaAESCount As Integer
    Private TheklaAESIndex As Integer
    Private HandheldVer2 As Integer
    Private sendbufXLen As Integer
    Private SequenceNr As Integer

    Private Crypto_Handheld As Boolean
    Private IsTCP As Boolean
    Private CancelRequest As Boolean
    Private IsModem As Boolean
    Private IsOemDevice As Boolean
    Private IsButReader As Boolean
    Private IsButDevice As Boolean
    Private IsKdsDevice As Boolean
    Private IsPtgDevice As Boolean
    Private IsAcmReader As Boolean
    Private IsAcmDevice As Boolean
    Private IsAcm3Reader As Boolean
    Private IsAcm3Device As Boolean
    Private IsThekla As Boolean
    Private IsProDevice As Boolean
    Private DisableProSNrCheck As Boolean
    Private ProTestModeEnabled As Boolean
    Private _ProgReaderActive As Boolean
    Private HandheldTyp As Byte
    Private AnlagenTyp As Byte
    Private Eprom_dLen As Byte
    Private SPS_ConfigNr As Byte

    Public Property ProgReaderActive() As Boolean
        Get
            ProgReaderActive = _ProgReaderActive
        End Get
        Set(ByVal Value As Boolean)
            _ProgReaderActive = Value
        End Set
    End Property

    Private Function StringC(ByVal c As Char, ByVal count As Integer) As String
        StringC = New String(c, count)
    End Function

    ''' <summary>
    ''' Only the first character of s is repeated; for example StringS("ab", 3) gives "aaa".
    ''' </summary>
    Private Function StringS(ByVal s As String, ByVal count As Integer) As String
        StringS = New String(CChar(s), count)
    End Function

    ''' <summary>
    ''' The target object is chosen on every access, so changing IsTCP between a set and a get reads
    ''' a different object than the one written.
    ''' </summary>
    Private Property Comm_Settings() As String
        Get
            If IsTCP Then
                Comm_Settings = TcpObject.Settings
            Else
                Comm_Settings = ComObject.Settings
            End If
        End Get
        Set(ByVal Value As String)
            If IsTCP Then
                TcpObject.Settings = Value
            Else
                ComObject.Settings = Value
            End If
        End Set
    End Property

    Private Property Comm_PortOpen() As Boolean
        Get
            If IsTCP Then
                Comm_PortOpen = TcpObject.PortOpen
            Else
                Comm_PortOpen = ComObject.PortOpen
            End If
        End Get
        Set(ByVal Value As Boolean)
            If IsTCP Then
                TcpObject.PortOpen = Value
            Else
                ComObject.PortOpen = Value
            End If
        End Set
    End Property

    Private ReadOnly Property Comm_InBufferCount() As Integer
        Get
            If IsTCP Then
                Comm_InBufferCount = TcpObject.InBufferCount
            Else
                Comm_InBufferCount = ComObject.InBufferCount
            End If
        End Get
    End Property

    ''' <summary>
    ''' The TCP object is read through its xInput member and the serial object through Input; both
    ''' feed the same property.
    ''' </summary>
    Private ReadOnly Property Comm_Input() As String
        Get
            If IsTCP Then
                Comm_Input = TcpObject.xInput
            Else
                Comm_Input = ComObject.Input
            End If
        End Get
    End Property

    Private WriteOnly Property Comm_Output() As String
        Set(ByVal Value As String)
            If IsTCP Then
                TcpObject.Output = Value
            Else
                ComObject.Output = Value
            End If
        End Set
    End Property


    Public WriteOnly Property CommObject() As skwcomm4.xcomm
        Set(ByVal Value As skwcomm4.xcomm)
            ComObject = Value
        End Set
    End Property

    Public WriteOnly Property SockObject() As skwsock4.xsock
        Set(ByVal Value As skwsock4.xsock)
            TcpObject = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter falls back to a default while the stored value is empty. In VB, Nothing also
    ''' compares equal to "", so assigning either restores the default. OEM, BUT, ACM, PRO and THK
    ''' default to 38400; KDS and PTG default to 4800.
    ''' </summary>
    Public Property OEM_ComSettings() As String
        Get
            If OEMComSettings = "" Then
                OEM_ComSettings = "38400,n,8,1"
            Else
                OEM_ComSettings = OEMComSettings
            End If
        End Get
        Set(ByVal Value As String)
            OEMComSettings = Value
        End Set
    End Property

    Public Property BUT_ComSettings() As String
        Get
            If BUTComSettings = "" Then
                BUT_ComSettings = "38400,n,8,1"
            Else
                BUT_ComSettings = BUTComSettings
            End If
        End Get
        Set(ByVal Value As String)
            BUTComSettings = Value
        End Set
    End Property

    Public Property KDS_ComSettings() As String
        Get
            If KDSComSettings = "" Then
                KDS_ComSettings = "4800,n,8,1"
            Else
                KDS_ComSettings = KDSComSettings
            End If
        End Get
        Set(ByVal Value As String)
            KDSComSettings = Value
        End Set
    End Property

    Public Property PTG_ComSettings() As String
        Get
            If PTGComSettings = "" Then
                PTG_ComSettings = "4800,n,8,1"
            Else
                PTG_ComSettings = PTGComSettings
            End If
        End Get
        Set(ByVal Value As String)
            PTGComSettings = Value
        End Set
    End Property

    Public Property ACM_ComSettings() As String
        Get
            If ACMComSettings = "" Then
                ACM_ComSettings = "38400,n,8,1"
            Else
                ACM_ComSettings = ACMComSettings
            End If
        End Get
        Set(ByVal Value As String)
            ACMComSettings = Value
        End Set
    End Property

    Public Property PRO_ComSettings() As String
        Get
            If PROComSettings = "" Then
                PRO_ComSettings = "38400,n,8,1"
            Else
                PRO_ComSettings = PROComSettings
            End If
        End Get
        Set(ByVal Value As String)
            PROComSettings = Value
        End Set
    End Property

    Public Property THK_ComSettings() As String
        Get
            If THKComSettings = "" Then
                THK_ComSettings = "38400,n,8,1"
            Else
                THK_ComSettings = THKComSettings
            End If
        End Get
        Set(ByVal Value As String)
            THKComSettings = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter reads the stored text as hexadecimal and the setter writes it with hex0 at width
    ''' 4. Only values that fit in four hex digits come back unchanged.
    ''' </summary>
    Public Property PTG_CustomData() As Integer
        Get
            PTG_CustomData = CInt(Val("&H" & PTGCustomData4.Value))
        End Get
        Set(ByVal Value As Integer)
            PTGCustomData4.Value = hex0(Value, 4)
        End Set
    End Property

    Public ReadOnly Property PTG_UnknownData() As String
        Get
            PTG_UnknownData = PTGUnknownData
        End Get
    End Property

    ''' <summary>
    ''' The check lets Value equal TheklaAESCount, which is still in range because THK_AESCount
    ''' gives the buffer Count+1 slots. Negative values are not checked here.
    ''' </summary>
    Public WriteOnly Property THK_AESIndex() As Integer
        Set(ByVal Value As Integer)
            If Value > TheklaAESCount Then
                RaiseError(100, "DALBEVIO.DeviceAESIndex(" & Value & ") - Overflow.!")
            End If
            TheklaAESIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' ReDim without Preserve discards every key stored so far, and the index returns to 0. A count
    ''' of 0 still leaves one usable slot.
    ''' </summary>
    Public WriteOnly Property THK_AESCount() As Integer
        Set(ByVal Value As Integer)
            TheklaAESCount = Value
            TheklaAESIndex = 0
            If TheklaAESCount = 0 Then
                ReDim TheklaAESKey16Buf(0)
            Else
                ReDim TheklaAESKey16Buf(TheklaAESCount)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Selects which device entry DeviceKeyCount reads.
    ''' </summary>
    Public WriteOnly Property KeyDevice() As Integer
        Set(ByVal Value As Integer)
            xdev = Value
        End Set
    End Property


    ''' <summary>
    ''' ReDim gives indices 0..n, so n+1 entries; a count of 0 gives two. Only the zero case also
    ''' resets xKeyBuf. For a nonzero count, KeyCount must be set afterwards to size xKeyBuf for the
    ''' new number of devices.
    ''' </summary>
    Public WriteOnly Property DeviceCount() As Integer
        Set(ByVal Value As Integer)
            xDevCnt = Value
            If xDevCnt = 0 Then
                ReDim xDevKeyCntBuf(1)
                ReDim xKeyBuf(1, 1)
            Else
                ReDim xDevKeyCntBuf(xDevCnt)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Throws IndexOutOfRangeException when KeyDevice is outside the bounds last set by
    ''' DeviceCount.
    ''' </summary>
    Public ReadOnly Property DeviceKeyCount() As Integer
        Get
            DeviceKeyCount = xDevKeyCntBuf(xdev)
        End Get
    End Property

    ''' <summary>
    ''' Uses the current xDevCnt, so it belongs after DeviceCount. For example, DeviceCount = 3
    ''' followed by KeyCount = 10 gives a 4 × 11 array, and all earlier keys are cleared.
    ''' </summary>
    Public WriteOnly Property KeyCount() As Integer
        Set(ByVal Value As Integer)
            ReDim xKeyBuf(xDevCnt, Value)
        End Set
    End Property

    ''' <summary>
    ''' Same sizing rule as DeviceCount: n gives n+1 entries and 0 gives two, and old entries are
    ''' cleared.
    ''' </summary>
    Public WriteOnly Property FTagCount() As Integer
        Set(ByVal Value As Integer)
            xFTagCnt = Value
            If xFTagCnt = 0 Then
                ReDim xFTagBuf(1)
            Else
                ReDim xFTagBuf(xFTagCnt)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clamps the count to 0..31 and allocates Count+1 entries; for example 40 becomes 31, giving
    ''' 32 zones. Each zone's nested arrays are then created. Set_ZZoneBuf7 and Set_ZZoneBuf4 later
    ''' index xtag 1..7, ftag 1..4 and intv 1..3, so these initializers must provide at least those
    ''' bounds.
    ''' </summary>
    Public WriteOnly Property ZZoneCount() As Integer
        Set(ByVal Value As Integer)
            Dim i As Integer
            Dim j As Integer
            If Value < 0 Then
                Value = 0
            ElseIf Value > 31 Then
                Value = 31
            End If
            xZzoneCnt = Value
            ReDim xZzoneBuf(xZzoneCnt)
            For i = 0 To Value
                xZzoneBuf(i).Initialize_xtag7()
                For j = 0 To 7
                    xZzoneBuf(i).xtag(j).Initialize_intv3()
                Next
                xZzoneBuf(i).Initialize_ftag4()
                For j = 0 To 4
                    xZzoneBuf(i).ftag(j).Initialize_intv3()
                Next
            Next
        End Set
    End Property

    ''' <summary>
    ''' Negative counts become 0, which still allocates one entry; resizing clears the earlier
    ''' descriptions.
    ''' </summary>
    Public WriteOnly Property DescCount() As Integer
        Set(ByVal Value As Integer)
            If Value < 0 Then
                Value = 0
            End If
            xDescCnt = Value
            ReDim xDescBuf(xDescCnt)
        End Set
    End Property

    ''' <summary>
    ''' Clears sendbuf, then stores 200 plus the length in byte 0 and one byte per character, masked
    ''' to the low 8 bits. For example, "123" gives 203, 49, 50, 51. A value longer than 55
    ''' characters makes 200+length exceed 255, and CByte then overflows.
    ''' </summary>
    Public WriteOnly Property DialNumber() As String
        Set(ByVal Value As String)
            Dim i As Integer
            Dim sLen As Integer

            Array.Clear(sendbuf, 0, sendbuf.Length)
            sLen = Len(Value)
            sendbuf(0) = CByte(200 + sLen)
            For i = 1 To sLen
                sendbuf(i) = CByte(Asc(Mid(Value, i, 1)) And &HFF)
            Next i
        End Set
    End Property

    ''' <summary>
    ''' Builds "[length]" followed by each character code through hex0 at width 2, with a space
    ''' before the first code and a dot between the rest. For example, "AB" gives "[2] " then the
    ''' codes of 65 and 66 joined by a dot, and an empty string gives "[0]".
    ''' </summary>
    Private Function HexAsciiStr(ByVal s As String) As String
        Dim c As Integer
        Dim w As Integer
        Dim l As Integer
        Dim h As Integer
        Dim hName As String

        hName = "[" & Len(s) & "]"
        For l = 1 To Len(s)
            c = Asc(Mid(s, l, 1))
            If l = 1 Then
                hName = hName & " "
            Else
                hName = hName & "."
            End If
            hName = hName & hex0(c, 2)
        Next
        HexAsciiStr = hName
    End Function

    ''' <summary>
    ''' Only stores the flag; whatever honours it must read it between steps.
    ''' </summary>
    Public Property Cancel_Request() As Boolean
        Get
            Cancel_Request = CancelRequest
        End Get
        Set(ByVal Value As Boolean)
            CancelRequest = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads 32 hex characters as 16 byte pairs; for example "0A1B…" gives 10, then 27. With
    ''' DecryptWithELS2Key the bytes are first decrypted in place by AES.Decrypt4 using ELS2Key and
    ''' are copied afterwards. The result goes into slot TheklaAESIndex, so THK_AESCount and
    ''' THK_AESIndex must be set before the call.
    ''' </summary>
    Public Sub THK_SetAESKeyBuf32(ByVal AESKey32 As String, Optional ByVal DecryptWithELS2Key As Boolean = False)
        Dim i As Integer
        Dim n As Integer
        Dim w As Integer
        Dim c As Byte
        Dim akey32 As VB6.FixedLengthString
        Dim b(15) As Byte

        akey32 = New VB6.FixedLengthString(16)
        If DecryptWithELS2Key Then
            n = 0
            For i = 1 To 32 Step 2
                c = CByte(Val("&H" & Mid(AESKey32, i, 2)))
                b(n) = c
                n = n + 1
            Next i
            AES.Decrypt4(b, AES.ELS2Key, 10)
            n = 1
            For i = 0 To 15
                Mid(akey32.Value, n, 1) = Chr(b(i))
                n = n + 1
            Next
            TheklaAESKey16Buf(TheklaAESIndex) = akey32.Value
        Else
            n = 1
            For i = 1 To 32 Step 2
                c = CByte(Val("&H" & Mid(AESKey32, i, 2)))
                Mid(akey32.Value, n, 1) = Chr(c)
                n = n + 1
            Next i
            TheklaAESKey16Buf(TheklaAESIndex) = akey32.Value
        End If
    End Sub

    Public Sub Set_AnlagenDevice(ByVal hTyp As Byte, ByVal hNum As Integer)
        AnlagenTyp = hTyp
        AnlagenSNr = hNum
    End Sub

    ''' <summary>
    ''' Resets HandheldVer2 to 0, so Set_HandheldVersion has to come after this call, not before.
    ''' </summary>
    Public Sub Set_HandheldDevice(ByVal hTyp As Byte, ByVal hNum As Integer)
        HandheldTyp = hTyp
        HandheldSNr = hNum
        HandheldVer2 = 0
    End Sub

    Public Sub Set_HandheldVersion(ByVal hVer2 As Integer)
        HandheldVer2 = hVer2
    End Sub

    Public Sub Get_HandheldDevice(ByRef hTyp As Byte, ByRef hNum As Integer, ByRef hVer2 As Integer)
        hTyp = HandheldTyp
        hNum = HandheldSNr
        hVer2 = HandheldVer2
    End Sub

    Public Sub Set_SPS_ConfigNr(ByVal New_SPS_ConfigNr As Byte)
        SPS_ConfigNr = New_SPS_ConfigNr
    End Sub

    Public Sub Set_EpromAddr(ByVal dLen As Byte, ByVal dAdr As Integer)
        Eprom_dLen = dLen
        Eprom_dAdr = dAdr
    End Sub

    ''' <summary>
    ''' Clears Eprom_dBuf and fills it from index 1, leaving index 0 unused, with two hex characters
    ''' per byte. For example, "0A0B" sets entry 1 to 10 and entry 2 to 11. With an odd length, the
    ''' last single character is parsed alone.
    ''' </summary>
    Public Sub Set_EpromHexBuf(ByVal hBuf As String)
        Dim i As Integer
        Dim n As Integer

        Array.Clear(Eprom_dBuf, 0, Eprom_dBuf.Length)
        For i = 1 To Len(hBuf) Step 2
            n = n + 1
            Eprom_dBuf(n) = CByte(Val("&H" & Mid(hBuf, i, 2)))
        Next i
    End Sub

    Public Sub Get_EpromAddr(ByRef dataLen As Byte, ByRef dataAdr As Integer)
        dataLen = Eprom_dLen
        dataAdr = Eprom_dAdr
    End Sub

    ''' <summary>
    ''' Copies entries 1..dataLen, so xdata must have an upper bound of at least dataLen; index 0 is
    ''' not touched.
    ''' </summary>
    Public Sub Get_EpromHexBuf(ByVal dataLen As Integer, ByRef xdata As Byte())
        Dim i As Integer
        For i = 1 To dataLen
            xdata(i) = Eprom_dBuf(i)
        Next
    End Sub

    ''' <summary>
    ''' Same 1-based copy as Get_EpromHexBuf, but it reads recvbuf.
    ''' </summary>
    Public Sub Get_RecvBuf(ByVal dataLen As Integer, ByRef xdata As Byte())
        Dim i As Integer
        For i = 1 To dataLen
            xdata(i) = recvbuf(i)
        Next
    End Sub

    ''' <summary>
    ''' i must lie within the bounds last set by DeviceCount.
    ''' </summary>
    Public Sub Set_DevKeyCntBuf(ByVal i As Integer, ByVal vdata As Integer)
        xDevKeyCntBuf(i) = vdata
    End Sub

    ''' <summary>
    ''' Writes only these three fields; any fields set by Set_KeyBuf_OEM on the same entry are kept.
    ''' </summary>
    Public Sub Set_KeyBuf(ByVal x As Integer, ByVal i As Integer, ByVal tTyp As Byte, ByVal tNum As Integer, ByVal zzone As Byte)
        xKeyBuf(x, i).tNum = tNum
        xKeyBuf(x, i).tTyp = tTyp
        xKeyBuf(x, i).zzone = zzone
    End Sub

    ''' <summary>
    ''' Combines the low 24 bits of sBytesDevice with the top byte of sBytesStamm, formats the
    ''' result as 8 hex digits and splits it into four bytes, with sByte1 the most significant. For
    ''' example, device &amp;H00123456 and stamm &amp;H7F000000 give &amp;H7F, &amp;H12, &amp;H34,
    ''' &amp;H56.
    ''' </summary>
    Public Sub Set_KeyBuf_OEM(ByVal x As Integer, ByVal i As Integer, ByVal tMode As Byte, ByVal guVon As Double, ByVal guBis As Double, ByVal sBytesDevice As Integer, ByVal sBytesStamm As Integer)
        Dim z As String

        xKeyBuf(x, i).tMode = tMode
        xKeyBuf(x, i).guVon = guVon
        xKeyBuf(x, i).guBis = guBis
        z = hex0(((sBytesDevice And &HFFFFFF) Or (sBytesStamm And &HFF000000)), 8)
        xKeyBuf(x, i).sByte1 = CByte(Val("&H" & Mid(z, 1, 2)))
        xKeyBuf(x, i).sByte2 = CByte(Val("&H" & Mid(z, 3, 2)))
        xKeyBuf(x, i).sByte3 = CByte(Val("&H" & Mid(z, 5, 2)))
        xKeyBuf(x, i).sByte4 = CByte(Val("&H" & Mid(z, 7, 2)))
    End Sub

    ''' <summary>
    ''' i must be within the bounds last set by FTagCount.
    ''' </summary>
    Public Sub Set_FTagBuf(ByVal i As Integer, ByVal xtag As Byte, ByVal monat As Byte, ByVal jhdrt As Byte, ByVal jahr As Byte)
        xFTagBuf(i).jahr = jahr
        xFTagBuf(i).jhdrt = jhdrt
        xFTagBuf(i).monat = monat
        xFTagBuf(i).xtag = xtag
    End Sub

    ''' <summary>
    ''' ZzoneArray7 is indexed as (day 1..7, interval 1..3, part 1..4), where parts 1 to 4 are
    ''' from-hour, from-minute, to-hour and to-minute. Index 0 of each nested array keeps its
    ''' initialized value. The caller's array needs upper bounds of at least (7, 3, 4).
    ''' </summary>
    Public Sub Set_ZZoneBuf7(ByVal zznr As Byte, ByVal i As Integer, ByRef ZzoneArray7(,,) As Byte)
        Dim j As Integer
        Dim l As Integer

        xZzoneBuf(i).zznr = zznr
        For j = 1 To 7
            For l = 1 To 3
                xZzoneBuf(i).xtag(j).intv(l).vonZeitHH = ZzoneArray7(j, l, 1)
                xZzoneBuf(i).xtag(j).intv(l).vonZeitMM = ZzoneArray7(j, l, 2)
                xZzoneBuf(i).xtag(j).intv(l).bisZeitHH = ZzoneArray7(j, l, 3)
                xZzoneBuf(i).xtag(j).intv(l).bisZeitMM = ZzoneArray7(j, l, 4)
            Next l
        Next j
    End Sub

    ''' <summary>
    ''' Same layout as Set_ZZoneBuf7, but it fills ftag 1..4 and leaves zznr unchanged, so the two
    ''' calls are meant for the same zone index.
    ''' </summary>
    Public Sub Set_ZZoneBuf4(ByVal i As Integer, ByRef ZzoneArray4(,,) As Byte)
        Dim j As Integer
        Dim l As Integer

        For j = 1 To 4
            For l = 1 To 3
                xZzoneBuf(i).ftag(j).intv(l).vonZeitHH = ZzoneArray4(j, l, 1)
                xZzoneBuf(i).ftag(j).intv(l).vonZeitMM = ZzoneArray4(j, l, 2)
                xZzoneBuf(i).ftag(j).intv(l).bisZeitHH = ZzoneArray4(j, l, 3)
                xZzoneBuf(i).ftag(j).intv(l).bisZeitMM = ZzoneArray4(j, l, 4)
            Next l
        Next j
    End Sub

    ''' <summary>
    ''' Overwrites all six fields of entry i, which must be within the bounds last set by DescCount.
    ''' </summary>
    Public Sub Set_DescBuf(ByVal i As Integer, ByVal xTyp As Byte, ByVal xSNr As Integer, ByVal xDesc1 As String, ByVal xDesc2 As String, ByVal xdata1 As String, ByVal xdata2 As String)
        Dim alt1 As String

        alt1 = xDescBuf(i).Text1
        xDescBuf(i).xTyp = xTyp
        xDescBuf(i).xSNr = xSNr
        xDescBuf(i).Text1 = xDesc1
        xDescBuf(i).Text2 = xDesc2
        xDescBuf(i).xdata1 = xdata1
        xDescBuf(i).xdata2 = xdata2
    End Sub


End Class
