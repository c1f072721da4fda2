''' <summary>
''' Dialog that edits one modem device's dial prefix, dial number and the weekdays and hours it may
''' dial. Shown reads the device number from Tag, loads the modem into xModem and fills the controls
''' from it. Ok compares the controls against xModem and writes only the changed columns, plus audit
''' columns, in one UPDATE on quadalin.Devices. UnloadMode records how the dialog is left, and
''' FormLoaded guards Load and Unload.
''' </summary>
Friend Class modemparaF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Filled in Shown; cmdOk compares against it, so Ok relies on Shown having run first.
    ''' </summary>
    Private xModem As ModemType

    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    Private ModemNr As Integer
    ''' <summary>
    ''' Set in Load and cleared on Disposed, so Unload does nothing on a form that is not loaded.
    ''' </summary>
    Private FormLoaded As Boolean

#Region "formcode"

    Public Sub Unload()
        If Not FormLoaded Then Exit Sub
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    Private FormMousePtr As Integer

    ''' <summary>
    ''' Maps numeric pointer codes to cursors; only 0, 11 and 13 are accepted, and any other value
    ''' raises error 5.
    ''' </summary>
    Private Property MousePointer As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0 : Cursor = System.Windows.Forms.Cursors.Default
                Case 11 : Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13 : Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else : Err.Raise(5)
            End Select
        End Set
    End Property

    Private Sub cmdEsc_Click(eventSender As System.Object, _
                             eventArgs As System.EventArgs) Handles cmdEsc.Click

        UnloadMode = UnloadModeEnum.ulCancel
        DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub

    Private Sub cmdOk_Click(eventSender As System.Object, _
                            eventArgs As System.EventArgs) Handles cmdOK.Click

        Dim i As Short
        Dim strTrim As String
        Dim NeuDialPrefix, NeuDialNumber As String
        Dim NeuDDay, NeuDTime As String
        Dim NewDialPrefix, NewDialNumber As Boolean
        Dim NewDDay, NewDTime As Boolean
        Dim stmt, sqlstring As String
        Dim strOK As Boolean
        Dim ExecFlag As Boolean
        Dim Feldname As String

        ' Both text boxes must be non-empty after trimming; the first empty one gets a beep and
        ' focus, and the dialog stays open.
        For i = 0 To 1
            strTrim = Trim(txtPara(i).Text)
            txtPara(i).Text = strTrim
            If strTrim = "" Then
                Call BeepZ()
                Call xSetFocus(txtPara(i), False)
                Exit Sub
            End If
        Next i

        NewDialPrefix = Not (txtPara(0).Text = xModem.DialPrefix)
        NewDialNumber = Not (txtPara(1).Text = xModem.DialNumber)

        ' Day mask of 16 characters where position i is "1" when chkDay(i-1) is checked, e.g.
        ' first and third checked gives "1010000000000000"; it is compared whole with
        ' DialDays.Value.
        NeuDDay = StringS("0", 16)
        For i = 1 To 7
            If chkDay(i - 1).CheckState = System.Windows.Forms.CheckState.Checked Then
                Mid(NeuDDay, i, 1) = "1"
            End If
        Next i

        NewDDay = Not (NeuDDay = xModem.DialDays.Value)

        ' Hour mask of 256 characters; only the first 24 positions, hours 0 to 23, are ever set.
        NeuDTime = StringS("0", 256)
        For i = 1 To 24
            If chkTime(i - 1).CheckState = System.Windows.Forms.CheckState.Checked Then
                Mid(NeuDTime, i, 1) = "1"
            End If
        Next i

        NewDTime = Not (NeuDTime = xModem.DialTimes.Value)

        ' With nothing changed, the dialog closes as Cancel and no update is sent.
        If Not (NewDialPrefix Or NewDialNumber Or NewDDay Or NewDTime) Then
            UnloadMode = UnloadModeEnum.ulCancel
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Exit Sub
        End If

        MousePointer = 11

        stmt = ""
        ' Feldname collects a description of the changes for SQL_ExecUpdateStatement: "old -> new"
        ' for prefix and number, fixed texts for days and hours.
        Feldname = DEVICE1.lesername20(ModemNr, "", xModem.DeviceDesc, xModem.DeviceTyp) & " : "

        ' Each changed field appends "column=value," and the audit columns are always appended
        ' after, so the SET list never ends with a comma.
        If NewDialPrefix Then
            NeuDialPrefix = StringToDbHex(txtPara(0).Text)
            stmt = stmt & "DX_C1=" & NeuDialPrefix & ","
            Feldname = AddByComma(Feldname, using2S("# -> #", xModem.DialPrefix, txtPara(0).Text))
        End If

        If NewDialNumber Then
            NeuDialNumber = StringToDbHex(txtPara(1).Text)
            stmt = stmt & "DX_C2=" & NeuDialNumber & ","
            Feldname = AddByComma(Feldname, using2S("# -> #", xModem.DialNumber, txtPara(1).Text))
        End If

        If NewDDay Then
            stmt = stmt & "SP_EreigLogs=" & AddHk(NeuDDay) & ","
            Feldname = AddByComma(Feldname, LG(820))
        End If

        If NewDTime Then
            stmt = stmt & "SP_Ereignis=" & AddHk(NeuDTime) & ","
            Feldname = AddByComma(Feldname, LG(821))
        End If

        stmt = stmt & "letzteaenderung_am=now(*),"
        ' Single quotes in the operator name are doubled to keep the SQL string literal intact.
        stmt = stmt & using1S("letzteaenderung_von='#'", Replace(bediener, "'", "''"))

        ' Gives "update quadalin.Devices set ... where devicenr=N" for the current ModemNr.
        sqlstring = using2S("set # where devicenr=#", stmt, CStr(ModemNr))
        sqlstring = using1S("update # ", "quadalin.Devices") & sqlstring
        strOK = SQL_ExecUpdateStatement(TBL_LESER, "", Feldname, sqlstring, 0, ExecFlag, bediener, xModem.MandantNr, True)

        ' On failure the cursor is reset and the dialog stays open so the user can retry or
        ' cancel.
        If Not strOK Then
            MousePointer = 0
            Exit Sub
        End If

        ' Copies the new number into deviceF's txtEdit(3).
        If NewDialNumber Then deviceF.txtEdit(3).Text = txtPara(1).Text

        MousePointer = 0
        UnloadMode = UnloadModeEnum.ulOk
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub modemparaF_KeyDown(eventSender As System.Object, _
                                   eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' F1 opens help only when pressed without Shift, Ctrl or Alt.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub

        Select Case eventArgs.KeyCode

            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(4220)

        End Select

    End Sub

    Private Sub modemparaF_Shown(eventSender As System.Object, _
                                 eventArgs As System.EventArgs) Handles Me.Shown

        Dim xWork As Short

        MousePointer = 11

        ' Tag must hold the device number as text.
        ModemNr = valI(CType(Me.Tag, String))

        xModem = New ModemType : xModem.Initialize()

        ' If the modem cannot be prepared, the dialog closes with Abort.
        If Not Prepare_Modem(xModem, ModemNr, False) Then
            UnloadMode = UnloadModeEnum.ulCancel
            DialogResult = System.Windows.Forms.DialogResult.Abort
            Exit Sub
        End If

        txtPara(0).Text = xModem.DialPrefix
        txtPara(1).Text = xModem.DialNumber

        ' Reverses the mask building in cmdOk: a "1" at position n checks box n-1.
        For xWork = 1 To 7 : chkDay(xWork - 1).CheckState = CCheckBoxState(CBoolToAbsI(Mid$(xModem.DialDays.Value, xWork, 1) = "1")) : Next xWork
        For xWork = 1 To 24 : chkTime(xWork - 1).CheckState = CCheckBoxState(CBoolToAbsI(Mid$(xModem.DialTimes.Value, xWork, 1) = "1")) : Next xWork

        ' An empty stored prefix gets a default command string; since it differs from the stored
        ' value, Ok will save it as a change.
        If xModem.DialPrefix = "" Then
            txtPara(0).Text = "at x3 dt 0,,,"
            txtPara(1).Focus()
        Else
            txtPara(0).Focus()
        End If

        MousePointer = 0
        UnloadMode = UnloadModeEnum.ulUser

    End Sub

    Private Sub modemparaF_Load(eventSender As System.Object, _
                                eventArgs As System.EventArgs) Handles Me.Load

        Dim xWork As Short

        ' Later Load events skip re-initialising captions and texts.
        If FormLoaded Then Exit Sub

        FormLoaded = True
        UnloadMode = UnloadModeEnum.ulLoading
        CenterToParent()

        Me.Text = LG(822) & " ..."

        Frame1.Text = LG(823) & " ..."

        lblPara(0).Text = LG(824) & " :"
        lblPara(1).Text = LG(825) & " :"

        Frame2.Text = LG(826) & " ..."
        ' The day and hour boxes are editable only when bit &H2 of OPTIONEN is set.
        Frame2.Enabled = (OPTIONEN And &H2) = &H2

        ' Each hour label inserts strSpace(hour, 2) followed by ":00" into the LG(827) pattern.
        For xWork = 0 To 23 : chkTime(xWork).Text = using1S(LG(827), strSpace(xWork, 2) & ":00") : Next xWork

        chkDay(0).Text = LG(126)
        chkDay(1).Text = LG(127)
        chkDay(2).Text = LG(128)
        chkDay(3).Text = LG(129)
        chkDay(4).Text = LG(130)
        chkDay(5).Text = LG(131)
        chkDay(6).Text = LG(132)

        txtPara(0).Text = ""
        txtPara(1).Text = ""

        cmdOK.Text = LG(97)
        cmdEsc.Text = LG(10)

    End Sub

    Private Sub modemparaF_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub

#End Region
End Class
