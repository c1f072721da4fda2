' Drives queued device and handheld commands against the quadalin tables. Execute_OnlineCmd takes
' one quadalin.OnlineCmd row, stamps its date and dispatches on the two-letter command to
' configuration, read and stamp routines such as Prog_tTyp2_Config. It then deletes either that
' row or every matching row for the current xLineNr. Write_HandheldCmd reconciles a person's entry
' in quadalin.HandheldStamm against device rights and appends a row to quadalin.HandheldCmd,
' calling itself once to queue an extra SN command. Module flags such as bb, WaitingForRD and
' ProgDeviceWaiting carry state from one Execute_OnlineCmd call to the next.
Option Strict Off
Option Explicit On

Imports System.ServiceProcess
Imports skwcomm4
Imports dalvobex
Imports hli2odbc4
Imports System.Runtime.InteropServices

Partial Module DEVICE1

    ''' <summary>
    ''' Set when a device-specific R1 read fails; a later R1 for DeviceNr 0 then rereads all devices
    ''' and clears it, and RD clears it unconditionally.
    ''' </summary>
    Private bb As Boolean

    ''' <summary>
    ''' Runs the CT configuration. DeviceNr -1 covers active devices marked in ProgDeviceX, 0 covers
    ''' every active device, and any other value is one device number; the two list cases only touch
    ''' the listed type codes, while the single-device case does not filter by type.
    ''' </summary>
    Public Sub Prog_tTyp2_Config(ByVal DeviceNr As Integer)

        Dim i As Integer
        Dim Info As String
        Dim LeserName As String
        Dim DevTyp As String
        Dim ExtraParams As Boolean
        Dim rslt As Integer

        ' A pending cancel, which the XX command sets, skips the whole run.
        If CancelProgram Then Exit Sub

        Select Case DeviceNr
            Case -1
                For I = 1 To ActiveDevices
                    If ProgDeviceX(I) Then
                        Select Case xDevice(I).DeviceTyp.Value
                            Case "11", "13", "16", "32", "34", "36", "3C", "3E", "3F"
                                ' An offline device is logged and gets the not-online notice; if
                                ' that returns True, it is either marked failed for the local
                                ' programming run or a failed CT command is queued for it.
                                If Not SetOnlineOnlineOk("11", xDevice(I).OnlineStatus, rslt) Then
                                    Info = Config_TTyp2Info(I)
                                    onlineF.AddToText(Info, 9, False, False)
                                    LeserName = LeserNameX(xDevice(I))
                                    If Display_NotOnline((xDevice(I).DeviceTyp.Value), LeserName) Then
                                        If LocalProgIsActive Then
                                            ProgFailed(I) = True
                                        Else
                                            Insert_OnlineCmdFailed(I, "CT", xDevice(I).DeviceNr, 0, "")
                                        End If
                                    End If
                                Else
                                    ' A False from Config_TTyp2 ends the sub, so devices later in
                                    ' the list are not configured in this call.
                                    If Not Config_TTyp2(I, False) Then
                                        Exit Sub
                                    End If
                                End If
                        End Select
                    End If
                Next I

            ' Unlike the -1 case there is no ProgDeviceX filter and no LocalProgIsActive branch;
            ' failures always go to Insert_OnlineCmdFailed.
            Case 0
                For I = 1 To ActiveDevices
                    Select Case xDevice(I).DeviceTyp.Value
                        Case "11", "13", "16", "32", "34", "36", "3C", "3E", "3F"
                            If Not SetOnlineOnlineOk("11", xDevice(I).OnlineStatus, rslt) Then
                                Info = Config_TTyp2Info(I)
                                onlineF.AddToText(Info, 9, False, False)
                                LeserName = LeserNameX(xDevice(I))
                                If Display_NotOnline((xDevice(I).DeviceTyp.Value), LeserName) Then
                                    Insert_OnlineCmdFailed(I, "CT", xDevice(I).DeviceNr, 0, "")
                                End If
                            Else
                                If Not Config_TTyp2(I, False) Then
                                    Exit Sub
                                End If
                            End If
                    End Select
                Next I

            Case Else
                ' A result of 0 means the number is not among the active devices, which leads to
                ' the not-online path below.
                I = Get_DeviceIndex(DeviceNr)
                If I > 0 Then
                    If Not SetOnlineOnlineOk("11", xDevice(I).OnlineStatus, rslt) Then
                        Info = Config_TTyp2Info(I)
                        onlineF.AddToText(Info, 9, False, False)
                        LeserName = LeserNameX(xDevice(I))
                        If Display_NotOnline((xDevice(I).DeviceTyp.Value), LeserName) Then
                            Insert_OnlineCmdFailed(I, "CT", xDevice(I).DeviceNr, 0, "")
                        End If
                    Else
                        If Not Config_TTyp2(I, True) Then
                            Exit Sub
                        End If
                    End If
                Else
                    Info = lg(105)
                    LeserName = Get_LeserName20(DeviceNr)
                    onlineF.AddToText(using1S(Info, LeserName), 9, False, False)
                    LeserName = Get_LeserName(DeviceNr)
                    DevTyp = Get_DeviceTyp(DeviceNr, ExtraParams)
                    If Display_NotOnline(DevTyp, LeserName) Then
                        ' Index 0 stands for a device without an xDevice entry; DeviceNr still
                        ' identifies the failed CT command.
                        Insert_OnlineCmdFailed(0, "CT", DeviceNr, 0, "")
                    End If
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Returns False when a lookup reports NotOk or any SQL statement fails. Returns True after the
    ''' HandheldCmd insert, or when a ZU for DeviceNr 0 has nothing to send. DoCommit is passed to
    ''' every statement.
    ''' </summary>
    Public Function Write_HandheldCmd(ByVal kommando As String,
                                      ByVal HandheldNr As Integer,
                                      ByVal DeviceNr As Integer,
                                      ByVal StammNr As Integer,
                                      ByVal Parameter As String,
                                      ByVal DoCommit As Boolean) As Boolean

        Dim NotOk, dummy As Boolean
        Dim HandheldOK, DeviceOK As Boolean
        Dim tbl As String
        Dim fld As String
        Dim Where, subWhere As String
        Dim sql As String
        Dim values As String


        Select Case kommando
            ' ZU first reconciles HandheldStamm: DeviceOK means a device assigned to this handheld
            ' grants rights to StammNr, and HandheldOK means the handheld already holds StammNr.
            Case "ZU"
                '*****************************************
                '*****   HANDHELD_STAMM/DEVICE_CMD   *****
                '*****************************************
                tbl = "quadalin.Device_Rechte"
                fld = "Count(StammNr)"
                subWhere = "select DeviceNr from quadalin.Device_Zuordnung " & "where HandheldNr=" & HandheldNr
                Where = "where DeviceNr in (" & subWhere & ")"
                Where = Where & " and StammNr=" & StammNr

                DeviceOK = (Get_Result(tbl, fld, Where, NotOk) > 0)
                If NotOk Then Exit Function

                tbl = "quadalin.HandheldStamm"
                fld = "StammNr"
                Where = "where HandheldNr=" & HandheldNr & " and StammNr=" & StammNr
                ' Get_Field yields text, so the match compares against CStr(StammNr).
                HandheldOK = (Get_Field(tbl, fld, Where, NotOk) = CStr(StammNr))
                If NotOk Then Exit Function

                If HandheldOK Or DeviceOK Then
                    '== Person zugeordnet (Handheld oder Geraet) ==
                Else
                    ' With neither assignment and DeviceNr 0 nothing is written; with a nonzero
                    ' DeviceNr the ZU row is still inserted below.
                    If DeviceNr = 0 Then
                        '== never send nothing! ==
                        '== this happens when starting datatimer(0) with editparameters (typ 25) ==
                        Write_HandheldCmd = True
                        Exit Function
                    End If
                End If

                ' Device right without a handheld row: the HandheldStamm row is added (HandheldNr
                ' 4, StammNr 77 inserts values 4,77), an SN command is queued through the SN+
                ' case, and the ZU row is still written afterwards.
                If HandheldOK = False And DeviceOK = True Then
                    '==== sende SN+ ====
                    values = CStr(HandheldNr) & ","
                    values = values & CStr(StammNr)
                    sql = using2S("insert into # values(#)", tbl, values)
                    If Not SQL_ExecInsertStatement(TBL_HANDHELD_STAMM, "", sql, 0, dummy, "", -1, DoCommit) Then Exit Function
                    If kommando = "ZU" Then
                        If Not Write_HandheldCmd("SN+", HandheldNr, DeviceNr, StammNr, "null", DoCommit) Then Exit Function
                    End If
                ElseIf HandheldOK = True And DeviceOK = False Then
                    '==== sende SN- ====
                    sql = using2S("DELETE FROM # #", tbl, Where)
                    ' Where still holds the HandheldStamm filter from the HandheldOK lookup, so
                    ' the rows for this handheld and person pair are removed.
                    If Not SQL_ExecDeleteStatement(TBL_HANDHELD_STAMM, "", sql, 0, dummy, "", -1, DoCommit) Then Exit Function
                End If

            ' SN+ only renames the command to SN; it skips the reconciliation and goes straight to
            ' the HandheldCmd insert.
            Case "SN+"
                kommando = "SN"

        End Select


        '*****************************************
        '*****          HANDHELD_CMD         *****
        '*****************************************
        If USE_MSSQL Then
            ' The values list is positional. Outside MSSQL a leading null fills the first column,
            ' so the order must match quadalin.HandheldCmd.
            values = ""
        Else
            values = "null,"
        End If
        ' Example without MSSQL: ZU, HandheldNr 4, DeviceNr 12, StammNr 77 and Parameter "null"
        ' give null,now(*),AddHk(ZU),4,12,77,null.
        values = values & "now(*),"
        values = values & AddHk(kommando) & ","
        values = values & CStr(HandheldNr) & ","
        values = values & CStr(DeviceNr) & ","
        values = values & CStr(StammNr) & ","
        ' The literal text null becomes an SQL NULL; any other value goes through AddHk.
        If Parameter = "null" Then
            values = values & "null"
        Else
            values = values & AddHk(Parameter)
        End If

        tbl = "quadalin.HandheldCmd"
        sql = using2S("insert into # values(#)", tbl, values)
        If Not SQL_ExecInsertStatement(TBL_HANDHELD_CMD, "", sql, 0, dummy, "", -1, DoCommit) Then Exit Function

        Return True

    End Function

    ''' <summary>
    ''' Executes one queued OnlineCmd row and removes it. Returns True once the command is handled
    ''' or its row is found missing. Returns False on a failed update, a NotOk from a helper or a
    ''' failed main delete, and the row then stays queued.
    ''' </summary>
    Public Function Execute_OnlineCmd(ByVal LfdNr As String, ByVal datum As String, ByVal kommando As String, ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByVal CmdPara As String) As Boolean

        Dim NotOk As Boolean
        Dim done As Boolean
        Dim done_R2 As Boolean
        Dim done_SA As Boolean
        Dim done_ZE As Boolean
        Dim done_RD As Boolean
        Dim cnt As Integer
        Dim info As String
        Dim LeserName As String
        Dim Where As String
        Dim text As String
        Dim tbl As String
        Dim sql As String
        Dim xDevIndex As Integer
        Dim Fehler As Boolean
        Dim para3 As String
        Dim para8 As Boolean

        tbl = "quadalin.OnlineCmd"

        para3 = "Datum=now(*)"
        Where = "where LfdNr=" & LfdNr
        ' An empty LfdNr skips the date stamp, and several commands then only mark themselves
        ' done.
        If LfdNr <> "" Then
            sql = using2S("update # set # ", tbl, para3 & " " & Where)
            If Not SQL_ExecUpdateStatement(TBL_KOMMANDO, "", sql, 100, Fehler, "", -1, True) Then Exit Function
            ' Under ODBC the row is recounted, and Fehler becomes True only when no row with this
            ' LfdNr exists.
            If USE_ODBC Then
                cnt = Get_Count(tbl, Where, 0, NotOk)
                Fehler = (cnt = 0)
            End If
            ' A missing row means the command was already removed, so it reports success without
            ' running it.
            If Fehler Then
                Execute_OnlineCmd = True
                Exit Function
            End If
        End If

        ' A case may set one done flag, and that flag picks the delete filter at exit_Function; a
        ' case that sets none leaves Where as the LfdNr filter, so only this row is deleted.
        Select Case kommando
            Case "BL" 'blacklist
                Blacklist_Stamm(kommando, DeviceNr, StammNr, CmdPara)

            Case "CS"  'config sps
                Prog_SPS_Config((DeviceNr), True)
                done_R2 = True

            Case "CT"
                '*****************************************
                '*****             CT  (typ 2)       *****
                '*****************************************
                Prog_tTyp2_Config(DeviceNr)
                done_R2 = True
                '*****************************************
            Case "DS"  'delete stamm
                STAMM.Delete_Stamm(kommando, DeviceNr, StammNr, CmdPara)

            Case "ED" '-- last event-change date
                If LfdNr <> "" Then
                    Get_LastEventDeleteDateAndMore(NotOk)
                    If NotOk Then Exit Function
                End If
                done = True

            Case "FE"
                Prog_Feiertage(DeviceNr)
                ' With DeviceNr 0 every queued FE for the current xLineNr is removed; with a
                ' specific device only this row is.
                done = (DeviceNr = 0)

            Case "FN"
                Prog_Ferien(DeviceNr)
                done = (DeviceNr = 0)

            Case "GU" 'delete & insert
                para3 = CmdPara
                Insert_Stamm("ZU", DeviceNr, StammNr, para3)

            Case "PR" 'prog device parameter
                ' ReDim without Preserve clears both flag arrays, sized to ActiveDevices, only
                ' while no programming is waiting, so marks from earlier PR commands survive while
                ' one is pending.
                If ProgDeviceWaiting = 0 Then
                    ReDim ProgGeraetDX(ActiveDevices)
                    ReDim ProgModemDX(ActiveDevices)
                End If
                xDevIndex = Get_DeviceIndex(DeviceNr)
                If xDevIndex = 0 Then
                    LeserName = Get_LeserName(DeviceNr)
                    info = using1S(lg(110), LeserName)
                    onlineF.AddToText(info, 9, False, False)
                    Display_NotOnline("FF", LeserName)
                Else
                    LeserName = LeserNameX(xDevice(xDevIndex))
                    info = using1S(lg(111), LeserName)
                    onlineF.AddToText(info, 9, False, False)
                    ProgDeviceWaiting = 3
                    ' Types 0A and 0B are marked in the modem array, all other types in the device
                    ' array.
                    Select Case xDevice(xDevIndex).DeviceTyp.Value
                        Case "0A", "0B"
                            ProgModemDX(xDevIndex) = True
                        Case Else
                            ProgGeraetDX(xDevIndex) = True
                    End Select
                End If

            Case "R1"
                If LfdNr = "" Then
                    done = True
                ElseIf DeviceNr = 0 Then
                    ' An earlier device read failed, so a full reread runs and the alive-check and
                    ' R1-done flags are set.
                    If bb Then
                        Read_Devices(0, "")
                        bb = False
                        CheckTheklaAlive = True
                        R1_CmdDone = True
                    End If
                    done = True
                Else
                    ' A failed read of one device is remembered in bb; the row itself is removed
                    ' by its LfdNr.
                    If Not Read_Devices(DeviceNr, CmdPara) Then
                        bb = True
                    End If
                End If

            Case "R2"
                If LfdNr = "" Then
                    done = True
                Else
                    Refresh2_Device(DeviceNr, CmdPara)
                    done_R2 = True
                End If

            Case "R3"
                Refresh3_Device(DeviceNr)
                done_R2 = True

            Case "RD"
                ' RD completes a ZZ cancellation: when WaitingForRD was set, done_RD also deletes
                ' the queued ZZ rows after the main delete.
                If WaitingForRD Then
                    WaitingForRD = False
                    If CmdPara = "" Then
                        onlineF.AddToText(lg(167), 9, False, False)
                    Else
                        onlineF.AddToText(lg(167) & " [" & CmdPara & "]", 9, False, False)
                    End If
                    done_RD = True
                End If

                Read_Devices(DeviceNr, "")
                bb = False
                ' A negative DeviceNr sets neither flag, so only the row with this LfdNr is
                ' deleted.
                If DeviceNr = 0 Then
                    done = True
                ElseIf DeviceNr > 0 Then
                    done_R2 = True
                End If

            Case "RL"
                If LfdNr = "" Then
                    done = True
                Else
                    Read_Lines(True, NotOk)
                    If NotOk Then Exit Function
                    done = True
                End If

            Case "SI" 'check device
                If LfdNr = "" Then
                    done = True
                Else
                    Send_DeviceCmd(DeviceNr, "0³", "Check changed transponders")
                    done_R2 = True
                End If

            Case "SF"
                If LfdNr <> "" Then
                    SendRtfFile(CmdPara)
                End If
                done = True

            Case "SZ"
                ' ShutDownRF is raised only around Prog_Sommerzeit; it is also cleared after a
                ' successful delete.
                ShutDownRF = True
                Prog_Sommerzeit(DeviceNr)
                ShutDownRF = False
                If DeviceNr = 0 Then
                    done = True
                Else
                    done_R2 = True
                End If


            Case "TU"
                If LfdNr = "" Then
                    done = True
                Else
                    Send_DeviceCmd(DeviceNr, "M", lg(112))
                    done_R2 = True
                End If

            Case "UM"
                If LfdNr = "" Then
                    done = True
                Else
                    If (XXX_PTG_DEVICES) Or (XXX_ACM_DEVICES) Then
                        Handle_UmCmd(NotOk)
                        If NotOk Then Exit Function
                    End If
                    done = True
                End If

            Case "ZE"
                Prog_Zeitzone(DeviceNr, CmdPara)
                ' For all devices the delete filter is command plus parameter (done_SA); for one
                ' device DeviceNr is added as well (done_ZE).
                If DeviceNr = 0 Then
                    done_SA = True
                Else
                    done_ZE = True
                End If

            Case "ZU"
                ' For DeviceNr 0, CmdPara 1 inserts with parameter 0 and any other value inserts
                ' with an empty parameter.
                If DeviceNr = 0 Then
                    Select Case CmdPara
                        Case "1" 'activate stamm
                            para3 = "0"
                            Insert_Stamm((kommando), DeviceNr, StammNr, para3)
                        Case Else
                            para3 = ""
                            Insert_Stamm((kommando), DeviceNr, StammNr, para3)
                    End Select 'Case "1" 'activate stamm

                    ' para8 decides whether all ZU rows for this DeviceNr and StammNr are deleted.
                    ' When para3 is 0 it is set if Check_Stamm_Gueltig reports False; otherwise it
                    ' is set if the check reports True.
                    If para3 = "0" Then
                        para8 = Not Check_Stamm_Gueltig(StammNr, NotOk)
                    Else
                        para8 = Check_Stamm_Gueltig(StammNr, NotOk)
                    End If
                    If NotOk Then Exit Function
                Else
                    Select Case CmdPara
                        Case "0"
                            ' CmdPara 0 deletes: StammNr 0 clears all persons from the device, any
                            ' other number clears only that one. 00 inserts with parameter 0, and
                            ' other values pass through as the parameter. para8 stays False here,
                            ' so only this row is deleted.
                            If StammNr = 0 Then
                                Delete_Stamm_All(DeviceNr)
                            Else
                                Delete_Stamm((kommando), DeviceNr, StammNr, "")
                            End If
                        Case "00"
                            para3 = "0"
                            Insert_Stamm((kommando), DeviceNr, StammNr, para3)
                        Case Else
                            para3 = CmdPara
                            Insert_Stamm((kommando), DeviceNr, StammNr, para3)
                    End Select
                End If

            ' With a row, XX sets all cancel flags, commits and returns before the delete block,
            ' so the XX row is not removed here.
            Case "XX"
                If LfdNr = "" Then
                    done = True
                    GoTo exit_Function
                End If
                onlineF.AddToText(lg(6), 9, False, False)
                CancelProgram = True
                DC_CancelRequest = True
                dalbevio.Cancel_Request = True
                Commit()
                Execute_OnlineCmd = True
                Exit Function

            Case "ZZ" 'Cancel programming oneself device
                If LfdNr = "" Then
                    done = True
                Else
                    onlineF.AddToText(lg(166) & " [" & CmdPara & "]", 9, False, False)
                    ' ZZ rereads with DeviceNr -1 and sets WaitingForRD for the RD that follows.
                    Read_Devices(-1, "")
                    WaitingForRD = True
                    done = True
                End If

            Case Else
                ' Unknown commands are logged with their data, then every row with that command
                ' name for the current xLineNr is deleted.
                Beep()
                info = using1S(lg(113), kommando)
                text = "(" & datum & " - " & DeviceNr & " - " & StammNr & " - " & AddHk(CmdPara) & ")"
                onlineF.AddToText(info & vbNewLine & Chr(9) & text, 9, False, False)
                done = True
        End Select


exit_Function:
        ' The filters are tried in priority order, and quotes in kommando and CmdPara are doubled
        ' before embedding. Example: done_R2 for CT with device 12 and xLineNr 3 gives where
        ' LineNr=3 and Kommando='CT' and DeviceNr=12.
        If done Then
            Where = "where LineNr=" & xLineNr & " and Kommando='" & Replace(kommando, "'", "''") & "'"
        ElseIf done_SA Then
            Where = "where LineNr=" & xLineNr & " and Kommando='" & Replace(kommando, "'", "''") & "' and Parameter='" & Replace(CmdPara, "'", "''") & "'"
        ElseIf done_R2 Then
            Where = "where LineNr=" & xLineNr & " and Kommando='" & Replace(kommando, "'", "''") & "' and DeviceNr=" & DeviceNr
        ElseIf done_ZE Then
            Where = "where LineNr=" & xLineNr & " and Kommando='" & Replace(kommando, "'", "''") & "' and DeviceNr=" & DeviceNr
            Where = Where & " and Parameter=" & AddHk(CmdPara)
        ElseIf para8 Then
            Where = "where LineNr=" & xLineNr & " and Kommando='" & Replace(kommando, "'", "''") & "' and DeviceNr=" & DeviceNr
            Where = Where & " and StammNr=" & StammNr
        End If

        sql = using2S("delete from # #", tbl, Where)
        ' A failed delete rolls back when the command came from a row, and the function returns
        ' False.
        If Not SQL_ExecDeleteStatement(TBL_KOMMANDO, "", sql, 100100, Fehler, "", -1, True) Then
            If LfdNr <> "" Then Rollback()
        Else
            ' Fehler here signals that nothing was deleted; with a row present it rolls back and
            ' logs the SQL, and the function still returns True.
            If Fehler Then
                If LfdNr <> "" Then
                    Rollback()
                    onlineF.AddToText("Internal error (Row not found)" & vbNewLine & Chr(9) & sql, 12, False, False)
                End If
            End If
            ' These follow-up deletes run only after a successful main delete and ignore their own
            ' results.
            If done_RD Then
                Where = "where LineNr=" & xLineNr & " and Kommando='ZZ'"
                sql = using2S("delete from # #", tbl, Where)
                SQL_ExecDeleteStatement(TBL_KOMMANDO, "", sql, 100, Fehler, "", -1, True)
            End If
            ' A PR also drops the ZU rows queued for the same device on the current xLineNr.
            If kommando = "PR" Then
                Where = "where LineNr=" & xLineNr & " and Kommando='ZU' and DeviceNr=" & DeviceNr
                sql = using2S("delete from # #", tbl, Where)
                SQL_ExecDeleteStatement(TBL_KOMMANDO, "", sql, 100, Fehler, "", -1, True)
            End If
            ShutDownRF = False
            Execute_OnlineCmd = True
        End If

    End Function
End Module
