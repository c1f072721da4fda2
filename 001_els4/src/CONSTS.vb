' Collects the program-wide constants, small enums and record structures that other code reads by
' name: message-box style combinations, short tag strings, image-list and button indices, settings
' keys, executable names, and schema-qualified table and view names for building SQL text. Every
' Const is a compile-time value that is inlined where it is used, so changing a value here changes
' behaviour everywhere it is referenced. The structures hold VB6.FixedLengthString fields and
' fixed-size byte arrays, which stay Nothing until the structure's Initialize method runs. Several
' Initialize methods depend on constants from this module, such as sp_1 for space padding and
' ICON_TRSP_EM_1_ZE0 for one buffer length. No method here runs on its own; callers declare a
' structure, call Initialize, then fill the fields.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Partial Module CONSTS

    '!!! eigene WinStyle - Konstanten !!!
    Public Const vbNormal As Integer = 0
    ''' <summary>
    ''' Together with vbNormal these form the contiguous range 0 to 2, so a stored window-style
    ''' number outside that range matches none of them.
    ''' </summary>
    Public Const vbMinimized As Integer = 1
    Public Const vbMaximized As Integer = 2

    '!!! eigene MsgBox-Stil - Konstanten !!!
    Public Const mbs_2 As MsgBoxStyle = MsgBoxStyle.AbortRetryIgnore
    ''' <summary>
    ''' Each mbs_ suffix is the numeric value of the MsgBoxStyle member it names: OkCancel is 1,
    ''' AbortRetryIgnore 2, YesNoCancel 3, YesNo 4, RetryCancel 5, Critical 16, Question 32,
    ''' Exclamation 48, Information 64, DefaultButton2 256, DefaultButton3 512.
    ''' </summary>
    Public Const mbs_1 As MsgBoxStyle = MsgBoxStyle.OkCancel
    Public Const mbs_3 As MsgBoxStyle = MsgBoxStyle.YesNoCancel
    Public Const mbs_4 As MsgBoxStyle = MsgBoxStyle.YesNo
    Public Const mbs_5 As MsgBoxStyle = MsgBoxStyle.RetryCancel
    Public Const mbs_16 As MsgBoxStyle = MsgBoxStyle.Critical
    Public Const mbs_32 As MsgBoxStyle = MsgBoxStyle.Question
    Public Const mbs_48 As MsgBoxStyle = MsgBoxStyle.Exclamation
    Public Const mbs_64 As MsgBoxStyle = MsgBoxStyle.Information
    Public Const mbs_256 As MsgBoxStyle = MsgBoxStyle.DefaultButton2
    Public Const mbs_512 As MsgBoxStyle = MsgBoxStyle.DefaultButton3
    ''' <summary>
    ''' With Option Strict On, adding two MsgBoxStyle members would need an explicit conversion back
    ''' to MsgBoxStyle. The sum works as a combination because the button set (0 to 5), the icon (16
    ''' to 64) and the default button (256 and up) sit in separate ranges; 32 + 4 gives 36. Adding
    ''' two icons would not, since Exclamation 48 already equals Critical 16 plus Question 32.
    ''' </summary>
    Public Const mbs_32_4 As MsgBoxStyle = MsgBoxStyle.Question + MsgBoxStyle.YesNo
    ''' <summary>
    ''' 256 + 32 + 4 = 292: question icon with Yes and No buttons, and the second button (No) as the
    ''' default.
    ''' </summary>
    Public Const mbs_256_32_4 As MsgBoxStyle = MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2


    '!!! Konstanten für Tags ...
    Public Const TAG_DESC As String = "desc"
    ''' <summary>
    ''' Every tag value is four lowercase characters written the same way as the name after TAG_.
    ''' Keep new tags unique, because two tags with equal text could not be told apart by a string
    ''' comparison.
    ''' </summary>
    Public Const TAG_DTYP As String = "dtyp"
    Public Const TAG_LESR As String = "lesr"
    Public Const TAG_TRSP As String = "trsp"
    Public Const TAG_KART As String = "kart"
    Public Const TAG_GRUP As String = "grup"
    Public Const TAG_AREA As String = "area"
    Public Const TAG_GRTE As String = "grte"
    Public Const TAG_PRSN As String = "prsn"
    Public Const TAG_FLD1 As String = "fld1"
    Public Const TAG_FLD2 As String = "fld2"
    Public Const TAG_FLD3 As String = "fld3"
    Public Const TAG_D_ID As String = "d_id"
    Public Const TAG_S_ID As String = "s_id"
    Public Const TAG_G_ID As String = "g_id"
    Public Const TAG_DSNR As String = "dsnr"
    Public Const TAG_MNDT As String = "mndt"
    Public Const TAG_STAT As String = "stat"
    Public Const TAG_DOOR As String = "door"
    Public Const TAG_SABO As String = "sabo"
    Public Const TAG_G_AM As String = "g_am"
    Public Const TAG_GVON As String = "gvon"
    Public Const TAG_B_ID As String = "b_id"
    Public Const TAG_I_NR As String = "i_nr"
    Public Const TAG_GU_B As String = "gu_b"
    Public Const TAG_GBIS As String = "gbis"

    '!!! Konstanten für Standard-Feldinhalte ...
    Public Const x8F As String = "FFFFFFFF"         ' Normalkarte 8  Stellen
    ''' <summary>
    ''' Strings of 8 and 10 letter F characters. The 8-character one has exactly the width of the
    ''' 8-character serial-number fields in the structures below.
    ''' </summary>
    Public Const x10F As String = "FFFFFFFFFF"      ' Normalkarte 10 Stellen

    Public Const MaxTrspndrBezType As Integer = 15 'MAX_TRSPNDR_BEZTYPE

    '!!! Buttons auf ListView
    '!!! -------------- !!!
    Public Const LISTVIEW_EDITBUTTON As Integer = 8
    ''' <summary>
    ''' These button IDs form their own number space and are not contiguous (8, 15, 22, 23). The 8
    ''' here does not collide with IDX_PRINTFORM = 8, because they index different things.
    ''' </summary>
    Public Const LISTVIEW_MODEBUTTON As Integer = 15
    Public Const LISTVIEW_SEARCHBUTTON_TRSP As Integer = 22 ' 02-07-2015 : Leider !!! ansonsten mit Sknctrl4.DLL inkompatibel
    Public Const LISTVIEW_SEARCHBUTTON_XDEV As Integer = 23 ' 02-07-2015 : Ist auch nicht so toll !!!

    ' 15-00-2014 : Icons-Indizes zur Nutzung des eigenen CommandButton - ControllArray
    '            : wenn mehr als EIN Events-Typ zur Verfügung steht
    Public Const IDX_NEW As Integer = 0
    ''' <summary>
    ''' The IDX_ values run 0 to 14 without gaps, so an array indexed by them needs an upper bound
    ''' of at least 14. The next new entry would take 15.
    ''' </summary>
    Public Const IDX_EDIT As Integer = 1
    Public Const IDX_CUT As Integer = 2
    Public Const IDX_COPY As Integer = 3
    Public Const IDX_PASTE As Integer = 4
    Public Const IDX_DELETE As Integer = 5
    Public Const IDX_REFRESH As Integer = 6
    Public Const IDX_CONNECT As Integer = 7
    Public Const IDX_PRINTFORM As Integer = 8 ' 17.02.2010
    Public Const IDX_SHOWCARDS As Integer = 9
    Public Const IDX_WRITEDATA As Integer = 10
    Public Const IDX_READEVENTS As Integer = 11 ' 22-11-2016
    Public Const IDX_GROUPMEMBERS As Integer = 12
    Public Const IDX_HHELDMODE As Integer = 13
    Public Const IDX_PRINTCSV As Integer = 14       ' 15.06.2011


    '!!! Konstanten der Timer-Typen
    Public Const TIMER_START As Integer = 1
    ''' <summary>
    ''' Neither timer type is 0, so an Integer left at its default value matches neither TIMER_START
    ''' nor TIMER_DONE.
    ''' </summary>
    Public Const TIMER_DONE As Integer = 2


    '!!! Konstante für die Aufenthalts - Tabelle
    Public Const CLIP_BOARD As String = "clipboard"

    '!!! Konstante für DomDeviceType ...
    Public Const Device_KomGeh As String = "Device_KomGeh"

    '!!! Konstante für den Firebird-Server
    Public Const FIREBIRD_SERVER As String = "Firebird Server"
    Public Const FB_SYSDBA As String = "SYSDBA"
    Public Const DOMELSDBA As String = "DOMELSDBA"

    ' (Finde Excel-Window)
    Public Const MS_EXCEL As String = "Microsoft Excel"
    ''' <summary>
    ''' EXCEL_CLASS is a top-level window class name to search windows for. EXCEL_APPLICATION is a
    ''' COM ProgID in the form CreateObject and GetObject accept.
    ''' </summary>
    Public Const EXCEL_CLASS As String = "XLMAIN"
    Public Const EXCEL_APPLICATION As String = "Excel.Application"

    '!!! Konstante für die Memo- und andere Control- Hintergrundfarben
    Public Const vbLightRed As Integer = &HC0E0FF    ' 12632319
    ''' <summary>
    ''' Color integers use the VB &amp;HBBGGRR layout, so the lowest byte is red; &amp;HC0E0FF has
    ''' red FF, green E0 and blue C0.
    ''' </summary>
    Public Const vbLightYellow As Integer = &HC0FFFF ' 12648447
    Public Const vbWhiteYellow As Integer = &HF0FFFF ' 15794175
    ''' <summary>
    ''' vbColWhite has the same value as vbWhiteYellow but is a separate constant, so changing one
    ''' leaves the other as it is.
    ''' </summary>
    Public Const vbColWhite As Integer = &HF0FFFF    ' 15794175

    Public Const vbLightButtonFace As Integer = &HE0E0E0
    ''' <summary>
    ''' In the VB color convention a set high bit marks a system-color index rather than an RGB
    ''' value. As an Integer this literal is negative.
    ''' </summary>
    Public Const vbRealWhite As Integer = &H80000005

    '!!! Manage State - Konstanten für die AutoDb(e-Verwaltung ...
    Public Const ELS4_WINDOWSTATE As String = "els4F_WindowState"
    Public Const ELS4_LASTUSER As String = "_LastUser"

    Public Const ELS4_DBN As String = "els4db"
    Public Const ELS4_DBF As String = "els4"
    Public Const ELS4_TITLE As String = "DOM ELS4"

    Public Const ELS4_MAIN As String = "ELS4-MAIN"

    ''' <summary>
    ''' A bare file name with no directory part; any code that opens it must combine it with a
    ''' folder.
    ''' </summary>
    Public Const ELS4_ERRFILE As String = "els4.err"

    Public Const PENTAGON As String = "Pentagon"
    Public Const RS232 As String = "RS232"

    '!!! Konstanten für die typischen Schlüsselworte ...
    ' ist z.B. primär für CallBackXXXXX() gedacht - Hierüber können nämlich nur GLOBALE Variable
    ' rein gereicht werden 
    Public Const KEY_OK As String = "ok"
    ''' <summary>
    ''' Option Compare is not set, so string comparison defaults to Binary and is case-sensitive.
    ''' "OK" therefore does not equal KEY_OK, and "key_nothing" does not equal KEY_NOTHING. Compare
    ''' against the constants, never against retyped literals.
    ''' </summary>
    Public Const KEY_CANCEL As String = "cancel"
    Public Const KEY_UPDATE As String = "update"
    Public Const KEY_INSERT As String = "insert"
    Public Const KEY_SUCCESS As String = "success"
    Public Const KEY_FAILED As String = "failed"
    Public Const KEY_SINGLESELECT As String = "singleselect"
    Public Const KEY_MULTISELECT As String = "multiselect"
    Public Const KEY_ERROR As String = "error"
    Public Const KEY_DONE As String = "done"
    Public Const KEY_NOTHING As String = "Key_nothing"
    Public Const KEY_SELITEMS As String = "Key_SelItems"
    Public Const KEY_LINES As String = "Key_Lines"
    Public Const KEY_HANDHELDS As String = "Key_Handhelds"
    Public Const KEY_AREAS As String = "Key_Areas"
    Public Const KEY_DEVICES As String = "Key_Devices"
    Public Const KEY_AREA_DEVICES As String = "Key_Area_Devices"
    Public Const KEY_GROUP_DEVICES As String = "Key_Group_Devices"
    Public Const KEY_STAMMS As String = "Key_Stamms"
    Public Const KEY_SELSTAMMS As String = "Key_SelStamms"
    Public Const KEY_STAMMTYPEN As String = "Key_StammTypen"
    Public Const KEY_ZEITZONEN As String = "Key_Zeitzonen"
    Public Const KEY_USERS As String = "Key_Users"
    Public Const KEY_FEIERTAGE As String = "Key_Feiertage"
    Public Const KEY_FTAGKALENDER As String = "Key_FTagKalender"
    Public Const KEY_SOMMERZEIT As String = "Key_Sommerzeit"
    Public Const KEY_ZEITAUSW As String = "Key_Zeitausw"
    Public Const KEY_GRUPPEN As String = "Key_Gruppen"
    ''' <summary>
    ''' Unlike the KEY_ values above, this one has no "Key_" prefix.
    ''' </summary>
    Public Const xSETTINGS As String = "Settings"


    '!!! Konstanten für das Selection Icons_30x30 - ImageList - Control ...
    Public Const SEL_ICON_SORT_ASC As Integer = 0
    ''' <summary>
    ''' Each SEL_ICON_ value is a position in the selection image list and must match the order of
    ''' images there. Index 21 has no constant: SEL_ICON_TRSP_BUTLER is 20 and SEL_ICON_TRSP_DEISTER
    ''' is 22.
    ''' </summary>
    Public Const SEL_ICON_SORT_DESC As Integer = 1
    Public Const SEL_ICON_NEW As Integer = 2
    Public Const SEL_ICON_KNAUFZYL As Integer = 3
    Public Const SEL_ICON_HANDHELD As Integer = 4
    Public Const SEL_ICON_TRSP_HITAG As Integer = 5
    Public Const SEL_ICON_STG_MFS As Integer = 6
    Public Const SEL_ICON_MODEM As Integer = 7
    Public Const SEL_ICON_MANDANT As Integer = 8
    Public Const SEL_ICON_PRINTER As Integer = 9
    Public Const SEL_ICON_LESEREINHEIT As Integer = 10
    Public Const SEL_ICON_STG_V10 As Integer = 11
    Public Const SEL_ICON_AREA As Integer = 12
    Public Const SEL_ICON_LINE As Integer = 13
    Public Const SEL_ICON_ZEITZONE As Integer = 14
    Public Const SEL_ICON_USER As Integer = 15
    Public Const SEL_ICON_SQL32 As Integer = 16     ' Ausrufen als <MASTER_SERVER - NAME>
    Public Const SEL_ICON_STG_OEM As Integer = 17   ' Achtung ! nur DOM ITT !
    Public Const SEL_ICON_PDA_OEM As Integer = 18   ' Achtung ! nur DOM ITT !
    Public Const SEL_ICON_STG_BUT As Integer = 19
    Public Const SEL_ICON_TRSP_BUTLER As Integer = 20
    Public Const SEL_ICON_TRSP_DEISTER As Integer = 22
    Public Const SEL_ICON_TRSP_DEISTER_2 As Integer = 23
    Public Const SEL_ICON_PTG_RDR As Integer = 24
    Public Const SEL_ICON_TRSP_HITAG_2 As Integer = 25
    Public Const SEL_ICON_TRSP_HITAG_1 As Integer = 26
    Public Const SEL_ICON_TRSP_HITAG_S As Integer = 27
    Public Const SEL_ICON_PC As Integer = 28
    Public Const SEL_ICON_THEKLA As Integer = 29
    Public Const SEL_ICON_STG_ACM As Integer = 30   ' Achtung ! nur DOM ITT !
    Public Const SEL_ICON_TRSP_EM_1 As Integer = 31
    Public Const SEL_ICON_TRSP_EM_2 As Integer = 32
    Public Const SEL_ICON_ZYL_PRO As Integer = 33
    Public Const SEL_ICON_DOM_ITT As Integer = 34   ' Achtung ! nur DOM ITT !
    Public Const SEL_ICON_BSL_PRO As Integer = 35

    '!!! Konstanten für das iNavigate - ImageList - Control ...
    Public Const ICON_SORT_ASC As Integer = 0
    ''' <summary>
    ''' Each ICON_ value is a position in the navigation image list. Many icons are paired with a
    ''' _ZE0 variant at the next index, for example ICON_STG_ACM 57 and ICON_STG_ACM_ZE0 58. Indices
    ''' 45 and 46 have no constant, between ICON_STG_BUT_ZE0 44 and ICON_TRSP_BUTLER_ZE0 47.
    ''' </summary>
    Public Const ICON_SORT_DESC As Integer = 1
    Public Const ICON_ZEITZONE As Integer = 2
    Public Const ICON_KNAUFZYL As Integer = 3
    Public Const ICON_HANDHELD As Integer = 4
    Public Const ICON_USER As Integer = 5
    Public Const ICON_STG_MFS As Integer = 6
    Public Const ICON_NEW As Integer = 7
    Public Const ICON_NEW_ZE0 As Integer = 8
    Public Const ICON_INAKTIV As Integer = 9
    Public Const ICON_GESPERRT As Integer = 10
    Public Const ICON_TRSP_HITAG As Integer = 11
    Public Const ICON_FEIERTAG As Integer = 12
    Public Const ICON_SOMMERZEIT As Integer = 13
    Public Const ICON_KNAUFZYL_ZE0 As Integer = 14
    Public Const ICON_STG_MFS_ZE0 As Integer = 15
    Public Const ICON_HANDHELD_0 As Integer = 16
    Public Const ICON_MODEM As Integer = 17
    Public Const ICON_GRUPPE As Integer = 18
    Public Const ICON_GRUPPE_NZUO As Integer = 19
    Public Const ICON_LESEREINHEIT As Integer = 20  '!!! ELS... - Nachfolger
    Public Const ICON_LESEREINHEIT_ZE0 As Integer = 21  '!!! ELS... - Nachfolger ZE0
    Public Const ICON_TRSP_HITAG_ZE0 As Integer = 22
    Public Const ICON_PROPERTY As Integer = 23
    Public Const ICON_STG_V10 As Integer = 24     '!!! ELS - Nachfolger
    Public Const ICON_STG_V10_ZE0 As Integer = 25     '!!! ELS - Nachfolger ZE0
    Public Const ICON_AREA As Integer = 26
    Public Const ICON_AREAS As Integer = 27
    Public Const ICON_USERS As Integer = 28
    Public Const ICON_ONLINEDEVICES As Integer = 29
    Public Const ICON_OFFLINEDEVICES As Integer = 30
    Public Const ICON_GERAETE As Integer = 31
    Public Const ICON_TRSP_BUTLER As Integer = 32
    Public Const ICON_LINE As Integer = 33
    Public Const ICON_ELS4 As Integer = 34          ' wird nirgends ausgerufen !
    Public Const ICON_AREA_0 As Integer = 35
    Public Const ICON_MODEM_0 As Integer = 36
    Public Const ICON_OFFLINEDEVICES_ELS4 As Integer = 37
    Public Const ICON_STG_OEM As Integer = 38
    Public Const ICON_STG_OEM_ZE0 As Integer = 39
    Public Const ICON_PDA_OEMBUTACM As Integer = 40       ' Icon wird soweit ich weiss nicht benötigt
    Public Const ICON_PDA_OEMBUTACM_0 As Integer = 41     ' Icon wird soweit ich weiss nicht benötigt
    Public Const ICON_KALENDER As Integer = 42
    Public Const ICON_STG_BUT As Integer = 43
    Public Const ICON_STG_BUT_ZE0 As Integer = 44
    Public Const ICON_TRSP_BUTLER_ZE0 As Integer = 47
    Public Const ICON_PTG_RDR As Integer = 48
    Public Const ICON_PTG_RDR_ZE0 As Integer = 49
    Public Const ICON_TRSP_DEISTER As Integer = 50
    Public Const ICON_TRSP_DEISTER_ZE0 As Integer = 51
    Public Const ICON_TRSP_DEISTER2 As Integer = 52
    Public Const ICON_TRSP_DEISTER2_ZE0 As Integer = 53
    Public Const ICON_TRSP_HITAG_2 As Integer = 54
    Public Const ICON_TRSP_HITAG_1 As Integer = 55
    Public Const ICON_TRSP_HITAG_S As Integer = 56
    Public Const ICON_STG_ACM As Integer = 57
    Public Const ICON_STG_ACM_ZE0 As Integer = 58

    ''' <summary>
    ''' The pairs from here on keep the base icon at an odd index and its _ZE0 variant at the
    ''' following even one, 59/60 through 69/70.
    ''' </summary>
    Public Const ICON_TRSP_EM_1 As Integer = 59
    Public Const ICON_TRSP_EM_1_ZE0 As Integer = 60

    Public Const ICON_TRSP_EM_2 As Integer = 61
    Public Const ICON_TRSP_EM_2_ZE0 As Integer = 62

    Public Const ICON_ZYL_PRO As Integer = 63
    Public Const ICON_ZYL_PRO_ZE0 As Integer = 64
    Public Const ICON_AREA_ITLG As Integer = 65
    Public Const ICON_AREA_ITLG_0 As Integer = 66

    Public Const ICON_DOM_ITT As Integer = 67
    Public Const ICON_DOM_ITT_ZE0 As Integer = 68

    Public Const ICON_BSL_PRO As Integer = 69
    Public Const ICON_BSL_PRO_ZE0 As Integer = 70


    '!!! Konstante für ZE0 - oder --- - Behandlung 
    ' ZE0 als Speichermedium für Zeit - Access - Entry 
    ' ZE0 / ZE1 ist der Lock Operation Mode
    ' ZE0 - Name ist an die Stelle des sonst üblichen "---"
    Public Const ZE0 As String = "---" '  Constant für ZE0 - ident
    ''' <summary>
    ''' Both are Const, so any branch that tests USE_ZE0_ICON is settled at compile time and cannot
    ''' be switched at run time.
    ''' </summary>
    Public Const USE_ZE0_ICON As Boolean = True
    '!!! Konstanten für Ereignis - Sprachen ...
    Public Const LG_GR As Integer = 1
    ''' <summary>
    ''' The language codes run 1 to 6, with LG_UNDEF taking 7 as the next number. A value of 0
    ''' matches none of them.
    ''' </summary>
    Public Const LG_UK As Integer = 2
    Public Const LG_NL As Integer = 3
    Public Const LG_FR As Integer = 4
    Public Const LG_SP As Integer = 5
    Public Const LG_IT As Integer = 6   '23-10-07
    Public Const LG_UNDEF As Integer = 7   'fehlt ?????

    ''' <summary>
    ''' Short settings keys made of a letter and a digit, grouped into S, I, D and C series. Each
    ''' text must stay unique across all series, because a lookup by key cannot tell duplicates
    ''' apart.
    ''' </summary>
    Public Const MAX_LIST_ENTRIES As String = "S1"
    Public Const MAX_LIST_MONTHS As String = "S2"
    Public Const AUTODB_MASTERCARD As String = "S3"
    Public Const ELS_LANGUAGE As String = "S4"
    Public Const ELS_XDEVICES As String = "S5"
    Public Const EREIGNIS_EXPORT_ZEIT As String = "S6"
    Public Const PRO_OBJECT_PWD As String = "I4"
    Public Const MAX_EVT_EREIGNISSE As String = "I5"
    Public Const PTG_CUSTOM_NO As String = "I6"
    Public Const BUT_OBJECT_ID As String = "I7"
    Public Const DB_I8_VERSION As String = "I8"
    Public Const EVENTS_DELETED_DATE As String = "D1"
    Public Const KARTE_BEZEICHNER As String = "C1"
    Public Const LESER_BEZEICHNER As String = "C2"
    Public Const GRUPPE_BEZEICHNER As String = "C3"
    Public Const EREIGNIS_EXPORT_FILTER As String = "C4"
    Public Const EREIGNIS_EXPORT_ORDNER As String = "C5"
    Public Const BATTERY_DEPASSIV_PARAMS As String = "C6"
    Public Const DBSERVER_NAMES As String = "C7"
    Public Const KUNDE_BEZEICHNER As String = "C8"

    ''' <summary>
    ''' Executable names carry no directory, so starting one resolves the name against the working
    ''' directory or the search path unless a caller adds a folder.
    ''' </summary>
    Public Const EVT4_EXPORT_EXE As String = "evt4-export.exe"

    Public Const ELS4_PSRV_TITLE As String = "ELS4 PSRV"
    Public Const ELS4_LINE_TITLE As String = "ELS4 LINE"
    Public Const ELS4_LINE_EXE As String = "elbemex.exe"
    Public Const ELS4_KOMGEH_EXE As String = "els4-komgeh.exe"
    Public Const ELS4_AUFENTHALT_EXE As String = "els4-aufenthalt.exe"
    Public Const ELS4_TEMPRECHTE_EXE As String = "els4-temprechte.exe"
    Public Const ELS4_PDAGATE_EXE As String = "els4-pdaGate.exe"
    Public Const ELS4_ALARM_EXE As String = "els4-alarm.exe"

    Public Const ONL_RUNNING As String = "onlineF_Running"
    ''' <summary>
    ''' ONL_RUNNING_1 is ONL_RUNNING with "_1" appended.
    ''' </summary>
    Public Const ONL_RUNNING_1 As String = "onlineF_Running_1"
    Public Const LINE_X_CHECKCMD As String = "LINE_#_CHECKCMD"

    Public Const DEBUGstr As String = "DEBUG"

    ''' <summary>
    ''' Starts with a hyphen and carries month, day and time only. It forms a complete date-time
    ''' text only when appended to a four-digit year.
    ''' </summary>
    Public Const GU_BIS_ENDE As String = "-12-31 23:50:59"
    Public Const GU_JAHRPLUS As Integer = 25

    ''' <summary>
    ''' MAX_ZEITZONE 32 and MAX_LINE 16 are plain upper limits. Loops over 1 to MAX_LINE visit 16
    ''' entries.
    ''' </summary>
    Public Const MAX_ZEITZONE As Integer = 32   '  max Zeitzone in config.not 
    Public Const MAX_LINE As Integer = 16

    Public Const ADR_SS_EPROMTYPE As Integer = 4    '   AdrSlwSwitch
    Public Const ADR_HH_EPROMTYPE As Integer = 6    '  AdrHandheld

    '!!! Konstanten für LSE - Typ ...
    Public Const LSE_Enable_Deister As String = "5A" '     lesereinh4.pas      defeis
    Public Const LSE_Disable_Deister As String = "0A" '  lesereinh4.pas       defeis

    ''' <summary>
    ''' Lengths in characters. STAMM_NR_LEN has the same width, 6, as the karte field of
    ''' KomGehRecType.
    ''' </summary>
    Public Const STAMM_NR_LEN As Integer = 6
    Public Const DEVICE_NR_LEN As Integer = 5

    ''' <summary>
    ''' Both markers are wrapped in angle brackets, the same characters as hd_1l and hd_1r.
    ''' </summary>
    Public Const RESERVED_4A As String = "<Reserved-4A>"
    Public Const RESERVED_IS As String = "<Reserved-IS>"

    Public Const DOM_NetManager As String = "DOM NetManager"                ' immer an Handheld
    Public Const DOM_RF_NetManager As String = "DOM RF NetManager"          ' immer an Line-mit-Bus
    Public Const DOM_ITT_NetManager As String = "DOM ITT (NetManager)"      ' immer an Line-mit-Bus
    Public Const DOM_ITT As String = "DOM ITT"                              ' immer an Line - Direktanschluss
    Public Const ACM_TERMINAL As String = "DOM ACM Terminal"               ' immer an Line. Standart "ELS4" Terminal - programm

    '!!! normale Zeichen - Namen ...
    Public Const star_1 As String = "*"
    Public Const und_1 As String = "&"
    Public Const sp_0 As String = ""
    ''' <summary>
    ''' sp_1 is the padding character that every Initialize method passes to FixedLengthString, so
    ''' changing it changes the fill of every space-padded fixed field in this module. sp_0 is the
    ''' empty string.
    ''' </summary>
    Public Const sp_1 As String = " "
    Public Const sp_2 As String = "  "
    Public Const sp_3 As String = "   "
    Public Const ul_1 As String = "_"
    Public Const ul_2 As String = "__"
    Public Const tr_1 As String = "-"
    Public Const tr_2 As String = "--"
    Public Const tr_3 As String = " - "
    ''' <summary>
    ''' VB string literals have no escape sequences, so bs_2 is two backslash characters, not one
    ''' escaped backslash.
    ''' </summary>
    Public Const bs_1 As String = "\"
    Public Const bs_2 As String = "\\"
    Public Const sl_1 As String = "/"
    Public Const sl_3 As String = " / "
    Public Const skl_1 As String = ";"
    Public Const dp_1 As String = ":"
    Public Const dp_2r As String = " :"
    Public Const dp_2l As String = ": "
    Public Const dp_3m As String = " : "
    Public Const pkt_1 As String = "."
    Public Const pkt_2 As String = ".."
    Public Const pkt_3 As String = "..."
    Public Const pkt_5 As String = "....."
    Public Const pkt_10 As String = ".........."
    Public Const az_1 As String = "!"
    Public Const hdaz_3 As String = "<!>"
    Public Const qm_1 As String = "?"
    Public Const hk_1 As String = "'"
    ''' <summary>
    ''' hk_2 is two apostrophes, the form a single apostrophe takes inside an SQL string literal.
    ''' </summary>
    Public Const hk_2 As String = "''"
    Public Const ko_1 As String = ","
    Public Const ko_2l As String = ", "
    Public Const kl_l As String = "("
    Public Const kl_r As String = ")"
    Public Const ekl_l As String = "["
    Public Const ekl_r As String = "]"
    Public Const prz_1 As String = "%"
    Public Const xZUOx As String = "# --> #"
    Public Const hd_1l As String = "<"
    Public Const hd_1r As String = ">"
    Public Const hd_2l As String = "<<"
    Public Const hd_2r As String = ">>"
    Public Const pf_4r As String = " -> "
    Public Const gl_1 As String = "="
    Public Const gl_3 As String = " = "
    ''' <summary>
    ''' These are one-character Strings, not Char values. The letter set has gaps (for example no j,
    ''' p, q, v or w).
    ''' </summary>
    Public Const char_0 As String = "0"
    Public Const char_1 As String = "1"
    Public Const char_2 As String = "2"
    Public Const char_3 As String = "3"
    Public Const char_4 As String = "4"
    Public Const char_5 As String = "5"
    Public Const char_6 As String = "6"
    Public Const char_7 As String = "7"
    Public Const char_8 As String = "8"
    Public Const char_9 As String = "9"
    Public Const char_a As String = "a"
    Public Const char_b As String = "b"
    Public Const char_c As String = "c"
    Public Const char_d As String = "d"
    Public Const char_e As String = "e"
    Public Const char_f As String = "f"
    Public Const char_g As String = "g"
    Public Const char_h As String = "h"
    Public Const char_i As String = "i"
    Public Const char_k As String = "k"
    Public Const char_l As String = "l"
    Public Const char_m As String = "m"
    Public Const char_n As String = "n"
    Public Const char_o As String = "o"
    Public Const char_r As String = "r"
    Public Const char_s As String = "s"
    Public Const char_t As String = "t"
    Public Const char_u As String = "u"
    Public Const char_x As String = "x"
    ''' <summary>
    ''' Each keyword is padded with a space on both sides, so it can be concatenated straight
    ''' between SQL fragments: TABLE_USERS &amp; x_where_x &amp; "x = 1" gives "quadalin.Users where
    ''' x = 1".
    ''' </summary>
    Public Const x_where_x As String = " where "
    Public Const x_and_x As String = " and "
    Public Const x_or_x As String = " or "

    '!!! Konstanten für die Datenbank - TABELLEN
    Public Const TABLE_MANDANTEN As String = "quadalin.Mandanten"
    ''' <summary>
    ''' Every table and view name carries the same schema prefix before the dot, so SQL built from
    ''' these constants always names fully qualified objects.
    ''' </summary>
    Public Const TABLE_ZEITZONEN As String = "quadalin.Zeitzonen"
    Public Const TABLE_LINES As String = "quadalin.Lines"
    Public Const TABLE_ONLINESTAT As String = "quadalin.OnlineStat"
    Public Const TABLE_ONLINECMD As String = "quadalin.OnlineCmd"
    Public Const TABLE_ONLINECMD_FAILED As String = "quadalin.OnlineCmd_Failed"
    Public Const TABLE_DEVICES As String = "quadalin.Devices"
    Public Const VIEW_vDEVICES As String = "quadalin.VDevices"
    ''' <summary>
    ''' This value already includes the alias dx after the table name. It can only be placed where
    ''' SQL allows an alias, such as a FROM or JOIN clause, and conditions must then refer to dx.
    ''' </summary>
    Public Const TABLE_DEVICES_DX As String = "quadalin.Devices dx"
    Public Const TABLE_DEVICE_TYPEN As String = "quadalin.Device_Typen"
    Public Const TABLE_DEVICE_RECHTE As String = "quadalin.Device_Rechte"
    Public Const VIEW_vDEVICE_RECHTE As String = "quadalin.VDevice_Rechte"
    Public Const TABLE_DEVICE_ZUORDNUNG As String = "quadalin.Device_Zuordnung"
    Public Const VIEW_vDEVICE_ZUORDNUNG As String = "quadalin.VDevice_Zuordnung"
    Public Const VIEW_vDEVICE_ZUORDNUNG2 As String = "quadalin.VDevice_Zuordnung2"
    Public Const TABLE_DEVICE_HISTORY As String = "quadalin.Device_History"
    Public Const TABLE_DEVICE_OTHERDATA As String = "quadalin.Device_OtherData"
    Public Const TABLE_SPS_CONFIG As String = "quadalin.SPS_Config"
    Public Const TABLE_MFS_SPS_ZUORDNUNG As String = "quadalin.MFS_SPS_Zuordnung"
    Public Const TABLE_SPS_CONFIG_OEM As String = "quadalin.SPS_Config_OEM"
    Public Const TABLE_OEM_SPS_ZUORDNUNG As String = "quadalin.OEM_SPS_Zuordnung"
    Public Const TABLE_SPS_CONFIG_ACM As String = "quadalin.SPS_Config_ACM"
    Public Const TABLE_ACM_SPS_ZUORDNUNG As String = "quadalin.ACM_SPS_Zuordnung"
    Public Const TABLE_GRUPPEN As String = "quadalin.Gruppen"
    Public Const VIEW_vGRUPPEN As String = "quadalin.VGruppen"
    Public Const TABLE_GRUPPEN_ZUORDNUNG As String = "quadalin.Gruppen_Zuordnung"
    Public Const VIEW_vGRUPPEN_ZUORDNUNG As String = "quadalin.VGruppen_Zuordnung"
    Public Const TABLE_DEVICE_GPZUORDNUNG As String = "quadalin.Device_GpZuordnung"
    Public Const VIEW_vDEVICE_GPZUORDNUNG As String = "quadalin.VDevice_GpZuordnung"
    Public Const VIEW_vSTAMMS_GPZUORDNUNG As String = "quadalin.VStamms_GpZuordnung"
    Public Const VIEW_vDEVICE_BE_GPZUORDNUNG As String = "quadalin.VDevice_BE_GpZuordnung"
    Public Const VIEW_vSTAMMS_BE_GPZUORDNUNG As String = "quadalin.VStamms_BE_GpZuordnung"
    ' 02-01-04
    Public Const TABLE_FTAGKALENDER As String = "quadalin.FTagKalender"
    Public Const TABLE_FEIERTAGE As String = "quadalin.Feiertage"
    Public Const TABLE_FERIENTAGE As String = "quadalin.Ferientage"
    Public Const TABLE_USERS As String = "quadalin.Users"
    Public Const VIEW_vUSERS As String = "quadalin.VUsers"
    Public Const TABLE_USER_OTHERDATA As String = "quadalin.User_OtherData"
    Public Const VIEW_DATABASE_USER As String = "quadalin.VBediener2"
    Public Const TABLE_TRANSPONDER_TYPEN As String = "quadalin.Transponder_Typen"
    Public Const TABLE_STAMMS As String = "quadalin.Stamms"
    Public Const TABLE_STAMM_TYPEN As String = "quadalin.Stamm_Typen"
    Public Const VIEW_vSTAMMS As String = "quadalin.VStamms"
    Public Const TABLE_AUFENTHALT As String = "quadalin.Aufenthalt"
    Public Const TABLE_STAMM_HISTORY As String = "quadalin.Stamm_History"
    Public Const TABLE_STAMM_OTHERDATA As String = "quadalin.Stamm_OtherData"
    '!!! Ursprünglich von ELS4.Dom4Shared in CONSTS verschoben !!!
    Public Const TABLE_EREIGNISSE As String = "quadalin.Ereignisse"
    Public Const VIEW_vEREIGNISSE As String = "quadalin.VEreignisse"
    Public Const TABLE_EREIGNIS_INFOS As String = "quadalin.Ereignis_Infos"
    Public Const TABLE_EREIGNIS_INFO_DEVICES As String = "quadalin.Ereignis_Info_Devices"
    Public Const VIEW_vEREIGNIS_INFO_DEVICES As String = "quadalin.VEreignis_Info_Devices"
    ' 02-01-04
    Public Const TABLE_EREIGNIS_LOCKNR As String = "quadalin.Ereignis_LockNr"
    Public Const TABLE_JOURNAL As String = "quadalin.Journal"
    Public Const TABLE_IO_DEVICE_ZUORDNUNG As String = "quadalin.IO_Device_Zuordnung"
    Public Const VIEW_IO_DEVICE_ZUORDNUNG As String = "quadalin.VIO_Device_Zuordnung"
    Public Const TABLE_IO_ZE_DEVICE_ZUORDNUNG As String = "quadalin.IO_ZE_Device_Zuordnung"
    Public Const TABLE_IO_DEVICE_INPUTDESC As String = "quadalin.IO_Device_InputDesc"
    Public Const TABLE_IO_DEVICE_OUTPUTDESC As String = "quadalin.IO_Device_OutputDesc"
    Public Const TABLE_STAMM_GUELTIGX As String = "quadalin.Stamm_GueltigX"
    Public Const VIEW_vSTAMMS_GUELTIGX As String = "quadalin.VStamms_GueltigX"   'NEU
    '!!!
    ' 02-07-2012 : Nach wiederholter Diskussion - Anwendungs Einheitlichkeit, Übersichtlichkeit etc ..
    '            : wird die Tabelle immer in der Komplett Form angesteuert. also : ... x8
    '            : ansonsten problembehaftete Fehlersucken an vorderster Regional Front !!!
    Public Const TABLE_STAMM_BLACKLIST As String = "quadalin.Stamm_Blacklist"


    ''' <summary>
    ''' Holds one device description record. Its three VB6.FixedLengthString fields are reference
    ''' objects that stay Nothing until Initialize creates them, so Initialize must run before Typ,
    ''' SerienNr or Version is read or written.
    ''' </summary>
    Public Structure TheklaType
        Public IP_Adresse As String       '      string[15];
        Public Description As String '       charl.[1..7]; kurz *)
        Public LabelNr As String       '       integer; slwnr2
        ''' <summary>
        ''' The VBFixedString width and the length passed to New FixedLengthString in Initialize
        ''' must agree (2, 8 and 4 here). Values assigned through the Value property are padded or
        ''' cut to that length.
        ''' </summary>
        <VBFixedString(2)> Public Typ As VB6.FixedLengthString    '            string[2]; typnr
        <VBFixedString(8)> Public SerienNr As VB6.FixedLengthString '        string[8];
        <VBFixedString(4)> Public Version As VB6.FixedLengthString  '        string[4];
        ''' <summary>
        ''' Resets the String fields to empty and replaces each fixed-length field with a new
        ''' space-filled buffer. Calling it again discards earlier contents.
        ''' </summary>
        Public Sub Initialize()
            IP_Adresse = ""
            Description = ""
            LabelNr = ""
            Typ = New VB6.FixedLengthString(2, sp_1)
            SerienNr = New VB6.FixedLengthString(8, sp_1)
            Version = New VB6.FixedLengthString(4, sp_1)
        End Sub
    End Structure


    ''' <summary>
    ''' Holds modem connection data. Initialize does not touch xCOM1, xCOM2, RedoComm or MandantNr,
    ''' so these keep their current values; in a fresh structure they are 0 and False.
    ''' </summary>
    Public Structure ModemType
        Public xCOM1 As Integer     ' = &H0
        Public xCOM2 As Integer     ' = &H0
        Public RedoComm As Boolean
        Public DeviceTyp As String       '       string[2];
        Public DT_Desc As String         'zeigt text  ' = &H0      '!!!??? swt-description
        Public DeviceDesc As String      ' = &H0      '!!!??? slw-description
        Public DeviceSNumber As String   ' = &H0      '!!! ???
        Public xIP As String       ' = &H0      '!!!??? ip   '!!!
        Public xPort As String       ' = &H0      '!!!??? port '!!!
        Public DialPrefix As String      ' = &H0
        Public DialNumber As String      ' = &H0
        Public MandantNr As Integer
        ''' <summary>
        ''' DialDays is 16 characters wide and DialTimes 256. Initialize fills both with spaces at
        ''' the same widths.
        ''' </summary>
        <VBFixedString(16)> Public DialDays As VB6.FixedLengthString     ' = &H0      '!!!??? days
        <VBFixedString(256)> Public DialTimes As VB6.FixedLengthString   ' = &H0      '!!!??? zeiten
        Public Sub Initialize()
            DeviceTyp = ""
            DT_Desc = ""
            DeviceDesc = ""
            DeviceSNumber = ""
            xIP = ""
            xPort = ""
            DialPrefix = ""
            DialNumber = ""
            DialDays = New VB6.FixedLengthString(16, sp_1)
            DialTimes = New VB6.FixedLengthString(256, sp_1)
        End Sub
    End Structure


    ''' <summary>
    ''' Holds one device record, including buffers for online event data. Initialize creates the two
    ''' fixed strings and the two byte arrays; the numeric fields and Step1Done are left unchanged.
    ''' </summary>
    Public Structure DeviceType
        'Device Daten
        Public LineNr As Integer                            ' &H0   
        Public DeviceNr As Integer                          ' &H0   
        Public LeserNr As String                            ' = &H0     
        Public IP_Adresse As String                         ' = &H0     
        Public IP_Port As String                            ' = &H0     
        Public IP_SubnetMask As String                      ' = &H0     
        Public IP_Gateway As String                         ' = &H0   
        Public TheklaPara As String                         ' = &H0   
        Public ProAESKey32 As String                        ' = &H0
        <VBFixedString(2)> Public DeviceTyp As VB6.FixedLengthString   ' string[2]; type
        <VBFixedString(8)> Public DeviceSNr As VB6.FixedLengthString   ' string[8]; SNr
        Public DeviceTypDesc As String                      ' Devicetyp - Beschreibung
        Public DeviceDesc As String                         ' Devicename
        Public ZuoDeviceDesc As String                      ' Zuo.Devicename
        'Zusätzlich Hardwaredetails Device Infos
        Public Max_Transponder As Integer ' &H0      'max. Transpondernummern (1000, 64000, ... 2^16-1)
        Public DeviceMndt As Integer                        ' &H0   
        Public SPS_ConfigNr As Integer                      ' &H0   
        Public ZE_Buchung As Integer ' &H0           'ZE Buchungs - Condition
        Public ProgFlag As Integer '
        Public OnlineStatus As Integer       ' Onlinestatus !!! Speziell für ELS4F/STAMMD...
        Public Step1Done As Boolean ' &H0             'sobald der Device auch den Status 1 hat - Disable ???((((
        Public FTagKalenderNr As Integer ' &H0        'FeiertagsKalenderNr.
        Public EventsOutOfDate As Integer  'die Events des Devices sind nicht mehr aktuell
        Public MaxEventDateDb As Double    'maximales Eventdatum des Devices aus der Datenbank
        '!!! Felder für ONLINE - Operationen ...
        <VBFixedArray(15)> Public SP_EreigLogs() As Byte    ' = MAX_SP_EREIGLOGS
        <VBFixedArray(255)> Public SP_Ereignis() As Byte     ' = 256 - 1
        Public Sub Initialize()
            LeserNr = ""
            IP_Adresse = ""
            IP_Port = ""
            IP_SubnetMask = ""
            IP_Gateway = ""
            TheklaPara = ""
            ProAESKey32 = ""
            DeviceTypDesc = ""
            DeviceDesc = ""
            ZuoDeviceDesc = ""
            DeviceTyp = New VB6.FixedLengthString(2, sp_1)
            DeviceSNr = New VB6.FixedLengthString(8, sp_1)
            ' ReDim without Preserve allocates new zero-filled arrays with the same upper bounds
            ' as the attributes, so any earlier bytes are lost.
            ReDim SP_EreigLogs(15)    'jetzt neu
            ReDim SP_Ereignis(255)    'jetzt neu
        End Sub
    End Structure


    ''' <summary>
    ''' Initialize creates only the 2-character DeviceTyp buffer; the numbers and the three flags
    ''' keep their values.
    ''' </summary>
    Public Structure ZuoDeviceType
        Public DeviceNr As Integer      ' &H0
        Public MandantNr As Integer     ' &H0
        <VBFixedString(2)> Public DeviceTyp As VB6.FixedLengthString   'Devicetype ist immer programierbar
        Public IsProgramer As Boolean
        Public IsModem As Boolean
        Public IsArea As Boolean ' 08-08-10
        Public Sub Initialize()
            DeviceTyp = New VB6.FixedLengthString(2, sp_1)
        End Sub
    End Structure


    ''' <summary>
    ''' Initialize empties the three String fields and creates the 2-, 2- and 8-character fixed
    ''' fields. StammNr, ZuoDeviceNr and CallerIsProgDevice are left as they are.
    ''' </summary>
    Public Structure StammType
        Public StammNr As Integer   ' &H0
        Public StammTypDesc As String       ' &H0      'sknetw4: UserNrName
        Public KartenNr As String              ' &H0
        Public TransponderTypDesc As String      ' &H0      'Kart <Text>
        Public ZuoDeviceNr As Integer    ' &H0      'Devicetype ist immer programierbar
        <VBFixedString(2)> Public StammTyp As VB6.FixedLengthString    ' = &H0
        <VBFixedString(2)> Public TransponderTyp As VB6.FixedLengthString
        <VBFixedString(8)> Public TransponderSNr As VB6.FixedLengthString
        Public CallerIsProgDevice As Boolean    ' 05-12-2014

        Public Sub Initialize()
            StammTypDesc = ""
            KartenNr = ""
            TransponderTypDesc = ""
            StammTyp = New VB6.FixedLengthString(2, sp_1)
            TransponderTyp = New VB6.FixedLengthString(2, sp_1)
            TransponderSNr = New VB6.FixedLengthString(8, sp_1)
        End Sub
    End Structure

    ''' <summary>
    ''' Username and UserDesc are 256 characters wide. UserAccess is declared 60 wide.
    ''' </summary>
    Public Structure UserType
        Public UserNr As Integer ' &H0
        <VBFixedString(256)> Public Username As VB6.FixedLengthString  '  = string[32]; <DB-USERNAME>
        <VBFixedString(256)> Public UserDesc As VB6.FixedLengthString  ' = string[32]; <Bediener-Name>
        <VBFixedString(60)> Public UserAccess As VB6.FixedLengthString 'zur Aufbereitung der ELS-Oberfläche
        Public Sub Initialize()
            Username = New VB6.FixedLengthString(256, sp_1)
            UserDesc = New VB6.FixedLengthString(256, sp_1)
            ' ICON_TRSP_EM_1_ZE0 is 60, so this buffer matches the declared width of UserAccess.
            ' Renumbering that icon constant would change this length as well.
            UserAccess = New VB6.FixedLengthString(ICON_TRSP_EM_1_ZE0, sp_1)
        End Sub
    End Structure


    ''' <summary>
    ''' A fixed-width text record whose field order defines the layout: 1+1+8+1+6+1+6+1+30+1+3+1+2+2
    ''' gives 64 characters per record, counting the trailing two-character CrLf field. Reordering
    ''' or resizing a field shifts every field after it.
    ''' </summary>
    Public Structure KomGehRecType
        ''' <summary>
        ''' tserv and the sep fields are Char and are not set by Initialize. They hold ChrW(0) until
        ''' assigned.
        ''' </summary>
        Public tserv As Char
        Public sep0 As Char      ' ; -- Semikolon
        <VBFixedString(8)> Public datum As VB6.FixedLengthString
        Public sep1 As Char
        <VBFixedString(6)> Public zeit As VB6.FixedLengthString
        Public sep2 As Char
        <VBFixedString(6)> Public karte As VB6.FixedLengthString
        Public sep3 As Char
        <VBFixedString(30)> Public nameA As VB6.FixedLengthString  ' sp | NameA
        Public sep4 As Char
        <VBFixedString(3)> Public leser As VB6.FixedLengthString   '  = string[3];   // platznummer des lesers
        Public sep5 As Char
        <VBFixedString(2)> Public aktion As VB6.FixedLengthString  '  = string[2];   // operationsart
        <VBFixedString(2)> Public CrLf As VB6.FixedLengthString
        Public Sub Initialize()
            ' Unlike the other structures, these buffers are created without a fill character
            ' argument.
            datum = New VB6.FixedLengthString(8)
            zeit = New VB6.FixedLengthString(6)
            karte = New VB6.FixedLengthString(6)
            nameA = New VB6.FixedLengthString(30)
            leser = New VB6.FixedLengthString(3)
            aktion = New VB6.FixedLengthString(2)
            CrLf = New VB6.FixedLengthString(2)
        End Sub
    End Structure       ' SYS_EventRec


    ''' <summary>
    ''' A plain structure with no fixed-length members, so it needs no Initialize. cWidth is a
    ''' Single, not an Integer.
    ''' </summary>
    Public Structure ColumnType
        Public cDesc As String
        Public cTag As String
        Public cWidth As Single
        Public cIsOk As Boolean
    End Structure


    ''' <summary>
    ''' All seven flags are Boolean and default to False in a new structure.
    ''' </summary>
    Public Structure DeviceXType    'vDevice_Zuordnung
        Public IsZuoDevice As Boolean
        Public IsProgramer As Boolean
        Public IsModem As Boolean
        Public IsArea As Boolean
        Public IsProgramerDevice As Boolean
        Public IsModemDevice As Boolean
        Public IsAreaDevice As Boolean
    End Structure


    ''' <summary>
    ''' Date and time are kept as six separate Integers, so building a date from them needs each
    ''' part in range. Field order here does not form a file layout, since there are no fixed-length
    ''' members.
    ''' </summary>
    Public Structure EreigLogDataType
        Public lfdnr As Integer ' 1 als Default (defined in Dom4Shared.Dom4Shared) - OK !
        Public EreigNr As Integer ' &H0                              ' = dom4ct4.pas.IDX.NR
        Public erTag As Integer ' &H0
        Public erMonat As Integer ' &H0
        Public erJahr As Integer ' &H0
        Public erStunde As Integer ' &H0
        Public erMinute As Integer ' &H0
        Public erSekunde As Integer ' &H0      ' **
        Public tTypSNr As String ' &H0                         '
        Public EreigInfo As String ' &H0                       'eventinfo
    End Structure


    ''' <summary>
    ''' FeiertagDatum is a String, not a Date, so comparing two holidays by this field compares
    ''' text, not calendar order.
    ''' </summary>
    Public Structure FeiertagType
        Public FeiertagNr As Integer ' &H0        ' Feiertage.feiertagsid
        Public FeiertagDesc As String
        Public FeiertagDatum As String ' &H0     ' = 12.06/1998 
        ' nur in dieser Tabelle
        Public FTagKalenderNr As Integer ' &H0
    End Structure


    'ist von sknetw4/ dom4ct4 ...
    Public Enum FormConsts
        ''' <summary>
        ''' Members get the implicit values 0 to 3 in declaration order, so fUnloaded is 0 and is
        ''' also the value of an unassigned FormConsts variable.
        ''' </summary>
        fUnloaded
        fLoaded
        fActivated
        fDeactivated
    End Enum

    ''' <summary>
    ''' Position and size are stored as Strings. A caller must convert them to numbers before using
    ''' them as form coordinates; with Option Strict Off an implicit conversion compiles but fails
    ''' at run time on non-numeric text.
    ''' </summary>
    Public Structure FormSettingsType
        Public fsLeft As String   ' numerische Daten werden hier als String ausgespuckt
        Public fsTop As String    ' und s[1..n] entsorgt 
        Public fsWidth As String  ' testen und dann die Rückwandlung
        Public fsHeight As String
    End Structure


    ''' <summary>
    ''' Mixes String fields with six Integer limits. A new structure has the Integers at 0, not 1.
    ''' </summary>
    Public Structure LicenseType
        Public xKUNDEN_SERIENNR As String    '  System_DB.Kunden.KundenSNr
        Public xKUNDEN_NAME As String        '  System_DB.Kunden.KundenName
        Public xDB_VERSION As String         '   VarChar
        Public xANLAGEN_NR As Integer           ' = 1 as default in DomShared ... AllesOK !
        Public xMAX_LESER As Integer            ' = 1 as default in DomShared ... AllesOK !
        Public xMAX_MANDANT As Integer          ' = 1 as default in DomShared ... AllesOK !
        Public xMAX_USER As Integer             ' = 1 as default in DomShared ... AllesOK !
        Public xMAX_PERSON As Integer           ' = 1 as default in DomShared ... AllesOK !
        Public xOPTIONEN As Integer             ' = 1 as default in DomShared ... AllesOK !
    End Structure


    ''' <summary>
    ''' portHex4 and ipHex8 are Strings meant to hold hex text, while PSrvPort is a plain Integer.
    ''' </summary>
    Public Structure LineDataType
        Public portHex4 As String       'als hex string ???/
        'vorposition  anhängen 8 Stellen anfügen und hier ablegen !!!
        Public ipHex8 As String       ' = &H0   
        Public ip As String       ' = &H0   
        Public PSrvPort As Integer
    End Structure


    ''' <summary>
    ''' MandantSel is a Boolean, while MandantSel2 is a String.
    ''' </summary>
    Public Structure MandantType
        Public MandantNr As Integer '    ' &H0             ' laufende Nummer
        Public MandantDesc As String ' &H0                ' Mandatenbezeichnung (AingabeText)
        Public MandantSel As Boolean ' &H0                ' Auswahlquelle für MANDANT_NR
        Public MandantSel2 As String '
    End Structure


    ''' <summary>
    ''' A small caption, text and result bundle. mbRes defaults to 0, which is not one of the
    ''' MsgBoxResult button values (OK is 1).
    ''' </summary>
    Public Structure MsgInfoType
        Public cpt As String   ' Caption
        Public txt As String     ' Texte       das ist eine Art msgbox struct.
        Public mbRes As MsgBoxResult
    End Structure


    ''' <summary>
    ''' ParamString is Nothing until a caller ReDims it, and ParamCount is not tied to the array
    ''' length, so code that fills one must keep the other in step.
    ''' </summary>
    Public Structure ParamType
        Public ParamCount As Integer            'Anzahl der Übergabewerte
        Public ParamString() As String          'Übergabewerte max 7 Stück
    End Structure


    Public Enum UnloadModeEnum
        ''' <summary>
        ''' Members take the implicit values 0 to 4 in order, so ulUser is 0 and is also the value
        ''' of an unassigned UnloadModeEnum variable.
        ''' </summary>
        ulUser
        ulCancel
        ulOk
        ulUnload
        ulLoading
    End Enum

End Module
