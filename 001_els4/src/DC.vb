' Holds the shared constants of the DC module. These are the two-character device-type codes that
' the send routines compare against and parse as hex, and quoted, comma-separated lists of those
' codes grouped by device family and handheld kind. They also include the marker text returned for
' empty event reads and the names of the settings keys.
Partial Module DC

    ''' <summary>
    ''' Type codes are two-character strings compared by value; Send_DalbeVioX and Do_WaitData
    ''' also parse them as hex, so a new numeric type needs a code that parses as hex.
    ''' </summary>
    Public Const TYP_PC_03 As String = "03"
    Public Const TYP_HHELD_04 As String = "04"
    Public Const TYP_HHELD_05 As String = "05"
    Public Const TYP_HHELD_06 As String = "06"
    Public Const TYP_HHELD_07 As String = "07"
    Public Const TYP_HHELD_08 As String = "08"
    Public Const TYP_HHELD_09 As String = "09"
    ''' <summary>
    ''' HX, MX, X0 and X1 are not plain hex bytes, unlike the device codes around them.
    ''' </summary>
    Public Const TYP_HHELD_X As String = "HX"
    Public Const TYP_ANALOGMODEM As String = "0A"
    Public Const TYP_ISDN_TA As String = "0B"
    Public Const TYP_MODEM_X As String = "MX"
    Public Const TYP_OFFLINE As String = "X0"
    Public Const TYP_ONLINE As String = "X1"
    Public Const TYP_KNAUFZYLINDER As String = "11"
    Public Const TYP_STG_MFS As String = "12"
    Public Const TYP_LESESTEUEREINHEIT As String = "13"
    Public Const TYP_STG_V10 As String = "14"
    ''' <summary>
    ''' OEM and BUT units take their own line settings in Init_IR_Dongle; all other types there use
    ''' the ACM settings.
    ''' </summary>
    Public Const TYP_STG_OEM As String = "15"
    Public Const TYP_STG_BUT As String = "16"
    Public Const TYP_PTG_RDR As String = "18"
    Public Const TYP_BSL_PRO_20 As String = "20"
    Public Const TYP_BSL_PRO_21 As String = "21"
    Public Const TYP_BSL_PRO_22 As String = "22"
    Public Const TYP_STG_ACM1 As String = "32"
    Public Const TYP_STG_ACM2 As String = "34"
    Public Const TYP_STG_ACM3 As String = "36"
    Public Const TYP_PTG_ACM3C As String = "3C"
    Public Const TYP_STG_ACM3E As String = "3E"
    Public Const TYP_ACM3_DOM_ITT As String = "3F"
    Public Const TYP_ZYL_PRO_40 As String = "40"
    Public Const TYP_ZYL_PRO_41 As String = "41"
    ''' <summary>
    ''' Also used by Write_SecretKey as the last two hex digits it expects in the readback of the
    ''' third key block.
    ''' </summary>
    Public Const TYP_ZYL_PRO_42 As String = "42"
    Public Const TYP_ZYL_PRO_43 As String = "43"
    Public Const TYP_ZYL_PRO_49 As String = "49"
    Public Const TYP_ZYL_PRO_4B As String = "4B"
    Public Const TYP_ZYL_PRO_4D As String = "4D"
    Public Const TYP_ZYL_PRO_4F As String = "4F"
    Public Const TYP_AREA As String = "FF"
    'Access-Leser ...
    Public Const TYP_BUT_LESER As String = "0E"
    ''' <summary>
    ''' These reader codes are the ones Send_DalbeVioX treats as handheld-side readers;
    ''' ACCESS_DEVICE_NONE below repeats them with TYP_BUT_LESER.
    ''' </summary>
    Public Const TYP_ACM1_RDR As String = "31"
    Public Const TYP_ACM2_RDR As String = "33"
    Public Const TYP_ACM3_RDR As String = "35"
    ''' <summary>
    ''' 3B is not among the reader codes that Send_DalbeVioX treats as handheld-side readers, though
    ''' ACCESS_DEVICE_NONE lists it.
    ''' </summary>
    Public Const TYP_ACM3B_RDR As String = "3B"
    Public Const TYP_ACM3D_RDR As String = "3D"

    ''' <summary>
    ''' Each list holds quoted codes separated by commas, the form of a SQL IN list; a list has to
    ''' be updated by hand when a type constant is added.
    ''' </summary>
    Public Const MODEM_TYPES As String = "'0A','0B'" 'Modems Analog / ISDN
    Public Const HANDHELD_TYPES_ELS1 As String = "'04','05'"
    Public Const HANDHELD_TYPES_V10 As String = "'06','07'"
    Public Const HANDHELD_TYPES_ELS_PDA As String = "'08','09'"
    Public Const HANDHELD_TYPES_ALL As String = "'04','05','06','07','08','09'"
    Public Const HHELD_DEVICES_ELS1 As String = "'11','12','13'"
    Public Const HHELD_DEVICE_V10 As String = "'14'"
    Public Const HHELD_DEVICE_OEM As String = "'15'"
    Public Const HHELD_DEVICE_BUT As String = "'16'"
    Public Const HHELD_DEVICE_ACM1 As String = "'32'"
    Public Const HHELD_DEVICE_ACM2 As String = "'34'"
    Public Const HHELD_DEVICE_ACM3 As String = "'36'"
    Public Const HHELD_DEVICE_PRO As String = "'49'"
    Public Const HHELD_DEVICE_PRO_ALL As String = "'40','41','42','49','4B','4D','4F'"
    Public Const HHELD_DEVICES_PDA20 As String = "'15','16'"
    Public Const HHELD_DEVICES_PDA21 As String = "'11','12','13','15','16','32'"
    Public Const HHELD_DEVICES_PDA22 As String = "'11','12','13','15','16','32','34'"
    Public Const HHELD_DEVICES_PDA30 As String = "'11','12','13','15','16','32','34','40','41','42','49','4B','4D','4F'"
    Public Const HHELD_DEVICES_PDA32 As String = "'11','12','13','15','16','32','34','36','40','41','42','49','4B','4D','4F'"
    ''' <summary>
    ''' PDA40 drops 11, 12, 13 and 16 from PDA32, and PDA41 adds the BSL codes 20, 21 and 22 to
    ''' PDA40.
    ''' </summary>
    Public Const HHELD_DEVICES_PDA40 As String = "'15','32','34','36','40','41','42','49','4B','4D','4F'"
    Public Const HHELD_DEVICES_PDA41 As String = "'15','20','21','22','32','34','36','40','41','42','49','4B','4D','4F'"
    Public Const ACCESS_DEVICES_ELS1 As String = "'11','12','13'"
    Public Const ACCESS_DEVICES_ELS2 As String = "'15','16','32','34','36','3C','3E','3F'"
    Public Const ACCESS_DEVICE_V10 As String = "'14'"
    Public Const ACCESS_DEVICE_OEM As String = "'15'"
    Public Const ACCESS_DEVICE_BUT As String = "'16'"
    Public Const ACCESS_DEVICE_PTG As String = "'18'"
    Public Const ACCESS_DEVICE_BSL20 As String = "'20'"
    Public Const ACCESS_DEVICE_BSL As String = "'21'"
    Public Const ACCESS_DEVICE_BSL22 As String = "'22'"
    Public Const ACCESS_DEVICE_ACM1 As String = "'32'"
    Public Const ACCESS_DEVICE_ACM2 As String = "'34'"
    Public Const ACCESS_DEVICE_ACM3 As String = "'36'"
    Public Const ACCESS_DEVICE_ACM3C As String = "'3C'"
    Public Const ACCESS_DEVICE_ACM3E As String = "'3E'"
    Public Const ACCESS_DEVICE_ACM3F As String = "'3F'"
    Public Const ACCESS_DEVICE_PRO As String = "'49'"
    Public Const INTELLIGENT_DEVICE_ALL As String = "'21','22','36','3F','41','49','4B','4D','4F'"
    Public Const ACCESS_DEVICE_BSL_ALL As String = "'20','21','22'"
    Public Const ACCESS_DEVICE_PRO_ALL As String = "'40','41','42','49','4B','4D','4F'"
    Public Const ACCESS_DEVICES_ELS_ALL As String = "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'"
    Public Const MODEM_DEVICES_ELS_ALL As String = "'11','12','13','15','18','32','34'"
    Public Const ACCESS_DEVICE_NONE As String = "'0E','31','33','35','3B','3D'"

    Public Const EVENT_NO_DATA As String = "<NODATA>"

    '-- SettingStrings ...
    Public Const Handheld_ComPort As String = "Handheld_ComPort"
    ''' <summary>
    ''' Setting key names; Send_DalbeVioX writes DeviceXX_IRDongle back to the ini file when it
    ''' switches the device-side dongle on.
    ''' </summary>
    Public Const DeviceXX_ComPort As String = "DeviceXX_ComPort"
    Public Const Mod_ISDN_ComPort As String = "Mod_ISDN_ComPort"
    Public Const OEM_Com_Settings As String = "OEM_ComSettings"
    Public Const BUT_Com_Settings As String = "BUT_ComSettings"
    Public Const PTG_Com_Settings As String = "PTG_ComSettings"
    Public Const ACM_Com_Settings As String = "ACM_ComSettings"
    Public Const PRO_Com_Settings As String = "PRO_ComSettings"
    Public Const Handheld_IRDongle As String = "Handheld_IRDongle"
    Public Const DeviceXX_IRDongle As String = "DeviceXX_IRDongle"

End Module
