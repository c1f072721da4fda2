' A device-search dialog: Load builds the searchable-field list and the result columns from flags
' and data checks, cmdSearch_Click cleans the text with CheckSql and calls SearchDevices, which
' turns the selected fields into one SQL filter and fills lvFound. OK or a double-click passes the
' chosen row's device number, taken from the item key after "D-", to Search_Device. UnloadMode
' records how the form is closing, and a close by the window's X button is turned into a deferred
' Unload through UnloadTimer. Resizing is debounced by ResizeTimer and Timer1, and the global
' searchdeviceF_loaded flag stops Load from running twice until the form is disposed.
Option Compare Text

#Region "Imports"
Imports skctrl4.ctrl_lv
Imports skctrl4.ctrl_lst
Imports skctrl4
#End Region

Friend Class searchdeviceF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Find form instance used by Find_lv for find-in-list and released in Unload through
	''' UnloadNewFindLvF.
	''' </summary>
	Dim f1 As findlvF
	
	Dim FormSet As FormSettingsType
	
	''' <summary>
	''' Localized placeholder (LG(717)) shown in txtSearch; a search for exactly this text is run
	''' with no search text.
	''' </summary>
	Dim SearchAll As String
	
	Private WithEvents UnloadTimer As New System.Windows.Forms.Timer
	
	''' <summary>
	''' ulLoading during Load, ulUser once shown, ulOk or ulCancel from the buttons, ulUnload once
	''' unloading has begun; FormClosing schedules Unload only while it is still ulUser.
	''' </summary>
	Dim UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
	Dim FormMousePtr As Integer
	''' <summary>
	''' True during Load and while Timer1_Tick enforces the minimum size, so those size changes do
	''' not re-arm the resize debounce.
	''' </summary>
	Dim DisableResize As Boolean

    ''' <summary>
    ''' Set once in Load; they decide both the extra search fields and the extra columns, so Load
    ''' and SearchDevices must test them identically.
    ''' </summary>
    Dim DisplayIPData, DisplayKoerper As Boolean

    '*******************************************************************************
    Private Sub StartUnloadTimer()
        ' After 40 ms UnloadTimer_Tick disables the timer and calls Unload; switching UnloadMode
        ' away from ulUser here means the Close inside Unload does not start the timer again.
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = UnloadModeEnum.ulUnload
    End Sub
    '*******************************************************************************
    Public Sub Unload()
        ' Unload sets ulUnload before Me.Close so the resulting FormClosing does not schedule a
        ' second unload.
        lstSearch.Clear()
        lvFound.Clear(True)
        UnloadNewFindLvF(f1)
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub
    '*******************************************************************************
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(Value As Integer)
            ' Only vbDefault, vbHourglass and vbAppStarting are accepted; any other value raises
            ' error 5 after FormMousePtr has already been stored.
            FormMousePtr = Value
            Select Case FormMousePtr
                Case vbDefault
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case vbHourglass
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case vbAppStarting
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting

                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
	
	'*******************************************************************************
	Private Function KpDevicesExists() As Boolean
		Dim s As String
		Dim Empty, ok As Boolean
		
		' The list of quoted device-type codes is passed to DeviceTypExists; the result switches
		' the Körper search field and column on or off, and the Empty flag it returns is not used.
		s = AddHk("11") & "," & AddHk("0A") & "," & AddHk("0B") & ",'40','41','42','49','4B','4D','4F'"
		ok = DeviceTypExists(s, Empty)
		
		KpDevicesExists = ok
		
	End Function
	
	'*******************************************************************************
	Private Function IPDevicesExists() As Boolean
		Dim ok, Empty As Boolean
		Dim AnzRecs As Integer
		Dim Where1 As String
				
		Where1 = "where (TCP_HostAdresse is not null) and (TCP_HostAdresse <> '')"
		' Counts devices whose host address is neither null nor blank; if Get_Count reports Empty,
		' ok stays False and the IP field and column are hidden.
		AnzRecs = Get_Count("quadalin.Devices", Where1, 0, Empty)
		If Empty Then
		Else
			ok = AnzRecs > 0
		End If
		IPDevicesExists = ok
		
	End Function
	
	'*******************************************************************************
	Private Function ResizeTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
		' Debounce helper: mode 1 stores the start tick and wait, mode 2 returns True once the
		' wait has passed or the tick counter has wrapped (StartTick > NowTick). Example: armed at
		' tick 1000 with 50, a mode-2 call at 1030 returns False and one at 1050 returns True;
		' WaitMsec is then 0, so later mode-2 calls return True until re-armed. Any other mode
		' returns False.
		Static StartTick As Integer
		Static WaitMsec As Integer
		Dim NowTick As Integer
		
		Select Case mode
			Case 1
				StartTick = Get_TickCount()
				WaitMsec = msec
			Case 2
				NowTick = Get_TickCount()
				If StartTick > NowTick OrElse NowTick - StartTick >= WaitMsec Then
					WaitMsec = 0
					ResizeTimer = True
				End If
		End Select
	End Function
	
	'*******************************************************************************
	Private Function SearchDevices(ByVal s As String) As Boolean
				
		' Returns True only after a successful read has refilled lvFound; an empty table or a
		' failed read returns False with lvFound left as it was.
		Dim Where1, FromTable As String
		Dim IconIdx As Integer
		Dim NrOfRecs As Integer
		Dim Found(,) As String
		Dim Lli As ListViewItem
        Dim Idx As Integer
        Dim Empty, GroupByPresent As Boolean
		Dim FoundFields As Integer
		Dim Key, sStat, hlStr As String
		Dim Changed As Boolean
		
        lblFound.Text = ""
		
        ' Suche wählen
        If s = SearchAll Then s = "" 'Alles suchen = nichts einschränken
		
		
        FromTable = "quadalin.Devices"
		' RowCount sizes the Found array; Empty means the table holds no rows, so the search stops
		' with lblFound blank.
		Dim RowCount As Integer = Get_Count(FromTable, "", 1, Empty)
		
		If Empty Then Exit Function
		' if no data exists the table is empty
		
		FoundFields = 9
        ' This field order fixes the Found column indices used below: 1 DeviceNr, 2 DeviceTyp, 3
        ' DeviceSerienNr, 4 LeserNr, 5 Beschreibung, 6 DX_C2, 7 TCP_HostAdresse, 8 MandantNr, 9
        ' Status.
        hlStr = "DeviceNr,DeviceTyp,DeviceSerienNr,LeserNr,Beschreibung,DX_C2,TCP_HostAdresse,MandantNr,Status"
		
		'-----------------------
        Where1 = using1S("where DeviceTyp not in ('#')", "FF")
		Dim SelCond, iItem As Integer
		With lstSearch
			
			' Each selected field adds one like-condition: the first opens "and (", later ones
			' join with "or", and the bracket is closed after the loop only if at least one was
			' added. Example: Beschreibung and Nummer selected with "AB" gives base and (
			' upper(Beschreibung) like pattern or DeviceNr like pattern ), both patterns built
			' from "AB".
			For iItem = 0 To .Items.Count - 1
				If .GetSelected(iItem) Then
					If GroupByPresent Then
                        Where1 = Where1 & " or "
					Else
                        Where1 = Where1 & " and ("
					End If
					GroupByPresent = True
					
					' ItemData codes 1 to 6 are the ones assigned to the list entries in Load.
					SelCond = .ItemData(iItem)
					Select Case SelCond
						Case 1
                            Where1 = Where1 & " upper(Beschreibung) like "
						Case 2
                            Where1 = Where1 & " upper(LeserNr) like "
						Case 3
                            Where1 = Where1 & " upper(DX_C2) like "
						Case 4
                            Dim p As Integer
                            ' Text containing a dot is read as type.serial. On Firebird the part
                            ' before the dot becomes a separate type pattern and s is cut to the
                            ' part after it, e.g. "12.345" gives type pattern from "12" and s =
                            ' "345"; s stays cut for every field handled later in the same search.
                            p = InStr(1, s, ".")
                            If p > 0 Then
                                If USE_MSSQL Then
                                    Where1 = Where1 & " convert(varchar(11),DeviceTyp + '.' + DeviceSerienNr) like "
                                ElseIf USE_FBSQL Then
                                    Dim typ As String
                                    typ = SQLAppendWildCard(Mid(s, 1, p - 1))
                                    s = Mid(s, p + 1)
                                    Where1 = Where1 & using1S(" DeviceTyp like # and DeviceSerienNr like ", typ)
                                Else
                                    Where1 = Where1 & " STRING(DeviceTyp,'.',DeviceSerienNr) like "
                                End If
                            Else
                                Where1 = Where1 & " DeviceSerienNr like "
                            End If
						Case 5
                            If USE_MSSQL Or USE_FBSQL Then
                                Where1 = Where1 & " DeviceNr like "
                            Else
                                Where1 = Where1 & " STRING(DeviceNr) like "
                            End If
						Case 6 ' IP-Host-Name
                            Where1 = Where1 & " upper(TCP_HostAdresse) like "
					End Select
					' The search text is upper-cased before becoming the wildcard pattern for
					' whichever column expression was just appended.
					Where1 = Where1 & SQLAppendWildCard(UCase(s))
					
				End If
			Next iItem
		End With
        If GroupByPresent Then Where1 = Where1 & ")"
        Dim orderby As String
        orderby = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr,DeviceNr"
		
		' ReadXRowsXFields fills rows 1 to NrOfRecs and fields 1 to FoundFields; CheckMandant is
		' set just before the read.
		ReDim Found(RowCount, FoundFields)
		CheckMandant = True
        If Not ReadXRowsXFields(FromTable, hlStr, Where1, orderby, FoundFields, RowCount, Found, 100, NrOfRecs, Changed, 0, 0) Then
			Erase Found
			Exit Function
		End If
		'----------------------------------------
		
		lvFound.Clear(False)
		
        Dim SmallIconIdx, Col As Integer

		' Subitems are written in the same conditional order in which Load added the column
		' headers, with Col counting the current column; adding or removing a column in one place
		' requires the same change in the other.
		For Idx = 1 To NrOfRecs
			' Item key is "D-" plus DeviceNr; cmdOk_Click and the double-click handler strip the
			' first two characters with Mid(…, 3) to get the number back.
			Key = "D-" & Found(Idx, 1)
			
			IconIdx = IconIdx_Device(Found(Idx, 2))
			
			Lli = lvFound.ListItems.Add(Key, Found(Idx, 5), IconIdx)
            ' Rows whose MandantNr is "0" get the QBColor(1) text colour.
            If Found(Idx, 8) = "0" Then
                Lli.ForeColor = System.Drawing.ColorTranslator.FromOle(QBColor(1))
            End If

            Col = 1
            ' SmallIconIdx holds the item's index, used as the row for xSubItems.
            SmallIconIdx = Lli.Index
            lvFound.xSubItems(SmallIconIdx, Col) = Found(Idx, 1)

            If UserIsDBA Then
                Col += 1
                lvFound.xSubItems(SmallIconIdx, Col) = Found(Idx, 2) & "." & Found(Idx, 3)
            End If

            Col += 1
            ' Reader number is padded with strSpaceS to LeserNrLen.
            lvFound.xSubItems(SmallIconIdx, Col) = strSpaceS(Found(Idx, 4), LeserNrLen)

            If DisplayKoerper Then
                Col += 1
                lvFound.xSubItems(SmallIconIdx, Col) = Found(Idx, 6)
            End If

			If DisplayIPData Then
                Col += 1
                lvFound.xSubItems(SmallIconIdx, Col) = Found(Idx, 7)
            End If
			
			' Both online columns start as dots; only online2-capable device types whose Status
			' field is "1" get a live status, and Set_DevStat receives Col - 1, the first of the
			' two columns.
			If ELSLINE_ONLINE2 Then
                Col = Col + 1
                lvFound.xSubItems(SmallIconIdx, Col) = ".........."
                Col = Col + 1
                lvFound.xSubItems(SmallIconIdx, Col) = ".........."
                If Device_IsOnline2Device(CStr(Found(Idx, 2)), False) Then
                    If Found(Idx, 9) = "1" Then
                        Dim dev As Integer
                        dev = valI(Found(Idx, 1))
                        sStat = Get_OnlineStat(dev, Empty)
                        Set_DevStat(Found(Idx, 2), sStat, Lli, Col - 1)
                    End If
				End If
			End If
            If ShowMandant Then
                Col = Col + 1
                lvFound.xSubItems(SmallIconIdx, Col) = Found(Idx, 8)
            End If
		Next Idx
		
		Erase Found
		
		' An empty box gets the placeholder back, and the whole text is selected so the next
		' keystroke replaces it.
		If txtSearch.Text = "" Then txtSearch.Text = SearchAll
        txtSearch.SelStart = 0
        txtSearch.SelLength = Len(txtSearch.Text)
		
		
        lblFound.Text = using1I(LG(579), lvFound.ListItems.Count) 'Suche: # Objekte gefunden
		SearchDevices = True
		
	End Function
	
	'*******************************************************************************
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		
		' UnloadMode is set before DialogResult so the FormClosing that follows is not treated as
		' a user close.
		UnloadMode = UnloadModeEnum.ulCancel
		Me.DialogResult = Windows.Forms.DialogResult.Cancel
		
	End Sub
	
	'*******************************************************************************
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		' The focus change is best-effort with errors ignored; afterwards, if no item is selected,
		' reading SelectedItem fails, the handler jumps to L1 and resumes at L0, leaving Tag and
		' DialogResult unchanged.
		On Error Resume Next
        xSetFocus(els4F.tv1, False)
        Application.DoEvents()
		
		On Error GoTo L1
		Search_Device(valI(Mid(lvFound.SelectedItem.Name, 3)), False)
		Me.Tag = "ok"
		UnloadMode = UnloadModeEnum.ulOk
		Me.DialogResult = Windows.Forms.DialogResult.OK
L0: 
		Exit Sub
L1: 
		
		Resume L0
		
	End Sub
	
	'*******************************************************************************
	Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
        Dim tmpFile As String
        ' Temporary print file name is prefixed with the session id.
        tmpFile = TS_SESSION_ID & "devices.$$$"
        Print_ListView_lv(Me, lvFound, LG(289), txtSearch.Text, tmpFile, False)
	End Sub
	
	'*******************************************************************************
	Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click
		' All buttons are disabled during the search and re-enabled afterwards; OK and Print stay
		' enabled only when lvFound has results. The CheckSql result is written back into
		' txtSearch before searching.
		Dim ok As Boolean
		MousePointer = vbHourglass
        xSetFocus(txtSearch, False)
		cmdSearch.Enabled = False
		cmdOk.Enabled = False
		cmdPrint.Enabled = False
		cmdEsc.Enabled = False
		
		Dim s As String 'sql ok
		s = CheckSql(txtSearch.Text, True)
		txtSearch.Text = s
		ok = SearchDevices(s)
		
		cmdEsc.Enabled = True
		cmdOk.Enabled = (lvFound.Count > 0)
		cmdPrint.Enabled = cmdOk.Enabled
		cmdSearch.Enabled = True
		MousePointer = vbDefault
	End Sub
	
	
	'*******************************************************************************
	Private Sub searchdeviceF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Only an unmodified F1 is handled; any key pressed with Shift, Ctrl or Alt is ignored.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub

		Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode

        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(6710) 'Help for Suchen Device
        End Select
	End Sub
	
	'*******************************************************************************
	Private Sub searchdeviceF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
		
        Me.Text = ELS4_INFO & LG(1032) 'Anlagenstruktur suchen
        Me.Refresh()
        ' Tag defaults to "cancel" and only cmdOk_Click sets "ok"; clearing DisableResize here
        ' means resize handling starts only once the form is visible.
        Me.Tag = "cancel"
        DisableResize = False

        ' With a selection present the focus goes to the selected item after a 300 ms pause,
        ' otherwise to the search box.
        If lvFound.SelectCount > 0 Then
            pause(300)
            xSetFocused(lvFound.SelectedItems(0), True)
        Else
            xSetFocus(txtSearch, False)
        End If
		
        UnloadMode = UnloadModeEnum.ulUser
	End Sub
	
	'*******************************************************************************
	Private Sub searchdeviceF_Load(ByVal eventSender As System.Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
		
		' A second Load while the global flag is set exits before any lists or columns are built;
		' the flag is cleared in the Disposed handler.
		Dim Indx, DeviceTyp As Integer
		
        ' Ist Search mehrfach geöffnet?
        If searchdeviceF_loaded Then Exit Sub
		
        searchdeviceF_loaded = True
		
        UnloadMode = UnloadModeEnum.ulLoading
        DisableResize = True
		
        SearchAll = LG(717)
		
        '-----------------------------------------------
        CenterToParent()
		
        DisplayIPData = IPDevicesExists()
        DisplayKoerper = KpDevicesExists()

        ' First matching version flag picks the large-icon index for the picture box.
        If V10_VERSION Then
            DeviceTyp = 24
        ElseIf OEM_VERSION Then
            DeviceTyp = 38
        ElseIf BUT_VERSION Then
            DeviceTyp = 43
        ElseIf ACM_VERSION Then
            DeviceTyp = 57
        ElseIf PRO_VERSION Then
            DeviceTyp = 63
        ElseIf XXX_PTG_DEVICES Then
            DeviceTyp = 48
        Else
            DeviceTyp = 31
        End If
        pic.Image = els4F.imgLargeIcons.Images(DeviceTyp)

        frmSearch.Text = ""
        lblListSearch.Text = LG(581) ' Suchen in:
        lblTextSearch.Text = LG(582) ' Suchtext
		
		txtSearch.Text = SearchAll
        lblFound.Text = ""
		
		'-----------------------------
        With lstSearch
            ' Beschreibung, reader and Nummer are always offered; Körper, serial number and IP
            ' only under their conditions. Each ItemData code must match a Case in SearchDevices.
            Indx = .AddItem(LG(255)) 'Beschreibung
            .ItemData(Indx) = 1

            Indx = .AddItem(leser)
            .ItemData(Indx) = 2

            If DisplayKoerper Then
                If AUSSENSTELLEN Then
                    Indx = .AddItem(Format2(LG(981), LG(817))) ' Körper/Außenstelle
                Else
                    Indx = .AddItem(LG(981)) ' Körper
                End If
                .ItemData(Indx) = 3
            End If

            If UserIsDBA Then
                Indx = .AddItem(LG(290)) 'Geräteserien-Nr.
                .ItemData(Indx) = 4
            End If

            Indx = .AddItem(LG(204)) 'Nummer
            .ItemData(Indx) = 5

            If DisplayIPData Then
                Indx = .AddItem(LG(209)) ' IP
                .ItemData(Indx) = 6
            End If

            .ListIndex = 0
        End With

        '-----------------------------------------------

        With lvFound

            cmdSearch.Text = LG(42) 'Suche

            .MultiSelect = False

            .SmallIcons = els4F.imgSmallIcons
            ' Column order is Beschreibung, Nr, serial (DBA only), reader, Körper, IP, Online and
            ' Status, then Mandant, each optional one under the same condition SearchDevices
            ' checks.
            .ColumnHeaders.Add(LG(255), CPixelsX(2100)) 'Beschreibung
            .ColumnHeaders.Add(LG(169), CPixelsX(750), System.Windows.Forms.HorizontalAlignment.Center) 'Nr.

            If UserIsDBA Then
                .ColumnHeaders.Add(LG(290), CPixelsX(1215)) 'Geräteserien-Nr.
            End If

            .ColumnHeaders.Add(leser, CPixelsX(MaxI(1200, LeserNrLen * 105)), System.Windows.Forms.HorizontalAlignment.Center)

            If DisplayKoerper Then
                If AUSSENSTELLEN Then
                    .ColumnHeaders.Add(Format2(LG(981), LG(817)), CPixelsX(1500)) 'Körper/Außenstelle
                Else
                    .ColumnHeaders.Add(LG(981), CPixelsX(1500)) 'Körper
                End If
            End If

            If DisplayIPData Then
                .ColumnHeaders.Add(LG(209), CPixelsX(1380)) 'IP
            End If

            If ELSLINE_ONLINE2 Then
                Dim hlStr As String
                Dim Empty, ok As Boolean
                Dim st2 As String
                Dim col3w As Integer

                ' Header text and width of the status column depend on whether the listed device
                ' types exist; these two widths are passed unconverted, while the other columns go
                ' through CPixelsX.
                hlStr = AddHk("22") & "," & AddHk("4B") & "," & AddHk("4F")
                ok = DeviceTypExists(hlStr, Empty)
                If ok Then
                    st2 = LG(1468) & " / " & LG(294) ' Taste / Status
                    col3w = 95
                Else
                    st2 = LG(294) 'Status
                    col3w = 75
                End If

                .ColumnHeaders.Add(LG(293), 75, System.Windows.Forms.HorizontalAlignment.Center) 'Online
                .ColumnHeaders.Add(st2, col3w, System.Windows.Forms.HorizontalAlignment.Center)
            End If

            If ShowMandant Then
                .ColumnHeaders.Add(LG(291), CPixelsX(705), System.Windows.Forms.HorizontalAlignment.Center) 'Mandant
            End If

        End With
		
		'-----------------------------
		
		cmdOk.Text = LG(50) 'Übernehmen/OK
		cmdPrint.Text = LG(20) 'Drucken
		cmdEsc.Text = LG(10) 'Abbruch
		
        ' Saved form and list-view settings are applied after all columns exist, so they override
        ' the defaults set above.
        lvFound.FitColumnWidth1(1, 2100)

		LoadFormSettings(Me)
		LoadListViewSettings(Me, lvFound)
		
	End Sub
	
	
	'*******************************************************************************
	Private Sub searchdeviceF_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
		' Each resize restarts the 50 ms wait, and Timer1 polls every 10 ms until ResizeTimer
		' reports it has elapsed.
		If DisableResize Then Exit Sub
		Call ResizeTimer(50, 1)
        Timer1.Interval = 10
        Timer1.Enabled = True
	End Sub
	
	'*******************************************************************************
	Private Sub searchdeviceF_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
		' Only a close by the window's X button (still ulUser) schedules Unload; form and
		' list-view settings are saved on every close.
		If UnloadMode = UnloadModeEnum.ulUser Then 'X gedrückt
			Call StartUnloadTimer()
		End If
		
		SaveFormSettings(Me)
		
		SaveListViewSettings(Me, lvFound)
		
	End Sub
	
	'*******************************************************************************
	Private Sub searchdeviceF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
		' Allows the next instance's Load to run fully.
		searchdeviceF_loaded = False
	End Sub
	
	'*******************************************************************************
	Private Sub lvFound_DblClick() Handles lvFound.DblClick
        ' Converts with CInt and has no error handler, unlike cmdOk_Click, which uses valI inside
        ' error handling.
        Search_Device(CInt(Mid(lvFound.SelectedItem.Name, 3)), False)
	End Sub
	
	''' <summary>
	''' Sets the ByRef flag to True after Find_lv has run.
	''' </summary>
	Private Sub lvFound_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvFound.xStartFind
		Call Find_lv(Me, f1, lvFound, FindNext)
		findlvF_loaded = True
	End Sub
	
	''' <summary>
	''' Enter runs the search and swallows the key; Backspace in an empty box does nothing. Any
	''' other key removes the placeholder and clears the results and count so they no longer match
	''' the text being typed.
	''' </summary>
	Private Sub txtSearch_KeyPressX(ByRef KeyAscii As Integer) Handles txtSearch.KeyPressX
		If KeyAscii = 13 Then
			KeyAscii = 0
			Call cmdSearch_Click(cmdSearch, New System.EventArgs())
			Exit Sub
		ElseIf KeyAscii = 8 Then 
			If txtSearch.Text = "" Then Exit Sub
		End If
		
		If txtSearch.Text = SearchAll Then txtSearch.Text = ""
		
        lblFound.Text = ""
		lvFound.Clear(False)
		
	End Sub
	
	''' <summary>
	''' While SpecialKeyPressed(1) is true the wait is re-armed. Once it elapses, the form is held
	''' at least 546 by 285 with DisableResize set so these changes do not re-arm the debounce, with
	''' a beep if either size had to be raised.
	''' </summary>
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
		Dim Beep As Boolean
        If SpecialKeyPressed(1) Then Call ResizeTimer(50, 1) : Exit Sub
		
		If Not ResizeTimer(0, 2) Then Exit Sub
		Timer1.Enabled = False
		
		DisableResize = True
        If Me.Width < 546 Then Me.Width = 546 : Beep = True
        If Me.Height < 285 Then Me.Height = 285 : Beep = True
		DisableResize = False
		
		If Beep Then Call BeepZ()
		
		lvFound.FitColumnWidth0(0, 140)
	End Sub
	
	''' <summary>
	''' The timer is disabled first so Unload runs only once.
	''' </summary>
	Private Sub UnloadTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UnloadTimer.Tick
		UnloadTimer.Enabled = False
		
		Unload()
	End Sub
End Class
