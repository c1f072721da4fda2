' Defines fixed command codes and settings for talking to networked devices. There are Integer
' modes that choose which parts of a host reply are awaited. There are TCP port numbers held as
' text, two-character command prefixes, and one- to three-character command codes. Nothing here
' runs. Code elsewhere uses these values, so each text must stay exactly as written, including its
' case and any trailing or non-ASCII character.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Module DC_CMD
    '-Telio/Theta/Thetaline network connection
    Public Const DC_GET_SHORTACK_AND_DATA% = 0 ' for host-communication (els541.exe)
    Public Const DC_GET_SHORTACK% = 1 ' for host-communication (els542.exe)
    Public Const DC_GET_DATA% = 2 ' for host-communication (els542.exe)
    Public Const DC_SEND_ONLY% = 3 ' for host-communication (els542.exe)

    Public Const DC_STRING_STATUS1$ = "STATUS 1"

    ' Telio/Theta TCP/IP definitions
    Public Const TH_CONFIG_PORT$ = "19000"
    Public Const TH_NETWORK_PORT$ = "19001"
    Public Const TH_BC_CMD_DEVICE$ = "D"
    Public Const TH_BC_CMD_ERROR$ = "E"
    Public Const TH_BC_CMD_IP_ASSIGN$ = "P"
    Public Const TH_BC_CMD_VIRGIN$ = "V"

    ''' <summary>
    ''' Every prefix in this block has two characters: a capital letter followed by "_".
    ''' </summary>
    Public Const TH_CMD_ALIVE$ = "A_"
    Public Const TH_CMD_SETSTATUS$ = "B_"
    Public Const TH_CMD_GETDEVICE$ = "G_"
    Public Const TH_CMD_GETIPPARA$ = "H_"
    Public Const TH_CMD_LOGIN$ = "I_"
    Public Const TH_CMD_GETPUSHPARA$ = "J_"
    Public Const TH_CMD_AESKEY$ = "K_"
    Public Const TH_CMD_SETPUSHPARA$ = "L_"
    Public Const TH_CMD_LOGOUT$ = "O_"
    Public Const TH_CMD_SETPSRVIPPARA$ = "Q_"
    Public Const TH_CMD_GETPSRVIPPARA$ = "R_"
    Public Const TH_CMD_SETDEVICE$ = "S_"
    Public Const TH_CMD_IP_ASSIGN$ = "T_"
    Public Const TH_CMD_GETPROAESKEY$ = "W_"
    ' a.8

    ' a1103 Telio/Theta Commands

    Public Const DC_CMD_LOGOUT$ = "0" '30
    Public Const DC_CMD_TESTMODE_OFF$ = "1" '31 No Acknowledge
    Public Const DC_CMD_TESTMODE_ON$ = "2" '32

    Public Const DC_CMD_GET_IDG_PRODDATA$ = "3"
    Public Const DC_CMD_WRITE_IDG_DATA$ = "4"

    Public Const DC_CMD_WRITE_IDG_TYP$ = "5"
    Public Const DC_CMD_WRITE_IDG_PRODDATA$ = "6"

    ''' <summary>
    ''' DC_CMD_OTHER_BI_CMD and DC_CMD_OTHER_PTG_CMD below both hold "9", so the code alone does not
    ''' tell these two cases apart.
    ''' </summary>
    Public Const DC_CMD_OTHER_BI_CMD$ = "9"
    ''' <summary>
    ''' These BI_CMD values are Integers, not Strings, unlike the DC_CMD codes around them.
    ''' </summary>
    Public Const BI_CMD_READ_INPUTS% = 23
    Public Const BI_CMD_SHORT_DISTANCE% = 28

    Public Const BI_CMD_WRITE_IDG_TYP% = 85
    Public Const BI_CMD_READ_IDG_TYP% = 86

    Public Const DC_CMD_OTHER_PTG_CMD$ = "9"

    Public Const DC_CMD_SETEPROM$ = "B" '42
    Public Const DC_CMD_GETEPROM$ = "C" '43
    Public Const DC_CMD_SETDATETIME$ = "D" '44
    Public Const DC_CMD_GETDATETIME$ = "E" '45
    Public Const DC_CMD_SETTRANSPONDER$ = "F" '46
    Public Const DC_CMD_DELETEKEY$ = "G" '47
    Public Const DC_CMD_DELETEALLKEYS$ = "H" '48
    Public Const DC_CMD_GETHIGHLEVEL_ALL$ = "I" '49
    Public Const DC_CMD_GETLOWLEVEL_ALL$ = "J" '4A
    Public Const DC_CMD_SETFEIERTAGE$ = "K" '4B
    Public Const DC_CMD_SETZEITZONEN$ = "L"
    Public Const DC_CMD_OPENDOOR$ = "M" '4D
    Public Const DC_CMD_GETSERIALNO$ = "N" '4E Serien #
    Public Const DC_CMD_SETCOPR$ = "P" '50
    Public Const DC_CMD_GETVERSION$ = "Q" '51
    Public Const DC_CMD_TUERSTATUS$ = "R" '52
    Public Const DC_CMD_SETDEVICEDESC$ = "S1"
    Public Const DC_CMD_SETKEYDESC$ = "S2" '53
    Public Const DC_CMD_GETCARDS$ = "T" '54
    Public Const DC_CMD_GETCARD_U$ = "U" '55 first
    ''' <summary>
    ''' "S" is also the first character of "S1", "S2", "S8" and "S8X". Code that matches by leading
    ''' characters must test the longer codes before this one.
    ''' </summary>
    Public Const DC_CMD_GETCARD_S$ = "S" '53 next
    Public Const DC_CMD_GETHIGHLEVEL$ = "V" '56
    Public Const DC_CMD_GETLOWLEVEL$ = "W" '57
    Public Const DC_CMD_SOFTRESET$ = "X" '58 No Reply
    Public Const DC_CMD_READPAGE$ = "Y" '59
    Public Const DC_CMD_READPAGE_4$ = "L8"
    Public Const DC_CMD_SETSPSCONST$ = "T8"
    Public Const DC_CMD_SENDTOHOST$ = ">"
    Public Const DC_CMD_GETDEVICEINFO$ = "A8"
    Public Const DC_CMD_GETDEVICES$ = "B8"
    Public Const DC_CMD_GETEVENTDEVICES$ = "O8"
    Public Const DC_CMD_GETDEVICES_V3X$ = "P8X"
    Public Const DC_CMD_DELETELIST$ = "C8"
    ''' <summary>
    ''' The three list flags are two-digit texts whose numbers, 1, 2 and 4, are powers of two.
    ''' </summary>
    Public Const LISTFLAG_DEVICES$ = "01" ' see <DC_CMD_DELETELIST>
    Public Const LISTFLAG_KEYS$ = "02" ' see <DC_CMD_DELETELIST>
    Public Const LISTFLAG_EVENTS$ = "04" ' see <DC_CMD_DELETELIST>
    Public Const DC_CMD_SETPDATRANSPONDER$ = "D8"
    Public Const DC_CMD_GETTRANSPONDERINFO$ = "E8"
    Public Const DC_CMD_SPS_DATA$ = "F8"
    Public Const DC_CMD_SPS_TABELLE$ = "G8"
    Public Const DC_CMD_SETNAEPROM$ = "J8"
    Public Const DC_CMD_GETNAEPROM$ = "K8"
    Public Const DC_CMD_SETFERIEN$ = "P8"
    Public Const DC_CMD_SETGETSERVICE$ = "Q8"
    Public Const DC_CMD_SENDAUTHENT$ = "S8"

    ' a1103
    Public Const DC_CMD_GETADDONCONFIG$ = "S8X"
    ''' <summary>
    ''' These three codes have no type suffix, unlike the rest of the module.
    ''' </summary>
    Public Const DC_CMD_SETADDONREADER = "U8"
    Public Const DC_CMD_GETADDONREADER = "V8"
    Public Const DC_CMD_SETUMSTATUS = "X8"

    Public Const DC_CMD_MODEM_CONNECT$ = "&"
    Public Const DC_CMD_MODEM_DISCONNECT$ = "%"

    ''' <summary>
    ''' These two are full message texts rather than command codes.
    ''' </summary>
    Public Const TH_AES_RECV$ = "Error message: <AES> received.!"
    Public Const TH_BSY_RECV$ = "Error message: <BSY> received.!"

    ' a.8

    ' RF/PTG/PRO Commands 
    Public Const DC_CMD_PRO_SETKEYINDEX$ = "M°"
    Public Const DC_CMD_PRO_DELKEYINDEX$ = "Z"
    Public Const DC_CMD_PRO_DELKEYINDEX_ALL$ = "F8°"
    Public Const DC_CMD_PRO_SETBLACKLIST$ = "V°"
    Public Const DC_CMD_PRO_DELBLACKLIST$ = "U°"
    Public Const DC_CMD_PRO_DELBLACKLIST_ALL$ = "W°"
    Public Const DC_CMD_PRO_SETTRSPMODE$ = "H8°"
    Public Const DC_CMD_PRO_SETDEVICEPARA$ = "Q8°"
    Public Const DC_CMD_PRO_GETDEVICEPARA$ = "R8°"
    Public Const DC_CMD_PRO_SETIDDATA$ = "U8°"
    Public Const DC_CMD_PRO_OPENDOOR$ = "M8°"
    Public Const DC_CMD_PRO_SHUTDOWN_RF$ = "G8°"
    Public Const DC_CMD_PRO_GETBATTERYDATA$ = "S8°"

    ' a1007
    Public Const DC_CMD_ACM3_SETKEYINDEX$ = "O8³"
    Public Const DC_CMD_ACM3_DELKEYINDEX$ = "E8³"
    Public Const DC_CMD_ACM3_DELKEYINDEX_ALL$ = "G8³"
    Public Const DC_CMD_ACM3_SETBLACKLIST$ = "B8³"
    Public Const DC_CMD_ACM3_DELBLACKLIST$ = "A8³"
    Public Const DC_CMD_ACM3_DELBLACKLIST_ALL$ = "C8³"
    Public Const DC_CMD_ACM3_SETTRSPMODE$ = "J8³"
    Public Const DC_CMD_ACM3_SETIDDATA$ = "M8³"
    Public Const DC_CMD_ACM3F_ACCESS_CHANGED$ = "0³"
    Public Const DC_CMD_ACM3E_WRITEVALIDTO$ = "3³"

    ''' <summary>
    ''' This code carries the "³" ending even though its name also contains PRO.
    ''' </summary>
    Public Const DC_CMD_PRO_ACM3_EVTXMODE$ = "4³"
    Public Const DC_CMD_TUERSTATUS_2$ = "R²"

    Public Const DC_CMD_PRO_SETVEPROM$ = "C8°"
    Public Const DC_CMD_PRO_GETVEPROM$ = "D8°"

End Module
