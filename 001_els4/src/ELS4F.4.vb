' Runs the one-time startup of the main form once it is first shown. It settles the connection
' role, reads settings from the database and the ini file, builds the tree, and then enables,
' shows or relabels menu items and toolbar buttons from the access-right slots and product variant
' flags. The steps must stay in this order because later steps test flags set by earlier ones,
' such as MultiLine, ELSLINE_ONLINE2, UserIsDBA, NoHKs2 and NoHKs3. Any failed read jumps to one
' shared exit that unloads this form and loginF. LoadForm lets other code run the Load handler
' directly.
Option Strict Off
Option Explicit On

Imports System.IO


Partial Class els4F
   Inherits System.Windows.Forms.Form

#Region "Form Events"

   Private Sub els4F_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
      ' Static, so the value survives between calls; any later Shown event returns at once and the
      ' startup never runs twice.
      Static Done As Boolean
      Dim Ini_DbName As Boolean
      ' NoHKs0 is filled by Get_Stamm_Typen and NoHKs2 by CheckELSClientMenuItems. NoHKs3 is first
      ' True only while all five master-type rights are nonzero, and is later reused as a
      ' visibility condition.
      Dim NoHKs0 As Boolean
      Dim NoHKs2 As Boolean
      Dim NoHKs3 As Boolean
      Dim n As Integer
      ' Set by NetworkCardCount; it decides whether the ini address LocalHostIP2 is passed to
      ' xSock1.
      Dim x1 As Boolean = False
      Dim s1 As Boolean = False
      Dim bVisible As Boolean
      Dim sErr As String
      Dim sHostIP As String
      Dim s As String

      If Done Then Exit Sub
      Done = True

      ' Called here with mode 1. The BUT and default branches near the end call xTimer2(0, 2) and
      ' pump events until it returns True, so these calls belong together.
      xTimer2(800, 1)

      ' Reset to 0 only on the success path; the exit path unloads the form instead.
      MousePointer = 11
      DoEditModeNone()

      LoadingForm = False
      picELS.Visible = True
      Me.Refresh()
      lv2.Tag = "Key_nothing"

      ' The login name is compared with a fixed account name that depends on the database engine
      ' in use.
      If USE_FBSQL Then
         UserIsQuadalin = (bediener = "SYSDBA")
      Else
         UserIsQuadalin = (bediener = "QUADALIN")
      End If

      IsQuadalinCon = UserIsQuadalin
      IsRuntimeEngine = CheckForRuntime()
      ' On the runtime engine the connection is switched to that account. A failure goes to
      ' Exit_Load, which shares its code with Exit_Load1.
      If (IsRuntimeEngine) Then
         If Not ConnectAsQuadalin() Then GoTo Exit_Load

         IsQuadalinCon = True
      End If

      ' From here on, Ini_DbName is checked after each call that receives it and is treated as a
      ' failure flag that ends the startup.
      DB_NAME = Get_DatabaseName(Ini_DbName)
      If Ini_DbName Then GoTo Exit_Load1


      UserIsDBA = Get_User_DBAauth(bediener, False)

      If Not Get_ELS_Config() Then GoTo Exit_Load1

      MS_CheckIfRemoteServer()

      ' An ini check turns on each of these two features, and debug mode alone also turns both on.
      RFNM_eXtendedDevices = Check_RFNM_eXtendedDevices_IniFile()
      If Not RFNM_eXtendedDevices Then
         RFNM_eXtendedDevices = DO_DEBUGMODE
      End If

      RFNM_IOConfig = Check_RFNM_IOConfig_IniFile()
      If Not RFNM_IOConfig Then
         RFNM_IOConfig = DO_DEBUGMODE
      End If

      If Not Read_Lines() Then GoTo Exit_Load1

      ' Example: online with no SQL client or server and xLineCount = 1 gives False, so the ini
      ' file still gets a chance to force multi-line. SingleLine is True only when the line is
      ' online and MultiLine ended up False.
      MultiLine = (ELSLINE_ONLINE2 And (SQLCLIENT Or SQLSERVER Or (xLineCount > 1)))
      If Not MultiLine Then
         MultiLine = Check_MultiLine_IniFile()
      End If

      SingleLine = (ELSLINE_ONLINE2 And Not MultiLine)

      s = ""
      ' The checks are made one after another, so if several flags are set the later one wins:
      ' FBSQL over MSSQL over ODBC.
      If (USE_ODBC) Then
         s = "ODBC - "
      End If

      If (USE_MSSQL) Then
         s = "MSSQL - "
      End If

      If (USE_FBSQL) Then
         s = "FBSQL - "
      End If

      ' With Option Strict Off, a nonzero AddTimeout2 counts as True, and the value is put into
      ' the caption.
      If DC.AddTimeout2 Then s = s & using1I("(#ms) - ", DC.AddTimeout2)
      Me.Text = ELS4_INFO & s & KUNDEN_NAME & using1S(" [#]", bediener)
      If DO_DEBUGMODE Then
         Me.Text = Format2(Me.Text, "DEBUG")
      End If
      ' Tag keeps a copy of the finished caption.
      Tag = Me.Text

      ' The tree is built before the access checks because Check_RootItem later adjusts these root
      ' items.
      Add_RootItems(RootNode)
      NodeExpand(RootNode)
      tv1.Refresh()
      tv1X_Click(False, False)

      ' The S4 setting decides xLG_DB. If it is empty, the program language is used and s stays
      ' empty.
      s = Read_VarConfig("S4", Ini_DbName)
      If Ini_DbName Then GoTo Exit_Load1

      If s = "" Then
         xLG_DB = xLG_PG

      Else
         xLG_DB = StringToInt(s, 1, 1, 7)
         ' A parsed value of 7 is handled like an unset value: s is cleared and xLG_DB becomes 1,
         ' so Update_LGTables also runs below. A stored "3" keeps xLG_DB = 3 and skips the update.
         If (xLG_DB = 7) Then
            s = ""
            xLG_DB = 1
         End If
      End If

      If Not Read_EventDesc() Then GoTo Exit_Load1

      ' This runs only after Read_EventDesc, and only when no usable S4 value was found.
      If s = "" Then
         Update_LGTables()
      End If

      If Not Get_Stamm_Typen(NoHKs0) Then GoTo Exit_Load1
      If Not Get_Device_Typen() Then GoTo Exit_Load1

      ' Only a DBA gets properties, language, toolbar item 5, upgrade and backup.
      mFile_Properties.Enabled = UserIsDBA
      mFile_Language.Enabled = UserIsDBA
      tbToolBar.Items(5).Visible = UserIsDBA
      CheckDLLClientMenuItems()
      CheckELSClientMenuItems(NoHKs2)

      mFile_SelectMandant.Visible = ShowMandant
      mFile_InsertMandant.Visible = ShowMandant
      mFile_x4.Visible = ShowMandant
      SelectMandantOk = ShowMandant

      mFile_DbBackup.Enabled = UserIsDBA
      mFile_DbBackup.Visible = Not USE_FBSQL
      mFile_x5.Visible = Not USE_FBSQL
      ' On MSSQL, backup also needs MSSQL_2005 and SQLSERVER, on top of DBA rights.
      If USE_MSSQL Then
         mFile_DbBackup.Enabled = UserIsDBA AndAlso MSSQL_2005 AndAlso SQLSERVER
      End If

      ' Each configuration item needs a nonzero value in its rights slot (1, 2, 4 or 5).
      ' Check_RootItem gets the same flag so the tree root matches the menu. Group follows the
      ' device item.
      mConfig_Timezone.Enabled = (ZUGRIFFSRECHT(1) <> 0)
      Check_RootItem("tvlv-zzone", mConfig_Timezone.Enabled, tv1, lv1)

      mConfig_Line.Enabled = (ZUGRIFFSRECHT(2) <> 0)
      Check_RootItem("tvlv-line", mConfig_Line.Enabled, tv1, lv1)

      mConfig_Hheld.Enabled = (ZUGRIFFSRECHT(2) <> 0)
      Check_RootItem("tvlv-hheld", mConfig_Hheld.Enabled, tv1, lv1)

      mConfig_Area.Enabled = (ZUGRIFFSRECHT(2) <> 0)
      Check_RootItem("tvlv-area", mConfig_Area.Enabled, tv1, lv1)

      mConfig_Device.Enabled = (ZUGRIFFSRECHT(2) <> 0)
      Check_RootItem("tvlv-geraet", mConfig_Device.Enabled, tv1, lv1)

      mConfig_Device_AS.Enabled = (ZUGRIFFSRECHT(2) <> 0)
      Check_RootItem("tvlv-geraet_MX", mConfig_Device_AS.Enabled, tv1, lv1)

      mConfig_Device_X1.Enabled = (ZUGRIFFSRECHT(2) <> 0)
      Check_RootItem("tvlv-geraet_X1", mConfig_Device_X1.Enabled, tv1, lv1)

      mConfig_Device_X0.Enabled = (ZUGRIFFSRECHT(2) <> 0)
      Check_RootItem("tvlv-geraet_X0", mConfig_Device_X0.Enabled, tv1, lv1)

      mConfig_Group.Enabled = mConfig_Device.Enabled
      Check_RootItem("tvlv-gruppe", mConfig_Group.Enabled, tv1, lv1)

      mConfig_Holiday.Enabled = (ZUGRIFFSRECHT(4) <> 0)
      Check_RootItem("tvlv-ftagkl", mConfig_Holiday.Enabled, tv1, lv1)

      mConfig_Summertime.Enabled = (ZUGRIFFSRECHT(5) <> 0)
      Check_RootItem("tvlv-szeit", mConfig_Summertime.Enabled, tv1, lv1)

      mConfig_Upgrade.Enabled = UserIsDBA

      NoHKs3 = True
      StammtypenSelect = "" : StammtypenSelectX = 0 : StammtypenUpdateX = 0
      ' Master types 0 to 4 use rights slots 10 to 14. Any disabled type clears NoHKs3. Update
      ' rights test the ZRSET bit, not just a nonzero value.
      For n = 0 To 4
         mStamm_Typen(n).Enabled = (ZUGRIFFSRECHT(10 + n) <> 0)
         If Not mStamm_Typen(n).Enabled Then NoHKs3 = False
         ' Example: with types 0 and 2 enabled, the string is "," & str0(0, 2) & "," & str0(2, 2)
         ' and the count is 2. Mid below strips the leading comma, and it leaves "" when no type
         ' is enabled.
         If mStamm_Typen(n).Enabled Then StammtypenSelect = StammtypenSelect & "," & str0(n, 2) : StammtypenSelectX = StammtypenSelectX + 1
         StammTypUpdOk(n) = (ZUGRIFFSRECHT(10 + n) And ZRSET) > 0
         If StammTypUpdOk(n) Then StammtypenUpdateX = StammtypenUpdateX + 1
      Next n
      StammtypenSelect = Mid(StammtypenSelect, 2)

      ' The demo build disables the device commands. Otherwise slots 20 to 25 must equal exactly
      ' 15, unlike the nonzero tests used elsewhere.
      If (DEMO_VERSION) Then
         mDalbeVio_WriteData.Enabled = False
         mDalbeVio_PDAGate.Enabled = False
         mDalbeVio_PDAGate.Visible = False

         mDalbeVio_ReadEvents.Enabled = False
         mDalbeVio_History.Enabled = False
         mDalbeVio_ReadCards.Enabled = False
         mDalbeVio_ShowCards.Enabled = False
         mExcCom_ShowCards.Enabled = False
         mDalbeVio_SetPort.Enabled = False
         mDalbeVio_Search.Enabled = False
      Else
         mDalbeVio_WriteData.Enabled = (ZUGRIFFSRECHT(20) = 15)
         mDalbeVio_PDAGate.Enabled = (ZUGRIFFSRECHT(20) = 15)
         mDalbeVio_PDAGate.Visible = XXX_PDA_DEVICES

         ' The start item is enabled only if the helper executable is in AppDir.
         mDalbeVio_PDAGate_Start.Enabled = File.Exists(AppDir & "els4-pdaGate.exe")

         mDalbeVio_ReadEvents.Enabled = (ZUGRIFFSRECHT(21) = 15)
         mDalbeVio_History.Enabled = (ZUGRIFFSRECHT(22) = 15)

         mDalbeVio_ReadCards.Enabled = (ZUGRIFFSRECHT(23) = 15)
         mDalbeVio_ShowCards.Enabled = (ZUGRIFFSRECHT(24) = 15)
         mExcCom_ShowCards.Enabled = mDalbeVio_ShowCards.Enabled
         mExcCom_ShowCards.Visible = ExcelAvailable
         mDalbeVio_SetPort.Enabled = (ZUGRIFFSRECHT(25) = 15)
         mDalbeVio_Search.Enabled = (ZUGRIFFSRECHT(2) <> 0)
         tbToolBar.Items(23).Visible = mDalbeVio_Search.Enabled

         ' When online, LG(11) is added to two captions, and s is reused as a scratch string.
         If (ELSLINE_ONLINE2) Then
            s = mDalbeVio_ReadEvents.Text
            mDalbeVio_ReadEvents.Text = s & " " & LG(11)
            mDalbeVio_ReadEvents.Visible = Not PentagonOnly

            s = mDalbeVio_ReadCards.Text
            mDalbeVio_ReadCards.Text = s & " " & LG(11)

            Display_LineAndAufenthalt()

            mLine_Properties.Enabled = (ZUGRIFFSRECHT(2) <> 0)
         End If
      End If

      ' These context flags copy the menu states computed above, so they must come after them.
      mEditX_Enabled(mEdit_ShowCards) = mDalbeVio_ShowCards.Enabled
      mEditX_Enabled(mEdit_WriteData) = mDalbeVio_WriteData.Enabled
      mEditX_Enabled(mEdit_ReadEvents) = mDalbeVio_ReadEvents.Enabled

      mDalbeVio_x3.Visible = False
      mDalbeVio_KdsZuo.Visible = False

      mDalbeVio_KdsZuo.Text = "<!>"

      mJournal_Anzeigen.Enabled = (ZUGRIFFSRECHT(30) = 15)

      mZeitausw.Visible = KOMGEH
      mZeitausw_Anzeigen.Enabled = (ZUGRIFFSRECHT(31) = 15)

      CheckLicenseFile()

      ' Connect is available when either writing data or reading events is allowed.
      mEditX_Enabled(mEdit_Connect) = (mDalbeVio_WriteData.Enabled Or mDalbeVio_ReadEvents.Enabled)
      mEditX_Enabled(mEdit_GroupMembers) = NoHKs3

      mStamm_TempRechte.Enabled = NoHKs3
      mStamm_TrsProgCheck.Enabled = NoHKs3
      mStamm_Blacklist.Enabled = NoHKs3

      ' NoHKs3 has already been used for enabling, and is now overwritten with the visibility
      ' condition for the three master items.
      NoHKs3 = (PRO_TRSMODE_INTELLIGENT AndAlso (Not mandant.MandantSel))
      mStamm_x3.Visible = NoHKs3
      mStamm_TrsProgCheck.Visible = NoHKs3
      mStamm_Blacklist.Visible = NoHKs3

      ' Reads mEdit_Connect.Enabled after it was set through mEditX_Enabled two steps earlier.
      mEditX_Enabled(mEdit_HheldMode) = mEdit_Connect.Enabled

      ' The print form file name includes the program language code, and the item is enabled only
      ' if that file exists.
      s = AppDir & using1S("Form01#.rtf", xLG_xx(xLG_PG))
      mEditX_Enabled(mEdit_PrintForm) = FileExists(s, False)

      mEditX_Enabled(mEdit_PrintCSV) = Not DEMO_VERSION

      n = CToVb6LvView(lv1.View)
      ' Toolbar buttons from index 15 onward correspond to the list view modes, so the current
      ' view's button is checked, and its Ansicht menu item, as mView_ListMode_Click checks both.
      CType(tbToolBar.Items(n + 15), System.Windows.Forms.ToolStripButton).Checked = True
      mView_ListMode(n).Checked = True

      ' Ini and database list limits are each parsed with a fixed default and range.
      MaxListTrspndr = StringToInt(SearchIniString(ELS4_Inifile, "Settings", "SplitStammData", "@"), 1000, 500, 2000)
      MaxListEntries = StringToInt(Read_VarConfig("S1", Ini_DbName), 1000, 100, 5000)
      If Ini_DbName Then GoTo Exit_Load1

      MaxListMonths = StringToInt(Read_VarConfig("S2", Ini_DbName), 3, 1, 24)
      If Ini_DbName Then GoTo Exit_Load1


      ' When online, no deletion state is tracked. Otherwise a nonempty D1 means a deletion date
      ' is stored, and the user is warned, with that date converted, if today fails
      ' CheckIfEventInDateRange.
      If (ELSLINE_ONLINE2) Then
         EventDeleteDone = False
      Else
         s = Read_VarConfig("D1", Ini_DbName)
         If Ini_DbName Then GoTo Exit_Load1

         EventDeleteDone = (s <> "")
         If (EventDeleteDone) Then
            If Not CheckIfEventInDateRange(DateToInteger(), False) Then
               s = using1S(LG(975), DateDbToGr(s)) & vbCrLf
               s = s & "( ELS internal name: EVENTS_DELETED_DATE )"

               BeepZ()
               MsgBoxDbg(s, MsgBoxStyle.Exclamation, "")
            End If
         End If
      End If

      ' S3 is a bit mask. Example: 3 allows insert and single delete but not delete-all, and 5
      ' allows insert and delete-all.
      n = StringToInt(Read_VarConfig("S3", Ini_DbName), 0, 0, 7)
      If Ini_DbName Then GoTo Exit_Load1

      ' Indexed mode forces the mask to 3 and writes it back only when the stored value differs.
      If (PRO_TRSMODE_INDIZIERT) Then
         If n <> 3 Then
            n = 3
            If Not Write_VarConfig("S3", n, True) Then GoTo Exit_Load1
         End If
      End If

      MASTERCARD_INSERT_OK = ((n And 1) = 1)
      MASTERCARD_DELETE_1_OK = ((n And 2) = 2)
      MASTERCARD_DELETE_ALL_OK = ((n And 4) = 4)
      AutoDbMasterCard = n

      ' Each label uses its stored text. When that is empty, a language string is picked by device
      ' or version flag, and the first matching flag wins.
      karte = Read_VarConfig("C1", Ini_DbName)
      If Ini_DbName Then GoTo Exit_Load1

      If karte = "" Then
         If (XXX_ELS_DEVICES Or XXX_V10_DEVICES Or XXX_OEM_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES) Then
            karte = LG(1019)

         ElseIf XXX_BUT_DEVICES Then
            karte = LG(1235)

         Else
            karte = LG(12)

         End If
      End If

      leser = Read_VarConfig("C2", Ini_DbName)
      If Ini_DbName Then GoTo Exit_Load1

      If leser = "" Then
         If (V10_VERSION) Then
            leser = LG(1020)

         Else
            leser = LG(13)

         End If
      End If

      gruppe = Read_VarConfig("C3", Ini_DbName)
      If Ini_DbName Then GoTo Exit_Load1

      If gruppe = "" Then
         gruppe = LG(899)
      End If

      BattDepassivParams4 = Read_VarConfig(BATTERY_DEPASSIV_PARAMS, Ini_DbName)
      If Ini_DbName Then GoTo Exit_Load1

      ' C7 holds DB_SERV and PC_NAME joined by ";". It is rewritten only when it differs, so an
      ' unchanged setup causes no write.
      If (PRO_TRSMODE_INTELLIGENT AndAlso SQLSERVER) Then
         s = Read_VarConfig("C7", Ini_DbName)
         If Ini_DbName Then GoTo Exit_Load1

         sErr = DB_SERV & ";" & PC_NAME
         If sErr <> s Then
            If Not Write_VarConfig("C7", AddHk(sErr), True) Then GoTo Exit_Load1
         End If
      End If

      ' UCase makes the stored marker match case-insensitively.
      s = UCase(Read_VarConfig("C8", Ini_DbName))
      If Ini_DbName Then GoTo Exit_Load1

      FENVOLIO_VERSION = StrEqual(s, "FENVOLIO")
      ' When the marker is missing but NoHKs2 was set, the marker is stored and the flag is turned
      ' on for this session.
      If Not FENVOLIO_VERSION Then
         If NoHKs2 Then
            If Not Write_VarConfig("C8", AddHk("FENVOLIO"), True) Then GoTo Exit_Load1
            FENVOLIO_VERSION = True
         End If
      End If


      If Not Get_DB_I8_VERSION() Then
         GoTo Exit_Load1
      End If

      ' Multi-line shows the line configuration item and single-line shows line properties. The
      ' mandant version also requires ShowMandant for each, and the separator follows the
      ' properties item.
      mConfigLineVisible = (ELSLINE_ONLINE2 And MultiLine)
      If (mConfigLineVisible) Then
         If (MANDANTEN_VERSION) Then
            mConfigLineVisible = ShowMandant
         End If
      End If

      mConfig_Line.Visible = mConfigLineVisible

      bVisible = (ELSLINE_ONLINE2 And Not MultiLine)
      mLine_Properties.Visible = bVisible
      If (bVisible) Then
         If (MANDANTEN_VERSION) Then
            mLine_Properties.Visible = ShowMandant
         End If
      End If

      mLine_x1.Visible = mLine_Properties.Visible

      ' The area layout swaps the plain device item for the area, handheld and device variants.
      mConfig_Hheld.Visible = (USE_AREA_ZUO And (Not PentagonOnly Or XXX_ACM_LESER))

      mConfig_Area.Visible = USE_AREA_ZUO

      mConfig_Device.Visible = Not USE_AREA_ZUO
      mConfig_Device_AS.Visible = (USE_AREA_ZUO And AUSSENSTELLEN)

      ' The captions of X1 and X0 swap between a plain and a formatted string depending on whether
      ' the line is online.
      bVisible = USE_AREA_ZUO
      mConfig_Device_X1.Visible = bVisible
      If bVisible Then
         If (ELSLINE_ONLINE2) Then
            mConfig_Device_X1.Text = Format2(LG(1022), LG(1029))
         Else
            mConfig_Device_X1.Text = LG(1024)
         End If
      End If

      bVisible = USE_AREA_ZUO
      mConfig_Device_X0.Visible = bVisible
      If bVisible Then
         If (ELSLINE_ONLINE2) Then
            mConfig_Device_X0.Text = LG(1026)
         Else
            mConfig_Device_X0.Text = Format2(LG(1028), LG(1029))
         End If
      End If

      mConfig_Group.Visible = XXX_GRUPPEN
      mConfig_Holiday.Visible = XXX_FEIERTAGE
      mConfig_Summertime.Visible = (XXX_ELS_DEVICES Or XXX_PTG_DEVICES)

      mStamm.Visible = XXX_TRANSPONDER
      ' Toolbar item 22 is shown only when Get_Stamm_Typen set NoHKs0.
      If NoHKs0 Then
         tbToolBar.Items(22).Visible = XXX_TRANSPONDER
      End If

      mDalbeVio_ReadCards.Visible = (XXX_ELS_DEVICES Or XXX_OEM_DEVICES Or XXX_BUT_DEVICES Or XXX_ACM_DEVICES Or XXX_PRO_DEVICES)

      ' Item 22 gets image 2 unless BUT_VERSION changes it. Item 23 gets its image from the first
      ' matching variant, or 1 if none matches.
      tbToolBar.Items(22).ImageIndex = 2
      If (V10_VERSION) Then
         tbToolBar.Items(23).ImageIndex = 17

      ElseIf (OEM_VERSION) Then
         tbToolBar.Items(23).ImageIndex = 18


      ElseIf (BUT_VERSION) Then
         tbToolBar.Items(22).ImageIndex = 20
         tbToolBar.Items(23).ImageIndex = 19

      ElseIf (ACM_VERSION) Then
         tbToolBar.Items(23).ImageIndex = 22

      ElseIf (PRO_VERSION) Then
         tbToolBar.Items(23).ImageIndex = 23

      ElseIf (XXX_PTG_DEVICES) Then
         tbToolBar.Items(23).ImageIndex = 21

      Else
         tbToolBar.Items(23).ImageIndex = 1

      End If


      s1 = ExcelAvailable

      If Not Read_ZEBucDesc() Then GoTo Exit_Load1

      If Not Read_TransponderDesc() Then GoTo Exit_Load1

      If Not Get_Handhelds_hDevice_04() Then GoTo Exit_Load1

      KartenNrLen = Get_KartenLen(Ini_DbName)
      If Ini_DbName Then GoTo Exit_Load1

      LeserNrLen = Get_LeserLen(Ini_DbName)
      If Ini_DbName Then GoTo Exit_Load1

      ' If the person count exceeds MAX_PERSON, the user is warned and CheckTransponder is set,
      ' but the startup goes on.
      n = Get_Count("quadalin.Stamms", "", 0, Ini_DbName)
      If Ini_DbName Then GoTo Exit_Load1

      If n > MAX_PERSON Then
         s = LG(14) & vbCrLf
         s = s & using1S(LG(15), n) & vbCrLf
         s = s & using1I(LG(16), MAX_PERSON)

         MsgBoxDbg(s, MsgBoxStyle.Exclamation, "")
         CheckTransponder = True
      End If

      ' Three COM ports are read from the ini file, each parsed with default 1.
      xxCOM(1) = StringToInt(SearchIniString(ELS4_Inifile, "Settings", "Handheld_ComPort", "@"), 1, 1, 8)
      xxCOM(2) = StringToInt(SearchIniString(ELS4_Inifile, "Settings", "DeviceXX_ComPort", "@"), 1, 1, 8)
      xxCOM(3) = StringToInt(SearchIniString(ELS4_Inifile, "Settings", "Mod_ISDN_ComPort", "@"), 1, 1, 8)


      IRDongle1 = StringToInt(SearchIniString(ELS4_Inifile, "Settings", "Handheld_IRDongle", "@"), 0, 0, 0)

      ' When online, the second dongle setting is ignored and forced to 0.
      If (ELSLINE_ONLINE2) Then
         IRDongle2 = 0

      Else
         IRDongle2 = StringToInt(SearchIniString(ELS4_Inifile, "Settings", "DeviceXX_IRDongle", "@"), 0, 0, 0)

      End If

      ' The device object must exist before the comm and socket objects and the per-variant serial
      ' settings are given to it.
      If Not Create_DalbeVio() Then GoTo Exit_Load1

      dalbevio.CommObject = xComm1
      dalbevio.SockObject = xSock1

      xComm1.CommPort = xxCOM(1)
      xSock1.ConnectTimeout = 10

      ' Each serial setting string falls back to its shown default when the ini key is absent.
      s = SearchIniString(ELS4_Inifile, "Settings", "OEM_ComSettings", "38400,n,8,1")
      dalbevio.OEM_ComSettings = s

      s = SearchIniString(ELS4_Inifile, "Settings", "BUT_ComSettings", "38400,n,8,1")
      dalbevio.BUT_ComSettings = s

      s = SearchIniString(ELS4_Inifile, "Settings", "PTG_ComSettings", "4800,n,8,1")
      dalbevio.PTG_ComSettings = s
      dalbevio.PTG_CustomData = valHexStrI(PTG_CUSTOM_DATA)

      s = SearchIniString(ELS4_Inifile, "Settings", "ACM_ComSettings", "38400,n,8,1")
      dalbevio.ACM_ComSettings = s

      s = SearchIniString(ELS4_Inifile, "Settings", "PRO_ComSettings", "38400,n,8,1")
      dalbevio.PRO_ComSettings = s

      ' Build_AnlagenNrHex fills s, which is then parsed as hex and passed to Set_AnlagenDevice.
      If Not Build_AnlagenNrHex(0, s) Then GoTo Exit_Load1
      dalbevio.Set_AnlagenDevice(valB("03"), valHexStrI(s))

      If Not Check_DatabaseTables() Then GoTo Exit_Load1

      sHostIP = SearchIniString(ELS4_Inifile, "Settings", "LocalHostIP2", "")
      n = NetworkCardCount(PC_NAME, sHostIP, x1)
      ' With one card on a single line, a stored second server IP still counts as two, so the
      ' adapter menu appears.
      If (n = 1) And SingleLine Then
         s = Get_LinePSrvIP2(1, Ini_DbName)
         If Ini_DbName Then GoTo Exit_Load1
         If s <> "" Then
            n = 2
         End If
      End If

      If n > 1 Then
         ' Language 1 gets the German caption, and every other language gets English.
         If xLG_PG = 1 Then
            mDalbeVio_SetNetCard.Text = "&Netzwerkkarte auswählen"

         Else
            mDalbeVio_SetNetCard.Text = "&Select Ethernet-Adapter"
         End If

         mDalbeVio_SetNetCard.Visible = True
         ' The ini address is used only when NetworkCardCount set x1. With one adapter the address
         ' is cleared.
         If x1 Then
            xSock1.LocalHostIP2 = sHostIP
         End If

      Else
         xSock1.LocalHostIP2 = ""
      End If

      ' Display-only users lose all configuration, device, journal and time menus. This must come
      ' after every earlier visibility step because it overrides them.
      If (DisplayUserOnly) Then
         mView_lv2Maximized.Visible = False

         mConfig_Timezone.Visible = False
         mConfig_Line.Visible = False
         mConfigLineVisible = False
         mConfig_Hheld.Visible = False
         mConfig_Area.Visible = False
         mConfig_Device.Visible = False
         mConfig_Device_X1.Visible = False
         mConfig_Device_X0.Visible = False
         mConfig_Device_AS.Visible = False
         mConfig_Group.Visible = False
         mConfig_Holiday.Visible = False
         mConfig_Summertime.Visible = False
         mStamm.Visible = False
         mDalbeVio.Visible = False
         mJournal.Visible = False
         mZeitausw.Visible = False
         mLine.Visible = False

         tbToolBar.Items(22).Visible = False
         tbToolBar.Items(23).Visible = False
      End If


      Check_User_OtherData()

      If MANDANTEN_VERSION And Not DisplayUserOnly Then
         If Not Display_MandantInfo(True) Then GoTo Exit_Load1
      End If


      Check_ClientDateTime()

      ' BUT and the default variant wait until xTimer2(0, 2) is True before loading their picture.
      ' PRO checks the transponder config instead and does not wait.
      If (BUT_VERSION) Then
         While Not xTimer2(0, 2)
            DoEvents(True)
         End While

         Load_Bitmap("butler.pic", picELS)

      ElseIf (PRO_VERSION) Then
         Call PRO_CheckTrsConfigAll(Ini_DbName)
         If (Ini_DbName) Then GoTo Exit_Load1

      Else
         While Not xTimer2(0, 2)
            DoEvents(True)
         End While

         Load_Bitmap("els1.pic", picELS)

      End If

      ' Copies the edit menu into the context menu by index, so cmEdit needs at least as many
      ' items. A Tag of "1" decides visibility in the context menu.
      For n = 0 To (mEdit.DropDownItems.Count - 1)
         cmEdit.Items(n).Text = mEdit.DropDownItems(n).Text
         cmEdit.Items(n).Enabled = mEdit.DropDownItems(n).Enabled
         cmEdit.Items(n).Visible = CStr(mEdit.DropDownItems(n).Tag) = "1"
      Next n
      sb2.Items(1).Name = "C--1"

      ' The one-second timer starts only on the success path.
      Timer2.Interval = 1000
      Timer2.Enabled = True

      MousePointer = 0

      ' The mandant selection opens automatically only for a local user who is not display-only.
      If ShowMandant Then
         If Not IsRemoteApplication Then
            If Not DisplayUserOnly Then
               Call mFile_SelectMandant_Click(mFile_SelectMandant, New System.EventArgs())
            End If
         End If
      End If

      ' IsRemoteApplication is overwritten only after the check above has used it.
      IsRemoteApplication = ELS_NoVisible

      UnloadMode = CONSTS.UnloadModeEnum.ulUser
      Exit Sub

' Both labels share this exit, which unloads this form and then the login form.
Exit_Load1:
Exit_Load:
      Me.Unload()

      loginF.Unload()
   End Sub

#End Region

   ''' <summary>
   ''' Runs the Load handler directly, with this form as sender and empty event arguments.
   ''' </summary>
   Public Sub LoadForm()
      els4F_Load(Me, New System.EventArgs())
   End Sub

End Class
