' Drives the main window's Edit menu, toolbar and title from what the list views hold and which
' items are selected. Each optional Edit group is a separator plus its menu items: the Enable
' routine shows them together, and each Disable routine checks the separator before hiding the
' group. Selection text and keys go into lblTitle, SelectedKey and SelectedKeyMultiSel, with
' Last_EditTitle as the fallback; lv2_ClearTitle resets all of these and calls DoEditModeNone.
' Other routines close mandant-dependent forms, show menu items when helper executables exist in
' AppDir, map ZUGRIFFSRECHT bit masks onto edit commands, and route Insert, Delete, Escape and F1
' to the matching actions.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility


Partial Friend Class els4F
    Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' The CSV print entry and separator x7 form one group, hidden together by DisableEditPrintCSV.
	''' </summary>
	Public WithEvents mEdit_PrintCSV As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mEdit_x7 As System.Windows.Forms.ToolStripSeparator
	
	''' <summary>
	''' Shows Edit groups that suit the selection in lv2. "Key_Area_Devices" and "Key_Devices" go on
	''' to the type scan without presets, "Key_Handhelds" presets the handheld flag, "Key_Gruppen"
	''' selects the group path, and any other tag jumps to fine, leaving every menu unchanged.
	''' </summary>
	Private Sub EnableEditDalbevio()
		
		Dim OkTyp As Boolean
		Dim OkTyp4Handheld As Boolean
		Dim Is_HheldEmpty As Boolean
		Dim tmpTypeTag As String
		Dim tmpListItem As System.Windows.Forms.ListViewItem
		Dim StatIndex As Integer
		Dim DevTyp As CONSTS.DeviceXType
		Dim ix As Boolean
		Dim TypeKey As String = ""
		Dim i As Integer
		Dim tmpKey As Integer
		
		
		tmpTypeTag = lv2.Tag
		Select Case tmpTypeTag
			Case "Key_Area_Devices"
			Case "Key_Devices"
			Case "Key_Handhelds"
				OkTyp4Handheld = True
			Case "Key_Gruppen"
				OkTyp = True
			Case Else
				GoTo fine
		End Select
		
		' With ShowMandant set, exactly one selected item is required; otherwise nothing is shown.
		If ShowMandant Then
			If lv2.SelectCount <> 1 Then
				Exit Sub
			End If
		End If
		
		If OkTyp Then 
			TypeKey = "GP"
		Else
			' Characters 3 and 4 of the item name give the type key, and character 6 onward gives
			' the numeric key via ELS4_FCT.valI. For example, "ab12_345" yields TypeKey "12" and
			' tmpKey from "345".
			For i = 0 To lv2.SelectCount - 1
				tmpListItem = lv2.SelectedItems.Item(i) 
				TypeKey = VB.Mid(tmpListItem.Name, 3, 2)
                tmpKey = ELS4_FCT.valI(VB.Mid(tmpListItem.Name, 6))
				Select Case TypeKey
					' ELS-typen
					Case "11", "12", "13", "14", "15", "16", "18"
						OkTyp4Handheld = True
                        ' "UserFunctionen":
					Case "20", "21", "22"
						OkTyp4Handheld = True
                        ' "Baugruppen":
					Case "32", "34", "36", "3C", "3E", "3F"
						OkTyp4Handheld = True
                        ' "Dom/Sauter-Geräte" z.B. Ansteuerung über Dalbevio.exe:
					Case "40", "41", "42", "49", "4B", "4D", "4F"
						OkTyp4Handheld = True
				End Select
				' The loop stops at the first qualifying item, so TypeKey and tmpKey then describe
				' that item. If none qualifies, they hold the last item's values. With a preset
				' handheld flag, only the first item is read.
				If OkTyp4Handheld Then
					tmpListItem = Nothing
					Exit For
				End If
			Next 
		End If
		
		' The groups below need a single selection; with several items selected, only the
		' ShowCards group at the end can appear.
		If lv2.SelectCount = 1 Then
			
			Select Case TypeKey
				
				' Type keys "04" to "09" show the write/read group unconditionally.
				Case "04", "05", "06", "07", "08", "09"
					Me.mEditXx_Visible(Me.mEdit_x4) = True
					Me.mEditX_Visible(Me.mEdit_WriteData) = True
					
					Me.mEditX_Visible(Me.mEdit_ReadEvents) = True
					
				Case "0A", "0B"
					
					Me.mEditXx_Visible(Me.mEdit_x1) = True
					Me.mEditX_Visible(Me.mEdit_Connect) = True
					
				Case "GP"
					Me.mEditXx_Visible(Me.mEdit_x5) = True
					Me.mEditX_Visible(Me.mEdit_GroupMembers) = True
				Case Else
					' Online, handheld mode is offered only when the status column reads
					' "..........", and Is_Xxx_Device reports neither a programmer nor a modem
					' device. StatIndex must be above 0, so a status tag on column 0 is ignored.
					If OkTyp4Handheld Then
						If ELSLINE_ONLINE2 Then
							If lv2.GetColumnTagIndex("stat", StatIndex) Then
								If StatIndex > 0 Then
									Is_HheldEmpty = (lv2.SelectedItem.SubItems(StatIndex).Text = "..........")
								End If
							End If
							If Is_HheldEmpty Then
								Is_Xxx_Device(tmpKey, DevTyp, ix)
								If Not (DevTyp.IsProgramerDevice Or DevTyp.IsModemDevice) Then
									Me.mEditXx_Visible(Me.mEdit_x6) = True
									Me.mEditX_Visible(Me.mEdit_HheldMode) = True
								End If
							End If
						Else
							' Offline, OkTyp (still False on this path) is reused to test whether
							' the status text equals LG(249) before showing the write/read group.
							If lv2.GetColumnTagIndex("stat", StatIndex) Then
								If StatIndex > 0 Then
									OkTyp = (lv2.SelectedItem.SubItems(StatIndex).Text = LG(249))
								End If
							End If
							If OkTyp Then
								Me.mEditXx_Visible(Me.mEdit_x4) = True
								Me.mEditX_Visible(Me.mEdit_WriteData) = True
								Me.mEditX_Visible(Me.mEdit_ReadEvents) = True
							End If
						End If
					End If
			End Select
		End If
		
		' ShowCards is added only if its separator is not already visible, so repeated calls leave
		' it as is.
		If OkTyp4Handheld Then
			If Not Me.mEditXx_Visible(Me.mEdit_x3) Then
				Me.mEditXx_Visible(Me.mEdit_x3) = True
				Me.mEditX_Visible(Me.mEdit_ShowCards) = True
			End If
		End If
		
fine: 
	End Sub
	
	''' <summary>
	''' Also hides the handheld mode group (x6), because EnableEditDalbevio can show it alongside
	''' Connect.
	''' </summary>
	Private Sub DisableEditConnect()
		If Me.mEditXx_Visible(Me.mEdit_x1) Then
			Me.mEditXx_Visible(Me.mEdit_x1) = False
			Me.mEditX_Visible(Me.mEdit_Connect) = False
		End If
		If Me.mEditXx_Visible(Me.mEdit_x6) Then
			Me.mEditXx_Visible(Me.mEdit_x6) = False
			Me.mEditX_Visible(Me.mEdit_HheldMode) = False
		End If
	End Sub
	
	Private Sub DisableEditPrintForm()
		If Me.mEditXx_Visible(Me.mEdit_x2) Then
			Me.mEditXx_Visible(Me.mEdit_x2) = False
			Me.mEditX_Visible(Me.mEdit_PrintForm) = False
		End If
	End Sub
	
	Private Sub DisableEditShowCards()
		If Me.mEditXx_Visible(Me.mEdit_x3) Then
			Me.mEditXx_Visible(Me.mEdit_x3) = False
			Me.mEditX_Visible(Me.mEdit_ShowCards) = False
		End If
	End Sub
	
	Private Sub DisableEditWriteRead()
		If Me.mEditXx_Visible(Me.mEdit_x4) Then
			Me.mEditXx_Visible(Me.mEdit_x4) = False
			Me.mEditX_Visible(Me.mEdit_WriteData) = False
			Me.mEditX_Visible(Me.mEdit_ReadEvents) = False
		End If
	End Sub
	
	Private Sub DisableEditGroupMembers()
		If Me.mEditXx_Visible(Me.mEdit_x5) Then
			Me.mEditXx_Visible(Me.mEdit_x5) = False
			Me.mEditX_Visible(Me.mEdit_GroupMembers) = False
		End If
	End Sub
	
	Private Sub DisableEditPrintCSV()
		If Me.mEditXx_Visible(Me.mEdit_x7) Then
			Me.mEditXx_Visible(Me.mEdit_x7) = False
			Me.mEditX_Visible(Me.mEdit_PrintCSV) = False
		End If
	End Sub
	
	''' <summary>
	''' Hides every Edit group: Connect, handheld mode, PrintForm, PrintCSV, ShowCards, write/read
	''' and group members.
	''' </summary>
	Private Sub DisableEditExtended()
		DisableEditConnect()
		DisableEditPrintForm()
		DisableEditPrintCSV()
		DisableEditShowCards()
		DisableEditWriteRead()
		DisableEditGroupMembers()
	End Sub
	
	''' <summary>
	''' Fills lvX through ONLINE.Get_OnOrOfflineDevicesShort_lv1, using key "tvlv-geraet_X0" for
	''' offline and "tvlv-geraet_X1" for online. It returns the text after the last "_" of each item
	''' name, joined with commas. For example, items "a_b_7" and "c_12" give "7,12". A failed fill
	''' or an empty list returns "-1".
	''' </summary>
	Private Function SelectDevicesFromLvX(ByVal GetOffline As Boolean) As String
		
        Dim TempArray() As String
        Dim TmpKey As String
        Dim i As Integer
        Dim tmpKeys As String = ""
        'Select Devices from lvX:
        If GetOffline Then
            TmpKey = "tvlv-geraet_X0"
        Else
            TmpKey = "tvlv-geraet_X1"
        End If
        If Not ONLINE.Get_OnOrOfflineDevicesShort_lv1(TmpKey, GetOffline, lvX) Then
            SelectDevicesFromLvX = "-1" : Exit Function
        End If
        For i = 0 To lvX.ListItems.Count - 1
            TempArray = Split(lvX.ListItems.Item(i).Name, "_", -1, CompareMethod.Text)
            TmpKey = TempArray(UBound(TempArray))
            If tmpKeys = "" Then
                tmpKeys = TmpKey
            Else
                tmpKeys = tmpKeys & "," & TmpKey
            End If
        Next 
        If tmpKeys = "" Then
            SelectDevicesFromLvX = "-1"
        Else
            SelectDevicesFromLvX = tmpKeys
        End If
		
	End Function
	
	''' <summary>
	''' Returns the window to the logo view: it collapses tv1, empties lv2's columns, title and
	''' status text, sets the tag "Key_nothing", and resets the help context and edit mode. This
	''' runs only when the logo is not already visible. lv2 and the logo share the same visibility
	''' expression.
	''' </summary>
	Private Sub Show_Els4Logo()
		
		UnExpand_tv1()
		
		If Not picELS.Visible Then
			
			lblTitle.Text = ""
			lv2.Visible = (lv2_Ok Or lv2_Maximized)
			lv2_ClearTitle(True)
			lv2.ColumnHeaders.Clear()
			lv2.Tag = "Key_nothing"
			sb2.Items.Item(0).Text = ""
			
			picELS.Visible = (lv2_Ok Or lv2_Maximized)
			
			HelpContextID = 0
			
			DoEditModeNone()
			
			pause(100)
			
		End If
		
	End Sub
	
	''' <summary>
	''' Builds the title from the selection. Up to four item texts are joined with " | " for
	''' "Key_Stamms" or "Key_SelStamms" and with ", " otherwise. A fifth item appends "....." and
	''' any more end the loop. For example, three items A, B, C in Key_Stamms give "A | B | C".
	''' SelectedKey is the first item's Name for one item and "multiselect" for several.
	''' </summary>
	Public Sub lv2_RefreshTitle()
		
		Dim ix As Integer
		Dim i As Integer
		Dim tmpListItem As System.Windows.Forms.ListViewItem
		Dim tmpTitle As String = ""
		
		' While the logo is showing, the label's TextChanged handler is run directly first.
		If picELS.Visible Then lblTitle_TextChanged(Me, New System.EventArgs())
		
		For i = 0 To lv2.SelectCount - 1
			tmpListItem = lv2.SelectedItems.Item(i) 
			
			ix = ix + 1
			Select Case ix
				Case 1
					tmpTitle = Trim(tmpListItem.Text)
					SelectedKey = tmpListItem.Name
				Case 2, 3, 4
					SelectedKey = "multiselect"
					Select Case CStr(lv2.Tag)
						Case "Key_Stamms", "Key_SelStamms"
							tmpTitle = tmpTitle & " | " & Trim(tmpListItem.Text)
						Case Else
							tmpTitle = tmpTitle & ", " & Trim(tmpListItem.Text)
					End Select
				Case 5
					tmpTitle = tmpTitle & ", " & "....."
				Case Else
					Exit For
			End Select
		Next 
		
		' No Multiselect:
		SelectedKeyMultiSel = ""
		' SelectedKeyMultiSel is filled from lv2.SelectedItem only when more than one item was
		' counted.
		If ix > 1 Then
			tmpListItem = lv2.SelectedItem
			If Not tmpListItem Is Nothing Then
				SelectedKeyMultiSel = tmpListItem.Name
			End If
		End If
		
		' With nothing selected, the title reverts to Last_EditTitle and SelectedKey is cleared.
		If tmpTitle = "" Then
			lblTitle.Text = Last_EditTitle
			SelectedKey = ""
		Else
			lblTitle.Text = tmpTitle
			tmpListItem = Nothing
		End If
		
	End Sub
	
	''' <summary>
	''' Clears both list selections, restores the edit title and, on request, switches to new-entry
	''' mode.
	''' </summary>
	Public Sub lv12_Unselect(Optional ByVal SetEditModeNew As Boolean = False)
		lv1.UnSelectAll()
		lv2.UnSelectAll()
		lblTitle.Text = Last_EditTitle
		SelectedKey = ""
		If SetEditModeNew Then DoEditModeNew()
	End Sub
	
	
	''' <summary>
	''' Stores the current lv2 tag and edit title in lvTagBefore and lvTitleBefore before resetting
	''' them.
	''' </summary>
	Public Sub lv2_ClearTitle(ByVal CheckEditMode As Boolean)
		lvTagBefore = lv2.Tag
		lvTitleBefore = Last_EditTitle
		' The status panel's text and its "C--1" name are reset only when lv2 had items to clear.
		If lv2.ListItems.Count > 0 Then
			lv2.Clear()
			sb2.Items.Item(1).Text = ""
			sb2.Items.Item(1).Name = "C--1"
		End If
		lv2.Tag = "Key_nothing"
		Last_EditTitle = ""
		Last_Edit = ""
		SelectedKey = ""
		DoEditModeNone()
		' With CheckEditMode set, this also removes cut/paste and hides and empties the cbVonBis
		' combo.
		If CheckEditMode Then
			If Me.mEditX_Visible(Me.mEdit_EditMode_Cut) Then
				DisableCutAndPaste()
			End If
			If cbVonBis.Visible Then
				cbVonBis.Visible = False
				cbVonBis.Items.Clear()
				tbToolBar.Refresh()
			End If
		End If
		' When StammtypenSelectX exceeds 1, the check marks on mStamm_Typen entries 0 to 4 are
		' cleared.
		If StammtypenSelectX > 1 Then
			Dim i As Short
            For i = 0 To 4

                mStamm_Typen(i).Checked = False

            Next i


		End If
		
	End Sub
	
	''' <summary>
	''' Cut and paste appear only when StammtypenUpdateX exceeds 1, with toolbar items 10 and 12
	''' mirroring the menu entries. Paste is enabled only if lstItemCount is nonzero and
	''' lstItemIndex differs from Index. For example, lstItemIndex 3 and Index 3 keep it disabled.
	''' cbVonBis is always placed 30 units right of toolbar item 24's left edge.
	''' </summary>
	Public Sub EnableCutAndPaste(ByVal Index As Integer)
		If StammtypenUpdateX > 1 Then
			Me.mEditX_Visible(Me.mEdit_EditMode_Cut) = True
			Me.mEditX_Visible(Me.mEdit_EditMode_Paste) = True
			Me.mEditX_Enabled(Me.mEdit_EditMode_Paste) = False
			tbToolBar.Items.Item(10).Visible = True
			tbToolBar.Items.Item(12).Visible = True
			tbToolBar.Items.Item(12).Enabled = False
			If lstItemCount <> 0 Then ' Index = -1, wenn Sortierung
				If lstItemIndex <> Index Then
					Me.mEditX_Enabled(Me.mEdit_EditMode_Paste) = True
					tbToolBar.Items.Item(12).Enabled = True
				End If
			End If
		End If
		' "Buttons von/bis:"
		cbVonBis.Left = tbToolBar.Items.Item(24).Bounds.Left + 30
	End Sub
	
	''' <summary>
	''' Hides cut and paste in both the menu and the toolbar, then realigns cbVonBis as
	''' EnableCutAndPaste does.
	''' </summary>
	Private Sub DisableCutAndPaste()
		Me.mEditX_Visible(Me.mEdit_EditMode_Cut) = False
		Me.mEditX_Visible(Me.mEdit_EditMode_Paste) = False
		tbToolBar.Items.Item(10).Visible = False
		tbToolBar.Items.Item(12).Visible = False
		cbVonBis.Left = tbToolBar.Items.Item(24).Bounds.Left + 30
	End Sub
	
	''' <summary>
	''' Unloads each mandant-dependent form that is loaded. searchstammF only has its found list
	''' cleared and stays loaded.
	''' </summary>
	Private Sub Unload_Mandant_Forms()
		If stammF_loaded Then
			stammF.Unload()
		End If
		If deviceF_loaded Then
			deviceF.Unload()
		End If
		If userF_loaded Then
			userF.Unload()
		End If
		If handheldF_loaded Then
			handheldF.Unload()
		End If
		If searchstammF_loaded Then
			searchstammF.ClearFoundList()
		End If
		If searchdeviceF_loaded Then
			searchdeviceF.Unload()
		End If
		If gruppeF_loaded Then
			gruppeF.Unload()
		End If
		If journalF_loaded Then
			journalF.Unload()
		End If
		If searchF_loaded Then
			searchF.Unload()
		End If
		If historyFX_loaded(1) Then
			historyFX(1).Unload()
		End If
		If historyFX_loaded(0) Then
			historyFX(0).Unload()
		End If
		If abteilungF_loaded Then
			abteilungF.Unload()
		End If
		If funktionF_loaded Then
			funktionF.Unload()
		End If
		If zeitauswF_loaded Then
			zeitauswF.Unload()
		End If
	End Sub
	
	''' <summary>
	''' Returns True only when Get_Mandant_Desc reports a non-default description; otherwise it
	''' returns False and changes nothing. During init with MandantNr 0, a True result from
	''' SelectUserOtherData_xx5 replaces the description with "&lt;?&gt;". The caption becomes
	''' "[desc] " plus the form's Tag. The insert entry takes its own Tag text for mandant numbers
	''' below 1 and mFile_SelectMandant's Tag otherwise.
	''' </summary>
	Private Function Display_MandantInfo(ByVal IsInit As Boolean) As Boolean
		Dim IsDefault As Boolean
		
		Dim sDesc As String
		
		sDesc = Get_Mandant_Desc(mandant.MandantNr, IsDefault)
		If Not IsDefault Then
			
			If IsInit Then
				If mandant.MandantNr = 0 Then
					Dim tmpKey As String = ""
					If SelectUserOtherData_xx5(bediener, tmpKey, IsDefault) Then
						sDesc = "<?>"
					End If
				End If
			End If
			
			Me.Text = "[" & sDesc & "] " & CStr(Me.Tag)
			If mandant.MandantNr < 1 Then
				mFile_InsertMandant.Text = mFile_InsertMandant.Tag
			Else
				mFile_InsertMandant.Text = mFile_SelectMandant.Tag
			End If
			' "Datenbank-Admins erlaubt:"
			mFile_InsertMandant.Enabled = UserIsDBA
			
			Display_MandantInfo = True
			
		End If
	End Function
	
	''' <summary>
	''' Acts only when ELSLINE_ONLINE2 is set. OkByMandant stays True unless MANDANTEN_VERSION
	''' applies, in which case it follows ShowMandant. On an SQL client the line menu is hidden, and
	''' event export appears only with SQLSERVER and evt4-export.exe in AppDir.
	''' </summary>
	Private Sub Display_LineAndAufenthalt()
		If Not ELSLINE_ONLINE2 Then Exit Sub
		
		Dim OkByMandant As Boolean = True
		If MANDANTEN_VERSION Then
			OkByMandant = ShowMandant
		End If
		
		If SQLCLIENT Then
			mLine.Visible = False
			mLineStartVisible = False
			If Not SQLSERVER Then
				mDalbeVio_EvtExport.Visible = False
			Else
				mDalbeVio_EvtExport.Visible = OkByMandant And FileExists(AppDir & "evt4-export.exe")
				' "Datenbank-Admins erlaubt:"
				mDalbeVio_EvtExport.Enabled = UserIsDBA
			End If
		Else
			mLine.Visible = OkByMandant
			mLineStartVisible = OkByMandant And (MultiLine Or FileExists(AppDir & "elbemex.exe"))
			mDalbeVio_EvtExport.Visible = OkByMandant And FileExists(AppDir & "evt4-export.exe")
			' "Datenbank-Admins erlaubt:"
			mDalbeVio_EvtExport.Enabled = UserIsDBA
		End If
		mLine_Start.Visible = mLineStartVisible
		
		' Aufenthalt:
		mStamm_KomGeh.Visible = OkByMandant And FileExists(AppDir & "els4-komgeh.exe")
		mStamm_Aufenthalt.Visible = OkByMandant And FileExists(AppDir & "els4-aufenthalt.exe")
		mStamm_TempRechte.Visible = FileExists(AppDir & "els4-temprechte.exe")
		' The separator shows if at least one of the three optional entries is available.
		mStamm_x2.Visible = mStamm_Aufenthalt.Available Or mStamm_KomGeh.Available Or mStamm_TempRechte.Available
		' Requires ZUGRIFFSRECHT(26) to equal exactly 15, meaning bits 1, 2, 4 and 8 are all set;
		' for example, 14 disables the entry.
		mStamm_Aufenthalt.Enabled = (ZUGRIFFSRECHT(26) = 15) 'ALLOW_15
		mStamm_KomGeh.Enabled = mStamm_Aufenthalt.Enabled
		
		mDalbeVio_Alarm.Visible = OkByMandant And FileExists(AppDir & "els4-alarm.exe")
		mDalbeVio_x6.Visible = mDalbeVio_Alarm.Available
		mDalbeVio_Alarm.Enabled = (ZUGRIFFSRECHT(26) = 15) 'ALLOW_15
		
		' The port entry gets " " & LG(11) appended, unless line start is visible and MultiLine is
		' off.
		If mLineStartVisible And Not MultiLine Then
			mDalbeVio_SetPort.Text = mDalbeVio_SetPort.Tag
		Else
			' "..Linie n"
			mDalbeVio_SetPort.Text = CStr(mDalbeVio_SetPort.Tag) & " " & LG(11)
		End If
		' "Datenbank-Admins erlaubt:"
		mLine_Stop.Enabled = UserIsDBA
	End Sub
	
	''' <summary>
	''' Maps bits of ZUGRIFFSRECHT(ZGIndex) to commands: 2 is New, 4 is Edit and 8 is Delete, with
	''' toolbar items 8, 9 and 13 following. For example, a value of 6 enables New and Edit but not
	''' Delete. Refresh is always enabled.
	''' </summary>
	Public Sub EditModeEnableByAccess(ByVal ZGIndex As Integer)
		Dim tmpFlag As Boolean
		tmpFlag = ((ZUGRIFFSRECHT(ZGIndex) And 2) = &H2) ' "Element hinzufügen:"
		Me.mEditX_Enabled(Me.mEdit_EditMode_New) = tmpFlag
		tbToolBar.Items.Item(8).Enabled = tmpFlag
		tmpFlag = ((ZUGRIFFSRECHT(ZGIndex) And 4) = &H4)
		Me.mEditX_Enabled(Me.mEdit_EditMode_Edit) = tmpFlag ' "Element ändern:"
		tbToolBar.Items.Item(9).Enabled = tmpFlag
		tmpFlag = ((ZUGRIFFSRECHT(ZGIndex) And 8) = &H8)
		Me.mEditX_Enabled(Me.mEdit_EditMode_Delete) = tmpFlag ' "Element löschen:"
		tbToolBar.Items.Item(13).Enabled = tmpFlag
		
		Me.mView_Refresh.Enabled = True
		tbToolBar.Items.Item(20).Enabled = True '"Refresh"
	End Sub
	
	''' <summary>
	''' xbool switches every command; OnlyNewIsOk leaves only New and Refresh active. Paste also
	''' needs a nonzero lstItemCount and an lstItemIndex different from xUsedStammTypNr.
	''' </summary>
	Private Sub EditModeEnable(ByVal xbool As Boolean, ByVal OnlyNewIsOk As Boolean)
		
		Me.mEditX_Enabled(Me.mEdit_EditMode_New) = xbool
		tbToolBar.Items.Item(8).Enabled = xbool
		Me.mEditX_Enabled(Me.mEdit_EditMode_Edit) = xbool And Not OnlyNewIsOk ' "Element ändern:"
		tbToolBar.Items.Item(9).Enabled = xbool And Not OnlyNewIsOk
		Me.mEditX_Enabled(Me.mEdit_EditMode_Cut) = xbool And Not OnlyNewIsOk ' "Ausschneiden:"
		tbToolBar.Items.Item(10).Enabled = xbool And Not OnlyNewIsOk
		Me.mEditX_Enabled(Me.mEdit_EditMode_Copy) = xbool And Not OnlyNewIsOk ' "Kopieren:"
		tbToolBar.Items.Item(11).Enabled = xbool And Not OnlyNewIsOk
		Dim tmpFlag As Boolean = False
		If xbool Then
			If Not OnlyNewIsOk Then
				If lstItemCount <> 0 Then
					If lstItemIndex <> xUsedStammTypNr Then
						tmpFlag = True
					End If
				End If
			End If
		End If
		Me.mEditX_Enabled(Me.mEdit_EditMode_Paste) = tmpFlag And xbool And Not OnlyNewIsOk ' "Einfügen:"
		tbToolBar.Items.Item(12).Enabled = tmpFlag And xbool And Not OnlyNewIsOk
		Me.mEditX_Enabled(Me.mEdit_EditMode_Delete) = xbool And Not OnlyNewIsOk ' "Element löschen:"
		tbToolBar.Items.Item(13).Enabled = xbool And Not OnlyNewIsOk
		
		Me.mView_Refresh.Enabled = xbool
		tbToolBar.Items.Item(20).Enabled = xbool '"Refresh"
	End Sub
	
	''' <summary>
	''' Beeps if the key is not in tv1. Otherwise it selects the node, expands it only if it has
	''' direct children, scrolls it into view and runs tv1X_Click.
	''' </summary>
	Private Sub Select_RootItem(ByVal NodeKey As String)
		Dim tvTemp As System.Windows.Forms.TreeNode
		
		tvTemp = tv1.FindNode(NodeKey)
		
		If tvTemp Is Nothing Then
			BeepZ()
			Exit Sub
		Else
			tv1.NodeSelect(tvTemp)
			If tvTemp.GetNodeCount(False) > 0 Then
				NodeExpand(tvTemp)
			Else
				NodeUnExpand(tvTemp)
			End If
			tvTemp.EnsureVisible()
			tv1X_Click(False, False)
		End If
	End Sub
	
	Private Sub cbVonBis_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbVonBis.SelectedIndexChanged
		
		
		' A nonzero MousePointer marks work in progress, so events raised during loading return at
		' once. Setting 11 here and 0 at the end brackets the load.
		If MousePointer <> 0 Then Exit Sub
		
		MousePointer = 11
		
		If cbVonBis.ListIndex = -1 Then
			BeepZ()
		Else
			Dim tmpKey As Integer
			
			' The load key is read from cbVonBis.Tag, not from the chosen entry's index.
			tmpKey = ELS4_FCT.valI((cbVonBis.Tag))
			Call Get_Stamms_lv12(lv1, lv2, tmpKey, False)
			DoEditModeNew()
		End If
		
		MousePointer = 0
		
	End Sub
	
	Private Sub els4F_KeyDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		' Any modifier key cancels all handling, including F1. F1 works even when lv2 is empty,
		' but Insert and Delete need an lv2 tag other than "Key_nothing".
		If e.Shift Or e.Control Or e.Alt Then Exit Sub
		Select Case e.KeyCode
			Case System.Windows.Forms.Keys.F1
				Call ShowHelpContextID(HelpContextID)
		End Select
		If CStr(lv2.Tag) = "Key_nothing" Then Exit Sub
		Select Case e.KeyCode
			Case System.Windows.Forms.Keys.Insert
				If mEdit_EditMode_New.Enabled Then
					Call mEdit_EditMode_New_Click(mEdit_EditMode_New, New System.EventArgs())
				Else : BeepZ()
				End If
			Case System.Windows.Forms.Keys.Delete
				If mEdit_EditMode_Delete.Enabled Then
					' Before deleting, DoClick(False) is run on whichever list has focus, then the
					' delete handler acts.
					If lv1.Focused Then
						lv1.DoClick(False)
					ElseIf lv2.Focused Then 
						lv2.DoClick(False)
					End If
					Call mEdit_EditMode_Delete_Click(mEdit_EditMode_Delete, New System.EventArgs())
				Else : BeepZ()
				End If
		End Select
	End Sub
	
	Private Sub els4F_KeyPress(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		Dim x As Integer
		x = Asc(e.KeyChar)
		' Escape (27) returns to the logo unless lv2 is already empty, and the key is marked
		' handled either way.
		If x = 27 Then
			Select Case CStr(lv2.Tag)
				Case "Key_nothing"
				Case Else
					Call Show_Els4Logo()
			End Select
			e.Handled = True
		End If
	End Sub
	
	''' <summary>
	''' Turns automatic back-colour setting on for tv1, lv1 and lv2 while the form is active;
	''' Deactivate turns it off.
	''' </summary>
	Private Sub els4F_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
		tv1.DisableBackColorAutoSet = False
		lv1.DisableBackColorAutoSet = False
		lv2.DisableBackColorAutoSet = False
	End Sub
	
	Private Sub els4F_Deactivate(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Deactivate
		tv1.DisableBackColorAutoSet = True
		lv1.DisableBackColorAutoSet = True
		lv2.DisableBackColorAutoSet = True
	End Sub
End Class
