' Main window of the application: it fills its File and Help menus from the files and settings it
' finds, and shuts the program down in a fixed order. Unload releases the tree and list views,
' then the database and connections, then the global atoms and every secondary form whose loaded
' flag is set. It then stores the window layout and list options, clears its own state and closes
' the form. CheckDLLClientMenuItems and CheckELSClientMenuItems each hide all their menu entries
' first and then show one entry per client they find. CheckLicenseFile shows the license item only
' when the matching text file exists.
Partial Friend Class els4F
	Inherits System.Windows.Forms.Form
	#Region "Deklarationsteil"
	
	#Region "Control- und Formarrays"
	
	#Region "Zugriffsfunktion / Klassenobjekt / Klasseneigenschaften"
	
#End Region
	
	Public WithEvents mHelp_License As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mHelp As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mHelp_x2 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
	Public WithEvents mDalbeVio_PDAGate As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mDalbeVio_PDAGate_Start As System.Windows.Forms.ToolStripMenuItem
	''' <summary>
	''' The four import items are hidden by CheckDLLClientMenuItems and only shown again for an
	''' import DLL it finds; each item's Tag holds the client name built for that slot.
	''' </summary>
	Public WithEvents mFile_Import_DLLClient1 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mFile_Import_DLLClient2 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mFile_Import_DLLClient3 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mFile_Import_DLLClient4 As System.Windows.Forms.ToolStripMenuItem
	#End Region
	
	#Region "Konstanten"
	''' <summary>
	''' These key names are passed to SaveSetting in Unload, under the "Settings" section of
	''' ELS_4.AppTitle.
	''' </summary>
	Private Const els4_LEFT As String = "els4F_Left"
	Private Const els4_TOP As String = "els4F_Top"
	Private Const els4_WIDTH As String = "els4F_Width"
	Private Const els4_HEIGHT As String = "els4F_Height"
	Private Const els4_LV2_OK As String = "els4F_lv2_Ok"
	Private Const els4_LV1_LISTMODE As String = "els4F_lv1_ListMode"
	#End Region
	
	#Region "Timer und Windowsfunktionen"
	
	#Region "UnloadTimer"
	''' <summary>
	''' Arms UnloadTimer with a 40 ms interval and records ulUnload as the pending unload mode.
	''' </summary>
	Private Sub StartUnloadTimer()
		UnloadTimer.Interval = 40
		UnloadTimer.Enabled = True
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
	End Sub
	
	Public Sub Unload()
		If ELS_4.els4F_loaded Then
			
			' While lv2 is maximized, the menu item's own click handler is called before the lists
			' are cleared.
			If lv2_Maximized Then
				mView_lv2Maximized_Click(mView_lv2Maximized, New System.EventArgs())
			End If
			
			' The views are emptied and the root classes removed before any database or connection
			' is closed.
			ELS4_FCT.UnloadNewFindTvF(f0)
			ELS4_FCT.UnloadNewFindLvF(f1)
			ELS4_FCT.UnloadNewFindLvF(f2)
			tv1.Nodes.Clear()
			lv1.Items.Clear()
			lv2.Items.Clear()
			TVLV_FCT.Remove_RootClasses()
			
			' The Quadalin connection is only dropped in runtime-engine mode, and its flag is
			' cleared before the disconnect call.
			If ELS_4.IsRuntimeEngine Then
				ELS_4.IsQuadalinCon = False
				DATABASE.DisconnectQuadalin()
			End If
			
			DATABASE.DisconnectUser()
			DATABASE.Stop_els4db()
			
			' Each connection object is closed and then set to Nothing, so running Unload again
			' skips it. The references that dalbevio holds to those objects are cleared before
			' dalbevio itself is released.
			If DC.xComm1 IsNot Nothing Then
				DC.CloseComm(DC.xComm1)
				DC.xComm1 = Nothing
			End If
			
			If DC.xSock1 IsNot Nothing Then
				DC.CloseSock(DC.xSock1, False)
				DC.xSock1 = Nothing
			End If
			
			If DC.dalbevio IsNot Nothing Then
				DC.dalbevio.SockObject = Nothing
				DC.dalbevio.CommObject = Nothing
				DC.dalbevio = Nothing
			End If
			
			' An atom is deleted only when its stored string still finds the same atom number. The
			' delete call's return value is written back into the field, and the field is zeroed
			' again further down.
			If AtomAufenthalt Then
				If DECLARES.GlobalFindAtom(atomXA) = AtomAufenthalt Then AtomAufenthalt = DECLARES.GlobalDeleteAtom(AtomAufenthalt)
			End If
			
			If AtomKomGeh Then
				If DECLARES.GlobalFindAtom(atomXK) = AtomKomGeh Then AtomKomGeh = DECLARES.GlobalDeleteAtom(AtomKomGeh)
			End If
			
			If AtomTempRechte Then
				If DECLARES.GlobalFindAtom(atomTR) = AtomTempRechte Then AtomTempRechte = DECLARES.GlobalDeleteAtom(AtomTempRechte)
			End If
			
			If AtomAlarmView Then
				If DECLARES.GlobalFindAtom(atomAV) = AtomAlarmView Then AtomAlarmView = DECLARES.GlobalDeleteAtom(AtomAlarmView)
			End If
			
			If AtomEvtExport Then
				If DECLARES.GlobalFindAtom(atomEE) = AtomEvtExport Then AtomEvtExport = DECLARES.GlobalDeleteAtom(AtomEvtExport)
			End If
			
			' UBoundS of at least 0 means arX has elements, and then all three parallel arrays are
			' dropped together.
			If ELS_4.UBoundS(STAMM1.arX) >= 0 Then
				
				STAMM1.arX = Nothing
				STAMM1.grX = Nothing
				STAMM1.zuX = Nothing
			End If
			
			' Each secondary form is unloaded only if its loaded flag is set, so forms that were
			' never opened are not created here.
			If ELS_4.selectF_loaded Then
				My.Forms.selectF.Unload()
			End If
			
			If ELS_4.geraetenrF_loaded Then
				My.Forms.geraetenrF.Unload()
			End If
			
			If ELS_4.transpondernrF_loaded Then
				My.Forms.transpondernrF.Unload()
			End If
			
			If ELS_4.deviceF_loaded Then
				My.Forms.deviceF.Unload()
			End If
			
			If ELS_4.userF_loaded Then
				My.Forms.userF.Unload()
			End If
			
			If ELS_4.stammF_loaded Then
				My.Forms.stammF.Unload()
			End If
			
			If ELS_4.funktionF_loaded Then
				My.Forms.funktionF.Unload()
			End If
			
			If ELS_4.abteilungF_loaded Then
				My.Forms.abteilungF.Unload()
			End If
			
			If ELS_4.searchF_loaded Then
				My.Forms.searchF.Unload()
			End If
			
			If ELS_4.search1F_loaded Then
				My.Forms.search1F.Unload()
			End If
			
			If ELS_4.searchstammF_loaded Then
				My.Forms.searchstammF.Unload()
			End If
			
			If ELS_4.searchdeviceF_loaded Then
				My.Forms.searchdeviceF.Unload()
			End If
			
			If ELS_4.journalF_loaded Then
				My.Forms.journalF.Unload()
			End If
			
			If ELS_4.cardreadF_loaded Then
				My.Forms.cardreadF.Unload()
			End If
			
			If ELS_4.cardshowF_loaded Then
				My.Forms.cardshowF.Unload()
			End If
			
			If ELS_4.feiertagF_loaded Then
				My.Forms.feiertagF.Unload()
			End If
			
			If ELS_4.ferienF_loaded Then
				My.Forms.ferienF.Unload()
			End If
			
			If ELS_4.zeitzoneF_loaded Then
				My.Forms.zeitzoneF.Unload()
			End If
			
			If ELS_4.handheldF_loaded Then
				My.Forms.handheldF.Unload()
			End If
			
			If ELS_4.zeitauswF_loaded Then
				My.Forms.zeitauswF.Unload()
			End If
			
			If ELS_4.gruppeF_loaded Then
				My.Forms.gruppeF.Unload()
			End If
			
			' History window 1 is unloaded before window 0.
			If HISTORY1.historyFX_loaded(1) Then
				HISTORY1.historyFX(1).Unload()
			End If
			
			If HISTORY1.historyFX_loaded(0) Then
				HISTORY1.historyFX(0).Unload()
			End If
			
			If ELS_4.debugF_loaded Then
				My.Forms.debugF.Unload()
			End If
			
			If ELS_4.blacklistF_loaded Then
				My.Forms.blacklistF.Unload()
			End If
			
			' In debug mode, and only when not running remotely, the open form count is compared
			' with 2 plus the number of clients. If it differs, the names of all open forms are
			' shown in one message, joined with ", ".
			If ELS_4.DO_DEBUGMODE And Not ELS_4.IsRemoteApplication Then
				If My.Application.OpenForms.Count <> (2 + ELS_4.els4ClientCount) Then
					Dim c, i As Integer
					Dim exFormName As String = ""
					c = My.Application.OpenForms.Count
					For i = 0 To c - 1
						If exFormName = "" Then
							exFormName = My.Application.OpenForms(i).Name
						Else
							exFormName = exFormName & ", " & My.Application.OpenForms(i).Name
						End If
					Next 
					ELS4_FCT.MsgBox1(ELS4_FCT.Format2("OpenForms.Count=" & CStr(c), exFormName), MsgBoxStyle.Exclamation, "DEBUG")
				End If
			End If
			
			' Position and size are saved in twips only in the Normal state. A minimized window
			' stores 0 under els4F_WindowState instead, and a maximized window saves neither.
			If WindowState = System.Windows.Forms.FormWindowState.Normal Then
				SaveSetting(ELS_4.AppTitle, "Settings", els4_LEFT, CStr(ELS4_FCT.CTwipsX(Me.Left)))
				SaveSetting(ELS_4.AppTitle, "Settings", els4_TOP, CStr(ELS4_FCT.CTwipsY(Me.Top)))
				SaveSetting(ELS_4.AppTitle, "Settings", els4_WIDTH, CStr(ELS4_FCT.CTwipsX(Me.Width)))
				SaveSetting(ELS_4.AppTitle, "Settings", els4_HEIGHT, CStr(ELS4_FCT.CTwipsY(Me.Height)))
			ElseIf WindowState = System.Windows.Forms.FormWindowState.Minimized Then 
				SaveSetting(ELS_4.AppTitle, "Settings", "els4F_WindowState", CStr(0))
			End If
			SaveSetting(ELS_4.AppTitle, "Settings", ELS_4.DB_SERV & "_LastUser", LCase(ELS_4.bediener))
			' CInt(True) is -1, so Abs stores 1 for True and 0 for False.
			SaveSetting(ELS_4.AppTitle, "Settings", els4_LV2_OK, CStr(System.Math.Abs(CInt(lv2_Ok))))
			SaveSetting(ELS_4.AppTitle, "Settings", els4_LV1_LISTMODE, CStr(ELS4_FCT.CToVb6LvView(lv1.View)))
			
			' The file pattern is AppDir, then TS_SESSION_ID, then "*.$$$".
			ELS_4.KillX(ELS_4.AppDir & ELS_4.TS_SESSION_ID & "*.$$$")
			
			atomXA = ""
			atomXK = ""
			atomTR = ""
			atomAV = ""
			atomEE = ""
			
			AtomAufenthalt = 0
			AtomKomGeh = 0
			AtomTempRechte = 0
			AtomAlarmView = 0
			AtomEvtExport = 0
			
			NeedToActualizeTv1 = False
			ShowLogo = False
			lv2_Ok = False
			lv2_Maximized = False
			
			ELS_4.AppHelpFile = ""
		End If
		
		' The unload mode is set and the form closed even when els4F_loaded is False.
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		
		Me.Close()
	End Sub
	#End Region
	#End Region
	
	#Region "Variablen"
	#End Region
	
	#Region "Eigenschaft Mauszeigerart und HelpContextID"
	Public Property HelpContextID() As Integer
		
		Get
			HelpContextID = FormHelpContextID
		End Get
		Set(ByVal Value As Integer)
			FormHelpContextID = Value
		End Set
	End Property
	Public Property MousePointer() As Integer
		
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal Value As Integer)
			FormMousePtr = Value
			' Only pointer values 0, 11 and 13 map to a cursor, and any other value raises VB
			' error 5. The field is assigned before this check, so after an error the getter
			' returns the rejected value.
			Select Case FormMousePtr
				Case 0
					Cursor = System.Windows.Forms.Cursors.Default
				Case 11
					Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case 13
					Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property
	#End Region
	
	#Region "globale Programmvariablen"
	#End Region
	
	#End Region
	
	#Region "Laden der Benutzeroberfläche"
	Private Sub CheckDLLClientMenuItems()
		Dim ImportDLL As String
		Dim j As Integer
		Dim WkImportKey As String
		
		' Every import entry is hidden first, so the Import menu and its separator stay hidden
		' unless at least one DLL is found. In the demo version the method exits with everything
		' hidden.
		mFile_Import.Text = "&" & ELS_4.LG(1454)
		mFile_Import.Visible = False
		
		mFile_x2.Visible = False
		mFile_Import_DLLClient1.Visible = False
		mFile_Import_DLLClient2.Visible = False
		mFile_Import_DLLClient3.Visible = False
		mFile_Import_DLLClient4.Visible = False
		
		If ELS_4.DEMO_VERSION Then Exit Sub
		
		j = 1
		Do 
			' The key is "45" followed by the slot number: slot 1 gives "451" and slot 4 gives
			' "454". The same key builds both the DLL file name checked in AppDir and the Tag.
			WkImportKey = CStr(4) & CStr(5) & CStr(j)
			ImportDLL = ELS_4.AppDir & ELS4_FCT.using1S("importCli#.dll", WkImportKey)
			If ELS_4.FileExists(ImportDLL, False) Then
				' Slots 1 to 3 take their captions from LG entries 1455 to 1457, while slot 4 uses
				' a fixed caption.
				Select Case j
					Case 1
						mFile_Import_DLLClient1.Text = "&" & ELS_4.LG(1455)
						mFile_Import_DLLClient1.Tag = ELS4_FCT.using1S("importCli#.ELS_Client", WkImportKey)
						mFile_Import_DLLClient1.Visible = True
						mFile_Import.Visible = True
						mFile_x2.Visible = True
					Case 2
						mFile_Import_DLLClient2.Text = "&" & ELS_4.LG(1456)
						mFile_Import_DLLClient2.Tag = ELS4_FCT.using1S("importCli#.ELS_Client", WkImportKey)
						mFile_Import_DLLClient2.Visible = True
						mFile_Import.Visible = True
						mFile_x2.Visible = True
					Case 3
						mFile_Import_DLLClient3.Text = "&" & ELS_4.LG(1457)
						mFile_Import_DLLClient3.Tag = ELS4_FCT.using1S("importCli#.ELS_Client", WkImportKey)
						mFile_Import_DLLClient3.Visible = True
						mFile_Import.Visible = True
						mFile_x2.Visible = True
					Case 4
						mFile_Import_DLLClient4.Text = "&<Undefinierter>-Import"
						mFile_Import_DLLClient4.Tag = ELS4_FCT.using1S("importCli#.ELS_Client", WkImportKey)
						mFile_Import_DLLClient4.Visible = True
						mFile_Import.Visible = True
						mFile_x2.Visible = True
				End Select
			End If
			
			j = j + 1
		Loop While j <= 4
	End Sub
	
	''' <summary>
	''' FenvoLioCliFound is only ever set to True here, never reset, so the caller must set it to
	''' False first.
	''' </summary>
	Private Sub CheckELSClientMenuItems(ByRef FenvoLioCliFound As Boolean)
		Dim CliShowName, CliFileName As String
		Dim CliIndex, Pos As Integer
		Dim addit As Boolean
		
		mFile_ELS_Client1.Visible = False
		mFile_ELS_Client2.Visible = False
		mFile_ELS_Client3.Visible = False
		mFile_ELS_Client4.Visible = False
		mFile_x3.Visible = False
		
		If ELS_4.DEMO_VERSION Then Exit Sub
		' Client entries are listed only when access rights 2 and 10 both equal 15.
		If USER1.ZUGRIFFSRECHT(2) <> 15 Then Exit Sub
		If USER1.ZUGRIFFSRECHT(10) <> 15 Then Exit Sub
		
		CliIndex = 1
		Do 
			' Settings keys ELS_Client1 to ELS_Client4 are read, and an empty or missing value
			' skips that slot.
			CliFileName = ELS_4.SearchIniString(ELS_4.ELS4_Inifile, "Settings", "ELS_Client" & CStr(CliIndex), "")
			If CliFileName <> "" Then
				Pos = InStr(1, CliFileName, ".", CompareMethod.Text)
				' A dot at position 1 or no dot at all skips the entry. The menu slot always
				' matches CliIndex, so a skipped key leaves a gap rather than moving later entries
				' up.
				If Pos > 1 Then
					addit = True
					' A dot at position 11 means a ten-character base name, which is compared with
					' importCli1 to importCli4. For example, "importCli2.ELS_Client" is not listed
					' here, while "Foo.ELS_Client" has its dot at 4 and is listed.
					If Pos = 11 Then
						Dim i As Integer
						i = 1
						Do 
							If ELS4_FCT.StrEqual(Microsoft.VisualBasic.Left(CliFileName, 10), "importCli" & CStr(i)) Then addit = False : Exit Do
							i = i + 1
						Loop While i <= 4
					End If
					If addit Then
						CliShowName = Microsoft.VisualBasic.Left(CliFileName, Pos - 1)
						' The caption is the text before the dot, for example "Foo", unless an
						' ELS_ClientN_Title setting overrides it.
						CliShowName = ELS_4.SearchIniString(ELS_4.ELS4_Inifile, "Settings", "ELS_Client" & CStr(CliIndex) & "_Title", CliShowName)
						If ELS4_FCT.StrEqual(CliFileName, "FenvoLioCli.ELS_Client") Then
							FenvoLioCliFound = True
						End If
						
						Select Case CliIndex
							Case 1
								mFile_ELS_Client1.Text = CliShowName
								mFile_ELS_Client1.Tag = CliFileName
								mFile_ELS_Client1.Visible = True
								mFile_x3.Visible = True
							Case 2
								mFile_ELS_Client2.Text = CliShowName
								mFile_ELS_Client2.Tag = CliFileName
								mFile_ELS_Client2.Visible = True
								mFile_x3.Visible = True
							Case 3
								mFile_ELS_Client3.Text = CliShowName
								mFile_ELS_Client3.Tag = CliFileName
								mFile_ELS_Client3.Visible = True
								mFile_x3.Visible = True
							Case 4
								mFile_ELS_Client4.Text = CliShowName
								mFile_ELS_Client4.Tag = CliFileName
								mFile_ELS_Client4.Visible = True
								mFile_x3.Visible = True
						End Select
					End If
				End If
			End If
			
			CliIndex = CliIndex + 1
		Loop While CliIndex <= 4
	End Sub
	
	Private Sub CheckLicenseFile()
		Dim LicenseFile As String
		
		If ELS_4.DEMO_VERSION Then
			mHelp_License.Visible = False
			Exit Sub
		End If
		
		' When xLG_PG is 1 the file name is Lizenz.txt, and otherwise it is License.txt. The Help
		' item is visible only if that file exists in AppDir.
		If ELS_4.xLG_PG = 1 Then
			LicenseFile = "Lizenz.txt"
		Else
			LicenseFile = "License.txt"
		End If
		
		mHelp_License.Visible = ELS_4.FileExists(ELS_4.AppDir & LicenseFile, False)
	End Sub
	#End Region
	
End Class
