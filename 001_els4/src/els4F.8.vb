' Handles the main form's menu clicks: it builds a product information message, opens child forms,
' starts and stops line processes locally or through online commands, launches helper programs,
' runs an entry search that fills lv1 and lv2, and switches list view layouts. Most handlers share
' a busy guard: if MousePointer is not the default they beep and return, otherwise they show the
' hourglass, do their work and restore the default pointer. Modal dialogs are shown with
' ShowDialog, then DoEvents(False) runs, then the form is unloaded or disposed. The handlers read
' and change shared module-level state, such as lv2_Ok, lv2_Maximized and the *_loaded flags of
' the child forms.
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class els4F
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one multi-line text from LG labels and global settings, then shows it in a single
    ''' information box. The edition section and most of the list below it end each line with
    ''' vbCrLf.
    ''' </summary>
    Private Sub mHelp_Info1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mHelp_Info1.Click
        Dim entryTyp As String
        Dim msg As String

        msg = LG(60) & " : " & ANLAGEN_NR & vbCrLf
        ' The database version line is left out in demo mode. Space(20) widens the line.
        If Not DEMO_VERSION Then msg = msg & LG(61) & " : " & DB_VERSION & Space(20) & vbCrLf
        ' UCase("r") & 2 yields "R2", so a main version of 4 and a sub version of 1 reads "4.1
        ' R2".
        msg = msg & LG(62) & " : " & ELS4_MainVer & "." & ELS4_SubVer & " " & UCase("r") & 2

        ' Only the first edition flag that is true adds its suffix, so the order of these checks
        ' decides the result when several flags are set. If none is set, the version line is just
        ' ended with vbCrLf.
        If V10_VERSION Then
            msg = msg & " (ELS-V)" & vbCrLf
        ElseIf OEM_VERSION Then
            msg = msg & " (ELS-P)" & vbCrLf

        ElseIf BUT_VERSION Then
            msg = msg & " (DOM butler)" & vbCrLf

        ElseIf ACM_VERSION Then
            msg = msg & " (DOM AccessManager)" & vbCrLf


        ElseIf PRO_VERSION Then
            msg = msg & " (DOM Protector)" & vbCrLf

            ' In intelligent mode the entry type adds PRO_TRSCONFIG plus one and the two maxima in
            ' angle brackets. For example, maxima of 8 and 16 give "<8/16>".
            If PRO_TRSMODE_INDIZIERT Then
                entryTyp = AddHdLR(LG(1372))

            ElseIf PRO_TRSMODE_INTELLIGENT Then
                entryTyp = AddHdLR(LG(1373)) & " " & AddHdLR(PRO_TRSCONFIG + 1) & " " &
                    "<" & Get_MaxGroupIDs() & "/" & Get_MaxSingleIDs() & ">"
            Else
                entryTyp = "<" & LG(1371) & ">"
            End If

            msg = msg & LG(517) & " : " & entryTyp & vbCrLf

            ' This extra line appears only for a DBA user in indexed or intelligent mode, and only
            ' while Ctrl and Shift are held and CapsLock and ScrollLock are both on at click time.
            ' It joins ANLAGEN_NR formatted by str0 with width 6 and OBJECT_PWD formatted by hex0
            ' with width 8.
            If (PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT) And UserIsDBA Then
                With My.Computer.Keyboard
                    If .CtrlKeyDown And .ShiftKeyDown And .CapsLock And .ScrollLock Then
                        If PRO_TRSMODE_INDIZIERT Then
                            entryTyp = " <" & LG(1372) & ">"
                        Else
                            entryTyp = " <" & LG(1373) & ">"
                        End If
                        msg = msg & LG(1250) & entryTyp & " : " & str0(ANLAGEN_NR, 6) & "-" & hex0(OBJECT_PWD, 8) & vbCrLf
                    End If
                End With
            End If
        Else
            msg = msg & vbCrLf
        End If

        ' These two device lines do not depend on the edition branch above, so both can appear
        ' together.
        If XXX_BUT_DEVICES Then
            entryTyp = " [DOM butler]"
            msg = msg & LG(1250) & entryTyp & " : " & OBJECT_ID6 & vbCrLf
        End If


        If XXX_PTG_DEVICES Then
            entryTyp = " [Pentagon]"
            msg = msg & LG(1250) & entryTyp & " : " & PTG_CUSTOM_DATA & vbCrLf
        End If


        ' Twenty Chr(160) characters widen the customer line, as Space(20) does for the database
        ' line.
        msg = msg & LG(63) & " : " & KUNDEN_NAME & New String(Chr(160), 20) & vbCrLf
        msg = msg & LG(1008) & " : " & MAX_PERSON & vbCrLf
        msg = msg & LG(425) & " : " & MAX_USER & vbCrLf

        If MANDANTEN_VERSION Then msg = msg & LG(66) & " : " & MAX_MANDANT & vbCrLf
        ' This line has no trailing vbCrLf. Every optional line after it begins with vbCrLf
        ' instead, so the text never ends with an empty line.
        msg = msg & LG(67) & " : " & MAX_LESER

        If Not V10_VERSION Then

            Dim OnlineLine As String

            OnlineLine = ""

            If ELSLINE_ONLINE2 Then
                ' OPTIONEN And 1 tests the lowest bit, so an odd OPTIONEN shows "2" and an even
                ' one shows "-2-".
                If OPTIONEN And 1 Then
                    OnlineLine = "2"
                Else
                    OnlineLine = "-2-"
                End If
            ElseIf ELSDB_ONLINE1 Then
                OnlineLine = "1"
            End If
            If OnlineLine <> "" Then msg = msg & vbCrLf & LG(68) & " : " & OnlineLine
        End If

        If KOMGEH Then
            msg = msg & vbCrLf & LG(69) & " : " & LG(70)
            ' The external line is only checked when KOMGEH is set.
            If EXTERN_KOMGEH Then

                msg = msg & vbCrLf & LG(71) & " : " & LG(70)
            End If
        End If

        If AUSSENSTELLEN Then msg = msg & vbCrLf & LG(811) & " : " & LG(70)

        If SQLCLIENT Then msg = msg & vbCrLf & LG(810) & " : " & LG(70)

        If SQLSERVER Then msg = msg & vbCrLf & LG(1543) & " : " & LG(70)

        If HAENDLER_VERSION Then msg = msg & vbCrLf & LG(868) & " : " & LG(70)


        MsgBox1(msg, MsgBoxStyle.Information, AppTitle & " " & LG(72))

    End Sub

    ''' <summary>
    ''' Opens the license form as a view-only dialog: Tag is preset to "cancel", the Esc button is
    ''' hidden and OK is centred. With integer division, a form width of 400 and a button width of
    ''' 100 give Left = 200 - 50 = 150.
    ''' </summary>
    Private Sub mHelp_License_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mHelp_License.Click
        If MousePointer <> 0 Then
            BeepZ()

        Else
            MousePointer = VB6.MousePointerConstants.vbHourglass
            licenseF.Tag = "cancel"
            licenseF.cmdEsc.Visible = False
            licenseF.cmdOk.Left = licenseF.Width \ 2 - licenseF.cmdOk.Width \ 2

            licenseF.ShowDialog()
            DoEvents(False)

            ' The form is unloaded only after ShowDialog returns, so every opening starts from a
            ' freshly loaded form.
            licenseF.Unload()
            MousePointer = VB6.MousePointerConstants.vbDefault
        End If
    End Sub

    ''' <summary>
    ''' Any journal form already open is unloaded and then reopened. The form is shown modeless, so
    ''' the pointer returns to default as soon as Show returns.
    ''' </summary>
    Private Sub mJournal_Anzeigen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mJournal_Anzeigen.Click
        If MousePointer <> VB6.MousePointerConstants.vbDefault Then
            BeepZ()

        Else
            MousePointer = VB6.MousePointerConstants.vbHourglass
            If journalF_loaded Then
                journalF.Unload()
                ' The 100 ms pause lets the unload finish before the form is loaded again.
                pause(100)
            End If
            ' xLfdNr is reset to -1 before Show, so this assignment has to stay ahead of it.
            xLfdNr = -1
            journalF.Show()
            MousePointer = VB6.MousePointerConstants.vbDefault
        End If
    End Sub

    Private Sub mLine_Properties_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mLine_Properties.Click
        If MousePointer <> 0 Then
            BeepZ()

        Else
            If Check_Access(2, 4) Then

                MousePointer = 11
                Show_Els4Logo()
                lineF.Tag = "update"
                lineF.UsedLineNr = 1
                lineF.ShowDialog()
                DoEvents(False)
                lineF.Unload()
                MousePointer = 0
            End If
        End If
    End Sub


    ''' <summary>
    ''' Unlike most handlers this one has no busy guard. In multi-line mode it walks
    ''' LINE1.LineArray(1..xLineCount). A line whose status is nonzero only counts as running. A
    ''' line assigned to this PC, or to no PC, gets a minimized elbemex.exe started. A line assigned
    ''' to another PC is sent "RD". Any sysErr leaves the whole handler, which also skips the
    ''' refresh at the end.
    ''' </summary>
    Private Sub mLine_Start_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mLine_Start.Click
        Dim sysErr As Boolean
        Dim Param As String
        Dim line As Integer
        Dim LineModules As String
        Dim LineStat As Integer
        Dim LineRunning As Boolean

        If DO_DEBUGMODE Then Param = " /DEBUG" Else Param = ""

        If Not MultiLine Then
            StartProgramm(Me, AppDir & "elbemex.exe", Param, False)

        Else
            For line = 1 To LINE1.xLineCount
                ' Get_Field takes a table, a column and a where clause; here it reads which PC the
                ' line is assigned to.
                LineModules = Get_Field("quadalin.Lines", "PC_Name", "where LineNr=" & LINE1.LineArray(line), sysErr, False)
                If sysErr Then Exit Sub

                Get_LineStat(LINE1.LineArray(line), LineStat, sysErr, "x", "x")
                If sysErr Then Exit Sub

                If LineStat Then
                    LineRunning = True

                ElseIf StrEqual(LineModules, PC_NAME) Or LineModules = "" Then

                    ' LX_C1 is used as the program folder. If it is empty, AppDir is used;
                    ' otherwise Add_BS prepares it so the exe name can be appended.
                    LineModules = Get_Field("quadalin.Lines", "LX_C1", "where LineNr=" & LINE1.LineArray(line), sysErr, False)
                    If sysErr Then Exit Sub

                    If LineModules = "" Then
                        StartProgramm(Me, AppDir & "elbemex.exe", " /min" & Param, False)
                    Else
                        StartProgramm(Me, Add_BS(LineModules) & "elbemex.exe", " /min" & Param, False)
                    End If

                    ' Waits 800 ms after each start before the next line is handled.
                    pause(800)
                    LineRunning = True
                Else
                    ' The line number is passed negated, in the same form mLine_Stop uses for
                    ' per-line commands.
                    Send_OnlineCmd("RD", -LINE1.LineArray(line), 0, PC_NAME, True, 0, False)
                End If
            Next line

            ' A refresh happens only when a line was found running or was started and the line
            ' configuration view is showing. If lv1 already shows "tvlv-line" it is refreshed
            ' through the timer; otherwise the line configuration is reopened.
            If LineRunning Then
                If mConfigLineVisible Then
                    If lv1.lKey = "tvlv-line" Then
                        mView_Refresh_Click(mView_Refresh, New System.EventArgs)
                    Else
                        mConfig_Line_Click(mConfig_Line, New System.EventArgs)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub mLine_Stop_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mLine_Stop.Click
        Dim Lines As String
        Dim sysErr As Boolean
        Dim line As Integer
        Dim LineModule As String
        Dim OtherModules As Boolean

        If MousePointer <> VB6.MousePointerConstants.vbDefault Then
            BeepZ()

        Else
            MousePointer = VB6.MousePointerConstants.vbHourglass

            If Not MultiLine Then
                Lines = Get_Field("quadalin.OnlineCmd", "Kommando", "where Kommando='XX'", sysErr, False)

                If Not sysErr Then
                    If Lines <> "" Then
                        ' using1S puts "ELS4 LINE" into the # placeholder of LG(75).
                        Lines = using1S(LG(75), "ELS4 LINE")
                        MsgBox1(Lines, MsgBoxStyle.Information, "")
                    Else
                        Send_OnlineCmd("XX", 0, 0, "null", True, 0, False)
                    End If
                End If
            Else
                ' MaxI(count, 1) keeps the array at least two elements long even when xLineCount
                ' is 0. Only indexes 1 to xLineCount are used.
                Dim SendZZ(MaxI(LINE1.xLineCount, 1)) As Boolean

                For line = 1 To LINE1.xLineCount
                    LineModule = Get_Field("quadalin.Lines", "PC_Name", "where LineNr=" & LINE1.LineArray(line), sysErr, False)
                    ' On a read error the loop stops, and the Not sysErr check below then sends
                    ' nothing at all.
                    If sysErr Then Exit For

                    If LineModule <> "" Then
                        If LineModule <> PC_NAME Then
                            SendZZ(line) = True
                            OtherModules = True
                        End If
                    End If
                Next line

                If Not sysErr Then
                    If Not OtherModules Then
                        Send_OnlineCmd("XX", 0, 0, "null", True, 0, False)
                    Else
                        For line = 1 To LINE1.xLineCount
                            If SendZZ(line) Then
                                Send_OnlineCmd("ZZ", -LINE1.LineArray(line), 0, PC_NAME, True, 0, False)
                            Else
                                Send_OnlineCmd("XX", -LINE1.LineArray(line), 0, "null", True, 0, False)
                            End If
                        Next line
                    End If
                End If
            End If


            MousePointer = VB6.MousePointerConstants.vbDefault
        End If
    End Sub

    ''' <summary>
    ''' Registers the global atom only if it is not already present, storing the returned handle in
    ''' AtomAufenthalt, and then starts the helper with AppDir as its argument. If the atom already
    ''' exists, the stored handle is left unchanged. The three handlers that follow use the same
    ''' pattern with their own atom and handle.
    ''' </summary>
    Private Sub mStamm_Aufenthalt_Start_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mStamm_Aufenthalt_Start.Click
        atomXA = "QDPRX14873" & Chr(0)

        If GlobalFindAtom(atomXA) = 0 Then AtomAufenthalt = GlobalAddAtom(atomXA)

        StartProgramm(Me, "els4-aufenthalt.exe", " " & AppDir, False)
    End Sub

    Private Sub mStamm_KomGeh_Start_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mStamm_KomGeh_Start.Click
        atomXK = "DQRXP35881" & Chr(0)

        If GlobalFindAtom(atomXK) = 0 Then AtomKomGeh = GlobalAddAtom(atomXK)

        StartProgramm(Me, "els4-komgeh.exe", " " & AppDir, False)
    End Sub

    Private Sub mStamm_TempRechte_Start_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mStamm_TempRechte_Start.Click
        Dim params As String

        atomTR = "RPHWD59251" & Chr(0)

        If GlobalFindAtom(atomTR) = 0 Then AtomTempRechte = GlobalAddAtom(atomTR)

        ' using2S fills the # placeholders in order. An AppDir of "C:\x\" and a bediener of "op1"
        ' give " DIR=C:\x\;USER=op1", and ";MNDT=" plus the mandant number is appended next.
        params = " " & using2S("DIR=#;USER=#", AppDir, bediener)
        params = params & ";MNDT=" & mandant.MandantNr
        StartProgramm(Me, "els4-temprechte.exe", params, False)
    End Sub

    Private Sub mStamm_TrsProgCheck_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mStamm_TrsProgCheck.Click
        If MousePointer <> VB6.MousePointerConstants.vbDefault Then
            BeepZ()

        Else
            MousePointer = VB6.MousePointerConstants.vbHourglass
            ' A new dialog instance is created for each click and disposed after it closes.
            Dim dlg As trsprogcheckF = New trsprogcheckF()
            dlg.ShowDialog()
            DoEvents(False)
            dlg.Dispose()
            dlg = Nothing
            MousePointer = VB6.MousePointerConstants.vbDefault
        End If
    End Sub

    Private Sub mStamm_Blacklist_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mStamm_Blacklist.Click

        If MousePointer <> VB6.MousePointerConstants.vbDefault Then
            BeepZ()
            Exit Sub
        End If
        MousePointer = VB6.MousePointerConstants.vbHourglass

        ' The blacklist form is modeless. A second click only brings the open form to the front
        ' instead of loading it again.
        If blacklistF_loaded Then
            blacklistF.BringToFront()
        Else
            blacklistF.Show()
        End If

        MousePointer = VB6.MousePointerConstants.vbDefault
    End Sub


    Private Sub mDalbeVio_Alarm_Start_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mDalbeVio_Alarm_Start.Click
        atomAV = "TZPEX74863" & Chr(0)

        If GlobalFindAtom(atomAV) = 0 Then AtomAlarmView = GlobalAddAtom(atomAV)

        StartProgramm(Me, "els4-alarm.exe", " " & AppDir, False)
    End Sub

    Private Sub mDalbeVio_EvtExport_Start_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mDalbeVio_EvtExport_Start.Click
        atomEE = "SZTWV93621" & Chr(0)

        If GlobalFindAtom(atomEE) = 0 Then AtomEvtExport = GlobalAddAtom(atomEE)

        ' Unlike the other helpers, this one receives only the user and no directory.
        StartProgramm(Me, "evt4-export.exe", " USER=" & bediener, False)
    End Sub

    ''' <summary>
    ''' Does nothing while DisplayUserOnly is set. Otherwise the search dialog is shown repeatedly
    ''' until it returns something other than OK. Selecting several items ends the loop after lv1
    ''' and lv2 are filled. Selecting one item opens it for editing and then loops back to the
    ''' dialog.
    ''' </summary>
    Private Sub mStamm_Search_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mStamm_Search.Click
        If MousePointer <> VB6.MousePointerConstants.vbDefault Then
            BeepZ()

        ElseIf DisplayUserOnly Then
        Else
            MousePointer = VB6.MousePointerConstants.vbHourglass
            Dim dlg As System.Windows.Forms.DialogResult
            Dim StammstammItem As String
            Dim StammNr As String

            Dim s As Integer

            Dim commandstring As String
            Dim commandstring_Part As String
            Dim TotalSel_Index As Integer

            Dim tempdb_Table As String
            Dim sysErr As Boolean
            Dim Found_Special As Boolean
            Dim SqlString_part2 As String

            ' Tag is preset once, before the loop, not on each round.
            searchstammF.Tag = "cancel"
            commandstring = ""
            SqlString_part2 = ""

            Do
                dlg = searchstammF.ShowDialog()

                DoEvents(False)

                If dlg <> System.Windows.Forms.DialogResult.OK Then Exit Do

                With searchstammF  'mit: searchstammF
                    ' More than 32 selected numbers are passed through a temporary table. Up to 32
                    ' are passed as a comma-separated list.
                    If .lstFound.SelectedItems.Count > 1 Then

                        'If multiple Items Selected -->

                        Found_Special = (.lstFound.SelectedItems.Count > 32)

                        If Found_Special Then
                            'If multiple Items Selected -->

                            'in this case  --> use temp_db (3 steps)
                            'prepare commands
                            If USE_MSSQL Or USE_FBSQL Then
                                ' On this path, earlier work is committed first and then the
                                ' permanent table quadalin.TEMP_Stamms is emptied. The Rollback
                                ' after the loop then applies to the delete and inserts made after
                                ' this Commit.
                                Commit()

                                tempdb_Table = "quadalin.TEMP_Stamms"
                                commandstring = "delete from " & tempdb_Table

                                If Not SQL_ExecDeleteStatement(tempdb_Table, "", "", commandstring, 100, sysErr, "", -1, False) Then Exit Do

                            Else
                                'using_fbcs
                                tempdb_Table = "TEMP_Stamms"

                                ' Otherwise a local temporary table with a single primary-key
                                ' column, StammNr, is declared. If sysErr is reported, a Commit
                                ' follows, and the search stops if that Commit fails.
                                commandstring = using1S("declare local temporary table # (", tempdb_Table)
                                commandstring = commandstring & "StammNr INT,"
                                commandstring = commandstring & "PRIMARY KEY( StammNr ))"

                                If Not SQL_ExecSqlStatement(commandstring, -110, sysErr, False) Then Exit Do
                                If sysErr Then
                                    If Not Commit() Then Exit Do
                                End If
                            End If

                            ' SqlString_part2 becomes a subselect that stands in for the number
                            ' list. commandstring keeps the insert prefix, which each row
                            ' completes, for example "insert into TEMP_Stamms values (42)".
                            SqlString_part2 = using1S("select StammNr from #", tempdb_Table)
                            commandstring = using1S("insert into # values (", tempdb_Table)
                        End If

                        'insert in sql_statement

                        For s = 0 To .lstFound.Items.Count - 1
                            If .lstFound.GetSelected(s) Then
                                ' The item data string holds the number followed by a
                                ' two-character type code. For example, "4217" gives StammNr "42"
                                ' and type "17".
                                StammstammItem = CStr(VB6.Support.GetItemData(.lstFound, s))
                                StammNr = Microsoft.VisualBasic.Left(StammstammItem, Len(StammstammItem) - 2)

                                If Found_Special Then

                                    commandstring_Part = commandstring & StammNr & ")"

                                    ' Each number is inserted with its own statement. A failure
                                    ' stops the search, but the Rollback or Commit after the loop
                                    ' still runs.
                                    If Not SQL_ExecSqlStatement(commandstring_Part, 0, sysErr, False) Then Exit Do
                                Else
                                    ' Numbers 12, 15 and 20 build up to "12,15,20".
                                    If SqlString_part2 = "" Then
                                        SqlString_part2 = StammNr
                                    Else
                                        SqlString_part2 = SqlString_part2 & "," & StammNr
                                    End If
                                End If
                            End If
                        Next s

                        'show them in the Lists
                        Call Get_Selected_Stamms_lv12(lv1, lv2, .lstFound.SelectedItems.Count, SqlString_part2)
                        ' Get_Selected_Stamms_lv12 receives the count and either the list or the
                        ' subselect. If lv2 then has a selected item, it is re-selected and
                        ' clicked before lv12_Unselect runs. The multi-select path always ends the
                        ' loop.
                        If lv2.SelectedItem Is Nothing Then Exit Do
                        lv2.SelectedItem.Selected = True
                        lv2.DoClick(True)
                        lv12_Unselect(True)
                        Exit Do

                    Else

                        'If single Item Selected -->

                        TotalSel_Index = -1

                        ' Takes the first selected index. A count of 1 or 0 selected items reaches
                        ' this branch.
                        For s = 0 To .lstFound.Items.Count - 1
                            If .lstFound.GetSelected(s) Then
                                TotalSel_Index = s

                                Exit For
                            End If
                        Next s

                        If TotalSel_Index = -1 Then
                            'Should never happen
                            BeepZ()
                            Exit Do
                        End If

                        StammstammItem = CStr(VB6.Support.GetItemData(.lstFound, TotalSel_Index))
                        StammNr = Microsoft.VisualBasic.Left(StammstammItem, Len(StammstammItem) - 2)

                        ' AndAlso means lv2.SelectedItem is only checked when the fill call
                        ' returns True.
                        If Get_Selected_Stamms_lv12(lv1, lv2, .lstFound.SelectedItems.Count, StammNr) AndAlso lv2.SelectedItem IsNot Nothing Then
                            lv2.SelectedItem.Selected = True
                            lv2.DoClick(True)
                        End If

                        ' Opens the entry using its numeric value and its two-character type code.
                        Call Edit_Stamm(valI(StammNr), Microsoft.VisualBasic.Right(StammstammItem, 2), False)

                        'give form a chance to react
                        pause(100)
                        ' If stammF is no longer loaded after 100 ms, the search ends. Otherwise
                        ' stammF.Tag is passed on as the dialog's Tag for the next round.
                        If Not stammF_loaded Then Exit Do

                        'and show next Result
                        searchstammF.Tag = CStr(stammF.Tag)
                    End If
                End With
            Loop


            ' Found_Special keeps its value from the last round, and stays False if the first
            ' dialog was cancelled, so no cleanup runs in that case.
            If Found_Special Then
                'If multiple Items Selected -->

                'in this case  --> use temp_db (3 steps)
                If USE_MSSQL Or USE_FBSQL Then
                    ' The server path rolls back its changes to the permanent table, while the
                    ' local temporary table path commits instead.
                    Call Rollback()
                Else
                    'using_fbcs
                    Commit()
                End If

            End If

            MousePointer = VB6.MousePointerConstants.vbDefault
        End If
    End Sub

    ''' <summary>
    ''' The menu index picks a type. An index of -1 clears the type filter and selects the root node
    ''' "tvlv-trspndr". Any other index takes the type from xFeld(idx, 4) and selects the child key
    ''' built from idx by str0 with width 2. If that child node does not exist yet, the root is
    ''' selected first.
    ''' </summary>
    Private Sub mStamm_Typen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mStamm_Typen.Click
        Dim key As String
        Dim idx As Short = Me.mStamm_Typen.GetIndex(eventSender)

        If MousePointer <> VB6.MousePointerConstants.vbDefault Then
            BeepZ()

        Else
            MousePointer = VB6.MousePointerConstants.vbHourglass

            ' When lv2 shows selected entries, lv1.lKey is set to "tvlv_refresh" before the node
            ' selection below.
            If CStr(lv2.Tag) = "Key_SelStamms" Then
                lv1.lKey = "tvlv_refresh"
            End If

            xUsedStammTypNr = idx
            If idx = -1 Then
                STAMM1.xUsedStammTyp = ""
                Select_RootItem("tvlv-trspndr")
            Else
                STAMM1.xUsedStammTyp = xFeld(idx, 4)
                key = "tvlv-trspndr_" & str0(idx, 2)
                If Not tv1.NodeExists(key) Then
                    Call Select_RootItem("tvlv-trspndr")
                End If
                Select_RootItem("tvlv-trspndr_" & str0(idx, 2))
            End If

            MousePointer = VB6.MousePointerConstants.vbDefault
        End If
    End Sub

    ''' <summary>
    ''' Unchecks the menu item and toolbar button of the current view, then checks the new ones. The
    ''' view toolbar buttons start at item 15 in menu index order, so index 2 maps to toolbar item
    ''' 17.
    ''' </summary>
    Private Sub mView_ListMode_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mView_ListMode.Click
        Dim i As Integer
        Dim idx As Short = Me.mView_ListMode.GetIndex(eventSender)

        i = CToVb6LvView(lv1.View)
        mView_ListMode(i).Checked = False
        CType(tbToolBar.Items(15 + i), System.Windows.Forms.ToolStripButton).Checked = False

        lv1.View = CToVb8LvView(idx)
        mView_ListMode(idx).Checked = True
        CType(tbToolBar.Items(15 + idx), System.Windows.Forms.ToolStripButton).Checked = True
    End Sub


    ''' <summary>
    ''' Toggles lv2 and keeps the menu check, lv2.Visible and Panel2 of sc2 in step with lv2_Ok.
    ''' When lv2 is shown, the logo appears only while the tree root is selected. When lv2 is
    ''' hidden, the logo picture is hidden too.
    ''' </summary>
    Private Sub mView_lv2Visible_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mView_lv2Visible.Click

        lv2_Ok = Not lv2_Ok
        mView_lv2Visible.Checked = lv2_Ok
        lv2.Visible = lv2_Ok

        If lv2_Ok Then
            ShowLogo = tv1.SelectedNode.Name = "tvlv-root"
            If ShowLogo Then Show_Els4Logo()

        ElseIf picELS.Visible = True Then
            picELS.Visible = False
        End If
        sc2.Panel2Collapsed = Not lv2_Ok
        sb2.Items(1).Name = "C--1"
    End Sub

    ''' <summary>
    ''' Sets mEditIndex to 6 and starts Timer1 with a 10 ms interval, so the refresh work runs on a
    ''' later timer tick rather than inside this handler. mLine_Start also calls this handler
    ''' directly.
    ''' </summary>
    Private Sub mView_Refresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mView_Refresh.Click
        mEditIndex = 6

        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub


    ''' <summary>
    ''' While maximized, Panel1 is collapsed and lv2 is forced visible, and the lv2 visibility item
    ''' is disabled so it cannot hide lv2. Restoring shows Panel1 again and uses lv2_Ok for Panel2.
    ''' </summary>
    Private Sub mView_lv2Maximized_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mView_lv2Maximized.Click
        lv2_Maximized = Not lv2_Maximized
        mView_lv2Maximized.Checked = lv2_Maximized
        mView_lv2Visible.Enabled = Not lv2_Maximized
        picELS.Visible = False

        If lv2_Maximized Then
            ' Panel2 is expanded before Panel1 is collapsed, so at least one panel stays showing.
            sc2.Panel2Collapsed = False
            sc2.Panel1Collapsed = True

            If Not lv2.Visible Then lv2.Visible = True
        Else
            sc2.Panel1Collapsed = False
            sc2.Panel2Collapsed = Not lv2_Ok
        End If

        ShowLogo = tv1.SelectedNode.Name = "tvlv-root"
        If ShowLogo Then Show_Els4Logo()
        sb2.Items(1).Name = "C--1"
    End Sub

    ''' <summary>
    ''' The static al remembers across clicks whether the last opening used "Key_SelItems". When lv2
    ''' shows entries, the form is always reloaded in that mode. Otherwise it is reloaded only if
    ''' the previous opening was in selection mode.
    ''' </summary>
    Private Sub mZeitausw_Anzeigen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mZeitausw_Anzeigen.Click
        Static al As Boolean
        Dim selKey As String

        If MousePointer <> VB6.MousePointerConstants.vbDefault Then
            BeepZ()

        Else
            MousePointer = VB6.MousePointerConstants.vbHourglass
            selKey = CStr(lv2.Tag)

            If selKey = "Key_Stamms" OrElse selKey = "Key_SelStamms" Then
                If zeitauswF_loaded Then zeitauswF.Unload()
                zeitauswF.Tag = "Key_SelItems"
                al = True
            Else
                ' This nested single-line If unloads the form only when it is both loaded and was
                ' last opened in selection mode.
                If zeitauswF_loaded Then If al Then zeitauswF.Unload()
                zeitauswF.Tag = "Key_nothing"
                al = False
            End If

            ' A form that is loaded and visible is only activated. In every other case Show is
            ' called.
            If zeitauswF_loaded AndAlso zeitauswF.Visible Then
                zeitauswF.Activate()
            Else
                zeitauswF.Show()
            End If

            MousePointer = VB6.MousePointerConstants.vbDefault
        End If
    End Sub
End Class
