' Edits one database user's access rights and mandant assignment. InitializeForm loads the user
' into the eight-slot array ar: in update mode (Tag "update") from a fetched row, otherwise from
' the current xxuser object. It then locks controls according to the operator's ZUGRIFFSRECHT and
' DBA status. Set_Buttons, Set_DeviceCheck and Set_OtherCheck decode the rights string in ar(4),
' one character per menu number. In the mandant version, the checked mandants go to the xx5 column
' of quadalin.User_OtherData as a hex-encoded comma list. ReleaseForm resets every control and
' drops ar, so InitializeForm must run again before the Set_ routines.
Imports System.Windows.Forms
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class userF
	Inherits System.Windows.Forms.Form
    Public WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Public WithEvents lvMndtZuo As skctrl4.ctrl_lv

    ''' <summary>
    ''' Arms the unload timer at 40 ms and records ulUnload as the unload mode before the timer can
    ''' fire.
    ''' </summary>
    Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = UnloadModeEnum.ulUnload
    End Sub

    ''' <summary>
    ''' Empties the mandant list view and combo before closing, and sets UnloadMode to ulUnload
    ''' before Close so that anything reading it during closing sees an unload rather than a cancel.
    ''' </summary>
    Public Sub Unload()
        lvMndtZuo.Clear(True)
        cbMandant.Items.Clear()
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps VB6-style pointer codes to cursors: 0 is default, 11 is wait and 13 is app-starting.
    ''' Any other code raises error 5. The stored code is read back by cmdEsc_Click to detect that
    ''' the form is still loading.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value 'Int+
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select 'Int+
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the list view from the combo, skipping combo entry 0. Each item's Tag holds that
    ''' entry's ItemData, which later code compares with stored mandant numbers. A combo with 4
    ''' entries yields 3 list items.
    ''' </summary>
    Private Sub Get_Mandanten_lv()
        Dim j As Integer
        Dim objX As System.Windows.Forms.ListViewItem

        With lvMndtZuo

            .Clear(True)
            .Columns.Add(LG(441))

            .FitColumnWidth0(0, 120)
            For j = 1 To cbMandant.ListCount - 1
                objX = .Items.Add(cbMandant.List(j))
                objX.Tag = cbMandant.ItemData(j)
            Next j

        End With
    End Sub

  ''' <summary>
  ''' Returns an empty string to mean full access. That happens when FullAccess is set or when every
  ''' list item is checked. The list holds one item fewer than the combo, hence the minus one.
  ''' Otherwise it joins the Tags of the checked items with AddByComma1, e.g. checked Tags 3 and 7
  ''' give a list built from "3" then "7".
  ''' </summary>
  Private Function Get_MandantSelect(ByVal FullAccess As Boolean) As String
    Dim i As Integer


		Get_MandantSelect = ""
    If FullAccess Then
      Get_MandantSelect = ""
    Else
      If lvMndtZuo.CheckCount = cbMandant.ListCount - 1 Then
        Get_MandantSelect = "" ' wenn alle Mandanten angehakt sind: FullAccess
      Else
        For i = 0 To lvMndtZuo.CheckedItems.Count - 1
          Get_MandantSelect = AddByComma1(Get_MandantSelect, CStr(Me.lvMndtZuo.CheckedItems(i).Tag))
        Next i
      End If
    End If
  End Function

  ''' <summary>
  ''' Removes the User_OtherData row for the user name in ar(2), only in the mandant version. The
  ''' delete runs when the select returns True, or returns False with success unset and a fetch
  ''' error other than 100.
  ''' </summary>
  Private Sub Delete_UserOtherData_xx5()

    Dim success, fetch_err As Boolean
    Dim UserName, Where_str, TableName As String
    Dim LockName As String = ""
    Dim SelectX As String
    Dim InsertSuccess As Boolean

    If Not MANDANTEN_VERSION Then Exit Sub
    UserName = ar(2)
    If Not SelectUserOtherData_xx5(UserName, LockName, success) Then
      If success Then Exit Sub            ' OtherData vorhanden
      If LastFetchError = 100 Then Exit Sub
    End If

    Where_str = ""
    TableName = "quadalin.User_OtherData"
    ' The table name and the quoted user name fill the two # placeholders of the template, in
    ' order.
    SelectX = using2S("delete from # where user_name=#", TableName, AddHk(UserName))
    InsertSuccess = SQL_ExecDeleteStatement(TableName, "", Where_str, SelectX, 100, fetch_err, "", -1, False)
  End Sub

  ''' <summary>
  ''' Stores the current list-view selection for the name in txtEdit(1). A row is inserted when the
  ''' select failed with error 100. Otherwise the existing row is updated, unless the value is
  ''' unchanged.
  ''' </summary>
  Private Sub Write_UserOtherData_xx5(ByVal FullAccess As Boolean)

    Dim MandantSelectNeu, TableName, Insert_str, Update_str, Where_str, where_data As String
    Dim InsertSuccess, UpdateSuccess, success, fetch_err, exec_err As Boolean

  Dim UserName As String = txtEdit(1).Text
  Dim LockName As String = ""
  MandantSelectNeu = ""

    If Not MANDANTEN_VERSION Then Exit Sub

    If Not SelectUserOtherData_xx5(UserName, LockName, success) Then
        If success Then Exit Sub            ' OtherData vorhanden
        ' The second = is a comparison, so fetch_err becomes True only when LastFetchError is
        ' exactly 100.
        fetch_err = LastFetchError = 100
    End If

    Where_str = ""
    TableName = "quadalin.User_OtherData"
    MandantSelectNeu = Get_MandantSelect(FullAccess)

    If fetch_err Then
      ' No column names are given, so the six values must match the table's column order: user
      ' name, empty string, 0, two nulls, then the hex-encoded mandant list.
      where_data = AddHk(UserName) & ",'',0,null,null," & AddHk(SqlInSelectToHex(MandantSelectNeu))
      Insert_str = using2S("insert into # values (#)", TableName, where_data)
      InsertSuccess = SQL_ExecInsertStatement(TableName, "", "", Insert_str, 0, exec_err, "", -1, True)
    Else
      ' LockName holds what the select read back, so an unchanged selection issues no update.
      If MandantSelectNeu = LockName Then Exit Sub

      where_data = "xx5=" & AddHk(SqlInSelectToHex(MandantSelectNeu))
      Update_str = using2S("update # set # ", TableName, where_data)
      ' The user-name filter is appended by hand because the template only fills two placeholders.
      Update_str = Update_str & "where user_name=" & AddHk(UserName)
      UpdateSuccess = SQL_ExecUpdateStatement(TableName, "", "", Update_str, 0, exec_err, "", -1, True)
    End If

  End Sub

  ''' <summary>
  ''' Same insert-or-update path as Write_UserOtherData_xx5, but it writes MandantSelectX, the
  ''' selection captured by InitializeForm, instead of the current checks.
  ''' </summary>
  Private Sub Write_UserOldOtherData_xx5()

    Dim MandantSelectNeu, TableName, Insert_str, Update_str, Where_str, where_data As String
    Dim InsertSuccess, UpdateSuccess, success, fetch_err, exec_err As Boolean

    Dim UserName As String = txtEdit(1).Text
    Dim LockName As String = ""
    MandantSelectNeu = ""

    If Not MANDANTEN_VERSION Then Exit Sub

    If Not SelectUserOtherData_xx5(UserName, LockName, success) Then
        If success Then Exit Sub            ' OtherData vorhanden
        fetch_err = LastFetchError = 100
    End If

    Where_str = ""
    TableName = "quadalin.User_OtherData"
    MandantSelectNeu = MandantSelectX

    If fetch_err Then
      where_data = AddHk(UserName) & ",'',0,null,null," & AddHk(SqlInSelectToHex(MandantSelectNeu))
      Insert_str = using2S("insert into # values (#)", TableName, where_data)
      InsertSuccess = SQL_ExecInsertStatement(TableName, "", "", Insert_str, 0, exec_err, "", -1, True)
    Else
      If MandantSelectNeu = LockName Then Exit Sub

      where_data = "xx5=" & AddHk(SqlInSelectToHex(MandantSelectNeu))
      Update_str = using2S("update # set # ", TableName, where_data)
      Update_str = Update_str & "where user_name=" & AddHk(UserName)
      UpdateSuccess = SQL_ExecUpdateStatement(TableName, "", "", Update_str, 0, exec_err, "", -1, True)
    End If

  End Sub

  Private Sub InitializeForm()
    Dim i As Integer
    Dim j As Short
    Dim check As Boolean
    Dim fields As Short
    Dim RC As Integer
    Dim AccesRecSet As Integer
    Dim AccessMatrix(,) As String
    Dim where_str, Select_str, Order_str As String
    Dim fetch_ok As Boolean
    Dim success As Boolean

    ' Code 11 shows the wait cursor and also makes cmdEsc_Click refuse to cancel until the code is
    ' reset to 0.
    MousePointer = 11

    Me.Refresh()

    If CStr(Me.Tag) = "update" Then
        cbMandant.Visible = IDE_ACTIVE
        cbMandant.Left = 280
        lvMndtZuo.Visible = True
        txtEdit(0).Text = CStr(xxuser.UserNr)

        'SQL_Select Fields werden besetzt
        RC = 1
        ' RC = 1 and fields = 8 ask for one row of eight fields; row 1, columns 1 to 8 are copied
        ' into ar below.
        fields = 8
        ReDim AccessMatrix(RC, fields)
        Select_str = "*"

        where_str = using1S("where UserNr=#", txtEdit(0).Text)
        Order_str = ""

        fetch_ok = ReadXRowsXFields(xview, Select_str, where_str, Order_str, fields, RC, AccessMatrix, 100, AccesRecSet, check, 0, 0)
        ' A failed fetch ends the dialog with Abort after restoring the cursor; ar is left
        ' unfilled.
        If Not fetch_ok Then
            AccessMatrix = Nothing
            MousePointer = 0
            DialogResult = Windows.Forms.DialogResult.Abort
            Exit Sub
        End If
        ' Zero rows found shows the LG(402) warning with the user number and also aborts.
        If AccesRecSet = 0 Then
            MousePointer = 0
            MsgBoxDbg(xview & "." & using1S(LG(402), txtEdit(0).Text), vbExclamation, "")
            DialogResult = Windows.Forms.DialogResult.Abort
            Exit Sub
        End If
        ReDim ar(8)
        For j = 1 To 8
            ar(j) = AccessMatrix(1, j)
        Next j
        AccessMatrix = Nothing
        ' Fields 3 and 4 show six % signs instead of a stored value; their Tag records the mode
        ' for later code.
        txtEdit(3).Text = StringS("%", 6)
        txtEdit(4).Text = StringS("%", 6)
        txtEdit(3).Tag = "update"
        txtEdit(4).Tag = "update"
        lblAction.Text = using1S(LG(403), ar(2))
        lblLastChanged.Text = DateTimeDbToGr(ar(5)) & vbNewLine & ar(6)
        UserMandant = valI(ar(7))
        'ignoriert falls cbMandant Hidden
        If ShowMandant Then
            With cbMandant
                For i = 0 To .Items.Count - 1
                    ' Selects the combo entry whose ItemData equals the user's stored mandant
                    ' number; no match leaves the selection unchanged.
                    If VB6.GetItemData(cbMandant, i) = UserMandant Then
                        .SelectedIndex = i
                        Exit For
                    End If
                Next i
            End With
        End If

    Else 'update,insert
        cbMandant.Visible = True
        cbMandant.Left = lvMndtZuo.Left
        lvMndtZuo.Visible = False
        ' In the non-update path the record is taken from the current xxuser and the current
        ' mandant, with empty change fields.
        UserMandant = mandant.MandantNr
        TabX.SelectedTab = _TabX_TabSystem
        ReDim ar(8)
        ar(1) = CStr(xxuser.UserNr)
        ar(2) = Trim(xxuser.Username.Value)
        ar(3) = Trim(xxuser.UserDesc.Value)
        ar(4) = xxuser.UserAccess.Value
        ar(5) = ""
        ar(6) = ""
        ar(7) = CStr(UserMandant)
        ar(8) = ""
        lblAction.Text = LG(404)
        lblLastChanged.Text = StringS(".", 25) & vbNewLine & StringS(".", 25)
        txtEdit(0).Text = ar(1)
        txtEdit(3).Tag = "insert"
        txtEdit(4).Tag = "insert"
    End If
    txtEdit(1).Text = ar(2)
    EditedUserIsDBA = Get_User_DBAauth(ar(2), True)
    ' Marks an edited user whose stored mandant field is exactly "0".
    EditedUserIsMndt0 = ar(7) = "0"
    ' MandantSelectX keeps the selection as loaded; Write_UserOldOtherData_xx5 writes this value.
    MandantSelectX = "" 'set
    If MANDANTEN_VERSION Then
        For i = 0 To lvMndtZuo.Count - 1
            lvMndtZuo.Items(i).Checked = False
            lvMndtZuo.Items(i).Selected = False
        Next i
        ' Mandant below 1: a DBA gets every item checked. Other users get the items listed in
        ' User_OtherData checked, or every item when the select returns False. Mandant 1 or higher
        ' checks only that mandant's item.
        If UserMandant < 1 Then
            If EditedUserIsDBA Then
                For i = 0 To lvMndtZuo.Count - 1
                    lvMndtZuo.Items(i).Checked = True
                Next i
            Else
              MandantSelectX = ""
                If SelectUserOtherData_xx5(ar(2), MandantSelectX, success) Then
                    Dim MndtArray() As String
                    MndtArray = Split(MandantSelectX, ",")
                    If MndtArray.Length > 0 Then
                        For j = 0 To MndtArray.Length - 1
                            For i = 0 To lvMndtZuo.Count - 1
                                If MndtArray(j) = CStr(lvMndtZuo.Items(i).Tag) Then
                                    lvMndtZuo.Items(i).Checked = True
                                    ' Only the first match is centered and focused. For stored
                                    ' list "2,5", item 2 is checked and centered; item 5 is
                                    ' checked, the count becomes 2, and the loop exits without
                                    ' centering.
                                    If lvMndtZuo.CheckCount <> 1 Then Exit For
                                    CenterListItemIndex(lvMndtZuo, i)
                                    lvMndtZuo.Items(i).Focused = True
                                    Exit For
                                End If
                            Next i
                        Next j
                    End If

                Else
                    For i = 0 To lvMndtZuo.Count - 1
                        lvMndtZuo.Items(i).Checked = True
                    Next i
                End If
            End If
        Else
            ' A single assigned mandant becomes the whole loaded selection, e.g. UserMandant 4
            ' gives "4".
            MandantSelectX = CStr(UserMandant)
            For i = 0 To lvMndtZuo.Count - 1
                If UserMandant = CInt(lvMndtZuo.Items(i).Tag) Then
                    lvMndtZuo.Items(i).Checked = True
                    CenterListItemIndex(lvMndtZuo, i)
                    lvMndtZuo.Items(i).Focused = True
                    Exit For
                End If
            Next i
        End If
    End If

    txtEdit(2).Text = ar(3)
    If CStr(Me.Tag) = "update" Then
        ' The tab is enabled by bit 4 of the operator's rights for menu 3 when updating, and by
        ' bit 2 otherwise.
        TabX.Enabled = (ZUGRIFFSRECHT(3) And 4) > 0
    Else
        TabX.Enabled = (ZUGRIFFSRECHT(3) And 2) > 0
    End If
    UserIsEditedUser = bediener = ar(2)
    ' Operators editing their own account cannot rename it or change its rights tab.
    If UserIsEditedUser Then
        txtEdit(1).Enabled = False
        txtEdit(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
        TabX.SelectedTab = _TabX_TabSystem
        TabX.Enabled = False
    End If
    If TabX.Enabled Then
        ' An operator who is not DBA may not change a DBA or a mandant-0 user: fields 1 to 4, the
        ' tab, cmdSetAll and cmdOk are all disabled.
        If EditedUserIsDBA OrElse EditedUserIsMndt0 Then
            If Not UserIsDBA Then
                For j = 1 To 4
                    txtEdit(j).Enabled = False
                    txtEdit(j).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                Next j
                TabX.SelectedTab = _TabX_TabSystem
                TabX.Enabled = False
                cmdSetAll.Enabled = False
                cmdOk.Enabled = False
            End If
        End If
    Else
        ' With the tab disabled and ZUGRIFFSRECHT(3) below 2, fields 1 to 2 lock for one's own
        ' account. For another user, fields 1 to 4 lock and cmdOk is disabled. Example: rights
        ' value 1 while editing another user leaves everything read-only.
        fields = 0
        If ZUGRIFFSRECHT(3) < 2 Then
            If UserIsEditedUser Then
                fields = 2
            Else
                fields = 4
                cmdOk.Enabled = False
            End If
        End If
        If fields > 0 Then
            For j = 1 To fields
                txtEdit(j).Enabled = False
                txtEdit(j).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            Next j
            cmdSetAll.Enabled = False
        End If
    End If

    ' Runs after TabX.Enabled is final, because Set_Buttons reads it to decide which buttons may
    ' be enabled.
    For i = 0 To 9
        Set_Buttons(i)
    Next i
    For j = 0 To 6
        Set_DeviceCheck(j)
    Next j
    For j = 0 To 1
        Set_OtherCheck(j)
    Next j

    MousePointer = 0
    xSetFocus(txtEdit(1), False)

    ' Set last, so the flag is True only after loading; ReleaseForm clears it first.
    cbMandantClickOk = MANDANTEN_VERSION

  End Sub

  ''' <summary>
  ''' Returns every control to its neutral state so the form can be loaded again. Errors are ignored
  ''' unless DO_DEBUGMODE is set.
  ''' </summary>
  Private Sub ReleaseForm()
    Dim i, j As Short

    If Not DO_DEBUGMODE Then
        On Error Resume Next
    End If

    cbMandantClickOk = False

    lblAction.Text = ""
    lblLastChanged.Text = ""

    For i = 0 To 4
        txtEdit(i).Text = ""
    Next
    ' Fields were disabled as a group in InitializeForm, so checking field 1 tells whether 1 to 4
    ' need their colour and Enabled restored.
    If Not txtEdit(1).Enabled Then
        For i = 1 To 4
            txtEdit(i).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            txtEdit(i).Enabled = True
        Next i
    End If
    Dim tb As System.Windows.Forms.ToolStrip
    ' Indexes 0 to 9 map to tb0 to tb9, matching Set_Buttons. Toolbar item 1 is never touched,
    ' here or there.
    For j = 0 To 9
        Select Case j
            Case 1 : tb = tb1
            Case 2 : tb = tb2
            Case 3 : tb = tb3
            Case 4 : tb = tb4
            Case 5 : tb = tb5
            Case 6 : tb = tb6
            Case 7 : tb = tb7
            Case 8 : tb = tb8
            Case 9 : tb = tb9
            Case Else : tb = tb0
        End Select
        tb.Items(0).Enabled = True
        tb.Items(2).Enabled = True
        tb.Items(3).Enabled = True
        tb.Items(4).Enabled = True

        CType(tb.Items(0), System.Windows.Forms.ToolStripButton).Checked = False
        CType(tb.Items(2), System.Windows.Forms.ToolStripButton).Checked = False
        CType(tb.Items(3), System.Windows.Forms.ToolStripButton).Checked = False
        CType(tb.Items(4), System.Windows.Forms.ToolStripButton).Checked = False

        tb.Items(0).ImageIndex = 0
        tb.Items(2).ImageIndex = 0
        tb.Items(3).ImageIndex = 0
        tb.Items(4).ImageIndex = 0
    Next j

    For j = 0 To 6
        chkDevice(j).Enabled = True
        chkDevice(j).CheckState = System.Windows.Forms.CheckState.Unchecked
    Next j

    For j = 0 To 1
        chkOther(j).Enabled = True
        chkOther(j).CheckState = System.Windows.Forms.CheckState.Unchecked
    Next j

    cbMandant.SelectedIndex = -1
    cmdSetAll.Enabled = True
    cmdOk.Enabled = True

    ' Dropping ar means Set_Buttons and the check routines must not run until InitializeForm
    ' refills it.
    ar = Nothing
  End Sub

  ''' <summary>
  ''' Without USE_FBSQL, a runtime engine or a DBA user returns True at once. Otherwise every
  ''' toolbar and check box is passed to Grant_Tb_Access or Grant_Chk_Access. The first failure
  ''' exits, leaving the default False.
  ''' </summary>
  Private Function Grant_Access() As Boolean
		Dim i, AnfRight As Short
    Dim CheckRight As Boolean

    ' "Demote User xxx" muss auch in Einzelplatz funktionieren!
   	If Not USE_FBSQL AndAlso (IsRuntimeEngine Or EditedUserIsDBA) Then
      Grant_Access = True
			Exit Function
    End If

		' CheckRight is True when any of tb2 items 2 to 4 is checked; the same value goes to every
		' grant call below.
		For i = 2 To 4
			If CType(tb2.Items.Item(i), System.Windows.Forms.ToolStripButton).Checked Then
        CheckRight = True
        Exit For
      End If
		Next i
    For AnfRight = 0 To 9
        If Not Grant_Tb_Access(lblAction, txtEdit(1).Text, CheckRight, AnfRight, EditedUserIsDBA) Then Exit Function
    	' Lets the form repaint, including lblAction, between the individual grant calls.
    	System.Windows.Forms.Application.DoEvents()
    Next
    For AnfRight = 0 To 6
        If Not Grant_Chk_Access(lblAction, txtEdit(1).Text, CheckRight, chkDevice(AnfRight), EditedUserIsDBA) Then Exit Function
    	System.Windows.Forms.Application.DoEvents()
    Next
    For AnfRight = 0 To 1
        If Not Grant_Chk_Access(lblAction, txtEdit(1).Text, CheckRight, chkOther(AnfRight), EditedUserIsDBA) Then Exit Function
        System.Windows.Forms.Application.DoEvents()
    Next
    Return True
  End Function

  ''' <summary>
  ''' The toolbar's Tag is the menu number. Items 2, 3 and 4 stand for rights bits 2, 4 and 8, and
  ''' item 0 for bit 1. Image index 5 marks a button the operator may not set.
  ''' </summary>
  Private Sub Set_Buttons(ByVal tbIndex As Integer)
    Dim tb As System.Windows.Forms.ToolStrip

		Select Case tbIndex
			Case 1 : tb = tb1
			Case 2 : tb = tb2
			Case 3 : tb = tb3
			Case 4 : tb = tb4
			Case 5 : tb = tb5
			Case 6 : tb = tb6
			Case 7 : tb = tb7
			Case 8 : tb = tb8
			Case 9 : tb = tb9
			Case Else : tb = tb0
		End Select
		Dim Menu As Integer = valI(CStr(tb.Tag))
		Dim Rights As Integer
    Dim CheckRight As Boolean

		If TabX.Enabled Then
      tb.Items(2).Enabled = (ZUGRIFFSRECHT(Menu) And 2) > 0
      tb.Items(3).Enabled = (ZUGRIFFSRECHT(Menu) And 4) > 0
      tb.Items(4).Enabled = (ZUGRIFFSRECHT(Menu) And 8) > 0
      If Not tb.Items(2).Enabled Then tb.Items(2).ImageIndex = 5
      If Not tb.Items(3).Enabled Then tb.Items(3).ImageIndex = 5
      If Not tb.Items(4).Enabled Then tb.Items(4).ImageIndex = 5

      ' Item 0 stays usable whenever any higher right can be set, otherwise only with bit 1.
      If tb.Items(2).Enabled Or tb.Items(3).Enabled Or tb.Items(4).Enabled Then
        tb.Items(0).Enabled = True
      Else
        tb.Items(0).Enabled = (ZUGRIFFSRECHT(Menu) And 1) > 0
        If Not tb.Items(0).Enabled Then tb.Items(0).ImageIndex = 5
      End If
		End If
		' The character at position Menu, minus 64, is the bit set. Example: "G" (code 71) gives
		' 7, checking items 0, 2 and 3. ar(4) must be at least Menu characters long, or Asc fails
		' on an empty string.
		Rights = Asc(Mid(ar(4), Menu, 1)) - 64

		' In insert mode item 0 starts checked whenever it is enabled.
		CheckRight = (CStr(Me.Tag) = "insert") And tb.Items(0).Enabled
		If CheckRight Or (Rights And 1) > 0 Then
			CType(tb.Items(0), System.Windows.Forms.ToolStripButton).Checked = True
			tb.Items(0).ImageIndex = 1
		End If
		If (Rights And 2) > 0 Then
      CType(tb.Items(2), System.Windows.Forms.ToolStripButton).Checked = True
      tb.Items(2).ImageIndex = 2
			CheckRight = True
		End If
		If (Rights And 4) > 0 Then
      CType(tb.Items(3), System.Windows.Forms.ToolStripButton).Checked = True
      tb.Items(3).ImageIndex = 3
			CheckRight = True
		End If
		If (Rights And 8) > 0 Then
      CType(tb.Items(4), System.Windows.Forms.ToolStripButton).Checked = True
      tb.Items(4).ImageIndex = 4
			CheckRight = True
		End If
		If CheckRight Then
			' Once any right is shown, item 0 is locked unless the operator holds all four bits
			' (15).
			If (ZUGRIFFSRECHT(Menu) And 15) <> 15 Then tb.Items(0).Enabled = False
		End If
  End Sub

  Private Sub Set_DeviceCheck(ByVal Index As Short)
    Dim Rights As Integer

    Dim Menu As Integer = valI(CStr(Me.chkDevice(Index).Tag))
    ' The integer right is converted to Boolean, so any non-zero value enables the box.
    chkDevice(Index).Enabled = ZUGRIFFSRECHT(Menu)
    Rights = Asc(Mid(ar(4), Menu, 1)) - 64
    ' Any non-zero value checks the box; only "@" (code 64) leaves it unchecked.
    If Rights Then chkDevice(Index).CheckState = System.Windows.Forms.CheckState.Checked
  End Sub

  Private Sub Set_OtherCheck(ByVal Index As Short)
		Dim Rights As Integer

		Dim Menu As Integer = valI(CStr(Me.chkOther(Index).Tag))
    chkOther(Index).Enabled = ZUGRIFFSRECHT(Menu)
		Rights = Asc(Mid(ar(4), Menu, 1)) - 64
    If Rights Then chkOther(Index).CheckState = System.Windows.Forms.CheckState.Checked
	End Sub

  Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
		' While loading, a beep and DialogResult None keep the dialog open.
		If MousePointer = 11 Then
			BeepZ()
			Me.DialogResult = System.Windows.Forms.DialogResult.None
		Else
			UnloadMode = UnloadModeEnum.ulCancel
			Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		End If
	End Sub


    ''' <summary>
    ''' cc blocks re-entrant clicks, so cmdOkX_Click never runs twice at once.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        If cc Then Exit Sub
        cc = True
        cmdOkX_Click()
        cc = False
    End Sub

#Region "Windows Form Designer generated code "
#End Region
End Class
