' Handles the main form's edit, file, configuration and help menus. Edit-menu and context-menu
' clicks only store a command number in mEditIndex and start Timer1 at 10 ms, so the command runs
' on a later timer tick rather than inside the click event. mEditX_EditMode takes that command
' number, works out a key for the selected tree node, and passes the command to the Handle_*
' routine chosen by lv2.Tag. For command 6 it then refreshes the tree or reopens edit mode. The
' visibility properties keep each main-menu item and the cmEdit item with the same Name in step,
' recording the intended state in Tag as "1" or "0". Most handlers refuse to start while the
' pointer is not the default, then show the hourglass and restore it afterwards, which stops a
' second command from overlapping the first.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Security.Permissions
Imports System.ComponentModel
Imports System.Windows.Forms

Partial Friend Class els4F
	Inherits System.Windows.Forms.Form

    '
    '  main.frm -   Haupt-Form, VB-Prozess
    '

    Private Sub mEditX_EditMode(ByVal Index As Integer)
        Dim tvlv_typ As String
        Dim TXX As String
        Dim GNr As String
        Dim GRP As String
        Dim SERIENR As String
        Dim SPLIT_TXT() As String
        Dim n As Integer

        ' A non-default pointer means another command is still running, so this call beeps and
        ' leaves without touching the pointer.
        If MousePointer <> MousePointerConstants.vbDefault Then BeepZ() : Exit Sub
        ' The error trap is only armed outside debug mode; in debug mode errors are raised where
        ' they occur instead of being routed to PROC_ERR.
        If DO_DEBUGMODE = False Then On Error GoTo PROC_ERR
        MousePointer = MousePointerConstants.vbHourglass

        ' Commands 1, 2 and 5 (Edit, Cut and Delete, per the click handlers) need a key. If
        ' SelectedKey is still empty, it is built from the selected tree node.
        Select Case Index
            Case 1, 2, 5 '!!! VALIDATE edit commands for selected DefKey
                If SelectedKey = "" Then

                    ' The node name holds four fields read by tvlv_SplitX: field 0 is the node
                    ' type, and fields 1 to 3 are reused differently for each type below.
                    tvlv_typ = tvlv_SplitX(tv1.SelectedNode.Name, 0)
                    TXX = tvlv_SplitX(tv1.SelectedNode.Name, 1)
                    GNr = tvlv_SplitX(tv1.SelectedNode.Name, 2)
                    SERIENR = tvlv_SplitX(tv1.SelectedNode.Name, 3)

                    Select Case tvlv_typ
                        Case "tvlv-area"
                            ' An area node yields a key only when its first field is "FF" and its
                            ' second field is not empty. Any other area gives no key.
                            If TXX = "FF" Then If GNr <> "" Then SelectedKey = using2S("D-#-#", TXX, GNr)
                        Case "tvlv-geraet"
                            ' A device key is built from the second and third fields (GNr,
                            ' SERIENR), not from TXX.
                            If SERIENR <> "" Then SelectedKey = using2S("D-#-#", GNr, SERIENR)
                        Case "tvlv-gruppe"
                            If TXX <> "" Then SelectedKey = using1S("G-#", TXX)
                        Case "tvlv-ftagkl"
                            If TXX <> "" Then SelectedKey = using1S("FTKL-#", TXX)
                        Case Else
                    End Select

                    ' If no rule produced a key, the user gets message LG(893). The pointer is
                    ' reset here because Exit Sub skips PROC_EXIT.
                    If SelectedKey = "" Then
                        MsgBox1(LG(893), MsgBoxStyle.Information, "") : MousePointer = MousePointerConstants.vbDefault : Exit Sub
                    End If
                End If

            ' For command 6 on the "Key_SelStamms" list, the node name must split at "_" into
            ' exactly two parts. For example, "x_3" sets the type number to 3 and the type to
            ' xFeld(3, 4). Any other shape leaves both values unchanged.
            Case 6
                '!!! SET VARIABLES for selected DefKey            '!!! STAMM : STAMM1.xUsedStammTypNr
                If CStr(lv2.Tag) = "Key_SelStamms" Then
                    SPLIT_TXT = Split(tv1.SelectedNode.Name, "_", -1, CompareMethod.Text)
                    If UBound(SPLIT_TXT) = 1 Then
                        STAMM1.xUsedStammTypNr = valI(SPLIT_TXT(1))
                        STAMM1.xUsedStammTyp = xFeld(STAMM1.xUsedStammTypNr, 4)
                    End If
                End If

            Case Else
                '!!! NOTHING to do
        End Select

        ' lv2.Tag names what the right-hand list currently shows and picks the handler. Areas and
        ' devices share Handle_Devices. A tag not listed here does nothing.
        Select Case CStr(lv2.Tag)
            Case "Key_nothing"
                BeepZ()

            Case "Key_Zeitzonen" '!!! ZEITZONEN-MENUE
                Handle_Zeitzonen(lv1, lv2, Index)

            Case "Key_Lines"
                Handle_Lines(lv1, lv2, Index)

            Case "Key_Handhelds"
                Handle_Handhelds(tv1, lv1, lv2, Index)

            Case "Key_Areas", "Key_Area_Devices"
                Handle_Devices(tv1, lv1, lv2, Index) '!!! AREA-DEFAULT-MENUE(0), AREA-MENUE(1-3), DTYP_TERMINAL

            Case "Key_Devices"
                Handle_Devices(tv1, lv1, lv2, Index)

            Case "Key_Gruppen", "Key_Group_Devices"
                Handle_Gruppen(tv1, lv1, lv2, Index)

            Case "Key_Users"
                Handle_Users(lv2, Index) '!!! USER-MENUE

            Case "Key_FTagKalender"
                Handle_FTagKalender(tv1, lv1, lv2, Index)

            Case "Key_Feiertage"
                Handle_Feiertage(tv1, lv1, lv2, Index)

            Case "Key_Sommerzeit"
                Handle_Sommerzeit(lv2, Index)

            Case "Key_Stamms", "Key_SelStamms"
                ' The type number passed here was refreshed above only for command 6 on
                ' "Key_SelStamms". Every other call uses whatever value STAMM1 already holds.
                Handle_Stamms(lv1, lv2, Index, STAMM1.xUsedStammTypNr, False) '!!! STAMM-MENUE(n)
        End Select

        ' After command 6, time zones, lines and Stamms go back into edit mode through
        ' DoEditModeNew. The other known lists refresh tv1 with (False, True, False), and an
        ' unknown tag refreshes with all three False.
        If Index = 6 Then
            Select Case CStr(lv2.Tag)
                Case "Key_Zeitzonen", "Key_Lines"
                    DoEditModeNew()
                Case "Key_Handhelds"
                    Refresh_tv1(False, True, False)
                Case "Key_Areas", "Key_Area_Devices"
                    Refresh_tv1(False, True, False)
                Case "Key_Devices"
                    Refresh_tv1(False, True, False)
                Case "Key_Gruppen", "Key_Group_Devices"
                    Refresh_tv1(False, True, False)
                Case "Key_Users"
                    Refresh_tv1(False, True, False)
                Case "Key_FTagKalender"
                    Refresh_tv1(False, True, False)
                Case "Key_Feiertage"
                    Refresh_tv1(False, True, False)
                Case "Key_Stamms", "Key_SelStamms"
                    DoEditModeNew()
                Case Else
                    Refresh_tv1(False, False, False)
            End Select
        End If

' Both the normal path and the error path (through Resume) end here, so the pointer is always
' restored once the hourglass has been set.
PROC_EXIT:
        MousePointer = MousePointerConstants.vbDefault
        ' Commands 9, 10 and 11 (ShowCards, WriteData, ReadEvents) leave the window order alone.
        ' Every other command brings this form to the front.
        Select Case Index '!!! NICHT hervorholen
            Case 9, 10, 11

            Case Else
                Me.BringToFront()
        End Select


        Exit Sub

PROC_ERR:
        ' After the error text is shown, the client (Mandant) forms are unloaded before control
        ' resumes at PROC_EXIT.
        MsgBoxDbg("Error in function: mEditX_EditMode()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")

        Unload_Mandant_Forms()
        Resume PROC_EXIT
    End Sub

    ''' <summary>
    ''' The getter reads Tag rather than Visible. ToolStripItem.Visible reports False whenever the
    ''' item is not actually on screen, for example while its menu is closed, whereas Tag keeps the
    ''' state last set.
    ''' </summary>
    Default Public Property mStamm_TypenX_Visible(ByVal mStamm_TypenX As ToolStripMenuItem) As Boolean
        Get
            mStamm_TypenX_Visible = (CStr(mStamm_TypenX.Tag) = "1")
        End Get
        Set(ByVal visi As Boolean)
            If visi = True Then
                mStamm_TypenX.Visible = True
                mStamm_TypenX.Tag = "1"
            Else
                mStamm_TypenX.Visible = False
                mStamm_TypenX.Tag = "0"
            End If
        End Set
    End Property

    Public WriteOnly Property mEditX_Enabled(ByVal mEditX As ToolStripMenuItem) As Boolean
        Set(ByVal SetEnabled As Boolean)
            ' The context-menu item is looked up by the same Name as the main-menu item, so cmEdit
            ' must contain an item with that name for this line to succeed.
            cmEdit.Items.Item(mEditX.Name).Enabled = SetEnabled
            mEditX.Enabled = SetEnabled
        End Set
    End Property

    ''' <summary>
    ''' This works like mStamm_TypenX_Visible, but also sets the matching cmEdit item, so both menus
    ''' always show the same commands.
    ''' </summary>
    Public Property mEditX_Visible(ByVal mEditX As ToolStripMenuItem) As Boolean
        Get
            mEditX_Visible = (CStr(mEditX.Tag) = "1")
        End Get
        Set(ByVal SetVisible As Boolean)
            If SetVisible = True Then
                cmEdit.Items.Item(mEditX.Name).Visible = True
                mEditX.Visible = True
                mEditX.Tag = "1"
            Else
                cmEdit.Items.Item(mEditX.Name).Visible = False
                mEditX.Visible = False
                mEditX.Tag = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is the separator version of mEditX_Visible. It also relies on cmEdit holding a
    ''' separator with the same Name.
    ''' </summary>
    Public Property mEditXx_Visible(ByVal mEditXx As ToolStripSeparator) As Boolean
        Get
            mEditXx_Visible = (CStr(mEditXx.Tag) = "1")
        End Get
        Set(ByVal SetVisible As Boolean)
            If SetVisible = True Then
                cmEdit.Items.Item(mEditXx.Name).Visible = True
                mEditXx.Visible = True
                mEditXx.Tag = "1"
            Else
                cmEdit.Items.Item(mEditXx.Name).Visible = False
                mEditXx.Visible = False
                mEditXx.Tag = "0"
            End If
        End Set
    End Property

    Private Sub cmEdit_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles cmEdit.ItemClicked
        ' Each context-menu item stores its command number in Tag. valI turns that into the same
        ' index the main-menu handlers below set directly.
        mEditIndex = valI(CStr(e.ClickedItem.Tag))

        ' The 10 ms timer lets the menu close and the click event finish before the command runs.
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_EditMode_New_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_EditMode_New.Click
        ' The fixed main-menu numbers are New 0, Edit 1, Cut 2, Copy 3, Paste 4, Delete 5, Connect
        ' 7, PrintForm 8, ShowCards 9, WriteData 10, ReadEvents 11, GroupMembers 12, HheldMode 13
        ' and PrintCSV 14.
        mEditIndex = 0

        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_EditMode_Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_EditMode_Edit.Click
        mEditIndex = 1

        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_EditMode_Cut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_EditMode_Cut.Click
        mEditIndex = 2

        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_EditMode_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_EditMode_Copy.Click
        mEditIndex = 3

        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_EditMode_Paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_EditMode_Paste.Click
        mEditIndex = 4

        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_EditMode_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_EditMode_Delete.Click
        mEditIndex = 5

        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_Connect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_Connect.Click
        mEditIndex = 7

        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_PrintForm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_PrintForm.Click
        mEditIndex = 8

        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_PrintCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_PrintCSV.Click
        mEditIndex = 14

        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_ShowCards_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_ShowCards.Click
        mEditIndex = 9

        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_WriteData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_WriteData.Click
        mEditIndex = 10

        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_Readevents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_ReadEvents.Click
        mEditIndex = 11

        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_GroupMembers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_GroupMembers.Click
        mEditIndex = 12

        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_HheldMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_HheldMode.Click
        mEditIndex = 13

        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mExcCom_ShowCards_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mExcCom_ShowCards.Click
        If MousePointer <> MousePointerConstants.vbDefault Then BeepZ() : Exit Sub
        MousePointer = MousePointerConstants.vbHourglass
        ' splanF opens as a modal dialog only when ExcelOk(True) succeeds. Otherwise the pointer
        ' is simply restored.
        If ExcelOk(True) = True Then
            splanF.ShowDialog()
            DoEvents(False)
            splanF.Unload()
        End If
        MousePointer = MousePointerConstants.vbDefault
    End Sub

    ''' <summary>
    ''' The enabled states are worked out again each time the File menu paints, so they follow
    ''' clients being started and closed. Nothing is updated while the first client item is hidden.
    ''' </summary>
    Private Sub mFile_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mFile.Paint
        Dim ClNdx, ZR As Integer
        Dim ClntOff(7) As Boolean

        If mFile_ELS_Client1.Visible = False Then Exit Sub

        For ClNdx = 0 To 7
            ' ClntOff(i) is True when client slot i (0 to 7) has no running application, so an
            ' item is enabled only while its slot is free.
            ClntOff(ClNdx) = (clntApp(ClNdx) Is Nothing = True)
        Next

        ' Import items 1 and 3 also need bit value 2 in ZUGRIFFSRECHT(10), and item 2 needs it in
        ' ZUGRIFFSRECHT(2). For example, a right of 3 gives 3 And 2 = 2 and the item is enabled; a
        ' right of 1 gives 0 and it is disabled.
        mFile_Import_DLLClient1.Enabled = (ClntOff(4) And ((ZUGRIFFSRECHT(11 - 1) And 2) > 0))
        mFile_Import_DLLClient2.Enabled = (ClntOff(5) And ((ZUGRIFFSRECHT(3 - 1) And 2) > 0))
        mFile_Import_DLLClient3.Enabled = (ClntOff(6) And ((ZUGRIFFSRECHT(11 - 1) And 2) > 0))
        mFile_Import_DLLClient4.Enabled = ClntOff(7)

        mFile_ELS_Client1.Enabled = ClntOff(0)
        mFile_ELS_Client2.Enabled = ClntOff(1)
        mFile_ELS_Client3.Enabled = ClntOff(2)
        mFile_ELS_Client4.Enabled = ClntOff(3)
    End Sub

    Private Sub mFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile.Click
    End Sub

    ''' <summary>
    ''' clntNr is the clntApp slot checked in mFile_Paint. The menu items map to slots 0 to 3 for
    ''' the ELS clients and 4 to 7 for the import clients.
    ''' </summary>
    Private Sub ELS_Client(ByVal clntNr As Integer, ByVal clntPrjCls As String)
        If MousePointer <> MousePointerConstants.vbDefault Then BeepZ() : Exit Sub
        MousePointer = MousePointerConstants.vbHourglass
        ' clntPrjCls comes from the clicked item's Tag.
        Run_ELS_Client(clntNr, clntPrjCls)
        MousePointer = MousePointerConstants.vbDefault
    End Sub

    Private Sub mFile_Import_DLLClient1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Import_DLLClient1.Click
        ELS_Client(4, CStr(mFile_Import_DLLClient1.Tag))
    End Sub

    Private Sub mFile_Import_DLLClient2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Import_DLLClient2.Click
        ELS_Client(5, CStr(mFile_Import_DLLClient2.Tag))
    End Sub

    Private Sub mFile_Import_DLLClient3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Import_DLLClient3.Click
        ELS_Client(6, CStr(mFile_Import_DLLClient3.Tag))
    End Sub

    Private Sub mFile_Import_DLLClient4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Import_DLLClient4.Click
        ELS_Client(7, CStr(mFile_Import_DLLClient4.Tag))
    End Sub

    Private Sub mFile_ELS_Client1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_ELS_Client1.Click
        ELS_Client(0, CStr(mFile_ELS_Client1.Tag))
    End Sub

    Private Sub mFile_ELS_Client2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_ELS_Client2.Click
        ELS_Client(1, CStr(mFile_ELS_Client2.Tag))
    End Sub

    Private Sub mFile_ELS_Client3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_ELS_Client3.Click
        ELS_Client(2, CStr(mFile_ELS_Client3.Tag))
    End Sub

    Private Sub mFile_ELS_Client4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_ELS_Client4.Click
        ELS_Client(3, CStr(mFile_ELS_Client4.Tag))
    End Sub

    Private Sub mFile_DbBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_DbBackup.Click
        If MousePointer <> MousePointerConstants.vbDefault Then BeepZ() : Exit Sub
        MousePointer = MousePointerConstants.vbHourglass
        ' USE_MSSQL chooses between the two backup routines for the same DB_NAME. Any loaded
        ' backupF is unloaded after either one.
        If USE_MSSQL Then
            MS_DbBackup(DB_NAME)
        Else
            DbBackup(DB_NAME)
        End If
        MousePointer = MousePointerConstants.vbDefault

        If backupF_loaded Then backupF.Unload()
    End Sub

    Private Sub mFile_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Exit.Click
        If MousePointer <> MousePointerConstants.vbDefault Then BeepZ() : Exit Sub

        ' This form is unloaded before loginF.
        Me.Unload()
        loginF.Unload()
    End Sub

    Private Sub mFile_InsertMandant_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_InsertMandant.Click
        If MousePointer <> MousePointerConstants.vbDefault Then BeepZ() : Exit Sub
        MousePointer = MousePointerConstants.vbHourglass

        ' A MandantNr below 1 opens mandantF for inserting; any other number opens it for
        ' updating. The choice is passed through the form's Tag.
        If mandant.MandantNr < 1 Then
            mandantF.Tag = "insert"
        Else
            mandantF.Tag = "update"
        End If
        mandantF.ShowDialog()
        DoEvents(False)
        mandantF.Unload()

        ' After the dialog the client forms are unloaded and the client info is shown again, so
        ' nothing keeps showing data from before the edit.
        Unload_Mandant_Forms()
        Display_MandantInfo(False)

        MousePointer = MousePointerConstants.vbDefault
    End Sub

    Private Sub mFile_Language_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Language.Click
        Dim DB As Integer
        Dim PG As Integer

        If MousePointer <> MousePointerConstants.vbDefault Then BeepZ() : Exit Sub
        MousePointer = MousePointerConstants.vbHourglass

        ' The two language settings are captured before the dialog so a change can be detected
        ' afterwards.
        PG = xLG_PG
        DB = xLG_DB

        languageF.ShowDialog()
        DoEvents(False)
        languageF.Unload()

        MousePointer = MousePointerConstants.vbDefault

        ' If either language setting changed, the program leaves through the same path as File >
        ' Exit.
        If xLG_PG <> PG Or xLG_DB <> DB Then
            mFile_Exit_Click(mFile_Exit, New System.EventArgs())
        End If
    End Sub

    Private Sub mFile_Login_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Login.Click
        ' As with the edit commands, the login switch is run later from Timer3 instead of inside
        ' the click event.
        Timer3.Interval = 10
        Timer3.Enabled = True
    End Sub

    Private Sub mFileX_Login_Click()
        '!!! reset to SERVICE account ...
        If MousePointer <> MousePointerConstants.vbDefault Then BeepZ() : Exit Sub

        ' The drive is changed only when AppDir0 starts with a drive letter such as "C:\". Paths
        ' without a colon in the second position only get ChDir.
        If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0)
        ChDir(AppDir0)

        ' This form is unloaded and the code waits 400 ms before the database service is checked
        ' and started again.
        Me.Unload()
        pause(400)

        PRO_SetAES128Key("  ", Space(8), False)
        Dim ASAsvc As Integer
        Dim NoConnect As Boolean
        Dim SERV As String
        ' DB_SERV is saved first so the code can tell whether starting the service changed the
        ' server.
        SERV = DB_SERV
        Check_ASANYservice(ASAsvc)
        Start_els4db(ASAsvc)
        If EngineSelection = True Then

            ' If the server is unchanged, engine selection is switched off and the login form is
            ' shown. If it changed and ConnectAsUser connects, loginF's timer is armed at 200 ms
            ' and the login form is not shown here.
            If DB_SERV = SERV Then
                EngineSelection = False
            Else
                If ConnectAsUser(bediener, kennwort, -103, NoConnect) AndAlso Not NoConnect Then
                    loginF.els4Timer.Interval = 200
                    loginF.els4Timer.Enabled = True
                    Exit Sub
                End If
            End If

        End If

        loginF.Visible = True
        loginF.BringToFront()

        xSetFocus(loginF.txtUsername, False)
    End Sub

    Private Sub mFile_Print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Print.Click
        Dim lv1x As skctrl4.ctrl_lv
        Dim Key As String
        Dim AnzSelected As Integer

        If MousePointer <> MousePointerConstants.vbDefault Then BeepZ() : Exit Sub

        ' The right-hand list is printed when it is active or maximised. Otherwise the left list
        ' is used, except for tree nodes named root, device or transponder, which get message
        ' LG(764).
        If lv2_Ok Or lv2_Maximized Then
            lv1x = lv2
        Else
            Select Case tv1.SelectedNode.Name
                Case "tvlv-root", "tvlv-geraet", "tvlv-trspndr"
                    MsgBox1(LG(764), MsgBoxStyle.Information, "")
                    Exit Sub
                Case Else
                    lv1x = lv1
            End Select
        End If

        AnzSelected = lv1x.SelectCount '!!! GET propertyCount

        ' When exactly one item or every item is selected, both lists' selection is cleared first.
        ' Any other selection count is kept as it is.
        If AnzSelected = 1 Or AnzSelected = lv1x.ListItems.Count Then
            lv12_Unselect(False) '!!! UNSELECT lv1() and lv2()
        End If

        ' The print key starts with TS_SESSION_ID, so each terminal session gets its own name.
        Key = TS_SESSION_ID & "els4.$$$"
        Print_ListView_lv(Me, lv1x, Last_Edit, lblTitle.Text, Key, False)
    End Sub

    Private Sub mFile_PrnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_PrnSelect.Click
        If MousePointer <> MousePointerConstants.vbDefault Then BeepZ() : Exit Sub
        MousePointer = MousePointerConstants.vbHourglass
        Select_Printer()
        MousePointer = MousePointerConstants.vbDefault
    End Sub

    Private Sub mConfig_Device_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_Device.Click
        If MousePointer <> MousePointerConstants.vbDefault Then BeepZ() : Exit Sub
        MousePointer = MousePointerConstants.vbHourglass
        ' The tree selection jumps to the node of the given type, here devices and in the next
        ' handler time zones.
        Select_RootItem("tvlv-geraet")
        MousePointer = MousePointerConstants.vbDefault
    End Sub

    Private Sub mConfig_Timezone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_Timezone.Click
        If MousePointer <> MousePointerConstants.vbDefault Then BeepZ() : Exit Sub
        MousePointer = MousePointerConstants.vbHourglass
        Select_RootItem("tvlv-zzone")
        MousePointer = MousePointerConstants.vbDefault
    End Sub

    Private Sub mFile_Properties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Properties.Click
        If MousePointer <> MousePointerConstants.vbDefault Then BeepZ() : Exit Sub
        MousePointer = MousePointerConstants.vbHourglass

        Show_Els4Logo()

        '!!! STAMM - DEVICE - USER - GRUPPEN
        If stammF_loaded Then stammF.Unload()
        If deviceF_loaded Then deviceF.Unload()
        If userF_loaded Then userF.Unload()
        If gruppeF_loaded Then gruppeF.Unload()

        propertiesF.ShowDialog()
        DoEvents(False)
        propertiesF.Unload()

        MousePointer = MousePointerConstants.vbDefault
    End Sub

    Private Sub mFile_SelectMandant_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_SelectMandant.Click
        Dim MandantNr As Integer

        ' The checks run in order: client version, selection allowed, then the busy guard. The
        ' first two leave without a beep.
        If MANDANTEN_VERSION = False Then Exit Sub

        If SelectMandantOk = False Then
            Exit Sub
        End If

        If MousePointer <> MousePointerConstants.vbDefault Then BeepZ() : Exit Sub
        MousePointer = MousePointerConstants.vbHourglass

        If Select_Mandant(True, MandantNr) = False Then
            MousePointer = MousePointerConstants.vbDefault : Exit Sub
        End If
        ' Choosing the client that is already active changes nothing.
        If MandantNr = mandant.MandantNr Then MousePointer = MousePointerConstants.vbDefault : Exit Sub

        Show_Els4Logo()

        Unload_Mandant_Forms()

        mandant.MandantNr = MandantNr

        ' With no client chosen, or fewer than two clients allowed, filtering is switched off.
        ' Otherwise MandantSel2 becomes a filter that matches rows of client 0 plus the chosen
        ' client.
        If mandant.MandantNr < 1 Or MAX_MANDANT < 2 Then '!!! there is NO mandant selection
            mandant.MandantSel = False
            mandant.MandantSel2 = ""
        Else
            mandant.MandantSel = True
            mandant.MandantSel2 = using1I("(MandantNr=0 or MandantNr=#)", mandant.MandantNr)
        End If

        ' The client column or info is shown only in the multi-client version while no single
        ' client is selected.
        ShowMandant = (MANDANTEN_VERSION And mandant.MandantNr < 1)

        Display_MandantInfo(False)
        Display_LineAndAufenthalt()

        MousePointer = MousePointerConstants.vbDefault
    End Sub

    Public Sub ShowHelpContextID(ByVal HelpID As Integer)
        Dim LErrorText As String
        Dim MessageString As String

        ' An empty help path shows a fixed English message, not a translated LG text.
        If AppHelpFile = "" Then
            MsgBox1("No help available.", MsgBoxStyle.Information, "") : Exit Sub
        End If

        On Error GoTo PROC_ERR

        ' HelpID 0 opens the table of contents and 1 opens the index. Any other value is passed as
        ' a topic ID string; for example, 250 becomes "250".
        If HelpID = 0 Then
            System.Windows.Forms.Help.ShowHelp(Me, AppHelpFile, HelpNavigator.TableOfContents)
        ElseIf HelpID = 1 Then
            System.Windows.Forms.Help.ShowHelp(Me, AppHelpFile, HelpNavigator.Index)
        Else
            System.Windows.Forms.Help.ShowHelp(Me, AppHelpFile, HelpNavigator.TopicId, CStr(HelpID))
        End If
PROC_EXIT:
        Exit Sub

PROC_ERR:
        ' On error the message combines the LG(59) template, filled with the help file path, and
        ' the error text in angle brackets.
        LErrorText = Err.Description
        MessageString = using1S(LG(59), AppHelpFile) & vbCrLf
        MessageString = MessageString & "<" & LErrorText & ">"
        MsgBox1(MessageString, MsgBoxStyle.Exclamation, "")
        Resume PROC_EXIT
    End Sub

    Private Sub mHelp_Contents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mHelp_Contents.Click
        ' The Contents menu passes 1, which opens the help index rather than the table of
        ' contents.
        ShowHelpContextID(1) '!!! Index
    End Sub

End Class
