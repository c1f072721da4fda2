' Edits a 16-byte input/output configuration for the device in the global `device` record, shown
' as two inputs, one output, four events and their times. The bytes travel as a 32-character hex
' string. ShowIOConfig spreads such a string over the controls, and BuildIOConfig16x2 packs the
' controls back into one. That string is read from or written to a one-line file, to two rows of a
' database table, or to the device itself through Send_DalbeVio. Load must fill every list before
' Shown calls QueryIOConfig, because decoding checks ListCount and searches ItemData. Dependent
' controls keep the user's last value in their Tag, and the shared TagDisabled flag stops
' code-driven changes from overwriting those Tags.
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Friend Class rfioconfigF
    Inherits System.Windows.Forms.Form
#Region "Windows-Funktionen"
#Region "Deklarationen"
    ''' <summary>
    ''' Hex string from the Eingang=1 row as last read by QueryIOConfig. AssignIOConfig compares the
    ''' packed controls with it to skip an unchanged write. Nothing in this form refreshes it after
    ''' a successful write.
    ''' </summary>
    Dim XXioCfg32 As String
    ''' <summary>
    ''' Description from the Eingang=2 row as last read by QueryIOConfig. AssignIOConfig uses it
    ''' together with XXioCfg32 for the unchanged check.
    ''' </summary>
    Dim XXioDesc As String
    ''' <summary>
    ''' Base captions of the two edge checkboxes. The handlers append " [+]" for checked or " [--]"
    ''' for indeterminate, and show the bare caption for unchecked.
    ''' </summary>
    Dim chkE1Text As String
    Dim chkE2Text As String
    ''' <summary>
    ''' Numeric cursor code behind the MousePointer property.
    ''' </summary>
    Dim FrmMousePtr As Integer
    ''' <summary>
    ''' Set by the button handlers and the Shown handler for as long as they run. FormClosing
    ''' refuses every close while it is True.
    ''' </summary>
    Dim FrmBusy As Boolean
    ''' <summary>
    ''' True while a selection handler changes other controls in code, so that their own change
    ''' handlers leave the Tags (the user's last values) untouched. Every handler that sets it
    ''' clears it again on exit, even when one handler calls another.
    ''' </summary>
    Dim TagDisabled As Boolean
    ''' <summary>
    ''' Whether the checkbox was checked (Tag "1") just before its latest change. The Click handlers
    ''' use it to turn a checked-to-unchecked click into the indeterminate state.
    ''' </summary>
    Dim CheckedE1Before As Boolean
    Dim CheckedE2Before As Boolean
    ''' <summary>
    ''' True when the device type is "22". It is set at the start of Load, before the output and
    ''' event lists are filled, because both lists differ by it.
    ''' </summary>
    Dim IsGuardian As Boolean
#End Region

#Region "Eigenschaften"
    ''' <summary>
    ''' Maps the cursor codes used across this form to WinForms cursors: 11 gives the wait cursor,
    ''' 13 gives the app-starting cursor and 0 gives the default cursor. Any other value raises
    ''' run-time error 5, after the stored code has already been changed.
    ''' </summary>
    Public Property MousePointer() As Integer
        Get
            MousePointer = FrmMousePtr
        End Get
        ' d.h. = MousePointer
        Set(ByVal Value As Integer)
            ' d.h. MousePointer =
            FrmMousePtr = Value
            Select Case FrmMousePtr
                Case 11 'SanduhrCursor
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 'SanduhrPfeilCursor
                    Cursor = System.Windows.Forms.Cursors.AppStarting
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
#End Region
#End Region

#Region "Private-Funktionen"
    ' Config bedeutet, das IO Config vom RFNM. Der TagText wird dann verwendet um die einen oder anderen Optionen temporär auszublenden!
    Private Function ShowIOConfig(ByVal ioCfg32 As String, ByVal ioDesc As String) As Boolean
        ' Decodes ioCfg32 into the controls and returns False at the first byte that has no
        ' matching entry. Controls set before that byte keep their new values. The byte layout is:
        ' 0 and 1 for input 1, 2 and 3 for input 2, 4 and 5 for the output, 6 and 7 for times A
        ' and B, 8 to 11 for event codes, and 12 to 15 for event times.
        Dim ioConfig(15) As Byte
        Dim i16, i32 As Integer

        chkEingang1.Checked = False
        chkEingang2.Checked = False
        ' ReadIOConfig passes an empty description, so reading from the device blanks this box.
        ' CheckIOConfig then blocks Save, Write and OK until a description is typed.
        txtDesc.Text = ioDesc
        i32 = 0
        i16 = 1
        ' Each pass turns two hex characters into one byte. i16 walks the string positions 1, 3,
        ' …, 31 and i32 the byte index 0 to 15. For example, a string starting "83" gives
        ' ioConfig(0) = &H83.
        Do While i16 <= 31
            ioConfig(i32) = valHexStrB(Mid(ioCfg32, i16, 2))
            i32 = i32 + 1
            i16 = i16 + 2
        Loop
        ' Writes the first byte as lowercase hex to the debug output only. No state changes.
        Debug.Print(LCase(Trim(Hex(ioConfig(0)))))
        ' The low six bits select the input type, which must be a valid list position (0 to 12
        ' with the 13 entries added in Load). Example: &H83 And &H3F = 3.
        i16 = ioConfig(0) And &H3F
        Select Case i16  ' Eingang 1
            Case 0 To cbEingang1.ListCount - 1
                cbEingang1.ListIndex = i16
            Case Else
                Return False
        End Select
        ' The top two bits hold the edge setting: 00 is unchecked, &H80 is checked and &HC0 is
        ' indeterminate. &H40 matches no state and fails the decode. Example: &H83 And &HC0 =
        ' &H80, so the box is checked.
        i16 = (ioConfig(0) And &HC0)
        Select Case i16 ' flanke Eingang 1
            Case 0
                chkEingang1.CheckState = CheckState.Unchecked
            Case &H80
                chkEingang1.CheckState = CheckState.Checked
            Case &HC0
                chkEingang1.CheckState = CheckState.Indeterminate
            Case Else
                Return False
        End Select
        ' The extra-code byte may only be 0, 1, &H80 or &H81, mapped to list positions 0 to 3.
        ' These match the ItemData values set in Load, so BuildIOConfig16x2 writes the same byte
        ' back.
        i16 = ioConfig(01)
        Select Case i16 ' Extra Code E1
            Case 0 To 1
                cbSpecE1.ListIndex = i16
            Case &H80
                cbSpecE1.ListIndex = 2
            Case &H81
                cbSpecE1.ListIndex = 3
            Case Else
                Return False
        End Select

        ' Input 2 uses bytes 2 and 3 with the same layout and checks as input 1.
        i16 = (ioConfig(02) And &H3F)
        Select Case i16 'Eingang 2
            Case 0 To cbEingang2.ListCount - 1
                cbEingang2.ListIndex = i16
            Case Else
                Return False
        End Select
        i16 = ioConfig(02) And &HC0
        Select Case i16 ' flanke Eingang 2
            Case 0
                chkEingang2.CheckState = CheckState.Unchecked
            Case &H80
                chkEingang2.CheckState = CheckState.Checked
            Case &HC0
                chkEingang2.CheckState = CheckState.Indeterminate
            Case Else
                Return False
        End Select
        i16 = ioConfig(03)
        Select Case i16 ' Extra Code E2
            Case 0 To 1
                cbSpecE2.ListIndex = i16
            Case &H80
                cbSpecE2.ListIndex = 2
            Case &H81
                cbSpecE2.ListIndex = 3
            Case Else
                Return False
        End Select
        ' The output byte is the list position itself, because each ItemData of cbAusgang equals
        ' its index (0 to 6).
        i16 = ioConfig(04)
        Select Case i16 'Ausgang
            Case 0 To cbAusgang.ListCount - 1
                cbAusgang.ListIndex = i16
            Case Else
                Return False
        End Select
        ' The output extra code accepts only 0 or &H80, stored as positions 0 and 1.
        i16 = ioConfig(05)
        Select Case i16 'Extra Code Ausgang
            Case 0
                cbSpecA.ListIndex = 0
            Case &H80
                cbSpecA.ListIndex = 1
            Case Else
                Return False
        End Select

        ' Times are byte values 0 to 255 shown as decimal text. Assigning the number to Text
        ' converts it, and TextChanged copies it into the Tag because TagDisabled is False here.
        i16 = ioConfig(06)
        txtZeitA.Text = i16 'Zeit A
        i16 = ioConfig(07)
        txtZeitB.Text = i16 'Zeit B
        ' A zero event code is read as 255, the code of the first (empty) event entry, so both
        ' mean no event. The list is searched by ItemData rather than by position, because
        ' positions differ between Guardian and other devices. If nothing matches, the loop ends
        ' with i16 equal to ListCount, the selection stays as it was, and only a beep signals it.
        ' Decoding then continues.
        If ioConfig(08) = 0 Then ioConfig(08) = 255
        With cbEvent1
            For i16 = 0 To .ListCount - 1
                If .ItemData(i16) = ioConfig(08) Then
                    .ListIndex = i16
                    Exit For
                End If
            Next i16
            If i16 = .ListCount Then BeepZ()
        End With
        If ioConfig(09) = 0 Then ioConfig(09) = 255
        With cbEvent2
            For i16 = 0 To .ListCount - 1
                If .ItemData(i16) = ioConfig(09) Then
                    .ListIndex = i16
                    Exit For
                End If
            Next i16
            If i16 = .ListCount Then BeepZ()
        End With
        If ioConfig(10) = 0 Then ioConfig(10) = 255
        With cbEvent3
            For i16 = 0 To .ListCount - 1
                If .ItemData(i16) = ioConfig(10) Then
                    .ListIndex = i16
                    Exit For
                End If
            Next i16
            If i16 = .ListCount Then BeepZ()
        End With
        If ioConfig(11) = 0 Then ioConfig(11) = 255
        With cbEvent4
            For i16 = 0 To .ListCount - 1
                If .ItemData(i16) = ioConfig(11) Then
                    .ListIndex = i16
                    Exit For
                End If
            Next i16
            If i16 = .ListCount Then BeepZ()
        End With
        ' Event times go into the text boxes. Their TextChanged handlers store them in the Tags
        ' that the event handlers later restore from.
        i16 = ioConfig(12)
        txtEventTime1.Text = i16
        i16 = ioConfig(13)
        txtEventTime2.Text = i16
        i16 = ioConfig(14)
        txtEventTime3.Text = i16
        i16 = ioConfig(15)
        txtEventTime4.Text = i16
        ' Refreshes the dependent controls. The handlers re-derive edge checkboxes, extra codes
        ' and times from the Tags just written and grey out what the chosen types do not use. For
        ' output positions 0, 5 or 6 they also replace time A and all four event times with 255,
        ' so those loaded values do not survive.
        cbEingang1_SelectedIndexChanged(Me, New System.EventArgs())
        cbEingang2_SelectedIndexChanged(Me, New System.EventArgs())
        cbAusgang_SelectedIndexChanged(Me, New System.EventArgs())
        Return True
    End Function
    ''' <summary>
    ''' Lets the user pick a file, reads its first line and shows it. Characters 1 to 32 are the hex
    ''' configuration and the rest is the description, which is the layout SaveIOConfig writes. A
    ''' file outside 16 to 94 bytes, or one that ShowIOConfig rejects, leads to the same message
    ''' naming the file. Run-time errors go to Display_ErrMsg. Every path leaves through Exit_Sub,
    ''' which restores the default cursor.
    ''' </summary>
    Private Sub LoadIOConfig() 'Lade eine IOConfig Datei ein und zeige sie an
        On Error GoTo Err_Renamed
        Dim LastUsedDir As String
        Dim d As DialogResult
        Dim s As String
        Dim fLen As Long
        Dim aIoCfg32 As New Compatibility.VB6.FixedLengthString(32)
        Dim aIORdBuf As String
        Dim rfile As Integer
        Dim ioDescStr As String

        ' The start folder is the last one used by either load or save, since both share this
        ' setting. AppDir0 is used when the setting is empty.
        LastUsedDir = GetSetting(AppTitle, "Settings", "rfioconfigF_LastUsedDir", "")
        If LastUsedDir = "" Then LastUsedDir = AppDir0

        With ofDlg
            .Title = LG(1470) & " ..."
            .Filter = Using2S("# (*.rfconf)|*.rfconf|# (*.*)|*.*", LG(1471), LG(345))
            .DefaultExt = "rfconf"
            .FileName = ""
            .InitialDirectory = LastUsedDir
            .RestoreDirectory = False
            d = .ShowDialog()
            DoEvents(False)
            s = .FileName
        End With


        ' Cancelling returns before the cursor changes, so nothing needs resetting.
        If d <> DialogResult.OK Then Exit Sub 'Abbruch

        ' The chosen file's folder is remembered (Mono's file dialog leaves the current directory
        ' as it was) before ChDir below switches back to AppDir0.
        LastUsedDir = Extract_Pathname(s)     'Aktuelles Verzeichnis
        SaveSetting(AppTitle, "Settings", "rfioconfigF_LastUsedDir", LastUsedDir)

        MousePointer = 13
        pause(50)

        ' Switches the current drive (for a drive-letter path) and folder back to AppDir0. The
        ' file is opened through the full path from the dialog, so this does not change which file
        ' is read.
        If Mid(AppDir0, 2, 1) = ":" Then ChDrive(Microsoft.VisualBasic.Left(AppDir0, 2))
        ChDir(AppDir0)
        ioDescStr = ""
        rfile = FreeFile()
        ' Binary read that locks the file against other readers and writers. LOF gives the byte
        ' length used for the size check.
        FileOpen(rfile, s, OpenMode.Binary, OpenAccess.Read, OpenShare.LockReadWrite)
        fLen = LOF(rfile)
        ' Only lengths from 16 to 94 bytes are decoded. LineInput stops at the first line end, so
        ' anything after the first line is ignored.
        If fLen >= 16 AndAlso fLen <= 94 Then
            aIORdBuf = LineInput(rfile)
            ' aIoCfg32 has a fixed length of 32, so Value always holds exactly 32 characters. The
            ' dash fill is replaced at once by the first 32 characters of the line.
            aIoCfg32.Value = StringS("-", 32)
            aIoCfg32.Value = Mid(aIORdBuf, 1, 32)
            ' The description is everything from character 33 to the end of the line, with no
            ' separator in between.
            ioDescStr = Mid(aIORdBuf, 33)
            FileClose(rfile)
            ' The file is already closed in both branches. Success jumps to Exit_Sub, while a
            ' rejected decode or a wrong size falls through to Label1.
            If (ShowIOConfig(aIoCfg32.Value, ioDescStr)) Then
                GoTo Exit_Sub
            End If
        Else
            FileClose(rfile)
        End If
        GoTo Label1

Exit_Sub:
        MousePointer = 0
        Exit Sub

' On a run-time error the message is shown and execution resumes at Exit_Sub, so the cursor is
' still reset.
Err_Renamed:
        Display_ErrMsg(Err, Me.Name, "LoadIOConfig", "", False)
        Resume Exit_Sub
' One shared message for a wrong size and for a file that ShowIOConfig rejects.
Label1:
        Dim Msg As String
        Msg = Using1S(LG(1472), s)
        MsgBox(Msg, MsgBoxStyle.Exclamation)
        GoTo Exit_Sub

    End Sub
    ''' <summary>
    ''' Writes the controls as one text line: the 32 hex characters from BuildIOConfig16x2 followed
    ''' directly by the description, so LoadIOConfig can split at character 33. The caller has
    ''' already made sure the description is not blank. Output mode replaces any existing file of
    ''' that name. Errors go to Display_ErrMsg, and every path leaves through Exit_Sub.
    ''' </summary>
    Private Sub SaveIOConfig()  'Speichert die IO Config in eine Datei
        On Error GoTo Err_Renamed
        Dim LastUsedDir As String
        Dim d As DialogResult
        Dim s As String
        Dim aIOWrtBuf As String
        Dim rfile As Integer
        Dim ioDescTxt As String

        LastUsedDir = GetSetting(AppTitle, "Settings", "rfioconfigF_LastUsedDir", "")
        If LastUsedDir = "" Then LastUsedDir = AppDir0


        With sfDlg
            .Title = LG(1473) & " ..."
            .Filter = Using2S("# (*.rfconf)|*.rfconf|# (*.*)|*.*", LG(1471), LG(345))
            .DefaultExt = "rfconf"
            ' The suggested file name is the description plus the extension.
            .FileName = txtDesc.Text & ".rfconf"
            .InitialDirectory = LastUsedDir
            .RestoreDirectory = False
            d = .ShowDialog()
            DoEvents(False)
            s = .FileName
        End With

        If d <> System.Windows.Forms.DialogResult.OK Then Exit Sub 'Abbruch

        ' Same as in LoadIOConfig: the chosen file's folder.
        LastUsedDir = Extract_Pathname(s)     'Aktuelles Verzeichnis
        SaveSetting(AppTitle, "Settings", "rfioconfigF_LastUsedDir", LastUsedDir)

        MousePointer = 11
        pause(50)

        ' Returns the current folder to AppDir0. The file itself is opened through the full path
        ' from the dialog.
        If Mid(AppDir0, 2, 1) = ":" Then ChDrive(Microsoft.VisualBasic.Left(AppDir0, 2))
        ChDir(AppDir0)
        aIOWrtBuf = BuildIOConfig16x2()
        ioDescTxt = txtDesc.Text
        rfile = FreeFile()
        FileOpen(rfile, s, OpenMode.Output, OpenAccess.Write, OpenShare.LockReadWrite)
        ' PrintLine ends the line, which is where LoadIOConfig's LineInput stops reading.
        PrintLine(rfile, aIOWrtBuf & ioDescTxt)
        FileClose(rfile)

Exit_Sub:
        MousePointer = 0
        Exit Sub

Err_Renamed:
        Display_ErrMsg(Err, Me.Name, "SaveIOConfig", "", False)
        Resume Exit_Sub
    End Sub
    ''' <summary>
    ''' Loads the stored configuration of the current device from the table. The row with Eingang=1
    ''' holds the 32-character hex string in Beschreibung, and the row with Eingang=2 holds the
    ''' description. Both values are kept in XXioCfg32 and XXioDesc for AssignIOConfig. Returns
    ''' False on a query error, an empty first row or a rejected decode. The Shown handler ignores
    ''' the result, so the form then keeps its defaults or a partial decode.
    ''' </summary>
    Private Function QueryIOConfig() As Boolean
        Dim isErr As Boolean
        Dim where As String
        Dim field As String
        Dim xdev As String

        xdev = "quadalin.IO_Device_InputDesc"  'Schnellzugriff, global für die ganze RFNM
        where = DEVICE2.WhereDeviceNr(device.DeviceNr) & " and Eingang=1"
        field = "Beschreibung"
        XXioCfg32 = Get_Field(xdev, field, where, isErr, False)
        ' An empty hex string means nothing is stored yet. In that case the description row is not
        ' read.
        If isErr OrElse XXioCfg32 = "" Then Return False

        where = DEVICE2.WhereDeviceNr(device.DeviceNr) & " and Eingang=2"
        XXioDesc = Get_Field(xdev, field, where, isErr, False)
        If isErr Then Return False

        If Not ShowIOConfig(XXioCfg32, XXioDesc) Then Return False

        Return True
    End Function
    ''' <summary>
    ''' Stores the controls in the two table rows and commits them. When both the packed string and
    ''' the description equal the values last read by QueryIOConfig, it returns True without
    ''' touching the database. Any failed statement leaves through Exit Function, which returns
    ''' False. A failed commit is rolled back first.
    ''' </summary>
    Private Function AssignIOConfig() As Boolean
        Dim xdev As String
        Dim ioDesc As String     'Beschreibung
        Dim newDesc As String
        Dim r As Boolean
        Dim SQL_err As Boolean
        Dim TAnr As Integer
        Dim where As String
        Dim Stmt As String

        xdev = "quadalin.IO_Device_InputDesc"  'Schnellzugriff, global für die ganze RFNM
        ioDesc = BuildIOConfig16x2()
        newDesc = txtDesc.Text
        If ioDesc = XXioCfg32 AndAlso newDesc = XXioDesc Then Return True
        TAnr = -1

        'Neue Datensätze anfügen
        Stmt = Using2S("insert into # values(#)", xdev, device.DeviceNr & ",1," & AddHk(ioDesc))
        ' Each row is written insert-first. A call that returns False aborts. A call that succeeds
        ' but sets SQL_err is followed by an update of the matching device and Eingang row, so an
        ' existing row is overwritten.
        If Not SQL_ExecInsertStatement(LG(494), "", "Lockvale RF NetManager", Stmt, -193, SQL_err, bediener, TAnr, False) Then Exit Function
        'Bestehenden Datensatz ändern
        If SQL_err Then
            Stmt = "Beschreibung=" & AddHk(ioDesc)          'Set part
            where = DEVICE2.WhereDeviceNr(device.DeviceNr) & " and Eingang=1" 'where part
            Stmt = Using2S("update # set # ", xdev, Stmt) & where
            If Not SQL_ExecUpdateStatement(LG(494), "", "Lockvale RF NetManager", Stmt, 0, SQL_err, bediener, TAnr, False) Then Exit Function
        End If

        TAnr = device.DeviceMndt
        ' The second row holds the description text, written with the same insert-then-update
        ' pattern.
        Stmt = Using2S("insert into # values(#)", xdev, device.DeviceNr & ",2," & AddHk(newDesc))
        If Not SQL_ExecInsertStatement(LG(494), "", "Lockvale RF NetManager", Stmt, -193, SQL_err, bediener, TAnr, False) Then Exit Function
        If SQL_err Then
            Stmt = "Beschreibung=" & AddHk(newDesc)
            where = DEVICE2.WhereDeviceNr(device.DeviceNr) & " and Eingang=2"
            Stmt = Using2S("update # set # ", xdev, Stmt) & where
            If Not SQL_ExecUpdateStatement(LG(494), "", "Lockvale RF NetManager", Stmt, 0, SQL_err, bediener, TAnr, False) Then Exit Function
        End If

        ' Both rows are committed together at the end. Rollback runs only when Commit returns
        ' False.
        r = Commit()
        If r = False Then
            Rollback()
            Exit Function
        End If
        Return True
    End Function

    ''' <summary>
    ''' Fetches the configuration from the first device returned by Get_TaggedDevices and shows it.
    ''' No devices, a cancelled network card choice or a rejected decode all beep, after which Err8
    ''' falls into Err_Renamed and returns False. A failed lookup or send returns False without a
    ''' beep.
    ''' </summary>
    Private Function ReadIOConfig() As Boolean
        Dim isErr As Boolean
        Dim anz As Integer
        Dim hasMaster As Boolean
        Dim hasMasterErr As Boolean
        Dim ioCfg32 As String
        Dim devNr As Integer

        If Not Get_TaggedDevices(device.DeviceNr, anz, hasMaster, hasMasterErr, isErr, False) Then GoTo Err_Renamed
        If anz = 0 Then GoTo Err8
        ' The network card dialog appears only when a second local IP is known.
        If xSock1.LocalHostIP2 <> "" AndAlso Not SelectNetworkCardDialog() Then GoTo Err8

        ' Entry 1 of xdevice is the device used for the transfer.
        devNr = 1   'Das Device aus der Table! -> Mandatory RFNM 
        ioCfg32 = ""
        ' Address 0 here, whereas WriteIOConfig uses 16. ioCfg32 starts empty and is filled by
        ' Send_DalbeVio before it is decoded.
        dalbevio.Set_EpromAddr(0, -1)
        If Not Send_DalbeVio(xdevice(devNr).IP_Adresse, xdevice(devNr).IP_Port, xdevice(devNr).DeviceTyp.Value, xdevice(devNr).DeviceSNr.Value, xdevice(devNr).DeviceDesc, "N8°", -1, 2, False, ioCfg32) _
                Then GoTo Err_Renamed
        ' The device supplies only the hex string, so the description box is cleared.
        If Not ShowIOConfig(ioCfg32, "") Then GoTo Err8
        Return True

Err8:   BeepZ()
Err_Renamed: Return False
    End Function
    ''' <summary>
    ''' Sends the current controls to the device and stores them in the database. With RFNM_IOConfig
    ''' set, the database is written and committed before the send, so a failed send leaves it
    ''' already updated. Without it, the database is written only after Send_DalbeVio succeeded. An
    ''' empty device list beeps, and cancelling the network card choice shows the access-denied
    ''' message.
    ''' </summary>
    Private Function WriteIOConfig() As Boolean
        Dim isErr As Boolean
        Dim anz As Integer
        Dim hasMaster As Boolean
        Dim hasMasterErr As Boolean
        Dim ioCfg32 As String
        Dim devNr As Integer

        If Not Get_TaggedDevices(device.DeviceNr, anz, hasMaster, hasMasterErr, isErr, False) Then GoTo Err_Renamed
        If anz = 0 Then GoTo Err8

        If xSock1.LocalHostIP2 <> "" AndAlso Not SelectNetworkCardDialog() Then GoTo Err7

        If RFNM_IOConfig AndAlso Not AssignIOConfig() Then GoTo Err_Renamed

        devNr = 1   'Das Device aus der Table! -> Mandatory RFNM
        ' The same packed string goes into the EPROM buffer and also as the last argument of
        ' Send_DalbeVio.
        ioCfg32 = BuildIOConfig16x2()
        dalbevio.Set_EpromAddr(16, -1)    'Mit Quittung
        dalbevio.Set_EpromHexBuf(ioCfg32)
        If Not Send_DalbeVio(xdevice(devNr).IP_Adresse, xdevice(devNr).IP_Port, xdevice(devNr).DeviceTyp.Value, xdevice(devNr).DeviceSNr.Value, xdevice(devNr).DeviceDesc, "N8°", -1, 2, False, ioCfg32) Then GoTo Err_Renamed
        ' When RFNM_IOConfig is off, a failure here returns False even though the device already
        ' received the data.
        If Not RFNM_IOConfig AndAlso Not AssignIOConfig() Then GoTo Err_Renamed
        MsgBox1(LG(790), MsgBoxStyle.Information, "")  'OK
        Return True

' Err8 returns directly, so the access-denied message is shown only for the network card check.
Err8:   BeepZ()
        Return False
Err7:   MsgBox1(LG(374), vbInformation, "") 'Zugriff verweigert
Err_Renamed: Return False
    End Function

    ''' <summary>
    ''' Input check run before Save, Write and OK. A blank or whitespace-only description moves
    ''' focus to the box and beeps. Load and Read do not call it.
    ''' </summary>
    Private Function CheckIOConfig() As Boolean 'Liefert FALSE bei Eingabe-Fehler zurück
        Dim s As String
        s = Trim(txtDesc.Text)
        If s = "" Then
            xSetFocus(txtDesc, False)
            BeepZ()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Inverse of ShowIOConfig. Each control's ItemData or numeric text becomes one byte, and the
    ''' 16 bytes become 32 hex characters. Every list must have a selection, since
    ''' ItemData(ListIndex) is read without a check.
    ''' </summary>
    Private Function BuildIOConfig16x2() As String  'Erstellt eine IO Config als Hex String mit 32 Zeichen von dne VB Objekten

        Dim ioConfig(15) As Integer
        Dim i32 As String
        Dim i16, i32_16, iFlnk As Integer

        ' Edge bits use the decoder's coding: indeterminate is &HC0, checked is &H80, anything
        ' else is 0. Indeterminate is tested first because Checked is also True in that state.
        If chkEingang1.CheckState = System.Windows.Forms.CheckState.Indeterminate Then
            iFlnk = &HC0
        ElseIf chkEingang1.Checked Then
            iFlnk = &H80
        Else
            iFlnk = 0
        End If
        With cbEingang1
            ' The input list's ItemData equals its position, as set in Load. Example: position 3
            ' with the box checked gives 3 Or &H80 = &H83, written as "83".
            i16 = .ItemData(.ListIndex)
            ioConfig(0) = i16 Or iFlnk
        End With
        With cbSpecE1
            ioConfig(1) = .ItemData(.ListIndex)
        End With
        If chkEingang2.CheckState = CheckState.Indeterminate Then
            iFlnk = &HC0
        ElseIf chkEingang2.Checked Then
            iFlnk = &H80
        Else
            iFlnk = 0
        End If
        With cbEingang2
            i16 = .ItemData(.ListIndex)
            ioConfig(2) = i16 Or iFlnk
        End With
        With cbSpecE2
            ioConfig(3) = .ItemData(.ListIndex)
        End With
        With cbAusgang
            ioConfig(4) = .ItemData(.ListIndex)
        End With
        With cbSpecA
            ioConfig(5) = .ItemData(.ListIndex)
        End With
        ' Times are taken from the text boxes through valI.
        ioConfig(6) = valI(txtZeitA.Text)
        ioConfig(7) = valI(txtZeitB.Text)

        ' Event bytes are the codes of the selected entries. The empty entry writes 255, which
        ' ShowIOConfig reads back to the same entry.
        With cbEvent1
            ioConfig(8) = .ItemData(.ListIndex)
        End With
        With cbEvent2
            ioConfig(9) = .ItemData(.ListIndex)
        End With
        With cbEvent3
            ioConfig(10) = .ItemData(.ListIndex)
        End With
        With cbEvent4
            ioConfig(11) = .ItemData(.ListIndex)
        End With
        ioConfig(12) = valI(txtEventTime1.Text)
        ioConfig(13) = valI(txtEventTime2.Text)
        ioConfig(14) = valI(txtEventTime3.Text)
        ioConfig(15) = valI(txtEventTime4.Text)

        ' Starts from 32 zeros and overwrites two characters per byte. Byte i lands at characters
        ' 2i+1 and 2i+2, the same positions ShowIOConfig reads.
        i32 = StringC("0"c, 32)
        i32_16 = 1
        For i16 = 0 To 15
            Mid(i32, i32_16, 2) = hex0(ioConfig(i16), 2)
            i32_16 = i32_16 + 2
        Next i16

        Return i32
    End Function

    ''' <summary>
    ''' Builds the event list once in cbEvent1, then copies text and ItemData to the other three
    ''' lists so all four share positions and codes. Entry 0 is the empty choice with code 255.
    ''' Every other entry pairs an event text with the event code stored in ItemData. Guardian
    ''' devices get two extra entries, lose one, and use other description indices for some texts,
    ''' so positions differ by device type while codes stay fixed. This is why ShowIOConfig looks
    ''' entries up by code. It must run after IsGuardian is set.
    ''' </summary>
    Private Sub FillEventCb()
        Dim i16 As Integer
        Dim s As String
        Dim iIndex As Integer
        With cbEvent1
            .AddItem(LG(1474), 0)
            .ItemData(0) = 255
            iIndex = 1
            .AddItem(xEventDesc(22), iIndex)
            .ItemData(iIndex) = 100
            iIndex = iIndex + 1
            .AddItem(xEventDesc(220), iIndex)
            .ItemData(iIndex) = 113
            iIndex = iIndex + 1
            .AddItem(xEventDesc(168), iIndex)
            .ItemData(iIndex) = 116
            iIndex = iIndex + 1
            ' Codes 163 and 164 exist only for Guardian devices.
            If IsGuardian Then
                .AddItem(xEventDesc(174), iIndex)
                .ItemData(iIndex) = 163   'Tagesprogramm 1 aktiv
                iIndex = iIndex + 1
                .AddItem(xEventDesc(175), iIndex)
                .ItemData(iIndex) = 164   'Wochenprogramm aktiv
                iIndex = iIndex + 1
            End If
            .AddItem(xEventDesc(176), iIndex)
            .ItemData(iIndex) = 117
            iIndex = iIndex + 1
            .AddItem(xEventDesc(177), iIndex)
            .ItemData(iIndex) = 118
            iIndex = iIndex + 1
            .AddItem(xEventDesc(183), iIndex)
            .ItemData(iIndex) = 119
            iIndex = iIndex + 1
            .AddItem(xEventDesc(184), iIndex)
            .ItemData(iIndex) = 120
            iIndex = iIndex + 1
            s = Format2(xEventDesc(72), LG(1284))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 121
            iIndex = iIndex + 1
            s = Format2(xEventDesc(73), LG(1284))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 122
            iIndex = iIndex + 1
            .AddItem(xEventDesc(163), iIndex)
            .ItemData(iIndex) = 123
            iIndex = iIndex + 1
            .AddItem(xEventDesc(162), iIndex)
            .ItemData(iIndex) = 127
            iIndex = iIndex + 1
            .AddItem(xEventDesc(128), iIndex)
            .ItemData(iIndex) = 128
            iIndex = iIndex + 1
            .AddItem(xEventDesc(147), iIndex)
            .ItemData(iIndex) = 129
            iIndex = iIndex + 1
            .AddItem(xEventDesc(146), iIndex)
            .ItemData(iIndex) = 130
            iIndex = iIndex + 1
            .AddItem(xEventDesc(149), iIndex)
            .ItemData(iIndex) = 131
            iIndex = iIndex + 1
            .AddItem(xEventDesc(165), iIndex)
            .ItemData(iIndex) = 133
            iIndex = iIndex + 1
            s = Format2(xEventDesc(176), LG(1232))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 137
            iIndex = iIndex + 1
            s = Format2(xEventDesc(177), LG(1232))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 138
            iIndex = iIndex + 1
            s = Format2(xEventDesc(183), LG(1232))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 139
            iIndex = iIndex + 1
            s = Format2(xEventDesc(184), LG(1232))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 140
            iIndex = iIndex + 1
            s = Format2(xEventDesc(25), LG(249))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 141
            iIndex = iIndex + 1
            s = Format2(xEventDesc(25), LG(248))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 142
            iIndex = iIndex + 1
            .AddItem(xEventDesc(203), iIndex)
            .ItemData(iIndex) = 144
            iIndex = iIndex + 1
            .AddItem(xEventDesc(202), iIndex)
            .ItemData(iIndex) = 145
            iIndex = iIndex + 1
            s = Format2(xEventDesc(202), "PDA")
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 146
            iIndex = iIndex + 1
            s = Format2(xEventDesc(180), "Master ID Card")
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 147
            iIndex = iIndex + 1
            s = Format2(xEventDesc(180), "Program Card")
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 148
            iIndex = iIndex + 1
            .AddItem(xEventDesc(201), iIndex)
            .ItemData(iIndex) = 149
            iIndex = iIndex + 1
            s = Format2(xEventDesc(179), "Master ID Card")
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 151
            iIndex = iIndex + 1
            s = Format2(xEventDesc(179), "Program Card")
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 152
            iIndex = iIndex + 1
            s = Format2(xEventDesc(34), "Master ID Card")
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 160
            iIndex = iIndex + 1
            s = Format2(xEventDesc(34), "Program Card")
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 161
            iIndex = iIndex + 1
            .AddItem(xEventDesc(10), iIndex)
            .ItemData(iIndex) = 176
            iIndex = iIndex + 1
            .AddItem(xEventDesc(11), iIndex)
            .ItemData(iIndex) = 177
            iIndex = iIndex + 1
            .AddItem(xEventDesc(12), iIndex)
            .ItemData(iIndex) = 178
            iIndex = iIndex + 1
            .AddItem(xEventDesc(17), iIndex)
            .ItemData(iIndex) = 184
            iIndex = iIndex + 1
            .AddItem(xEventDesc(16), iIndex)
            .ItemData(iIndex) = 185
            iIndex = iIndex + 1
            .AddItem(xEventDesc(23), iIndex)
            .ItemData(iIndex) = 186
            iIndex = iIndex + 1
            s = Format2(xEventDesc(2), LG(1232))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 192
            iIndex = iIndex + 1
            s = Format2(xEventDesc(2), "PDA")
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 193
            iIndex = iIndex + 1
            s = Format2(xEventDesc(1), LG(1232))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 194
            iIndex = iIndex + 1
            s = Format2(xEventDesc(1), "PDA")
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 195
            iIndex = iIndex + 1
            s = Format2(xEventDesc(3), LG(1232))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 196
            iIndex = iIndex + 1
            s = Format2(xEventDesc(3), "PDA")
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 197
            iIndex = iIndex + 1
            Dim evIdx As Integer
            ' For codes 198 to 201, the description index depends on the device type.
            If IsGuardian Then evIdx = 207 Else evIdx = 206
            s = Format2(xEventDesc(evIdx), LG(1463))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 198
            iIndex = iIndex + 1
            s = Format2(xEventDesc(evIdx), LG(1464))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 199
            iIndex = iIndex + 1
            s = Format2(xEventDesc(evIdx), LG(1465))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 200
            iIndex = iIndex + 1
            s = Format2(xEventDesc(evIdx), LG(1466))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 201
            iIndex = iIndex + 1
            .AddItem(xEventDesc(28), iIndex)
            .ItemData(iIndex) = 202
            iIndex = iIndex + 1
            .AddItem(xEventDesc(29), iIndex)
            .ItemData(iIndex) = 203
            iIndex = iIndex + 1
            .AddItem(xEventDesc(145), iIndex)
            .ItemData(iIndex) = 206
            iIndex = iIndex + 1
            .AddItem(xEventDesc(48), iIndex)
            .ItemData(iIndex) = 208
            iIndex = iIndex + 1
            .AddItem(xEventDesc(18), iIndex)
            .ItemData(iIndex) = 220
            iIndex = iIndex + 1
            s = Format2(xEventDesc(19), Using1I(LG(1364), 1))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 221
            iIndex = iIndex + 1
            s = Format2(xEventDesc(19), Using1I(LG(1364), 2))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 222
            iIndex = iIndex + 1
            s = Format2(xEventDesc(19), Using1I(LG(1364), 3))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 223
            iIndex = iIndex + 1
            .AddItem(xEventDesc(166), iIndex)
            .ItemData(iIndex) = 224
            iIndex = iIndex + 1
            .AddItem(xEventDesc(167), iIndex)
            .ItemData(iIndex) = 225
            iIndex = iIndex + 1
            Dim evcIdx As Integer
            ' The same switch applies to codes 226, 230 to 234 and 236. Code 229 exists only for
            ' non-Guardian devices.
            If IsGuardian Then evcIdx = 30 Else evcIdx = 20
            s = Format2(xEventDesc(evcIdx), LG(1370))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 226
            iIndex = iIndex + 1
            If Not IsGuardian Then
                s = Format2(xEventDesc(21), LG(1367))
                .AddItem(s, iIndex)
                .ItemData(iIndex) = 229
                iIndex = iIndex + 1
            End If
            s = Format2(xEventDesc(evcIdx), LG(1284))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 230
            iIndex = iIndex + 1
            s = Format2(xEventDesc(evcIdx), LG(1250))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 231
            iIndex = iIndex + 1
            s = Format2(xEventDesc(evcIdx), LG(204))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 232
            iIndex = iIndex + 1
            s = Format2(xEventDesc(evcIdx), LG(1442))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 233
            iIndex = iIndex + 1
            s = Format2(xEventDesc(evcIdx), LG(1250) & "-2")
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 234
            iIndex = iIndex + 1
            .AddItem(xEventDesc(68), iIndex)
            .ItemData(iIndex) = 235
            iIndex = iIndex + 1
            s = Format2(xEventDesc(evcIdx), LG(1444))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 236
            iIndex = iIndex + 1
            s = Format2(xEventDesc(24), LG(334) & ", " & LG(335) & ", " & LG(1224))
            .AddItem(s, iIndex)
            .ItemData(iIndex) = 237
            iIndex = iIndex + 1
            .AddItem(xEventDesc(151), iIndex)
            .ItemData(iIndex) = 238
        End With
        ' Copies entry by entry. Inserting at i16 in rising order appends each item, so positions
        ' match cbEvent1.
        For i16 = 0 To cbEvent1.ListCount - 1
            cbEvent2.AddItem(cbEvent1.List(i16), i16)
            cbEvent2.ItemData(i16) = cbEvent1.ItemData(i16)
            cbEvent3.AddItem(cbEvent1.List(i16), i16)
            cbEvent3.ItemData(i16) = cbEvent1.ItemData(i16)
            cbEvent4.AddItem(cbEvent1.List(i16), i16)
            cbEvent4.ItemData(i16) = cbEvent1.ItemData(i16)
        Next i16
        ' All four lists start on the empty entry, so their time boxes begin in the no-event
        ' state.
        cbEvent1.ListIndex = 0
        cbEvent2.ListIndex = 0
        cbEvent3.ListIndex = 0
        cbEvent4.ListIndex = 0
    End Sub
#End Region

#Region "Control-Ereignisse"
    ''' <summary>
    ''' FrmBusy stays True for the whole load, so FormClosing refuses a close while it runs.
    ''' </summary>
    Private Sub cmdLoad_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLoad.Click
        FrmBusy = True
        LoadIOConfig()
        FrmBusy = False
    End Sub

    ''' <summary>
    ''' Saves only when CheckIOConfig passes; the empty Then branch does nothing on a failed check.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        FrmBusy = True
        If Not CheckIOConfig() Then ' Check eingabe
        Else
            SaveIOConfig()
        End If
        FrmBusy = False
    End Sub

    ''' <summary>
    ''' No description check is needed for reading. The cursor is reset afterwards whether or not
    ''' ReadIOConfig succeeded, and its result is not used.
    ''' </summary>
    Private Sub cmdRead_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRead.Click
        FrmBusy = True
        MousePointer = 11
        pause(50)
        ReadIOConfig()
        MousePointer = 0
        FrmBusy = False
    End Sub

    ''' <summary>
    ''' Same guard as Save. The cursor is reset afterwards whether or not WriteIOConfig succeeded.
    ''' </summary>
    Private Sub cmdWrite_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdWrite.Click
        FrmBusy = True
        If Not CheckIOConfig() Then ' Check eingabe
        Else
            MousePointer = 11
            pause(50)
            WriteIOConfig()
            MousePointer = 0
        End If
        FrmBusy = False
    End Sub


    ''' <summary>
    ''' Stores the controls in the database only. retval stays False on a failed check, so the form
    ''' stays open. FrmBusy is cleared before Close, otherwise FormClosing would cancel the close.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim retval As Boolean
        FrmBusy = True
        If Not CheckIOConfig() Then ' Check eingabe
        Else
            MousePointer = 11
            pause(50)
            retval = AssignIOConfig()
            MousePointer = 0
        End If
        FrmBusy = False
        If retval Then Me.Close()
    End Sub

    ''' <summary>
    ''' Closing passes through FormClosing, which refuses while FrmBusy is set.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        Me.Close()
    End Sub
#End Region

#Region "Form-Ereignisse"

    ''' <summary>
    ''' Runs after Load has filled the lists, so QueryIOConfig can decode the stored configuration
    ''' into them. Its result is ignored, and the form keeps its defaults when nothing is stored.
    ''' Focus ends on the cancel button.
    ''' </summary>
    Private Sub rfioconfigF_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        FrmBusy = True
        MousePointer = 11
        pause(100)
        QueryIOConfig()
        xSetFocus(cmdEsc, False)
        MousePointer = 0
        FrmBusy = False
    End Sub
    ''' <summary>
    ''' Builds every list with its texts and ItemData codes, sets default selections and times, and
    ''' enables the buttons. IsGuardian must be set first, because the output texts, FillEventCb and
    ''' the read button caption depend on it.
    ''' </summary>
    Private Sub rfioconfigF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        IsGuardian = device.DeviceTyp.Value = "22"

        Me.Text = LG(494) & " Lockvale RF NetManager"
        CenterToParent()
        Me.frmX.Text = ""
        frm1.Text = TTText(LG(1264) & " 1, 2")
        Me.frm2.Text = TTText(LG(1265))
        Me.frm3.Text = TTText(Format2(LG(1475) & " / " & LG(1501), LG(225)))
        Me.lblDesc.Text = LG(120) & " :"
        Dim i8 As Integer
        Dim s As String

        lblEingang1.Text = Using1I(LG(1476), 1)
        ' Thirteen input types. ShowIOConfig accepts positions 0 to ListCount-1, and
        ' CheckTuerOffenOk treats positions 8 to 11 as the ones that enable time B.
        With cbEingang1
            .AddItem(LG(1477), 0)
            .AddItem(LG(1478), 1)
            .AddItem(LG(1478) & ", " & LG(1480), 2)
            .AddItem(LG(1479), 3)
            .AddItem(LG(1174), 4)
            .AddItem(LG(1173), 5)
            .AddItem(LG(1480), 6)
            .AddItem(LG(1481), 7)

            .AddItem(LG(1482), 8)
            .AddItem(LG(1483), 9)   'Bus (Bereich)
            .AddItem(LG(1484), 10)  'Wand-Scan (Bereich)
            .AddItem(LG(1485), 11)  'Türöffner (Bereich)

            .AddItem(LG(1486), 12)  'Tagesgrenze (Bereich)


            .MaxDropDownItems = .ListCount
        End With
        chkE1Text = Using1I(LG(1487), 1)
        chkEingang1.Text = chkE1Text
        lblSpecE1.Text = Using1I(LG(1488), 1) & " :"
        ' Extra codes 0, 1, &H80 and &H81 are stored in ItemData; the decoder maps the same values
        ' to these positions.
        With cbSpecE1
            .AddItem(Format2(LG(1489), LG(1491)), 0)
            .ItemData(0) = 0
            .AddItem(Format2(LG(1489), LG(1492)), 1)
            .ItemData(1) = 1
            .AddItem(Format2(LG(1490), LG(1491)), 2)
            .ItemData(2) = &H80
            .AddItem(Format2(LG(1490), LG(1492)), 3)
            .ItemData(3) = &H81
            .MaxDropDownItems = .ListCount
            .ListIndex = 0
        End With
        cbEingang1.ListIndex = 0
        lblEingang2.Text = Using1I(LG(1476), 2)
        With cbEingang2
            ' Copies the 13 texts to input 2 and sets ItemData to the position on both input
            ' lists. BuildIOConfig16x2 writes that value as the low six bits of the input byte.
            For i8 = 0 To 12
                .AddItem(cbEingang1.List(i8), i8)
                .ItemData(i8) = i8
                cbEingang1.ItemData(i8) = i8
            Next i8
            .MaxDropDownItems = .ListCount
        End With
        chkE2Text = Using1I(LG(1487), 2)
        chkEingang2.Text = chkE2Text
        lblSpecE2.Text = Using1I(LG(1488), 2) & " :"
        With cbSpecE2
            ' Input 2 gets the same texts and codes as input 1.
            For i8 = 0 To 3
                .AddItem(cbSpecE1.List(i8), i8)
                .ItemData(i8) = cbSpecE1.ItemData(i8)
            Next i8
            .MaxDropDownItems = .ListCount
            .ListIndex = 0
        End With
        cbEingang2.ListIndex = 0
        lblAusgang.Text = LG(1493)
        With cbAusgang
            .AddItem(LG(1474), 0)
            ' Texts 1 to 4 depend on the device type, while the codes stay 0 to 6 either way.
            If IsGuardian Then
                .AddItem(LG(1544), 1)
                .AddItem(LG(1545), 2)
                .AddItem(LG(1546), 3)
                .AddItem(LG(1547), 4)
            Else
                .AddItem(LG(1494), 1)
                .AddItem(LG(1495), 2)
                .AddItem(LG(1496), 3)
                .AddItem(LG(1497), 4)
            End If
            .AddItem(LG(1498), 5) 'Flashen 
            .AddItem(LG(1499), 6) 'Flashen enable
            For i8 = 0 To 6
                .ItemData(i8) = i8
            Next i8
            .MaxDropDownItems = .ListCount
        End With
        With cbSpecA
            .AddItem(LG(1489), 0)
            .AddItem(LG(1490), 1)
            .ItemData(0) = 0
            .ItemData(1) = &H80
            .MaxDropDownItems = .ListCount
            .ListIndex = 0
        End With
        cbAusgang.ListIndex = 0
        lblZeitA.Text = Format2(LG(1501), LG(225)) & " :"
        lblZeitB.Text = Format2(LG(1502), LG(225)) & " :"
        txtZeitA.Text = "0"
        txtZeitB.Text = "0"
        lblSpecA.Text = LG(1503) & " :"

        Call FillEventCb()
        txtEventTime1.Text = "0"
        txtEventTime2.Text = "0"
        txtEventTime3.Text = "0"
        txtEventTime4.Text = "0"
        With ToolTip1
            s = TTText(LG(1504))
            .SetToolTip(txtZeitA, s)
            .SetToolTip(txtEventTime1, s)
            .SetToolTip(txtEventTime2, s)
            .SetToolTip(txtEventTime3, s)
            .SetToolTip(txtEventTime4, s)
        End With

        cmdLoad.Text = LG(1470)
        cmdSave.Text = LG(1473)
        If IsGuardian Then
            cmdRead.Text = LG(1548)
        Else
            cmdRead.Text = LG(1505)
        End If
        cmdWrite.Text = LG(1506)
        cmdOk.Text = LG(97)
        cmdEsc.Text = LG(10)

        ' Without RFNM_IOConfig, frmX and the Save, Read and OK buttons are disabled. Load, Write
        ' and Cancel stay usable.
        frmX.Enabled = RFNM_IOConfig    'Falls der Support fehlt, das Formular sperren
        cmdSave.Enabled = RFNM_IOConfig
        cmdRead.Enabled = RFNM_IOConfig
        cmdOk.Enabled = RFNM_IOConfig
        ' With ELSLINE_ONLINE2 set and no IP address on the device, both device transfers are
        ' disabled.
        If ELSLINE_ONLINE2 AndAlso device.IP_Adresse = "" Then
            cmdRead.Enabled = False
            cmdWrite.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Refuses any close with a beep while a button handler or the Shown handler is running.
    ''' </summary>
    Private Sub rfioconfigF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If FrmBusy Then
            BeepZ()
            eventArgs.Cancel = True
            Exit Sub
        End If
    End Sub


#End Region

#Region "TextBox Text"
    ''' <summary>
    ''' Time B is used only when either input is at position 8, 9, 10 or 11. Otherwise its text is
    ''' forced to 0 and the box is disabled; when re-enabled, it gets back the value kept in its
    ''' Tag. It is called from the input handlers while TagDisabled is True, so the forced 0 does
    ''' not overwrite that Tag.
    ''' </summary>
    Private Sub CheckTuerOffenOk()
        Dim i1, i2 As Boolean
        'Zeit B "Türöffner Zeit" ist nur aktiv wenn E1 oder E2 Türöffner ist
        Select Case cbEingang1.ListIndex
            Case Is = 8, 9, 10, 11
                i1 = True 'E1 aktiv
        End Select
        Select Case cbEingang2.ListIndex
            Case Is = 8, 9, 10, 11
                i2 = True 'E2 aktiv
        End Select
        With txtZeitB
            If Not (i1 Or i2) Then
                .Text = "0"
                .Enabled = False
            Else
                Dim i32 As Integer
                i32 = valI(.Tag)
                .Text = i32
                .Enabled = True
            End If
        End With
    End Sub
    ''' <summary>
    ''' Works with the CheckedChanged handler to give the cycle unchecked, checked, indeterminate,
    ''' unchecked. A click that unchecks a box whose Tag was "1" is turned into indeterminate here.
    ''' A click from indeterminate finds Tag "2" and stays unchecked.
    ''' </summary>
    Private Sub chkEingang1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkEingang1.Click
        With chkEingang1
            If .CheckState = CheckState.Unchecked AndAlso CheckedE1Before Then .CheckState = CheckState.Indeterminate
        End With
    End Sub
    ''' <summary>
    ''' Records the previous state for the Click handler and stores the new one in Tag ("0", "1" or
    ''' "2"), the form the input handler reads back. Skipped while TagDisabled is set, so
    ''' code-driven changes keep the user's choice in Tag.
    ''' </summary>
    Private Sub chkEingang1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEingang1.CheckedChanged
        If TagDisabled Then Exit Sub
        With chkEingang1
            CheckedE1Before = (.Tag = "1")
            If .CheckState = CheckState.Indeterminate Then
                .Text = chkE1Text & " [--]"
                .Tag = "2"
            ElseIf .Checked Then
                .Text = chkE1Text & " [+]"
                .Tag = "1"
            Else
                .Text = chkE1Text
                .Tag = "0"
            End If
        End With
    End Sub
    'chkEingang2.Tag=1 ist aktiv+, 0 ist inaktiv, 2 ist aktiv-
    Private Sub cbEingang1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbEingang1.SelectedIndexChanged
        ' Position 0 means the input is off: the edge and extra code are cleared and disabled. Any
        ' other position restores both from their Tags, so switching an input off and on again
        ' keeps the last choices. TagDisabled covers the whole body so these changes leave the
        ' Tags alone, and it is cleared at the end.
        Dim i32, i32Spec1 As Integer
        TagDisabled = True
        With chkEingang1
            If cbEingang1.ListIndex = 0 Then 'Eingang inaktiv?
                .Text = chkE1Text
                .Checked = False
                .Enabled = False
                cbSpecE1.ListIndex = 0
                cbSpecE1.Enabled = False
                cbEingang1.ForeColor = SystemColors.WindowText
            Else
                i32 = valI(.Tag)
                i32Spec1 = valI(cbSpecE1.Tag)  'Fast immer 0...
                Select Case i32
                    Case 1
                        .Text = chkE1Text & " [+]"
                        .CheckState = CheckState.Checked
                    Case 2
                        .Text = chkE1Text & " [--]"
                        .CheckState = CheckState.Indeterminate
                    Case Else
                        .Text = chkE1Text
                        .CheckState = CheckState.Unchecked
                End Select
                .Enabled = True
                ' cbSpecE1.Tag holds the last list position the user picked.
                cbSpecE1.ListIndex = i32Spec1
                cbSpecE1.Enabled = True
                cbEingang1.ForeColor = Color.Blue

            End If
        End With
        CheckTuerOffenOk()
        TagDisabled = False
    End Sub
    ''' <summary>
    ''' Keeps the user's extra-code position in Tag for the input handler to restore.
    ''' </summary>
    Private Sub cbSpecE1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbSpecE1.SelectedIndexChanged
        If TagDisabled Then Exit Sub
        Dim i32 As Integer
        With cbSpecE1
            i32 = .ListIndex
            .Tag = CStr(i32)
        End With
    End Sub
    ''' <summary>
    ''' Same three-state cycle as chkEingang1_Click, for input 2.
    ''' </summary>
    Private Sub chkEingang2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkEingang2.Click
        With chkEingang2
            If .CheckState = CheckState.Unchecked AndAlso CheckedE2Before Then .CheckState = CheckState.Indeterminate
        End With
    End Sub
    ''' <summary>
    ''' Same Tag bookkeeping as chkEingang1_CheckedChanged, for input 2.
    ''' </summary>
    Private Sub chkEingang2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEingang2.CheckedChanged
        If TagDisabled Then Exit Sub
        With chkEingang2
            CheckedE2Before = (.Tag = "1")
            If .CheckState = CheckState.Indeterminate Then
                .Text = chkE2Text & " [--]"
                .Tag = "2"
            ElseIf .Checked Then
                .Text = chkE2Text & " [+]"
                .Tag = "1"
            Else
                .Text = chkE2Text
                .Tag = "0"
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same logic as cbEingang1_SelectedIndexChanged, for input 2 and its own Tags.
    ''' </summary>
    Private Sub cbEingang2_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbEingang2.SelectedIndexChanged
        Dim i32, i32Spec2 As Integer
        TagDisabled = True
        With chkEingang2
            If cbEingang2.ListIndex = 0 Then 'Eingang inaktiv?
                .Text = chkE2Text
                .Checked = False
                .Enabled = False
                cbSpecE2.ListIndex = 0
                cbSpecE2.Enabled = False
                cbEingang2.ForeColor = SystemColors.WindowText
            Else
                i32 = valI(.Tag)
                i32Spec2 = valI(cbSpecE2.Tag)
                Select Case i32
                    Case 1
                        .Text = chkE2Text & " [+]"
                        .CheckState = CheckState.Checked
                    Case 2
                        .Text = chkE2Text & " [--]"
                        .CheckState = CheckState.Indeterminate
                    Case Else
                        .Text = chkE2Text
                        .CheckState = CheckState.Unchecked
                End Select
                .Enabled = True
                cbSpecE2.ListIndex = i32Spec2
                cbSpecE2.Enabled = True
                cbEingang2.ForeColor = Color.Blue
            End If
        End With
        CheckTuerOffenOk()
        TagDisabled = False
    End Sub
    ''' <summary>
    ''' Keeps input 2's extra-code position in Tag.
    ''' </summary>
    Private Sub cbSpecE2_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbSpecE2.SelectedIndexChanged
        If TagDisabled Then Exit Sub
        Dim i32 As Integer
        With cbSpecE2
            i32 = .ListIndex
            .Tag = CStr(i32)
        End With
    End Sub
    ''' <summary>
    ''' Output position 0 switches off the extra code and time A; other positions restore both from
    ''' their Tags. Positions 0, 5 and 6 then force time A and all four event times to 255 and lock
    ''' them read-only. Any other position unlocks them and reruns the event handlers so each time
    ''' box follows its event choice. Example: choosing position 5 shows 255 in five boxes, and
    ''' returning to position 2 brings back the earlier values from the Tags.
    ''' </summary>
    Private Sub cbAusgang_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbAusgang.SelectedIndexChanged
        Dim i32, i32zA, i32Spec As Integer
        TagDisabled = True
        If cbAusgang.ListIndex = 0 Then
            cbSpecA.ListIndex = 0
            txtZeitA.Text = "0"
            cbSpecA.Enabled = False
            txtZeitA.Enabled = False
            cbAusgang.ForeColor = SystemColors.WindowText
        Else
            i32Spec = valI(cbSpecA.Tag)
            i32zA = valI(txtZeitA.Tag)
            cbSpecA.ListIndex = i32Spec
            txtZeitA.Text = CStr(i32zA)
            cbSpecA.Enabled = True
            txtZeitA.Enabled = True
            cbAusgang.ForeColor = Color.Brown
        End If

        Select Case cbAusgang.ListIndex
            Case 0, 5, 6 'Ausgang: inaktiv, Flashen, Flashen enable?
                ' Set while TagDisabled is True, so the Tags keep the user's earlier values.
                txtZeitA.Text = CStr(255)
                txtZeitA.Enabled = False
                txtZeitA.ReadOnly = True
                txtEventTime1.Text = CStr(255)
                txtEventTime2.Text = CStr(255)
                txtEventTime3.Text = CStr(255)
                txtEventTime4.Text = CStr(255)
                txtEventTime1.Enabled = False
                txtEventTime2.Enabled = False
                txtEventTime3.Enabled = False
                txtEventTime4.Enabled = False
                txtEventTime1.ReadOnly = True
                txtEventTime2.ReadOnly = True
                txtEventTime3.ReadOnly = True
                txtEventTime4.ReadOnly = True
            Case Else
                txtZeitA.ReadOnly = False
                txtEventTime1.ReadOnly = False
                txtEventTime2.ReadOnly = False
                txtEventTime3.ReadOnly = False
                txtEventTime4.ReadOnly = False
                'Die Sperre der Eventtime aufheben
                cbEvent1_SelectedIndexChanged(Me, New System.EventArgs())
                ' Each of these calls sets and clears TagDisabled itself, so it is already False
                ' when they return.
                cbEvent2_SelectedIndexChanged(Me, New System.EventArgs())
                cbEvent3_SelectedIndexChanged(Me, New System.EventArgs())
                cbEvent4_SelectedIndexChanged(Me, New System.EventArgs())
        End Select

        TagDisabled = False
    End Sub
    ''' <summary>
    ''' Keeps the user's output extra-code position in Tag.
    ''' </summary>
    Private Sub cbSpecA_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbSpecA.SelectedIndexChanged
        If TagDisabled Then Exit Sub
        Dim i32 As Integer
        With cbSpecA
            i32 = .ListIndex
            .Tag = CStr(i32)
        End With
    End Sub
    ''' <summary>
    ''' Stores the typed value in Tag as a number. Skipped during code-driven changes, so forced
    ''' values such as 0 or 255 are not kept.
    ''' </summary>
    Private Sub txtZeitA_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZeitA.TextChanged
        If TagDisabled Then Exit Sub
        With txtZeitA
            Dim i32 As Integer
            i32 = valI(.Text)
            .Tag = CStr(i32)
        End With
    End Sub
    ''' <summary>
    ''' Same as txtZeitA_TextChanged. This Tag is what CheckTuerOffenOk restores.
    ''' </summary>
    Private Sub txtZeitB_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZeitB.TextChanged
        If TagDisabled Then Exit Sub
        With txtZeitB
            Dim i32 As Integer
            i32 = valI(.Text)
            .Tag = CStr(i32)
        End With
    End Sub
    ''' <summary>
    ''' The empty event (position 0) disables its time box and sets it to 0, while any other event
    ''' restores the time from Tag. While the box is read-only, as set for outputs 0, 5 and 6, its
    ''' text and state are left alone and only the list colour changes.
    ''' </summary>
    Private Sub cbEvent1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbEvent1.SelectedIndexChanged
        TagDisabled = True
        With txtEventTime1
            If cbEvent1.ListIndex = 0 Then
                If Not .ReadOnly Then
                    .Text = "0"
                    .Enabled = False
                End If
                cbEvent1.ForeColor = SystemColors.WindowText
            Else
                If Not .ReadOnly Then
                    Dim i32 As Integer
                    i32 = valI(.Tag)
                    .Text = CStr(i32)
                    .Enabled = True
                End If
                cbEvent1.ForeColor = Color.Brown
            End If
        End With
        TagDisabled = False
    End Sub
    ''' <summary>
    ''' Same as cbEvent1_SelectedIndexChanged, for the second event and its time box.
    ''' </summary>
    Private Sub cbEvent2_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbEvent2.SelectedIndexChanged
        TagDisabled = True
        With txtEventTime2
            If cbEvent2.ListIndex = 0 Then
                If Not .ReadOnly Then
                    .Text = "0"
                    .Enabled = False
                End If
                cbEvent2.ForeColor = SystemColors.WindowText
            Else
                If Not .ReadOnly Then
                    Dim i32 As Integer
                    i32 = valI(.Tag)
                    .Text = CStr(i32)
                    .Enabled = True
                End If
                cbEvent2.ForeColor = Color.Brown
            End If
        End With
        TagDisabled = False
    End Sub
    ''' <summary>
    ''' Same as cbEvent1_SelectedIndexChanged, for the third event.
    ''' </summary>
    Private Sub cbEvent3_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbEvent3.SelectedIndexChanged
        TagDisabled = True
        With txtEventTime3
            If cbEvent3.ListIndex = 0 Then
                If Not .ReadOnly Then
                    .Text = "0"
                    .Enabled = False
                End If
                cbEvent3.ForeColor = SystemColors.WindowText
            Else
                If Not .ReadOnly Then
                    Dim i32 As Integer
                    i32 = valI(.Tag)
                    .Text = CStr(i32)
                    .Enabled = True
                End If
                cbEvent3.ForeColor = Color.Brown
            End If
        End With
        TagDisabled = False
    End Sub
    ''' <summary>
    ''' Same as cbEvent1_SelectedIndexChanged, for the fourth event.
    ''' </summary>
    Private Sub cbEvent4_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbEvent4.SelectedIndexChanged
        TagDisabled = True
        With txtEventTime4
            If cbEvent4.ListIndex = 0 Then
                If Not .ReadOnly Then
                    .Text = "0"
                    .Enabled = False
                End If
                cbEvent4.ForeColor = SystemColors.WindowText
            Else
                If Not .ReadOnly Then
                    Dim i32 As Integer
                    i32 = valI(.Tag)
                    .Text = CStr(i32)
                    .Enabled = True
                End If
                cbEvent4.ForeColor = Color.Brown
            End If
        End With
        TagDisabled = False
    End Sub
    ''' <summary>
    ''' Same Tag bookkeeping as txtZeitA_TextChanged. The event handler restores this Tag when an
    ''' event is chosen again.
    ''' </summary>
    Private Sub txtEventTime1_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEventTime1.TextChanged
        If TagDisabled Then Exit Sub
        With txtEventTime1
            Dim i32 As Integer
            i32 = valI(.Text)
            .Tag = CStr(i32)
        End With
    End Sub
    ''' <summary>
    ''' Same as txtEventTime1_TextChanged, for the second event time.
    ''' </summary>
    Private Sub txtEventTime2_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEventTime2.TextChanged
        If TagDisabled Then Exit Sub
        With txtEventTime2
            Dim i32 As Integer
            i32 = valI(.Text)
            .Tag = CStr(i32)
        End With
    End Sub
    ''' <summary>
    ''' Same as txtEventTime1_TextChanged, for the third event time.
    ''' </summary>
    Private Sub txtEventTime3_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEventTime3.TextChanged
        If TagDisabled Then Exit Sub
        With txtEventTime3
            Dim i32 As Integer
            i32 = valI(.Text)
            .Tag = CStr(i32)
        End With
    End Sub
    ''' <summary>
    ''' Same as txtEventTime1_TextChanged, for the fourth event time.
    ''' </summary>
    Private Sub txtEventTime4_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEventTime4.TextChanged
        If TagDisabled Then Exit Sub
        With txtEventTime4
            Dim i32 As Integer
            i32 = valI(.Text)
            .Tag = CStr(i32)
        End With
    End Sub

#End Region


End Class
