Option Strict Off
Option Explicit On

' The constant groups the files use by name and no file held: the VB6 key and mouse-pointer
' constants (under the names the forms use), the COM port slots of DC.xxCOM, the access-right
' indexes and values, the SPS online states and the program version.
Partial Module CONSTS

    Public Const ELS4_MainVer As String = "4"
    Public Const ELS4_SubVer As String = "5"

    ' VB6 mouse pointers, as the forms' MousePointer properties take them
    Public Const vbDefault As Integer = 0
    Public Const vbHourglass As Integer = 11
    Public Const vbAppStarting As Integer = 13

    Public Enum MousePointerEnum
        vbDefault = 0
        vbHourglass = 11
        vbArrowHourglass = 13
    End Enum

    Public Enum MousePointerConstants
        vbDefault = 0
        vbHourglass = 11
        vbArrowHourglass = 13
    End Enum

    Public Enum VbMousePointerConstants
        vbDefault = 0
        vbHourglass = 11
        vbArrowHourglass = 13
    End Enum

    Public Enum MOUSE_POINTER_CONSTANTS
        vbDefault = 0
        vbHourglass = 11
        vbArrowHourglass = 13
    End Enum

    Public Enum VB6FormMousePointerConstants
        vbDefault = 0
        vbHourglass = 11
        vbArrowHourglass = 13
    End Enum

    ' VB6 key codes (the same numbers as System.Windows.Forms.Keys)
    Public Const vbKeyBack As Integer = 8
    Public Const vbKeyShift As Integer = 16
    Public Const vbKeyControl As Integer = 17

    Public Enum KeyCodeConstants
        vbKeyBack = 8
        vbKeyShift = 16
        vbKeyControl = 17
        vbKeyInsert = 45
        vbKeyDelete = 46
        vbKeyF7 = 118
        vbKeyF8 = 119
        vbKeyF9 = 120
    End Enum

    ' DC.xxCOM(1..3): Handheld_ComPort, DeviceXX_ComPort, Mod_ISDN_ComPort
    Public Enum XComType
        xtHandHeld = 1
        xtADC = 2
        xtHP = 3
    End Enum

    ' ZUGRIFFSRECHT indexes (ELS4F.4.vb: 2 devices, 21 read events, 22 history) and values
    Public Const ZOA_GER_IDX As Integer = 2
    Public Const His_Ereignisse As Integer = 21
    Public Const Historie As Integer = 22
    Public Const schreibrecht As Integer = 15
    Public Const ZRSET As Integer = ACCESS_UPDATE

    ' historyFX(0..1)
    Public Const ANZ_HISTORY_WINDOWS As Integer = 2

    ' master-data types 0..4 (els4F.mStamm_Typen); type 0 is the transponder type
    Public Const MAX_STAMMTYP As Integer = 4
    Public Const N_Transponder As Integer = 0

    ' SQL codes the Aufenthalt insert/update pass on: a present row (-193) leads to the update,
    ' which may find no row (100)
    Public Enum Stamm_Index
        Aufenthalt = 100
        Aufenthalt_S = 193
    End Enum

    ' help topics
    Public Enum Help_Context
        STAMM_BEARBEITEN_TTYP_UNDEFINIERT = 5100
    End Enum

    Public Enum HelpContextIDEnum
        _ELS4_hid_ff10_jump00_transpondernr = 5110
    End Enum

    ' xdevice().OnlineStatus around progdev: progdev works devices in ONLINE_PROGDEV and sets
    ' ONLINE_DISABLED when done; one still in ONLINE_PROGDEV afterwards was not done
    Public Const S_BUSY As Integer = ONLINE_PROGDEV
    Public Const S_ABBRUCH As Integer = ONLINE_PROGDEV
    Public Const S_WAIT As Integer = ONLINE_DISABLED

    ' an empty field as Get_Field returns it
    Public Const c_leer As String = ""

    ' twips per character of a card number column (STAMM1.3.vb: KartenNrLen * 105)
    Public Const TwXpix1 As Integer = 105

End Module
