''' <summary>
''' Shows the transponder blacklist from table quadalin.Stamm_Blacklist in a list view, with print,
''' view-mode, find and refresh actions. Shown loads the data once through Get_Blacklist_Cards,
''' which adds the columns on its first call and fills one row per record while the status bar shows
''' a percentage. Refresh runs it again and reselects the row last clicked, whose key is kept in
''' tTypSNrX. Closing is steered by UnloadMode: a user close is cancelled and handed to a short
''' timer that calls Unload, which saves window size and state, then closes and disposes the form.
''' The shared flag ELS_4.blacklistF_loaded is set in Load and cleared in Disposed, and Load skips
''' its setup while the flag is set.
''' </summary>
Friend Class blacklistF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Index of the first view-mode toolbar button; adding a view mode 0 to 3 gives its button, so
    ''' Details (3) is toolbar item 7.
    ''' </summary>
    Const LISTVIEW_BUTTON As Short = 4

    'blacklistF ... Form für Transponder Blacklist bxx.frm
    '-----------------------------------------------
    Private WithEvents UnloadTimer As Timer = New Timer
    ''' <summary>
    ''' Find dialog used by the list view's find event; Unload passes it to
    ''' ELS4_FCT.UnloadNewFindLvF.
    ''' </summary>
    Private f1 As findlvF
    ''' <summary>
    ''' Tag of the last clicked row, set by lvBlackList_ClickX; a refresh reselects the row with
    ''' this tag and then empties it.
    ''' </summary>
    Private tTypSNrX As String
    ''' <summary>
    ''' ulUser makes FormClosing cancel the close and start the timer; ulUnload and ulLoading let a
    ''' close go through.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    ''' <summary>
    ''' Defers Unload by 40 ms through UnloadTimer, and does nothing while the cursor is not the
    ''' default one, so the form cannot close during a load or print.
    ''' </summary>
    Private Sub StartUnloadTimer()
        If MousePointer Then Return
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
    End Sub
    ''' <summary>
    ''' Saves nothing when minimized, only the state when maximized, and size plus state when
    ''' normal, so a minimized or maximized size never replaces the stored normal size.
    ''' </summary>
    Public Sub Unload()
        tTypSNrX = ""
        Me.lvBlackList.Clear(True)
        Call ELS4_FCT.UnloadNewFindLvF(f1)

        If Me.WindowState = FormWindowState.Minimized Then
        ElseIf Me.WindowState = FormWindowState.Maximized Then
            SaveSetting(AppTitle, "Settings", "blacklistF_WindowState", CStr(FormWindowState.Maximized))
        Else
            SaveSetting(AppTitle, "Settings", "blacklistF_PWidth", CStr(Me.Width))
            SaveSetting(AppTitle, "Settings", "blacklistF_PHeight", CStr(Me.Height))
            SaveSetting(AppTitle, "Settings", "blacklistF_WindowState", CStr(FormWindowState.Normal))
        End If

        ' Set before Close so FormClosing lets this close through instead of starting the timer
        ' again.
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
        ' Mono ignores Close while a modal dialog (the device dialog of the Hitag-S programming)
        ' disables the form: disposed, so blacklistF_loaded is reset and the menu opens it anew.
        If Not Me.IsDisposed Then Me.Dispose()
    End Sub
    '-------------------------------------------------
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Maps cursor codes 0, 11 and 13 to default, wait and app-starting cursors; any other value
    ''' raises error 5. A nonzero value also serves as the busy test in StartUnloadTimer and
    ''' mView_Refresh_Click.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            Return FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0  '(Standard)
                    Cursor = Cursors.Default
                Case 11 '(Sanduhr)
                    Cursor = Cursors.WaitCursor
                Case 13 '(Pfeil und Sanduhr)
                    Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Returns True after a successful load or when the table is empty, and False through the exit
    ''' label when counting or reading fails.
    ''' </summary>
    Private Function Get_Blacklist_Cards(ByVal IsRefresh As Boolean) As Boolean
        Dim hcount, ia As Integer
        Dim pw1, WaitWhile As Double
        Dim tBLTYP, comp, crit, order As String
        Dim lngAnz, UBnds As Integer
        Dim retCode, HOLterb As Boolean
        Dim percCount, percPercDone, index As Integer
        Dim FoundIndex As Integer = -1
        Dim strTemp As String
        Dim ListIndex As Integer
        Dim item As ListViewItem = Nothing

        ' Only the first call adds column headers, and the Shown guard makes sure that happens
        ' once; a refresh keeps the headers and only clears the rows.
        If IsRefresh Then
            Me.lvBlackList.Clear(False)
            sb1.Items(0).Text = StrDup(10, "."c)
            ELS4_FCT.pause(100)
        Else
            Me.lvBlackList.ColumnHeaders.Add(ELS_4.LG(337), 160)
            ' The DBA and Mandant columns are optional, and the subitem counter in the row loop
            ' must skip exactly the columns skipped here.
            If ELS_4.UserIsDBA Then Me.lvBlackList.ColumnHeaders.Add(ELS_4.LG(523), 103)
            Me.lvBlackList.ColumnHeaders.Add(ELS_4.LG(1446), 113)
            Me.lvBlackList.ColumnHeaders.Add(ELS_4.LG(818), 113)
            Me.lvBlackList.ColumnHeaders.Add(ELS_4.LG(1170), 113)
            Me.lvBlackList.ColumnHeaders.Add(ELS_4.LG(1418), 113)
            Me.lvBlackList.ColumnHeaders.Add(ELS_4.LG(65), 113)
            If ELS_4.ShowMandant Then Me.lvBlackList.ColumnHeaders.Add(ELS_4.LG(873), 48)
        End If


        tBLTYP = "quadalin.Stamm_Blacklist"
        lngAnz = ELS_4.Get_Count(tBLTYP, "", 0, retCode)
        ' A True retCode from Get_Count counts as failure here, while ReadXRowsXFields below
        ' reports success with True.
        If retCode Then GoTo Get_Blacklist_Cards_Exit
        ' No rows: the status bar shows count 0 and the call still counts as successful.
        If lngAnz = 0 Then
            sb1.Items(0).Text = ELS4_FCT.using1I(ELS_4.LG(76), 0)
            Get_Blacklist_Cards = True
            Exit Function
        End If
        ' Nine fields, matching the nine names in crit; X is read from index 1 in both dimensions,
        ' so field k of crit lands in column k.
        hcount = 9
        Dim X(lngAnz, hcount) As String
        crit = _
            "TransponderTypSNr,DeInitialisiert,NameVorname,Programmiert_am," & _
            "Prog_Gueltig_bis,BL_TS,LetzteAenderung_am,LetzteAenderung_von,MandantNr"
        comp = ""
        order = "order by NameVorname"
        sb1.Items(0).Text = ">> " & ELS_4.LG(1445) & " >>"
        ELS4_FCT.pause(200)
        ELS_4.CheckMandant = True
        ' Fills X with up to lngAnz rows and returns the number of rows actually read in UBnds,
        ' which bounds the loop.
        retCode = ELS_4.ReadXRowsXFields(tBLTYP, crit, comp, order, hcount, lngAnz, X, _
            100, UBnds, HOLterb, 0, 0)
        If Not retCode Then
            X = Nothing
            GoTo Get_Blacklist_Cards_Exit
        End If
        strTemp = ELS_4.LG(1445)
        ' using1I fills the # placeholder with the current percentage.
        strTemp &= " ..... ( # % )"
        sb1.Items(0).Text = ELS4_FCT.using1I(strTemp, percCount)
        ' Builds one number from the current date and the time formatted by str0 to four places,
        ' so that it can be compared with the converted valid-until value in pw1.
        WaitWhile = Val(DATE_CHK.DateToInteger() & ELS4_FCT.str0(DATE_CHK.TimeToInteger(), 4))
        For ia = 1 To UBnds
            Dim TransponderTypSNr As String = X(ia, 1)
            Dim BlackListDeInitialisiert As String = X(ia, 2)
            Dim nname As String = X(ia, 3)
            Dim eprs As String = DATABASE.DateTimeDbToSort(X(ia, 4))
            Dim blgueltig As String = DATABASE.DateTimeDbToSort(X(ia, 5))
            Dim LetzteAenderungAm As String = DATABASE.DateTimeDbToSort(X(ia, 7))
            Dim LetzteAenderungVon As String = X(ia, 8)
            Dim Mandant As String = X(ia, 9)
            pw1 = DATE_CHK.DateTimeDbToDouble(blgueltig)
            ' True when the Prog_Gueltig_bis value, as a number, is below the current stamp.
            Dim wasGueltig As Boolean = pw1 < WaitWhile
            ' A "0" in DeInitialisiert gives icon 2 and shows LG(1170) between arrows if
            ' wasGueltig, otherwise dots. Any other value gives icon 3 and shows the BL_TS date,
            ' or LG(70) when BL_TS is empty.
            If BlackListDeInitialisiert = "0" Then
                ListIndex = 2
                If wasGueltig Then
                    BlackListDeInitialisiert = ">>" & ELS_4.LG(1170) & ">>"
                Else
                    BlackListDeInitialisiert = StrDup(10, "."c)
                End If
            Else
                ListIndex = 3
                If X(ia, 6) = "" Then
                    BlackListDeInitialisiert = ELS_4.LG(70)
                Else
                    BlackListDeInitialisiert = DATABASE.DateTimeDbToSort(X(ia, 6))
                End If
            End If
            item = Me.lvBlackList.ListItems.Add(nname, ListIndex)
            index = item.Index
            item.Tag = TransponderTypSNr
            ' Highlights rows with icon 3 as well as rows where wasGueltig holds.
            If wasGueltig Or ListIndex = 3 Then item.BackColor = Color.Cornsilk
            ' Only the first row whose tag matches tTypSNrX is remembered, because the key is
            ' emptied at the match.
            If IsRefresh Then 'und nicht DBClick
                If tTypSNrX <> "" Then
                    If TransponderTypSNr = tTypSNrX Then
                        tTypSNrX = ""
                        FoundIndex = index
                    End If
                End If
            End If
            ' From here ListIndex no longer holds the icon but counts subitem columns: it starts
            ' at 1 with the DBA column and at 0 without it, so each later value moves one column
            ' right when the user is a DBA.
            If ELS_4.UserIsDBA Then
                ListIndex = 1
                ' Splits the key after two characters, so "0412345678" is shown as "04.12345678".
                Me.lvBlackList.xSubItems(index, ListIndex) = Mid(TransponderTypSNr, 1, 2) & "." & Mid(TransponderTypSNr, 3, 8)
            Else
                ListIndex = 0
            End If
            ListIndex += 1
            Me.lvBlackList.xSubItems(index, ListIndex) = BlackListDeInitialisiert
            ListIndex += 1
            Me.lvBlackList.xSubItems(index, ListIndex) = eprs
            ListIndex += 1
            Me.lvBlackList.xSubItems(index, ListIndex) = blgueltig
            ListIndex += 1
            Me.lvBlackList.xSubItems(index, ListIndex) = LetzteAenderungAm
            ListIndex += 1
            Me.lvBlackList.xSubItems(index, ListIndex) = LetzteAenderungVon
            If ELS_4.ShowMandant Then
                ListIndex += 1
                Me.lvBlackList.xSubItems(index, ListIndex) = Mandant
            End If
            ' Integer percent of rows done, for example row 5 of 250 gives 2; the status bar is
            ' rewritten only when this number changes.
            percPercDone = (ia * 100) \ UBnds
            If percPercDone <> percCount Then
                percCount = percPercDone
                sb1.Items(0).Text = ELS4_FCT.using1I(strTemp, percCount)
            End If
        Next ia
        sb1.Items(0).Text = ELS4_FCT.using1I(ELS_4.LG(76), Me.lvBlackList.ListItems.Count)
        X = Nothing
        ' After a refresh with a matched key, that row is scrolled to the middle and focused; in
        ' every other case the last added row gets the focus.
        If IsRefresh And FoundIndex >= 0 Then
            TVLV_FCT.CenterListItemIndex(Me.lvBlackList, FoundIndex)
            ELS4_FCT.xSetFocused(Me.lvBlackList.Items(FoundIndex), False)
        Else
            ELS4_FCT.xSetFocused(item, False)
        End If

        Get_Blacklist_Cards = True

Get_Blacklist_Cards_Exit:

    End Function


    '---------------------------------------------------------------------------
    Private EscKeyDown As Boolean
    ''' <summary>
    ''' Together with KeyUp, Escape closes the form only if it was pressed and released without
    ''' Shift, Ctrl or Alt. Any other plain key pressed in between clears the flag.
    ''' </summary>
    Private Sub blacklistF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Shift Or e.Control Or e.Alt Then Exit Sub
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape
                EscKeyDown = True
            Case Else
                EscKeyDown = False
        End Select
    End Sub

    Private Sub blacklistF_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.Shift Or e.Control Or e.Alt Then Exit Sub
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape
                If EscKeyDown Then
                    StartUnloadTimer()
                End If
        End Select

    End Sub

    Private Sub blacklistF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Shown can fire again, and existing headers show that the data was already loaded.
        If Me.lvBlackList.ColumnHeaders.Count > 0 Then Exit Sub

        MousePointer = 11
        ' Toolbar item 7 is the Details button (LISTVIEW_BUTTON + 3) and is marked checked before
        ' the first load.
        CType(Me.tbToolBar.Items(7), ToolStripButton).Checked = True
        ' Repaints and pumps messages so the form and the wait cursor show before the load blocks
        ' the UI.
        Me.Refresh()
        ELS4_FCT.DoEvents(False)
        Get_Blacklist_Cards(False)

        MousePointer = 0
        ' From here a user close goes through the timer; until this point UnloadMode is still
        ' ulLoading, so closes are not intercepted.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub cardreadF_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' DisableBackColorAutoSet is False while the form is active and True while it is not.
        Me.lvBlackList.DisableBackColorAutoSet = False
    End Sub

    Private Sub blacklistF_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Me.lvBlackList.DisableBackColorAutoSet = True
    End Sub

    Private Sub blacklistF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Skips setup while the shared flag is set; Disposed clears it.
        If ELS_4.blacklistF_loaded Then Exit Sub
        ELS_4.blacklistF_loaded = True

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        ' Stored size with a default of 660 by 420, limited to the primary screen and centred
        ' there. The window state is restored last, after all setup.
        Me.Width = CInt(GetSetting(AppTitle, "Settings", "blacklistF_PWidth", CStr(660)))
        Me.Height = CInt(GetSetting(AppTitle, "Settings", "blacklistF_PHeight", CStr(420)))
        If Me.Width > Screen.PrimaryScreen.Bounds.Width Then Me.Width = Screen.PrimaryScreen.Bounds.Width
        If Me.Height > Screen.PrimaryScreen.Bounds.Height Then Me.Height = Screen.PrimaryScreen.Bounds.Height
        Call Me.CenterToScreen()
        Me.lvBlackList.Icons = Nothing
        Me.lvBlackList.SmallIcons = Me.imgSmallIcons


        Me.Text = ELS_4.ELS4_INFO & ELS_4.LG(1445)
        Me.lblTitle.Text = ELS4_FCT.using1S(ELS_4.LG(545), ELS_4.LG(1445))
        Me.mFile.Text = ELS_4.LG(17)
        Me.mFile_Print.Text = ELS_4.LG(20)
        Me.mFile_Exit.Text = ELS_4.LG(6)
        Me.mView.Text = ELS_4.LG(28)
        Me.mView_ListMode(0).Text = ELS_4.LG(29)
        Me.mView_ListMode(1).Text = ELS_4.LG(30)
        Me.mView_ListMode(2).Text = ELS_4.LG(31)
        Me.mView_ListMode(3).Text = ELS_4.LG(32)
        Me.mView_Refresh.Text = ELS_4.LG(33)

        Me.mStamm.Text = ""
        Me.mStamm_Edit.Text = ELS_4.LG(416)
        Me.cmsStamm_Edit.Text = ELS_4.LG(416)

        Me.tbToolBar.Items(1).ToolTipText = ELS4_FCT.TTText(Me.mFile_Print.Text)
        Me.tbToolBar.Items(2).ToolTipText = ELS4_FCT.TTText(Me.mFile_Exit.Text)
        Me.tbToolBar.Items(4).ToolTipText = ELS4_FCT.TTText(Me.mView_ListMode(0).Text)
        Me.tbToolBar.Items(5).ToolTipText = ELS4_FCT.TTText(Me.mView_ListMode(1).Text)
        Me.tbToolBar.Items(6).ToolTipText = ELS4_FCT.TTText(Me.mView_ListMode(2).Text)
        Me.tbToolBar.Items(7).ToolTipText = ELS4_FCT.TTText(Me.mView_ListMode(3).Text)
        Me.tbToolBar.Items(9).ToolTipText = ELS4_FCT.TTText(Me.mView_Refresh.Text)

        Me.lvBlackList.MultiSelect = True
        EscKeyDown = False
        Me.WindowState = ELS4_FCT.CFormWindowState(ELS4_FCT.valI(GetSetting(AppTitle, "Settings", "blacklistF_WindowState", CStr(FormWindowState.Normal))))

    End Sub
    Private Sub blacklistF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A user close is cancelled and repeated later through the timer, so Unload can save the
        ' settings first.
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            StartUnloadTimer()
            e.Cancel = True
            Exit Sub
        End If
    End Sub
    Private Sub blacklistF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ELS_4.blacklistF_loaded = False
    End Sub
    Private Sub lvBlackList_ClickX() Handles lvBlackList.ClickX
        If lvBlackList.SelectedItem Is Nothing Then Exit Sub
        ' Remembers the selected row's tag so Refresh can reselect it.
        tTypSNrX = CStr(lvBlackList.SelectedItem.Tag)
    End Sub

    Private Sub lvBlackList_xStartFind1(ByVal FindNext As Boolean, _
            ByRef findlvF_loaded As Boolean) Handles lvBlackList.xStartFind
        Call TVLV_FCT.Find_lv(Me, f1, lvBlackList, FindNext)
        ' The flag is passed back ByRef to the list view that raised the event.
        findlvF_loaded = True
    End Sub
    Public Sub mFile_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Exit.Click
        StartUnloadTimer()
    End Sub

    Public Sub mFile_Print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Print.Click
        MousePointer = 11
        ' The temporary print file name starts with ELS_4.TS_SESSION_ID, so each session has its
        ' own file name.
        Dim PrintFileName As String = ELS_4.TS_SESSION_ID & "blacklist.$$$"
        Call PRINT_LV.Print_ListView_lv(Me, lvBlackList, ELS_4.LG(1445), Me.lblTitle.Text, PrintFileName, False)
        MousePointer = 0
    End Sub

    Public Sub mView_ListMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mView_ListMode.Click
        ' Unchecks the current view in the menu and toolbar before switching, converting between
        ' VB6 view numbers and .NET View values with CToVb6LvView and CToVb8LvView, so only one
        ' mode is ever checked.
        Dim Index As Short = Me.mView_ListMode.GetIndex(CType(sender, System.Windows.Forms.ToolStripMenuItem))
        Dim OldView As Integer = ELS4_FCT.CToVb6LvView(Me.lvBlackList.View)
        Me.mView_ListMode(CShort(OldView)).Checked = False
        CType(Me.tbToolBar.Items(OldView + LISTVIEW_BUTTON), ToolStripButton).Checked = False
        Me.lvBlackList.View = ELS4_FCT.CToVb8LvView(Index)
        Me.mView_ListMode(Index).Checked = True
        CType(Me.tbToolBar.Items(Index + LISTVIEW_BUTTON), ToolStripButton).Checked = True
    End Sub
    Private Sub mView_Refresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mView_Refresh.Click
        ' Ignored while busy, which also stops a refresh from starting inside a running load.
        If MousePointer Then Exit Sub
        Me.MousePointer = 11

        Get_Blacklist_Cards(True)

        Me.MousePointer = 0
    End Sub

    ''' <summary>
    ''' Dispatches by the button's Tag string to the matching menu handler; an unknown tag does
    ''' nothing.
    ''' </summary>
    Private Sub tbToolBar_ButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles _tbToolBar_Print.Click, _tbToolBar_Exit.Click, _tbToolBar_ViewLarge.Click, _tbToolBar_ViewSmall.Click, _tbToolBar_ViewList.Click, _tbToolBar_ViewDetails.Click, _tbToolBar_Refresh.Click

        Dim b As ToolStripItem = CType(sender, System.Windows.Forms.ToolStripItem)
        Dim tag As String = CStr(b.Tag)
        Select Case tag
            Case "Print"
                Me.mFile_Print_Click(Me.mFile_Print, New System.EventArgs)
            Case "Exit"
                Me.mFile_Exit_Click(Me.mFile_Exit, New System.EventArgs)
            Case "ViewLarge"
                Me.mView_ListMode_Click(Me.mView_ListMode(0), New System.EventArgs)
            Case "ViewSmall"
                Me.mView_ListMode_Click(Me.mView_ListMode(1), New System.EventArgs)
            Case "ViewList"
                Me.mView_ListMode_Click(Me.mView_ListMode(2), New System.EventArgs)
            Case "ViewDetails"
                Me.mView_ListMode_Click(Me.mView_ListMode(3), New System.EventArgs)
            Case "Refresh"
                Me.mView_Refresh_Click(Me.mView_Refresh, New System.EventArgs)
        End Select
    End Sub
    Private Sub UnloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnloadTimer.Tick
        ' Stops the timer first so Unload runs only once.
        UnloadTimer.Enabled = False
        Me.Unload()
    End Sub


End Class
