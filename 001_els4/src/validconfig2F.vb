' Edits five validity slots for a device in a five-tab dialog. Each slot is stored as 8 hex
' characters (a mode byte, two value bytes and a flag byte), so the whole set is one 40-character
' string. On Shown the string is loaded from the database and decoded into the controls by
' ShowValidConfig, while Read fetches the same string from the device instead. OK and Write both
' go through AssignValidConfig, which builds the string with BuildValidConfig4x2 and stores it
' only when it differs from the cached XXValidCfg40; Write then also sends it to the device. Every
' handler reaches the per-slot controls through arrays that Load fills, and FrmBusy keeps the form
' open while an operation runs.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class validconfig2F
    Inherits System.Windows.Forms.Form




    ''' <summary>
    ''' One element per tab, 0 to 4. Load fills every array from the designer controls, and all
    ''' other methods index them by slot number, so slot n of the 40-character string maps to tab n.
    ''' </summary>
    Private tabPage(4) As TabPage
    Private optHhmm(4) As RadioButton
    Private optHours(4) As RadioButton
    Private optDays(4) As RadioButton
    Private optValidTo(4) As RadioButton
    ''' <summary>
    ''' Each text box's Tag holds the value last decoded from a stored slot. optXxx_CheckedChanged
    ''' copies it into Text when that mode is selected, so decoding writes Tag rather than Text.
    ''' </summary>
    Private txtHhmm(4) As skctrl4.ctrl_txt
    Private txtHours(4) As skctrl4.ctrl_txt
    Private txtDays(4) As skctrl4.ctrl_txt
    Private chkWriteValid(4) As CheckBox
    Private chkAccess(4) As CheckBox


    ''' <summary>
    ''' Last string read from the database or committed by AssignValidConfig; comparing against it
    ''' lets an unchanged configuration skip all SQL. After the database fallback it keeps whatever
    ''' non-40-character value was read, so the next assign always finds a difference and writes.
    ''' </summary>
    Private XXValidCfg40 As String
    Private DeviceDesc As String
    Private FrmMousePtr As Integer
    ''' <summary>
    ''' Upper bounds for the hours and days modes, set in Load to 240 and 365 and shown in the
    ''' option captions; the hours value must fit the single value byte of a slot.
    ''' </summary>
    Private MaxValidHours As Integer
    Private MaxValidDays As Integer
    ''' <summary>
    ''' True while a handler runs a database or device operation; FormClosing cancels any close
    ''' while it is set.
    ''' </summary>
    Private FrmBusy As Boolean
    Private TagDisabled As Boolean
    ''' <summary>
    ''' Maps the numeric codes 0, 11 and 13 onto the default, wait and app-starting cursors; any
    ''' other value raises run-time error 5 after FrmMousePtr has already been stored.
    ''' </summary>
    Public Property MousePointer() As Integer
        Get
            Dim ptr As Integer = FrmMousePtr
            Return ptr
        End Get
        Set(ByVal ptr As Integer)
            FrmMousePtr = ptr
            Select Case FrmMousePtr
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

    ''' <summary>
    ''' Decodes one 8-character slot into tab idx: four hex pairs become ByteArray, byte 0 picks the
    ''' mode, bytes 1–2 carry the value and byte 3 the flags. For example "02016D03" gives mode 2,
    ''' days 1*256+109 = 365, and flags 3, so both check boxes are set.
    ''' </summary>
    Private Sub ShowValidConfig( _
                                ByVal idx As Integer, _
                                ByVal ValidCfg8 As String)
        Dim ByteArray(3) As Byte
        Dim i As Integer
        Dim j As Integer
        j = 0
        ' i takes 1, 3, 5 and 7, so each Mid reads the next two-character pair.
        For i = 1 To 7 Step 2
            ByteArray(j) = valHexStrB(Mid(ValidCfg8, i, 2))
            j = j + 1
        Next
        Select Case ByteArray(0)
            Case 1
                txtHhmm(idx).Text = ""
                txtHours(idx).Tag = CStr(ByteArray(1))
                txtDays(idx).Text = ""
                optHours(idx).Checked = False
                ' Setting False first guarantees a CheckedChanged event on the True assignment
                ' even when the option was already checked; that event is what copies the new Tag
                ' into the text box.
                optHours(idx).Checked = True
            Case 2
                txtHhmm(idx).Text = ""
                txtHours(idx).Text = ""
                txtDays(idx).Tag = CStr(ByteArray(1) * 256 + ByteArray(2))
                optDays(idx).Checked = False
                optDays(idx).Checked = True
            Case 3
                txtHhmm(idx).Text = ""
                txtHours(idx).Text = ""
                txtDays(idx).Text = ""
                optValidTo(idx).Checked = False
                optValidTo(idx).Checked = True
            ' Mode 0 and any unrecognised mode byte both land here and are shown as hh:mm from
            ' bytes 1 and 2, e.g. "00081E01" shows 08:30 with only the write-valid box set.
            Case Else
                txtHhmm(idx).Tag = str0(ByteArray(1), 2) & ":" & str0(ByteArray(2), 2)
                txtHours(idx).Text = ""
                txtDays(idx).Text = ""
                optHhmm(idx).Checked = False
                optHhmm(idx).Checked = True
        End Select
        ' Bit 0 of the flag byte drives the write-valid box and bit 1 the access box; other bits
        ' are ignored.
        chkWriteValid(idx).Checked = (ByteArray(3) And 1) = 1
        chkAccess(idx).Checked = (ByteArray(3) And 2) = 2
    End Sub
    ''' <summary>
    ''' Loads the stored string from the database row for this device with input number -123 and
    ''' spreads it over the five tabs. Returns False on a read failure and also when the field is
    ''' not exactly 40 characters; in that case every tab is reset to 23:50 with write-valid on and
    ''' access off.
    ''' </summary>
    Private Function QueryValidConfig() As Boolean
        Dim ValidCfg40 As String
        Dim i As Integer
        Dim j As Integer
        Dim key As String
        Dim strNewValue As String
        Dim strFrom As String
        Dim Ki As String
        Dim strWhere As String
        Dim defect8 As Boolean
        QueryValidConfig = False
        strFrom = "quadalin.IO_Device_InputDesc"
        strWhere = WhereDeviceNr(device.DeviceNr) & " and Eingang=-123"
        Ki = "Beschreibung"
        ' The value is cached in XXValidCfg40 before the length check, so AssignValidConfig
        ' compares against it even when it is rejected here.
        XXValidCfg40 = Get_Field(strFrom, Ki, strWhere, defect8, False)
        If defect8 Then Exit Function
        If Len(XXValidCfg40) <> 40 Then
            For i = 0 To 4
                txtHhmm(i).Tag = "23:50"
                optHhmm(i).Checked = False
                optHhmm(i).Checked = True
                chkWriteValid(i).Checked = True
                chkAccess(i).Checked = False
            Next
            Exit Function
        End If
        j = 1
        ' Slot i occupies characters 8*i+1 to 8*i+8, and j tracks that start.
        For i = 0 To 4
            key = Mid(XXValidCfg40, j, 8)
            Call ShowValidConfig(i, key)
            j = j + 8
        Next
        QueryValidConfig = True
    End Function
    ''' <summary>
    ''' Builds the 40-character string from the controls and stores it when it differs from
    ''' XXValidCfg40. Returns True when nothing needed saving or the commit succeeded. Any invalid
    ''' slot ends it with False and no SQL, after BuildValidConfig4x2 has moved the user to the
    ''' offending field.
    ''' </summary>
    Private Function AssignValidConfig() As Boolean
        Dim ValidCfg40 As String
        Dim i As Integer
        Dim j As Integer
        Dim key As String
        Dim NewMessage As String
        Dim strValue As String
        Dim strNewValue As String
        Dim strInsert As String
        Dim insert_ok As Boolean
        Dim mndt As Integer
        Dim errmsg1 As String
        Dim Ki As String
        Dim strWhere As String
        'Quick check
        ValidCfg40 = ""
        For i = 0 To 4
            key = BuildValidConfig4x2(i)
            ' A rejected slot returns "", and a slot with no mode option checked yields only the
            ' two flag characters; either length fails this test.
            If Len(key) <> 8 Then
                Exit Function
            Else
                ValidCfg40 = ValidCfg40 & key
            End If
        Next i
        If ValidCfg40 = XXValidCfg40 Then
            AssignValidConfig = True
            Exit Function
        End If
        j = 1
        ' The log message lists only the slots that changed, each as a two-digit hex index
        ' followed by the old and new slot text.
        NewMessage = DeviceDesc & " - " & LG(1511)
        For i = 0 To 4
            key = Mid(ValidCfg40, j, 8)
            strValue = Mid(XXValidCfg40, j, 8)
            If key <> strValue Then
                strNewValue = hex0(i, 2) & ": " & strValue & " -> " & key
                NewMessage = Format2(NewMessage, strNewValue)
            End If
            j = j + 8
        Next
        strInsert = "quadalin.IO_Device_InputDesc"
        errmsg1 = LG(494)
        mndt = device.DeviceMndt
        ' The row values are the device number, the fixed input number -123 and the quoted
        ' 40-character string, matching the row QueryValidConfig reads.
        strValue = device.DeviceNr & ",-123," & AddHk(ValidCfg40)
        key = using2S("insert into # values(#)", strInsert, strValue)
        If Not SQL_ExecInsertStatement(errmsg1 _
                                        , device.DeviceTyp.Value _
                                        , NewMessage _
                                        , key _
                                        , -193, insert_ok, bediener, mndt, False) Then
            Exit Function
        End If
        ' When SQL_ExecInsertStatement sets insert_ok, the same row is rewritten by an update
        ' keyed on device number and input -123, with the same message and operator.
        If insert_ok Then
            strNewValue = "Beschreibung=" & AddHk(ValidCfg40)
            strWhere = WhereDeviceNr(device.DeviceNr) & " and Eingang=-123"
            key = using2S("update # set # ", strInsert, strNewValue) & strWhere
            If Not SQL_ExecUpdateStatement(errmsg1 _
                                            , "" _
                                            , NewMessage _
                                            , key _
                                            , 0, insert_ok, bediener, mndt, False) Then
                Exit Function
            End If
        End If
        ' Both statements become permanent only here. The cache changes only after a successful
        ' commit, so a failed commit leaves XXValidCfg40 at its old value for the next comparison.
        If Commit() Then
            XXValidCfg40 = ValidCfg40
        Else
            Call Rollback()
            Exit Function
        End If
        AssignValidConfig = True
    End Function
    ''' <summary>
    ''' Reads the string directly from the first tagged device and shows it without touching the
    ''' database or XXValidCfg40. A later OK or Write therefore stores the device values if they
    ''' differ from the cached database value. Returns True only when a full 40-character answer was
    ''' decoded.
    ''' </summary>
    Private Function ReadValidConfig() As Boolean
        Dim key As String
        Dim ValidCfg40 As String
        Dim Idx As Integer
        Dim i As Integer
        Dim j As Integer
        Dim nDevBuf As Integer
        Dim defect8 As Boolean
        Dim defect8True As Boolean
        Dim Def4 As Boolean
        Dim Def5 As Boolean
        Dim Def6 As Boolean
        ' At least one tagged device is required; with none, the user only hears a beep.
        If Not Get_TaggedDevices(device.DeviceNr, nDevBuf, Def4, Def5, Def6, False) Then Exit Function
        If nDevBuf = 0 Then
            BeepZ()
            Exit Function
        End If
        ' When a second local address is known, the user must first pick the network card, and
        ' cancelling aborts.
        If xSock1.LocalHostIP2 <> "" Then
            If Not SelectNetworkCardDialog() Then
                BeepZ()
                Exit Function
            End If
        End If
        Idx = 1
        ValidCfg40 = ""
        ' Reading is set up with EPROM address 0, whereas WriteValidConfig uses 20.
        dalbevio.Set_EpromAddr(0, -1)
        ' Only xdevice(1) is contacted, even when more devices are tagged; the answer comes back
        ' through the last argument.
        If Not Send_DalbeVio(xdevice(Idx).IP_Adresse _
                        , xdevice(Idx).IP_Port _
                        , xdevice(Idx).DeviceTyp.Value _
                        , xdevice(Idx).DeviceSNr.Value _
                        , xdevice(Idx).DeviceDesc _
                        , "3³", -1, 2, False, ValidCfg40) Then
            Exit Function
        ElseIf Len(ValidCfg40) <> 40 Then
            ' Like the database fallback, this clears Checked before setting it.
            For i = 0 To 4
                txtHhmm(i).Tag = "23:50"
                optHhmm(i).Checked = False
                optHhmm(i).Checked = True
                chkWriteValid(i).Checked = True
                chkAccess(i).Checked = False
            Next
        Else
            j = 1
            For i = 0 To 4
                key = Mid(ValidCfg40, j, 8)
                Call ShowValidConfig(i, key)
                j = j + 8
            Next
            ReadValidConfig = True
        End If
    End Function
    ''' <summary>
    ''' Saves to the database through AssignValidConfig, then sends the same 40 characters to the
    ''' first tagged device and confirms with a message. The commit happens before the device is
    ''' contacted, so a failed send leaves the new string in the database but not on the device.
    ''' </summary>
    Private Function WriteValidConfig() As Boolean
        Dim ValidCfg40 As String
        Dim ValidCfg8 As String
        Dim Idx As Integer
        Dim i As Integer
        Dim Jdx As Integer
        Dim MsgText As String
        Dim ltmp1 As Boolean
        Dim lnetwrk As Boolean
        Dim lsock As Boolean
        Dim Def6 As Boolean
        Dim defect8 As Boolean
        Dim defect8True As Boolean
        If Not Get_TaggedDevices(device.DeviceNr, Jdx, lnetwrk, lsock, Def6, False) Then Exit Function
        If Jdx = 0 Then
            BeepZ()
            Exit Function
        End If
        If xSock1.LocalHostIP2 <> "" Then
            If Not SelectNetworkCardDialog() Then
                Call MsgBox1(LG(374), MsgBoxStyle.Information, "")
                Exit Function
            End If
        End If

        '        +---------------------+-------+----+--------+
        '    For protocol "orig", write-buffer address = 20d
        '        |ValidCfg40           | Unused|Days|ValidHrs|
        '        +---------------------+-------+----+--------+

        '        +---------------------+-------+----+--------+
        '    For protocol "solrorex1", write-buffer address = 24d
        '        |ValidCfg40           |  Days |ValidHrs  |Ks|
        '        +---------------------+-------+----+--------+

        '        +---------------------+-------+----+--------+
        '    For protocol "velrevia1", write-buffer address = 28d
        '        |ValidCfg40           |Unused |ValidHrs  |Ks|
        '        +---------------------+-------+----+--------+

        If Not AssignValidConfig() Then
            Exit Function
        End If
        MsgText = ""
        ' Rebuilds the 40 characters from the controls rather than reusing the string
        ' AssignValidConfig stored.
        For i = 0 To 4
            ValidCfg8 = BuildValidConfig4x2(i)
            If Len(ValidCfg8) <> 8 Then
                Exit Function
            Else
                MsgText = MsgText & ValidCfg8
            End If
        Next i
        ' 4 * 5 = 20 is the write-buffer address listed for the "orig" layout in the table above.
        ' The hex text is placed in the buffer before Send_DalbeVio transmits it.
        dalbevio.Set_EpromAddr(4 * 5, -1)
        dalbevio.Set_EpromHexBuf(MsgText)
        Idx = 1
        If Not Send_DalbeVio(xdevice(Idx).IP_Adresse _
                        , xdevice(Idx).IP_Port _
                        , xdevice(Idx).DeviceTyp.Value _
                        , xdevice(Idx).DeviceSNr.Value _
                        , xdevice(Idx).DeviceDesc _
                        , "3³", -1, 2, False, MsgText) Then
            Exit Function
        End If
        Call MsgBox1(LG(790), MsgBoxStyle.Information, "")
        WriteValidConfig = True
    End Function
    ''' <summary>
    ''' Encodes the controls of tab idx as one slot: two hex digits for the mode, four for the value
    ''' and two for the flags. On invalid input it selects the tab, beeps, focuses the faulty text
    ''' box and returns "".
    ''' </summary>
    Private Function BuildValidConfig4x2(ByVal idx As Integer) As String

        Dim checkbits As Integer
        Dim ValidConfigSlot As String = ""
        Dim ValidHoursStr As String
        Dim ValidHours As String
        Dim ValidHoursInt As Integer
        Dim Hours As String
        Dim HoursOk As Boolean
        Dim DaysStr As String
        Dim Days As String
        Dim DaysInt As Integer
        Dim DaysOk As Boolean

        If optHhmm(idx).Checked Then
            ValidHours = txtHhmm(idx).Text
            ' Only the length is checked. Characters 1–2 and 4–5 become hours and minutes and the
            ' separator is not examined, so "08:30" gives "00081E".
            If Len(ValidHours) <> 5 Then
                tabSTyp.SelectedTab = tabPage(idx)
                BeepZ()
                xSetFocus(txtHhmm(idx), False)
                Return ""
            Else
                ValidConfigSlot = "00" _
                                    & hex0(valI(Mid(ValidHours, 1, 2)), 2) _
                                    & hex0(valI(Mid(ValidHours, 4, 2)), 2)
            End If
        ElseIf optHours(idx).Checked Then
            ValidHoursStr = txtHours(idx).Text
            HoursOk = ValidHoursStr <> ""
            If HoursOk Then
                ValidHoursInt = valI(ValidHoursStr)
                ' Hours outside 1 to MaxValidHours are rejected; a valid 24 becomes "0118FF", with
                ' FF filling the unused second value byte.
                HoursOk = Not (ValidHoursInt <= 0 OrElse ValidHoursInt > MaxValidHours)
            End If
            If Not HoursOk Then
                tabSTyp.SelectedTab = tabPage(idx)
                BeepZ()
                xSetFocus(txtHours(idx), False)
                Return ""
            Else
                Hours = hex0(ValidHoursInt, 2)
                ValidConfigSlot = "01" _
                                    & Hours _
                                    & "FF"
            End If
        ElseIf optDays(idx).Checked Then
            DaysStr = txtDays(idx).Text
            DaysOk = DaysStr <> ""
            If DaysOk Then
                DaysInt = valI(DaysStr)
                ' Days become four hex digits, high byte first, matching the 256*hi+lo decode in
                ' ShowValidConfig; 365 gives "02016D".
                DaysOk = Not (DaysInt <= 0 OrElse DaysInt > MaxValidDays)
            End If
            If Not DaysOk Then
                tabSTyp.SelectedTab = tabPage(idx)
                BeepZ()
                xSetFocus(txtDays(idx), False)
                Return ""
            Else
                Days = hex0(DaysInt, 4)
                ValidConfigSlot = "02" _
                                    & Days
            End If
        ElseIf optValidTo(idx).Checked Then
            ' The valid-to mode carries no value, so both value bytes are FF.
            ValidConfigSlot = "03" _
                                & "FFFF"
        End If
        ' Both boxes checked gives flags 03. The flags are appended even when no mode option was
        ' checked, which leaves a 2-character slot.
        checkbits = 0
        If chkWriteValid(idx).Checked Then checkbits = 1
        If chkAccess(idx).Checked Then checkbits = checkbits Or 2
        ValidConfigSlot = ValidConfigSlot _
                        & hex0(checkbits, 2)
        BuildValidConfig4x2 = ValidConfigSlot
    End Function

    ''' <summary>
    ''' FrmBusy and the wait cursor stay set for the whole read, so the form cannot close
    ''' mid-operation; both are reset afterwards whatever the result.
    ''' </summary>
    Private Sub cmdRead_Click(sender As Object, e As EventArgs) Handles cmdRead.Click
        FrmBusy = True
        MousePointer() = 11
        pause(50)
        Call ReadValidConfig()
        MousePointer() = 0
        FrmBusy = False
    End Sub

    Private Sub cmdWrite_Click(sender As Object, e As EventArgs) Handles cmdWrite.Click
        FrmBusy = True
        MousePointer() = 11
        pause(50)
        Call WriteValidConfig()
        MousePointer() = 0
        FrmBusy = False
    End Sub
    ''' <summary>
    ''' Closes only when AssignValidConfig succeeds, so a validation or SQL failure keeps the dialog
    ''' open.
    ''' </summary>
    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        FrmBusy = True
        MousePointer() = 11
        pause(50)
        Dim assigned As Boolean = AssignValidConfig()
        MousePointer() = 0
        FrmBusy = False
        If assigned Then Close()
    End Sub
    Private Sub cmdEsc_Click(sender As Object, e As EventArgs) Handles cmdEsc.Click
        Close()
    End Sub
    ''' <summary>
    ''' Loading runs after the form is visible; QueryValidConfig writes through the arrays, so Load
    ''' must already have filled them.
    ''' </summary>
    Private Sub validconfig2F_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        FrmBusy = True
        MousePointer() = 11
        pause(100)
        Call QueryValidConfig()
        Call xSetFocus(cmdEsc, False)
        MousePointer() = 0
        FrmBusy = False
    End Sub
    ''' <summary>
    ''' Sets the limits and captions and binds the numbered designer controls into the per-slot
    ''' arrays. Each tab's frame is enabled only when the matching els4F entry is enabled and the
    ''' user's right at index 10 to 14 has the bit with value 4. Tabs 1 to 4 copy their captions
    ''' from tab 0.
    ''' </summary>
    Private Sub validconfig2F_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Icon = deviceF.Icon
        CenterToParent()
        DeviceDesc = "DOM ITT"
        Text = LG(494) & " " & DeviceDesc
        ' These bounds must be set before the option captions below, which display them.
        MaxValidHours = 240
        MaxValidDays = 365
        tabSTyp0.Text = xFeld(0, 4)
        tabSTyp1.Text = xFeld(1, 4)
        tabSTyp2.Text = xFeld(2, 4)
        tabSTyp3.Text = xFeld(3, 4)
        tabSTyp4.Text = xFeld(4, 4)
        With els4F
            frmX0.Enabled = .mStamm_Typen(0).Enabled _
            AndAlso (USER1.ZUGRIFFSRECHT(10) And 4) = 4
            frmX1.Enabled = .mStamm_Typen(1).Enabled _
            AndAlso (USER1.ZUGRIFFSRECHT(11) And 4) = 4
            frmX2.Enabled = .mStamm_Typen(2).Enabled _
            AndAlso (USER1.ZUGRIFFSRECHT(12) And 4) = 4
            frmX3.Enabled = .mStamm_Typen(3).Enabled _
            AndAlso (USER1.ZUGRIFFSRECHT(13) And 4) = 4
            frmX4.Enabled = .mStamm_Typen(4).Enabled _
            AndAlso (USER1.ZUGRIFFSRECHT(14) And 4) = 4
        End With
        frmX0.Text = TTText(LG(1511))
        optHhmm0.Text = LG(1516)
        optHours0.Text = using1I(LG(1517), MaxValidHours)
        optDays0.Text = using1I(LG(1527), MaxValidDays)
        optValidTo0.Text = LG(1528)
        chkWriteValid0.Text = LG(1529)
        chkAccess0.Text = LG(1530)
        tabPage(0) = tabSTyp0
        optHhmm(0) = optHhmm0
        optHours(0) = optHours0
        optDays(0) = optDays0
        optValidTo(0) = optValidTo0
        txtHhmm(0) = txtHhmm0
        txtHours(0) = txtHours0
        txtDays(0) = txtDays0
        chkWriteValid(0) = chkWriteValid0
        chkAccess(0) = chkAccess0

        frmX1.Text = frmX0.Text
        optHhmm1.Text = optHhmm0.Text
        optHours1.Text = optHours0.Text
        optDays1.Text = optDays0.Text
        optValidTo1.Text = optValidTo0.Text
        chkWriteValid1.Text = chkWriteValid0.Text
        chkAccess1.Text = chkAccess0.Text
        tabPage(1) = tabSTyp1
        optHhmm(1) = optHhmm1
        optHours(1) = optHours1
        optDays(1) = optDays1
        optValidTo(1) = optValidTo1
        txtHhmm(1) = txtHhmm1
        txtHours(1) = txtHours1
        txtDays(1) = txtDays1
        chkWriteValid(1) = chkWriteValid1
        chkAccess(1) = chkAccess1

        frmX2.Text = frmX0.Text
        optHhmm2.Text = optHhmm0.Text
        optHours2.Text = optHours0.Text
        optDays2.Text = optDays0.Text
        optValidTo2.Text = optValidTo0.Text
        chkWriteValid2.Text = chkWriteValid0.Text
        chkAccess2.Text = chkAccess0.Text
        tabPage(2) = tabSTyp2
        optHhmm(2) = optHhmm2
        optHours(2) = optHours2
        optDays(2) = optDays2
        optValidTo(2) = optValidTo2
        txtHhmm(2) = txtHhmm2
        txtHours(2) = txtHours2
        txtDays(2) = txtDays2
        chkWriteValid(2) = chkWriteValid2
        chkAccess(2) = chkAccess2

        frmX3.Text = frmX0.Text
        optHhmm3.Text = optHhmm0.Text
        optHours3.Text = optHours0.Text
        optDays3.Text = optDays0.Text
        optValidTo3.Text = optValidTo0.Text
        chkWriteValid3.Text = chkWriteValid0.Text
        chkAccess3.Text = chkAccess0.Text
        tabPage(3) = tabSTyp3
        optHhmm(3) = optHhmm3
        optHours(3) = optHours3
        optDays(3) = optDays3
        optValidTo(3) = optValidTo3
        txtHhmm(3) = txtHhmm3
        txtHours(3) = txtHours3
        txtDays(3) = txtDays3
        chkWriteValid(3) = chkWriteValid3
        chkAccess(3) = chkAccess3

        frmX4.Text = frmX0.Text
        optHhmm4.Text = optHhmm0.Text
        optHours4.Text = optHours0.Text
        optDays4.Text = optDays0.Text
        optValidTo4.Text = optValidTo0.Text
        chkWriteValid4.Text = chkWriteValid0.Text
        chkAccess4.Text = chkAccess0.Text
        tabPage(4) = tabSTyp4
        optHhmm(4) = optHhmm4
        optHours(4) = optHours4
        optDays(4) = optDays4
        optValidTo(4) = optValidTo4
        txtHhmm(4) = txtHhmm4
        txtHours(4) = txtHours4
        txtDays(4) = txtDays4
        chkWriteValid(4) = chkWriteValid4
        chkAccess(4) = chkAccess4

        cmdRead.Text = LG(1514)
        cmdWrite.Text = LG(1515)
        cmdOk.Text = LG(97)
        cmdEsc.Text = LG(10)
    End Sub
    ''' <summary>
    ''' Cancels any close request, including Esc, while FrmBusy is set, and beeps instead.
    ''' </summary>
    Private Sub rfioconfigF_FormClosing(sender As Object, _
                                e As FormClosingEventArgs) _
        Handles Me.FormClosing
        If FrmBusy Then
            BeepZ()
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Runs on every CheckedChanged in slot idx, for the option being unchecked as well as the one
    ''' being checked. It clears all three boxes and enables only the box for the checked mode,
    ''' shown in Ivory, with the others in OLE color &amp;HC0FFFF. It then refills the active box
    ''' from its Tag, so unsaved typed text is lost on switching modes.
    ''' </summary>
    Private Sub optXxx_CheckedChanged(idx As Integer)
        txtHhmm(idx).Text = ""
        txtHours(idx).Text = ""
        txtDays(idx).Text = ""
        If optHhmm(idx).Checked Then
            txtHhmm(idx).Enabled = True
            txtHours(idx).Enabled = False
            txtDays(idx).Enabled = False
            txtHhmm(idx).BackColor = System.Drawing.Color.Ivory
            txtHours(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtDays(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtHhmm(idx).Text = txtHhmm(idx).Tag

        ElseIf optHours(idx).Checked Then
            txtHhmm(idx).Enabled = False
            txtHours(idx).Enabled = True
            txtDays(idx).Enabled = False
            txtHhmm(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtHours(idx).BackColor = System.Drawing.Color.Ivory
            txtDays(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtHours(idx).Text = txtHours(idx).Tag

        ElseIf optDays(idx).Checked Then
            txtHhmm(idx).Enabled = False
            txtHours(idx).Enabled = False
            txtDays(idx).Enabled = True
            txtHhmm(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtHours(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtDays(idx).BackColor = System.Drawing.Color.Ivory
            txtDays(idx).Text = txtDays(idx).Tag

        ElseIf optValidTo(idx).Checked Then
            ' Valid-to has no input, so all three boxes stay disabled and empty.
            txtHhmm(idx).Enabled = False
            txtHours(idx).Enabled = False
            txtDays(idx).Enabled = False
            txtHhmm(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtHours(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtDays(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)

        End If
    End Sub
    ''' <summary>
    ''' Each of the twenty option handlers only forwards its slot number to optXxx_CheckedChanged.
    ''' </summary>
    Private Sub optHhmm0_CheckedChanged(sender As Object, e As EventArgs) Handles optHhmm0.CheckedChanged
        optXxx_CheckedChanged(0)
    End Sub
    Private Sub optHhmm1_CheckedChanged(sender As Object, e As EventArgs) Handles optHhmm1.CheckedChanged
        optXxx_CheckedChanged(1)
    End Sub
    Private Sub optHhmm2_CheckedChanged(sender As Object, e As EventArgs) Handles optHhmm2.CheckedChanged
        optXxx_CheckedChanged(2)
    End Sub
    Private Sub optHhmm3_CheckedChanged(sender As Object, e As EventArgs) Handles optHhmm3.CheckedChanged
        optXxx_CheckedChanged(3)
    End Sub
    Private Sub optHhmm4_CheckedChanged(sender As Object, e As EventArgs) Handles optHhmm4.CheckedChanged
        optXxx_CheckedChanged(4)
    End Sub
    Private Sub optHours0_CheckedChanged(sender As Object, e As EventArgs) Handles optHours0.CheckedChanged
        optXxx_CheckedChanged(0)
    End Sub
    Private Sub optHours1_CheckedChanged(sender As Object, e As EventArgs) Handles optHours1.CheckedChanged
        optXxx_CheckedChanged(1)
    End Sub
    Private Sub optHours2_CheckedChanged(sender As Object, e As EventArgs) Handles optHours2.CheckedChanged
        optXxx_CheckedChanged(2)
    End Sub
    Private Sub optHours3_CheckedChanged(sender As Object, e As EventArgs) Handles optHours3.CheckedChanged
        optXxx_CheckedChanged(3)
    End Sub
    Private Sub optHours4_CheckedChanged(sender As Object, e As EventArgs) Handles optHours4.CheckedChanged
        optXxx_CheckedChanged(4)
    End Sub
    Private Sub optDays0_CheckedChanged(sender As Object, e As EventArgs) Handles optDays0.CheckedChanged
        optXxx_CheckedChanged(0)
    End Sub
    Private Sub optDays1_CheckedChanged(sender As Object, e As EventArgs) Handles optDays1.CheckedChanged
        optXxx_CheckedChanged(1)
    End Sub
    Private Sub optDays2_CheckedChanged(sender As Object, e As EventArgs) Handles optDays2.CheckedChanged
        optXxx_CheckedChanged(2)
    End Sub
    Private Sub optDays3_CheckedChanged(sender As Object, e As EventArgs) Handles optDays3.CheckedChanged
        optXxx_CheckedChanged(3)
    End Sub
    Private Sub optDays4_CheckedChanged(sender As Object, e As EventArgs) Handles optDays4.CheckedChanged
        optXxx_CheckedChanged(4)
    End Sub
    Private Sub optValidTo0_CheckedChanged(sender As Object, e As EventArgs) Handles optValidTo0.CheckedChanged
        optXxx_CheckedChanged(0)
    End Sub
    Private Sub optValidTo1_CheckedChanged(sender As Object, e As EventArgs) Handles optValidTo1.CheckedChanged
        optXxx_CheckedChanged(1)
    End Sub
    Private Sub optValidTo2_CheckedChanged(sender As Object, e As EventArgs) Handles optValidTo2.CheckedChanged
        optXxx_CheckedChanged(2)
    End Sub
    Private Sub optValidTo3_CheckedChanged(sender As Object, e As EventArgs) Handles optValidTo3.CheckedChanged
        optXxx_CheckedChanged(3)
    End Sub
    Private Sub optValidTo4_CheckedChanged(sender As Object, e As EventArgs) Handles optValidTo4.CheckedChanged
        optXxx_CheckedChanged(4)
    End Sub
    ''' <summary>
    ''' Normalises an entered hh:mm value when the box loses focus, leaving text that is not exactly
    ''' 5 characters unchanged. Otherwise it builds a number from characters 4–5, 1–2 and 9–10 of
    ''' DateString plus the entered hours and minutes, passes it to PRO_Insert_Gueltig, and shows
    ''' bytes 3 and 4 of the result as hh:mm.
    ''' </summary>
    Private Sub txtHhmm_LostFocus(idx As Integer)
        Dim basedate As String
        Dim chkdate As String
        Dim chkMonth As String
        Dim chkday As String
        Dim strDec As Double
        Dim chkhours As String
        Dim chkmins As String
        Dim strHress As String
        Dim i As Integer
        Dim chkHssX As String
        Dim ByteArray(4) As Byte
        basedate = DateString
        chkdate = txtHhmm(idx).Text
        If (Len(chkdate) <> 5) Then Exit Sub
        chkMonth = Mid(basedate, 4, 2)
        chkday = Mid(basedate, 1, 2)
        Dim Yr = Mid(basedate, 9, 2)
        chkhours = Mid(chkdate, 1, 2)
        chkmins = Mid(chkdate, 4, 2)
        strDec = valD(chkMonth & chkday & Yr & chkhours & chkmins)
        Call dalbevio.PRO_Insert_Gueltig(strDec, False, 0, ByteArray)
        strHress = str0(ByteArray(0), 2)
        For i = 1 To 4
            strHress = strHress & str0(ByteArray(i), 2)
        Next i
        chkhours = str0(ByteArray(3), 2)
        chkmins = str0(ByteArray(4), 2)
        txtHhmm(idx).Text = chkhours & ":" & chkmins
    End Sub
    ''' <summary>
    ''' The five LostFocus handlers only forward their slot number.
    ''' </summary>
    Private Sub txtHhmm0_LostFocus(sender As Object, e As EventArgs) Handles txtHhmm0.LostFocus
        txtHhmm_LostFocus(0)
    End Sub
    Private Sub txtHhmm1_LostFocus(sender As Object, e As EventArgs) Handles txtHhmm1.LostFocus
        txtHhmm_LostFocus(1)
    End Sub
    Private Sub txtHhmm2_LostFocus(sender As Object, e As EventArgs) Handles txtHhmm2.LostFocus
        txtHhmm_LostFocus(2)
    End Sub
    Private Sub txtHhmm3_LostFocus(sender As Object, e As EventArgs) Handles txtHhmm3.LostFocus
        txtHhmm_LostFocus(3)
    End Sub
    Private Sub txtHhmm4_LostFocus(sender As Object, e As EventArgs) Handles txtHhmm4.LostFocus
        txtHhmm_LostFocus(4)
    End Sub
End Class
