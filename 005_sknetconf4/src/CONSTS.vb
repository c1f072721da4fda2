' Holds the shared records and text constants for device configuration: the device, Thekla and
' line-data structures, separator strings, two-character device type codes, ports and command
' codes. The command codes feed Send_DalbeVioX. A second character of "_" makes a block procedure,
' and only the first character is sent. Each structure holds FixedLengthString fields, which
' default to Nothing, so Initialize must be called on a new instance before those fields are read.
Imports Microsoft.VisualBasic.Compatibility.VB6

Module CONSTS

    Public Structure DeviceType
        Public LineNr As Integer
        Public IP_Adresse As String
        Public IP_SubnetMask As String
        Public IP_Gateway As String
        Public TheklaPara As String
        '125:
        Public ProAESKey32 As String
        Public NetManFlag As Integer
        Public OnlineStatus As Integer
        Public AliveStatus As Integer
        <VBFixedString(2)> Public DeviceTyp As FixedLengthString
        <VBFixedString(8)> Public DeviceSNr As FixedLengthString

        Public Sub Initialize()
            LineNr = 0
            IP_Adresse = sp_0
            IP_SubnetMask = sp_0
            IP_Gateway = sp_0
            TheklaPara = sp_0
            ProAESKey32 = sp_0
            NetManFlag = 0
            OnlineStatus = 0
            ' Starts at -1, while the other two status fields start at 0.
            AliveStatus = -1
            ' Both fixed fields start as spaces of their declared width: 2 and 8 characters, as in
            ' the VBFixedString attributes.
            DeviceTyp = New FixedLengthString(2, sp_1)
            DeviceSNr = New FixedLengthString(8, sp_1)
        End Sub

    End Structure

    Public Structure TheklaType
        Public IP_Adresse As String
        Public Description As String
        'ab 125:
        Public LabelNr As String
        Public LabelNrI As Integer
        <VBFixedString(2)> Public Typ As FixedLengthString
        <VBFixedString(8)> Public SerienNr As FixedLengthString
        <VBFixedString(4)> Public Version As FixedLengthString

        Public Sub Initialize()
            IP_Adresse = sp_0
            Description = sp_0
            ' Text and integer forms of the label number start in step, as "0" and 0.
            LabelNr = "0"
            LabelNrI = 0
            Typ = New FixedLengthString(2, sp_1)
            SerienNr = New FixedLengthString(8, sp_1)
            ' Version gets a 4-character space field, matching its VBFixedString(4).
            Version = New FixedLengthString(4, sp_1)
        End Sub

    End Structure

    ''' <summary>
    ''' Passed as the IP to Send_DalbeVio, this selects the serial link instead of TCP.
    ''' </summary>
    Public Const sp_0 = ""
    Public Const sp_1 = " "
    Public Const pkt_1 = "."
    Public Const ko_2l = ", "
    Public Const dp_1 = ":"
    Public Const dp_2l = ": "
    Public Const gl_1 = "="
    Public Const tr_1 = "-"
    Public Const tr_3 = " - "
    ''' <summary>
    ''' In second position of a command string, this marks a block procedure in Send_DalbeVioX.
    ''' </summary>
    Public Const ul_1 = "_"
    Public Const kl_l = "("
    Public Const kl_r = ")"
    Public Const ekl_l = "["
    Public Const ekl_r = "]"
    Public Const sl_1 = "/"
    Public Const sl_3 = " / "
    Public Const bs_1 = "\"
    Public Const hd_2r = ">>"
    Public Const pf_4r = " -> "
    Public Const char_0 = "0"
    Public Const char_1 = "1"
    Public Const char_8 = "8"

    Public Const xSETTINGS = "Settings"


    ''' <summary>
    ''' The all-F strings are 2 and 8 characters wide, the same widths as the device type and serial
    ''' number fields.
    ''' </summary>
    Public Const x2F = "FF"
    Public Const x8F = "FFFFFFFF"
    Public Const RS232 = "RS232"
    Public Const ELS4_PSRV_TITLE = "ELS4 PSRV"

    Public Const MAX_LINE = 16

    Public Const TIMER_START = 1
    Public Const TIMER_DONE = 2

    Public Const DO_DEBUGMODE = False

    ''' <summary>
    ''' Type codes are two hex characters, the width of DeviceTyp. Send_DalbeVioX turns the type
    ''' into a number with valHexStrB, so letters such as "3C" or "4F" are hex digits and not text.
    ''' </summary>
    Public Const TYP_KNAUFZYLINDER = "11"
    Public Const TYP_STG_MFS = "12"
    Public Const TYP_LESESTEUEREINHEIT = "13"
    Public Const TYP_STG_OEM = "15"

    Public Const TYP_STG_BUT = "16"
    Public Const TYP_PTG_RDR = "18"
    Public Const TYP_STG_ACM1 = "32"
    Public Const TYP_STG_ACM2 = "34"
    Public Const TYP_STG_ACM3 = "36"
    Public Const TYP_PTG_ACM3C = "3C"
    Public Const TYP_STG_ACM3E = "3E"
    Public Const TYP_ACM3_DOM_ITT = "3F"
    Public Const TYP_ZYL_PRO_40 = "40"
    Public Const TYP_ZYL_PRO_41 = "41"
    Public Const TYP_ZYL_PRO_42 = "42"
    Public Const TYP_ZYL_PRO_43 = "43"
    Public Const TYP_ZYL_PRO_49 = "49"
    Public Const TYP_ZYL_PRO_4B = "4B"
    Public Const TYP_ZYL_PRO_4D = "4D"
    Public Const TYP_ZYL_PRO_4F = "4F"
    '128:
    Public Const DOM_NetManager = "DOM NetManager"
    Public Const DOM_RF_NetManager = "DOM RF NetManager"
    Public Const DOM_ITT_NetManager = "DOM ITT NetManager"

    Public Const IP_NONE = "0.0.0.0"
    Public Const BROADCAST_IP = "255.255.255.255"

    Public Const TH_AES_RECV = _
        "Error message: <AES> received.!"
    Public Const TH_BSY_RECV = _
        "Error message: <BSY> received.!"

    ''' <summary>
    ''' Kept as strings because Send_DalbeVio takes the port as text.
    ''' </summary>
    Public Const TH_CONFIG_PORT = "19000"
    Public Const TH_NETWORK_PORT = "19001"

    ''' <summary>
    ''' A one-letter code passed as cmd2 is sent unchanged as a single procedure with the default
    ''' 600 ms timeout, since it has no second character.
    ''' </summary>
    Public Const TH_BC_CMD_DEVICE = "D"
    Public Const TH_BC_CMD_ERROR = "E"
    Public Const TH_BC_CMD_IP_ASSIGN = "P"
    Public Const TH_BC_CMD_VIRGIN = "V"

    ''' <summary>
    ''' These codes end in "_", so they run as block procedures: 500 ms over TCP and 1000 ms on the
    ''' serial link.
    ''' </summary>
    Public Const ITT_CMD_GETSERIALNR = "0_"
    Public Const ITT_CMD_SETDSERVNAMES = "1_"

    ''' <summary>
    ''' Only the letter reaches Send_Command. For example, "A_" sends "A" as a block procedure. A
    ''' second character "8" would instead set bit &amp;H80 on the letter.
    ''' </summary>
    Public Const TH_CMD_ALIVE = "A_"
    Public Const TH_CMD_SETSTATUS = "B_"
    Public Const TH_CMD_GETDEVICE = "G_"
    Public Const TH_CMD_GETIPPARA = "H_"
    ''' <summary>
    ''' Gets 4000 ms in Send_DalbeVioX, the longest timeout.
    ''' </summary>
    Public Const TH_CMD_LOGIN = "I_"
    Public Const TH_CMD_GETPUSHPARA = "J_"
    Public Const TH_CMD_AESKEY = "K_"
    Public Const TH_CMD_SETPUSHPARA = "L_"
    Public Const TH_CMD_LOGOUT = "O_"
    Public Const TH_CMD_SETPSRVIPPARA = "Q_"
    Public Const TH_CMD_GETPSRVIPPARA = "R_"
    Public Const TH_CMD_SETDEVICE = "S_"
    Public Const TH_CMD_IP_ASSIGN = "T_"
    Public Const TH_CMD_GETPROAESKEY = "W_"
    '125:

    Public Structure LineDataType
        Public ipHex8 As String
        Public portHex4 As String
        Public ip As String
        Public port As Integer

        Public Sub Initialize()
            ' Zero-filled to fixed widths of 8 and 4 characters, with the address set to IP_NONE
            ' and the port to 0.
            ipHex8 = StringS("0", 8)
            portHex4 = StringS("0", 4)
            ip = IP_NONE
            port = 0
        End Sub
    End Structure

End Module
