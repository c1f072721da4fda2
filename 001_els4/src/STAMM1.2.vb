' Deletes master records (Stamm) and reads related access data for the module. Delete_Stamm reads
' the record from VStamms and checks access rights and mandant scope. When asked to, it gets the
' user's confirmation. It then deletes dependent rows in a fixed order before the main record,
' sends the DS online command and optionally commits. Delete_Stamms_lv calls it for one or many
' list-view selections, commits a batch once, and reloads the lists when a rollback leaves them
' out of step with the database. Shared state such as SelectedKey, mandant and the PRO_TRSMODE
' flags steers these paths, while the remaining functions read single rows or fields and report a
' missing row by returning False or a sentinel value.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms


Partial Module STAMM1

    '
    '========================================================================================
    '========================================================================================
    '
    Private Function GetMndtAccessDeviceCnt(ByVal MandantNr As Integer, ByRef DbError As Boolean) As Integer
        '
        '----------------------------------------------------------------------------------------
        ' Ermittle Anzahl der Devices des Mandanten mit ausgewählten DeviceTypen
        '----------------------------------------------------------------------------------------
        '
        Dim xReturn As Integer
        ' Counts how many devices of the mandant have a device type in the fixed code set below. A
        ' database error sets DbError and leaves the result at 0, and a mandant without devices
        ' also returns 0, so the caller can only tell these apart through DbError. Delete_Stamm
        ' uses a count above zero to extend its confirmation message.
        Dim xCount As Integer
        Dim MaxReadCount As Integer
        Dim i As Integer
        Dim rgResult As Boolean
        Dim ix As Integer
        Dim xWhere As String
        Dim xTable As String
        Dim xFields As String
        Dim xOrderBy As String
        Dim xDeviceTyp As String
        Dim xMaskArray(,) As String
        '
        xTable = "quadalin.VMandantenDevice"
        xWhere = "where MandantNr=" & CStr(MandantNr)
        xOrderBy = ""
        '
        xCount = Get_Count(xTable, xWhere, 0, DbError)
        If DbError Then Exit Function
        If xCount = 0 Then Exit Function
        MaxReadCount = 1
        ReDim xMaskArray(xCount, MaxReadCount)
        xFields = "DeviceNr"
        ' Reads one field (DeviceNr) for up to xCount rows into column 1 of xMaskArray. ix
        ' receives the number of rows actually read, which bounds the loop below.
        rgResult = ReadXRowsXFields(xTable, xFields, xWhere, xOrderBy, MaxReadCount, xCount, xMaskArray, 100, ix, False, 0, 0)
        If Not rgResult Then
            DbError = True
            GoTo GetMndtAccessDeviceCnbt_Err
        End If
        For i = 1 To ix
            ' Looks up the type of each device one at a time. If any lookup fails, the function
            ' stops and returns no count at all, not a partial one.
            xDeviceTyp = DEVICE1.Get_DeviceTyp(xMaskArray(i, 1), DbError)
            If DbError Then GoTo GetMndtAccessDeviceCnbt_Err
            Select Case xDeviceTyp
                ' This code set must match the one in Split_OnlineCmd_DS, because the count here
                ' announces the devices that the DS command will later reach.
                Case "11", "12", "13", "14", "15", "16", "18", "20", "21", "22", "32", "34", "36",
                    "3C", "3E", "3F", "40", "41", "42", "49", "4B", "4D", "4F"
                    incrI(xReturn, 1)
            End Select


        Next

        GetMndtAccessDeviceCnt = xReturn
        '
GetMndtAccessDeviceCnbt_Err:
        ' Both the normal path and the error path pass through this label, so the array is
        ' released in either case.
        xMaskArray = Nothing

    End Function
    '
    '========================================================================================
    '========================================================================================
    '
    Private Sub Split_OnlineCmd_DS(ByVal trspTypSNr As String, ByVal DeviceList As String, ByVal IndexNr As Integer)
        '
        '----------------------------------------------------------------------------------------
        ' Sendet das Online-Kommando DS an alle Devices der Liste mit ausgewählten DeviceTypen
        '----------------------------------------------------------------------------------------
        '
        Dim rgError As Boolean
        ' Sends the DS online command to every device that matches the SQL condition in DeviceList
        ' and has one of the listed device types. DeviceList is a where-fragment, not a list of
        ' numbers, and it is inserted into the query in parentheses. Delete_Stamm passes the
        ' mandant device condition it built earlier. Errors end the routine without any report to
        ' the caller.
        Dim DeviceNr As Integer
        Dim xCount As Integer
        Dim MaxReadCount As Integer
        Dim c As Integer
        Dim rgResult As Boolean
        Dim ix As Integer
        Dim xWhere As String
        Dim xTable As String
        Dim xFields As String
        Dim xOrderBy As String
        Dim xMaskArray(,) As String
        '
        xTable = "quadalin.Devices"
        ' Combines the caller's condition with the type filter. For example, a DeviceList of
        ' "DeviceNr in (...)" yields "where (DeviceNr in (...)) and (DeviceTyp in ('11',...))".
        xWhere = using2S("where (#) and (DeviceTyp in (#))", DeviceList, "'11','12','13','14','15','16','18','20','21','22','32','34','36','3C','3E','3F','40','41','42','49','4B','4D','4F'")
        xOrderBy = ""
        '
        xCount = Get_Count(xTable, xWhere, 0, rgError)
        If rgError Then Exit Sub
        If xCount = 0 Then Exit Sub
        MaxReadCount = 1
        ReDim xMaskArray(xCount, MaxReadCount)
        xFields = "DeviceNr"
        rgResult = ReadXRowsXFields(xTable, xFields, xWhere, xOrderBy, MaxReadCount, xCount, xMaskArray, 100, ix, False, 0, 0)
        If Not rgResult Then
            rgError = True
            GoTo Split_OnlineCmd_DS_Err
        End If
        For c = 1 To ix
            ' Sends one DS command per device. In indexed transponder mode the command also
            ' carries IndexNr + 1; otherwise the index argument is 0.
            DeviceNr = valI(xMaskArray(c, 1))
            If PRO_TRSMODE_INDIZIERT Then
                Send_OnlineCmd("DS", DeviceNr, IndexNr + 1, trspTypSNr, False, 0, False)
            Else
                Send_OnlineCmd("DS", DeviceNr, 0, trspTypSNr, False, 0, False)
            End If
        Next

Split_OnlineCmd_DS_Err:
        '
        xMaskArray = Nothing
        '
    End Sub
    '
    '========================================================================================
    '========================================================================================
    '
    Public Function Delete_Stamm(ByVal xKey As String, ByVal abfragen As Boolean, ByVal DoCommit As Boolean, ByRef DeleteDone As Boolean) As Boolean
        '
        '----------------------------------------------------------------------------------------
        '   DeleteDone = True, wenn der Stamm gelöscht wurde.
        '----------------------------------------------------------------------------------------
        '
        Dim c As Boolean
        ' Deletes one master record and its dependent rows. The function returns True when it
        ' completed without a database failure, even if it deleted nothing (for example, when
        ' rights are missing in non-interactive mode). DeleteDone is the only signal that a
        ' deletion really happened. A database failure jumps to the end and leaves the result
        ' False without any rollback here, so the caller must roll back. With DoCommit False, the
        ' caller must also commit.
        Dim triggerActive As Boolean
        Dim xCallerIsMndtSel As Boolean
        Dim rgError As Boolean
        Dim rgError2 As Boolean
        Dim xError2 As Boolean
        Dim willDelBL As Boolean    'true, wenn BlackListEintrag später wird gelöscht
        Dim Status As MsgBoxResult
        Dim doHh As Boolean
        Dim ix As Integer
        Dim rgResult As Boolean
        Dim xMsg As String
        Dim xMsg2 As String
        Dim FixText As String
        Dim xOnlineStr As String
        Dim StammNr As Integer
        Dim xCount As Integer
        Dim MaxReadCount As Integer
        Dim xWhere As String
        Dim xWhereM As String
        Dim xWhereMndt As String
        Dim xWhereMndt2 As String
        Dim where4Sqls As String
        Dim xWhereMndtNr As String
        Dim xWhereDev As String
        Dim xWhereMDev As String
        Dim xDeviceList As String = ""
        Dim xTable As String
        Dim xFields As String
        Dim xOrderBy As String
        Dim xMaskArray(,) As String
        Dim xName As String
        Dim xVorname As String
        Dim xSTBeschreibung As String
        Dim xTransponderTyp As String
        Dim xTransponderSNr As String
        Dim xKartenNr As String
        Dim xMandantNr As Integer
        Dim xMndtNr As Integer
        Dim xStammTyp As String
        Dim xST_S2 As Integer
        Dim xST_T1 As String
        Dim xST_T2 As String
        Dim xStammTypNrX As Integer
        Dim xKartenKey As String
        Dim xOtherCallerSNr As String
        Dim xJournalAusd As String
        Dim SQL_Statement As String
        '
        DeleteDone = False
        ' Parses the characters from the sixth position onward as the record number, so the first
        ' five characters of the key are ignored here.
        StammNr = valI(Mid$(xKey, 6))
        xTable = "quadalin.VStamms"
        MaxReadCount = 1
        xCount = 11
        ' Sizes the array as one row with eleven columns, one per name in xFields. Column
        ' positions below follow the order of that field list.
        ReDim xMaskArray(MaxReadCount, xCount)
        xFields = "Name,Vorname,ST_Beschreibung,TransponderTyp,TransponderSNr,KartenNr,MandantNr,StammTyp,ST_S2,ST_T1,ST_T2"
        where4Sqls = WhereStammNr(StammNr)
        xOrderBy = ""
        rgResult = ReadXRowsXFields(xTable, xFields, where4Sqls, xOrderBy, xCount, MaxReadCount, xMaskArray, 100, ix, rgError, 0, 0)
        If Not rgResult Then
            xMaskArray = Nothing
            GoTo Delete_Stamm_Err
        End If
        ' The read worked but found no row, so a debug notice is shown and the function returns
        ' False.
        If ix = 0 Then
            MsgBoxDbg(using1S(LG(136), where4Sqls), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "")
            xMaskArray = Nothing
            GoTo Delete_Stamm_Err
        End If
        xName = xMaskArray(1, 1)
        xVorname = xMaskArray(1, 2)
        xSTBeschreibung = xMaskArray(1, 3)
        xTransponderTyp = xMaskArray(1, 4)
        xTransponderSNr = xMaskArray(1, 5)
        xKartenNr = xMaskArray(1, 6)
        xMandantNr = valI(xMaskArray(1, 7))
        xStammTyp = xMaskArray(1, 8)
        xST_S2 = valI(xMaskArray(1, 9))
        ' The column index used here must match the position of ST_T1 in the field list.
        xST_T1 = xMaskArray(1, N_TTYP_BUTLER)
        xST_T2 = xMaskArray(1, 11)
        FixText = xTransponderTyp & xTransponderSNr
        ' An empty ST_S2 becomes -2, the same "undetermined" value that Get_StammIndexNr returns.
        ' This keeps it apart from -1, which the blacklist test below checks for.
        If xMaskArray(1, 9) = "" Then xST_S2 = -2
        ' In intelligent transponder mode, a record that has the HITAG S transponder type, ST_S2 =
        ' -1, a future date in ST_T2, and no existing blacklist entry must be blacklisted on
        ' deletion. Status is preset to Yes so the journal text shows the default choice when no
        ' dialog changes it.
        If PRO_TRSMODE_INTELLIGENT Then
            If xTransponderTyp = TTYP_HITAG_S Then
                If xST_S2 = -1 Then
                    If xST_T2 <> "" Then
                        willDelBL = Get_StammBlacklisted(FixText, xError2)
                        If xError2 Then GoTo Delete_Stamm_Err
                        '
                        If DateTimeDBIsFutureDate(xST_T2) Then
                            If Not willDelBL Then
                                Status = MsgBoxResult.Yes
                                triggerActive = True
                                doHh = True
                            End If
                        End If
                    End If
                End If
            End If
        End If
        xMaskArray = Nothing
        xMsg2 = NameVorname(xName, xVorname)
        xKartenKey = KartenName(StammNr, xKartenNr, xMsg2)
        ' The online string combines transponder type, serial number and at most 20 characters of
        ' the name. It is what the DS command and Create_Hh_DeviceInfo receive.
        xOnlineStr = FixText & StringMaxChars(xMsg2, 20)
        '
        xStammTypNrX = valI(xStammTyp)
        If abfragen Then
            ' Interactive mode lets Check_Access handle missing rights. Non-interactive mode tests
            ' bit 8 of the rights entry directly and, if the bit is missing, returns True without
            ' deleting, so a batch caller skips this record and goes on.
            c = Check_Access((N_TTYP_BUTLER + xStammTypNrX), 8)
        Else
            c = ((ZUGRIFFSRECHT(N_TTYP_BUTLER + xStammTypNrX) And 8) > 0)
            If Not c Then Delete_Stamm = True
        End If
        If Not c Then
            GoTo Delete_Stamm_Err
        End If
        '
        xWhereM = where4Sqls
        xWhereMndt2 = where4Sqls
        xWhereMndt = where4Sqls
        xMndtNr = xMandantNr
        ' A record with MandantNr 0 while a mandant is selected is not owned by that mandant.
        ' Outside the dealer version it cannot be deleted here: the interactive path shows an info
        ' message and returns False, while the silent path returns True with nothing deleted.
        If xMandantNr = 0 AndAlso mandant.MandantSel Then
            If Not HAENDLER_VERSION Then
                If abfragen Then
                    xMsg = using1S(LG(850), AddHk(xKartenKey))
                    MandantStammErrInfo(xStammTyp, CStr(StammNr), xMsg, xError2)
                    GoTo Delete_Stamm_Err
                End If
                Delete_Stamm = True
                GoTo Delete_Stamm_Err
            End If
            xCallerIsMndtSel = True
            ' In the dealer version the deletion is limited to the selected mandant. The rights
            ' and handheld deletes apply only to devices in Devices or VMandantenDevice for that
            ' mandant, and the residence and temporary-rights deletes apply only to its own
            ' Devices. At the end, the MandantenStamm row is deleted instead of the Stamms row.
            ' Blacklisting is turned off on this path.
            xMndtNr = mandant.MandantNr
            xWhereMndtNr = " MandantNr=" & CStr(xMndtNr)
            xWhereDev = "DeviceNr in (select DeviceNr from quadalin.Devices where" & xWhereMndtNr & ")"
            xWhereMDev = "DeviceNr in (select DeviceNr from quadalin.VMandantenDevice where" & xWhereMndtNr & ")"
            xWhereM = where4Sqls & " and " & xWhereDev
            xDeviceList = xWhereDev & " or " & xWhereMDev
            xWhereMndt2 = where4Sqls & " and (" & xDeviceList & ")"
            xWhereMndt = where4Sqls & " and " & xWhereMndtNr
            triggerActive = False
            doHh = False
        End If
        '
        If abfragen Then
            xMsg2 = Format2(xKartenKey, RemoveShortCut(xSTBeschreibung))
            If xCallerIsMndtSel Then
                xMsg = using1S(LG(887), xMsg2)
                ' A count error ends the function with False before any deletion, and no
                ' confirmation is shown.
                ix = GetMndtAccessDeviceCnt(xMndtNr, xError2)
                If xError2 Then Exit Function
                If ix > 0 Then
                    xMsg = xMsg & vbNewLine & "(" & LG(889) & ")"
                End If
            Else
                xMsg = using1S(LG(543), xMsg2)
            End If
            ' Any answer other than Yes ends the function with False and nothing deleted.
            If MsgBox1(xMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then Exit Function
            If PRO_TRSMODE_INTELLIGENT And triggerActive Then
                xMsg = LG(1414) & vbNewLine
                xMsg = Format2(xMsg, LG(1415))
                ' This second dialog appears only when blacklisting is pending. Cancel aborts the
                ' deletion. No keeps the deletion but skips the blacklist entry, and because doHh
                ' stays set, the journal text later records the changed answer stored in Status.
                Status = MsgBox1(xMsg, MsgBoxStyle.Question Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.OkCancel, "")
                Select Case Status
                    Case MsgBoxResult.Cancel
                        Exit Function
                    Case MsgBoxResult.No
                        triggerActive = False
                End Select

            End If
        End If      '
        xKartenKey = KartenName20(StammNr, xKartenNr, NameVorname(xName, xVorname))
        '
        xTable = "quadalin.HandheldCmd"
        xWhere = using2S("DELETE FROM # #", xTable, xWhereMndt2)
        ' Dependent rows are deleted before the master row. The HandheldCmd and Gruppen_Zuordnung
        ' deletes come first, and each delete stops the sequence on failure.
        rgResult = SQL_ExecDeleteStatement(TBL_HANDHELD_CMD, "", "", xWhere, 100, rgError2, "", -1, False)
        If Not rgResult Then GoTo Delete_Stamm_Err
        '
        xTable = "quadalin.Gruppen_Zuordnung"
        xWhere = using2S("DELETE FROM # #", xTable, xWhereMndt)
        xJournalAusd = xKartenKey
        rgResult = SQL_ExecDeleteStatement(TBL_GRUPPENZUORDNUNG, "", xJournalAusd, xWhere, 100100, rgError2, bediener, xMndtNr, False)
        If Not rgResult Then GoTo Delete_Stamm_Err
        '
        Create_Hh_DeviceInfo(StammNr, xOnlineStr, False)
        '
        If PRO_TRSMODE_INTELLIGENT And Not triggerActive Then
            ' The flag query has to run before the Device_Rechte rows are deleted, because
            ' otherwise it would find no devices. In intelligent mode without blacklisting, it
            ' leaves out rights on the listed device types where ST_S2 is set.
            SQL_Statement = using2S("select DeviceNr from # #", "quadalin.VDevice_Rechte", xWhereMndt2)
            SQL_Statement = SQL_Statement & using1S(" and (ST_S2 is null or not DeviceTyp in (#))", "'21','22','36','3F','41','49','4B','4D','4F'")
        Else
            SQL_Statement = using2S("select DeviceNr from # #", "quadalin.Device_Rechte", xWhereMndt2)
        End If
        ' Write_ProgFlag receives the select statement and uses it to find the devices whose
        ' rights are about to change.
        rgResult = Write_ProgFlag(0, SQL_Statement, False)
        If Not rgResult Then GoTo Delete_Stamm_Err
        '
        xTable = "quadalin.Device_Rechte"
        xWhere = using2S("DELETE FROM # #", xTable, xWhereMndt2)
        xJournalAusd = xKartenKey & " " & LG(286)
        rgResult = SQL_ExecDeleteStatement(TBL_ZUTRITTSRECHT, "", xJournalAusd, xWhere, 100100, rgError2, bediener, xMndtNr, False)
        If Not rgResult Then GoTo Delete_Stamm_Err
        '
        ' Aufenthaltszeiten StammNr löschen ------------------------------------------------------
        xTable = "quadalin.Aufenthalt"
        ' Residence and temporary-rights rows use xWhereM. In mandant mode, xWhereM covers only
        ' devices in quadalin.Devices for that mandant, not those listed only in VMandantenDevice.
        xWhere = using2S("DELETE FROM # #", xTable, xWhereM)
        rgResult = SQL_ExecDeleteStatement(TBL_AUFENTHALT, "", "", xWhere, 100, rgError2, "", -1, False)
        If Not rgResult Then GoTo Delete_Stamm_Err
        ' Temporäre Zutritssystem-Rechte für Device löschen ------------------------------------------------------
        xTable = "quadalin.Device_TempRechte"
        xWhere = using2S("DELETE FROM # #", xTable, xWhereM)
        rgResult = SQL_ExecDeleteStatement(xTable, "", "", xWhere, 100, rgError2, "", -1, False)
        If Not rgResult Then GoTo Delete_Stamm_Err
        ' Stammsätze löschen ------------------------------------------------------
        If Not xCallerIsMndtSel Then
            ' Picture data, history and the blacklist entry are written or removed only when the
            ' whole record goes away, and never in mandant mode.
            xTable = "quadalin.Stamm_PicData"
            xWhere = using2S("DELETE FROM # #", xTable, where4Sqls)
            xJournalAusd = xKartenKey
            rgResult = SQL_ExecDeleteStatement(TBL_BILDDATEN, "", xJournalAusd, xWhere, 100100, rgError2, bediener, xMndtNr, False)
            If Not rgResult Then GoTo Delete_Stamm_Err
            ' History and blacklist entries are written only for records with a defined
            ' transponder type.
            If xTransponderTyp <> TTYP_UNDEFINIERT Then
                xOtherCallerSNr = xTransponderTyp & "." & xTransponderSNr & " " & AddHdLR(CheckSql(LG(1422), True))
                xMsg2 = "(" & StringMaxChars(NameVorname(xName, xVorname), 38) & ")"
                rgResult = Write_StammHistory(FixText, "", xOtherCallerSNr, xMsg2, 0, xStammTyp, 0, bediener, xMandantNr, False)
                If Not rgResult Then GoTo Delete_Stamm_Err
                If triggerActive Then
                    rgResult = Write_StammBlacklisted(FixText, xST_S2, 0, NameVorname(xName, xVorname), xST_T1, xST_T2, False, willDelBL, bediener, xMandantNr, False)
                    If Not rgResult Then GoTo Delete_Stamm_Err
                End If
            End If
            xTable = "quadalin.Stamms"
        Else
            xTable = "quadalin.MandantenStamm"
        End If
        ' Deletes the main row. xWhereMndt adds the MandantNr condition only in mandant mode,
        ' where it removes the mandant's link row and leaves the Stamms row in place.
        xWhere = using2S("DELETE FROM # #", xTable, xWhereMndt)
        xJournalAusd = xKartenKey
        rgResult = SQL_ExecDeleteStatement(TBL_STAMMSATZ, "", xJournalAusd, xWhere, 100, rgError2, bediener, xMndtNr, False)
        If Not rgResult Then GoTo Delete_Stamm_Err
        ' Sends DS only when the online string does not begin with the undefined transponder type.
        ' In mandant mode the command goes only to that mandant's devices; otherwise device 0 is
        ' passed as the single target.
        If Mid$(xOnlineStr, 1, 2) <> TTYP_UNDEFINIERT Then
            If xCallerIsMndtSel Then
                Split_OnlineCmd_DS(xOnlineStr, xDeviceList, xST_S2)
            Else
                If PRO_TRSMODE_INDIZIERT Then
                    Send_OnlineCmd("DS", 0, xST_S2 + 1, xOnlineStr, False, 0, False)
                Else
                    Send_OnlineCmd("DS", 0, 0, xOnlineStr, False, 0, False)
                End If
            End If
        End If


        ' Journals the blacklist outcome whenever blacklisting was offered. The text depends on
        ' the Status value left by the preset or by the dialog, and it adds a note if an existing
        ' blacklist entry will be removed.
        If doHh Then
            If Status = MsgBoxResult.Yes Then
                xMsg2 = using1S(LG(1419), LG(70))
            Else
                xMsg2 = using1S(LG(1419), LG(1420))
            End If
            If willDelBL Then
                xMsg2 = Format2(xMsg2, LG(1421) & "!")
            End If
            xJournalAusd = KartenName20(StammNr, xKartenNr, NameVorname(xName, xVorname)) & " : "
            xJournalAusd = AddByComma(xJournalAusd, xMsg2)
            rgResult = Write_Journal("O", TBL_STAMMSATZ, "", xJournalAusd, bediener, xMandantNr, False)
            If Not rgResult Then GoTo Delete_Stamm_Err
        End If
        If DoCommit Then
            ' A failed commit is rolled back at once and the function returns False, with
            ' DeleteDone still False.
            If Not Commit() Then
                Rollback()
                Exit Function
            End If
        End If
        DeleteDone = True
        Delete_Stamm = True
        '
Delete_Stamm_Err:
        '
    End Function
    '
    '========================================================================================
    '========================================================================================
    '
    Private Sub Delete_Stamms_lv(ByVal lv1 As skctrl4.ctrl_lv, ByVal lv2 As skctrl4.ctrl_lv)
        '
        '----------------------------------------------------------------------------------------
        ' löscht alle selektierten Stammsätze in lv2
        '----------------------------------------------------------------------------------------
        '
        Dim rgError As Boolean
        ' Deletes the selected records from lv2 and keeps lv1 and its tree in step with the
        ' database. A single selection uses the interactive Delete_Stamm, which commits itself.
        ' Several selections get one confirmation, then silent deletes without commit, followed by
        ' one commit at the end.
        Dim rgError2 As Boolean                     'Delete_Stamm
        Dim rgResult As Boolean
        Dim nokDone As Boolean
        Dim sc As Integer
        Dim i As Integer
        Dim Title As String
        Dim Msg As String
        Dim lvi As ListViewItem
        Dim xTbKey As String
        Dim xCtr As Integer
        Dim xKey As String = ""                        'KeySelected
        '
        If SelectedKey = "" Then
            ' An empty SelectedKey means nothing is marked, so the routine only beeps and exits.
            BeepZ()
            Exit Sub
        End If
        If SelectedKey = "multiselect" Then
            With lv2
                ' In multiselect mode sc takes the count of selected items in lv2. The key used
                ' for a single deletion comes from this loop.
                sc = .SelectCount
                For i = 0 To sc - 1
                    xKey = .SelectedItems(i).Name
                Next
            End With
        Else
            sc = 1
            xKey = SelectedKey
        End If
        Select Case sc
            Case 0
                BeepZ()
                Exit Sub
            Case 1
                ' The tree/list key is resolved before deletion, because afterwards the record can
                ' no longer be looked up. A lookup error exits without deleting.
                xTbKey = TVLV_FCT.tvlvStammKey(xKey, rgError)
                If rgError Then Exit Sub
                rgResult = Delete_Stamm(xKey, True, True, rgError2)
                ' On failure Delete_Stamm does no rollback itself, so the rollback happens here.
                If Not rgResult Then
                    Rollback()
                    GoTo Delete_Stamms_lv_OK
                End If
                ' rgError2 receives DeleteDone. A declined or unauthorised deletion leaves both
                ' lists unchanged.
                If Not rgError2 Then GoTo Delete_Stamms_lv_OK
                If lv1.ItemExists(xTbKey) Then
                    els4F.Remove_lv1tv1(xTbKey)
                End If
                If lv2.ItemExists(xKey) Then
                    lv2.ListItems.RemoveAt(lv2.SelectedItem.Index)
                End If
                nokDone = True
            Case Else
                Title = els4F.lblTitle.Text
                Msg = using1S(LG(544), Title)
                If PRO_TRSMODE_INTELLIGENT Then
                    Msg = Format2(Msg & vbNewLine, LG(1416))
                End If
                If MsgBox1(Msg, MsgBoxStyle.Question Or MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Ok Then Exit Sub
                With lv2
                    Do
                        ' Resetting the counter makes each pass search from the first item again.
                        ' The loop still moves forward because each handled item is either removed
                        ' from the list or deselected, so it is not found again.
                        xCtr = 0
                        lvi = .Get_NextSelected(xCtr)
                        If lvi Is Nothing Then Exit Do
                        xKey = lvi.Name
                        xTbKey = TVLV_FCT.tvlvStammKey(xKey, rgError)
                        If rgError Then Exit Sub
                        rgResult = Delete_Stamm(xKey, False, False, rgError2)
                        If Not rgResult Then
                            ' A failure rolls back the whole batch. If items had already been
                            ' removed from the lists, the lists are reloaded so the display
                            ' matches the restored data.
                            Rollback()
                            If nokDone Then
                                Get_Stamms_lv12(lv1, lv2, xUsedStammTypNr, True)  'Recover lv1 & lv2
                            End If
                            nokDone = False
                            Exit Do
                        End If
                        If rgError2 Then
                            If lv1.ItemExists(xTbKey) Then
                                els4F.Remove_lv1tv1(xTbKey)
                            End If
                            If lv2.ItemExists(xKey) Then
                                .ListItems.RemoveAt(lvi.Index)
                            End If
                            nokDone = True
                        Else
                            ' Records that were skipped (for example, because rights are missing)
                            ' are deselected, so Get_NextSelected does not return them again.
                            lvi.Selected = False
                        End If
                    Loop
                    If nokDone Then
                        ' A single commit covers every deletion in the batch. If the commit fails,
                        ' everything is rolled back and the lists are reloaded.
                        If Not Commit() Then
                            Rollback()
                            Get_Stamms_lv12(lv1, lv2, xUsedStammTypNr, True)  'Recover lv1 & lv2
                        End If
                    End If
                End With     ' lv2
        End Select

Delete_Stamms_lv_OK:
        ' The title and selection state are reset only when at least one record was removed.
        If nokDone Then
            els4F.lblTitle.Text = Last_EditTitle
            SelectedKey = ""         'nichts markiert
            cbVonBisInfo = ""        'ausmarkieren
        End If
        '
    End Sub
    '
    '==========================================================================================
    '==========================================================================================
    '
    Public Sub Edit_Stamm(ByVal StammNr As Integer, ByVal StammTyp As String, ByVal CallerIsProgDevice As Boolean)
        '
        '----------------------------------------------------------------------------------------
        '   ruft die Stammsatzverwaltung
        '----------------------------------------------------------------------------------------
        '
        stamm.StammNr = StammNr
        ' Loads the global stamm record with the number, type and caller flag, and marks the
        ' descriptive fields with "?" until the dialog reads the real values. The form's Tag
        ' "update" is set before the modal dialog opens.
        stamm.StammTyp.Value = StammTyp
        stamm.StammTypDesc = "?"
        stamm.TransponderSNr.Value = "?"
        stamm.TransponderTyp.Value = "?"
        stamm.TransponderTypDesc = "?"
        stamm.CallerIsProgDevice = CallerIsProgDevice

        ' Shows pointer 11 only if the current pointer is 0, and restores the previous pointer
        ' before the modal dialog opens.
        Dim oldMousePointer As Integer = ScreenMousePointer
        If oldMousePointer = 0 Then ScreenMousePointer = 11
        stammF.Tag = "update"
        ScreenMousePointer = oldMousePointer
        stammF.ShowDialog()
        DoEvents(False)
        '
    End Sub
    '
    '==========================================================================================
    '==========================================================================================
    '
    Public Function Read_BinData(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef dest As String, ByVal DataLen As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
        ' Reads one binary field into dest using a cursor sequence: PREPARE S3, DECLARE C3, OPEN
        ' C3, fetch, CLOSE, DROP. If any of the first three steps fails, the function returns
        ' False without running CLOSE or DROP. A failed fetch clears dest and returns
        ' IgnoreRetDone, so a return code the caller chose to ignore still counts as success.
        Dim Status As Boolean
        Dim sc As Integer
        Dim rgResult As Boolean
        Dim SQL_Statement As String

        ' Removes only the first "quadalin." match, ignoring case.
        If USE_FBSQL Then xtable = Replace(xtable, "quadalin.", "", 1, 1, CompareMethod.Text)
        ' xwhere is appended as given, so it must include its own "where" keyword.
        SQL_Statement = using2S("PREPARE S3 FROM SELECT # FROM #", xfield, xtable)
        If xwhere <> "" Then SQL_Statement = SQL_Statement & " " & xwhere
        rgResult = SendWsqlExec(SQL_Statement, sc, 3, IgnoreRetDone, "")
        If Not rgResult Then GoTo Read_BinData_Err
        rgResult = SendWsqlExec("DECLARE C3 CURSOR FOR S3", sc, 0, IgnoreRetDone, "")
        If Not rgResult Then GoTo Read_BinData_Err
        rgResult = SendWsqlExec("OPEN C3", sc, 0, IgnoreRetDone, SQL_Statement)
        If Not rgResult Then GoTo Read_BinData_Err
        rgResult = BinFetchSqlDb(dest, 3, DataLen, IgnoreRet, IgnoreRetDone)
        If rgResult Then
            Status = True
        Else        'Not rgResult
            dest = ""
            Status = IgnoreRetDone
        End If
        ' Close and drop run after every fetch, whether it succeeded or not, and their results do
        ' not change the returned status.
        rgResult = SendWsqlExec("CLOSE C3", sc, 0, IgnoreRetDone, "")
        rgResult = SendWsqlExec("DROP STATEMENT S3", sc, 0, IgnoreRetDone, "")
Read_BinData_Err:
        Read_BinData = Status
    End Function
    '
    '==========================================================================================
    '==========================================================================================
    '
    Public Function Get_Aufenthalt_lv1(ByVal StammNr As Integer, ByVal lv1 As skctrl4.ctrl_lv) As Boolean
        '
        '----------------------------------------------------------------------------------------
        '   füllt Listview lv1 mit dem Aufenthalt des Stamms
        '----------------------------------------------------------------------------------------
        '
        Dim lvi As ListViewItem = Nothing
        '
        If lv1.ListItems.Count > 0 Then lv1.Clear(False)
        ' Rights entry 26 must be exactly 15. Any other value adds a single notice row and still
        ' returns True.
        If ZUGRIFFSRECHT(26) <> 15 Then
            lvi = lv1.ListItems.Add(LG(546))    'Zugriffsrecht entzogen
            Get_Aufenthalt_lv1 = True
        Else
            Dim s3 As Integer = N_TTYP_BUTLER
            Dim xFieldCount As Integer = 1
            ' Only one row is read. s3 is passed as the field count, so it must cover every name
            ' in xFields, and the column indexes below follow that field order.
            Dim xMaskArray(xFieldCount, s3) As String
            '
            Dim xTable As String = "quadalin.Aufenthalt"
            Dim xFields As String = "Datum,DeviceNr,DeviceTyp,DeviceSerienNr,DV_Beschreibung,Name_Vorname,TransponderTyp,TransponderSNr,LeserNr,KartenNr"
            Dim xWhere As String = "where stammnr=" & CStr(StammNr)
            Dim xOrderBy As String = ""
            Dim iy As Integer
            Dim rgError As Boolean
            Dim rgResult As Boolean
            '
            rgResult = ReadXRowsXFields(xTable, xFields, xWhere, xOrderBy, s3, xFieldCount, xMaskArray, 100, iy, rgError, 0, 0)
            If Not rgResult Then
                xMaskArray = Nothing
                GoTo Get_Aufenthalt_lv1_Err
            End If
            If iy > 0 Then
                ' Shows the date converted from database format, then the device description,
                ' device number, reader number and name. A bracketed value is added to the name
                ' only when its column is not empty.
                lvi = lv1.ListItems.Add(DateTimeDbToGr(xMaskArray(1, 1)))
                lvi.SubItems.Add(xMaskArray(1, 5))
                lvi.SubItems.Add(xMaskArray(1, 2))
                lvi.SubItems.Add(xMaskArray(1, 9))
                If xMaskArray(1, N_TTYP_BUTLER) = "" Then
                    lvi.SubItems.Add(xMaskArray(1, 6))
                Else
                    lvi.SubItems.Add(xMaskArray(1, 6) & " [" & xMaskArray(1, N_TTYP_BUTLER) & "]")
                End If
            End If

            If lvi IsNot Nothing Then
                lvi = Nothing
            End If
            xMaskArray = Nothing
            Get_Aufenthalt_lv1 = True
        End If

Get_Aufenthalt_lv1_Err:
    End Function
    '
    '==========================================================================================
    '==========================================================================================
    '
    Public Function Get_Device_Rechte(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByRef ZeitzonenNr As Integer) As Boolean
        '
        '----------------------------------------------------------------------------------------
        ' liest Zutrittsrechte Device_Rechte
        '----------------------------------------------------------------------------------------
        '
        Dim Status As Boolean
        ' Reads the time zone of one record's right on one device. ZeitzonenNr stays -1 and the
        ' result is False when the read fails or no row exists, so callers can treat -1 as "no
        ' time zone".
        Dim i As Integer
        Dim xFieldCount As Integer = 1
        Dim xCount As Integer = 1
        Dim xMaskArray(xCount, xFieldCount) As String
        Dim rgResult As Boolean
        Dim rgError As Boolean
        Dim ix As Integer
        '
        ZeitzonenNr = -1        'Keine Zeitzone
        '
        Dim xTable As String = "quadalin.Device_Rechte"
        Dim xFields As String = "ZeitzonenNr"
        Dim xWhere As String = "where StammNr=" & CStr(StammNr) & " and DeviceNr=" & CStr(DeviceNr)
        Dim xOrderBy As String = ""
        '
        rgResult = ReadXRowsXFields(xTable, xFields, xWhere, xOrderBy, xFieldCount, xCount, xMaskArray, 100, ix, rgError, 0, 0)
        If Not rgResult Then
            xMaskArray = Nothing
            GoTo Get_Device_Rechte_Err
        End If
        If ix = 0 Then
            xMaskArray = Nothing
            GoTo Get_Device_Rechte_Err
        End If
        ' Only the first matching row is read, because the array holds a single row.
        ZeitzonenNr = valI(xMaskArray(1, 1))            'Zeitzone gefunden
        xMaskArray = Nothing
        '
        Get_Device_Rechte = True
        '
Get_Device_Rechte_Err:
    End Function
    '
    '==========================================================================================
    '==========================================================================================
    '
    Public Function Get_Device_Rechte_OEM(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByRef tMode As Integer, ByRef guVon As Double, ByRef guBis As Double, ByRef sBytesDevice As Integer, ByRef sBytesStamm As Integer) As Boolean
        '
        '----------------------------------------------------------------------------------------
        ' liest Zutrittsrechte VDevice_Rechte
        '----------------------------------------------------------------------------------------
        '
        Dim Status As Boolean
        ' Reads the rights of one record on one device from VDevice_Rechte. Before the read, the
        ' outputs are reset to -1 and zeros, so a missing row or a failed read leaves these
        ' defaults and returns False.
        Dim i As Integer
        Dim xFieldCount As Integer = 5
        Dim xCount As Integer = 1
        Dim xMaskArray(xCount, xFieldCount) As String
        Dim rgResult As Boolean
        Dim rgError As Boolean
        Dim ix As Integer
        '
        tMode = -1
        guVon = 0
        guBis = 0
        sBytesDevice = 0
        sBytesStamm = 0
        '
        Dim xTable As String = "quadalin.VDevice_Rechte"
        Dim xFields As String = "ST_S1,Gueltig_von,Gueltig_bis,sBytes,ST_I1"
        Dim xWhere As String = "where StammNr=" & CStr(StammNr) & " and DeviceNr=" & CStr(DeviceNr)
        Dim xOrderBy As String = ""
        '
        rgResult = ReadXRowsXFields(xTable, xFields, xWhere, xOrderBy, xFieldCount, xCount, xMaskArray, 100, ix, rgError, 0, 0)
        If Not rgResult Then
            xMaskArray = Nothing
            GoTo Get_Device_Rechte_OEM_Err
        End If
        If ix = 0 Then
            xMaskArray = Nothing
            GoTo Get_Device_Rechte_OEM_Err
        End If
        tMode = valI(xMaskArray(1, 1))                  'Transportmode gefunden
        ' The two validity dates are converted from database short date-time format to Double
        ' values.
        guVon = ShortDateTimeDbToDouble(xMaskArray(1, 2))
        guBis = ShortDateTimeDbToDouble(xMaskArray(1, 3))
        sBytesDevice = valHexStrI(xMaskArray(1, 4))     'von Hex nach Dez.
        ' ST_I1 is read as a decimal number, unlike sBytes in the previous line.
        sBytesStamm = valI(xMaskArray(1, 5))
        xMaskArray = Nothing
        '
        Get_Device_Rechte_OEM = True
        '
Get_Device_Rechte_OEM_Err:
    End Function
    '
    '========================================================================================
    '========================================================================================
    '
    Private Function Change_StammTyp(ByVal lv1 As skctrl4.ctrl_lv, ByVal lv2 As skctrl4.ctrl_lv, ByVal StammTypNrX As Integer, ByVal IsDropAction As Boolean) As Boolean

        '
        '----------------------------------------------------------------------------------------
        ' EK: lstItemStammNr()
        '----------------------------------------------------------------------------------------
        '
        Dim xCtr As Integer
        ' Changes the type of every listed record (lstItemStammNr 1 to lstItemCount) in one
        ' transaction. Each record's update is journalled with its own mandant. A failure in the
        ' update, the list insert or the history write rolls back all changes and returns False.
        ' Only a successful commit returns True, which also applies when the list is empty.
        Dim Status As Boolean
        Dim rgError As Boolean
        Dim rgError2 As Boolean
        Dim rgResult As Boolean
        Dim xPartMsg As String
        Dim xMsg As String
        Dim xStammTypNr As String
        Dim xMandantNr As Integer
        Dim xStammNr As Integer
        Dim xTable As String
        Dim SQL_Statement As String

        xStammTypNr = Str0(StammTypNrX, 2)
        xTable = "quadalin.Stamms"
        ' The journal text is built once and reused for every record.
        xPartMsg = LG(1006) & "=" & xFeld(StammTypNrX, 4)
        For xCtr = 1 To lstItemCount
            xStammNr = lstItemStammNr(xCtr)
            ' The mandant is looked up for each record so that each journal entry is assigned to
            ' its own mandant.
            xMandantNr = Get_Stamm_Mandant(xStammNr, rgError)
            If rgError Then GoTo Change_StammTyp_Err
            xMsg = "[" & LG(359) & ": " & CStr(xStammNr) & "] : " & xPartMsg
            SQL_Statement = "update " & xTable & " set StammTyp=" & AddHk(xStammTypNr) & ","
            SQL_Statement = SQL_Statement & "LetzteAenderung_am=now(*),"
            SQL_Statement = SQL_Statement & "LetzteAenderung_von=" & AddHk(bediener) & " "
            SQL_Statement = SQL_Statement & "where StammNr=" & CStr(xStammNr)
            rgResult = SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", xMsg, SQL_Statement, 0, rgError2, bediener, xMandantNr, False)
            If Not rgResult Then rgError = True : GoTo Change_StammTyp_Err
            '
            If Not IsDropAction Then
                ' For a drop action the list is not updated here; otherwise the changed record is
                ' inserted into lv1 and lv2.
                If Not Insert_Stamm_lv12(lv1, lv2, xStammNr) Then rgError = True : GoTo Change_StammTyp_Err
            End If
            If Not Write_StammHistory_X(xStammNr, bediener, False) Then
                rgError = True
                GoTo Change_StammTyp_Err
            End If
        Next
Change_StammTyp_Err:
        If rgError Then
            Rollback()
        Else
            If Not Commit() Then
                Rollback()
            Else       'ok
                Status = True
            End If
        End If
        Change_StammTyp = Status
    End Function
    '
    '==========================================================================================
    '==========================================================================================
    '
    Public Function Get_StammIndexNr(ByVal StammNr As Integer, ByRef DbError As Boolean) As Integer
        ' Returns ST_S2 as the record's index number, or -2 when the read fails or the field is
        ' empty. Delete_Stamm uses the same -2 for an empty ST_S2.
        Dim Status As String
        Dim whatX As String = "ST_S2"
        Dim whereX As String = WhereStammNr(StammNr)
        Status = Get_Field("quadalin.Stamms", whatX, whereX, DbError, False)
        If DbError Or Status = "" Then
            Return -2   'unbestimmt
        End If
        Return valI(Status)
    End Function
    '
    '==========================================================================================
    '==========================================================================================
    '
    Public Function Get_StammTyp(ByVal StammNr As Integer, ByRef DbError As Boolean) As String
        ' Returns the raw StammTyp string. On a database error the caller must check DbError,
        ' because the return value alone does not show the failure.
        Dim Status As String
        Dim whatX As String = "StammTyp"
        Dim whereX As String = WhereStammNr(StammNr)
        Status = Get_Field("quadalin.Stamms", whatX, whereX, DbError, False)
        Return Status
    End Function
End Module
