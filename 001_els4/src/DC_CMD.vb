' Holds the command codes and related values used when talking to devices; the module has only
' public constants and no code. Most codes are short strings, grouped by the device family named
' in the nearby comments, while the DC_GET_ and BI_CMD_ values are integers. Several groups reuse
' a base code with a trailing "°" or "³" marker, and some values appear under more than one name.
' A prefix match on a base code would therefore also match its marked or longer variants.
Option Strict Off
Option Explicit On

Module DC_CMD
    ' 2006-12-01 V745 1.5.1.2 update

    ' DC_Thread
    Public Const DC_GET_SHORTACK_AND_DATA As Integer = 0
    ''' <summary>
    ''' With DC_GET_SHORTACK_AND_DATA at 0, the four modes take the distinct values 0 through 3.
    ''' </summary>
    Public Const DC_GET_SHORTACK As Integer = 1
    Public Const DC_GET_DATA As Integer = 2
    Public Const DC_SEND_ONLY As Integer = 3

    Public Const DC_STRING_STATUS1 As String = "STATUS 1"

    ' IRS AS4
    Public Const TH_CONFIG_PORT As String = "19000"
    ''' <summary>
    ''' Both ports are held as digit text rather than numbers, so any numeric use needs a
    ''' conversion.
    ''' </summary>
    Public Const TH_NETWORK_PORT As String = "19001"
    ''' <summary>
    ''' The broadcast codes are single letters, each used once in this group.
    ''' </summary>
    Public Const TH_BC_CMD_DEVICE As String = "D"
    Public Const TH_BC_CMD_ERROR As String = "E"
    Public Const TH_BC_CMD_IP_ASSIGN As String = "P"
    Public Const TH_BC_CMD_VIRGIN As String = "V"

    ' ITT
    Public Const ITT_CMD_GETSERIALNR As String = "0_"
    ''' <summary>
    ''' The ITT codes and the IRS 3G codes below all have one character followed by an underscore.
    ''' </summary>
    Public Const ITT_CMD_SETDSERVNAMES As String = "1_"

    ' IRS 3G
    Public Const TH_CMD_ALIVE As String = "A_"
    ''' <summary>
    ''' Each letter appears only once among these TH_CMD_ codes, so the letter alone picks the
    ''' command within the group.
    ''' </summary>
    Public Const TH_CMD_SETSTATUS As String = "B_"
    Public Const TH_CMD_GETDEVICE As String = "G_"
    Public Const TH_CMD_GETIPPARA As String = "H_" 'IP_Para_send
    Public Const TH_CMD_LOGIN As String = "I_"
    Public Const TH_CMD_GETPUSHPARA As String = "J_"
    Public Const TH_CMD_AESKEY As String = "K_"
    Public Const TH_CMD_SETPUSHPARA As String = "L_"
    Public Const TH_CMD_LOGOUT As String = "O_"
    Public Const TH_CMD_SETPSRVIPPARA As String = "Q_" 'IP_Para_receive
    Public Const TH_CMD_GETPSRVIPPARA As String = "R_" 'IP_Para_send
    Public Const TH_CMD_SETDEVICE As String = "S_"
    Public Const TH_CMD_IP_ASSIGN As String = "T_"

    Public Const TH_CMD_VERSION_IO As String = "U_" 'PDA READ
    Public Const TH_CMD_GETPROAESKEY As String = "W_"

    ' Befehle zum Einloggen und Ausloggen
    Public Const DC_CMD_LOGOUT As String = "0"

    ' Befehle für Bauteilprüfung 1, IDGs
    Public Const DC_CMD_TESTMODE_OFF As String = "1" 'IDG
    ''' <summary>
    ''' The component-test commands are the single digits "1" to "6", next to "0" for logout.
    ''' </summary>
    Public Const DC_CMD_TESTMODE_ON As String = "2"  'IDG
    Public Const DC_CMD_GET_IDG_PRODDATA As String = "3"

    Public Const DC_CMD_WRITE_IDG_DATA As String = "4"
    Public Const DC_CMD_WRITE_IDG_TYP As String = "5"
    Public Const DC_CMD_WRITE_IDG_PRODDATA As String = "6"

    ''' <summary>
    ''' Has the same value "9" as DC_CMD_OTHER_PTG_CMD, so any comparison against one also matches
    ''' the other.
    ''' </summary>
    Public Const DC_CMD_OTHER_BI_CMD As String = "9"

    ''' <summary>
    ''' These are integer command numbers, unlike the string codes around them.
    ''' </summary>
    Public Const BI_CMD_READ_INPUTS As Integer = 23 'IDG: 0 0 7 08 
    Public Const BI_CMD_SHORT_DISTANCE As Integer = 28
    Public Const BI_CMD_WRITE_IDG_TYP As Integer = 85 'IDG: 5 0 8 85 03 00
    Public Const BI_CMD_READ_IDG_TYP As Integer = 86 ' 561

    ' Befehle mit Extension für PTGpro
    Public Const DC_CMD_OTHER_PTG_CMD As String = "9"  ' Hauptmenü PTGpro

    ''' <summary>
    ''' The PTGpro menu codes are single letters. Several letters come back with an "8" after them
    ''' or a "°" or "³" marker as separate commands, for example "M", "M8", "M8°" and "M8³".
    ''' </summary>
    Public Const DC_CMD_SETEPROM As String = "B"      ' dito
    Public Const DC_CMD_GETEPROM As String = "C"      ' dito

    Public Const DC_CMD_SETDATETIME As String = "D"   ' dito
    Public Const DC_CMD_GETDATETIME As String = "E"   ' dito

    Public Const DC_CMD_SETTRANSPONDER As String = "F"     ' dito (PDA)
    Public Const DC_CMD_DELETEKEY As String = "G"          ' dito
    Public Const DC_CMD_DELETEALLKEYS As String = "H"      ' dito

    Public Const DC_CMD_GETHIGHLEVEL_ALL As String = "I"            ' ADCS
    Public Const DC_CMD_GETLOWLEVEL_ALL As String = "J"             ' ADCS
    Public Const DC_CMD_SETFEIERTAGE As String = "K"          ' dito ELS 3.5 sp3
    Public Const DC_CMD_SETZEITZONEN As String = "L"          ' dito

    Public Const DC_CMD_OPENDOOR As String = "M"         ' dito

    Public Const DC_CMD_GETSERIALNO As String = "N"      ' dito
    Public Const DC_CMD_SETCOPR As String = "P"          ' orig: PROGRAMMZAEHLER+RUECKSETZEN
    Public Const DC_CMD_GETVERSION As String = "Q"       ' dito

    Public Const DC_CMD_TUERSTATUS As String = "R"     ' dito 
    Public Const DC_CMD_SETDEVICEDESC As String = "S1"   ' organisationseinheit
    Public Const DC_CMD_SETKEYDESC As String = "S2"      ' Mitarbeiter
    Public Const DC_CMD_GETCARDS As String = "T"         ' dito

    Public Const DC_CMD_GETCARD_U As String = "U"          ' dito (ENCRYPT)
    ''' <summary>
    ''' Shares its first letter with "S1", "S2", "S8" and "S8X", so only a whole-string comparison
    ''' tells them apart.
    ''' </summary>
    Public Const DC_CMD_GETCARD_S As String = "S"          ' dito (ENCRYPT)

    Public Const DC_CMD_GETHIGHLEVEL As String = "V"       ' dito
    Public Const DC_CMD_GETLOWLEVEL As String = "W"        ' dito
    Public Const DC_CMD_SOFTRESET As String = "X"          ' dito

    ' PTGpro specific
    Public Const DC_CMD_READPAGE As String = "Y"           ' dito
    Public Const DC_CMD_WRITEPAGE As String = "Z"          ' dito

    ' SPS-Master
    Public Const DC_CMD_READPAGE_4 As String = "L8"           ' dito
    Public Const DC_CMD_SETSPSCONST As String = "T8"          ' dito
    Public Const DC_CMD_CRYPT_HITAG_S As String = "W8"        ' dito 
    Public Const DC_CMD_WRITEPAGE_4 As String = "Z8"          ' dito
    ''' <summary>
    ''' This code and the "&amp;" and "%" modem codes below are single punctuation characters rather
    ''' than letters.
    ''' </summary>
    Public Const DC_CMD_SENDTOHOST As String = ">"
    Public Const DC_CMD_GETDEVICEINFO As String = "A8"     ' type: device_info
    ''' <summary>
    ''' A single digit like the test-mode codes, but distinct from all of them.
    ''' </summary>
    Public Const DC_CMD_GETDEVICEINFO2 As String = "7"     ' type: ID_Version

    ' Packet sniffing commands
    Public Const DC_CMD_GETDEVICES As String = "B8"
    Public Const DC_CMD_GETEVENTDEVICES As String = "O8"
    ''' <summary>
    ''' "P8X" begins with "P8", which is DC_CMD_SETFERIEN, and "S8X" begins with "S8", which is
    ''' DC_CMD_SENDAUTHENT. A check on the leading characters of the shorter code would also accept
    ''' the longer one.
    ''' </summary>
    Public Const DC_CMD_GETDEVICES_V3X As String = "P8X"
    ''' <summary>
    ''' "C8" is also the value of DC_CMD_PRO_SETVEPROM at the end of this module.
    ''' </summary>
    Public Const DC_CMD_DELETELIST As String = "C8"

    ''' <summary>
    ''' The list flags are the two-character texts of 1, 2, 4 and 8. Each is a different power of
    ''' two, so any set of them adds up to a unique total.
    ''' </summary>
    Public Const LISTFLAG_DEVICES As String = "01"
    Public Const LISTFLAG_KEYS As String = "02"
    Public Const LISTFLAG_EVENTS As String = "04"
    Public Const LISTFLAG_BLACKLIST As String = "08"

    ''''''''' Spezialbefehle '''''''''''''
    ' PDA only
    Public Const DC_CMD_SETPDATRANSPONDER As String = "D8"    ' Transponder für pda vorbereiten
    ''' <summary>
    ''' The "D8" above is also the value of DC_CMD_PRO_GETVEPROM.
    ''' </summary>
    Public Const DC_CMD_GETTRANSPONDERINFO As String = "E8"   ' transponder-info verarbeiten

    ' SPS commands
    Public Const DC_CMD_SPS_DATA As String = "F8"
    Public Const DC_CMD_SPS_TABELLE As String = "G8"

    'ELS4 READER_AS_DEFAULT  READER_Third_PARTY
    Public Const DC_CMD_SETNAEPROM As String = "J8"
    Public Const DC_CMD_GETNAEPROM As String = "K8"

    Public Const DC_CMD_SETFERIEN As String = "P8"
    Public Const DC_CMD_SETGETSERVICE As String = "Q8"

    ' SPS Master
    Public Const DC_CMD_SENDAUTHENT As String = "S8"
    Public Const DC_CMD_GETADDONCONFIG As String = "S8X"

    ' slave only:
    Public Const DC_CMD_SETADDONREADER As String = "U8"
    Public Const DC_CMD_GETADDONREADER As String = "V8"

    'ums
    Public Const DC_CMD_SETUMSTATUS As String = "X8"

    '' System commands
    Public Const DC_CMD_MODEM_CONNECT As String = "&"
    Public Const DC_CMD_MODEM_DISCONNECT As String = "%"

    ' IRS Settings
    Public Const TH_AES_RECV As String = "Error message: <AES> received.!"
    ''' <summary>
    ''' These are full message texts, not codes; they differ only in the three-letter tag inside the
    ''' angle brackets.
    ''' </summary>
    Public Const TH_BSY_RECV As String = "Error message: <BSY> received.!"

    ' StarView
    Public Const DC_CMD_PRO_GETEVENTS As String = "I°" ' PROGRAMMRADKREUZ_RECHTS
    ''' <summary>
    ''' StarView codes end in "°", and several repeat the letters of an "8" code, for example "E8°"
    ''' next to "E8" and "E8³", so the marker is part of the code. "°" and "³" are outside ASCII, so
    ''' their bytes depend on the text encoding used when the code is sent.
    ''' </summary>
    Public Const DC_CMD_PRO_SETEVENTS_ALL As String = "J°" ' PROGRAMMRADKREUZ_LINKS
    Public Const DC_CMD_PRO_GETAESKEY As String = "O°" ' WARTUNG
    Public Const DC_CMD_PRO_SENDAUTHENT As String = "R°" ' SET_IDPARA ToZEITZONEN U_ALL DC_SET_ZEITZONE U_ALL
    Public Const DC_CMD_PRO_SETKEYINDEX As String = "M°"
    Public Const DC_CMD_PRO_DELKEYINDEX_ALL As String = "F8°"
    ''' <summary>
    ''' Has no "°" marker, although it sits among the StarView codes. It is therefore a different
    ''' string from DC_CMD_PRO_OPENDOOR "M8°".
    ''' </summary>
    Public Const DC_CMD_PDA_SETBLACKLIST As String = "M8" ' WARTUNG_UEBERTRAGEN 1 Byte
    Public Const DC_CMD_PRO_SETBLACKLIST As String = "V°" ' WARTUNG_EEPROMLOESCHEN 1 Byte
    Public Const DC_CMD_PRO_DELBLACKLIST_ALL As String = "W°"
    Public Const DC_CMD_PRO_GETEVENTCNT As String = "E8°"
    Public Const DC_CMD_PRO_SETTRSPMODE As String = "H8°"
    Public Const DC_CMD_PRO_SETDEVICEPARA As String = "Q8°" ' S8 health = ""link_lost (3), "watch_dog" (2), "button" (1)
    Public Const DC_CMD_PRO_GETDEVICEPARA As String = "R8°" ' S8 health = ""link_lost (3), "watch_dog" (2), "button" (1)
    Public Const DC_CMD_PRO_SETIDDATA As String = "U8°" ' S8' dispolib_flags (1), reader_timeout (1)
    Public Const DC_CMD_PRO_OPENDOOR As String = "M8°"
    Public Const DC_CMD_PRO_GETBATTERYDATA As String = "S8°"
    Public Const DC_CMD_PRO_SETRFNMCFG As String = "N8°"

    'ACM3
    Public Const DC_CMD_ACM3_SETKEYINDEX As String = "O8³" ' PROGRAMMRADKREUZ_RECHTS
    ''' <summary>
    ''' ACM3 codes end in "³". Their letter-and-8 bodies such as "O8", "Y8" and "E8" also occur in
    ''' other groups, so only the marker separates them.
    ''' </summary>
    Public Const DC_CMD_ACM3_GETKEYINDEX As String = "Y8³" ' PROGRAMMRADKREUZ_RECHTS
    Public Const DC_CMD_ACM3_DELKEYINDEX As String = "E8³" ' PROGRAMMRADKREUZ_RECHTS
    Public Const DC_CMD_ACM3_DELKEYINDEX_ALL As String = "G8³"

    Public Const DC_CMD_ACM3_SETBLACKLIST As String = "B8³"
    Public Const DC_CMD_ACM3_GETBLACKLIST As String = "D8³"
    Public Const DC_CMD_ACM3_DELBLACKLIST As String = "A8³"
    Public Const DC_CMD_ACM3_DELBLACKLIST_ALL As String = "C8³"

    Public Const DC_CMD_ACM3_SETTRSPMODE As String = "J8³"
    Public Const DC_CMD_ACM3_GETTRSPMODE As String = "K8³"

    Public Const DC_CMD_ACM3_SETIDDATA As String = "M8³"
    Public Const DC_CMD_ACM3_GETIDDATA As String = "N8³"
    ''' <summary>
    ''' Unlike the ACM3 codes above, this code and the digit codes "1³", "3³" and "4³" have no "8"
    ''' before the marker.
    ''' </summary>
    Public Const DC_CMD_PDA_SET_ACM3_IDDATA As String = "O³" ' WARTUNG_UEBERTRAGEN
    Public Const DC_CMD_ACM3_WRITEBLOCK_224 As String = "1³" ' WARTUNG_UEBERTRAGEN
    Public Const DC_CMD_ACM3E_WRITEVALIDTO As String = "3³" ' WARTUNG_UEBERTRAGEN
    Public Const DC_CMD_PRO_ACM3_EVTXMODE As String = "4³"

    ''' <summary>
    ''' "C8" and "D8" repeat DC_CMD_DELETELIST and DC_CMD_SETPDATRANSPONDER exactly, with no marker,
    ''' so they match those names in any comparison.
    ''' </summary>
    Public Const DC_CMD_PRO_SETVEPROM As String = "C8" 'WARTUNG_UEBERTRAGEN
    Public Const DC_CMD_PRO_GETVEPROM As String = "D8" 'WARTUNG_UEBERTRAGEN

End Module
