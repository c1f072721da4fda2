' Shows the validity intervals (from and to date-times) stored for the current stamm record in
' quadalin.Stamm_GueltigX, and lets the user add or delete them. Load builds the six list columns
' and reads the access right, then Shown fills lvGUX through Get_GueltigX. cmdNew_Click proposes a
' start time after the record's Gueltig_bis, opens gueltigx2F modally, inserts the chosen interval
' through Insert_GueltigX and reloads the list. cmdDel_Click deletes the selected rows one at a
' time. The MousePointer value doubles as a busy flag: while it is 11 the buttons do nothing and
' FormClosing refuses to close.
Imports skctrl4

Friend Class gueltigxF

#Region "Window/Form Properties"

    Public Sub Unload()
        '===================
        Me.Close()
        Exit Sub
    End Sub

    '--- Form Mouse Icon 
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Maps the stored code to a cursor: 0 default, 11 wait cursor, 13 AppStarting. Handlers also
    ''' read the code back to tell whether an action is still running.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            Return FormMousePtr
        End Get
        Set(ByVal vNewValue As Integer)
            '=====================================
            FormMousePtr = vNewValue
            Select Case FormMousePtr
                Case 0 ' DEFAULT
                    Me.Cursor = Cursors.Default
                Case 11 ' HOUR GLASS
                    Me.Cursor = Cursors.WaitCursor
                Case 13 ' NO DROP
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    ' FormMousePtr has already been assigned before this point, so the field keeps
                    ' the rejected code even though error 5 is raised.
                    Err.Raise(5)
            End Select
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Set in Load from the access-right bit 4. It enables cmdNew and, together with a selection,
    ''' cmdDel.
    ''' </summary>
    Private UpdateOk As Boolean

    ''' <summary>
    ''' Returns True only when SQL_ExecInsertStatement succeeds; otherwise it keeps the default
    ''' False, and the caller then does not reload the list.
    ''' </summary>
    Private Function Insert_GueltigX(ByVal dtVon As Date, ByVal dtBis As Date) As Boolean
        '----------------------------------------------------------------------------------
        Dim Year As Integer
        Dim Month As Integer
        Dim Day As Integer
        Dim Hour As Integer
        Dim Minute As Integer
        Dim sTimeFr As String
        Dim sTimeTo As String
        Dim sDatumZeitFr As String
        Dim sDatumZeitTo As String

        Dim ChangeOk As Boolean

        Year = dtVon.Year
        Month = dtVon.Month
        Day = dtVon.Day
        Hour = dtVon.Hour
        Minute = dtVon.Minute

        ' The start is written with seconds forced to 00, whatever seconds dtVon carries.
        sDatumZeitFr = Year & "-" & str0(Month, 2) & "-" & str0(Day, 2) & " " & str0(Hour, 2) & ":" & str0(Minute, 2) & ":00"
        sTimeFr = DATABASE.Convert_DateTime(sDatumZeitFr)

        Year = dtBis.Year
        Month = dtBis.Month
        Day = dtBis.Day
        Hour = dtBis.Hour
        Minute = dtBis.Minute

        ' The end gets seconds 59, so the interval covers its whole last minute: a pick of 14:30
        ' to 16:05 is stored as 14:30:00 to 16:05:59.
        sDatumZeitTo = Year & "-" & str0(Month, 2) & "-" & str0(Day, 2) & " " & str0(Hour, 2) & ":" & str0(Minute, 2) & ":59"
        sTimeTo = DATABASE.Convert_DateTime(sDatumZeitTo)

        'save Log 
        Dim Text As String
        Text = Format(dtVon, "dd.MM.yyyy HH:mm") & " - " & Format(dtBis, "dd.MM.yyyy HH:mm")

        Dim sLog As String
        Dim SaveSQL As String
        Dim TableName As String
        Dim LogOk As Integer
        sLog = STAMM1.Get_KartenName20(stamm.StammNr) & " : "
        sLog = AddByComma(sLog, Text)

        ' The log flag is parsed from the form's Tag text, the same way cmdDel_Click reads it.
        LogOk = valI(CStr(Me.Tag))

        TableName = "quadalin.Stamm_GueltigX"
        ' Using2S fills the # marks in order. The values are listed without column names, so they
        ' must match the table's column order: StammNr, from, to.
        SaveSQL = Using2S("insert into # values (#)", _
                          TableName, _
                           stamm.StammNr & "," & sTimeFr & "," & sTimeTo)

        Text = LG(1354) '"Stamm GueltigX"
        If SQL_ExecInsertStatement(Text, "", sLog, SaveSQL, 100100, ChangeOk, bediener, LogOk, True) Then
            Insert_GueltigX = True
        End If

        Exit Function
        '-------------

    End Function
    ''' <summary>
    ''' Clears lvGUX and refills it with every interval of the current stamm, sorted by Gueltig_von.
    ''' Nothing is read when Get_Count sets Update or finds no rows.
    ''' </summary>
    Private Sub Get_GueltigX()
        '-------------------------

        If lvGUX.Count > 0 Then
            lvGUX.Clear(False)
        End If

        Dim Update As Boolean
        Dim sSortDate As String
        Dim FieldCount As Integer
        Dim i As Integer
        Dim RowCount As Integer
        Dim ValueArray As String(,)
        Dim RetRows As Integer
        Dim sTimeL As String
        Dim sDatumZeit As String
        Dim sZeit As String
        Dim iWtag As Integer
        Dim sWtag As String
        Dim Fields As String
        Dim Where As String
        Dim Order As String
        Dim tbName As String

        tbName = "quadalin.Stamm_GueltigX"

        Fields = "Gueltig_von,Gueltig_bis"
        Where = WhereStammNr(stamm.StammNr)
        Order = "order by StammNr,Gueltig_von"

        FieldCount = 2
        RowCount = ELS_4.Get_Count(tbName, Where, 0, Update)
        If Not (Update Or RowCount = 0) Then
            ' ReDim sets upper bounds rather than counts, so rows 1..RowCount and fields 1..2 are
            ' usable, and index 0 stays unused by the loop below.
            ReDim ValueArray(RowCount, FieldCount)

            If ReadXRowsXFields(tbName, Fields, Where, _
                                    Order, _
                                    FieldCount, _
                                    RowCount, _
                                    ValueArray, 0, RetRows, Update, 0, 0) Then

                For i = 1 To RetRows

                    sDatumZeit = DATABASE.DateTimeDbToGr(ValueArray(i, 1))
                    ' The weekday comes from the first ten characters of the raw database value,
                    ' while the shown date and time come from the converted text.
                    sTimeL = Mid(ValueArray(i, 1), 1, 10)
                    sSortDate = Mid(sDatumZeit, 1, 10)
                    ' Characters 1 to 10 of the converted text are taken as the date and
                    ' characters 12 to 16 as HH:mm, which relies on a date, space, time layout.
                    sZeit = Mid(sDatumZeit, 12, 5)
                    iWtag = Weekday(CDate(sTimeL), FirstDayOfWeek.Monday)
                    ' Weekday with Monday as the first day gives 1 to 7, so wtagFull is indexed 0
                    ' to 6.
                    sWtag = wtagFull(iWtag - 1)

                    lvGUX.ListItems.Add(sSortDate, 2)
                    ' The raw Gueltig_von (19 characters) is kept in the Tag, because cmdDel_Click
                    ' turns it back into the delete key.
                    lvGUX.ListItems(i - 1).Tag = Mid(ValueArray(i, 1), 1, 19)
                    lvGUX.xSubItems((i - 1), 1) = sZeit
                    lvGUX.xSubItems((i - 1), 2) = sWtag

                    sDatumZeit = DATABASE.DateTimeDbToGr(ValueArray(i, 2))
                    sTimeL = Mid(ValueArray(i, 2), 1, 10)
                    sSortDate = Mid(sDatumZeit, 1, 10)
                    sZeit = Mid(sDatumZeit, 12, 5)
                    iWtag = Weekday(CDate(sTimeL), FirstDayOfWeek.Monday)
                    sWtag = wtagFull(iWtag - 1)

                    lvGUX.xSubItems((i - 1), 3) = sSortDate
                    lvGUX.xSubItems((i - 1), 4) = sZeit
                    lvGUX.xSubItems((i - 1), 5) = sWtag

                Next i
            End If

            ValueArray = Nothing
        End If

        ' Refreshes the delete button, since the selection was cleared along with the list.
        lvGUX_ClickX()

        Exit Sub

    End Sub

    Private Sub cmdDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDel.Click
        '=================================================================================================
        Dim Succeed As Boolean

        Dim ChangeOk As Boolean
        Dim GccItem As ListViewItem
        Dim Text As String
        Dim sTextX As String
        Dim Sql1 As String
        Dim Sql2 As String
        Dim LogOk As Integer
        Dim tbName As String
        Dim sTimeL As String
        Dim lCount As Integer
        Dim Index As Integer

        ' Ignores a second click while an action is still running.
        If MousePointer = 11 Then
            Exit Sub
        End If
        MousePointer = 11

        lCount = lvGUX.SelectCount
        If lCount = 0 Then
            BeepZ()
        Else

            Text = lvGUX.SelectedItemsString(3, ",")

            sTextX = using2S(LG(999), LG(1354), Text)

            If MsgBox1(sTextX, MsgBoxStyle.Question Or _
                               MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes Then

                While True

                    ' The search restarts at 0 each time, because the previously handled item has
                    ' already been removed from the list.
                    Index = 0
                    GccItem = lvGUX.Get_NextSelected(Index)
                    If GccItem Is Nothing Then
                        Exit While
                    End If
                    Text = GccItem.SubItems(0).Text & " " & GccItem.SubItems(1).Text & " - " & _
                           GccItem.SubItems(3).Text & " " & GccItem.SubItems(4).Text

                    'save Log 
                    Dim LogText As String
                    LogText = STAMM1.Get_KartenName20(stamm.StammNr) & " : "
                    LogText = AddByComma(LogText, Text)

                    LogOk = valI(CStr(Me.Tag))

                    tbName = "quadalin.Stamm_GueltigX"
                    ' The row is identified by StammNr plus its exact Gueltig_von, taken back from
                    ' the Tag set in Get_GueltigX.
                    sTimeL = Convert_DateTime(CStr(GccItem.Tag))

                    Sql1 = "where StammNr=# and Gueltig_von=#"
                    Sql1 = using2S(Sql1, CStr(stamm.StammNr), sTimeL)
                    Sql2 = using2S("delete from # #", tbName, Sql1)

                    Text = LG(1354)
                    ' On the first failed delete the loop stops. Rows already removed stay out of
                    ' the list.
                    If Not SQL_ExecDeleteStatement(Text, "", LogText, Sql2, 100100, ChangeOk, bediener, LogOk, False) Then
                        Exit While
                    End If

                    If Not Succeed Then
                        ' Once set, Succeed stays True for the rest of the loop. It is taken from
                        ' the negation of ChangeOk.
                        Succeed = Not ChangeOk
                    End If
                    Index = GccItem.Index
                    GccItem = Nothing
                    lvGUX.ListItems.RemoveAt(Index)

                End While

                ' Commit is called only when Succeed was set. The insert path in this form calls
                ' no Commit itself.
                If Succeed Then
                    DATABASE.Commit()
                End If
            End If
        End If

        lvGUX_ClickX()

        MousePointer = 0

    End Sub

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        '======================================================================================================
        Dim Update As Boolean
        Dim dRecord As DialogResult

        Dim sDtBis As String
        Dim dtBis As Date
        Dim dtVon As Date
        Dim gueltigx2F1 As gueltigx2F
        Dim fTableName As String
        Dim sFields As String
        Dim sWhere As String

        If MousePointer = 11 Then
            Exit Sub
        End If
        MousePointer = 11

        fTableName = "quadalin.Stamms"
        sFields = "Gueltig_bis"
        sWhere = WhereStammNr(stamm.StammNr)
        ' Reads the stamm record's own Gueltig_bis. Only its first 19 characters are parsed as a
        ' date.
        sDtBis = ELS_4.Get_FieldWithOrder(fTableName, sFields, sWhere, "", False, Update)
        dtBis = CDate(Mid(sDtBis, 1, 19))
        ' The proposal never starts in the past.
        If dtBis < Now Then
            dtBis = Now
        End If
        If dtBis.Second > 0 Then
            dtBis = DateAdd(DateInterval.Second, -CDbl(dtBis.Second), dtBis)
        End If
        'alle sekunden auf 0
        dtVon = DateAdd(DateInterval.Minute, 1, dtBis) 'minuten addieren
        While dtVon.Minute Mod 10 <> 0
            dtVon = DateAdd(DateInterval.Minute, 1, dtVon) 'bis minute auf 10 ist 
        End While

        gueltigx2F1 = New gueltigx2F

        gueltigx2F1.dtVon.Value = dtVon
        ' The dialog accepts a start no earlier than that end and a to-time at least one minute
        ' after it.
        gueltigx2F1.dtVon.MinDate = dtBis
        gueltigx2F1.dtBis.MinDate = DateAdd(DateInterval.Minute, 1, dtBis)

        dRecord = gueltigx2F1.ShowDialog 'MODAL
        ELS4_FCT.DoEvents(False)
        ' Any result other than OK discards the dialog and clears the busy state without
        ' inserting.
        If Not dRecord = DialogResult.OK Then
            gueltigx2F1.Unload()
            MousePointer = 0
            Exit Sub
        End If

        If Insert_GueltigX(gueltigx2F1.dtVon.Value, gueltigx2F1.dtBis.Value) = True Then
            Get_GueltigX()
        End If

        gueltigx2F1.Unload()
        gueltigx2F1 = Nothing

        MousePointer = 0
        Exit Sub
        '-------
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        '==================================================================================================
        DialogResult = DialogResult.Cancel
        Exit Sub
    End Sub

    Private Sub gueltigxF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        '================================================================================================
        Me.Refresh()
        ' Refresh paints the form before the rows are read.
        Get_GueltigX()
        Exit Sub
    End Sub

    Private Sub gueltigxF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '=============================================================================================
        Me.CenterToParent()
        frm1.Text = ""
        Me.Text = ELS_4.ELS4_INFO & LG(1355)

        lblInfo.Text = stammF.lblAction.Text

        lvGUX.SmallIcons = imgSmall

        ' Column positions 0 to 5 are the sub-item indexes used in Get_GueltigX and cmdDel_Click.
        lvGUX.Columns.Add(LG(452) + RTrim(" -> "), 90) '0
        lvGUX.Columns.Add(LG(1271), 45) '"Zeit"
        lvGUX.Columns.Add(LG(1204), 80) '"Wochentag"

        lvGUX.Columns.Add(LTrim(" -> ") + LG(452), 80) '3
        lvGUX.Columns.Add(LG(1271), 45) '"Zeit"
        lvGUX.Columns.Add(LG(1204), 80) '"Wochentag"

        cmdDel.Text = LG(27) '"Löschen"
        cmdNew.Text = LG(22) '"Neu"
        cmdEsc.Text = LG(6) '"Abbrechen"

        Dim StammTyp As Integer
        StammTyp = valI(stamm.StammTyp.Value)
        ' The right is looked up at 10 plus the stamm type, and bit 4 grants changes.
        UpdateOk = (ZUGRIFFSRECHT(10 + StammTyp) And 4) > 0
        cmdNew.Enabled = UpdateOk
        If Not UpdateOk Then
            ' Without the change right, the list gets a distinct background.
            lvGUX.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            lvGUX.EditBackColor = lvGUX.BackColor
        End If

    End Sub

    Private Sub gueltigxF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '=====================================================================================================================================
        If MousePointer = 0 Then
            Exit Sub
        End If
        ' Resetting DialogResult keeps a pending Cancel from taking effect while the form is busy.
        DialogResult = DialogResult.None
        e.Cancel = True
        Exit Sub
    End Sub

    Private Sub lvGUX_ClickX() Handles lvGUX.ClickX
        '=========================================
        Dim lCount As Integer
        lCount = lvGUX.SelectCount
        ' Delete needs both the change right and at least one selected row.
        cmdDel.Enabled = UpdateOk And lCount > 0
    End Sub

    Private Sub lvGUX_ColumnClickX(ByRef SortOk As Boolean) Handles lvGUX.ColumnClickX
        '===========================================================================
        BeepZ()
        SortOk = False
    End Sub

End Class
