Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Imports skctrl4
Imports skwcomm4
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class userF
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Confirms the user dialog: it checks the name, description and password fields and packs the
	''' rights toolbars and checkboxes into a string with one letter per right. It then either
	''' updates the user row (when Tag is "update") or inserts a new one. Database account changes
	''' (connect or password, DBA grant or revoke, access grant) run between ConnectAsQuadalin and
	''' DisconnectQuadalin before the table row is written, and a failure inside that bracket
	''' disconnects before leaving the dialog open. cmdSetAll_Click opens or closes all enabled
	''' rights at once, the key handlers map F1 to help and Enter to Tab, and userF_Shown sets the
	''' unload mode that a successful OK later replaces with ulOk.
	''' </summary>
	Private Sub cmdOkX_Click()

        Dim NewUserPassword As Boolean       '9.6.99
		Dim UserNameChanged As Boolean       '2.10.05
		Dim DescriptionChanged As Boolean
		Dim BerechtigungChanged As Boolean
		Dim MandantChanged As Boolean        '20.4.07
		Dim MandantSelectChanged As Boolean  '22.12.07
        Dim ImportChanged As Boolean         '21.9.09 v.6.0
        Dim MandantZugeordnet As Boolean
        Dim WriteOldOtherData As Boolean
        Dim UserExists As Boolean
        Dim DoubleFound As Boolean
        Dim Mandanten_Version_UserRechte As String '22.10.09 v.6.01c
        Dim s, sRechte As String
        Dim i, z, z0 As Integer
        Dim tbUserRechte As ToolStrip     '22.10.09 v.6.01c
        Dim btn As ToolStripButton        '22.10.09 v.6.01c
        Dim sOK, sLog, sFields, sSql As String
		
		' Fields 1 to 4 are name, description, password and its repeat. The name is stored
		' upper-cased, so " anna " becomes "ANNA". The cleaned text is written back, so the later
		' comparisons and SQL use the trimmed values. An empty field puts focus on it and aborts
		' before the wait cursor is set.
		For z = 1 To 4 'Check Inheit
			s = txtEdit(z).Text
			If z = 1 Then
				s = UCase(Trim(s))
			ElseIf z = 2 Then 
				s = CheckSql(Trim(s), True)
			Else
				s = Trim(s)
			End If
			If s = "" Then 
				xSetFocus(txtEdit(z), False)
				BeepZ()
				Exit Sub
			End If
			txtEdit(z).Text = s
		Next z
		
		' The password and its confirmation must match exactly after trimming. In update mode both
		' hold six "%" characters unless the user typed a new password.
		If txtEdit(3).Text <> txtEdit(4).Text Then
			
			s = LG(394) & vbCrLf & CHECK_INPUT
            MsgBox1(s, MsgBoxStyle.Information, "")
			xSetFocus(txtEdit(4), False)
			Exit Sub
		End If
		
		' The comparison is made on the lower-cased name, so "SA" and "sa" are both rejected.
		Select Case LCase(txtEdit(1).Text)
			Case "sys", "dba", "public", "dbo", "quadalin", "elsline", "elsza", "sa", "sysdba", "domelsdba" 'Login without User
				
				s = using1S(LG(395), txtEdit(1).Text) & vbCrLf & CHECK_INPUT
                MsgBox1(s, MsgBoxStyle.Information, "")
				xSetFocus(txtEdit(1), False)
                Exit Sub
        End Select

        ' From here on, every early exit sets MousePointer back to 0. cmdSetAll_Click reads the
        ' value 11 as "busy" and refuses to run while it is set.
        MousePointer = 11 '4.12. VB2008 11

        Dim SecurityDb As Boolean

        ' SecurityDb is not assigned anywhere else in this method. It is only read later, to add
        ' the SECURITY.FDB hint to the "user exists" message.
        UserExists = Check_Username(txtEdit(1).Text, txtEdit(3).Text, SecurityDb)

        ' ImportChanged starts as True and stays True only while every right packed below has the
        ' full value 15. It ends up meaning "every right is fully open", which is the condition
        ' for offering the DBA grant.
        ImportChanged = True '22.10.09 v.6.01c
        sRechte = ar(4)
        For z = 0 To 9
            Select Case z
                Case 0 : tbUserRechte = tb0
                Case 1 : tbUserRechte = tb1
                Case 2 : tbUserRechte = tb2
                Case 3 : tbUserRechte = tb3
                Case 4 : tbUserRechte = tb4
                Case 5 : tbUserRechte = tb5
                Case 6 : tbUserRechte = tb6
                Case 7 : tbUserRechte = tb7
                Case 8 : tbUserRechte = tb8
                Case 9 : tbUserRechte = tb9
            End Select

            ' Toolbar items 0, 2, 3 and 4 give bits 1, 2, 4 and 8. Item 1 does not contribute a
            ' bit.
            i = 0

            btn = tbUserRechte.Items(0)
            If btn.Checked = True Then
                i = 1
            End If

            btn = tbUserRechte.Items(2)
            If btn.Checked = True Then
                i = i Or 2
            End If

            btn = tbUserRechte.Items(3)
            If btn.Checked = True Then
                i = i Or 4
            End If

            btn = tbUserRechte.Items(4)
            If btn.Checked = True Then
                i = i Or 8
            End If

            ' The Tag of each toolbar is the 1-based position of its letter in sRechte. For
            ' example, items 0 and 3 checked gives i = 1 Or 4 = 5, which writes Chr(69) "E". All
            ' four checked gives 15, "O", and none gives "@".
            Mid(sRechte, valI(tbUserRechte.Tag), 1) = Chr(64 + i)

            If ImportChanged Then
                ImportChanged = (i = 15)
            End If

        Next z

        ' Devices and the two other rights are all-or-nothing. A checked box writes "O" (15) and
        ' an unchecked one writes "@" (0) at the position given by its Tag.
        For z = 0 To 6 'Dev
            If chkDevice(z).CheckState = CheckState.Checked Then
                i = 15
            Else
                i = 0
            End If
            Mid(sRechte, valI(chkDevice(z).Tag), 1) = Chr(64 + i)

            If ImportChanged Then
                ImportChanged = (i = 15)
            End If
        Next z

        For z = 0 To 1 'Other Rechte
            If chkOther(z).CheckState = CheckState.Checked Then
                i = 15
            Else
                i = 0
            End If
            Mid(sRechte, valI(chkOther(z).Tag), 1) = Chr(64 + i)

            If ImportChanged Then
                ImportChanged = (i = 15)
            End If

        Next z

        ' ar(4) is the rights string as loaded. Any differing letter marks the rights as changed,
        ' and sRechte keeps all positions not touched above.
        BerechtigungChanged = (ar(4) <> sRechte)

        Mandanten_Version_UserRechte = ""
        If ELS_4.ShowMandant Then '10.7.14 v.6.1.3
         ' Both checks switch to the Mandant tab and exit. The first opens the combo's drop-down
         ' with Alt+Down so a selection can be made.
         If cbMandant.SelectedIndex = -1 Then
                BeepZ()
                TabX.SelectedTab = _TabX_TabMandant
                xSetFocus(cbMandant, True)
                SendKeys.SendWait("%{Down}")
                MousePointer = 0 '4.12. VB2008 11
                Exit Sub
            ElseIf lvMndtZuo.CheckCount = 0 Then
                BeepZ()
                TabX.SelectedTab = _TabX_TabMandant
                xSetFocus(lvMndtZuo, True)
                MousePointer = 0 '4.12. VB2008 11
                Exit Sub
            End If

            ' This flag alone decides that Write_UserOtherData_xx5 runs after the row is saved.
            MandantZugeordnet = True

            ' More than one checked mandant stores MandantNr 0. With exactly two combo entries the
            ' selected entry's ItemData is used. Otherwise the Tag of the single checked item is
            ' used.
            If lvMndtZuo.CheckCount > 1 Then
                z0 = 0
            ElseIf cbMandant.ListCount = 2 Then
                z0 = VB6.GetItemData(cbMandant, cbMandant.SelectedIndex)
            Else
                z0 = lvMndtZuo.CheckedItems(0).Tag
            End If

            MandantChanged = (z0 <> UserMandant) '20.4.07

            ' The all-open state also requires MandantNr 0 and a checked count equal to
            ' cbMandant.ListCount - 1. For example, with 5 combo entries all 4 list items must be
            ' checked.
            If ImportChanged Then
                If (z0 >= 1 OrElse lvMndtZuo.CheckCount <> cbMandant.ListCount - 1) Then
                    ImportChanged = False
                End If

            End If

            ' The selection string returned here is compared with MandantSelectX to detect a
            ' change in the mandant assignment.
            Mandanten_Version_UserRechte = Get_MandantSelect(ImportChanged)

            MandantSelectChanged = (Mandanten_Version_UserRechte <> MandantSelectX) '22.12.07

        Else

            ' Without the Mandant tab, the current mandant's number is stored. In a Mandanten
            ' version, a user who is not already DBA cannot reach the DBA prompt.
            z0 = mandant.MandantNr
            If MANDANTEN_VERSION AndAlso Not EditedUserIsDBA Then
                ImportChanged = False

            End If

        End If

        ' Me.Tag chooses the mode. "update" changes the row whose UserNr is in txtEdit(0), and any
        ' other value inserts a new row.
        s = Me.Tag
        If s = "update" Then
            UserNameChanged = Not (txtEdit(1).Text = ar(2))

            If UserNameChanged Then
                If UserExists Then
                    s = using1S(LG(396), txtEdit(1).Text)
                    If SecurityDb Then
                        s = s & " (SECURITY.FDB)"
                    End If
                    s = s & vbCrLf & CHECK_INPUT
                    MsgBox1(s, MsgBoxStyle.Information, "")
                    xSetFocus(txtEdit(1), False)
                    MousePointer = 0 '4.12. VB2008 11
                    Exit Sub
                Else
                    ' A rename done by a DBA without the Mandant tab, when MandantSelectX is set,
                    ' rewrites the old other data at the end via Write_UserOldOtherData_xx5.
                    If MANDANTEN_VERSION AndAlso Not ELS_4.ShowMandant AndAlso ELS_4.UserIsDBA AndAlso MandantSelectX <> "" Then
                        WriteOldOtherData = True
                    End If
                End If
            End If

            DescriptionChanged = Not (txtEdit(2).Text = ar(3))

            ' Six "%" characters in a password field mean "unchanged". Typing anything else in
            ' either field counts as a new password.
            NewUserPassword = Not (txtEdit(3).Text = StringS("%", 6))
            If NewUserPassword = False Then
                NewUserPassword = Not (txtEdit(4).Text = StringS("%", 6))
            End If
            ' A renamed account is granted connect afresh under its new name, which needs a
            ' password. Setting BerechtigungChanged makes Grant_Access run for the new name.
            If UserNameChanged Then
                If NewUserPassword = False Then
                    MsgBox1(LG(397), MsgBoxStyle.Information, "")
                    xSetFocus(txtEdit(3), False)
                    MousePointer = 0 '4.12. VB2008 11
                    Exit Sub
                Else
                    BerechtigungChanged = True 'Grant_Access Right
                End If
            End If

            ' When nothing differs from the loaded values, the dialog closes as if Esc had been
            ' pressed, with no database work.
            If Not (UserNameChanged Or DescriptionChanged Or NewUserPassword Or BerechtigungChanged Or MandantChanged Or MandantSelectChanged) Then
                MousePointer = 0 '4.12. VB2008 11
                cmdEsc_Click(cmdEsc, New System.EventArgs())
                Exit Sub
            Else
                If Not ConnectAsQuadalin() Then
                    DisconnectQuadalin()
                    MousePointer = 0 '4.12. VB2008 11
                    Exit Sub
                End If

                ' The old name in ar(2) loses its connect right before the new name is granted.
                If UserNameChanged Then
                    If Not Revoke_Connect(lblAction, ar(2)) Then
                        DisconnectQuadalin()
                        MousePointer = 0 '4.12. VB2008 11
                        Exit Sub
                    End If
                End If

                If NewUserPassword Then
                    ' On MS SQL an existing login only changes its password, and a rename creates
                    ' a new connect grant. On other databases Grant_Connect is called in both
                    ' cases.
                    If USE_MSSQL Then

                        If UserNameChanged Then
                            If Not Grant_Connect(lblAction, txtEdit(1).Text, txtEdit(3).Text) Then
                                DisconnectQuadalin()
                                MousePointer = 0 '4.12. VB2008 11
                                Exit Sub
                            End If
                        Else
                            If Not ChangePassword(lblAction, txtEdit(1).Text, txtEdit(3).Text) Then
                                DisconnectQuadalin()
                                MousePointer = 0 '4.12. VB2008 11
                                Exit Sub
                            End If
                        End If

                    Else
                        If Not Grant_Connect(lblAction, txtEdit(1).Text, txtEdit(3).Text) Then
                            DisconnectQuadalin()
                            MousePointer = 0 '4.12. VB2008 11
                            Exit Sub
                        End If
                    End If

                    ' A row whose ar(6) is "<import>" always gets its access rights rewritten when
                    ' a password is set.
                    If Not BerechtigungChanged Then
                        BerechtigungChanged = (ar(6) = "<import>")
                    End If

                    ' The DBA question appears only when a password was set, the operator is DBA,
                    ' all rights are open and the operator is not editing their own account. The
                    ' No button is the default.
                    If ELS_4.UserIsDBA And ImportChanged AndAlso Not UserIsEditedUser Then 'v.6.0
                        '21.9.09 v.6.0
                        s = LG(398) 'Berechtigung "DBA"? 
                        If MsgBox1(s, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then
                            'GrantDBA
                            If Not Grant_DBA(lblAction, txtEdit(1).Text) Then
                                DisconnectQuadalin()
                                MousePointer = 0 '4.12. VB2008 11
                                Exit Sub
                            End If
                            EditedUserIsDBA = True
                            ' A DBA is stored with all 60 rights set to "O" instead of the packed
                            ' string.
                            sRechte = StringS(UCase("o"), 60)
                            BerechtigungChanged = True 'neue Grant_Access Right mit "o" DBA	
                        Else

                            If EditedUserIsDBA Then
                                If Not Revoke_DBA(lblAction, txtEdit(1).Text) Then
                                    DisconnectQuadalin()
                                    MousePointer = 0 '4.12. VB2008 11
                                    Exit Sub
                                End If
                                EditedUserIsDBA = False
                                BerechtigungChanged = True
                            End If
                        End If
                    End If

                End If

                ' A DBA user whose rights are no longer all open loses DBA before the new access
                ' is granted. The check is skipped on a rename, where the new name starts with a
                ' fresh connect grant.
                If BerechtigungChanged Or MandantChanged Or MandantSelectChanged Then
                    If Not UserNameChanged Then
                        If ELS_4.UserIsDBA Then
                            If EditedUserIsDBA Then
                                If ImportChanged = False Then
                                    If Not Revoke_DBA(lblAction, txtEdit(1).Text) Then
                                        DisconnectQuadalin()
                                        MousePointer = 0 '4.12. VB2008 11
                                        Exit Sub
                                    End If
                                    EditedUserIsDBA = False
                                End If
                            End If
                        End If
                    End If
                    If Not Grant_Access() Then
                        DisconnectQuadalin()
                        MousePointer = 0 '4.12. VB2008 11
                        Exit Sub
                    End If
                End If

                DisconnectQuadalin()

                ' Without at least level 2 in ZUGRIFFSRECHT(3), the database grants above remain
                ' in place but the user table row, the other data and the OK result are skipped.
                If ZUGRIFFSRECHT(3) < 2 Then
                    MousePointer = 0 '4.12. VB2008 8
                    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel ' ends the dialog as Hide did on Windows; under Mono a hidden dialog left the main window disabled
                    Exit Sub
                End If

                ' Only the changed columns go into the SET list. sLog collects a readable "old ->
                ' new" summary for the log entry.
                s = using1S("update # ", xtable)
                sFields = ""
                sLog = Format2(txtEdit(0).Text, ar(2)) & " : "
                If UserNameChanged Then
                    ' Single quotes in the name are doubled so that O'Brien becomes 'O''Brien'
                    ' inside the SQL literal.
                    sFields = sFields & using1S("user_name='#',", Replace(txtEdit(1).Text, "'", "''"))
                    sLog = AddByComma(sLog, using2S("# -> #", ar(2), txtEdit(1).Text))
                End If
                If DescriptionChanged Then
                    sFields = sFields & using1S("beschreibung='#',", txtEdit(2).Text)
                    sLog = AddByComma(sLog, using2S("# -> #", ar(3), txtEdit(2).Text))
                End If

                If NewUserPassword Then
                    sLog = AddByComma(sLog, LG(4))
                End If
                If BerechtigungChanged Then
                    sFields = sFields & using1S("zugriffsrechte='#',", sRechte)
                    sLog = AddByComma(sLog, LG(399))
                End If

                If MandantChanged Then
                    sFields = sFields & using1I("MandantNr=#,", z0)
                    sLog = AddByComma(sLog, using1I(LG(191), z0))
                End If

                ' The last column has no trailing comma. The change timestamp and the operator are
                ' always written, which also closes the comma chain of the optional columns above.
                sFields = sFields & "letzteaenderung_am=now(*),"
                sFields = sFields & using1S("letzteaenderung_von='#'", bediener)
                sOK = using2S("set # where UserNr=#", sFields, txtEdit(0).Text)

                sSql = s & sOK

                ' The first attempt passes -196 to SQL_ExecUpdateStatement. After a duplicate name
                ' has been deleted, the retry passes 0.
                i = -196 '9.6.99

                Do

                    ' On a rename, the other data is deleted again before each attempt, including
                    ' retries.
                    If UserNameChanged Then
                        Delete_UserOtherData_xx5()
                    End If

                    ' When DoubleFound comes back True, Delete_Username removes the conflicting
                    ' name in the operator's mandant and the loop repeats. A failed delete or a
                    ' failed execution ends the method with the dialog still open.
                    If Not SQL_ExecUpdateStatement(TBL_BEDIENER, "", sLog, sSql, i, DoubleFound, bediener, UserMandant, True) Then
                        MousePointer = 0 '4.12. VB2008 11
                        Exit Sub
                    End If

                    If Not DoubleFound Then
                        Exit Do
                    End If

                    If Not Delete_Username(txtEdit(1).Text, bediener, UserMandant) Then
                        MousePointer = 0 '4.12. VB2008 11
                        Exit Sub
                    End If

                    i = 0 '9.6.99
                Loop
            End If

        Else
            ' New users: the name must not exist yet. The connect grant with the password is
            ' always required before the access grant.
            If UserExists Then
                s = using1S(LG(396), txtEdit(1).Text)
                If SecurityDb Then
                    s = s & " (SECURITY.FDB)"
                End If
                s = s & vbCrLf & CHECK_INPUT
                MsgBox1(s, MsgBoxStyle.Information, "")
                xSetFocus(txtEdit(1), False)
                MousePointer = 0 '4.12. VB2008 11
                Exit Sub
            End If
            If Not ConnectAsQuadalin() Then
                DisconnectQuadalin()
                MousePointer = 0 '4.12. VB2008 11
                Exit Sub
            End If

            If Not Grant_Connect(lblAction, txtEdit(1).Text, txtEdit(3).Text) Then
                DisconnectQuadalin()
                MousePointer = 0 '4.12. VB2008 11
                Exit Sub
            End If

            ' Unlike the update path, there is no check against editing one's own account, and
            ' answering No changes nothing.
            If ELS_4.UserIsDBA And ImportChanged Then

                s = LG(398) 'Berechtigung "DBA"? 
                If MsgBox1(s, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then
                    'GrantDBA
                    If Not Grant_DBA(lblAction, txtEdit(1).Text) Then
                        DisconnectQuadalin()
                        MousePointer = 0 '4.12. VB2008 11
                        Exit Sub
                    End If
                    EditedUserIsDBA = True

                End If
            End If

            If Not Grant_Access() Then    'giv new zugriffsrecht
                DisconnectQuadalin()
                MousePointer = 0 '4.12. VB2008 11
                Exit Sub
            End If

            DisconnectQuadalin()

            ' Only on Firebird is the stored rights string replaced by 60 "O" letters for a new
            ' DBA.
            If USE_FBSQL And EditedUserIsDBA Then
                sRechte = StringS(UCase("o"), 60)
            End If

            ' The values are positional: UserNr, user name, description, rights, timestamp,
            ' operator, MandantNr. Their order must match the column order of xtable.
            s = xxuser.UserNr & ",'"
            s = s & Replace(txtEdit(1).Text, "'", "''") & "','"
            s = s & txtEdit(2).Text & "','"
            s = s & sRechte & "',"

            s = s & "now(*),'" & bediener & "',"
            s = s & z0

            sSql = using2S("insert into # values(#)", xtable, s)

            ' The duplicate loop mirrors the update path, but it deletes the conflicting name in
            ' the target mandant z0 instead of UserMandant.
            i = -196 '9.6.99

            'Double checking =  Delete doubled Username in Mandant > 0
            sFields = Format2(txtEdit(1).Text, txtEdit(2).Text)

            Do

                If Not SQL_ExecInsertStatement(TBL_BEDIENER, "", sFields, sSql, i, DoubleFound, bediener, z0, True) Then
                    MousePointer = 0 '4.12. VB2008 11
                    Exit Sub
                End If

                If Not DoubleFound Then
                    Exit Do
                End If

                If Not Delete_Username(txtEdit(1).Text, bediener, z0) Then
                    MousePointer = 0 '4.12. VB2008 11
                    Exit Sub
                End If

                i = 0 '9.6.99
            Loop
        End If

        ' Other data is written only after the row was saved successfully. ImportChanged passes on
        ' whether every right and mandant was fully open.
        If MandantZugeordnet Then
            Write_UserOtherData_xx5(ImportChanged)
        ElseIf WriteOldOtherData Then
            Write_UserOldOtherData_xx5()
        End If

        MousePointer = 0 '4.12. VB2008 11

        ' ulOk marks a confirmed close. userF_Shown sets ulUser as the default for every other way
        ' of closing.
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    ''' <summary>
    ''' Sets every enabled right, device and other checkbox. A second pass clears them when the
    ''' first changed nothing.
    ''' </summary>
    Private Sub cmdSetAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSetAll.Click

        Dim i, j As Integer
        Dim k As Short
        Dim tbUserRechte As ToolStrip '28.10.09 +WinServer autom (de)select

        ' A wait cursor means cmdOkX_Click is running, so the click is refused with a beep.
        If MousePointer = 11 Then
            BeepZ()
            Exit Sub
        End If

        ' A disabled tab control means the rights cannot be edited. The message differs when the
        ' operator is editing their own account.
        If TabX.Enabled = False Then
            If UserIsEditedUser = True Then
                MsgBox1(LG(400), MsgBoxStyle.Information, "")
            Else
                MsgBox1(LG(401), MsgBoxStyle.Information, "")
            End If
            Exit Sub
        End If

        Dim btn As ToolStripButton
        ' Opens every right the administrator may grant; when all of them are open already, the
        ' second pass closes them all.
        Dim setOn As Boolean = True, changed As Boolean
        Do
        For k = 0 To 9
            Select Case k
                Case 0 : tbUserRechte = tb0
                Case 1 : tbUserRechte = tb1
                Case 2 : tbUserRechte = tb2
                Case 3 : tbUserRechte = tb3
                Case 4 : tbUserRechte = tb4
                Case 5 : tbUserRechte = tb5
                Case 6 : tbUserRechte = tb6
                Case 7 : tbUserRechte = tb7
                Case 8 : tbUserRechte = tb8
                Case 9 : tbUserRechte = tb9
            End Select
            ' j numbers the four bit buttons 1 to 4 (items 0, 2, 3, 4). An opened button shows
            ' image j and a closed one shows image 0.
            j = 0
            For i = 0 To 4
                If i <> 1 Then
                    j = j + 1
                    If tbUserRechte.Items(i).Enabled Then
                        btn = tbUserRechte.Items(i)
                        If btn.Checked <> setOn Then
                            CType(tbUserRechte.Items(i), ToolStripButton).Checked = setOn : changed = True
                            ' Disabled buttons keep their state and do not count as changed. "All
                            ' open" therefore refers only to the rights this operator may change.
                            tbUserRechte.Items(i).ImageIndex = If(setOn, j, 0)
                        End If
                    End If
                End If
            Next i
        Next k

        For k = 0 To 6
            If chkDevice(k).Enabled AndAlso chkDevice(k).Checked <> setOn Then chkDevice(k).Checked = setOn : changed = True
        Next k

        For k = 0 To 1
            If chkOther(k).Enabled AndAlso chkOther(k).Checked <> setOn Then chkOther(k).Checked = setOn : changed = True
        Next k
            ' changed is never reset, so the second pass always ends the loop through Not setOn.
            If changed OrElse Not setOn Then Exit Do
            setOn = False
        Loop

    End Sub

    ''' <summary>
    ''' Only an unmodified F1 opens help topic 4310. Shift, Ctrl or Alt combinations pass through.
    ''' </summary>
    Private Sub userF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.Shift Or e.Control Or e.Alt Then Exit Sub

        Select Case e.KeyCode

            Case Keys.F1
                els4F.ShowHelpContextID(4310)
        End Select


    End Sub

    ''' <summary>
    ''' Enter is compared by character code with ConsoleKey.Enter (13). It becomes a Tab keystroke
    ''' that moves focus to the next control, and Handled stops the form from treating it as a
    ''' default-button press.
    ''' </summary>
    Private Sub userF_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        Select Case Asc(e.KeyChar)
            Case ConsoleKey.Enter
                SendKeys.SendWait("{Tab}")
                e.Handled() = True
            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Initialization runs once the form is visible.
    ''' </summary>
    Private Sub userF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        InitializeForm()

        ' Closing the dialog any way other than a successful cmdOkX_Click leaves this mode in
        ' place.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser

    End Sub

End Class
