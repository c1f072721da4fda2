' Lets the user view, edit, delete, detect and program up to three additional readers attached to
' the current device. Load derives the reader type from the device type, sets up three identical
' control groups (slots 0-2 for LeserIdx 1-3) and fills them through Get_AdditionalReaders. Each
' control's Tag keeps the last loaded or saved value, and UpdateOrInsertReaders finds edits by
' comparing Text with Tag. OK saves and reloads, Prog saves, reloads and then sends every slot to
' the device, and the reader button asks the device for its readers and puts the serial numbers it
' reports into the fields without saving them. A non-zero MousePointer acts as a busy flag:
' handlers return early, and a user close is cancelled, while work is running.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports skctrl4

Friend Class conf_leF
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Two-character hex type code of the additional readers, set in Load from the device type. It
    ''' filters every query and prefixes history numbers and programmed buffers.
    ''' </summary>
    Private AcmLeserTyp As String
    ''' <summary>
    ''' FormClosing only blocks a close while this is ulUser. Load sets ulLoading, Shown switches to
    ''' ulUser, Esc sets ulCancel and Unload sets ulUnload.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private FormHelpContextID As Integer
    Private FormMousePtr As Integer
    Private DeviceNr As Integer
    ''' <summary>
    ''' 3 by default and 1 for device type "3E". It sizes the read buffer and caps the reader count
    ''' the device reports in cmdLE_Click.
    ''' </summary>
    Private MaxExtReader As Integer ' != LeserIdx
    ''' <summary>
    ''' True when the ini setting Device_KomGeh is "1". It decides, together with KOMGEH, whether
    ''' the combos are shown and filled.
    ''' </summary>
    Private DeviceKomGeh As Boolean
    ''' <summary>
    ''' Keeps Load from running its setup twice and Unload from closing a form that was never
    ''' loaded. Disposed clears it.
    ''' </summary>
    Private FormLoaded As Boolean

''' <summary>
''' Setting ulUnload before Close lets FormClosing allow the close even while the form is busy.
''' </summary>
Public Sub Unload()

    If Not FormLoaded Then Exit Sub
    UnloadMode = CONSTS.UnloadModeEnum.ulUnload
    Me.Close()
End Sub

Private Property HelpContextID() As Integer
    Get
        HelpContextID = FormHelpContextID
    End Get
    Set(ByVal NewHelpContextID As Integer)
        FormHelpContextID = NewHelpContextID
    End Set
End Property

''' <summary>
''' Stores a VB6-style pointer code and maps it to a cursor. Only 0, 11 and 13 are accepted, and
''' anything else raises error 5. Other code treats any non-zero value as busy.
''' </summary>
Private Property MousePointer() As Integer
    Get
        MousePointer = FormMousePtr
    End Get
    Set(ByVal NewMousePtr As Integer)
        FormMousePtr = NewMousePtr
        Select Case FormMousePtr
            Case 0 'vbDefault
                Me.Cursor = System.Windows.Forms.Cursors.Default
            Case 11 'vbHourglass
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Case 13 'vbAppStarting
                Me.Cursor = System.Windows.Forms.Cursors.AppStarting
            Case Else
                Err.Raise(5)
        End Select
    End Set
End Property

''' <summary>
''' Looks for a row in slots 1-3 with the same reader type and serial number, without filtering by
''' device number. It returns True when a description is found and passes that description back for
''' the message. On a database error it returns False with DbError set, so callers must check
''' DbError first.
''' </summary>
Private Function CheckIfReaderExists(ByVal DeviceSNr As String, ByRef DeviceDesc As String, ByRef DbError As Boolean) As Boolean
    Dim MyTable As String
    Dim MyField As String
    Dim MyWhere As String
    MyTable = "quadalin.Device_OtherData"
    MyField = "Beschreibung"
    ' Single quotes in the serial are doubled so the value stays inside its SQL literal.
    MyWhere = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", AcmLeserTyp, Replace(DeviceSNr, "'", "''"))
    MyWhere = MyWhere & " and LeserIdx in (1,2,3)"
    DeviceDesc = Get_Field(MyTable, MyField, MyWhere, DbError, False)
    If DbError Then Exit Function
    CheckIfReaderExists = (DeviceDesc <> "")
End Function

''' <summary>
''' First clears all three slots, then reads up to MaxExtReader rows ordered by LeserIdx into slot
''' LeserIdx-1. It returns False, with every slot left empty, if the read fails.
''' </summary>
Private Function Get_AdditionalReaders() As Boolean
    Dim i As Short
    Dim j As Integer
    Dim k As Integer
    Dim LeserIdx As Integer
    Dim isReaderAvailable As Boolean
    Dim AppMaxInd As Integer
    Dim NumFields As Integer
    Dim NumRows As Integer
    Dim DbError As Boolean

    '-- Formularfelder initialisieren (0..2)
    For i = 0 To 2
        txtDesc(i).Tag = ""
        txtTyp(i).Tag = AcmLeserTyp
        txtSNr(i).Tag = ""
        txtKBez(i).Tag = ""
        txtDesc(i).Text = CStr(txtDesc(i).Tag)
        txtTyp(i).Text = CStr(txtTyp(i).Tag)
        txtSNr(i).Text = CStr(txtSNr(i).Tag)
        txtKBez(i).Text = CStr(txtKBez(i).Tag)
        ' Resets a serial colour that cmdLE_Click may have turned blue.
        txtSNr(i).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000008)
        cbKomGeh.Item(i).SelectedIndex = -1 ' =>> clear ListIndex
        ' The combo Tag holds the selected index as a string, so "-1" means nothing selected.
        ' UpdateOrInsertReaders compares against this value.
        cbKomGeh(i).Tag = CStr(cbKomGeh.Item(i).SelectedIndex)
    Next i

    Dim MyTable As String
    Dim MyFields As String
    Dim MyWhere As String
    Dim MyOrder As String
    Dim MyData As String(,)
    '-- Zusätzliche Leser lesen
    MyTable = "quadalin.Device_OtherData"
    MyFields = "LeserIdx,Beschreibung,DeviceSerienNr,KBez20,ZE_Buchung"
    MyWhere = WhereDeviceNr(DeviceNr) & " and DeviceTyp=" & AddHk(AcmLeserTyp)
    MyWhere = MyWhere & " and LeserIdx in (1,2,3)"
    MyOrder = "order by LeserIdx"
    AppMaxInd = MaxExtReader
    NumFields = 5
    ' Rows and fields are read 1-based. Fields 1 to 5 follow the order of MyFields: LeserIdx,
    ' Beschreibung, DeviceSerienNr, KBez20 and ZE_Buchung.
    ReDim MyData(AppMaxInd, NumFields)
    If Not ReadXRowsXFields(MyTable, MyFields, MyWhere, MyOrder, NumFields, AppMaxInd, MyData, 100, NumRows, DbError, 0, 0) Then
        MyData = Nothing
        Exit Function
    End If

    For j = 1 To NumRows
        ' The slot comes from the stored index, so LeserIdx 2 goes to slot 1. The WHERE clause
        ' limits LeserIdx to 1-3, which keeps i within 0-2.
        LeserIdx = valB(MyData(j, 1))
        i = LeserIdx - 1
        txtDesc(i).Tag = MyData(j, 2)
        txtDesc(i).Text = CStr(txtDesc(i).Tag)
        txtSNr(i).Tag = MyData(j, 3)
        txtSNr(i).Text = CStr(txtSNr(i).Tag)
        txtKBez(i).Tag = MyData(j, 4)
        txtKBez(i).Text = CStr(txtKBez(i).Tag)
        With cbKomGeh(i)
            ' Selects the entry whose ItemData matches the stored value. If nothing matches, the
            ' index stays at the -1 set during the reset.
            For k = 0 To .Items.Count - 1    ' New Configuration
                If CStr(VB6.GetItemData(cbKomGeh(i), k)) = MyData(j, 5) Then
                    .SelectedIndex = k
                    Exit For
                End If
            Next k
        End With
        cbKomGeh(i).Tag = CStr(cbKomGeh(i).SelectedIndex)
        isReaderAvailable = txtSNr(i).Text <> ""
        ' Rows arrive in LeserIdx order, and each filled slot disables the previous delete button,
        ' so only the highest filled slot can be deleted. For example, with slots 1 and 2 filled,
        ' row 1 enables cmdDel(0) and row 2 enables cmdDel(1) and disables cmdDel(0).
        cmdDel(i).Enabled = isReaderAvailable
        '-- ist vorheriges Leser nicht gesetzt, dann diesen nicht löschen können
        If i > 0 And isReaderAvailable Then cmdDel(i - 1).Enabled = False
    Next j
    MyData = Nothing
    Get_AdditionalReaders = True
End Function

''' <summary>
''' For each slot it builds a buffer, hands it over through the two Set_Eprom calls and sends "U8",
''' then sends a single "X" after all three slots. It stops at the first failed send and returns
''' False without showing a message.
''' </summary>
Private Function Prog_AdditionalReaders() As Boolean
    Dim i As Short
    Dim HexSend As String
    Dim HexBuffer As String
    Dim LeserIdx As Integer
    Dim DcAnswer As String
    DcAnswer = ""
    For i = 0 To 2
        LeserIdx = i + 1
        If txtSNr(i).Text = "" Then
            ' An empty slot gets ten "F" characters, the same length as a two-character type plus
            ' an eight-character serial.
            HexBuffer = hex0(LeserIdx, 2) & StringS(UCase("f"), 10)
        Else
            HexBuffer = hex0(LeserIdx, 2) & txtTyp(i).Text & txtSNr(i).Text
        End If
        DC.dalbevio.Set_EpromAddr(6, -1)
        DC.dalbevio.Set_EpromHexBuf(HexBuffer)
        HexSend = "U8"
        'call the Dalbevio-Function
        If Not Send_DalbeVio(CType(ELS_4.device.IP_Adresse, String), ELS_4.device.IP_Port, CType(ELS_4.device.DeviceTyp.Value, String), CType(ELS_4.device.DeviceSNr.Value, String), CType(ELS_4.device.DeviceDesc, String), HexSend, -1, 2, False, DcAnswer) Then
            Exit Function
        End If
    Next i
    If Not Send_DalbeVio(CType(ELS_4.device.IP_Adresse, String), ELS_4.device.IP_Port, CType(ELS_4.device.DeviceTyp.Value, String), CType(ELS_4.device.DeviceSNr.Value, String), CType(ELS_4.device.DeviceDesc, String), "X", -1, 2, False, DcAnswer) Then Exit Function
    MsgBox1(LG(790), MsgBoxStyle.Information, "") ' Leser komplett programmiert.
    Prog_AdditionalReaders = True
End Function

''' <summary>
''' Works in two passes. The first validates every slot and records which fields differ from their
''' Tag. A failed check re-enables the controls, beeps, focuses the offending field and returns
''' False before anything is written. The second pass writes each changed slot. The result is True
''' with UpdInsDone still False when nothing changed.
''' </summary>
Private Function UpdateOrInsertReaders(ByRef UpdInsDone As Boolean) As Boolean
    Dim i As Short
    Dim DeviceDesc As String
    Dim DescChanged(2) As Boolean
    Dim SnrChanged(2) As Boolean
    Dim KBezChanged(2) As Boolean
    Dim CbChanged(2) As Boolean
    Dim DataChanged As Boolean
    Dim DoCheckSnrDouble(2) As Boolean
    Dim ReaderExists As Boolean
    Dim UserNameOrID As String
    Dim LeserIdx As Integer
    Dim DbError As Boolean
    Dim MyTable As String
    Dim UpdateGroup As Boolean
    Dim DatomField As String
    Dim ds As String
    Dim SqlStatement As String
    Dim MySql As String
    Dim MyLogInfo As String
    Dim HistNr As String
    Dim CbIdx As Integer
    Dim DoCheckOverloadMsg As Boolean
    '-- Gruppierte Felder
    Dim SqlFields As String
    Dim InsOthers As String

    Dim r As Integer

    '-- Testen ob alle Eingaben gültig sind
    '-- wenn ja, dann Werte in die Datenbank einfügen
    DeviceDesc = ""
    For i = 0 To 2
        LeserIdx = i + 1
        ' Descriptions are cleaned by CheckSql before the comparison, so the Tag test and the SQL
        ' both see the cleaned text.
        txtDesc(i).Text = CheckSql(txtDesc(i).Text, True)
        txtKBez(i).Text = CheckSql(txtKBez(i).Text, True)
        ' A slot with any text needs both a description and a serial, so a KBez alone is rejected.
        If txtDesc(i).Text <> "" Or txtSNr(i).Text <> "" Or txtKBez(i).Text <> "" Then
            If txtDesc(i).Text = "" Then
                CtrlsEnabled = True
                BeepZ()
                xSetFocus(txtDesc(i), False)
                Exit Function
            End If
            If txtSNr(i).Text = "" Then
                CtrlsEnabled = True
                BeepZ()
                xSetFocus(txtSNr(i), False)
                Exit Function
            End If
        ElseIf CStr(txtSNr(i).Tag) <> "" Then
            '-- Es wurden Daten in Zusatzleser gefunden (nicht vom demo).
            CtrlsEnabled = True
            System.Windows.Forms.Application.DoEvents()
            txtDesc(i).Text = CStr(txtDesc(i).Tag)
            txtSNr(i).Text = CStr(txtSNr(i).Tag)
            txtKBez(i).Text = CStr(txtKBez(i).Tag)
            BeepZ()
            xSetFocus(txtDesc(i), False)
            Exit Function
        Else
            ' Slots must be filled from the first one upward. For example, if slot 1 is empty and
            ' slot 3 has a serial, focus goes to slot 1's description.
            Select Case i
                Case 0
                    If txtSNr(1).Text <> "" Or txtSNr(2).Text <> "" Then
                        CtrlsEnabled = True
                        BeepZ()
                        xSetFocus(txtDesc(i), False)
                        Exit Function
                    End If
                Case 1
                    If txtSNr(2).Text <> "" Then
                        CtrlsEnabled = True
                        BeepZ()
                        xSetFocus(txtDesc(i), False)
                        Exit Function
                    End If
                Case Else
            End Select
        End If
        DescChanged(i) = (txtDesc(i).Text <> CStr(txtDesc(i).Tag))
        SnrChanged(i) = (txtSNr(i).Text <> CStr(txtSNr(i).Tag))
        KBezChanged(i) = (txtKBez(i).Text <> CStr(txtKBez(i).Tag))
        CbChanged(i) = (CStr(cbKomGeh(i).SelectedIndex) <> CStr(cbKomGeh(i).Tag))
        ' Once any slot has changed, DataChanged stays True.
        If Not DataChanged Then DataChanged = (DescChanged(i) Or SnrChanged(i) Or KBezChanged(i) Or CbChanged(i))
        ' Only changed, non-empty serials are checked. Slot i is compared with the current text of
        ' the other two slots; for example, slot 2 set to slot 1's serial sets DoCheckSnrDouble(0)
        ' and focuses txtSNr(1).
        If SnrChanged(i) And txtSNr(i).Text <> "" Then
            Select Case i
                Case 0
                    ' teste auf lfd. Doubleten
                    DoCheckSnrDouble(1) = (txtSNr(0).Text = txtSNr(1).Text)
                    DoCheckSnrDouble(2) = (txtSNr(0).Text = txtSNr(2).Text)
                Case 1
                    ' teste auf lfd. Doubleten
                    DoCheckSnrDouble(0) = (txtSNr(1).Text = txtSNr(0).Text)
                    DoCheckSnrDouble(2) = (txtSNr(1).Text = txtSNr(2).Text)
                Case 2
                    ' teste auf lfd. Doubleten
                    DoCheckSnrDouble(0) = (txtSNr(2).Text = txtSNr(0).Text)
                    DoCheckSnrDouble(1) = (txtSNr(2).Text = txtSNr(1).Text)
                Case Else
            End Select
            For r = 2 To 0 Step -1
                '-- lfd. Doublete gefunden ?
                If DoCheckSnrDouble(r) Then
                    CtrlsEnabled = True
                    BeepZ()
                    xSetFocus(txtSNr(i), False)
                    Exit Function
                End If
            Next r
            ' Once the form has no duplicates, the database is checked for the same serial on any
            ' device.
            ReaderExists = CheckIfReaderExists(txtSNr(i).Text, DeviceDesc, DbError)
            If DbError Then Exit Function 'dbError
            If ReaderExists Then
                '-- Der Leser ist bereits auf einem anderen Gerät registriert.
                MsgBox1(using2S(LG(306), txtSNr(i).Text, DeviceDesc), MsgBoxStyle.Exclamation, "")
                CtrlsEnabled = True
                xSetFocus(txtSNr(i), False)
                Exit Function
            End If
        End If
    Next i
    ' Nothing changed: the result is True with UpdInsDone False, which makes cmdOk_Click close the
    ' form.
    If Not DataChanged Then
        UpdateOrInsertReaders = True
        Exit Function
    End If
   
    MyTable = "quadalin.Device_OtherData"
    For i = 0 To 2
        LeserIdx = i + 1
        ds = ""
        ' Only columns whose value changed go into the SET list.
        If DescChanged(i) Then
            SqlStatement = "Beschreibung=" & EncloseOrNull(txtDesc(i).Text)
            ds = AddByComma1(ds, SqlStatement)
        End If
        If SnrChanged(i) Then
            SqlStatement = "DeviceSerienNr=" & EncloseOrNull(txtSNr(i).Text)
            ds = AddByComma1(ds, SqlStatement)
            ' Any changed serial makes the "CT" online command go out once after the loop.
            DoCheckOverloadMsg = True
        End If
        If KBezChanged(i) Then
            SqlStatement = "KBez20=" & EncloseOrNull(txtKBez(i).Text)
            ds = AddByComma1(ds, SqlStatement)
        End If
        If CbChanged(i) Then
            With cbKomGeh.Item(i)
                If .SelectedIndex >= 0 Then
                    SqlStatement = "ZE_Buchung=" & CStr(VB6.GetItemData(cbKomGeh(i), .SelectedIndex))
                    ds = AddByComma1(ds, SqlStatement)
                End If
            End With
        End If
        ' An empty ds means this slot has no change, so its database write, history entry and Tag
        ' refresh are all skipped.
        If ds <> "" Then
            '-- User zustellen
            UserNameOrID = AddHk(Mid(bediener, 1, 20))
            SqlStatement = "LetzteAenderung_am=now(*),LetzteAenderung_von=" & UserNameOrID
            ds = AddByComma1(ds, SqlStatement)
            MySql = using2S("update # set # ", MyTable, ds)
            ' The row is addressed by device number, reader type and LeserIdx.
            MySql = MySql & WhereDeviceNr(DeviceNr) & " and DeviceTyp=" & AddHk(AcmLeserTyp) & " and LeserIdx=" & CStr(LeserIdx)
            MyLogInfo = lesername20(DeviceNr, ELS_4.device.LeserNr, ELS_4.device.DeviceDesc, CType(ELS_4.device.DeviceTyp.Value, String)) & " : "
            MyLogInfo = AddByComma(MyLogInfo, Trim(frmx(i).Text))
            If Not SQL_ExecUpdateStatement(TBL_LESER, CType(ELS_4.device.DeviceTyp.Value, String), MyLogInfo, MySql, 100100, UpdateGroup, bediener, ELS_4.device.DeviceMndt, True) Then Exit Function
            ' When the update call sets UpdateGroup, the slot is also written as a full INSERT
            ' with every column taken from the controls.
            If UpdateGroup Then
                SqlFields = "DeviceNr,DeviceTyp,DeviceSerienNr,LeserIdx,Beschreibung,KBez20,ZE_Buchung,LetzteAenderung_am,LetzteAenderung_von,MandantNr"
                With cbKomGeh.Item(i)
                    If .SelectedIndex >= 0 Then
                        InsOthers = CStr(VB6.GetItemData(cbKomGeh(i), .SelectedIndex))
                    Else : InsOthers = "0" ' 0 => no First Entry
                    End If
                End With
                ds = CStr(DeviceNr) & ","
                ds = ds & AddHk(AcmLeserTyp) & ","
                ds = ds & EncloseOrNull(txtSNr(i).Text) & ","
                ds = ds & CStr(LeserIdx) & ","
                ds = ds & EncloseOrNull(txtDesc(i).Text) & ","
                ds = ds & EncloseOrNull(txtKBez(i).Text) & ","
                ds = ds & InsOthers & ","
                ds = ds & "now(*)," & UserNameOrID & ","
                ds = ds & CStr(ELS_4.device.DeviceMndt)
                DatomField = Format2(MyTable, SqlFields)
                SqlStatement = "insert into # values (#)"
                MySql = using2S(SqlStatement, DatomField, ds)
                If Not SQL_ExecInsertStatement(TBL_LESER, CType(ELS_4.device.DeviceTyp.Value, String), MyLogInfo, MySql, 0, UpdateGroup, bediener, ELS_4.device.DeviceMndt, True) Then Exit Function
            End If
            ' Refreshing the Tags to the saved values means a second call finds no change for this
            ' slot.
            txtDesc(i).Tag = txtDesc(i).Text
            txtSNr(i).Tag = txtSNr(i).Text
            txtKBez(i).Tag = txtKBez(i).Text
            cbKomGeh(i).Tag = CStr(cbKomGeh(i).SelectedIndex)
            txtSNr(i).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000008)
            ' History is written only for a full eight-character serial. MaxI turns an empty combo
            ' selection (-1) into 0.
            If VB.Len(txtSNr(i).Text) = 8 Then
                HistNr = AcmLeserTyp & str0(LeserIdx, 8)
                CbIdx = MaxI(cbKomGeh(i).SelectedIndex, 0)
                If Not Write_DeviceHistory(HistNr, txtKBez(i).Text, txtDesc(i).Text, DeviceNr, CbIdx, bediener, ELS_4.device.DeviceMndt, True) Then
                    Exit Function
                End If
            End If

            ' Each slot that was written also records a device change.
            If Not Update_DeviceAenderung(CType(ELS_4.device.DeviceTyp.Value, String), CStr(DeviceNr), "", bediener, -1, True) Then Exit Function
            UpdInsDone = True
        End If
    Next i
    If DoCheckOverloadMsg Then
        'online send
        Send_OnlineCmd("CT", DeviceNr, 0, "null", True, 0, False)
    End If
    UpdateOrInsertReaders = True
End Function

''' <summary>
''' Deletes the row for one slot and then clears that slot's controls. When the delete reports a
''' change, it sends "CT" and, for a serial that had eight characters, writes a history entry and a
''' device change. If the delete fails, it returns False and leaves the controls untouched.
''' </summary>
Private Function DeleteAdditionalReader(ByVal LeserIdx As Integer) As Boolean
    Dim nochange As Boolean
    Dim AcmHistNr As String
    Dim AcmZE_Beschreibung As String
    Dim MyTable As String
    Dim MyWhere As String
    Dim MySql As String
    Dim MyLogInfo As String

    '-- check if any data (leer)
    AcmHistNr = ""
    AcmZE_Beschreibung = ""

    Dim i As Short
    i = CShort(LeserIdx - 1)

    '-- Write into History if field was not free
    If VB.Len(txtSNr(i).Text) = 8 Then
        AcmHistNr = AcmLeserTyp & str0(LeserIdx, 8)
        AcmZE_Beschreibung = AcmLeserTyp & "." & txtSNr(i).Text & " " & CheckSql(LG(719), True)
    End If


    MyTable = "quadalin.Device_OtherData"

    MyWhere = WhereDeviceNr(DeviceNr) & " and DeviceTyp=" & AddHk(AcmLeserTyp) & " and LeserIdx=" & CStr(LeserIdx)
    MySql = using2S("delete from # #", MyTable, MyWhere)

    MyLogInfo = lesername20(DeviceNr, ELS_4.device.LeserNr, _
     ELS_4.device.DeviceDesc, _
     CType(ELS_4.device.DeviceTyp.Value, String)) & " : "
    MyLogInfo = AddByComma(MyLogInfo, Trim(frmx(i).Text))

    ' nochange is set by the delete call and decides whether history and the online command
    ' follow.
    If Not SQL_ExecDeleteStatement(TBL_LESER, CType(ELS_4.device.DeviceTyp.Value, String), MyLogInfo, MySql, 100100, nochange, bediener, ELS_4.device.DeviceMndt, True) Then Exit Function
    lblInfo(i).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000012)
    lblInfo(i).Text = ".........." '10 x
    txtDesc(i).Tag = ""
    txtDesc(i).Text = CStr(txtDesc(i).Tag)
    txtSNr(i).Tag = ""
    txtSNr(i).Text = CStr(txtSNr(i).Tag)
    txtKBez(i).Tag = ""
    txtKBez(i).Text = CStr(txtKBez(i).Tag)
    cbKomGeh(i).SelectedIndex = -1 ' =>> clear ListIndex
    cbKomGeh(i).Tag = CStr(cbKomGeh(i).SelectedIndex)
    cmdDel(i).Enabled = False

    If Not nochange Then
        If VB.Len(AcmHistNr) = 10 Then
            If Not Write_DeviceHistory(AcmHistNr, "", AcmZE_Beschreibung, DeviceNr, 0, bediener, ELS_4.device.DeviceMndt, True) Then
                Exit Function
            End If
            If Not Update_DeviceAenderung(CType(ELS_4.device.DeviceTyp.Value, String), CStr(DeviceNr), "", bediener, -1, True) Then Exit Function
        End If
        'online send
        Send_OnlineCmd("CT", DeviceNr, 0, "null", True, 0, False)
    End If
    DeleteAdditionalReader = True
End Function

''' <summary>
''' The reader and Prog buttons stay disabled in the demo version whatever Value is. Disabling the
''' frames blocks editing of all slots.
''' </summary>
Private WriteOnly Property CtrlsEnabled() As Boolean
    Set(ByVal Value As Boolean)
        cmdLE.Enabled = Value And Not ELS_4.DEMO_VERSION
        cmdProg.Enabled = Value And Not ELS_4.DEMO_VERSION
        cmdOk.Enabled = Value
        cmdEsc.Enabled = Value
        Dim i As Short
        For i = 0 To 2
            frmx(i).Enabled = Value
        Next i
    End Set
End Property

''' <summary>
''' Ignored while busy. After confirmation it deletes the slot and reloads, and the reload decides
''' again which delete button is enabled.
''' </summary>
Private Sub cmdDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDel.Click
	Dim Index As Short = cmdDel.GetIndex(eventSender)
	Dim LeserIdx As Integer
    Dim MyMsg As String

    If MousePointer <> 0 Then Exit Sub
    '-- Leseridx
    LeserIdx = Index + 1
    '--Sicherheitsabfrage :"Soll dieser Leser gelöscht werden?"
    MyMsg = LG(13) & ": " & CStr(LeserIdx)
    ' The prompt shows the saved description from the Tag, not the edited text.
    MyMsg = using2S(LG(999), MyMsg, CStr(txtDesc(Index).Tag))
    MyMsg = MyMsg & Space(10)
    If MsgBox1(MyMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then
        MousePointer = 11
        CtrlsEnabled = False
        If DeleteAdditionalReader(LeserIdx) Then
            Get_AdditionalReaders()
        End If
        CtrlsEnabled = True
        MousePointer = 0
    End If
End Sub

''' <summary>
''' While busy, DialogResult None keeps the dialog open. Otherwise Cancel closes it.
''' </summary>
Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
    If MousePointer <> 0 Then
        Me.DialogResult = System.Windows.Forms.DialogResult.None
        Exit Sub
    End If
    UnloadMode = CONSTS.UnloadModeEnum.ulCancel
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
End Sub

''' <summary>
''' Saves the slots. If something was written, it waits one second, reloads and stays open. If the
''' input was valid but unchanged, it closes through cmdEsc_Click, which only works because
''' MousePointer is back at 0 by then.
''' </summary>
Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
    Dim Ok As Boolean
    Dim UpdInsDone As Boolean
    If MousePointer <> 0 Then Exit Sub
    MousePointer = 11
    CtrlsEnabled = False
    Ok = UpdateOrInsertReaders(UpdInsDone)
    If Ok And UpdInsDone Then
        pause(1000)
        Get_AdditionalReaders()
    End If
    CtrlsEnabled = True
    MousePointer = 0
    If Ok AndAlso Not UpdInsDone Then Call cmdEsc_Click(cmdEsc, New System.EventArgs())
End Sub

''' <summary>
''' Queries the device with "Q", "X", a two-second pause and "S8X", then sends "V8" for each
''' reported reader to read its serial. The serials are only shown, and those that differ from the
''' saved value turn blue so that OK or Prog saves them. Any failed send jumps to EndLE. This
''' handler does not check MousePointer first.
''' </summary>
Private Sub cmdLE_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLE.Click
    Dim i As Short
    Dim j As Short
    Dim LeserIdx As Integer
    Dim HexSend As String
	Dim DcAnswer As String
	Dim ReadLeser As String
	Dim DcExtNum As Byte
	Dim ReadDats(3) As Boolean
    Dim DcAnswerKonfig As Integer
    Dim DcAnswerKonfigS As String
    DcAnswer = ""
    ReadLeser = ""
    MousePointer = 11
    CtrlsEnabled = False
    '-- Info Leserstatus löschen
    For i = 0 To 2
        lblInfo(i).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000012)
        lblInfo(i).Text = ".........." '10 x
    Next i

    HexSend = "Q"
    If Not Send_DalbeVio(CType(ELS_4.device.IP_Adresse, String), ELS_4.device.IP_Port, CType(ELS_4.device.DeviceTyp.Value, String), CType(ELS_4.device.DeviceSNr.Value, String), CType(ELS_4.device.DeviceDesc, String), HexSend, -1, 2, False, DcAnswer) Then GoTo EndLE
    '--Laden vorbereiten
    If Not Send_DalbeVio(CType(ELS_4.device.IP_Adresse, String), ELS_4.device.IP_Port, CType(ELS_4.device.DeviceTyp.Value, String), CType(ELS_4.device.DeviceSNr.Value, String), CType(ELS_4.device.DeviceDesc, String), "X", -1, 2, False, DcAnswer) Then GoTo EndLE

    '-- pause for Leser loading...
    pause(2000)

    '--Laden starten
    If Not Send_DalbeVio(CType(ELS_4.device.IP_Adresse, String), ELS_4.device.IP_Port, CType(ELS_4.device.DeviceTyp.Value, String), CType(ELS_4.device.DeviceSNr.Value, String), CType(ELS_4.device.DeviceDesc, String), "S8X", -1, 2, False, ReadLeser) Then GoTo EndLE
    '--read
    DcAnswerKonfigS = Mid(ReadLeser, 3, 2)
    '#DEBUGINFO Gerätelesungen "S8X" : 17 10 02 01 40
    ' 10 =>> Konfigurationsbit
    ' 2  =>> Anzahl Leser
    ' 01 =>> welche Leser vorhanden sind
    '    =>> Bit 1 Leser 1 ist vorhanden
    '    =>> Bit 2 Leser 2 " 
    '    =>> Bit 3 Leser 3 "
    ' 40 =>> 5. Byte gelesene Nummer
    DcExtNum = valHexStrB(DcAnswerKonfigS)
    ' The count is capped so the loop never addresses a slot the form does not offer. For example,
    ' if type "3E" reports 3 readers, the count is logged and only slot 1 is read.
    If DcExtNum > MaxExtReader Then
        DebugInfo(using1I("Falsche LeserAnz=# in cmdLE_Click", DcExtNum))
        DcExtNum = MaxExtReader
    End If

    '-- welche Leser sind vorhanden
    DcAnswerKonfigS = Mid(ReadLeser, 15, 2)
    ' Characters 15-16 of the "S8X" answer form a presence mask: bit values 1, 2 and 4 stand for
    ' readers 1, 2 and 3. ReadDats(0) is unused.
    DcAnswerKonfig = valHexStrB(DcAnswerKonfigS)
    ReadDats(1) = ((DcAnswerKonfig And 1) = 1)
    ReadDats(2) = ((DcAnswerKonfig And 2) = 2)
    ReadDats(3) = ((DcAnswerKonfig And 4) = 4)
    ' The device reader number j fills form slot j-1.
    For j = 1 To DcExtNum
        LeserIdx = j
        ' j= LeserIdx vom Leser
        ' i = Formular Arrey index
        If Not Send_DalbeVio(CType(ELS_4.device.IP_Adresse, String), ELS_4.device.IP_Port, CType(ELS_4.device.DeviceTyp.Value, String), CType(ELS_4.device.DeviceSNr.Value, String), CType(ELS_4.device.DeviceDesc, String), "V8", LeserIdx, 2, False, ReadLeser) Then GoTo EndLE
        '#DEBUGINFO Gerätelesungen "V8" 18 42 00 C7 ED D1
        '42 00 C7 ED D1 =>> Nummer vom 3. Leser aus Flash
        ' 42 00 => diejenige Nemmer K_FlashStart in EProm vom Leser
        ' C7 ED D1=> Seriennummer
        i = j - 1
        ' The serial is the eight characters that start at position 3 of the "V8" answer.
        txtSNr(i).Text = Mid(ReadLeser, 3, 8)
        If txtSNr(i).Text <> CStr(txtSNr(i).Tag) Then
            txtSNr(i).ForeColor = System.Drawing.Color.Blue
        Else
            txtSNr(i).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000008)
        End If
        ' The presence bit chooses between a blue info text and a red warning.
        If ReadDats(j) Then
            lblInfo(i).ForeColor = System.Drawing.Color.Blue
            lblInfo(i).Text = LG(13) & " -> " & LG(9) ' Suchmodustaste (cmdLE) gedrückt.
        Else
            lblInfo(i).ForeColor = System.Drawing.Color.Red
            lblInfo(i).Text = "<!> " & LG(13) & " <!>" ' Suchmodustaste (cmdLE) gedrückt.
        End If
    Next j
    ' After the loop j is one past DcExtNum, so the slots from there to 3 get dashes. With
    ' DcExtNum 0, j is 1 and all three slots are dashed.
    i = j
    For j = i To 3
        i = j - 1
        lblInfo(i).Text = StringS("-", 32)
    Next j
    If DcExtNum = 0 Then
        '-- Es ist kein Leser vorhanden
        MsgBox1(LG(1335) & Space(10), MsgBoxStyle.Information, "") 'Kein Leser vorhanden (im Automatik- oder Manuellbetrieb).
    End If

' Reached both on success and after any failed send, so the controls are always re-enabled.
EndLE:
    CtrlsEnabled = True
    MousePointer = 0
    xSetFocus(Me.cmdLE, False)
End Sub

''' <summary>
''' Saves and reloads after 400 ms, then programs the device only if both steps succeeded. The
''' programmed values come from the controls, which match the database after the reload. The form
''' stays open afterwards.
''' </summary>
Private Sub cmdProg_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdProg.Click
    Dim Ok As Boolean
    Dim UpdInsDone As Boolean
    If MousePointer <> 0 Then Exit Sub
    MousePointer = 11
    CtrlsEnabled = False

    Ok = UpdateOrInsertReaders(UpdInsDone)
    If Ok And UpdInsDone Then
        pause(400)
        Ok = Get_AdditionalReaders()
    End If
    If Ok Then
        Ok = Prog_AdditionalReaders()
    End If
    CtrlsEnabled = True
    MousePointer = 0
End Sub

''' <summary>
''' F1 without Shift, Ctrl or Alt opens help for the context set at the end of Load.
''' </summary>
Private Sub conf_leF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    '-- Fenster scheunen
    If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
    Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
    Select Case KeyCode
        Case System.Windows.Forms.Keys.F1 ' Help on Erlicterungen.
            Call My.Forms.els4F.ShowHelpContextID(HelpContextID)
    End Select
End Sub

''' <summary>
''' Focuses the first slot with an empty description. From here on, a user close is refused while
''' the form is busy.
''' </summary>
Private Sub conf_leF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
    If txtDesc(0).Text = "" Then
        Call xSetFocus(txtDesc(0), False)
    ElseIf txtDesc(1).Text = "" Then
        Call xSetFocus(txtDesc(1), False)
    ElseIf txtDesc(2).Text = "" Then
        Call xSetFocus(txtDesc(2), False)
    End If
    UnloadMode = CONSTS.UnloadModeEnum.ulUser
End Sub


''' <summary>
''' Runs its setup only once. Each supported device type maps to the reader type one below it, so
''' "32" gives "31" and "3C" gives "3B". Any other type beeps and aborts the dialog before the
''' controls are set up.
''' </summary>
Private Sub conf_leF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    Dim devTyp As String
	Dim i As Short
	Dim j As Integer
	Dim DeviceTypDez As Integer
	Dim Show_KomGehCombo As Boolean
    If FormLoaded Then Exit Sub
    FormLoaded = True
    UnloadMode = CONSTS.UnloadModeEnum.ulLoading
    '-- max. Anzahl Leser die abgerufen werden duerfen
    '-- nach der maximalen Leseranzahl beim eigenen Leser richten
    MaxExtReader = 3

    devTyp = ELS_4.device.DeviceTyp.Value
    Select Case devTyp
        Case "32"
            AcmLeserTyp = "31"
            ' The numeric value of the device type indexes xDeviceTypen for the title text.
            DeviceTypDez = valHexStrB("32")
        Case "34"
            AcmLeserTyp = "33"
            DeviceTypDez = valHexStrB("34")
        Case "36"
            AcmLeserTyp = "35"
            DeviceTypDez = valHexStrB("36")
        Case "3C"
            AcmLeserTyp = "3B"
            DeviceTypDez = valHexStrB("3C")
        Case "3E"
            AcmLeserTyp = "3D"
            DeviceTypDez = valHexStrB("3E")
            ' Type "3E" supports one reader, so frames 2 and 3 are hidden and the form is made
            ' shorter.
            MaxExtReader = 1
            _frmx_1.Visible = False ' = HotAssignementExtern "EL 3E"
            _frmx_2.Visible = False ' = HotAssignementExtern "EL 3E"
            Me.Height = (204) ' = HotAssignementExtern "EL 3E"

        Case Else
            BeepX()
            UnloadMode = CONSTS.UnloadModeEnum.ulCancel
            Me.DialogResult = System.Windows.Forms.DialogResult.Abort
            Exit Sub
    End Select

    '-- Titelleiste:
    Me.Text = Format2(LG(1334), CStr(xDeviceTypen(DeviceTypDez))) '=>> Zusatzleser fuer ELS-Leser Typ EL 32.
    Me.Icon = My.Forms.deviceF.Icon
    CenterToParent() ' Center(W)Inside(P)arent independent of StartPosition (System.Windows.Forms.FormStartPosition.XXX)
    '-- globaler KomgehLesed
    DeviceKomGeh = (SearchIniString(ELS4_Inifile, "Settings", "Device_KomGeh", "@") = "1")
    DeviceNr = ELS_4.device.DeviceNr
    For i = 0 To 2

        j = i + 1
        frmx(i).Text = " " & Format2(LG(494), LG(13) & ": " & CStr(j)) & " " '=>> Leser Nr. " Zusatzleser.
        frmx(i).BackColor = System.Drawing.SystemColors.Control
        lblInfo(i).Text = ".........." '10 x

        pic(i).Image = My.Forms.els4F.imgLargeIcons.Images(57)

        lblDesc(i).Text = LG(120) & " :"
        lblSNr(i).Text = LG(205) & " :"
        lblKBez(i).Text = LG(226) & " :"
        lblKomGeh(i).Text = LG(227) & " :"
        ' EXTERN_KOMGEH switches the KBez field between input mode orgKomGeh with at most 3
        ' characters and mode invisible with up to 20.
        If EXTERN_KOMGEH Then
            CType(txtKBez(i), ctrl_txt).KeyCheck = ctrl_txt.KeyCheckEnum.orgKomGeh
            txtKBez(i).MaxLength = 3
        Else
            CType(txtKBez(i), ctrl_txt).KeyCheck = ctrl_txt.KeyCheckEnum.invisible
            txtKBez(i).MaxLength = 20
        End If
        ' The serial is limited to eight hex characters, which matches the eight-character tests
        ' for history and the eight characters read in cmdLE_Click.
        txtSNr(i).MaxLength = 8
        CType(txtSNr(i), ctrl_txt).HexLength = 8
        CType(txtSNr(i), ctrl_txt).KeyCheck = ctrl_txt.KeyCheckEnum.onlyHex_ignoreZero
        ' The combos are shown and filled only when KOMGEH or the ini flag is set. Hidden combos
        ' keep index -1, so they never count as changed.
        Show_KomGehCombo = KOMGEH Or DeviceKomGeh
        lblKomGeh(i).Visible = Show_KomGehCombo
        cbKomGeh(i).Visible = Show_KomGehCombo
        If Show_KomGehCombo Then
            Call Get_KomGeh_cb(cbKomGeh(i), DeviceKomGeh)
        End If
        cmdDel.Item(i).Text = LG(27)
        ' The delete buttons start disabled, and Get_AdditionalReaders enables the ones that
        ' apply.
        cmdDel.Item(i).Enabled = False
    Next i

    cmdLE.Text = "&" & LG(13) & " ?"
    ' Both device buttons are hidden when ELSLINE_ONLINE2 is set.
    cmdLE.Visible = Not ELSLINE_ONLINE2
    cmdProg.Text = LG(44)
    cmdProg.Visible = Not ELSLINE_ONLINE2
    cmdOk.Text = LG(97)
    cmdEsc.Text = LG(10)

    '-- Einlesen der zusätzlichen Leser
    Get_AdditionalReaders()
    HelpContextID = 4221
End Sub

''' <summary>
''' Only a close started by the user while busy is cancelled. Unload, Esc and loading modes always
''' pass.
''' </summary>
Private Sub conf_leF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    If UnloadMode = CONSTS.UnloadModeEnum.ulUser AndAlso MousePointer <> 0 Then
        eventArgs.Cancel = True
        Exit Sub
    End If
End Sub

''' <summary>
''' Clearing the flag makes a later Unload call do nothing.
''' </summary>
Private Sub conf_leF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
    FormLoaded = False
End Sub
End Class
