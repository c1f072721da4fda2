''' <summary>
''' Sends commands to field devices through dalbevio.Send_Command and turns its return codes into
''' retries, error texts and device state. Send_DalbeVio is the guarded entry point; it hands the
''' actual send to Send_DalbeVioX, which picks the timeouts and runs the retry loop for each
''' command. Commands that fail are stored in quadalin.OnlineCmd_Failed by Insert_OnlineCmdFailed,
''' and Repeat_OnlineCmdFailed later re-checks the database before putting them back into
''' quadalin.OnlineCmd. DialAndProg dials a modem, swaps the global device list for the devices
''' behind that modem, programs them in a fixed sequence, and then restores both the list and the
''' serial settings. Module-level flags such as ModemProgIsActive, IPDeviceIncluded, AddTimeout2 and
''' the busy and timeout counters are shared by these paths and change how later sends are timed,
''' retried or recorded.
''' </summary>
Module DC

#Region "Global Constants: "
    '** DC Module ist nur im ELS4 Hauptprogramm aktiv ("EVENT_NO_DATA").
    '========== ACHTUNG: Mit 0 beginnen ==========
    '** don't change '''!! Device Type Constants: ******************************
    Public Const TTYP_HITAG_2 As String = "00"
    ''' <summary>
    ''' Transponder type codes are two-character text and are compared as text. Some of them equal
    ''' device type codes in the next block: "0A" is both TTYP_BUTLER and TYP_ANALOGMODEM, and "FF"
    ''' is also TYP_SENDDEVICE and TYP_AREA. A value must therefore only be compared against the
    ''' block it was read for.
    ''' </summary>
    Public Const TTYP_HITAG_1 As String = "01"
    Public Const TTYP_DEISTER_ALT As String = "02"
    Public Const TTYP_DEISTER_NEU As String = "03"
    Public Const TTYP_DEISTER_0X As String = "0X"
    Public Const TTYP_BUTLER As String = "0A"
    Public Const TTYP_HITAG_S As String = "0C"
    Public Const TTYP_EM_1 As String = "2A"
    Public Const TTYP_EM_2 As String = "2B"
    Public Const TTYP_UNDEFINIERT As String = "FF"
    '****************************************************************************


    '** MUST BE Equal to TYP_... Constants in DalbeVio.pas ******************************
    Public Const TYP_HHELD_04 = "04" '/* = 4 Handheld (Vendo 22-88) */
    ''' <summary>
    ''' Device type codes are matched against xdev.DeviceTyp.Value in the Select Case blocks of this
    ''' module. Do_WaitData also ranks devices by the numeric value of this code and prefers the
    ''' smallest, so "11" (17) wins over "12" (18). TYP_SENDDEVICE and TYP_AREA share "FF", so a
    ''' Select Case listing both runs only the first matching Case.
    ''' </summary>
    Public Const TYP_HHELD_05 = "05" '/* = 5 Handheld (FGR 100) */
    Public Const TYP_HHELD_06 = "06" '/* = 6 Handheld (FGR 115) */
    Public Const TYP_HHELD_07 = "07" '/* = 7 Handheld (LSG 200) */
    Public Const TYP_HHELD_08 = "08" '/* = 8 Handheld (ELS3-Programmer) */
    Public Const TYP_HHELD_09 = "09" '/* = 9 Handheld (VarioProg/SmartVario) */
    ''' <summary>
    ''' TYP_ANALOGMODEM and TYP_ISDN_TA are the entries of MODEM_TYPES, which Check_AutoDial_All
    ''' uses to find modems. DialAndProg waits 2000 ms after dialing when the modem is TYP_ISDN_TA
    ''' and 8000 ms for any other type.
    ''' </summary>
    Public Const TYP_ANALOGMODEM = "0A" '/* = 10 Analog-Modem */
    Public Const TYP_ISDN_TA = "0B" '/* = 11 ISDN-TA */
    Public Const TYP_KNAUFZYLINDER = "11" '/* = 17 Knaufzylinder */
    Public Const TYP_STG_MFS = "12" '/* = 18 Standgeraet MFS */
    Public Const TYP_LESESTEUEREINHEIT = "13" '/* = 19 Lesesteuereinheit (1991) */
    Public Const TYP_STG_V10 = "14"       '/* = 20 Standgeraet V.1.0, rev. 2 */
    Public Const TYP_STG_OEM = "15"       '/* = 21 Standgeraet INFORM-8 */
    Public Const TYP_STG_BUT = "16"       '/* = 22 Standgeraet Butler */
    Public Const TYP_STG_KDS = "17"       '/* = 23 Standgeraet KDS */
    Public Const TYP_PTG_RDR = "18"       '/* = 24 PTG-Leser */
    Public Const TYP_BSL_PRO_22 = "22"            '/* = 34 Schluessel BSL-PRO */
    Public Const TYP_STG_ACM1 = "32"       '/* = 50 Standgeraet Cytrol V1    */
    Public Const TYP_STG_ACM2 = "34"       '/* = 52 Standgeraet Cytrol V2    */
    Public Const TYP_STG_ACM3 = "36"       '/* = 54 Standgeraet Cytrol V3-Mifare    */
    Public Const TYP_PTG_ACM3C = "3C"      '/* = 60 PTG-Modul ID60          */
    Public Const TYP_STG_ACM3E = "3E"       '/* = 62 Standgeraet Cytrol V3 EINGANG    */
    Public Const TYP_ACM3_DOM_ITT = "3F"  '/* = 63 Standgeraet Cytrol V3 */
    Public Const TYP_ZYL_PRO_43 = "43"      '/* = 67 Zylinder "Pro" */
    Public Const TYP_ZYL_PRO_4B = "4B"      '/* = 75 Zylinder "Pro" */
    Public Const TYP_ZYL_PRO_4F = "4F"      '/* = 79 Zylinder "Pro" + Diagnostic */
    Public Const TYP_ACM1_LESER = "31"       '/* = 49 Leser an Standgeraet Cytrol V1  */
    Public Const TYP_ACM2_LESER = "33"       '/* = 51 Leser an Standgeraet Cytrol V2  */
    Public Const TYP_ACM3_LESER = "35"       '/* = 53 Leser an Standgeraet Cytrol V3  */
    Public Const TYP_ACM3B_LESER = "3B"      '/* = 59 Leser an PTG-Modul ID60        */
    Public Const TYP_ACM3D_LESER = "3D"      '/* = 61 Leser an Standgeraet Cytrol V3 EINGANG  */
    Public Const TYP_NETMANAGER = "C0"       '/* = 192 NetmanagerNr */
    Public Const TYP_RF_NETMANAGER = "C1"      '/* = 193 Funk-NetmanagerNr */
    Public Const TYP_ITT_NETMANAGER = "CF" '/* = 207 ITT Netmanager */
    Public Const TYP_SENDDEVICE = "FF"       '/* = 255 SendDevice */
    Public Const TYP_AREA = "FF"       '/* = 255 Area-Device */
    '****************************************************************************

    '** IntelligentDeviceTyps in DeviceNr-Sequence (Parameters speichern) **
    Public Const INTELLIGENT_DEVICE_ALL As String = _
        "'22','36','3F','41','49','4B','4D','4F'"
    ''' <summary>
    ''' These lists are single-quoted, comma-separated strings meant to be placed inside an SQL "in
    ''' (...)" clause, as Check_AutoDial_All does with MODEM_TYPES. Each entry must keep its quotes
    ''' and two-character form so it matches the DeviceTyp text stored in the tables.
    ''' </summary>
    Public Const MODEM_TYPES As String = "'0A','0B'"
    Public Const HANDHELD_TYPES As String = "'04','05'"
    '** Gleicher Sequence wie bei Get_Init_CodeFks(Method): 
    Public Const ACCESS_DEVICES_ELS1 As String = "'11','12','13'"
    Public Const ACCESS_DEVICES_ELS_ALL As String = _
             "'11','12','13','15','16','18','22','32','34','36','3C','3E','3F','4B','4F'"
    Public Const ONLINE_DEVICES_ELS_ALL As String = _
             "'0A','0B','11','12','13','15','16','18','22','32','34','36','3C','3E','3F','4B','4F'"

#Region "Event-Texts to show.: "
    '===================================================================================================
    '========================= EventText-Constants =====================================================
    '===================================================================================================
    Public Const EVENT_NO_DATA As String = "<NODATA>"

#End Region


    '============================== Retry/Timeout ( must be Equal to DalbeVio.pas ) =================
    Public Const MAX_TIMEOUT1 As Integer = 400
    ''' <summary>
    ''' Default second timeout in ms for Send_DalbeVioX. MAX_TIMEOUT1 also serves as the pause between
    ''' -8 and -3 retries.
    ''' </summary>
    Public Const MAX_TIMEOUT2 As Integer = 600  '(beim Hochfahren langsamer)
    ''' <summary>
    ''' The number of rc -2 retries in Send_DalbeVioX. By default this is MAX_TIMEOUT2a_RETRY, so a
    ''' command is sent at most 6 times before the "[0]" fallback is checked. F and G sent to
    ''' TYP_KNAUFZYLINDER, TYP_STG_MFS or TYP_LESESTEUEREINHEIT use MAX_TIMEOUT2b_RETRY instead, or
    ''' MAX_TIMEOUT2c_RETRY when the device's Max_Transponder is 3000. MAX_TIMEOUT2b_RETRY is also
    ''' the position threshold for the counter digit in Insert_OnlineCmdFailed.
    ''' </summary>
    Private Const MAX_TIMEOUT2a_RETRY As Integer = 5
    Private Const MAX_TIMEOUT2b_RETRY As Integer = 11
    Private Const MAX_TIMEOUT2c_RETRY As Integer = 31
    Private Const MAX_TIMEOUT2x_RETRY As Integer = 3
    ''' <summary>
    ''' Limits the retries after a busy answer (rc 1). Each busy answer first pauses MAX_WAITDATA
    ''' and only then checks the limit. With 7 retries and 1000 ms, a device that stays busy holds
    ''' one call for 8 pauses, about 8 seconds plus the send times, before BusyStatus is set to
    ''' MAX_BUSY_STATUS.
    ''' </summary>
    Private Const MAX_STATUS1_RETRY As Integer = 7
    ''' <summary>
    ''' MAX_BUSY_STATUS is the BusyStatus level at which a device is reported busy and a busy
    ''' history entry is written. The same value is also passed as the message level to
    ''' onlineF.AddToText and as the InStr start position in Insert_OnlineCmdFailed, so changing it
    ''' changes those uses too.
    ''' </summary>
    Private Const MAX_BUSY_STATUS As Integer = 12
    Private Const MAX_AUSWERT1_RETRY As Integer = 3
    Private Const MAX_AUSWERT2_RETRY As Integer = 3
    ''' <summary>
    ''' Used as the default waitdata for Send_Command, as the wait for unlisted device types in
    ''' Get_WaitData, and as the pause between busy retries in Send_DalbeVioX.
    ''' </summary>
    Public Const MAX_WAITDATA As Integer = 1000
    '===============================================================================================


#End Region

#Region "Global Variables: "

    ''' <summary>
    ''' When positive, Send_DalbeVioX calls DoWait with this value and processes pending messages
    ''' before each command it sends.
    ''' </summary>
    Public WaitNextDialog As Integer
    ''' <summary>
    ''' Added to the timeout2 that Send_DalbeVioX has chosen for the command. When it is nonzero,
    ''' the sum is raised to at least 100, so with timeout2 600 and AddTimeout2 -550 the result is
    ''' 100, not 50.
    ''' </summary>
    Public AddTimeout2 As Integer
    ''' <summary>
    ''' One limit shared by the rc -5 retries, the rc 20 retries and the remap of rc 2 to -5 for
    ''' "D". All three count on the same DialogRetry variable within one Send_DalbeVioX call.
    ''' </summary>
    Public MaxDialogRetry As Integer
    ''' <summary>
    ''' BusyCounter and TOutCounter are only incremented when DebugOn is set, and they are shown
    ''' together in status bar item 8 of onlineF.
    ''' </summary>
    Public BusyCounter As Integer
    Public TOutCounter As Integer
    ''' <summary>
    ''' ProgIsActive suppresses the "G8°" follow-up that Send_DalbeVio sends to Pro devices.
    ''' ModemProgIsActive is set by Prog_ModemDevices for the whole modem session and changes the
    ''' failure recording, wait times, busy retries, timeouts and TCP event handling.
    ''' LocalProgIsActive limits which failed commands Insert_OnlineCmdFailed records.
    ''' </summary>
    Public ProgIsActive, ModemProgIsActive, LocalProgIsActive As Boolean
    ''' <summary>
    ''' Get_WaitData adds 300 ms to the step time when this is set and then clears it on every call,
    ''' so each setting affects only the next wait computation.
    ''' </summary>
    Public IPDeviceIncluded As Boolean
    ''' <summary>
    ''' When set, a non-UDP2 ACM1 device waits in Send_DalbeVioX until SendDoneTimer reports that 50
    ''' ms have passed since the previous Send_Command.
    ''' </summary>
    Public ACM_MBUS_Is9600 As Boolean
    ''' <summary>
    ''' Cleared at the start of every Send_DalbeVio, and the retry loops stop once it is set.
    ''' </summary>
    Public DC_CancelRequest As Boolean
    ''' <summary>
    ''' Send_DalbeVio copies ShutDownRF_Ok into ShutDownRF after each Send_DalbeVioX call.
    ''' ShutDownRF then decides whether Pro devices get the "G8°" follow-up send.
    ''' </summary>
    Public ShutDownRF, ShutDownRF_Ok As Boolean
    ''' <summary>
    ''' Guards Send_DalbeVio against overlapping calls.
    ''' </summary>
    Private DC_Busy As Boolean


#End Region

#Region "Online_CmdFailed speichern"
    '=================================================================================================
    Public Function Delete_OnlineCmdFailed_Device(ByVal DeviceNr As Integer) As Boolean
        Dim ok As Boolean
        Dim cmd, tbl As String
        Dim retval As Boolean
        ' Removes every failed-command row of the device, not only the oldest one. The function
        ' returns False only when the delete statement itself fails. The ok result is not
        ' inspected, so a delete that matches no row still returns True.
        tbl = "quadalin.OnlineCmd_Failed"
        cmd = "where DeviceNr=" & DeviceNr
        cmd = using2S("delete from # #", tbl, cmd)
        If Not SQL_ExecDeleteStatement(tbl, "", cmd, 100, ok, "", -1, False) Then
            Exit Function
        End If
        retval = True
        Return retval
    End Function

#End Region

#Region "Kommando in OnlineFaellig speichern:"
    '=================================================================================================
    Public Function Insert_OnlineCmd(ByVal cmd As String, ByVal LineNr As Integer, ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByVal CmdPara As String, ByVal DoCommit As Boolean) As Boolean
        ' With LineNr -1, one row is inserted per line stored in LineArray(1) to
        ' LineArray(xLineCount). With any other LineNr, the value is stored in LineArray(0);
        ' start_ and MaxLine both stay 0, so the loop runs once, with index 0. The first failed
        ' insert ends the call with False, and rows inserted before it stay in place, committed or
        ' not as DoCommit says.
        Dim retval As Boolean
        Dim MaxLine As Integer
        Dim start_ As Integer
        If LineNr = -1 Then
            start_ = 1
            MaxLine = xLineCount
        Else
            LineArray(0) = LineNr
        End If

        Dim LineX As Integer
        For LineX = start_ To MaxLine
            If Not Insert_OnlineCmd_X(cmd, LineArray(LineX), DeviceNr, StammNr, CmdPara, DoCommit) Then
                Exit Function
            End If
        Next LineX
        retval = True
        Return retval
    End Function

    ''' <summary>
    ''' Builds a positional insert, so the value order must match the column order of
    ''' quadalin.OnlineCmd. Outside MSSQL a leading null comes first. Then follow the flag 3, the
    ''' line number, now(*), the command, DeviceNr, StammNr and the parameter. Command and parameter
    ''' go through AddHk; the numbers are inserted as plain text.
    ''' </summary>
    Public Function Insert_OnlineCmd_X(ByVal cmd As String, ByVal LineNr As Integer, ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByVal CmdPara As String, ByVal DoCommit As Boolean) As Boolean
        Dim ok, retval As Boolean
        Dim values, cmd2 As String

        If USE_MSSQL Then
            values = ""
        Else
            values = "null,"
        End If
        '** Devices-Tbl-Flag (3) einsetzen:
        values = values & "3," & LineNr & "," + _
                 "now(*),"
        values = values & AddHk(cmd) & "," & DeviceNr & ","
        values = values & StammNr & "," & AddHk(CmdPara)
        cmd2 = "insert into quadalin.OnlineCmd values (" & values & ")"

        If Not SQL_ExecInsertStatement(TBL_ONLINE_CMD, "", cmd2, 0, ok, "", -1, DoCommit) Then
            Exit Function
        End If
        retval = True
        Return retval
    End Function
    '=================================================================================================

#End Region

#Region "Speichern aktueller (nicht auszuführender) Kommandos zur späteren Wiederholung: "
    '=================================================================================================
    '=========== Speichern der Kommandos zur SpäterWiederholung: 
    ' Ohne DeviceVersion (Device beim Initialisieren nicht gefunden) wird das Kommando
    ' nicht sofort wiederholt, sondern Device.RepeatCmdCnt = -1 gesetzt.
    Private Function IsValidTransponderNr(ByVal tTypSNr As String, ByRef StammNrX As Integer, ByRef DbError As Boolean) As Boolean
        ' tTypSNr holds the transponder type in characters 1-2 and the serial in characters 3-10.
        ' For "0C1234ABCD" the query uses type "0C" and serial "1234ABCD". The StammNr that
        ' Get_Result returns is passed back through StammNrX, and the transponder counts as known
        ' only when it is above 0.
        Dim cmd, flds As String
        flds = "StammNr"
        cmd = "where TransponderTyp=" & AddHk(Mid(tTypSNr, 1, 2)) _
            & " and TransponderSNr=" & AddHk(Mid(tTypSNr, 3, 8))
        StammNrX = Get_Result("quadalin.Stamms", flds, cmd, DbError)
        Return (StammNrX > 0)
    End Function
    ''' <summary>
    ''' Returns whether at least one Stamms row has this StammNr. A database error also yields
    ''' False, so callers must test DbError before they treat False as "not found", as
    ''' Repeat_OnlineCmdFailed does.
    ''' </summary>
    Private Function IsValidStammNr(ByVal StammNr As Integer, ByRef DbError As Boolean) As Boolean
        Dim cmd As String
        Dim cnt As Integer
        cmd = "where StammNr=" & StammNr
        '** '''!don't use Bufstr-Read:
        cnt = Get_Count("quadalin.Stamms", cmd, 0, DbError)
        Return (cnt > 0)
    End Function
    ''' <summary>
    ''' Same count pattern as IsValidStammNr, run on quadalin.Zeitzonen. False can mean "no such
    ''' zone" or a database error, and only DbError tells the two apart.
    ''' </summary>
    Private Function IsValidZeitzonenNr(ByVal ZeitzonenNr As Integer, ByRef DbError As Boolean) As Boolean
        Dim cmd As String
        Dim cnt As Integer
        cmd = "where ZeitzonenNr=" & ZeitzonenNr
        '** '''!don't use Bufstr-Read:
        cnt = Get_Count("quadalin.Zeitzonen", cmd, 0, DbError)
        Return (cnt > 0)
    End Function
    ''' <summary>
    ''' Handles one stored failure per call: the device's row with the lowest LfdNr. It deletes that
    ''' row, together with the matching rows chosen by the command, and re-inserts the command into
    ''' OnlineCmd only when isDeviceTyp ends up True. It returns True only after the delete, and any
    ''' re-insert, have succeeded. It returns False when there is nothing stored, on any database or
    ''' rights lookup failure, and when DeviceVersion is empty.
    ''' </summary>
    Public Function Repeat_OnlineCmdFailed(ByRef xdev As DeviceType) As Boolean
        Dim cmd, errmsg, cmd_stat, para As String
        Dim where1, where2 As String
        Dim devnr, stnr, lfdnr As Integer
        Dim permit As Integer
        Dim act_dataArray(,) As String
        Dim idx_act_data As Integer
        Dim flds1 As String
        Dim NullString As String = ""
        Dim tbl As String = "quadalin.OnlineCmd_Failed"
        Dim flgX, flg1, flgStammNr, flgParameter, DbError As Boolean

        ' A device without DeviceVersion gets RepeatCmdCnt -1, and the call returns False without
        ' touching the table.
        If xdev.DeviceVersion = "" Then
            xdev.RepeatCmdCnt = -1
            Exit Function
        End If

        '=== Repeat Online-Cmds (failed): ===
        where1 = "where DeviceNr=" & xdev.DeviceNr
        flds1 = "min(LfdNr)"
        ' min(LfdNr) selects the oldest stored failure for the device. A result of 0 means the
        ' device has no rows and ends the call like a database error does.
        lfdnr = Get_Result(tbl, flds1, where1, DbError)
        If DbError Or lfdnr = 0 Then
            Exit Function
        End If
        Dim Max_Line As Integer = 1
        Dim NrFields As Integer = 4
        ' The array is read 1-based. Row 1 holds Kommando, DeviceNr, StammNr and Parameter in
        ' columns 1 to 4, as the field list orders them.
        ReDim act_dataArray(Max_Line, NrFields)
        flds1 = "Kommando,DeviceNr,StammNr,Parameter"
        where2 = "where LfdNr=" & lfdnr
        If Not ReadXRowsXFields(tbl, flds1, where2, NullString, NrFields, _
                 Max_Line, act_dataArray, 100, DbError, idx_act_data, False, 0) Then
            act_dataArray = Nothing
            Exit Function
        End If
        If DbError Then
            act_dataArray = Nothing
            Exit Function
        End If
        Dim LastCmd As String
        LastCmd = act_dataArray(1, 1)
        Dim isDeviceTyp As Boolean = False
        devnr = valI(act_dataArray(1, 2))
        stnr = valI(act_dataArray(1, 3))
        Dim Is_Clear_DeviceTyp As Boolean = False
        Dim strX As String
        Dim TblNrX As Integer = 0
        Dim TsNrOk As Boolean = False
        para = act_dataArray(1, 4)

        ' Each Case sets isDeviceTyp, which decides whether the command is queued again, and one
        ' of flgX, flgStammNr or flgParameter, which decides how widely the delete reaches. With
        ' flgX, all stored rows of that device with the same command go at once, so several failed
        ' "FN" rows become a single new "FN".
        Select Case LastCmd
            Case "BL" '/* Send_Bluebox_Cancel */
                isDeviceTyp = True
                flgX = True
            Case "CS"                 '/* Send_Write_16Bit_Timer */
                isDeviceTyp = True
                flgX = True
            Case "CT"                 '/* Send_Timer_Overview */
                isDeviceTyp = True
                flgX = True
            Case "DS"                 '/* Send_Delete_Stamm */
                ' For "DS", the parameter is the transponder type and serial. An unknown
                ' transponder is queued again. A known one is queued again only when
                ' Get_Device_Rechte gives this device a permit of 0 or less. A failed rights
                ' lookup returns False before anything is deleted.
                TsNrOk = IsValidTransponderNr(para, TblNrX, DbError)
                If DbError Then
                    Exit Function
                ElseIf Not TsNrOk Then
                    ' Delete Stamm sowieso ohne Fehler, wenn Tsnr nicht gefunden.!
                    isDeviceTyp = True
                Else
                    If Not Get_Device_Rechte(TblNrX, devnr, permit) Then
                        Exit Function
                    ElseIf permit <= 0 Then
                        isDeviceTyp = True
                    End If
                End If
                flgParameter = True
            Case "FE"                 '/* Send_Ferien */
                isDeviceTyp = True
                flgX = True
            Case "FN"                 '/* Send_Feiertage */
                isDeviceTyp = True
                flgX = True
            Case "PR"                 '/* Program_Device Init() */
                isDeviceTyp = True
                flgX = True
            Case "SZ"                 '/* Send_Sommerzeit */
                isDeviceTyp = True
                flgX = True
            Case "ZE"                 '/* Send_Zeitzone */
                ' The parameter is either "Z-n" or a plain zone number, for example "Z-5" gives
                ' permit 5 and sets TsNrOk. With "Z-n", the command is queued again only when zone
                ' n no longer exists. With a plain number, it is queued again only when the zone
                ' still exists. The reused permit variable holds the zone number here, not a
                ' right.
                If Mid(para, 1, 2) = "Z-" Then
                    strX = Mid(para, 3)
                    permit = valI(strX)
                    TsNrOk = True
                Else
                    permit = valI(para)
                End If
                Is_Clear_DeviceTyp = Not IsValidZeitzonenNr(permit, DbError)
                If DbError Then
                    Exit Function
                End If
                If TsNrOk Then
                    isDeviceTyp = Is_Clear_DeviceTyp
                Else
                    isDeviceTyp = Not Is_Clear_DeviceTyp
                End If
                flgParameter = True
            Case "ZU"                 '/* Send_Zugang */
                'Wenn Stamm nicht mehr vorhanden: Kommando nur löschen, nicht wiederholen.
                Is_Clear_DeviceTyp = Not IsValidStammNr(stnr, DbError)
                If DbError Then
                    Exit Function
                ElseIf Not Is_Clear_DeviceTyp Then
                    If Not Get_Device_Rechte(stnr, devnr, permit) Then Exit Function
                    If permit > 0 Then
                        Select Case xdev.DeviceTyp.Value
                            Case TYP_KNAUFZYLINDER, TYP_STG_MFS, TYP_LESESTEUEREINHEIT
                                flg1 = Check_Stamm_Gueltig(stnr, DbError)
                                If DbError Then
                                    Exit Function
                                ElseIf Not flg1 Then
                                    permit = -2
                                End If
                        End Select
                    End If
                    ' The stored parameter is replaced when the permit has changed. Permit -2
                    ' becomes "00" and -1 becomes "0"; any other value becomes its own text. For
                    ' example, stored "3" with a current permit of 5 is queued again as "5".
                    ' Permit 0 with stored "0" keeps the parameter unchanged.
                    If CStr(permit) <> para Then
                        If permit = -2 Then
                            para = "00"
                        Else
                            ' Rechte wurden geändert oder bei neuem Rechtesystem abgelaufen..
                            ' kein Fehler..>zurückschreiben..
                            If permit = -1 Then
                                para = "0"
                            Else
                                para = CStr(permit)
                            End If
                        End If
                    End If
                    isDeviceTyp = True
                End If
                flgStammNr = True
            Case Else
                If DebugOn Then
                    onlineF.AddToText("Unknown command """ & LastCmd & """ in Function Repeat_OnlineCmdFailed()", MAX_BUSY_STATUS, True, False)
                End If
                ' An unknown command is deleted with all rows of the same command for this device.
                ' It is not queued again, because isDeviceTyp stays False.
                flgX = True
        End Select

        '/* L_Insert_Cmd: */
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If flgX Then
            cmd_stat = where1 & " and Kommando=" & AddHk(LastCmd)
        ElseIf flgStammNr Then
            cmd_stat = where1 & " and Kommando=" & AddHk(LastCmd) & _
                    " and StammNr=" & stnr
        ElseIf flgParameter Then
            cmd_stat = where1 & " and Kommando=" & AddHk(LastCmd) & _
                    " and Parameter=" & AddHk(para)
        Else
            cmd_stat = where2
        End If
        cmd = using2S("delete from # #", tbl, cmd_stat)
        ' flg1 is reused here as the ok output of the delete. Its earlier value from
        ' Check_Stamm_Gueltig no longer matters once this call has run.
        If Not SQL_ExecDeleteStatement(tbl, "", cmd, 100100, flg1, "", -1, False) Then
            Exit Function
        End If
        If flg1 Then
            If DebugOn Then
                errmsg = "Internal error (Row not found)" & vbCrLf & Chr(9) & cmd
                onlineF.AddToText(errmsg, MAX_BUSY_STATUS, True, False)
            End If
        End If

        If isDeviceTyp Then
            ' The command is queued again on xLineNr without commit, together with the possibly
            ' rewritten parameter. If xLineNr is -1, Insert_OnlineCmd instead inserts one row per
            ' line in LineArray.
            If Not Insert_OnlineCmd(LastCmd, xLineNr, devnr, stnr, para, False) Then Exit Function
        End If
        Repeat_OnlineCmdFailed = True
    End Function
    ''' <summary>
    ''' Records a failed command in quadalin.OnlineCmd_Failed unless it is filtered out first.
    ''' Returns True both when it stores the row and when it deliberately skips it. Returns False
    ''' only on a database error from Get_LineNr or from the insert. For a device in DEVICE1.xDevice
    ''' whose OnlineStatus is 1, it also keeps a per-hour text in OnlCmdFailed that limits how often
    ''' the same failure is reported.
    ''' </summary>
    Public Function Insert_OnlineCmdFailed(ByVal DevIdx As Integer, ByVal cmd As String, ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByVal CmdPara As String) As Boolean
        Dim retval, flg, DbError As Boolean
        Dim LineNr As Integer
        Dim numstr, cmd2, cmd3, NowString, values, CmdValues, CheckStammNr As String
        Dim CmdEventString As String
        Dim TimePa As Integer
        Dim MsgString As String


        ' During modem programming nothing is recorded, and the call still reports success.
        If ModemProgIsActive Then
            Return True
        End If

        '* Online_CmdFailed nur bei Devices in dieser Line überwachen: 
        LineNr = Get_LineNr(DeviceNr, DbError)
        If DbError Then
            Exit Function
        ElseIf LineNr = 0 Then
            Return True
        ElseIf cmd = "SZ" Then
            ' Send_Sommerzeit() wird nicht überwacht.
            Return True
        End If

        cmd2 = "quadalin.OnlineCmd_Failed"

        ' CmdValues is both the tail of the insert and the key searched in OnlCmdFailed. Failures
        ' count as the same only when command, DeviceNr, StammNr and parameter text all match.
        CmdValues = AddHk(cmd) & "," & DeviceNr & "," & StammNr _
              & "," & EncloseOrNull(CmdPara)
        ' On MSSQL the row starts with current_timestamp. Otherwise it starts with null followed
        ' by now(*).
        If USE_MSSQL Then
            values = "current_timestamp," & CmdValues
        Else
            values = "null,now(*)," & CmdValues
        End If
        cmd3 = using2S("insert into # values (#)", cmd2, values)

        ' Keine Erg.Meld. bei mehrmaligem Auftreten.:
        If DevIdx > 0 Then
            With DEVICE1.xDevice(DevIdx)
                If .OnlineStatus = 1 Then
                    ' While LocalProgIsActive is set, only "PR" continues. Every other failure of
                    ' an online device is skipped with True. A "PR" with return code 2 is logged
                    ' and written to history with event 256, and it clears OnlCmdFailed instead of
                    ' storing a row.
                    If LocalProgIsActive Then
                        If cmd <> "PR" Then
                            Return True
                        End If
                        If .LastDCReturnCode = 2 Then
                            CheckStammNr = DEVICE1.LeserNameX(DEVICE1.xDevice(DevIdx))
                            If StammNr > 0 Then
                                CheckStammNr = CheckStammNr & " - " & Get_KartenName20(StammNr)
                            End If
                            CmdEventString = lg(145)
                            CmdEventString = Format2(CmdEventString, "rc=2") & ": " & CheckStammNr
                            onlineF.AddToText(CmdEventString, MAX_BUSY_STATUS, False, False)
                            CmdEventString = AddHk(CheckSql(CmdEventString))
                            Write_HistoryX(DEVICE1.xDevice(DevIdx), 256, CmdEventString, StammNr, False, False, "")
                            .OnlCmdFailed = ""      '** clear zur SpeicherBereinigung 
                            Return True
                        End If
                    End If
                    ' OnlCmdFailed starts with NowString, which is the DateToLong text plus the
                    ' current hour. After it, each distinct CmdValues is stored as one count digit
                    ' directly followed by that CmdValues. The text is rebuilt whenever its first
                    ' 10 characters differ from NowString or it reaches 2048 characters.
                    NowString = DateToLong() & Mid(TimeString, 1, 2)
                    If Left(.OnlCmdFailed, 10) = NowString And Len(.OnlCmdFailed) < 2048 Then
                        ' The search starts at position MAX_BUSY_STATUS, and only a hit above
                        ' MAX_TIMEOUT2b_RETRY counts. That leaves room for the first count digit
                        ' directly before the match. A miss (0) appends a new entry with count
                        ' "1".
                        TimePa = InStr(MAX_BUSY_STATUS, .OnlCmdFailed, CmdValues, CompareMethod.Text)
                        If TimePa > MAX_TIMEOUT2b_RETRY Then
                            numstr = Mid(.OnlCmdFailed, TimePa - 1, 1)
                            ' The digit before the match cycles 1, 2, 3, 0, 1 and so on. On the
                            ' 2nd and 3rd identical failure within the hour, the row is still
                            ' inserted. On the 4th, the digit becomes "0": a message and a 256
                            ' history entry are written and the call returns True without
                            ' inserting. The 5th failure inserts again.
                            Select Case numstr
                                Case "0" : numstr = "1"
                                Case "1" : numstr = "2"
                                Case "2" : numstr = "3"
                                Case Else : numstr = "0"
                            End Select
                            Mid$(.OnlCmdFailed, TimePa - 1, 1) = numstr
                            If numstr = "0" Then
                                ' show no more messages (same day, same cmd, same p1).:
                                CheckStammNr = DEVICE1.LeserNameX(DEVICE1.xDevice(DevIdx))
                                If StammNr > 0 Then
                                    CheckStammNr = CheckStammNr & " - " & Get_KartenName20(StammNr)
                                End If
                                CmdEventString = lg(145)
                                MsgString = using1I("rc=#", .LastDCReturnCode)
                                CmdEventString = Format2(CmdEventString, MsgString) + ": " & CheckStammNr
                                onlineF.AddToText(CmdEventString, MAX_BUSY_STATUS, False, False)

                                CmdEventString = AddHk(CheckSql(CmdEventString))
                                Write_HistoryX(DEVICE1.xDevice(DevIdx), 256, CmdEventString, StammNr, False, False, "")
                                Return True
                            End If
                        Else
                            .OnlCmdFailed = .OnlCmdFailed & "1" & CmdValues
                        End If
                    Else
                        .OnlCmdFailed = NowString + "1" + CmdValues
                    End If
                End If
            End With
        End If
        If Not SQL_ExecInsertStatement(cmd2, "", cmd3, 0, flg, "", -1, False) Then
            Exit Function
        End If
        If DevIdx > 0 Then
            ' After a row is stored, RepeatCmdCnt -1 is set on the device entry, but only when a
            ' DEVICE1 index was given.
            DEVICE1.xDevice(DevIdx).RepeatCmdCnt = -1
        End If
        retval = True
        Return retval
    End Function
#End Region

#Region "Send-String"
    '=============================================================
    Public Function StrHexAscii(ByVal s As String) As String
        ' Each character becomes two hex digits through hex0(Asc(...), 2). For example, "A" has
        ' Asc 65 and gives "41", so the result is always twice as long as the input.
        ' Send_RemoteHost relies on this when it passes Len(sendX) \ 2 as the byte count.
        Dim xs As String
        Dim len_, i As Integer
        'Convert String to Hex-String (2 Hex-Digits per Char)
        xs = ""
        len_ = Len(s)
        If len_ = 0 Then
            Return ""
        End If
        For i = 1 To len_
            xs = xs & hex0(Asc(Mid(s, i, 1)), 2)
        Next
        StrHexAscii = xs
    End Function
#End Region

#Region "Send_Remote-Host-Fields:"
    ''' <summary>
    ''' Send Fields via COM-Interface to connected remote-Host-Device.
    '''</summary>
    Public Function Send_RemoteHost(ByVal StammNr As Integer, ByVal DeviceNr As Integer, _
        ByVal erDatum As String, ByVal EreignisInfo As String, ByVal KartenNr As String, _
        ByVal LeserNr As String, ByVal DeviceTyp As String, ByVal AcmLeserNr As Integer) As Boolean
        ' Builds one text message from the SendDevice settings and sends it as command ">" to
        ' DEVICE1.SendDevice.xdev. It uses DataRequest 3, which Send_DalbeVio treats like 1 for
        ' skipping. It returns True without sending when there is no Feld1 value for the chosen
        ' SendWhat.
        Dim ok As Boolean
        Dim sendX As String
        Dim dateTime As String = ""
        Dim Feld1 As String
        Dim devN As String = ""
        Dim devT As String = ""
        Dim rdr1 As String = ""
        Dim rdr2 As String = ""
        Dim rdr3 As String = ""
        Dim reader As String = ""
        Dim delim As String
        Dim delim2 As String = ""
        Dim delim3 As String = ""
        Dim delim4 As String = ""
        Dim delim6 As String
        Dim dt1 As String = ""
        Dim rdr_1 As String = ""

        Feld1 = ""

        '** Get Objekt in EreignisInfo for initial report in TEL_SEND_Tbl.: 
        Select Case DEVICE1.SendDevice.SendWhat
            ' For "NA", the first and last characters of EreignisInfo are removed, so "'abc'"
            ' becomes "abc". Three characters or fewer leave Feld1 empty, and the call then ends
            ' without sending.
            Case "NA" 'Namen  
                If StammNr > 0 Then
                    Dim Len_ As Integer
                    Len_ = Len(EreignisInfo)
                    If Len_ > 2 Then
                        Feld1 = Mid(EreignisInfo, 2, Len_ - 2)
                    End If
                End If
            Case "PN" ' PersonalNummer 
                If StammNr > 0 Then
                    Feld1 = Get_Field("quadalin.Stamms", "Feld1", "where StammNr=" & StammNr, ok)
                    If ok Then Exit Function
                End If
            Case "KA" ' Karten-Nummern.
                Feld1 = KartenNr
        End Select
        If Feld1 = "" Then
            Send_RemoteHost = True
            Exit Function
        End If
        ' A nonzero SendLength pads or cuts Feld1 to that width. FormatLeft picks the ...Left
        ' helper, and FormatZero picks the zero-filling helper instead of the space-filling one.
        If DEVICE1.SendDevice.SendLength <> 0 Then
            If DEVICE1.SendDevice.FormatLeft Then
                If DEVICE1.SendDevice.FormatZero Then
                    Feld1 = str0SLeft(Feld1, DEVICE1.SendDevice.SendLength)
                Else
                    Feld1 = strSpaceSLeft(Feld1, DEVICE1.SendDevice.SendLength)
                End If
            Else
                If DEVICE1.SendDevice.FormatZero Then
                    Feld1 = str0S(Feld1, DEVICE1.SendDevice.SendLength)
                Else
                    Feld1 = strSpaceS(Feld1, DEVICE1.SendDevice.SendLength)
                End If
            End If
        End If
        delim = DEVICE1.SendDevice.FieldSeparator

        ' Each optional field has a value variable and a delimiter variable that are set together.
        ' In the final concatenation every delimiter follows its value. With only the device ID
        ' and reader enabled and separator ";", the text is the five-digit device number, ";", the
        ' reader, ";", Feld1 and EndMessageWith.
        If DEVICE1.SendDevice.IncludeDateTime Then
            dateTime = delim
            dt1 = Mid(erDatum, 1, 16)
        End If
        If DEVICE1.SendDevice.IncludeDeviceID Then
            devN = delim
            delim2 = str0(DeviceNr, 5)
        End If
        If DEVICE1.SendDevice.IncludeDeviceTyp2 Then
            devT = delim
            rdr1 = DeviceTyp
        End If

        If DEVICE1.SendDevice.IncludeDeviceRdr1 Then
            rdr2 = delim
            rdr_1 = AcmLeserNr
        End If

        If DEVICE1.SendDevice.IncludeReaderNr Then
            rdr3 = delim
            ' Only whether SendReaderLength is nonzero matters here. The reader text is then
            ' padded or cut to 20 characters in every case, following the FormatReaderLeft and
            ' FormatReaderZero settings.
            If DEVICE1.SendDevice.SendReaderLength <> 0 Then
                If DEVICE1.SendDevice.FormatReaderLeft Then
                    If DEVICE1.SendDevice.FormatReaderZero Then
                        reader = str0SLeft(LeserNr, 20)
                    Else
                        reader = strSpaceSLeft(LeserNr, 20)
                    End If
                Else
                    If DEVICE1.SendDevice.FormatReaderZero Then
                        reader = str0S(LeserNr, 20)
                    Else
                        reader = strSpaceS(LeserNr, 20)
                    End If
                End If
            Else
                reader = LeserNr
            End If
        End If

        delim6 = DEVICE1.SendDevice.EndMessageWith
        ' delim3 and delim4 are never assigned in this function, so they add nothing to the
        ' message. The whole text is hex-encoded before it is handed to dalbevio.
        sendX = StrHexAscii(dt1 & dateTime & delim2 & devN & rdr1 & devT & delim3 & delim4 & _
                rdr_1 & rdr2 & reader & rdr3 & Feld1 & delim6)

        ' The address and buffer are set up before the send, with the byte count as half the hex
        ' length. sendX is then cleared and reused as retinfo for the Send_DalbeVio call.
        dalbevio.Set_EpromAddr(Len(sendX) \ 2, -1)
        dalbevio.Set_EpromHexBuf(sendX)
        sendX = ""
        Send_RemoteHost = Send_DalbeVio(DEVICE1.SendDevice.xdev, ">", -1, 3, sendX, True)
    End Function
#End Region

#Region "Timerprogramm: "
    '=============================================================
    Public Sub Do_WaitData(ByVal cmd As String, ByVal Step1Index As Integer)
        ' Waits once for the device that answers first among those flagged Step1Done in
        ' DEVICE1.xDevice(1..Step1Index). It picks the flagged device with the lowest numeric type
        ' code and clears every Step1Done flag as it scans. If none is flagged, the last index is
        ' used.
        Dim idx_take As Integer
        Dim prio, idx, typ As Integer
        Dim waittime As Integer
        If Step1Index = 0 Then Exit Sub
        prio = 255
        idx_take = Step1Index
        For idx = 1 To Step1Index
            If DEVICE1.xDevice(idx).Step1Done Then
                typ = valHexStrB(DEVICE1.xDevice(idx).DeviceTyp.Value)
                If typ < prio Then
                    prio = typ
                    idx_take = idx
                End If
                DEVICE1.xDevice(idx).Step1Done = False
            End If
        Next

        ' The wait runs on xTimer1 and calls DoEvents while it waits, so other UI events are
        ' processed during it. A computed wait of 0 skips waiting entirely.
        waittime = Get_WaitData(DEVICE1.xDevice(idx_take).DeviceTyp.Value, cmd, False)
        If waittime > 0 Then
            xTimer1(waittime, 1)
            While Not xTimer1(0, 2)
                DoEvents(True)
            End While
        End If
        '=============================================================
    End Sub
    ''' <summary>
    ''' Returns the sum of a per-type device wait and a per-command step time, in the same units as
    ''' timeout2. Example: "G" to TYP_KNAUFZYLINDER gives 3000 + 700 = 3700, or 4000 during modem
    ''' programming. For an unlisted type, the device wait is MAX_WAITDATA. The call always clears
    ''' IPDeviceIncluded.
    ''' </summary>
    Public Function Get_WaitData(ByVal DeviceTyp As String, ByVal cmd2 As String, ByVal DataRequestIncluded As Boolean) As Integer
        Dim retval, waittime, step2time As Integer

        ' With a data request included in the command, the step time is a flat 200. The
        ' command-specific times and the 300 ms modem or IP surcharge are both skipped.
        If DataRequestIncluded Then
            '* Kommen in der Zeile enthalten:
            step2time = 200
        Else
            Select Case cmd2
                Case "F"                '/* Request_Read */
                    Select Case DeviceTyp
                        Case TYP_KNAUFZYLINDER
                            step2time = 300
                        Case TYP_STG_MFS
                            step2time = 200
                        Case TYP_LESESTEUEREINHEIT
                            step2time = 0
                        Case TYP_STG_V10
                            step2time = 0
                        Case Else
                            step2time = 0
                    End Select
                Case "G" '/* Request_Write */
                    step2time = 3000
                Case "H" '/* RequH */
                    step2time = 1200
                Case "G8" '/* Send_Nach_Sommerzeit */
                    step2time = 200
            End Select 'SWITCH

            If ModemProgIsActive Or IPDeviceIncluded Then
                step2time += 300   '* Separate waiting for send_bufstr to converter & reply.
            End If
        End If
        ' This Select can override the step time. Handhelds 08/09, the OEM, Butler and PTG types,
        ' BSL-PRO, the ACM types and the Pro cylinders all end with a total of 0, whatever the
        ' command was.
        Select Case DeviceTyp
            Case TYP_HHELD_08, TYP_HHELD_09
                waittime = 0
                step2time = 0
            Case TYP_KNAUFZYLINDER
                waittime = 700
            Case TYP_STG_MFS
                waittime = 500
            Case TYP_LESESTEUEREINHEIT
                waittime = 300
            Case TYP_STG_V10
                waittime = MAX_TIMEOUT1
            Case TYP_STG_OEM, TYP_STG_BUT, TYP_PTG_RDR
                waittime = 0
                step2time = 0
            Case TYP_BSL_PRO_22
                'Note: Leser over 6p Terminal-Box. (LongDistanz from PCB to..
                waittime = 0
                step2time = 0
            Case TYP_STG_ACM1, TYP_STG_ACM2, TYP_STG_ACM3
                waittime = 0
                step2time = 0
            Case TYP_PTG_ACM3C, TYP_STG_ACM3E, TYP_ACM3_DOM_ITT
                waittime = 0
                step2time = 0
            Case TYP_ZYL_PRO_4B, TYP_ZYL_PRO_4F
                waittime = 0
                step2time = 0
            Case Else
                waittime = MAX_WAITDATA
        End Select 'SWITCH

        IPDeviceIncluded = False
        retval = waittime + step2time
        Return retval
    End Function
#End Region

    ' ***** Send-, Retry- and Error-Routine: *****
    '*** Send_Data_Request ( DevTyp, SNr, cmd, p2, timeout1, timeout2, 
    '*** waittime, DataRequest, getString ); 
    '*** DataRequest = 0: wait after timeout2 for datarequest, 
    '*** DataRequest = 2: send only, no datarequest;
    '===========================================================
#Region "Send Data to Device."
    ''' <summary>
    ''' Entry point for one device command. It refuses overlapping calls, skips sends whose answer
    ''' mode does not apply, maps ACM3 command names, sends through Send_DalbeVioX, and then processes
    ''' pending TCP events. In the skip checks, DataRequest 3 behaves like 1.
    ''' </summary>
    Public Function Send_DalbeVio(ByRef xdev As DeviceType, ByVal cmdX As String, _
        ByVal blockNr As Integer, ByVal DataRequest As Integer, _
        ByRef retinfo As String, Optional ByVal DisableTcpEvents As Boolean = False) As Boolean
        '* DataRequest: 0 = DataRequest, wenn kein Datarequest beim Kdo vorgesehen;
        '*             1 = No DataRequest, wenn DataRequest beim Kdo vorgesehen;
        '*             2 = Only send, no wait., no Datarequest;

        Dim repeatCount As Integer
        Dim DataRequestInCmdFlg, waitForAnswerFlg, waitForStatusFlg, flg_wait_status As Boolean
        Dim retval As Boolean
        Dim dev2 As DeviceType
        Dim cmd_x, retinfo2 As String
        If DC_Busy Then
            retinfo = "<Send_DalbeVio() already in use.!>"
            Return retval
        End If
        ' From here on every exit must pass OK_Exit2, which clears DC_Busy. A direct Return below
        ' would leave every later Send_DalbeVio refused.
        DC_Busy = True
        DC_CancelRequest = False
        retinfo = ""

        ' DataRequestInCmdFlg is False only for DataRequest 2. flg_wait_status is True only for
        ' DataRequest 0, and in that case no send is ever skipped. DataRequest 1 and 3 are treated
        ' alike here.
        DataRequestInCmdFlg = (DataRequest <> 2)
        flg_wait_status = DataRequestInCmdFlg And (DataRequest = 0)
        If xdev.IsUdp2Device Then
            ' Example for UDP2: TYP_STG_MFS with "Q" and DataRequest 1. Because "Q" is not in the
            ' list, waitForStatusFlg is set and the call returns True without sending. With
            ' DataRequest 2, the listed commands are skipped instead, and all other commands are
            ' sent with DataRequest changed to 0.
            If Not flg_wait_status Then
                Select Case xdev.DeviceTyp.Value
                    Case TYP_KNAUFZYLINDER, TYP_STG_MFS, TYP_LESESTEUEREINHEIT, TYP_STG_V10
                        waitForStatusFlg = False
                        waitForAnswerFlg = True
                        Select Case cmdX
                            Case "B"
                            Case "D", "K", "L", "M", "F8", "G8" '.03.02.11
                            Case Else
                                waitForStatusFlg = True
                                waitForAnswerFlg = False
                        End Select
                        If DataRequestInCmdFlg Then
                            If waitForStatusFlg Then
                                retval = True
                                GoTo OK_Exit2
                            End If
                        Else
                            If waitForAnswerFlg Then
                                retval = True
                                GoTo OK_Exit2
                            End If
                            DataRequest = 0
                        End If
                    ' Newer UDP2 types are sent only when DataRequest is 2. With 1 or 3 the call
                    ' returns True without sending.
                    Case TYP_STG_OEM, TYP_STG_BUT, TYP_STG_KDS, TYP_PTG_RDR, TYP_BSL_PRO_22, TYP_STG_ACM1, _
                         TYP_STG_ACM2, TYP_STG_ACM3, TYP_PTG_ACM3C, TYP_STG_ACM3E, TYP_ACM3_DOM_ITT, TYP_ZYL_PRO_4B, TYP_ZYL_PRO_4F
                        If DataRequestInCmdFlg Then
                            retval = True
                            GoTo OK_Exit2
                        End If
                End Select
            End If
        Else
            ' Without UDP2, the older types always send with DataRequest 1 or 3. With DataRequest
            ' 2, the listed commands are skipped and all others are sent with DataRequest kept at
            ' 2. The newer types follow the same rule as under UDP2.
            If Not flg_wait_status Then
                Select Case xdev.DeviceTyp.Value
                    Case TYP_KNAUFZYLINDER, TYP_STG_MFS, TYP_LESESTEUEREINHEIT, TYP_STG_V10
                        If Not DataRequestInCmdFlg Then
                            waitForAnswerFlg = True
                            Select Case cmdX
                                Case "B"
                                Case "D", "K", "L", "M", "F8", "G8" '.03.02.11
                                Case Else
                                    waitForAnswerFlg = False
                            End Select
                        Else
                            GoTo theSend
                        End If
                        If waitForAnswerFlg Then
                            retval = True
                            GoTo OK_Exit2
                        End If
                    Case TYP_STG_OEM, TYP_STG_BUT, TYP_STG_KDS, TYP_PTG_RDR, TYP_BSL_PRO_22, TYP_STG_ACM1, _
                         TYP_STG_ACM2, TYP_STG_ACM3, TYP_PTG_ACM3C, TYP_STG_ACM3E, TYP_ACM3_DOM_ITT, _
                         TYP_ZYL_PRO_4B, TYP_ZYL_PRO_4F
                        If DataRequestInCmdFlg Then
                            retval = True
                            GoTo OK_Exit2
                        End If
                End Select
            End If
theSend:
        End If

        ' ACM3 and PTG-ACM3C devices take other command codes. The mapped code is what
        ' Send_DalbeVioX receives, so its timeouts and result checks must match the mapped names.
        cmd_x = cmdX
        Select Case xdev.DeviceTyp.Value
            Case TYP_STG_ACM3, TYP_STG_ACM3E, TYP_ACM3_DOM_ITT
                Select Case cmdX
                    Case "M°"
                        cmd_x = "O8³"
                    Case "Z"
                        cmd_x = "E8³"
                    Case "F8°"
                        cmd_x = "G8³"
                        ' For "F8°" to ACM3 and for "H" to PTG-ACM3C, the mapping also sets
                        ' DisableTcpEvents. The TCP event loop after the send is then skipped,
                        ' whatever the caller passed.
                        DisableTcpEvents = True
                    Case "V°"
                        cmd_x = "B8³"
                    Case "U°"
                        cmd_x = "A8³"
                    Case "W°"
                        cmd_x = "C8³"
                End Select
            Case TYP_PTG_ACM3C
                Select Case cmdX
                    Case "F"
                        cmd_x = "O8³"
                    Case "G"
                        cmd_x = "E8³"
                    Case "H"
                        cmd_x = "G8³"
                        DisableTcpEvents = True
                End Select
        End Select
        On Error GoTo error_out
        retval = Send_DalbeVioX(xdev, cmd_x, blockNr, DataRequest, retinfo)
        ' ShutDownRF is refreshed from ShutDownRF_Ok after every send. The follow-up below only
        ' happens when the main send returned True, ProgIsActive is off, the device is a Pro type,
        ' and the device's last return code is -4 or 0.
        ShutDownRF = ShutDownRF_Ok
        If retval Then
            If ShutDownRF Then
                If Not ProgIsActive Then
                    Select Case xdev.DeviceTyp.Value
                        Case TYP_BSL_PRO_22, TYP_ZYL_PRO_4B, TYP_ZYL_PRO_4F
                            Select Case xdev.LastDCReturnCode
                                Case -4, 0
                                Case Else
                                    GoTo OK_Exit
                            End Select
                            dev2 = New DeviceType
                            dev2.Initialize()
                            dev2 = xdev
                            retinfo2 = ""
                            ' Send_DalbeVioX is called directly, so DC_Busy does not block this
                            ' second send.
                            Send_DalbeVioX(dev2, "G8°", -1, 2, retinfo2)
                    End Select
                End If
            End If
        End If
OK_Exit:
        ' TCP_CloseCounter is only set on this path, after an actual send. The early skip exits
        ' jump straight to OK_Exit2 and leave it unchanged.
        If SOCKET1.LastIP <> "" Then
            SOCKET1.TCP_CloseCounter = 10
        End If
        GoTo OK_Exit2
' A runtime error is logged and the call ends with the retval reached so far. That is False if
' Send_DalbeVioX had not returned yet.
error_out:
        onlineF.AddToText(LeserNameX(xdev) & vbCrLf & Chr(9) & Err.Description, 13, False, False)
        Resume OK_Exit2
OK_Exit2:
        DC_Busy = False

        ' Pending TCP events are only processed after a successful call, and only when no handler
        ' is already running, events are not disabled, the system is not starting, modem
        ' programming is off and UDP2 devices exist. The handler runs up to 3 times for
        ' DataRequest 0, once for 1 or 3, and twice for 2. It stops early when it fails or
        ' TcpEventAtomI drops to 0.
        If HandleTcpEventsBusy Or DisableTcpEvents Then
        ElseIf retval Then
            If Not (SystemStart Or R1_CmdDone Or ModemProgIsActive) Then
                If Udp2DeviceCnt > 0 Then
                    If TcpEventAtomI = 0 Then
                        FindTcpEventAtom()
                    End If
                    If TcpEventAtomI <> 0 Then
                        Dim NrWait As Integer
                        If flg_wait_status Then
                            NrWait = 3
                        ElseIf DataRequestInCmdFlg Then
                            NrWait = 1
                        Else
                            NrWait = 2
                        End If
                        For repeatCount = 1 To NrWait
                            If Not HandleTcpEvents() Then Exit For
                            If TcpEventAtomI = 0 Then Exit For
                        Next
                    End If
                End If
            End If
        End If
        Send_DalbeVio = retval
    End Function
    '===============================================================================
    Public Function Send_DalbeVioX(ByRef xdev As DeviceType, ByVal cmd2 As String, ByVal blockNr As Integer, _
        ByVal DataRequest As Integer, ByRef retinfo As String) As Boolean
        ' Sends one command and evaluates the return code of dalbevio.Send_Command, retrying
        ' depending on the code. A non-empty retinfo means failure, and on success it carries the
        ' answer data. The call also returns True for "D" with code 2 and for Pro "G8°" with -5,
        ' although retinfo then holds an error text.
        Dim RetryCounter1, BlockRetryCounter As Integer
        ' ResendFlg records that a -7 or -3 retry changed the data request mode. It selects the
        ' alternative error texts for -5 and -2.
        Dim ResendFlg, CloseCommFlg As Boolean
        Dim isAcm1, isAcm2, isAcm3, isAcmItt, isButler, isPro, isPtgRdr, isThekla As Boolean
        Dim retval, DataRequestInCmd As Boolean
        Dim BusyRetry, DialogRetry, Timeout2Retry, ZeroRetry, SockIdx As Integer
        Dim cmdChar As String
        Dim DevSNr As Integer
        Dim DevTyp As Byte
        Dim WaitDataFlg As Boolean
        Dim MaxTimeout2Retry, rc, rc2 As Integer
        Dim BusyRetryFlg, isIP As Boolean
        Dim timeout2, waitdata, dayIdx As Integer
        Dim retdata As String = ""
        Dim LeserName As String
        Dim dbgText As String = ""

        retinfo = ""
        timeout2 = MAX_TIMEOUT2
        ' A "8" in the second position sets bit 7 of the first character, so "G8" and "G8°" both
        ' send Asc("G") 71 Or 128 = 199. "R²" and "I_" keep their plain first character, and a
        ' one-character command is used unchanged.
        If Len(cmd2) >= 2 Then
            cmdChar = Mid(cmd2, 1, 1)
            If Mid(cmd2, 2, 1) = "8" Then
                cmdChar = Chr(Asc(cmdChar) Or 128)
            End If
        Else
            cmdChar = cmd2
        End If

        Select Case xdev.DeviceTyp.Value
            ' Handhelds are never contacted, and the call always returns True. For any command
            ' other than "V" or "W", retinfo holds lg(42) even though the result is True.
            Case TYP_HHELD_04, TYP_HHELD_05, TYP_HHELD_06, TYP_HHELD_07, TYP_HHELD_08, TYP_HHELD_09
                Select Case cmd2
                    Case "V", "W"
                        retinfo = ""
                    Case Else
                        retinfo = lg(42)
                End Select
                Return True
            Case TYP_STG_BUT
                isButler = True
                timeout2 = MAX_TIMEOUT2
            Case TYP_PTG_RDR
                isPtgRdr = True
                timeout2 = MAX_TIMEOUT2
            Case TYP_BSL_PRO_22
                isPro = True
            Case TYP_STG_ACM1
                isAcm1 = True
            Case TYP_STG_ACM2
                isAcm2 = True
            Case TYP_STG_ACM3, TYP_PTG_ACM3C, TYP_STG_ACM3E, TYP_ACM3_DOM_ITT
                isAcm3 = True
                isAcmItt = (xdev.DeviceTyp.Value = TYP_ACM3_DOM_ITT)
            Case TYP_ZYL_PRO_4B, TYP_ZYL_PRO_4F
                isPro = True
        End Select
        ' A "_" in the second position marks the command as isThekla, and "I_" gets a 4000
        ' timeout. For these commands the -8 and -5 retries are skipped. The result handling at
        ' the end returns retdata as retinfo.
        If Mid(cmd2, 2, 1) = "_" Then
            If cmd2 = "I_" Then
                timeout2 = 4000
            Else
                timeout2 = MAX_TIMEOUT2
            End If
            isThekla = True
        End If
        MaxTimeout2Retry = MAX_TIMEOUT2a_RETRY
        Select Case cmd2
            ' "R" and "R²" never request data, whatever the caller passed. For Butler they go out
            ' as command "9" with block 23 and an EEPROM address of 0. "X" also keeps
            ' DataRequestInCmd False.
            Case "R", "R²"
                DataRequestInCmd = False
                If isButler Then
                    dalbevio.Set_EpromAddr(0, -1)
                    cmdChar = "9"
                    blockNr = 23
                End If
            Case "X"
                If isAcm1 Or isAcm2 Or isAcm3 Then
                    timeout2 = 20
                End If
            Case Else
                DataRequestInCmd = Not (DataRequest = 2)
                Select Case xdev.DeviceTyp.Value
                    Case TYP_KNAUFZYLINDER, TYP_STG_MFS, TYP_LESESTEUEREINHEIT
                        Select Case cmd2
                            Case "F", "G"
                                If xdev.Max_Transponder = 3000 Then
                                    MaxTimeout2Retry = MAX_TIMEOUT2c_RETRY
                                Else
                                    MaxTimeout2Retry = MAX_TIMEOUT2b_RETRY
                                End If
                        End Select
                End Select
        End Select
        ' WaitDataFlg is True only when data is requested and DataRequest is 0. DataRequest 1 or 3
        ' requests data without waiting for it. The retry cases below can switch both flags for
        ' later attempts.
        WaitDataFlg = DataRequestInCmd And DataRequest = 0
        isIP = Not (xdev.IP_Adresse = "")
        If isIP Then
            ' The socket is re-selected only when IP or port differs from SOCKET1.LastIP or
            ' LastPort. UDP2 and UDP3 devices share xsockUDP. TCP devices first reuse an open
            ' socket for the address, then a closed one, and only then create a new one; the index
            ' goes to LastXSIndex.
            If Not (xdev.IP_Adresse = SOCKET1.LastIP) Or Not (xdev.Port = SOCKET1.LastPort) Then
                If xdev.IsUdp2Device Or xdev.IsUdp3Device Then
                    SOCKET1.SetUdpSocket(xdev.IP_Adresse, valI(xdev.Port))
                    dalbevio.SockObject = SOCKET1.xsockUDP
                Else
                    SockIdx = SOCKET1.FindTcpSocket(xdev.IP_Adresse, valI(xdev.Port))
                    If SockIdx = 0 Then
                        SockIdx = SOCKET1.FindClosedTcpSocket(xdev.IP_Adresse, valI(xdev.Port))
                    End If
                    If SockIdx = 0 Then
                        SockIdx = SOCKET1.SetTcpSocket(xdev.IP_Adresse, valI(xdev.Port))
                    End If
                    dalbevio.SockObject = SOCKET1.xsockTCP(SockIdx)
                    SOCKET1.LastXSIndex = SockIdx
                End If
                SOCKET1.LastIP = xdev.IP_Adresse
                SOCKET1.LastPort = xdev.Port
            ElseIf xdev.IsUdp2Device Or xdev.IsUdp3Device Then
                If Not SOCKET1.xsockUDP.PortOpen Then
                    System.Threading.Thread.Sleep(5)
                End If
            ElseIf Not SOCKET1.xsockTCP(SockIdx).PortOpen Then
                System.Threading.Thread.Sleep(5)
            End If
            ' The AES index is the device Index for UDP devices and for Thekla commands. A UDP
            ' device whose TheklaTyp is TYP_RF_NETMANAGER loads its own 32-character key into
            ' dalbevio and uses index 0 instead.
            If xdev.IsUdp2Device Or xdev.IsUdp3Device Then
                If xdev.TheklaTyp.Value = TYP_RF_NETMANAGER Then
                    dalbevio.PRO_SetAESKeyBuf32(xdev.PRO_AESKey32.Value, False)
                    dalbevio.THK_AESIndex = 0
                Else
                    dalbevio.THK_AESIndex = xdev.Index
                End If
            ElseIf isThekla Then
                dalbevio.THK_AESIndex = xdev.Index
            Else
                dalbevio.THK_AESIndex = 0
            End If
        Else
            ' A serial send clears LastIP, LastPort and LastXSIndex. The next IP device therefore
            ' re-selects its socket even when it is the same one used before the serial send.
            If SOCKET1.LastIP <> "" Then
                SOCKET1.LastIP = ""
                SOCKET1.LastPort = ""
                SOCKET1.LastXSIndex = -1
            End If
            dalbevio.THK_AESIndex = 0
        End If

        If isButler Then
            If cmd2 = "H" Then
                If ModemProgIsActive Then
                    timeout2 = 1333
                ElseIf isIP Then
                    timeout2 = 4000
                Else
                    timeout2 = 8000
                End If
            End If
        ElseIf isPtgRdr Then
            If cmd2 = "H" Then
                If ModemProgIsActive Then
                    timeout2 = 133
                ElseIf isIP Then
                    timeout2 = MAX_TIMEOUT1
                Else
                    timeout2 = 800
                End If
            End If
        ElseIf isAcm1 Or isAcm2 Or isAcm3 Then
            If isIP Then
                Select Case cmd2
                    Case "Q", "S8X"
                        If DebugOn Then
                            timeout2 = 2000
                        End If
                    Case "V"
                        timeout2 = 2000
                End Select
            End If
            If isAcm3 Then
                Select Case cmd2
                    Case "G8³"
                        timeout2 = 4900
                    Case "C8³"
                        timeout2 = 4900
                    Case "J8³"
                        timeout2 = 4900
                End Select
            End If
            If isAcmItt Then
                Select Case cmd2
                    Case "D"
                        timeout2 = 3000
                    Case "L"
                        timeout2 = 2000
                    Case "K"
                        timeout2 = 3000
                    Case "P8"
                        timeout2 = 2000
                    Case "F", "G"
                        timeout2 = 2000
                End Select
            End If
        ElseIf isPro Then
            Select Case cmd2
                Case "H"
                    timeout2 = 500
                Case "F8°"
                    timeout2 = 5000
                Case "W°"
                    timeout2 = 5000
                Case "H8°"
                    timeout2 = 5000
            End Select
            ' Pro devices get half of timeout2 plus 2600. For example, "F8°" gives (5000 + 2600) \
            ' 2 = 3800. Commands not listed start from MAX_TIMEOUT2 and give (600 + 2600) \ 2 =
            ' 1600.
            timeout2 = timeout2 + 2600
            timeout2 = timeout2 \ 2
        End If
        If WaitNextDialog > 0 Then
            DoWait(WaitNextDialog)
            Application.DoEvents()
        End If
        If AddTimeout2 <> 0 Then
            incrI(timeout2, AddTimeout2)
            If timeout2 < 100 Then
                timeout2 = 100
            End If
        End If
        ' SendDoneTimer is armed with 50 after every Send_Command. Mode 2 becomes True once that
        ' time has passed, or when the tick value has wrapped around.
        If isAcm1 AndAlso ACM_MBUS_Is9600 AndAlso Not xdev.IsUdp2Device Then
            While Not SendDoneTimer(0, 2)
                DoEvents(True)
            End While
        End If

        ' Each pass of the loop sends once. A Continue Do retries with whatever flags and counters
        ' the previous rc case left behind. Exit Do is reached for every rc case that does not
        ' retry.
        Do
            If DebugOn AndAlso cmd2 <> "R" Then
                dbgText = "Send_Command( " & xdev.DeviceTyp.Value & ", " & xdev.DeviceSNr.Value & ", " & _
                    cmd2 & ", " & blockNr & ", " & Math.Abs(CInt(DataRequestInCmd)) & ", " & _
                    Math.Abs(CInt(WaitDataFlg)) & ", " & Math.Abs(CInt(isIP)) & " )"
                Stoppuhr(1)
            End If
            waitdata = MAX_WAITDATA
            ' With data request and wait, the wait passed to Send_Command comes from Get_WaitData
            ' with DataRequestIncluded set, that is 200 plus the per-type wait. This call also
            ' clears IPDeviceIncluded.
            If DataRequestInCmd And WaitDataFlg Then
                waitdata = Get_WaitData(xdev.DeviceTyp.Value, cmd2, True)
            End If
            DevTyp = valHexStrB(xdev.DeviceTyp.Value)
            DevSNr = valHexStrI(xdev.DeviceSNr.Value)
            rc = dalbevio.Send_Command(DevTyp, DevSNr, cmdChar, blockNr, MAX_TIMEOUT1, timeout2, waitdata, _
                    DataRequestInCmd, WaitDataFlg, False, isIP, False, retdata)
            xdev.LastDCReturnCode = rc
            SendDoneTimer(50, 1)
            ' A device flagged BusyPending is reported as available again on its first rc -4 or 0,
            ' with history event 258. "R" and DataRequest 1 do not clear the flag.
            If xdev.BusyPending AndAlso cmd2 <> "R" AndAlso DataRequest <> 1 Then
                Select Case rc
                    Case -4, 0
                        LeserName = LeserNameX(xdev)
                        onlineF.AddToText(using1S(lg(160), LeserName), 9, False, False)
                        Write_HistoryX(xdev, 258, "null", 0, True, True, "")
                        xdev.BusyPending = False
                End Select
            End If
            If DebugOn AndAlso cmd2 <> "R" Then
                dbgText = dbgText & vbTab & " - rc: " & rc
                If Len(retdata) > 0 Then
                    If isButler And cmd2 = "V" Then
                        dbgText = dbgText & vbTab & "data: " & FormatButEventPtr(retdata)
                    ElseIf IsAsciiString(retdata) Then
                        If rc <> 0 Then
                            dbgText = dbgText & vbTab & "data: " & retdata
                        Else
                            Select Case cmd2
                                Case "K_"
                                    dbgText = dbgText & vbTab & "data: " & Mid(retdata, 1, 10) & _
                                        StringS("-", 12) & "[AESKEY]" & StringS("-", 12)
                                Case "W_"
                                    dbgText = dbgText & vbTab & "data: " & Mid(retdata, 1, 12) & _
                                        StringS("-", 12) & "[AESKEY]" & StringS("-", 12)
                                Case Else
                                    dbgText = dbgText & vbTab & "data: " & retdata
                            End Select
                        End If
                    ElseIf cmd2 = "9" OrElse isButler AndAlso cmd2 = "R²" Then
                        dbgText = dbgText & vbTab & "hexdata: " & StringToHex(retdata)
                    Else
                        dbgText = dbgText & vbTab & "datalen: " & Len(retdata)
                    End If
                End If
                onlineF.AddToText(dbgText & vbTab & " - " & Stoppuhr(2) & " mSek.", 5, True, False)
            End If
            ' "X" returns True after a 2000 ms pause, whatever rc was. No error text is produced,
            ' and none of the result checks below run.
            If cmd2 = "X" Then
                pause(2000)
                Return True
            End If
            ' Example with MaxDialogRetry 2: the first and second rc 2 for "D" become -5 and are
            ' retried. The third keeps rc 2, gets an error text, and still returns True through
            ' the check after the loop.
            If rc = 2 AndAlso cmd2 = "D" AndAlso DialogRetry < MaxDialogRetry Then
                rc = -5
            End If
            ' Return codes -23 to -21 set CloseCommFlg, which closes the serial port after the
            ' loop when the device is not on IP. -20, -10, -9, -6 and -1 fail at once without
            ' retry.
            Select Case rc
                Case -23
                    retinfo = " - " & lg(144)
                    CloseCommFlg = True
                    If DebugOn Then
                        If retdata <> "" Then
                            retinfo = retinfo & vbCrLf & vbTab & "(" & SetCrlfToSpace(retdata) & ")"
                        End If
                    End If
                Case -22
                    retinfo = " - " & lg(142)
                    CloseCommFlg = True
                    If DebugOn Then
                        If retdata <> "" Then
                            retinfo = retinfo & vbCrLf & vbTab & "(" & SetCrlfToSpace(retdata) & ")"
                        End If
                    End If
                Case -21
                    retinfo = " - " & lg(140)
                    CloseCommFlg = True
                    If DebugOn Then
                        If retdata <> "" Then
                            retinfo = retinfo & vbCrLf & vbTab & "(" & SetCrlfToSpace(retdata) & ")"
                        End If
                    End If
                Case -20
                    retinfo = lg(138)
                Case -10
                    If Len(retdata) = 3 Then
                        retinfo = " - " & lg(145) & ": " & retdata
                    Else
                        retinfo = " - " & retdata
                    End If
                Case -9
                    retinfo = " - <dalbevio.CommObject/SockObject not initialized.!>"
                Case -8
                    If DebugOn Then
                        TOutCounter = TOutCounter + 1
                        onlineF.stb2.Items(8).Text = using2I(" Busy: # - Timeout: # ", BusyCounter, TOutCounter)
                    End If
                    ' Up to 3 retries with a MAX_TIMEOUT1 pause, skipped for Thekla and for "G8°"
                    ' on Pro devices. RetryCounter1 is shared with the -7 case, so a mix of -8 and
                    ' -7 answers uses up the same 3 retries.
                    If Not isThekla Then
                        If Not (isPro AndAlso cmd2 = "G8°") Then
                            RetryCounter1 = RetryCounter1 + 1
                            If RetryCounter1 <= 3 AndAlso Not DC_CancelRequest Then
                                pause(MAX_TIMEOUT1)
                                Continue Do
                            End If
                        End If
                    End If
                    retinfo = " - " & lg(43)
                    If DebugOn Then
                        If retdata <> "" Then
                            retinfo = retinfo & vbCrLf & vbTab & "(" & retdata & ")"
                        End If
                    End If
                Case -7
                    ' Retries at once, without a pause, and does not check DC_CancelRequest. The
                    ' retry forces data request and waiting on.
                    RetryCounter1 = RetryCounter1 + 1
                    If RetryCounter1 <= 3 Then
                        DataRequestInCmd = True
                        WaitDataFlg = True
                        ResendFlg = True
                        Continue Do
                    End If
                    retinfo = " - " & lg(47)
                Case -6
                    If isIP Then
                        retinfo = " - " & using2S(lg(44), xdev.IP_Adresse, xdev.Port)
                    Else
                        retinfo = " - " & using1I(lg(45), xcomm1.CommPort)
                    End If
                    If DebugOn Then
                        If retdata <> "" Then
                            retinfo = retinfo & vbCrLf & vbTab & retdata
                        End If
                    End If
                Case -5
                    If DebugOn Then
                        TOutCounter = TOutCounter + 1
                        onlineF.stb2.Items(8).Text = using2I(" Busy: # - Timeout: # ", BusyCounter, TOutCounter)
                        If cmd2 = "Q" AndAlso timeout2 = 2000 Then
                            timeout2 = MAX_TIMEOUT2
                        End If
                    End If
                    ' The "G8°" exemption matters for Pro devices. After the loop, -5 for "G8°"
                    ' makes the call return True even though retinfo holds a text.
                    If Not isThekla Then
                        If Not (isPro AndAlso cmd2 = "G8°") Then
                            DialogRetry = DialogRetry + 1
                            If DialogRetry <= MaxDialogRetry AndAlso Not DC_CancelRequest Then
                                pause(200)
                                Continue Do
                            End If
                        End If
                    End If
                    If ResendFlg Then
                        retinfo = " - " & lg(46)
                    Else
                        retinfo = " - " & lg(47)
                    End If
                Case -4
                    ' -4 and 0 are the success codes. BusyStatus is reset to 0 only when the call
                    ' waited for data or was send-only.
                    If xdev.BusyStatus > 0 Then
                        If WaitDataFlg Or DataRequest = 2 Then
                            xdev.BusyStatus = 0
                        End If
                    End If
                Case -3
                    If DebugOn Then
                        TOutCounter = TOutCounter + 1
                        onlineF.stb2.Items(8).Text = using2I(" Busy: # - Timeout: # ", BusyCounter, TOutCounter)
                    End If
                    BlockRetryCounter = BlockRetryCounter + 1
                    ' Up to 3 retries after a MAX_TIMEOUT1 pause, with data request and waiting
                    ' switched off. Without DebugOn, the error text names the command through
                    ' lg(49).
                    If BlockRetryCounter <= 3 AndAlso Not DC_CancelRequest Then
                        DataRequestInCmd = False
                        WaitDataFlg = False
                        ResendFlg = True
                        pause(MAX_TIMEOUT1)
                        Continue Do
                    End If
                    retinfo = " - " & lg(48)
                    If DebugOn Then
                        If retdata <> "" Then
                            retinfo = retinfo & vbCrLf & vbTab & "(" & retdata & ")"
                        End If
                    Else
                        dbgText = using1S(lg(49), cmd2)
                        retinfo = retinfo & " (" & dbgText & ")"
                    End If
                Case -2
                    If DebugOn Then
                        TOutCounter = TOutCounter + 1
                        onlineF.stb2.Items(8).Text = using2I(" Busy: # - Timeout: # ", BusyCounter, TOutCounter)
                    End If
                    Timeout2Retry = Timeout2Retry + 1
                    ' Each -2 retry turns the data request off. When the retries run out and
                    ' retdata is "[0]", up to 3 more rounds follow. Each round resets
                    ' Timeout2Retry and turns the data request back on. With the default limit of
                    ' 5, that is at most 6 × 4 = 24 sends.
                    If Timeout2Retry <= MaxTimeout2Retry AndAlso Not DC_CancelRequest Then
                        If DataRequestInCmd Then
                            DataRequestInCmd = False
                            WaitDataFlg = False
                        End If
                        pause(200)
                        Continue Do
                    End If
                    If cmd2 <> "R" AndAlso retdata = "[0]" Then
                        ZeroRetry = ZeroRetry + 1
                        If ZeroRetry <= 3 AndAlso Not DC_CancelRequest Then
                            DataRequestInCmd = True
                            WaitDataFlg = True
                            Timeout2Retry = 0
                            pause(200)
                            Continue Do
                        End If
                    End If
                    If ResendFlg Then
                        retinfo = " - " & lg(50)
                    ElseIf cmd2 = "R" Then
                        retinfo = " - " & lg(51)
                    Else
                        retinfo = " - " & lg(52)
                    End If
                    If DebugOn AndAlso retdata <> "" Then
                        retinfo = retinfo & vbCrLf & vbTab & "(" & retdata & ")"
                    End If
                Case -1
                    retinfo = " - " & using1S(lg(53), cmd2)
                    If DebugOn Then
                        If retdata <> "" Then
                            retinfo = retinfo & vbCrLf & vbTab & "(" & retdata & ")"
                        End If
                    End If
                Case 0
                    If xdev.BusyStatus > 0 Then
                        If WaitDataFlg Or DataRequest = 2 Then
                            xdev.BusyStatus = 0
                        End If
                    End If
                Case 1
                    If DebugOn Then
                        BusyCounter = BusyCounter + 1
                        onlineF.stb2.Items(8).Text = using2I(" Busy: # - Timeout: # ", BusyCounter, TOutCounter)
                    End If
                    ' Busy handling per command. "H" pauses 2000 and sends "T" directly, and a -4
                    ' answer then counts as success. "M" is not retried. "Q", "V" and "W" are
                    ' retried only during modem programming; otherwise they add 1 to BusyStatus,
                    ' so 12 busy calls in a row report the device busy.
                    Select Case cmd2
                        Case "H"
                            pause(2000)
                            If DebugOn Then
                                dbgText = "Send_Command( " & xdev.DeviceTyp.Value & ", " & xdev.DeviceSNr.Value & _
                                    ", T, 0, 1, 1, " & Math.Abs(CInt(isIP)) & " )"
                                Stoppuhr(1)
                            End If
                            rc2 = dalbevio.Send_Command(valHexStrB(xdev.DeviceTyp.Value), valHexStrI(xdev.DeviceSNr.Value), _
                                    "T", 0, MAX_TIMEOUT1, timeout2, waitdata, True, True, False, isIP, False, retdata)
                            If DebugOn Then
                                dbgText = dbgText & vbTab & " - rc: " & rc2
                                onlineF.AddToText(dbgText & vbTab & " - " & Stoppuhr(2) & " mSek.", 5, True, False)
                            End If
                            If rc2 = -4 Then
                                rc = -4
                                BusyRetryFlg = False
                            Else
                                BusyRetryFlg = True
                            End If
                        Case "M"
                            BusyRetryFlg = False
                        Case "Q", "V", "W"
                            If ModemProgIsActive Then
                                BusyRetryFlg = True
                            Else
                                BusyRetryFlg = False
                                xdev.BusyStatus = xdev.BusyStatus + 1
                            End If
                        Case Else
                            BusyRetryFlg = True
                    End Select
                    ' For "R", a busy retry leaves the data request unchanged. Other commands have
                    ' it switched on for the retries. Once the retries run out, BusyStatus is set
                    ' to MAX_BUSY_STATUS, which triggers the busy report below.
                    If BusyRetryFlg Then
                        pause(MAX_WAITDATA)
                        BusyRetry = BusyRetry + 1
                        If BusyRetry <= MAX_STATUS1_RETRY Then
                            If cmd2 = "R" Then
                                Continue Do
                            End If
                            If Not DataRequestInCmd Then
                                DataRequestInCmd = True
                                WaitDataFlg = True
                            End If
                            Continue Do
                        End If
                        xdev.BusyStatus = MAX_BUSY_STATUS
                    End If
                    ' Reaching the level resets BusyStatus and sets an error text. History event
                    ' 257 is written only if the device was not already BusyPending, so a device
                    ' that stays busy is recorded once until a success clears the flag.
                    If xdev.BusyStatus >= MAX_BUSY_STATUS Then
                        xdev.BusyStatus = 0
                        Select Case xdev.DeviceTyp.Value
                            Case TYP_KNAUFZYLINDER
                                retinfo = " - " & lg(157)
                                dbgText = lg(158)
                                retinfo = retinfo & " (" & dbgText & ")"
                            Case Else
                                retinfo = " - " & lg(54)
                                dbgText = using1S(lg(49), cmd2)
                                retinfo = retinfo & " (" & dbgText & ")"
                        End Select
                        If Not xdev.BusyPending Then
                            Write_HistoryX(xdev, 257, "null", 0, True, True, "")
                            xdev.BusyPending = True
                        End If
                    End If
                Case 2
                    ' rc 2 is treated as success for some commands. "E" becomes rc 0 but still
                    ' gets an error text, so the call fails. "V8" becomes rc 0 with "FFFFFFFFFF"
                    ' as data. "X8" and "G" become -4.
                    Select Case cmd2
                        Case "E"
                            rc = 0
                            retinfo = " - " & lg(55)
                        Case "V8"
                            rc = 0
                            retdata = StringS(UCase("f"), 10)
                        Case "X8"
                            rc = -4
                        Case "G"
                            rc = -4
                        Case Else
                            retinfo = " - " & lg(56)
                            dbgText = using1S(lg(49), cmd2)
                            retinfo = retinfo & " (" & dbgText & ")"
                    End Select
                Case 5
                    rc = 0
                Case 8
                    pause(MAX_TIMEOUT1)
                    rc = 0
                Case 20
                    ' Retries rc 20 up to MaxDialogRetry times with a 100 ms pause, sharing the
                    ' DialogRetry counter with -5. It does not check DC_CancelRequest.
                    DialogRetry = DialogRetry + 1
                    If DialogRetry <= MaxDialogRetry Then
                        pause(100)
                        Continue Do
                    End If
                    retinfo = " - Read/Write access denied.!"
                Case Else
                    retinfo = " - Unknown ReturnCode: " & rc & " received from Send_Data_Request()."
            End Select
            Exit Do
        Loop

        ' A non-empty retinfo means failure. The text is logged with the device name, and the call
        ' returns False except for "D" with rc 2 and "G8°" with rc -5.
        If retinfo <> "" Then
            If CloseCommFlg AndAlso Not isIP AndAlso xcomm1.PortOpen Then
                xcomm1.PortOpen = False
            End If
            If isThekla Then
                dbgText = xdev.DeviceDesc
            Else
                dbgText = LeserNameX20(xdev)
            End If
            onlineF.AddToText(dbgText & retinfo, 13, False, False)
            If cmd2 = "D" And rc = 2 Then
                retval = True
            End If
            If cmd2 = "G8°" And rc = -5 Then
                retval = True
            End If
        ElseIf DataRequestInCmd AndAlso Not WaitDataFlg Then
            If cmd2 = ">" AndAlso (isIP And Not (xdev.IsUdp2Device Or xdev.IsUdp3Device)) Then
                SOCKET1.CloseLastSocket()
            End If
            retval = True
        ElseIf isThekla Then
            retinfo = retdata
            If rc = 0 Then
                retval = True
            Else
                If rc = -4 Then
                    If InStr(1, retinfo, "Error message: <", CompareMethod.Text) = 1 Then
                        If DebugOn Then
                            onlineF.AddToText(xdev.DeviceDesc & " - " & retinfo, 5, True, False)
                        End If
                    Else
                        onlineF.AddToText(xdev.DeviceDesc & " - " & retinfo, 13, False, False)
                    End If
                End If
                xdev.OnlineStatus = rc
                retval = False
            End If
        ElseIf isPro Then
            retinfo = retdata
            retval = True
        Else
            ' cmdChar is "9" here only through the Butler "R" remapping above. The answer is
            ' returned as hex of data characters 3 and 4.
            If cmdChar = "9" Then
                If cmd2 = "R" OrElse cmd2 = "R²" Then
                    retinfo = StringToHex(Mid(retdata, 3, 2))
                    Return True
                End If
            End If
            ' Each command accepts its own success code. Most write commands need -4. "V", "W" and
            ' "T" take 0 with data or -4 without. "I", "J" and "V8" need 0. Any command not listed
            ' fails with the raw data as retinfo.
            Select Case cmd2
                Case "9", "&", "%"
                    retinfo = retdata
                Case "B", "C", "Q8", "S8X"
                    retinfo = retdata
                Case "M"
                    If isAcm2 Or isAcm3 Then
                        retinfo = retdata
                    Else
                        retinfo = "STATUS 1"
                    End If
                Case "R", "R²"
                    ' For OEM and ACM devices the answer is shortened to characters 1-2 plus 9-10.
                    ' For KDS it is shortened to the first four characters.
                    If xdev.DeviceTyp.Value = TYP_STG_OEM Or isAcm1 Or isAcm2 Or isAcm3 Then
                        retinfo = Mid(retdata, 1, 2) & Mid(retdata, 9, 2)
                    ElseIf xdev.DeviceTyp.Value = TYP_STG_KDS Then
                        retinfo = Mid(retdata, 1, 4)
                    Else
                        retinfo = retdata
                    End If
                Case "Q"
                    retinfo = retdata
                    If Not (rc = 0 Or rc = 1) Then
                        Return False
                    End If
                Case "E"
                    ' A 43-character answer that starts with a digit 0 to 6 and a space gets that
                    ' digit replaced by wtag of the digit. "3 xxx" becomes wtag(3), a space, and
                    ' "xxx".
                    If Len(retdata) = 43 Then
                        Select Case Mid(retdata, 1, 2)
                            Case "0 ", "1 ", "2 ", "3 ", "4 ", "5 ", "6 "
                                dayIdx = valI(Mid(retdata, 1, 1))
                                retinfo = wtag(dayIdx) & " " & Mid(retdata, 3)
                            Case Else
                                retinfo = retdata
                        End Select
                    Else
                        retinfo = retdata
                    End If
                Case "D", "K", "P8"
                    If rc <> -4 Then
                        retinfo = retdata
                        Return False
                    End If
                    If isButler Then
                        pause(MAX_TIMEOUT1)
                    End If
                Case "F", "G", "H"
                    If rc <> -4 Then
                        retinfo = retdata
                        Return False
                    End If
                Case "L", "S1", "S2", "F8", "G8"
                    If rc <> -4 Then
                        retinfo = retdata
                        Return False
                    End If
                Case "V", "W"
                    Select Case rc
                        Case 0
                            retinfo = retdata
                        Case -4
                        Case Else
                            retinfo = retdata
                            Return False
                    End Select
                Case "I", "J"
                    Select Case rc
                        Case 0
                            retinfo = retdata
                        Case Else
                            retinfo = retdata
                            Return False
                    End Select
                Case "T"
                    Select Case rc
                        Case 0
                            retinfo = retdata
                        Case -4
                        Case Else
                            retinfo = retdata
                            Return False
                    End Select
                Case "0"
                    If rc <> -4 Then
                        retinfo = retdata
                        Return False
                    End If
                Case "V8"
                    retinfo = retdata
                    If rc <> 0 Then
                        Return False
                    End If
                Case "U8", "T8", "X8"
                    If rc <> -4 Then
                        retinfo = retdata
                        Return False
                    End If
                Case "J8³", "M8³", "0³", "3³"
                    If rc <> -4 Then
                        retinfo = retdata
                        Return False
                    End If
                Case "O8³", "E8³", "G8³"
                    If rc <> -4 Then
                        retinfo = retdata
                        Return False
                    End If
                Case "B8³", "A8³", "C8³"
                    If rc <> -4 Then
                        retinfo = retdata
                        Return False
                    End If
                Case "4³"
                    retinfo = retdata
                    If rc <> 0 AndAlso rc <> -4 Then
                        Return False
                    End If
                Case Else
                    retinfo = retdata
                    Return False
            End Select
            retval = True
        End If
        Return retval
    End Function
    '===============================================================================
    Public Function Prepare_Modem(ByRef xModem As ModemType, ByVal ModemNr As Integer, ByVal InitComm As Boolean) As Boolean
        ' Loads the modem row from VDevices into xModem and sets dalbevio.DialNumber. Returns False
        ' when the row is missing or cannot be read. With InitComm and no IP, the serial port is
        ' switched to the modem port, and Redo_Comm has to follow to switch back.
        Dim DbError As Boolean
        Dim NrFields, MaxLine As Integer
        Dim flg, retval As Boolean
        Dim idx_act_data As Integer
        Dim act_dataArray(,) As String
        Dim flds, OrderStr As String
        Dim tbl As String = "quadalin.VDevices"
        ' The eleven columns fill xModem in the order of the select list. DeviceSerienNr (column
        ' 3) becomes DeviceSNumber, and Beschreibung (column 6) becomes DeviceDesc. DX_C1 is
        ' lower-cased into DialPrefix and joined to DX_C2 with a space for dalbevio.DialNumber.
        flds = "DeviceTyp,DT_Beschreibung,DeviceSerienNr,TCP_HostAdresse,TCP_HostPort,Beschreibung,DX_C1,DX_C2,Sp_EreigLogs,SP_Ereignis,MandantNr"
        Dim where1 As String = "where DeviceNr=" & ModemNr
        OrderStr = ""
        NrFields = 11
        MaxLine = 1
        ReDim act_dataArray(MaxLine, NrFields)
        If Not ReadXRowsXFields(tbl, flds, where1, OrderStr, NrFields, MaxLine, act_dataArray, 0, DbError, idx_act_data, flg, 0) Then
            act_dataArray = Nothing
        ElseIf idx_act_data = 0 Then
            act_dataArray = Nothing
        Else
            xModem.DeviceNr = ModemNr
            xModem.DeviceTyp = act_dataArray(1, 1)
            xModem.DT_Desc = act_dataArray(1, 2)
            xModem.DeviceDesc = act_dataArray(1, 6)
            xModem.DeviceSNumber = act_dataArray(1, 3)
            xModem.xIP = act_dataArray(1, 4)
            xModem.xPort = act_dataArray(1, 5)
            xModem.DialPrefix = LCase(act_dataArray(1, 7))
            xModem.DialNumber = act_dataArray(1, 8)
            xModem.DialDays.Value = act_dataArray(1, 9)
            xModem.DialTimes.Value = act_dataArray(1, 10)
            xModem.MandantNr = CInt(act_dataArray(1, 11))
            dalbevio.DialNumber = xModem.DialPrefix & " " & xModem.DialNumber
            act_dataArray = Nothing
            If Not InitComm Then
                retval = True
            Else
                If xModem.xIP = "" Then
                    If xcomm1.PortOpen Then
                        xcomm1.PortOpen = False
                    End If
                    ' The current CommPort is saved in xCOM1 and xxCOM(2) in xCOM2. Then xxCOM(3)
                    ' moves into slot 2 and becomes the port, with 9600,n,8,1 and RTS handshake.
                    xModem.xCOM1 = xcomm1.CommPort
                    xModem.xCOM2 = xxCOM(2)
                    xxCOM(2) = xxCOM(3)
                    xcomm1.CommPort = xxCOM(2)
                    xcomm1.Settings = "9600,n,8,1"
                    xcomm1.Handshaking = skwcomm4.xcomm.HandshakeEnum.comRTS
                    xModem.RedoComm = True
                End If
                retval = True
            End If
        End If
        Return retval
    End Function
    '===============================================================================
    Public Sub Redo_Comm(ByRef xModem As ModemType)
        ' Does nothing unless Prepare_Modem has set RedoComm. It restores CommPort and xxCOM(2)
        ' from the saved values, but sets fixed settings, 9600,e,8,1 without handshake, not the
        ' ones in use before.
        If Not xModem.RedoComm Then
            Exit Sub
        End If
        With xcomm1
            If .PortOpen Then
                .PortOpen = False
            End If
            xxCOM(2) = xModem.xCOM2
            .Handshaking = skwcomm4.xcomm.HandshakeEnum.comNone
            .CommPort = xModem.xCOM1
            .Settings = "9600,e,8,1"
        End With
    End Sub
    '===============================================================================
    Private Function SetCrlfToSpace(ByVal s As String) As String
        Dim i As Integer
        Dim ch, s2 As String
        s2 = ""
        ' Each CR and LF becomes a space. Then at most two trailing spaces are removed: "ERR" &
        ' vbCrLf becomes "ERR", while "A " & vbCrLf becomes "A ", because only the two spaces from
        ' CR and LF go.
        For i = 1 To Len(s)
            ch = Mid(s, i, 1)
            Select Case ch
                Case vbLf, vbCr
                    s2 = s2 & " "
                Case Else
                    s2 = s2 & ch
            End Select
        Next
        i = Len(s2)
        If i > 1 Then
            If Right(s2, 2) = "  " Then
                If i > 2 Then
                    Return Mid(s2, 1, i - 2)
                End If
                Return ""
            End If
        End If
        If i > 0 Then
            If Right(s2, 1) = " " Then
                If i > 1 Then
                    Return Mid(s2, 1, i - 1)
                End If
                Return ""
            End If
        End If
        Return s2
    End Function
    '===============================================================================
    Private Function CheckModemStr(ByVal s As String) As String
        Dim i, len_ As Integer
        Dim ch, s2 As String
        s2 = ""
        len_ = Len(s)
        ' A tab is added after every LF that is not the last character. A leading CR, LF, tab
        ' sequence is then removed, and finally a trailing CR LF or a lone CR. vbCrLf & "OK" &
        ' vbCrLf becomes "OK".
        For i = 1 To len_
            ch = Mid(s, i, 1)
            s2 = s2 & ch
            If ch = vbLf AndAlso i < len_ Then
                s2 = s2 & vbTab
            End If
        Next
        len_ = Len(s2)
        If len_ > 2 Then
            If Mid(s2, 1, 2) = vbCrLf Then
                If Mid(s2, 3, 1) = vbTab Then
                    s = Mid(s2, 4)
                    s2 = s
                End If
            End If
        End If
        len_ = Len(s2)
        If len_ > 1 Then
            If Right(s2, 2) = vbCrLf Then
                If len_ > 2 Then
                    Return Mid(s2, 1, len_ - 2)
                End If
                Return ""
            End If
        End If
        If len_ > 0 Then
            If Right(s2, 1) = vbCr Then
                If len_ > 1 Then
                    Return Mid(s2, 1, len_ - 1)
                End If
                Return ""
            End If
        End If
        Return s2
    End Function

#End Region

#Region "Intelligente Online-Device-Programmierung via Modem: "
    '========= Intelligente Online-Device-Programmierung via Modem:  ================================
    '=============================================================
    Private Function Read_ModemDevices(ByRef xModem As ModemType) As Boolean
        ' Replaces the global xDevice array with the devices assigned to this modem through
        ' Device_Zuordnung, at most MAX_LESER of them. Each device gets the modem's IP and port
        ' and starts with OnlineStatus -1, an empty door status and an empty version.
        ' ActiveDevices is set to the number of rows read. Prog_ModemDevices saves and restores
        ' the previous array around this call.
        Dim kom_str_arr(,) As String
        Dim last_row, satz_anz, rows_read As Integer
        Dim retval, DbError, ReadError, rtg, flgX As Boolean
        Dim cmd, selstr, where1, ordStr, LeserName As String
        ActiveDevices = 0
        onlineF.stb2.Items(0).Text = ""
        onlineF.AddToText(lg(92), 9, False, False)

        ' devices from modem, to Array.:
        cmd = "quadalin.VDevices"
        selstr = "DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr,Beschreibung," & _
            "ZE_Buchung,SP_EreigLogs,SP_Ereignis,Max_Transponder,MandantNr,FTagKalenderNr,DX_I4,DX_C1"
        where1 = "where DeviceNr in (select DeviceNr from quadalin.Device_Zuordnung where HandheldNr=" & xModem.DeviceNr & ")"
        ordStr = "order by DeviceNr"

        last_row = MAX_LESER
        satz_anz = 14
        ReDim kom_str_arr(last_row, satz_anz)
        Dim flg As Boolean
        flg = ReadXRowsXFields(cmd, selstr, where1, ordStr, satz_anz, last_row, kom_str_arr, 100, ReadError, rows_read, flgX, 0)

        If Not flg Then
            kom_str_arr = Nothing
            Exit Function
        Else
            ' Devices from Modem; refresh: DevTyps/Serial/LeserNr/MndtAnz
            Dim idx As Integer
            If rows_read > 0 Then
                ' With no rows, xDevice is re-dimensioned to 1 and ActiveDevices becomes 0. The
                ' caller treats that as "no devices at this modem".
                ReDim xDevice(rows_read)
                For idx = 1 To rows_read
                    xDevice(idx).Initialize()
                    ' kom_str_arr columns follow selstr. Column 13 (DX_I4) goes to AddOnInfo,
                    ' column 12 to FTagKalenderNr, and column 14 (DX_C1) only to EpromType of PTG
                    ' readers.
                    xDevice(idx).AddOnInfo = valI(kom_str_arr(idx, 13))
                    xDevice(idx).FTagKalenderNr = valI(kom_str_arr(idx, 12))
                    xDevice(idx).DeviceNr = valI(kom_str_arr(idx, 1))
                    xDevice(idx).DeviceTyp.Value = str0S(kom_str_arr(idx, 2), 2)
                    xDevice(idx).DeviceTypDesc = kom_str_arr(idx, 3)
                    xDevice(idx).DeviceSNr.Value = str0S(kom_str_arr(idx, 4), 8)
                    xDevice(idx).LeserNr = kom_str_arr(idx, 5)
                    xDevice(idx).IP_Adresse = xModem.xIP
                    xDevice(idx).Port = xModem.xPort
                    xDevice(idx).DeviceDesc = kom_str_arr(idx, 6)
                    xDevice(idx).ZE_Buchung = valI(kom_str_arr(idx, 7))
                    String1ToArray(kom_str_arr(idx, 8), xDevice(idx).SP_EreigLogs, 15)
                    String1ToArray(kom_str_arr(idx, 9), xDevice(idx).SP_Ereignis, 255)
                    xDevice(idx).Max_Transponder = valI(kom_str_arr(idx, 10))
                    xDevice(idx).DeviceMndt = valI(kom_str_arr(idx, 11))
                    xDevice(idx).EpromType = ""
                    Select Case xDevice(idx).DeviceTyp.Value
                        Case TYP_STG_MFS, TYP_STG_OEM, TYP_STG_ACM1, TYP_STG_ACM2
                            xDevice(idx).SPS_ConfigNr = SPS.Get_SPS_ConfigNr(xDevice(idx).DeviceTyp.Value, xDevice(idx).DeviceNr, DbError)
                            If DbError Then
                                kom_str_arr = Nothing
                                Exit Function
                            End If
                        Case TYP_PTG_RDR
                            xDevice(idx).EpromType = kom_str_arr(idx, 14) 'DX_C1
                    End Select
                    xDevice(idx).OfflineStatus = 1
                    xDevice(idx).CheckForMsg = 0
                    xDevice(idx).OnlineStatus = -1
                    xDevice(idx).RepeatCmdCnt = 0
                    xDevice(idx).TuerStatus = ""
                    xDevice(idx).DeviceVersion = ""
                    ' The door status of each device is cleared in the database. The first failure
                    ' stops the loop with DbError set, and the call then returns False. Commit
                    ' still runs when at least one earlier row succeeded, and Rollback runs only
                    ' when that commit fails.
                    If Set_TuerStat(xDevice(idx).DeviceNr, "''", False) Then
                        rtg = True
                    Else
                        DbError = True
                        Exit For
                    End If
                Next
                If rtg Then
                    If Not Commit() Then
                        Rollback()
                    End If
                End If
            Else
                ReDim xDevice(1)
            End If
            kom_str_arr = Nothing
            ActiveDevices = rows_read
            selstr = using2I(lg(12), _
                        ActiveDevices, ActiveDevices)  '" devices in circle"
            onlineF.stb2.Items(0).Text = selstr
            onlineF.AddToText(Chr(9) & selstr, 0, False, False)
            For idx = 1 To ActiveDevices
                LeserName = LeserNameX(xDevice(idx))
                onlineF.AddToText(Chr(9) & LeserName, 0, False, False)
            Next idx
            If Not DbError Then
                retval = True
            End If
        End If
        Return retval
    End Function
    '================================================================================================
    Private Function Check_Ok_Devices() As Boolean
        ' Returns True only while at least one active device still has OnlineStatus -1 and
        ' CancelProgram is off. Prog_ModemDevices checks it between steps and stops the session as
        ' soon as it returns False.
        Dim idx As Integer
        Dim retval As Boolean
        For idx = 1 To ActiveDevices
            If xDevice(idx).OnlineStatus = -1 Then
                retval = Not CancelProgram
                Exit For
            End If
        Next idx
        Return retval
    End Function
    '================================================================================================
    Private Function FormatButEventPtr(ByVal xdata As String) As String
        Dim len_, event_ptr_val, pwr_event_ptr As Integer
        Dim p2 As String
        ' A value that is not 10 characters long is returned as text when it is ASCII and as hex
        ' otherwise.
        If Len(xdata) <> 10 Then
            If IsAsciiString(xdata) Then
                FormatButEventPtr = xdata
            Else
                FormatButEventPtr = StringToHex(xdata)
            End If
        Else
            ' Two 16-bit values are stored low byte first, so characters 3-4 are read before 1-2.
            ' Example "566D0A0000": read 27990, write 10. The value 27990 is larger, so the count
            ' wraps: 28000 + 10 - 27990 = 20. The text appended is "R=27990 W=10 #=20\8".
            p2 = Mid(xdata, 3, 2) & Mid(xdata, 1, 2)
            event_ptr_val = valHexStrI(p2)
            p2 = Mid(xdata, 7, 2) & Mid(xdata, 5, 2)
            pwr_event_ptr = valHexStrI(p2)
            If event_ptr_val = pwr_event_ptr Then
                len_ = 0
            ElseIf event_ptr_val < pwr_event_ptr Then
                len_ = pwr_event_ptr - event_ptr_val
            Else
                len_ = (28000 + pwr_event_ptr - event_ptr_val)
            End If
            p2 = "R=" & event_ptr_val & " W=" & pwr_event_ptr
            If len_ <> 0 Then
                p2 = p2 & " #=" & len_ & "\8"
            End If
            FormatButEventPtr = Format2(xdata, p2)
        End If
    End Function
    '=============================================================
    Private Function Prog_ModemDevices(ByRef xModem As ModemType) As Boolean
        ' Programs every device behind a modem in a fixed order. The steps are: status, events,
        ' version and EPROM type, daylight saving time, holidays, vacations, the time zones 1-31
        ' that exist, SPS and type-2 configuration, then deleting and inserting Stamms. After each
        ' step it stops unless some device still has OnlineStatus -1. It always restores xDevice,
        ' ActiveDevices and the status bar text at End_Modem.
        Dim idx, start_dev, max_idx As Integer
        Dim retval As Boolean
        Dim StringActiveDevices As String
        Dim ProgTyp As Boolean
        Dim DeviceArr() As DeviceType
        StringActiveDevices = onlineF.stb2.Items(0).Text
        max_idx = ActiveDevices
        ReDim DeviceArr(max_idx)

        ' The current xDevice entries are saved before Read_ModemDevices overwrites them.
        ' End_Modem copies them back whatever path led there.
        For start_dev = 1 To max_idx
            DeviceArr(start_dev).Initialize()
            DeviceArr(start_dev) = xDevice(start_dev)
        Next
        If Not Read_ModemDevices(xModem) Then
            GoTo End_Modem
        End If
        '*** Keine Devices am Modem angemeldet:
        If ActiveDevices = 0 Then
            onlineF.AddToText(lg(139), MAX_BUSY_STATUS, False, False)
            GoTo End_Modem
        End If
        If CancelProgram Then
            GoTo End_Modem
        End If
        ModemProgIsActive = True
        ReDim ProgFailed(ActiveDevices)
        For idx = 1 To ActiveDevices
            ' A device still at OnlineStatus -1 with no door status gets a second status command
            ' before the session gives up on it.
            Send_Status_Command(xDevice(idx))
            If xDevice(idx).OnlineStatus = -1 _
            AndAlso xDevice(idx).TuerStatus = "" Then
                Send_Status_Command(xDevice(idx))
            End If
        Next idx
        If Not Check_Ok_Devices() Then
            GoTo End_Modem
        End If
        ' CheckForMsg is 3 for the three older types, 2 for the V10, OEM, Butler, PTG and ACM1/2
        ' types, and 0 otherwise. Read_Events_All runs after this.
        For idx = 1 To ActiveDevices
            Select Case xDevice(idx).DeviceTyp.Value
                Case TYP_KNAUFZYLINDER, TYP_STG_MFS, TYP_LESESTEUEREINHEIT
                    xDevice(idx).CheckForMsg = 3
                Case TYP_STG_V10, TYP_STG_OEM, TYP_STG_BUT, TYP_PTG_RDR, TYP_STG_ACM1, TYP_STG_ACM2
                    xDevice(idx).CheckForMsg = 2
                Case Else
                    xDevice(idx).CheckForMsg = 0
            End Select
        Next
        Read_Events_All()
        If CancelProgram Then
            GoTo End_Modem
        End If
        Read_Version_All()
        If Not Check_Ok_Devices() Then
            GoTo End_Modem
        End If
        Read_EpromType_All()
        If Not Check_Ok_Devices() Then
            GoTo End_Modem
        End If
        ' All ProgDeviceX entries are set True, so the -1 calls that follow target every modem
        ' device. ProgTyp records that the array must be released at End_Modem.
        ReDim ProgDeviceX(ActiveDevices)
        ProgTyp = True
        For idx = 1 To ActiveDevices
            ProgDeviceX(idx) = True
        Next
        Prog_Sommerzeit(-1)
        If Not Check_Ok_Devices() Then
            GoTo End_Modem
        End If
        Prog_Feiertage(-1)
        If Not Check_Ok_Devices() Then
            GoTo End_Modem
        End If
        Prog_Ferien(-1)
        If Not Check_Ok_Devices() Then
            GoTo End_Modem
        End If
        If Get_Zeitzonen_XX() Then
            For idx = 1 To 31
                If ZzoneDa(idx) Then
                    Prog_Zeitzone(-1, CStr(idx))
                End If
            Next
        End If
        If Not Check_Ok_Devices() Then
            GoTo End_Modem
        End If

        SPS.Prog_SPS_Config(-1, False)
        If Not Check_Ok_Devices() Then
            GoTo End_Modem
        End If
        Prog_tTyp2_Config(-1)
        If Not Check_Ok_Devices() Then
            GoTo End_Modem
        End If
        STAMM.Delete_Stamm_All(-1)
        If Not Check_Ok_Devices() Then
            GoTo End_Modem
        End If
        STAMM.Check_StammGueltigVon()
        STAMM.Check_StammGueltigBis()
        STAMM.Check_StammGueltigX()

        STAMM.Insert_Stamm_All(-1)
        If Not Check_Ok_Devices() Then
            GoTo End_Modem
        End If
        retval = True

End_Modem:
        If ProgTyp Then
            ProgDeviceX = Nothing
        End If
        ModemProgIsActive = False
        onlineF.stb2.Items(0).Text = StringActiveDevices
        ActiveDevices = max_idx
        ReDim xDevice(ActiveDevices)
        For idx = 1 To ActiveDevices
            xDevice(idx).Initialize()
            xDevice(idx) = DeviceArr(idx)
        Next

        DeviceArr = Nothing
        Return retval
    End Function
    ''' <summary>
    ''' Dials the modem with "&amp;" and waits 2000 ms for ISDN or 8000 ms for analog. It then runs
    ''' Prog_ModemDevices and hangs up with "%". The DX_T2 timestamp of the modem is updated only
    ''' after complete programming. The serial settings are restored at done2 on every path.
    ''' </summary>
    Public Function DialAndProg(ByVal ModemNr As Integer, ByVal wait8 As Boolean) As Boolean
        Dim retval, ok As Boolean
        Dim retinfo As String
        Dim dev As DeviceType
        Dim modem As ModemType
        modem = New ModemType
        modem.Initialize()
        dev = New DeviceType
        dev.Initialize()
        If CancelProgram Then
            GoTo done2
        End If
        If Not Prepare_Modem(modem, ModemNr, True) Then
            GoTo done2
        End If


        onlineF.AddToText(using1S(lg(141), modem.DeviceDesc) & "...", 9, False, False)
        onlineF.AddToText(Chr(9) & using2S(lg(137), modem.DialPrefix, modem.DialNumber), _
                          9, False, False)  ' "Connect to dalbevio.DialNumber..."

        ' With wait8, an 8-second cancellable wait runs before dialing. A cancel during it skips
        ' the hang-up, since nothing has been dialed yet.
        If wait8 Then
            dalbevio.WaitCancel(8000)
            If CancelProgram Then
                GoTo done2
            End If
        End If
        dev.DeviceNr = ModemNr
        dev.IP_Adresse = modem.xIP
        dev.Port = modem.xPort
        dev.DeviceTyp.Value = modem.DeviceTyp
        dev.DeviceSNr.Value = modem.DeviceSNumber
        dev.DeviceDesc = modem.DeviceDesc
        retinfo = ""
        ' dev is a temporary device built from the modem row, so Send_DalbeVio uses the modem's
        ' own type, serial number and IP. If dialing fails, the call jumps past the hang-up
        ' straight to done2.
        If Not Send_DalbeVio(dev, "&", 0, 0, retinfo, False) Then '" Dial...
            GoTo done2
        End If
        If Not CancelProgram Then
            onlineF.AddToText(Chr(9) & CheckModemStr(retinfo), 3, False, False)
            If modem.DeviceTyp = TYP_ISDN_TA Then
                dalbevio.WaitCancel(2000)
            Else
                dalbevio.WaitCancel(8000)
            End If

            If CancelProgram Then
                GoTo done
            End If

            If Prog_ModemDevices(modem) Then
                Dim cmd, sql_cmd, cmd2 As String
                cmd = "quadalin.Devices"
                sql_cmd = "where DeviceNr=" & ModemNr
                cmd2 = "update " & cmd & " set DX_T2=now(*) " & sql_cmd
                SQL_ExecUpdateStatement(cmd, "", cmd2, 0, ok, "", -1, True)
                retval = True
            End If
        End If

done:       '/* Hang up..! */

        ' Hang-up is attempted after any successful dial, even when programming failed or was
        ' cancelled. Its answer is logged only when "%" succeeds.
        onlineF.AddToText(using1S(lg(143), modem.DeviceDesc) & "...", 9, False, False)    ' "Hangup: " & DeviceDesc...
        If Send_DalbeVio(dev, "%", 0, 0, retinfo, False) Then '" Cmd 4: send_escape...
            onlineF.AddToText(Chr(9) & CheckModemStr(retinfo), 3, False, False)
        End If
done2:      '/* local Mandant.. */
        If modem.RedoComm Then
            Redo_Comm(modem)
        End If

        Return retval
    End Function
#End Region

#Region "Automatisches Anwählen der Modems:"
    '============================================================================================================
    ' Prüft die Wähltage/-zeiten aller Modems dieser Line und fügt bei Fälligkeit ein PR-Kommando ein.
    Public Sub Check_AutoDial_All()
        ' Inserts a committed "PR" command for each active modem of this line whose schedule
        ' matches the current weekday and hour. Sp_EreigLogs holds one character per weekday and
        ' SP_Ereignis one per hour, and "1" marks a dial slot. The first failed insert stops the
        ' remaining modems.
        Dim rowX, last_row, Days, idx_act_data, satz_anz, TimeX As Integer
        Dim NoError, DbError, flg As Boolean
        Dim cmd, cmd2, cmd3, OrderStr As String
        Dim act_dataArray(,) As String
        cmd = "quadalin.Devices"
        cmd2 = "DeviceNr,Sp_EreigLogs,SP_Ereignis"
        OrderStr = ""
        cmd3 = using2S("where LineNr=# and DeviceTyp in (#) and Status=1", CStr(xLineNr), MODEM_TYPES)
        satz_anz = 3

        ' The row count is read first and used to size the array. A count of 0 or a database error
        ' ends the call before any read.
        last_row = Get_Count(cmd, cmd3, 0, DbError)

        If DbError Or last_row = 0 Then
            Exit Sub
        End If

        ReDim act_dataArray(last_row, satz_anz)
        NoError = ReadXRowsXFields(cmd, cmd2, cmd3, OrderStr, satz_anz, _
                  last_row, act_dataArray, 0, DbError, idx_act_data, flg, 0)
        If Not NoError Then
            act_dataArray = Nothing
            Exit Sub
        End If
        ' Weekday with Monday first gives 1 to 7, so Wednesday uses character 3. TimeX is the hour
        ' plus 1 because Mid is 1-based: hour 0 uses character 1 and hour 23 character 24.
        Days = Weekday(Now, FirstDayOfWeek.Monday)
        TimeX = CShort(Mid(TimeString, 1, 2)) + 1
        For rowX = 1 To idx_act_data

            '******************************************************************************************
            If Mid(act_dataArray(rowX, 2), Days, 1) = "1" _
            AndAlso Mid(act_dataArray(rowX, 3), TimeX, 1) = "1" Then
                If Not Insert_OnlineCmd("PR", xLineNr, CInt(act_dataArray(rowX, 1)), 0, "0", True) Then
                    act_dataArray = Nothing
                    Exit Sub
                End If
            End If
        Next
        act_dataArray = Nothing
    End Sub

#End Region

#Region "Global time-count functions:"
    '*************************************************************************
    Public Function Stoppuhr(ByVal aktion As Integer) As Integer
        ' aktion 1 stores the start tick, and the function returns 0. Any other value returns the
        ' elapsed milliseconds. Both ticks keep only their low 28 bits, so a wrap is corrected:
        ' start 268435000 and end 500 give 268435456 + 500 - 268435000 = 956. The start is Static,
        ' so every caller shares one stopwatch, and a new start replaces the old one.
        Static ms1 As Integer

        Dim ms2, retval As Integer

        If aktion = 1 Then
            ms1 = Get_TickCount
            ms1 = ms1 And 268435455
        Else
            ms2 = Get_TickCount
            ms2 = ms2 And 268435455
            If ms1 > ms2 Then
                retval = 268435456 + ms2 - ms1
            Else
                retval = ms2 - ms1
            End If
            Return retval
        End If
    End Function
    '*************************************************************************
    Public Function Stoppuhr2(ByVal aktion As Integer) As Integer
        ' Identical to Stoppuhr, but with its own Static start tick. The two stopwatches can run
        ' at the same time without resetting each other.
        Static ms1 As Integer

        Dim ms2, retval As Integer

        If aktion = 1 Then
            ms1 = Get_TickCount
            ms1 = ms1 And 268435455
        Else
            ms2 = Get_TickCount
            ms2 = ms2 And 268435455
            If ms1 > ms2 Then
                retval = 268435456 + ms2 - ms1
            Else
                retval = ms2 - ms1
            End If
            Return retval
        End If
    End Function
    '*************************************************************************
    Private Function SendDoneTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        ' Mode 1 stores the current tick and the wait length. Mode 2 returns True once the wait
        ' has passed or the tick is smaller than the stored one, and it then sets the wait to 0,
        ' so later checks succeed at once until the timer is armed again. Any other mode returns
        ' False.
        Static ms1, wait_ms As Integer
        Dim ms2 As Integer

        Select Case mode
            Case 1
                ms1 = Get_TickCount
                wait_ms = msec
            Case 2
                ms2 = Get_TickCount
                If ms1 > ms2 OrElse ms2 - ms1 >= wait_ms Then
                    wait_ms = 0
                    Return True
                End If
        End Select 'case
    End Function
#End Region

End Module
