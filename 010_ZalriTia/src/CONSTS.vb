''' <summary>
''' Holds the program-wide constants and a device record structure. The record keeps one device's
''' address settings as strings, plus three fixed-width text fields. The constants cover display
''' punctuation, message box styles, port numbers, status texts, and short command and broadcast
''' codes. M16C_crc16 passes its arguments straight to the VBNTSVC routine and returns that result.
''' </summary>
Module CONSTS
	
	''' <summary>
	''' A new instance's FixedLengthString fields are Nothing until assigned, so call Initialize
	''' before reading Typ, SerienNr or Version.
	''' </summary>
	Public Structure TheklaType
		Public IP_Addr As String
		Public IP_AddrNM As String
		Public IP_Mask As String
		Public IP_Gate As String
		Public Description As String
		Public LabelNr As String
		''' <summary>
		''' The VBFixedString widths 2, 8 and 4 must match the lengths built in Initialize, so
		''' change both together.
		''' </summary>
		<VBFixedString(2)> Public Typ As Compatibility.VB6.FixedLengthString
		<VBFixedString(8)> Public SerienNr As Compatibility.VB6.FixedLengthString
		<VBFixedString(4)> Public Version As Compatibility.VB6.FixedLengthString
		Public Sub Initialize()
			Me.IP_Addr = ""
			Me.IP_AddrNM = ""
			Me.IP_Mask = ""
			Me.IP_Gate = ""
			Me.Description = ""
			Me.LabelNr = ""
			' Each fixed field starts as spaces filling its declared width rather than as an empty
			' string.
			Me.Typ = New Compatibility.VB6.FixedLengthString(2, " ")
			Me.SerienNr = New Compatibility.VB6.FixedLengthString(8, " ")
			Me.Version = New Compatibility.VB6.FixedLengthString(4, " ")
		End Sub
	End Structure

    Public Const DO_DEBUGMODE As Boolean = False

    Public Const DEBUGstr As String = "DEBUG"

    Public Const AppTitle As String = "SolnoRio-IPConfig"
    ''' <summary>
    ''' Small literal fragments used to build display text piece by piece.
    ''' </summary>
    Public Const sp_0 As String = ""
    Public Const sp_1 As String = " "
    Public Const ul_1 As String = "_"
    Public Const pkt_1 As String = "."
    Public Const tr_1 As String = "-"
    Public Const tr_3 As String = " - "
    Public Const sl_3 As String = " / "
    Public Const dp_1 As String = ":"
    Public Const dp_2l As String = ": "
    Public Const dp_2r As String = " :"
    Public Const az_1 As String = "!"
    Public Const und_1 As String = "&"
    Public Const kl_l As String = "("
    Public Const kl_r As String = ")"
    Public Const ekl_l As String = "["
    Public Const ekl_r As String = "]"
    Public Const gl_1 As String = "="
    Public Const gl_3 As String = " = "
    Public Const hd_2l As String = "<<"
    Public Const hd_2r As String = ">>"
    Public Const pf_4r As String = " -> "
    Public Const pkt_3 As String = "..."
    Public Const pkt_10 As String = ".........."
    Public Const ko_2l As String = ", "
    Public Const char_0 As String = "0"
    Public Const char_8 As String = "8"

    Public Const xSETTINGS As String = "Settings"

    ''' <summary>
    ''' vbntsvc.dll's M16C_crc16, managed in stubs/Win32 (VBNTSVC.vb).
    ''' </summary>
    Public Function M16C_crc16(ByVal bInput As Byte, ByVal iCrc_buff As Short) As Short
        ' Adds no checking or conversion of its own: one byte and the running 16-bit value go in,
        ' and the native routine's value comes back.
        Return VBNTSVC.M16C_crc16(bInput, iCrc_buff)
    End Function

    ''' <summary>
    ''' These are flags and can be combined with Or. For example, mbs_4 Or mbs_32 Or mbs_256 gives a
    ''' Yes/No question whose default button is No.
    ''' </summary>
    Public Const mbs_4 As MsgBoxStyle = vbYesNo
    Public Const mbs_32 As MsgBoxStyle = vbQuestion
    Public Const mbs_48 As MsgBoxStyle = vbExclamation
    Public Const mbs_64 As MsgBoxStyle = vbInformation
    Public Const mbs_256 As MsgBoxStyle = vbDefaultButton2

    Public Const TIMER_START As Integer = 1
    Public Const TIMER_DONE As Integer = 2

    Public Const DC_GET_DATA As Integer = 2

    Public Const DOM_NetManager As String = "DOM NetManager"
    Public Const DOM_RF_NetManager As String = "DOM RF NetManager"

    Public Const TH_AES_RECV As String = "Error message: <AES> received.!"
    Public Const TH_BSY_RECV As String = "Error message: <BSY> received.!"

    Public Const IP_NONE As String = "0.0.0.0"

    Public Const BROADCAST_IP As String = "255.255.255.255"

    Public Const MAX_BUSYCNT As Integer = 3
    Public Const TH_CONFIG_PORT As Integer = 19000
    Public Const TH_NETWORK_PORT As Integer = 19001

    ''' <summary>
    ''' Broadcast codes are a single letter, while the command codes from TH_CMD_ALIVE on are a
    ''' letter followed by an underscore.
    ''' </summary>
    Public Const TH_BC_CMD_DEVICE As String = "D"
    Public Const TH_BC_CMD_ERROR As String = "E"
    Public Const TH_BC_CMD_IP_ASSIGN As String = "P"
    Public Const TH_BC_CMD_VIRGIN As String = "V"

    Public Const TH_CMD_ALIVE As String = "A_"
    Public Const TH_CMD_SETSTATUS As String = "B_"
    Public Const TH_CMD_GETDEVICE As String = "G_"
    Public Const TH_CMD_GETIPPARA As String = "H_"
    Public Const TH_CMD_LOGIN As String = "I_"
    Public Const TH_CMD_GETPUSHPARA As String = "J_"
    Public Const TH_CMD_AESKEY As String = "K_"
    Public Const TH_CMD_SETPUSHPARA As String = "L_"
    Public Const TH_CMD_LOGOUT As String = "O_"
    Public Const TH_CMD_SETPSRVIPPARA As String = "Q_"
    Public Const TH_CMD_GETPSRVIPPARA As String = "R_"
    Public Const TH_CMD_SETDEVICE As String = "S_"
    Public Const TH_CMD_IP_ASSIGN As String = "T_"
    Public Const TH_CMD_VERSION_IO As String = "U_"
    Public Const TH_CMD_GETPROAESKEY As String = "W_"
End Module
