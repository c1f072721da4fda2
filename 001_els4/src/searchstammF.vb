Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Search dialog. The cb1 selector picks which column the text in txt1(0) is matched against.
''' SearchStamm builds a SQL where clause and fills lstFound. The caller reads the outcome from
''' DialogResult and Tag. SearchFilter adds an extra condition for one showing and is emptied when
''' the form closes.
''' </summary>
Friend Class searchstammF
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' One-shot timer that calls Unload shortly after a user-initiated close; only StartUnloadTimer
    ''' arms it.
    ''' </summary>
    Private WithEvents UnloadTimer As New Windows.Forms.Timer

    ''' <summary>
    ''' UnloadMode is switched to ulUnload so the FormClosing raised by the later Unload does not
    ''' start the timer a second time.
    ''' </summary>
    Private Sub StartUnloadTimer()
        UnloadTimer.Interval = 40
        UnloadTimer.Enabled = True
        UnloadMode = UnloadModeEnum.ulUnload
    End Sub
    '
    Public Overloads Sub Unload()
        UnloadMode = UnloadModeEnum.ulUnload
        Close()
    End Sub
    ''' <summary>
    ''' Close reason read in FormClosing, where only ulUser starts the timer. Load sets ulLoading,
    ''' Shown resets it to ulUser, and the OK and Esc buttons set ulOk or ulCancel.
    ''' </summary>
    Dim UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    '
    '********************************************************************
    'MousePointer-Property der Form emulieren
    '********************************************************************
    Dim FormMousePtr As Integer
    ''' <summary>
    ''' Maps integer codes onto the form cursor: 0 gives the default cursor, 11 the wait cursor, 13
    ''' the app-starting cursor. Any other value is stored first and then raises runtime error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0
                    Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err().Raise(5)
            End Select
        End Set
    End Property
    Dim AddToWhere As String = ""
    ''' <summary>
    ''' Raw SQL text appended to the generated where clause with " and ", inserted exactly as given.
    ''' </summary>
    Public Property SearchFilter() As String
        Get
            Return AddToWhere
        End Get
        Set(ByVal value As String)
            AddToWhere = value
        End Set
    End Property
    Dim AddToWhereInfo As String = ""
    ''' <summary>
    ''' Used only in the caption built on Shown, never in the query.
    ''' </summary>
    Public Property SearchFilterInfo() As String
        Get
            Return AddToWhereInfo
        End Get
        Set(ByVal value As String)
            AddToWhereInfo = value
        End Set
    End Property
    ''' <summary>
    ''' Item data and index of the selection saved in Shown before the search is rerun, so
    ''' SearchStamm can reselect the same entry; cmdOk resets both to 0 after every search.
    ''' </summary>
    Private LastItemData As Integer
    Private LastListIndex As Integer
    '
    Sub ClearFoundList()
        If lstFound.Items.Count > 0 Then
            lstFound.Items.Clear()
            lstFound_ClickX()
            frmFound.Text = ""
            cmdSetAll.Enabled = False
        End If
    End Sub
    '
    Private Function SearchStamm(ByVal s As String, ByVal lst As skctrl4.ctrl_lst) As Boolean
        Dim lis As Integer
        Dim LastItemDataFound As Boolean
        Dim erz As Boolean
        Dim RowRead As Integer
        Dim EndOfFile As Boolean
        Dim lit As Integer, FIDX As Integer
        Dim rfld As Integer
        Dim Sta As String, lis1 As Integer
        Dim FroTo(,) As String, SwTask As String
        Dim MaxFld As Integer
        Dim StammTyp As String
        Dim Feld_Select As String
        Dim StammTyp_Select As String
        Dim FldNr As Integer
        Dim GetFields As String
        Dim StamAdd As String
        Dim SortCol As String = ""
        Dim WhereCondition As String
        Dim TableGetFrom As String
        Dim SearchEx As String, WEln As Boolean

        frmFound.Text = ""
        lst.Items.Clear()
        lstFound_ClickX()
        cmdSetAll.Enabled = False
        SearchStamm = False
        '
        pause(100)
        ' lit is reused further down as the index to select after the search.
        lit = CInt(cb1.ListIndex)
        If lit <> -1 Then 'Suchtext vorhanden
            ' An empty search text becomes "%" so the like branches match every row;
            ' IsNumeric("%") is False, so the numeric branches fall through to like as well.
            If s = "" Then s = "%"
            TableGetFrom = "quadalin.Stamms"
            ' MaxFld sizes the rows of FroTo and is passed to ReadXRowsXFields; if erz comes back
            ' True, no search runs.
            MaxFld = clsTrspndr.Get_StammTypCount("", erz)
            '
            If Not erz Then
                Select Case lit
                    ' Indexes 0 to 3 are the four fixed entries added first in Load, and they
                    ' search every type in Stamm1.StammtypenSelect.
                    Case 0, 1, 2, 3
                        FldNr = 5
                        GetFields = "StammNr,StammTyp,Name,Vorname,KartenNr"
                        StammTyp = "stammtyp in (" + Stamm1.StammtypenSelect + ")"
                        WhereCondition = "where " + StammTyp
                        '
                        If lit = 0 Then
                            WhereCondition = WhereCondition + " and upper(name) like "
                            WhereCondition = WhereCondition + SQLAppendWildCard(UCase(s))
                            SortCol = "order by name,vorname"
                        ElseIf lit = 1 Then
                            ' Rows with an empty first name are excluded from the first-name
                            ' search.
                            WhereCondition = WhereCondition + " and not (vorname='') " & _
                                  "and upper(vorname) like "
                            WhereCondition = WhereCondition + SQLAppendWildCard(UCase(s))
                            SortCol = "order by vorname,name"
                        ElseIf lit = 2 Then
                            ' Numeric text is compared by plain equality with no sort column;
                            ' other text is matched by wildcard and sorted by StammNr.
                            If IsNumeric(s) Then
                                WhereCondition = WhereCondition + " and StammNr=" + s
                            Else
                                WhereCondition = WhereCondition + " and StammNr like "
                                WhereCondition = WhereCondition + SQLAppendWildCard(s)
                                SortCol = "order by StammNr"
                            End If
                        Else
                            'Suche in KartenNr:
                            If IsNumeric(s) Then
                                ' Numeric card text is still compared as a quoted value through
                                ' AddHk.
                                WhereCondition = WhereCondition + " and KartenNr=" + AddHk(s)
                            Else
                                WhereCondition = WhereCondition + " and upper(KartenNr) like "
                                WhereCondition = WhereCondition + SQLAppendWildCard(UCase(s))
                                ' Sorting by length first puts shorter card numbers ahead, so "9"
                                ' comes before "10". The length function name differs per
                                ' database.
                                If USE_MSSQL Then
                                    SortCol = "order by len(KartenNr),KartenNr"
                                ElseIf USE_FBSQL Then
                                    SortCol = "order by strlen(KartenNr),KartenNr"
                                Else
                                    SortCol = "order by length(KartenNr),KartenNr"
                                End If
                            End If
                        End If
                    ' These entries carry the item data set in Load. For example, iA=2 and iC=3
                    ' store 203; str0 to four digits gives "0203", so the type is '02' and the
                    ' field is Feld3.
                    Case Else '(4, 5, 6, 7, 8)
                        FldNr = 6
                        Sta = str0(GetItemData(cb1, lit), 4)
                        StammTyp_Select = "'" + Microsoft.VisualBasic.Left(Sta, 2) + "'"
                        Feld_Select = "Feld" + CStr(Val(Microsoft.VisualBasic.Right(Sta, 2)))
                        GetFields = "StammNr,StammTyp,Name,Vorname,KartenNr," + Feld_Select
                        SortCol = "order by " + Feld_Select + ",Name,Vorname"
                        'Suche in Infofeldern: erst nach StammTyp limitieren
                        WhereCondition = "where StammTyp in (" + StammTyp_Select + ")"
                        ' Numeric text is matched by equality on the info field. Otherwise only
                        ' non-empty values are matched by upper-case wildcard, with using2S
                        ' putting the field name in place of both # marks.
                        If IsNumeric(s) Then 'Lokuspeziell suchen
                            WhereCondition = WhereCondition + " and " + Feld_Select + "=" + AddHk(s)
                        Else
                            WhereCondition = WhereCondition + using2S(" and not (#='') and upper(#) like ", Feld_Select, Feld_Select)
                            WhereCondition = WhereCondition + SQLAppendWildCard(UCase(s))
                        End If
                End Select
                'Query erweitern:
                If (IsZeitausw) Then
                    WhereCondition = WhereCondition + " and ZE_Buchung_Ok=1"
                End If
                If AddToWhere <> "" Then
                    WhereCondition = WhereCondition + " and " + AddToWhere
                End If
                '
                ReDim FroTo(MaxI(MaxFld, 1), FldNr)
                CheckMandant = True
                If Not ReadXRowsXFields(TableGetFrom, GetFields, WhereCondition, SortCol, FldNr, MaxFld, FroTo, 100, RowRead, EndOfFile, 0, 0) Then
                    Erase FroTo
                Else
                    For lis = 1 To RowRead
                        ' Columns are 1 number, 2 type, 3 name, 4 first name, 5 card number, and 6
                        ' the info field.
                        rfld = valI(FroTo(lis, 1))
                        ' The display text puts the searched column first.
                        Select Case cb1.ListIndex
                            Case 0
                                Sta = NameVorname(FroTo(lis, 3), FroTo(lis, 4)) + " - " + KartenName(rfld, FroTo(lis, 5), "")
                            Case 1
                                Sta = (FroTo(lis, 4) + " " + FroTo(lis, 3) + " - " + KartenName(rfld, FroTo(lis, 5), ""))
                            Case 2
                                Sta = FroTo(lis, 1) + " - " + NameVorname(FroTo(lis, 3), FroTo(lis, 4))
                                If FroTo(lis, 5) <> "" Then
                                    Sta = Sta + " - [" + karte + ": " + FroTo(lis, 5) + "]"
                                End If
                            Case 3
                                Sta = FroTo(lis, 5) + " - " + NameVorname(FroTo(lis, 3), FroTo(lis, 4)) + " - " + "[" + LG(359) + ": " + FroTo(lis, 1) + "]"
                            Case Else
                                Sta = FroTo(lis, 6) + " - " + NameVorname(FroTo(lis, 3), FroTo(lis, 4)) + " - " + KartenName(rfld, FroTo(lis, 5), "")
                        End Select
                        lis1 = lst.Items.Add(Sta)
                        ' Item data is the number padded to six digits followed by the type padded
                        ' to two. For example, number 123 with type 2 gives "00012302", which is
                        ' 12302. This value is compared with LastItemData to find the previous
                        ' pick.
                        SetItemData(lst, lis1, valI(str0S(FroTo(lis, 1), 6) + str0S(FroTo(lis, 2), 2)))
                        If Not LastItemDataFound Then
                            If GetItemData(lst, lis1) = LastItemData Then
                                lit = lis1
                                LastItemDataFound = True
                            End If
                        End If
                    Next
                    If lst.Items.Count > 0 Then
                        ' A single hit is selected at once. With several hits, lit (the remembered
                        ' item, or the old index clamped to the last row) becomes current, the
                        ' list is scrolled so it sits about five rows down, and it is then
                        ' unselected, so OK searches again until the user picks.
                        If lst.Items.Count = 1 Then
                            lst.SelectedIndex = 0
                            lst.SetSelected(0, True)
                        Else
                            If Not LastItemDataFound Then lit = MinI(LastListIndex, lst.Items.Count - 1)
                            lst.SelectedIndex = lit
                            lst.TopIndex = MaxI(lit - 5, 0)
                            lst.SetSelected(lst.SelectedIndex, False)
                            cmdSetAll.Enabled = True
                        End If
                    End If
                    Erase FroTo

                    ' The search text is highlighted so typing replaces it.
                    txt1(0).SelectionStart = 0
                    txt1(0).SelectionLength = Len(txt1(0).Text)
                    SearchStamm = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Changing the search column discards results that no longer fit it.
    ''' </summary>
    Private Sub cb1_ClickX() Handles cb1.ClickX
        ClearFoundList()
    End Sub
    ''' <summary>
    ''' Setting DialogResult closes the dialog, and Tag reports "cancel" to the caller.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        UnloadMode = UnloadModeEnum.ulCancel    'set here because no unloadtimer is needed
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' Has two roles: with any selection it ends the dialog with OK; otherwise it runs the search
    ''' on the text passed through CheckSql and writes that cleaned text back into the box.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim querytext As String
        If lstFound.SelectedItems.Count > 0 Then
            Me.Tag = "ok"
            UnloadMode = UnloadModeEnum.ulOk    'set here because no unloadtimer is needed
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Exit Sub
        End If
        '
        MousePointer = 11
        xSetFocus(txt1(0), False)
        ' Both buttons stay disabled during the query, so neither can fire again mid-search.
        cmdOk.Enabled = False
        cmdEsc.Enabled = False
        querytext = CheckSql(txt1(0).Text, True)
        txt1(0).Text = querytext
        If SearchStamm(querytext, lstFound) Then
            frmFound.Text = using1I(LG(579), lstFound.Items.Count) 'Stamm gefunden
        Else
            BeepZ()
        End If
        cmdEsc.Enabled = True
        cmdOk.Enabled = True
        MousePointer = 0
        ' The remembered selection applies only to the first search after Shown.
        LastItemData = 0
        LastListIndex = 0
    End Sub
    ''' <summary>
    ''' SetOrClear silences lstFound_ClickX during the loop and the list is hidden while items are
    ''' selected one by one; the OK caption is then updated once at the end.
    ''' </summary>
    Private Sub cmdSetAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSetAll.Click
        Dim i As Integer
        Dim lst As skctrl4.ctrl_lst
        SetOrClear = True
        lst = lstFound
        lst.Visible = False
        For i = 0 To lst.Items.Count - 1
            If Not lst.GetSelected(i) Then lst.SetSelected(i, True)
        Next i
        lst.Visible = True
        lst = Nothing
        '
        SetOrClear = False
        lstFound_ClickX()
        xSetFocus(cmdOk, False)
    End Sub
    Private Sub searchstammF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys

        ' Only an unmodified F1 opens help.
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then
            Exit Sub
        End If

        KeyCode = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                els4F.ShowHelpContextID(5610)
            Case Else
        End Select
    End Sub
    Private IsZeitausw As Boolean
    Private SetOrClear As Boolean
    Private SingleSelectOnly As Boolean
    ''' <summary>
    ''' Runs on every showing. Tag carries the caller's mode in and the result out. When the
    ''' Zeitausw mode differs from the last showing, old results are cleared; otherwise they are
    ''' kept between showings.
    ''' </summary>
    Private Sub searchstammF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        Me.Text = ELS4_INFO + Format2(LG(580), AddToWhereInfo)
        IsZeitausw = CStr(Me.Tag) = "Key_Zeitausw"
        If IsZeitausw Then
            Text = Text & " (" & LG(69) & ")"
            If Not WasIsZeitausw Then ClearFoundList()
            WasIsZeitausw = True
        Else
            If WasIsZeitausw Then ClearFoundList()
            WasIsZeitausw = False
        End If
        Refresh()
        '
        If CStr(Me.Tag) = "ok" Then
            With lstFound
                If .Items.Count > 0 Then
                    If .SelectedItems.Count > 0 Then
                        LastListIndex = .SelectedIndex
                        LastItemData = GetItemData(lstFound, lstFound.SelectedIndex)
                        lstFound.SetSelected(lstFound.SelectedIndex, False) 'remove selection of first item
                        ' In multi-select mode, with several items selected the count stays above
                        ' zero, so no new search runs.
                        If .SelectedItems.Count = 0 Then cmdOk_Click(cmdOk, New System.EventArgs()) ' will be set by cmdOk if something from List is selected
                        xSetFocus(lstFound, False)
                        Me.Tag = "cancel"
                        Exit Sub
                    End If
                End If
            End With
        End If
        ' Reached on a normal showing: "singleselect" allows one pick, and any other Tag allows
        ' extended multi-select together with Select all.
        SingleSelectOnly = (CStr(Me.Tag) = "singleselect")
        If SingleSelectOnly Then
            lstFound.SelectionMode = SelectionMode.One
        Else
            lstFound.SelectionMode = SelectionMode.MultiExtended
        End If
        cmdSetAll.Visible = Not SingleSelectOnly
        ' Tag defaults to "cancel" so any close other than OK reports cancel.
        Me.Tag = "cancel"
        xSetFocus(txt1(0), False) 'cursor in suchfeld
        UnloadMode = UnloadModeEnum.ulUser  ' bei ungültigen Eingaben nicht unloaden
    End Sub
    Private Sub searchstammF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The flag is cleared in Disposed, so this setup runs once per form instance.
        If searchstammF_loaded Then Exit Sub
        searchstammF_loaded = True
        UnloadMode = UnloadModeEnum.ulLoading
        CenterToParent()
        Dim idx As Integer
        idx = Stamm1.Select_Trsp_Icon("", False)
        '
        pic.Image = els4F.imgLargeIcons.Images(idx)

        frmSearch.Text = ""
        frmFound.Text = ""
        '
        lbl1(0).Text = LG(581)
        lbl1(1).Text = LG(582)

        txt1(0).Text = ""

        cmdSetAll.Text = LG(8)
        cmdOk.Text = LG(583)
        cmdEsc.Text = LG(10)
        '
        Dim iA As Integer, iB As Integer, idNr As Integer, iC As Integer
        ' These four fixed entries are the indexes 0 to 3 handled in SearchStamm; each following
        ' entry stores item data iA*100+iC, which SearchStamm decodes into type and field.
        cb1.Items.Add(LG(508))
        cb1.Items.Add(LG(509))
        cb1.Items.Add(LG(522))
        cb1.Items.Add(karte)
        With els4F
            For iA = 0 To 4
                If .mStamm_Typen(iA).Checked Then
                    If .mStamm_Typen(iA).Enabled Then
                        For iC = 1 To 3
                            ' When StammtypenSelectX exceeds 1, each entry is prefixed with
                            ' xFeld(iA, 4).
                            If StammtypenSelectX > 1 Then
                                idNr = cb1.Items.Add(xFeld(iA, 4) + " : " + xFeld(iA, iC))
                            Else
                                idNr = cb1.Items.Add(xFeld(iA, iC))
                            End If
                            SetItemData(cb1, idNr, valI(str0(iA, 2) + str0(iC, 2)))
                        Next
                    End If
                End If
            Next
        End With
        ' Name search is the default column.
        cb1.ListIndex = 0
    End Sub 'Form_Load
    Private Sub searchstammF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The close itself is never cancelled; only the filter is cleared, so each showing must
        ' set it again, and a user close (ulUser) schedules Unload through the timer.
        Dim Cancel As Boolean = eventArgs.Cancel
        AddToWhere = ""
        AddToWhereInfo = ""
        If UnloadMode = UnloadModeEnum.ulUser Then
            StartUnloadTimer()
        End If

        eventArgs.Cancel = Cancel
    End Sub
    Private Sub searchstammF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
        searchstammF_loaded = False
    End Sub
    Private Sub lstFound_ClickX() Handles lstFound.ClickX
        ' The OK caption shows whether pressing it will confirm or search; it stays unchanged
        ' while SetOrClear is set during bulk selection changes.
        If SetOrClear Then Exit Sub
        If lstFound.SelectedItems.Count > 0 Then
            If SingleSelectOnly Then
                cmdOk.Text = LG(9)
            Else
                cmdOk.Text = LG(584)
            End If
        Else
            cmdOk.Text = LG(583)
        End If
    End Sub
    ''' <summary>
    ''' A double click always leaves at least one item selected, so cmdOk_Click ends the dialog with
    ''' OK.
    ''' </summary>
    Private Sub lstFound_DblClick() Handles lstFound.DblClick
        cmdOk_Click(cmdOk, New System.EventArgs())
    End Sub
    Private WasIsZeitausw As Boolean
    Private Sub txt1_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txt1.KeyDown
        ' KeyDown fires before the key changes the text, so c holds the previous contents. On an
        ' unmodified key, existing selections are dropped so OK will search again. inUse blocks
        ' re-entry while the list is being changed.
        Dim Index As Short = txt1.GetIndex(eventSender)
        '
        Dim c As String
        Dim lis As Integer
        Static inUse As Boolean
        If inUse Or Index <> 0 Then Exit Sub
        '
        If eventArgs.KeyCode = System.Windows.Forms.Keys.Menu And eventArgs.Alt Then
            ' Alt on its own moves focus on by sending Tab.
            System.Windows.Forms.SendKeys.Send(vbTab)
            Exit Sub
        End If
        If eventArgs.Alt Then Exit Sub
        inUse = True
        c = txt1(0).Text
        '
        If c = "" Then
            ClearFoundList()
        Else
            If lstFound.SelectedItems.Count > 0 Then
                SetOrClear = True
                For lis = 0 To lstFound.ListCount - 1
                    If lstFound.GetSelected(lis) Then
                        lstFound.SetSelected(lis, False)
                        ' Stops as soon as no selected items remain.
                        If lstFound.SelectedItems.Count = 0 Then Exit For
                    End If
                Next lis
                SetOrClear = False
                lstFound_ClickX()
            End If
        End If
        inUse = False
    End Sub

    Private Sub UnloadTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UnloadTimer.Tick
        ' The timer is disabled first so Unload runs only once.
        UnloadTimer.Enabled = False
        Me.Unload()
    End Sub
End Class
