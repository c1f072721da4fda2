' A modal dialog that collects a journal search range (start and end date and time) plus entries
' from an operator list and an action list. Load sets the captions and action entries once. The
' first Shown fills the operator list and prefills the range with the journal's earliest and
' latest dates. OK validates through ZeitraumCheck, stores database-format strings and a flag of
' changed bounds, and puts the chosen operator's item data into Tag; the caller then reads the
' range with Get_DateSelect. UnloadMode tells FormClosing whether the dialog closed through a
' button or directly, and only the direct case starts UnloadTimer, whose tick calls Unload and
' clears InitDone.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports els4.ELS4_FCT

Friend Class search1F
    Inherits Form

    '###############################################################################################################################################
    ' Unload Handling
    '###############################################################################################################################################
    Private xDateTimeVon As String
    Private xDateTimeBis As String
    ''' <summary>
    ''' Default bounds taken from the journal in Shown: the first 11 characters of the minimum or
    ''' maximum Datum plus an 8-character time fill exactly the 19 characters, and cmdOk_Click
    ''' compares the entered range against them.
    ''' </summary>
    Private DateTimeVon As New FixedLengthString(19)
    Private DateTimeBis As New FixedLengthString(19)
    ''' <summary>
    ''' Records why the form is closing; FormClosing acts only in ulUser mode, so each button
    ''' handler and Unload switch the mode before the form closes.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    ''' <summary>
    ''' One-shot timer that defers Unload until after the current FormClosing event has finished.
    ''' </summary>
    Private WithEvents UnloadTimer As New Timer
    ''' <summary>
    ''' Bit flags set by cmdOk_Click: 1 means the start differs from the journal default and 2 means
    ''' the end differs, so 0 means untouched and 3 means both changed.
    ''' </summary>
    Private SelectDatum As Integer
    ''' <summary>
    ''' Setting ulUnload here means the Close that the tick triggers through Unload does not start
    ''' the timer again from FormClosing.
    ''' </summary>
    Private Sub StartUnloadTimer()
        With UnloadTimer
            .Interval = 40
            .Enabled = True
        End With
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
    End Sub
    ''' <summary>
    ''' Clearing InitDone makes the next Shown reload the operator list and default range instead of
    ''' keeping the previous entries.
    ''' </summary>
    Public Sub Unload()
        InitDone = False
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub
    '###############################################################################################################################################
    ' Form-Mousepointer
    '###############################################################################################################################################
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Maps the classic numeric mouse pointer codes onto WinForms cursors: 0 default, 11 wait, 13
    ''' app-starting.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0 : Cursor = Cursors.Default

                Case 11 : Cursor = Cursors.WaitCursor

                Case 13 : Cursor = Cursors.AppStarting

                Case Else
                    ' Any other code raises run-time error 5 (invalid procedure call or argument).
                    Err.Raise(5)
            End Select

        End Set
    End Property
    '###############################################################################################################################################
    ' 
    '###############################################################################################################################################
    Public Sub Get_DateSelect(ByRef SelectFlag As Integer, _
                              ByRef xVon As String, _
                              ByRef xBis As String)
        ' Returns the flags and strings left by the last OK; read them after the dialog closes
        ' with OK, because cancelling does not reset them.
        SelectFlag = SelectDatum
        xVon = xDateTimeVon
        xBis = xDateTimeBis

    End Sub
    '###############################################################################################################################################
    ' FUNCTION: 	Check für die Zeiträume bzw die Uhrzeiten + Datum
    '               check für 
    '               Date Vomn tempdate1
    '               time Vomn tempTime1 
    '               time Bis  tempTime2
    '###############################################################################################################################################
    Private Function ZeitraumCheck(ByRef xVon As String, _
                        ByRef xBis As String, _
                        ByVal DoAction As Boolean) As Boolean

        ' Validates the four text boxes in the order start date, start time, end date, end time,
        ' and the first failure returns False. With DoAction true, a failure beeps and focuses
        ' that box, and each valid box is rewritten with the normalised text from DATE_CHK.
        Dim dVon As Double
        Dim dBis As Double
        Dim tempdate1 As String = ""
        Dim tempTime1 As String = ""
        Dim tempdate2 As String = ""
        Dim tempTime2 As String = ""

        ' Every Exit Function below leaves this False, so only a complete, ordered range returns
        ' True.
        ZeitraumCheck = False

        If Not DATE_CHK.DateCheck(txtDatumVon.Text, tempdate1) Then
            If DoAction Then
                ELS4_FCT.BeepZ()
                ELS4_FCT.xSetFocus(Me.txtDatumVon, False)
            End If
            Exit Function
        Else
            If DoAction Then txtDatumVon.Text = tempdate1
        End If

        If Not DATE_CHK.TimeCheck(txtZeitVon.Text, tempTime1) Then
            If DoAction Then
                ELS4_FCT.BeepZ()
                ELS4_FCT.xSetFocus(Me.txtZeitVon, False)
            End If
            Exit Function
        Else
            If DoAction Then txtZeitVon.Text = tempTime1
        End If

        ' Seconds ":00" on the start and ":59" on the end make a range such as 08:15 to 17:30
        ' become 08:15:00 to 17:30:59, so the whole final minute is covered.
        xVon = DATE_CHK.Date10ToDb(tempdate1) & " " & tempTime1 & ":00"

        ' Date and time integers are joined into one number so that a single numeric comparison at
        ' the end orders the two bounds.
        dVon = Val((CStr(DATE_CHK.Date10ToInteger(tempdate1)) & ELS4_FCT.str0(DATE_CHK.Time5ToInteger(tempTime1), 4)))

        If Not DATE_CHK.DateCheck(txtDatumBis.Text, tempdate2) Then
            If DoAction Then
                ELS4_FCT.BeepZ()
                ELS4_FCT.xSetFocus(Me.txtDatumBis, False)
            End If
            Exit Function
        Else
            If DoAction Then txtDatumBis.Text = tempdate2
        End If

        If Not DATE_CHK.TimeCheck(txtZeitBis.Text, tempTime2) Then
            If DoAction Then
                ELS4_FCT.BeepZ()
                ELS4_FCT.xSetFocus(Me.txtZeitBis, False)
            End If
            Exit Function
        Else
            If DoAction Then txtZeitBis.Text = tempTime2
        End If

        ' The end string is built like the start one, but with ":59" seconds.
        xBis = DATE_CHK.Date10ToDb(tempdate2) & " " & tempTime2 & ":59"

        dBis = Val((CStr(DATE_CHK.Date10ToInteger(tempdate2)) & ELS4_FCT.str0(DATE_CHK.Time5ToInteger(tempTime2), 4)))

        ' A start later than the end fails the check and, with DoAction, puts focus on the end
        ' date box.
        If dBis < dVon Or dVon > dBis Then
            If DoAction Then
                ELS4_FCT.BeepZ()
                ELS4_FCT.xSetFocus(Me.txtDatumBis, False)
            End If
        Else
            ZeitraumCheck = True
        End If

    End Function
    '###############################################################################################################################################
    ' EVENT:  cmdEsc : Click
    '###############################################################################################################################################
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, _
                             ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click

        ' Tag "cancel" and ulCancel are set before DialogResult closes the form, so FormClosing
        ' does not start the unload timer and InitDone stays true for the next showing.
        Me.Tag = "cancel"
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub
    '###############################################################################################################################################
    ' EVENT:  cmdOk : Click
    '###############################################################################################################################################
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, _
                            ByVal eventArgs As System.EventArgs) Handles cmdOk.Click

        ' Focus moves to the OK button before the fields are validated.
        ELS4_FCT.xSetFocus(cmdOk, False)
        ' Reset first so that a failed check leaves no flags from an earlier OK.
        SelectDatum = 0
        If ZeitraumCheck(xDateTimeVon, xDateTimeBis, True) Then
            ' Example: with untouched fields 00:00 and 23:59 and unchanged dates, the start and
            ' end strings equal the defaults only when Date10ToDb yields the same first 11
            ' characters as the journal value; in that case SelectDatum stays 0, and changing only
            ' the end time gives 2.
            If xDateTimeVon <> DateTimeVon.Value Then SelectDatum = 1
            If xDateTimeBis <> DateTimeBis.Value Then SelectDatum = SelectDatum Or 2
            With cbBediener
                ' Tag becomes "SEL" followed by the selected operator's item data; the entry
                ' inserted at index 0 in Shown has item data 0 and therefore gives "SEL0".
                Me.Tag = "SEL" & CStr(GetItemData(cbBediener, .SelectedIndex))
            End With
            UnloadMode = CONSTS.UnloadModeEnum.ulOk
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            ' The beep here adds to the one ZeitraumCheck already gave, and the dialog stays open
            ' because DialogResult is not set.
            ELS4_FCT.BeepZ()
        End If

    End Sub
    '###############################################################################################################################################
    ' EVENT:  search1F : KeyDown
    '###############################################################################################################################################

    Private Sub search1F_KeyDown(ByVal eventSender As System.Object, _
                                 ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Dim KeyCode As Integer = eventArgs.KeyCode

        ' Any combination with Shift, Ctrl or Alt is ignored, so only a plain F1 opens the help.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                ' Opens the help for context 7110 through the main form.
                els4F.ShowHelpContextID(7110)

        End Select

    End Sub
    '###############################################################################################################################################
    ' Form_First Initialisation after screen is ready 
    '           01.10.2004 Initialize GroupTimeFrom and GroupTimeof with min max from Journal Time
    '###############################################################################################################################################
    Private InitDone As Boolean
    ''' <summary>
    ''' Runs on every showing; the heavy initialisation runs only while InitDone is false, that is
    ''' on the first showing or after Unload.
    ''' </summary>
    Private Sub search1F_Shown(ByVal eventSender As System.Object, _
                               ByVal eventArgs As System.EventArgs) Handles MyBase.Shown

        Dim users As Integer
        Dim TimeAktDatum As String = ""
        Dim tempDatumBis As String = ""

        ' Clears the result of the previous showing so the caller never reads a stale "SEL" or
        ' "cancel".
        Me.Tag = ""
        ' A reshown dialog keeps its earlier entries; it only refocuses the operator list and
        ' returns to user close mode.
        If InitDone Then
            ELS4_FCT.xSetFocus(cbBediener, False)
            UnloadMode = CONSTS.UnloadModeEnum.ulUser
            Exit Sub
        End If
        InitDone = True
        ' Refresh, the wait cursors and DoEvents let the form paint and show the hourglass before
        ' the blocking database reads.
        Me.Refresh()

        MousePointer = 11
        ELS4_FCT.ScreenMousePointer = 11
        System.Windows.Forms.Application.DoEvents()
        ' If the row count read fails, the operator list and the range are both left unfilled and
        ' the fields keep the empty text set in Load.
        If DATABASE.Read_RowCount("quadalin.Journal", "LfdNr", "", 32000, users) Then
            ' The operator groups are loaded only when the count returned in users is at most
            ' 32000; the first entry below is added in either case.
            If users <= 32000 Then
                USER1.Get_Usergroup_cb(cbBediener)
            End If

            With cbBediener
                ' Inserted at position 0 with item data 0 after any loaded groups, so it becomes
                ' the selected default.
                .AddItem(LG(683), 0)
                .ItemData(0) = 0

                .ListIndex = 0
            End With
            If ELS_4.Get_MinMaxDatum("quadalin.Journal", "Datum", TimeAktDatum, tempDatumBis) Then

                ' Start defaults to midnight of the earliest journal day and end to 23:59:59 of
                ' the latest, so the prefilled range covers the whole journal.
                DateTimeVon.Value = Mid(TimeAktDatum, 1, 11) & "00:00:00"
                DateTimeBis.Value = Mid(tempDatumBis, 1, 11) & "23:59:59"

                txtDatumVon.Text = Microsoft.VisualBasic.Left(DATABASE.DateTimeDbToGr(DateTimeVon.Value), 10)
                ' The shown times 00:00 and 23:59 match the ":00" and ":59" seconds ZeitraumCheck
                ' appends, which is what lets an untouched range equal the defaults.
                txtZeitVon.Text = "00:00"
                txtDatumBis.Text = Microsoft.VisualBasic.Left(DATABASE.DateTimeDbToGr(DateTimeBis.Value), 10)
                txtZeitBis.Text = "23:59"
            End If
        End If
        ' Both cursors are restored even when the database reads failed, and the mode returns to
        ' ulUser so a direct close goes through the timer.
        ELS4_FCT.ScreenMousePointer = 0
        MousePointer = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub
    '###############################################################################################################################################
    ' Form_First Initialisation before screen is ready 
    '###############################################################################################################################################
    Private Sub search1F_Load(ByVal eventSender As System.Object, _
                              ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' The module-level flag lets setup run only once while a form of this type is loaded;
        ' Disposed clears it.
        If ELS_4.search1F_loaded Then Exit Sub
        ELS_4.search1F_loaded = True
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        Me.CenterToParent()
        Me.Text = LG(684)
        Me.frmSearch.Text = LG(631)
        Me.lblBediener.Text = LG(65) & " :"
        Me.lblAktion.Text = LG(685) & " :"
        Me.lblVonBis.Text = LG(637) & " :"
        txtDatumVon.Text = ""
        txtZeitVon.Text = ""
        txtDatumBis.Text = ""
        txtZeitBis.Text = ""
        ' Five action entries in a fixed order, with the first one preselected below.
        cbAktion.Items.Add(LG(686))
        cbAktion.Items.Add(LG(427))
        cbAktion.Items.Add(LG(428))
        cbAktion.Items.Add(LG(429))
        cbAktion.Items.Add(LG(527))
        cbAktion.SelectedIndex = 0
        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)
        ' cmdEsc_Click closes the dialog after setting ulCancel: a DialogResult of the button itself
        ' (set by CancelButton) makes Mono raise FormClosing before the Click, in ulUser mode.
        cmdEsc.DialogResult = Windows.Forms.DialogResult.None

    End Sub
    '###############################################################################################################################################
    ' Form close initialisation 
    '###############################################################################################################################################
    Private Sub search1F_FormClosing(ByVal eventSender As System.Object, _
                                     ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a direct close in user mode starts the timer; closes through OK, Esc or Unload have
        ' already changed the mode and skip it.
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            StartUnloadTimer()
        End If
    End Sub
    '###############################################################################################################################################
    '   Form close cleanup 
    '###############################################################################################################################################
    Private Sub search1F_Disposed(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
        ' Clearing the flag lets the next instance run the setup in Load again.
        ELS_4.search1F_loaded = False
    End Sub
    '###############################################################################################################################################
    '           - cancel if MouseDown event couldnt be captured
    '###############################################################################################################################################
    Private Sub txtDatumBis_GotFocus(ByVal eventSender As System.Object, _
                                     ByVal eventArgs As System.EventArgs) Handles txtDatumBis.GotFocus
        ' Together with the MouseDown and LostFocus handlers this keeps a per-box Tag: MouseDown
        ' sets "cancel", GotFocus turns a pending "cancel" into "ok", and LostFocus always ends at
        ' "ok".
        With txtDatumBis
            If CStr(.Tag) = "cancel" Then
                .Tag = "ok"
            End If
        End With
    End Sub
    '###############################################################################################################################################
    ' EVENT:  txtDatumBis : LostFocus
    '###############################################################################################################################################
    Private Sub txtDatumBis_LostFocus(ByVal eventSender As System.Object, _
                                      ByVal eventArgs As System.EventArgs) Handles txtDatumBis.LostFocus

        ' Leaving the box always ends in "ok", whatever MouseDown set.
        txtDatumBis.Tag = "ok"

    End Sub
    '###############################################################################################################################################
    ' EVENT:  txtDatumBis : MouseDown
    '###############################################################################################################################################
    Private Sub txtDatumBis_MouseDown(ByVal eventSender As System.Object, _
                                      ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtDatumBis.MouseDown

        ' Marks a mouse press on the box.
        txtDatumBis.Tag = "cancel"

    End Sub
    '###############################################################################################################################################
    '           - cancel if MouseDown event couldnt be captured
    '###############################################################################################################################################
    Private Sub txtDatumVon_GotFocus(ByVal eventSender As System.Object, _
                                     ByVal eventArgs As System.EventArgs) Handles txtDatumVon.GotFocus
        ' Same Tag handling as for the end date box.
        With txtDatumVon
            If CStr(.Tag) = "cancel" Then
                .Tag = "ok"
            End If
        End With
    End Sub
    '###############################################################################################################################################
    ' EVENT:  txtDatumVon : LostFocus
    '###############################################################################################################################################
    Private Sub txtDatumVon_LostFocus(ByVal eventSender As System.Object, _
                                      ByVal eventArgs As System.EventArgs) Handles txtDatumVon.LostFocus

        txtDatumVon.Tag = "ok"

    End Sub
    '###############################################################################################################################################
    ' EVENT:  txtDatumVon : MouseDown
    '###############################################################################################################################################
    Private Sub txtDatumVon_MouseDown(ByVal eventSender As System.Object, _
                                      ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtDatumVon.MouseDown

        ' Marks a mouse press on the start date box.
        txtDatumVon.Tag = "cancel"

    End Sub
    '###############################################################################################################################################
    '           - cancel if MouseDown event couldnt be captured
    '###############################################################################################################################################
    Private Sub txtZeitBis_GotFocus(ByVal eventSender As System.Object, _
                                    ByVal eventArgs As System.EventArgs) Handles txtZeitBis.GotFocus
        ' Same Tag handling as for the end date box.
        With txtZeitBis
            If CStr(.Tag) = "cancel" Then
                .Tag = "ok"
            End If
        End With
    End Sub
    '###############################################################################################################################################
    ' EVENT:  txtZeitBis : LostFocus
    '###############################################################################################################################################
    Private Sub txtZeitBis_LostFocus(ByVal eventSender As System.Object, _
                                     ByVal eventArgs As System.EventArgs) Handles txtZeitBis.LostFocus

        txtZeitBis.Tag = "ok"

    End Sub
    '###############################################################################################################################################
    ' EVENT:  txtZeitBis : MouseDown
    '###############################################################################################################################################
    Private Sub txtZeitBis_MouseDown(ByVal eventSender As System.Object, _
                                     ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtZeitBis.MouseDown

        ' Marks a mouse press on the end time box.
        txtZeitBis.Tag = "cancel"

    End Sub
    '###############################################################################################################################################
    '           - cancel if MouseDown event couldnt be captured
    '###############################################################################################################################################
    Private Sub txtZeitVon_GotFocus(ByVal eventSender As System.Object, _
                                    ByVal eventArgs As System.EventArgs) Handles txtZeitVon.GotFocus
        ' Same Tag handling as for the end date box.
        With txtZeitVon
            If CStr(.Tag) = "cancel" Then
                .Tag = "ok"
            End If
        End With
    End Sub
    '###############################################################################################################################################
    ' EVENT:  txtZeitVon : LostFocus
    '###############################################################################################################################################
    Private Sub txtZeitVon_LostFocus(ByVal eventSender As System.Object, _
                                     ByVal eventArgs As System.EventArgs) Handles txtZeitVon.LostFocus

        txtZeitVon.Tag = "ok"

    End Sub
    '###############################################################################################################################################
    ' EVENT:  txtZeitVon : MouseDown
    '###############################################################################################################################################
    Private Sub txtZeitVon_MouseDown(ByVal eventSender As System.Object, _
                                     ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtZeitVon.MouseDown

        ' Marks a mouse press on the start time box.
        txtZeitVon.Tag = "cancel"

    End Sub
    '###############################################################################################################################################
    ' EVENT:  UnloadTimer : Tick
    '###############################################################################################################################################
    Private Sub UnloadTimer_Tick(ByVal eventSender As System.Object, _
                                 ByVal eventArgs As System.EventArgs) Handles UnloadTimer.Tick

        ' The timer is disabled first so it fires only once per close, before Unload clears
        ' InitDone and closes the form in ulUnload mode.
        UnloadTimer.Enabled = False
        Unload()

    End Sub

End Class
