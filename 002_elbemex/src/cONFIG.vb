' Holds constants and VB6-style record structures shared across the program. The constants include
' text length limits, setting key names, window, message-box and color numbers, language numbers,
' and short punctuation and SQL fragments. They also include database table and view names, all
' qualified with the "quadalin." schema. The structures mark sizes with VBFixedArray and
' VBFixedString, but those attributes allocate nothing by themselves. Each structure's Initialize
' must therefore be called before its arrays or fixed strings are used, or those fields stay
' Nothing. SendDeviceType's Initialize also calls Initialize on its embedded DeviceType.
' MAX_FEIERTAG (16) and MAX_ZEITZONE (32) are reused as buffer sizes inside the structures, so
' changing either one also changes those layouts.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.ServiceProcess

Module CONFIG
    ''' <summary>
    ''' MAX_TEXTLEN is ten times CLR_TEXTLEN. Both are Integer (Int32), so 60000 fits without
    ''' overflow.
    ''' </summary>
    Public Const MAX_TEXTLEN% = 60000
    Public Const CLR_TEXTLEN% = 6000

    Public Const FIREBIRD_SERVER$ = "Firebird Server"
    Public Const DOMELSDBA$ = "DOMELSDBA"

    Public Const PARAMETER$ = "Parameter"

    Public Const MAX_ZUGRIFFSRECHTE% = 60

    ''' <summary>
    ''' Five of these six key texts contain a "#" character; CHECK_ALARM_EVENT is the only one
    ''' without it.
    ''' </summary>
    Public Const CHECK_TCP_EVENT$ = "CHECK_TCP_EVENT_#"
    Public Const CHECK_PSRV_FILE$ = "CHECK_PSRV_FILE_#"
    Public Const SAVE_PSRV_RTF$ = "SAVE_PSRV_RTF_#"
    Public Const LINE_X_CHECKCMD$ = "LINE_#_CHECKCMD"
    Public Const LINE_X_UMMELD$ = "LINE_#_UMMELD"
    Public Const CHECK_ALARM_EVENT$ = "CHECK_ALARM_EVENT"

    Public Const NETMANAGER_NAME$ = "[DOM NetManager]"
    Public Const RF_NETMANAGER_NAME$ = "[DOM RF NetManager]"
    Public Const ITT_NETMANAGER_NAME$ = "[DOM ITT NetManager]"

    Public Const P_FILE_EOF$ = "EOF"
    Public Const P_FILE_CLS$ = "CLS"

    Public Const ONL_WINDOWSTATE$ = "onlineF_WindowState"

    ''' <summary>
    ''' These module-level Integers 0, 1 and 2 are what unqualified uses of these names resolve to
    ''' inside this project.
    ''' </summary>
    Public Const vbNormal% = 0
    Public Const vbMinimized% = 1
    Public Const vbMaximized% = 2

    ''' <summary>
    ''' Each suffix equals the numeric value of its MsgBoxStyle member, so the values can be
    ''' combined with Or. For example, mbs_4 Or mbs_32 gives 36, a Yes/No box with a question icon.
    ''' </summary>
    Public Const mbs_3 As MsgBoxStyle = MsgBoxStyle.YesNoCancel
    Public Const mbs_4 As MsgBoxStyle = MsgBoxStyle.YesNo
    Public Const mbs_16 As MsgBoxStyle = MsgBoxStyle.Critical
    Public Const mbs_32 As MsgBoxStyle = MsgBoxStyle.Question
    Public Const mbs_48 As MsgBoxStyle = MsgBoxStyle.Exclamation
    Public Const mbs_64 As MsgBoxStyle = MsgBoxStyle.Information
    Public Const mbs_256 As MsgBoxStyle = MsgBoxStyle.DefaultButton2

    ''' <summary>
    ''' The values lie in 0 to 15, the index range of VB's QBColor. There are no constants here for
    ''' 7, 8, 10 and 11.
    ''' </summary>
    Public Const COL_SCHWARZ% = 0
    Public Const COL_D_BLAU% = 1
    Public Const COL_D_GRUEN% = 2
    Public Const COL_TUERKIS% = 3
    Public Const COL_D_ROT% = 4
    Public Const COL_D_VIOLETT% = 5
    Public Const COL_OCKER% = 6
    Public Const COL_BLAU% = 9
    Public Const COL_ROT% = 12
    Public Const COL_VIOLETT% = 13
    Public Const COL_GELB% = 14
    Public Const COL_WEISS% = 15

    ''' <summary>
    ''' These are Const Booleans, so an If on them is decided when the program is compiled.
    ''' </summary>
    Public Const NODEBUG As Boolean = False
    Public Const XDEBUG As Boolean = True

    ''' <summary>
    ''' This is a Format pattern of ten "#" digit placeholders. "#" does not pad, so Format(42,
    ''' fm_10) gives "42", not a ten-character text.
    ''' </summary>
    Public Const fm_10$ = "##########"

    Public Const Handheld_ComPort$ = "Handheld_ComPort"
    Public Const DeviceXX_ComPort$ = "DeviceXX_ComPort"
    Public Const Mod_ISDN_ComPort$ = "Mod_ISDN_ComPort"

    Public Const x60_DeviceCount$ = "x60DeviceCount"

    Public Const Repeat_FailedCmd$ = "RepeatFailedCmd"
    Public Const Shut_Down_RF$ = "ShutDownRF"

    Public Const Write_Logfile$ = "WriteLogFile"

    Public Const Multi_Line$ = "MultiLine"

    Public Const OEM_Com_Settings$ = "OEM_ComSettings"
    Public Const BUT_Com_Settings$ = "BUT_ComSettings"
    Public Const KDS_Com_Settings$ = "KDS_ComSettings"
    Public Const PTG_Com_Settings$ = "PTG_ComSettings"
    Public Const ACM_Com_Settings$ = "ACM_ComSettings"
    Public Const PRO_Com_Settings$ = "PRO_ComSettings"

    ''' <summary>
    ''' TIMER_START and TIMER_DONE are distinct Integers, 1 and 2; neither is 0.
    ''' </summary>
    Public Const TIMER_START% = 1
    Public Const TIMER_DONE% = 2

    ''' <summary>
    ''' Powers of two, so several can share one Integer and be tested with And. For example,
    ''' CHECK_LOW_LEVEL Or CHECK_HIGH_LEVEL_SolnoRio = 9.
    ''' </summary>
    Public Const CHECK_LOW_LEVEL% = 1
    Public Const CHECK_HIGH_LEVEL% = 2
    Public Const CHECK_LOW_LEVEL_SolnoRio% = 4
    Public Const CHECK_HIGH_LEVEL_SolnoRio% = 8

    Public Const TCP_IP_ON_ACCESS$ = "TCP_IP_ON_ACCESS"

    Public Const EVT4_DB$ = "evt4.db"
    Public Const EVT4_FDB$ = "evt4.fdb"
    Public Const EVT4_EXPORT_EXE$ = "evt4-export.exe"
    Public Const ELS4_DBN$ = "els4db"
    Public Const ELS4_DBF$ = "els4"
    Public Const ELS4_DB_TITLE$ = "DOM ELS4"
    Public Const ELS4_LINE_ERRFILE$ = "elbemex.err"
    Public Const ELS4_PSRV$ = "ELS4 PSRV"

    Public Const NOTEPAD_EXE$ = "Notepad.exe"
    Public Const ELS4_LINE_EXE$ = "elbemex.exe"

    Public Const ONL_RUNNING$ = "onlineF_Running"
    Public Const ONL_RUNNING_1$ = "onlineF_Running_1"

    ''' <summary>
    ''' -1 stays distinct from any line number of zero or above.
    ''' </summary>
    Public Const ALL_LINES% = -1

    ''' <summary>
    ''' The language numbers run from 1 to 7 without gaps, and LG_UNDEF is the highest.
    ''' </summary>
    Public Const LG_GR% = 1
    Public Const LG_UK% = 2
    Public Const LG_NL% = 3
    Public Const LG_FR% = 4
    Public Const LG_SP% = 5
    Public Const LG_IT% = 6
    Public Const LG_UNDEF% = 7

    ' a.13 (gr1203)
    Public Const MAX_LIST_ENTRIES$ = "S1"
    Public Const MAX_LIST_MONTHS$ = "S2"
    Public Const AUTODB_MASTERCARD$ = "S3"
    Public Const ELS_LANGUAGE$ = "S4"
    Public Const ELS_XDEVICES$ = "S5"
    Public Const EREIGNIS_EXPORT_ZEIT$ = "S6"
    Public Const PRO_OBJECT_PWD$ = "I4"
    Public Const MAX_EVT_EREIGNISSE$ = "I5"
    Public Const PTG_CUSTOM_NO$ = "I6"
    Public Const BUT_OBJECT_ID$ = "I7"
    Public Const DB_I8_VERSION$ = "I8"
    Public Const EVENTS_DELETED_DATE$ = "D1"
    Public Const KARTE_BEZEICHNER$ = "C1"
    Public Const LESER_BEZEICHNER$ = "C2"
    Public Const GRUPPE_BEZEICHNER$ = "C3"
    Public Const EREIGNIS_EXPORT_FILTER$ = "C4"
    Public Const EREIGNIS_EXPORT_ORDNER$ = "C5"
    Public Const BATTERY_DEPASSIV_PARAMS$ = "C6"
    ' a.13
    Public Const KUNDE_BEZEICHNER$ = "C8"
    ' a.8

    Public Const GU_BIS_ENDE$ = "-12-31 23:50:59"

    ''' <summary>
    ''' GU_JAHRPLUS is a plain count of years, 25.
    ''' </summary>
    Public Const GU_JAHRPLUS% = 25

    ''' <summary>
    ''' MAX_FEIERTAG also sizes every PSrvFileType array, DeviceType.SP_EreigLogs and
    ''' ModemType.DialDays. MAX_ZEITZONE sizes DeviceType.PRO_AESKey32.
    ''' </summary>
    Public Const MAX_FEIERTAG% = 16
    Public Const MAX_ZEITZONE% = 32

    Public Const ADR_SS_EPROMTYPE% = 4
    Public Const ADR_HH_EPROMTYPE% = 6

    Public Const LSE_Enable_Deister$ = "5A"
    Public Const LSE_Disable_Deister$ = "0A"

    ''' <summary>
    ''' x8F is eight "F" characters and x10F is ten.
    ''' </summary>
    Public Const x8F$ = "FFFFFFFF"
    Public Const x10F$ = "FFFFFFFFFF"

    ''' <summary>
    ''' The number in each name is the length of its text. For example, pkt_10 is ten dots and sp_3
    ''' is three spaces.
    ''' </summary>
    Public Const star_1$ = "*"
    Public Const und_1$ = "&"
    Public Const sp_0$ = ""
    Public Const sp_1$ = " "
    Public Const sp_2$ = "  "
    Public Const sp_3$ = "   "
    Public Const tr_1$ = "-"
    Public Const tr_2$ = "--"
    Public Const tr_3$ = " - "
    Public Const tr_4$ = "----"
    Public Const ul_1$ = "_"
    Public Const bs_1$ = "\"
    Public Const sl_1$ = "/"
    Public Const sl_3$ = " / "
    Public Const skl_1$ = ";"
    Public Const dp_1$ = ":"
    Public Const dp_2r$ = " :"
    Public Const dp_2l$ = ": "
    Public Const dp_3m$ = " : "
    Public Const pkt_1$ = "."
    Public Const pkt_2$ = ".."
    Public Const pkt_3$ = "..."
    Public Const pkt_5$ = "....."
    Public Const pkt_10$ = ".........."
    Public Const qm_1$ = "?"
    Public Const hk_1$ = "'"
    Public Const hk_2$ = "''"

    Public Const ko_1$ = ","
    Public Const ko_2l$ = ", "
    Public Const kl_l$ = "("
    Public Const kl_r$ = ")"
    Public Const ekl_l$ = "["
    Public Const ekl_r$ = "]"
    Public Const hd_1l$ = "<"
    Public Const hd_1r$ = ">"
    Public Const hd_3r$ = ">>>"
    Public Const hd_3l$ = "<<<"
    Public Const hd_5r$ = " >>> "
    Public Const pf_4r$ = " -> "
    Public Const xZUOx$ = "# --> #"
    Public Const az_1$ = "!"

    Public Const tr_3_att$ = " - <!>"
    Public Const gl_3$ = " = "

    ''' <summary>
    ''' Each of these is a one-character String, not a Char.
    ''' </summary>
    Public Const char_0$ = "0"
    Public Const char_1$ = "1"
    Public Const char_2$ = "2"
    Public Const char_3$ = "3"
    Public Const char_4$ = "4"
    Public Const char_5$ = "5"
    Public Const char_6$ = "6"
    Public Const char_7$ = "7"
    Public Const char_8$ = "8"
    Public Const char_9$ = "9"
    Public Const char_a$ = "a"
    Public Const char_b$ = "b"
    Public Const char_c$ = "c"
    Public Const char_d$ = "d"
    Public Const char_e$ = "e"
    Public Const char_f$ = "f"
    Public Const char_h$ = "h"
    Public Const char_i$ = "i"
    Public Const char_l$ = "l"
    Public Const char_m$ = "m"
    Public Const char_n$ = "n"
    Public Const char_o$ = "o"
    Public Const char_r$ = "r"
    Public Const char_s$ = "s"
    Public Const char_t$ = "t"
    Public Const char_x$ = "x"
    Public Const char_y$ = "y"
    Public Const char_XA$ = "A"

    ''' <summary>
    ''' Each fragment has a space on both sides, so conditions can be joined without adding spaces.
    ''' For example, "a=1" &amp; x_and_x &amp; "b=2" gives "a=1 and b=2".
    ''' </summary>
    Public Const x_where_x$ = " where "
    Public Const x_and_x$ = " and "
    Public Const x_or_x$ = " or "

    Public Const XSETTINGS$ = "Settings"

    ''' <summary>
    ''' Every table and view name carries the "quadalin." schema prefix. The TABLE_ and VIEW_
    ''' prefixes of the constant names separate tables from views.
    ''' </summary>
    Public Const TABLE_ZEITZONEN$ = "quadalin.Zeitzonen"

    Public Const TABLE_DEVICES$ = "quadalin.Devices"
    Public Const VIEW_vDEVICES$ = "quadalin.VDevices"
    Public Const TABLE_DEVICE_TYPEN$ = "quadalin.Device_Typen"
    Public Const TABLE_DEVICE_RECHTE$ = "quadalin.Device_Rechte"
    Public Const VIEW_vDEVICE_RECHTE$ = "quadalin.VDevice_Rechte"
    Public Const TABLE_DEVICE_HISTORY$ = "quadalin.Device_History"
    Public Const TABLE_DEVICE_OTHERDATA$ = "quadalin.Device_OtherData"
    Public Const TABLE_DEVICE_ZUORDNUNG$ = "quadalin.Device_Zuordnung"
    Public Const VIEW_vDEVICE_ZUORDNUNG$ = "quadalin.VDevice_Zuordnung"

    Public Const TABLE_FTAGKALENDER$ = "quadalin.FTagKalender"
    Public Const TABLE_FEIERTAGE$ = "quadalin.Feiertage"
    Public Const TABLE_FERIENTAGE$ = "quadalin.Ferientage"

    Public Const TABLE_STAMMS$ = "quadalin.Stamms"
    Public Const VIEW_vSTAMMS$ = "quadalin.VStamms"
    Public Const TABLE_AUFENTHALT$ = "quadalin.Aufenthalt"
    Public Const TABLE_STAMM_HISTORY$ = "quadalin.Stamm_History"
    Public Const VIEW_vSTAMMS_GPZUORDNUNG$ = "quadalin.VStamms_GpZuordnung"
    Public Const VIEW_vSTAMMS_BE_GPZUORDNUNG$ = "quadalin.VStamms_BE_GpZuordnung"
    Public Const TABLE_GRUPPEN_ZUORDNUNG$ = "quadalin.Gruppen_Zuordnung"

    Public Const TABLE_EREIGNIS_NUMMERN$ = "quadalin.Ereignis_Nummern"
    Public Const TABLE_EREIGNISSE$ = "quadalin.Ereignisse"
    Public Const TABLE_EREIGNIS_INFOS$ = "quadalin.Ereignis_Infos"
    Public Const TABLE_EREIGNIS_INFO_DEVICES$ = "quadalin.Ereignis_Info_Devices"
    Public Const TABLE_EREIGNIS_LOCKNR$ = "quadalin.Ereignis_LockNr"

    Public Const TABLE_ONLINECMD$ = "quadalin.OnlineCmd"
    Public Const TABLE_ONLINESTAT$ = "quadalin.OnlineStat"
    Public Const TABLE_LINES$ = "quadalin.Lines"
    Public Const TABLE_ONLINECMD_FAILED$ = "quadalin.OnlineCmd_Failed"

    Public Const TABLE_SPS_CONFIG$ = "quadalin.SPS_Config"
    Public Const TABLE_MFS_SPS_ZUORDNUNG$ = "quadalin.MFS_SPS_Zuordnung"

    Public Const TABLE_SPS_CONFIG_OEM$ = "quadalin.SPS_Config_OEM"
    Public Const TABLE_OEM_SPS_ZUORDNUNG$ = "quadalin.OEM_SPS_Zuordnung"
    Public Const TABLE_SPS_CONFIG_ACM$ = "quadalin.SPS_Config_ACM"
    Public Const TABLE_ACM_SPS_ZUORDNUNG$ = "quadalin.ACM_SPS_Zuordnung"

    ' a.10 (gr0207)
    Public Const TABLE_IO_DEVICE_ZUORDNUNG$ = "quadalin.IO_Device_Zuordnung"
    Public Const TABLE_IO_ZE_DEVICE_ZUORDNUNG$ = "quadalin.IO_ZE_Device_Zuordnung"
    Public Const TABLE_IO_DEVICE_INPUTDESC$ = "quadalin.IO_Device_InputDesc"
    Public Const TABLE_IO_DEVICE_OUTPUTDESC$ = "quadalin.IO_Device_OutputDesc"

    Public Const TABLE_STAMM_OTHERDATA$ = "quadalin.Stamm_OtherData"

    Public Const TABLE_DEVICE_TEMPRECHTE$ = "quadalin.Device_TempRechte"
    Public Const VIEW_vDEVICE_TEMPRECHTE$ = "quadalin.VDevice_TempRechte"

    Public Const TABLE_STAMM_GUELTIGX$ = "quadalin.Stamm_GueltigX"
    Public Const VIEW_vSTAMMS_GUELTIGX$ = "quadalin.VStamms_GueltigX"

    Public Const TABLE_STAMM_BLACKLIST$ = "quadalin.Stamm_Blacklist"
    ' a.10

    Public Structure PSrvFileType
        <VBFixedArray(MAX_FEIERTAG - 1)> Dim tf1_TypSNrAk() As Byte
        <VBFixedArray(MAX_FEIERTAG - 1)> Dim tf2_IPAddr() As Byte
        <VBFixedArray(MAX_FEIERTAG - 1)> Dim tf3_xdesc() As Byte ' NX
        <VBFixedArray(MAX_FEIERTAG - 1)> Dim tf4_xdesc() As Byte ' NX
        <VBFixedArray(MAX_FEIERTAG - 1)> Dim tf5_xdesc() As Byte ' NX
        <VBFixedArray(MAX_FEIERTAG - 1)> Dim tf6_xdesc() As Byte
        <VBFixedArray(MAX_FEIERTAG - 1)> Dim tf7_AESKey() As Byte
        Public Sub Initialize()
            ReDim tf1_TypSNrAk(MAX_FEIERTAG - 1)
            ReDim tf2_IPAddr(MAX_FEIERTAG - 1)
            ReDim tf3_xdesc(MAX_FEIERTAG - 1)
            ReDim tf4_xdesc(MAX_FEIERTAG - 1)
            ReDim tf5_xdesc(MAX_FEIERTAG - 1)
            ReDim tf6_xdesc(MAX_FEIERTAG - 1)
            ReDim tf7_AESKey(MAX_FEIERTAG - 1)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize creates only the two FixedLengthString fields, with 16 and 256 characters. The
    ''' other String fields stay Nothing until assigned. FixedLengthString is a class, so assigning
    ''' one ModemType to another shares these two objects.
    ''' </summary>
    Public Structure ModemType
        Dim xCOM1 As Integer
        Dim xCOM2 As Integer
        Dim RedoComm As Boolean
        Dim DeviceNr As Integer
        Dim DeviceTyp As String
        Dim DT_Desc As String
        Dim DeviceDesc As String
        Dim DeviceSNumber As String
        Dim xIP As String
        Dim xPort As String
        Dim DialPrefix As String
        Dim DialNumber As String
        <VBFixedString(MAX_FEIERTAG)> Dim DialDays As FixedLengthString
        <VBFixedString(256)> Dim DialTimes As FixedLengthString
        Dim MandantNr As Integer
        Public Sub Initialize()
            DialDays = New FixedLengthString(MAX_FEIERTAG)
            DialTimes = New FixedLengthString(256)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize must run before use. It allocates every array, creates the FixedLengthString
    ''' fields at their declared widths and sets the other String fields to "". It sets
    ''' PRO_AESKey32.Value from StringS("0", MAX_ZEITZONE). Numeric and Boolean fields keep their
    ''' defaults of 0 and False.
    ''' </summary>
    Public Structure DeviceType
        Dim DeviceNr As Integer
        <VBFixedString(2)> Dim DeviceTyp As FixedLengthString
        <VBFixedString(8)> Dim DeviceSNr As FixedLengthString
        Dim LeserNr As String
        Dim IP_Adresse As String
        Dim Port As String
        Dim DeviceTypDesc As String
        Dim DeviceDesc As String
        <VBFixedArray(MAX_FEIERTAG - 1)> Dim SP_EreigLogs() As Byte
        ''' <summary>
        ''' An upper bound of 255 gives 256 bytes, indexes 0 to 255.
        ''' </summary>
        <VBFixedArray(255)> Dim SP_Ereignis() As Byte
        Dim Max_Transponder As Integer
        Dim DeviceMndt As Integer
        ' a1007 [Korrektur Lueftungssteuerung Uk/Gr]
        Dim SPS_ConfigNr As Integer
        Dim ZE_Buchung As Integer
        Dim FTagKalenderNr As Integer
        Dim Step1Done As Boolean
        ''' <summary>
        ''' The six arrays from eingang to statZZone each have upper bound 4, so each holds 5
        ''' elements, indexes 0 to 4.
        ''' </summary>
        <VBFixedArray(4)> Dim eingang() As Boolean
        <VBFixedArray(4)> Dim ausgang() As Boolean
        <VBFixedArray(4)> Dim ausgZeit() As Integer
        <VBFixedArray(4)> Dim TagesSek() As Integer
        <VBFixedArray(4)> Dim ausgZZone() As Integer
        <VBFixedArray(4)> Dim statZZone() As Integer
        Dim Wochentag As Integer
        Dim MaxEventDateDb As Double
        Dim AkStatus As Boolean
        Dim TheklaReOnline As Boolean
        Dim OnlineStatus As Integer
        Dim OfflineStatus As Integer
        Dim BusyStatus As Integer
        ' a.12 (gr0907)
        Dim BusyPending As Boolean
        Dim CheckForMsg As Integer
        Dim TransponderCfg As Integer
        Dim IsSendDevice As Boolean
        Dim RepeatCmdCnt As Integer
        Dim AddOnInfo As Integer
        Dim UmStatus As Integer
        Dim Index As Integer ' :659
        Dim LowHighLevelDone As Integer
        Dim IsRandomDevice As Boolean
        Dim IsVisitor1DayDevice As Boolean
        Dim IsUdp2Device As Boolean
        Dim IsUdp3Device As Boolean
        Dim IsUdp4Device As Boolean
        Dim AESKeyOk As Boolean
        Dim LastStatusTime As Integer
        Dim LastDCReturnCode As Integer
        ' a.13 (gr1308) <TuerStatDbg> 
        <VBFixedString(4)> Dim TuerStatDbg As FixedLengthString
        <VBFixedString(2)> Dim TheklaTyp As FixedLengthString
        <VBFixedString(8)> Dim TheklaSNr As FixedLengthString
        ' a1103 ändern 32 -> MAX_ZEITZONE
        <VBFixedString(MAX_ZEITZONE)> Dim PRO_AESKey32 As FixedLengthString
        Dim TuerStatus As String
        Dim DeviceVersion As String
        Dim EpromType As String
        Dim IO_Description As String
        Dim OnlCmdFailed As String
        Public Sub Initialize()
            DeviceTyp = New FixedLengthString(2)
            DeviceSNr = New FixedLengthString(8)
            LeserNr = ""
            IP_Adresse = ""
            Port = ""
            DeviceTypDesc = ""
            DeviceDesc = ""
            ReDim SP_EreigLogs(MAX_FEIERTAG - 1)
            ReDim SP_Ereignis(255)
            ReDim eingang(4)
            ReDim ausgang(4)
            ReDim ausgZeit(4)
            ReDim TagesSek(4)
            ReDim ausgZZone(4)
            ReDim statZZone(4)
            TuerStatDbg = New FixedLengthString(4)
            TheklaTyp = New FixedLengthString(2)
            TheklaSNr = New FixedLengthString(8)
            PRO_AESKey32 = New FixedLengthString(MAX_ZEITZONE)
            PRO_AESKey32.Value = StringS("0", MAX_ZEITZONE)
            TuerStatus = ""
            DeviceVersion = ""
            EpromType = ""
            IO_Description = ""
            OnlCmdFailed = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize sets the three String fields to "" and then calls xdev.Initialize. Without that
    ''' second call, the embedded DeviceType's arrays and fixed strings would be Nothing. The
    ''' Integer and Boolean format settings keep their defaults of 0 and False.
    ''' </summary>
    Public Structure SendDeviceType
        Dim SendWhat As String
        Dim SendLength As Integer
        Dim FormatLeft As Boolean
        Dim FormatZero As Boolean
        Dim IncludeDateTime As Boolean
        Dim IncludeDeviceID As Boolean
        Dim IncludeDeviceTyp2 As Boolean
        Dim IncludeDeviceRdr1 As Boolean
        Dim IncludeReaderNr As Boolean
        Dim SendReaderLength As Integer
        Dim FormatReaderLeft As Boolean
        Dim FormatReaderZero As Boolean
        Dim FieldSeparator As String
        Dim EndMessageWith As String
        Dim xdev As CONFIG.DeviceType
        Public Sub Initialize()
            SendWhat = ""
            FieldSeparator = ""
            EndMessageWith = ""
            xdev.Initialize()
        End Sub
    End Structure

    ''' <summary>
    ''' This is a fixed-width record laid out field by field with one-character separators. The
    ''' widths 1+1+8+1+6+1+6+1+30+1+3+1+2+2 add up to 64 characters. Initialize creates only the
    ''' FixedLengthString fields, so the Char fields tserv and sep0 to sep5 stay Chr(0) until set.
    ''' </summary>
    Public Structure KomGehRecType
        Dim tserv As Char ' tserv
        Dim sep0 As Char
        <VBFixedString(8)> Dim datum As FixedLengthString ' Tag * 2
        Dim sep1 As Char
        <VBFixedString(6)> Dim zeit As FixedLengthString ' Sekunden
        Dim sep2 As Char
        <VBFixedString(6)> Dim karte As FixedLengthString ' Kartennummer
        Dim sep3 As Char
        <VBFixedString(30)> Dim nameA As FixedLengthString ' Karteninhaber
        Dim sep4 As Char
        <VBFixedString(3)> Dim leser As FixedLengthString ' Leser CB Hd Nr
        Dim sep5 As Char
        <VBFixedString(2)> Dim aktion As FixedLengthString ' B[uchen] O[ffnen]
        <VBFixedString(2)> Dim CrLf As FixedLengthString
        Public Sub Initialize()
            datum = New FixedLengthString(8) ' Tag * 2
            zeit = New FixedLengthString(6) ' Sekunden
            karte = New FixedLengthString(6) ' Kartennummer
            nameA = New FixedLengthString(30) ' Karteninhaber
            leser = New FixedLengthString(3) ' Leser CB Hd Nr
            aktion = New FixedLengthString(2) ' B[uchen] O[ffnen]
            CrLf = New FixedLengthString(2)
        End Sub
    End Structure


    ''' <summary>
    ''' The members have no explicit values, so they number 0 to 4 in order of declaration, from
    ''' ulUser = 0 to ulLoading = 4.
    ''' </summary>
    Public Enum UnloadModeEnum
        ulUser
        ulCancel
        ulOk
        ulUnload
        ulLoading
    End Enum

End Module
