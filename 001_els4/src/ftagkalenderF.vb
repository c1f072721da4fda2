' Edits one holiday calendar in quadalin.FTagKalender, its dated holiday rows in
' quadalin.Feiertage and its vacation ranges in quadalin.Ferientage, in a form that switches
' between a holiday list and a vacation list. Load sets up the columns and the user's rights, and
' Shown fills both lists through LoadFeiertage and LoadFerien. The holiday list is the working
' copy: UpdateFTagKalender packs its rows into the calendar's fixed-width slot strings, then
' WriteFeiertage turns its year columns into Feiertage rows. ar holds the calendar row as last
' read or saved for change checks, Me.Tag selects insert or update mode, and a nonzero
' MousePointer marks the form busy.
Option Explicit On
Friend Class ftagkalenderF
    '-----------------------------------------------------------------------------------------------------
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Number of columns read from the calendar row with "*" and the upper bound of ar; index 13 is
    ''' the last value the insert in UpdateFTagKalender writes.
    ''' </summary>
    Private Const MAX_TABLE_FIELDS As Integer = 13
    Private Const MAX_EDIT As Short = 1
    ''' <summary>
    ''' Used twice: as the width of one description slot inside a FeiertageDesc string, and as the
    ''' cap on how many slots UpdateFTagKalender packs, so 4 fields of 10 slots give at most 40
    ''' rows.
    ''' </summary>
    Private Const FTAGLEN As Integer = 40
    ''' <summary>
    ''' Width of one FeiertageDesc field: 10 slots of 40 characters, 400 in all.
    ''' </summary>
    Private Const FTAGLEN10 As Integer = FTAGLEN * 10

    ''' <summary>
    ''' List item names start with "kbFTag_" (7 characters), so character 8 is the kind digit read
    ''' everywhere with Mid(Name, 8, 1): 0 for a fixed day-month row, 1 to 6 for rows whose dates
    ''' come from BeweglicheFeiertage. Fixed rows append their day and month to this prefix, giving
    ''' "kbFTag_0_" plus four digits.
    ''' </summary>
    Private Const kbF0_None As String = "kbFTag_0_"
    Private Const kbF1_KarFre As String = "kbFTag_1"
    Private Const kbF2_OstMon As String = "kbFTag_2"
    Private Const kbF3_ChrHim As String = "kbFTag_3"
    Private Const kbF4_PfiMon As String = "kbFTag_4"
    Private Const kbF5_FroLei As String = "kbFTag_5"
    Private Const kbF6_BetTag As String = "kbFTag_6"

    ''' <summary>
    ''' Calendar row, used from index 1, in the order of the insert values in UpdateFTagKalender: 1
    ''' number, 2 description, 3 to 6 the four description fields, 7 a checked flag per slot, 8 four
    ''' day-month digits per slot, 9 the kind digit per slot, 10 a repeat-yearly flag per slot, 11
    ''' and 12 last change time and user.
    ''' </summary>
    Private ar() As String
    Private ftklTable As String
    ''' <summary>
    ''' Tells FormClosing whether a close is a user action it may veto; Load, Shown, cmdEsc and
    ''' Unload set other values so their closes pass.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private FormHelpContextID As Integer
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Set by the caller through UsedFTagKalenderNr for update mode; -1 in insert mode until
    ''' UpdateFTagKalender assigns the first free number. All Feiertage and Ferientage queries
    ''' filter by it.
    ''' </summary>
    Private FTagKalenderNr As Integer
    ''' <summary>
    ''' Filled from bits of USER1.ZUGRIFFSRECHT(4) in Load; cmdWrite, and with it WriteFeiertage on
    ''' the OK path, needs both InsertOk and DeleteOk.
    ''' </summary>
    Private InsertOk As Boolean
    Private DeleteOk As Boolean
    ''' <summary>
    ''' True while the vacation list is shown; cmdNew and cmdDelete use it to choose the vacation or
    ''' the holiday variant.
    ''' </summary>
    Private UseFerien As Boolean
    ''' <summary>
    ''' Set while a label in lvFTag is being edited, so cmdEsc ends the edit instead of closing the
    ''' form.
    ''' </summary>
    Private LabelEditActive As Boolean
    ''' <summary>
    ''' Guards Load against running twice; Disposed clears it, and Unload does nothing while it is
    ''' False.
    ''' </summary>
    Private FormLoaded As Boolean
    '---------------------------------------------------------------------------
    Sub Unload()
        ' Returns the form to an empty state before closing: lists and columns are cleared,
        ' cbSelect is reset under the "Key_nothing" tag so cbSelect_ClickX ignores the index
        ' change, and UnloadMode becomes ulUnload so FormClosing lets the close through even while
        ' busy.
        If Not FormLoaded Then Return
    '---------------------------------------------------------------------------
        ar = Nothing
        lvFTag.Items.Clear()
        lvFTag.Columns.Clear()
        lvFerien.Items.Clear()
        lvFerien.Columns.Clear()
        cbSelect.Tag = "Key_nothing"
        cbSelect.SelectedIndex = -1
        UseFerien = False
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub
    ' '------------------------------------------------------------------------------------------
    Property HelpContextID() As Integer
    ' '------------------------------------------------------------------------------------------
        Get
            ' Read by the F1 handler; cbSelect_ClickX switches it between the contexts of the two
            ' lists.
            Return FormHelpContextID
        End Get
    ' '------------------------------------------------------------------------------------------
        Set(ByVal Value As Integer)
            FormHelpContextID = Value
        End Set
    ' '------------------------------------------------------------------------------------------
    End Property
    ' '------------------------------------------------------------------------------------------
    Private Property MousePointer() As Integer
    ' '------------------------------------------------------------------------------------------
        Get
            Return FormMousePtr
        End Get
    ' '------------------------------------------------------------------------------------------
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            ' Only three codes are accepted: 0 default (idle), 11 wait (busy) and 13 app-starting;
            ' any other value raises error 5. Handlers treat any nonzero value as busy and return
            ' early, so each path that sets 11 resets it to 0.
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
    ' '------------------------------------------------------------------------------------------
    WriteOnly Property UsedFTagKalenderNr() As Integer
    ' '------------------------------------------------------------------------------------------

        Set(ByVal value As Integer)
            ' Needed before the form is shown in update mode, since LoadFeiertage reads the
            ' calendar row with this number.
            FTagKalenderNr = value
        End Set
    ' '------------------------------------------------------------------------------------------

    End Property
    ' '------------------------------------------------------------------------------------------
    Private Function LoadFerien(Optional ByVal vonbisX As String = "") As Boolean
        ' '------------------------------------------------------------------------------------------

        Dim Fehler As Integer
        Dim ErrText As String
        Dim AddOk As Boolean
        Dim DatumVonDD As String
        Dim DatumBisDD As String
        Dim TagVonDD As String
        Dim TagBisDD As String
        Dim TimeX As String
        Dim lvItem As System.Windows.Forms.ListViewItem
        Dim LineCount As Integer
        Dim UseTotalCount As Integer
        Dim Daten(,) As String
        Dim RowsFetched As Integer
        Dim UseFieldCount As Integer
        Dim UseSelect As String
        Dim UseTable As String
        Dim UseOrder As String
        Dim UseFields As String

        ' Fills lvFerien from quadalin.Ferientage for this calendar, ordered by start date, and
        ' returns False on a database failure. vonbisX, given as "start - end" in display form,
        ' names the range to focus; InsertFerien uses it to select the range just added, otherwise
        ' the first row gets focus.
        On Error GoTo LoadFerien_Error

        If lvFerien.Count > 0 Then lvFerien.Items.Clear()
        UseSelect = "where FTagKalenderNr=" & CStr(FTagKalenderNr)

        UseTable = "quadalin.Ferientage"
        UseFields = "FerienNr,Beschreibung,DatumVon,DatumBis"
        UseOrder = "order by DatumVon"

        ' The flag filled by Get_Count is treated as a database error here: on True the list stays
        ' empty and False is returned.
        UseTotalCount = Get_Count(UseTable, UseSelect, 1, AddOk)
        If AddOk Then Return False
        UseFieldCount = 4

        ' Rows and fields are used from 1, so index 0 of both dimensions stays unused; the bound
        ' is the counted total, and RowsFetched tells how many rows were actually filled.
        ReDim Daten(UseTotalCount, UseFieldCount)
        If Not ReadXRowsXFields(UseTable, UseFields, UseSelect, UseOrder, UseFieldCount, UseTotalCount, Daten, 100, RowsFetched, False, 0, 0) Then
            Daten = Nothing
            Return False
        End If

        For LineCount = 1 To RowsFetched
            ' Field 3 is DatumVon and field 4 DatumBis, following the order of UseFields.
            DatumBisDD = DateDbToGr(Daten(LineCount, 4))
            DatumVonDD = DateDbToGr(Daten(LineCount, 3))
            ' Weekday with vbMonday returns 1 for Monday up to 7 for Sunday, so subtracting 1
            ' gives a 0-based index into wTag.
            TagBisDD = wTag(Weekday(CDate(Daten(LineCount, 4)), vbMonday) - 1)
            TagVonDD = wTag(Weekday(CDate(Daten(LineCount, 3)), vbMonday) - 1)

            ' DatumVonDD now holds "start - end"; this is the value matched against vonbisX below,
            ' and DeleteFerien reads the first 23 characters of the item text as this range.
            DatumVonDD = DatumVonDD & " - " & DatumBisDD
            TimeX = DatumVonDD & "  (" & TagVonDD & " - " & TagBisDD & ")"

            ' The item key is "FNNR-" plus the vacation number padded by str0S to 3; DeleteFerien
            ' reads the number back from character 6, right after the 5-character prefix.
            UseSelect = "FNNR-" & str0S(Daten(LineCount, 1), 3)

            lvItem = lvFerien.Items.Add(UseSelect, TimeX, -1)

            lvItem.SubItems.Add(Daten(LineCount, 2))
            If DatumVonDD = vonbisX Then xSetFocused(lvItem, True)

        Next
        Daten = Nothing
        ' If no row took focus through vonbisX, the first row is focused; lvFerienItemClick then
        ' sets New and Delete for the selection.
        If lvFerien.Count > 0 Then
            If lvFerien.SelectCount = 0 Then
                xSetFocused(lvFerien.Items(0), True)
            End If
            lvFerienItemClick()
        End If
        LoadFerien = True
LoadFerien_Exit:
        Exit Function
LoadFerien_Error:

        ' Errors are reported and the function leaves through the exit label with its default
        ' False.
        Fehler = Err.Number
        ErrText = Err.Description
        MsgBoxDbg("LoadFerien()" & vbNewLine & using1I(LG(772), Fehler) & vbNewLine & ErrText, MsgBoxStyle.Exclamation, "")
        Resume LoadFerien_Exit

    End Function

    ' '------------------------------------------------------------------------------------------
    Private Function OEM_BUT_ACM_PRO_DeviceExists(ByRef DbError As Boolean) As Boolean
        ' '------------------------------------------------------------------------------------------
        Dim UseTotalCount As Integer
        Dim UseSelect As String
        Dim dType As String

        ' Returns True without a query when any of the four version flags is set; otherwise True
        ' only when quadalin.Devices has at least one row with one of the listed type codes.
        ' DbError is passed through to Get_Count so Shown can treat a failed count as a load
        ' failure.
        If OEM_VERSION Or BUT_VERSION Or ACM_VERSION Or PRO_VERSION Then Return True

        dType = "'15','16','32','34','36','3C','3E','3F'"
        dType = AddByComma1(dType, "'20','21','22'")
        dType = AddByComma1(dType, "'40','41','42','49','4B','4D','4F'")

        UseSelect = using1S("where DeviceTyp in (#)", dType)
        UseTotalCount = Get_Count("quadalin.Devices", UseSelect, 0, DbError)
        If UseTotalCount > 0 Then Return True
        Return False

    End Function
    ' '------------------------------------------------------------------------------------------
    Private Function LoadFeiertage(ByVal ItemToSelect As System.Windows.Forms.ListViewItem) As Boolean
        ' '------------------------------------------------------------------------------------------

        Dim TableFieldCount As Integer
        Dim CurrYearInteger As Integer
        Dim ErrorText As String
        Dim Fehler As Integer
        Dim TimeX As String
        Dim lvItem As System.Windows.Forms.ListViewItem
        Dim lvItemToSelect As System.Windows.Forms.ListViewItem = Nothing
        Dim i As Integer
        Dim iYear As String
        Dim iExYear As String
        Dim iLVKey As String
        Dim iDesc As String
        Dim iTag As String
        Dim iMonth As String
        Dim iTest As String
        Dim iXX As Integer
        Dim iYY As Integer
        Dim iStr As String
        Dim DbError As Boolean
        Dim Desc14D As String = ""
        Dim Desc39D As String = ""
        Dim Dat39D As String = ""
        Dim Desc40D As String = ""
        Dim Desc49D As String = ""
        Dim LineCount As Integer
        Dim UseTotalCount As Integer
        Dim UseFieldCount As Integer
        Dim Daten(,) As String
        Dim UseFields As String
        Dim UseSelect As String
        Dim UseOrder As String
        Dim Success As Boolean
        Dim RowsFetched As Integer
        Dim CountZ As Integer

        ' Rebuilds lvFTag from the calendar row and, in update mode, from quadalin.Feiertage, then
        ' sorts by date and focuses ItemToSelect (matched by text) or the first row. Columns 1 to
        ' 3 of each row hold DD.MM.YYYY dates for the current year and the next two, or 10 spaces
        ' where a year has no date. Returns False when the row cannot be read or a query fails.
        On Error GoTo LoadFeiertage_Error

        iExYear = ""
        iDesc = ""
        iTag = ""
        iMonth = ""
        iTest = ""

        ' Only a list with exactly the name and three year columns gets the temporary SortDate
        ' column 4, which carries a sortable date key and is removed again after sorting. The list
        ' is hidden and emptied while it is rebuilt.
        If lvFTag.Columns.Count = 4 Then
            lvFTag.Columns.Add("SortDate")
            lvFTag.Visible = False
            lvFTag.Items.Clear()
        End If

        ' Update mode reads the calendar row for FTagKalenderNr into ar; a missing row shows a
        ' message and the load fails.
        If CStr(Me.Tag) = "update" Then
            txtEdit(0).Text = CStr(FTagKalenderNr)

            TableFieldCount = MAX_TABLE_FIELDS
            LineCount = 1 : UseFieldCount = TableFieldCount
            ReDim Daten(LineCount, UseFieldCount)

            UseFields = "*"
            UseSelect = using1S("where FTagKalenderNr=#", txtEdit(0).Text)
            UseOrder = ""

            Success = ReadXRowsXFields(ftklTable, UseFields, UseSelect, UseOrder, UseFieldCount, LineCount, Daten, 100, RowsFetched, False, 0, 0)
            If Success = False Then
                Daten = Nothing
                Return False
            End If
            If RowsFetched = 0 Then
                MsgBox1(ftklTable & "." & using1S(LG(1195), txtEdit(0).Text), MsgBoxStyle.Exclamation, "")
                Daten = Nothing
                Return False
            End If

            ' ar receives fields 1 to 13 of the single fetched row.
            ReDim ar(MAX_TABLE_FIELDS)
            For iYY = 1 To MAX_TABLE_FIELDS
                ar(iYY) = Daten(1, iYY)
            Next
            Daten = Nothing

            lblLastChanged.Text = DateTimeDbToGr(ar(11)) & vbNewLine & ar(12)
            ' A right value of exactly 1 means view only: the name, the list and both save buttons
            ' are disabled and the read-only caption is shown.
            If USER1.ZUGRIFFSRECHT(4) = 1 Then
                txtEdit(1).Enabled = False
                txtEdit(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)

                lvFTag.Enabled = False
                lvFTag.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)

                cmdWrite.Enabled = False
                cmdOk.Enabled = False

                lblAction.Text = using2S(LG(1196), ar(1), ar(2))
            Else
                lblAction.Text = using2S(LG(1197), ar(1), ar(2))
            End If
        Else
            ' Insert mode starts from an unsaved row: number "--", empty strings and "0" for the
            ' last field; the empty ar(3) then selects the default list below.
            FTagKalenderNr = -1
            ReDim ar(MAX_TABLE_FIELDS)

            ar(1) = "--"
            ar(2) = ""
            ar(3) = ""
            ar(4) = ""
            ar(5) = ""
            ar(6) = ""
            ar(7) = ""
            ar(8) = ""
            ar(9) = ""
            ar(10) = ""
            ar(11) = ""
            ar(12) = ""
            ar(MAX_TABLE_FIELDS) = "0"

            lblAction.Text = LG(1194)
            lblLastChanged.Text = StringS(".", 25) & vbNewLine & StringS(".", 25)
            txtEdit(0).Text = ar(1)
        End If
        txtEdit(0).Text = ar(1)
        txtEdit(1).Text = ar(2)
        ' The Tag keeps the loaded name so txtEdit_KeyUp can tell whether the user changed it.
        txtEdit(1).Tag = txtEdit(1).Text

        ' DateString is MM-dd-yyyy, so characters 7 to 10 give the current year, the base year of
        ' the three date columns.
        TimeX = Mid(DateString, 7, 4)

        ' Without stored descriptions the 17 default rows of Init_Ftag_lv are used and the flag
        ' strings are reset to 40 dots, one per possible slot; New, Delete and Write stay off
        ' until the calendar has been saved.
        If CStr(Me.Tag) = "insert" Or ar(3) = "" Then
            ar(7) = StringS(".", FTAGLEN)
            ar(10) = StringS(".", FTAGLEN)
            Init_Ftag_lv()
            cmdNew.Enabled = False
            cmdDelete.Enabled = False
            cmdWrite.Enabled = False
            cmdOk.Enabled = (USER1.ZUGRIFFSRECHT(4) <> 1)  ' not for the view right alone (read-only above)
        Else
            ' Each character of ar(7) stands for one slot, so its length is the number of stored
            ' slots; CountZ runs through the four description fields of 10 slots each and stops
            ' after that many.
            LineCount = Len(ar(7))
            CountZ = 0

            For i = 1 To 4

                iStr = ar(i + 2)
                For iYY = 0 To 9
                    CountZ = CountZ + 1

                    If CountZ > LineCount Then
                        i = 4 : Exit For
                    End If
                    ' Slot example: CountZ 3 is i 1 and iYY 2, so the description is characters 81
                    ' to 120 of ar(3), the day characters 9-10 and the month 11-12 of ar(8).
                    ' CountZ 11 moves on to ar(4) from character 1.
                    iDesc = RTrim(Mid(iStr, iYY * FTAGLEN + 1, FTAGLEN))

                    lvItem = lvFTag.Items.Add(iDesc)
                    iTag = Mid(ar(8), (CountZ - 1) * 4 + 1, 2)
                    iMonth = Mid(ar(8), (CountZ - 1) * 4 + 3, 2)
                    ' Column 1 gets the stored day and month with the current year; column 4 gets
                    ' YYYYMMDD as the sort key.
                    lvFTag.xSubItems(lvItem.Index, 1) = iTag & "." & iMonth & "." & TimeX
                    lvFTag.xSubItems(lvItem.Index, 4) = TimeX & iMonth & iTag
                    If Mid(ar(7), CountZ, 1) = "1" Then lvItem.Checked = True
                    ' The kind digit from ar(9) picks the item name; fixed rows are named by day
                    ' and month, which later lets dated rows from the Feiertage table join an
                    ' existing row with the same day and month.
                    Select Case Mid(ar(9), CountZ, 1)
                        Case "1"
                            lvItem.Name = kbF1_KarFre
                        Case "2"
                            lvItem.Name = kbF2_OstMon
                        Case "3"
                            lvItem.Name = kbF3_ChrHim
                        Case "4"
                            lvItem.Name = kbF4_PfiMon
                        Case "5"
                            lvItem.Name = kbF5_FroLei
                        Case "6"
                            lvItem.Name = kbF6_BetTag
                        Case Else
                            lvItem.Name = kbF0_None & iTag & iMonth
                    End Select

                    If ItemToSelect IsNot Nothing Then
                        If lvItem.Text = ItemToSelect.Text Then
                            lvItemToSelect = lvItem
                        End If
                    End If
                Next
            Next
            ' For each of the three years, BeweglicheFeiertage returns that year's dates for kinds
            ' 1 to 6, which fill the column of that year. Fixed rows keep column 1 and, for years
            ' 2 and 3, get the same day and month with the new year only when their ar(10) flag is
            ' "1"; otherwise the column is blanked and the Tag set to "0". Every Tag starts as "1"
            ' in the first pass.
            CurrYearInteger = valI(TimeX)

            For i = 1 To 3
                BeweglicheFeiertage(CurrYearInteger, iExYear, Desc14D, Desc39D, Desc40D, Desc49D, Dat39D)

                For iYY = 0 To lvFTag.Count - 1
                    If i = 1 Then lvFTag.ListItems(iYY).Tag = "1"
                    Select Case Mid(lvFTag.Items(iYY).Name, 8, 1)
                        Case "1"
                            lvFTag.xSubItems(iYY, i) = iExYear
                        Case "2"
                            lvFTag.xSubItems(iYY, i) = Desc14D
                        Case "3"
                            lvFTag.xSubItems(iYY, i) = Desc39D
                        Case "4"
                            lvFTag.xSubItems(iYY, i) = Desc40D
                        Case "5"
                            lvFTag.xSubItems(iYY, i) = Desc49D
                        Case "6"
                            lvFTag.xSubItems(iYY, i) = Dat39D
                        Case Else
                            If i > 1 Then
                                ' ar(10) is indexed by list row here, which is the slot order
                                ' because the rows were just added in slot order.
                                If Mid(ar(10), iYY + 1, 1) = "1" Then
                                    lvFTag.xSubItems(iYY, i) = Mid(lvFTag.xSubItems(iYY, 1), 1, 6) & CStr(CurrYearInteger)
                                Else
                                    lvFTag.xSubItems(iYY, i) = Space(10)
                                    lvFTag.ListItems(iYY).Tag = "0"
                                End If
                            End If
                    End Select
                Next
                CurrYearInteger = CurrYearInteger + 1
            Next i
            ' A stored calendar: writing dated rows needs both the insert and the delete right.
            cmdWrite.Enabled = InsertOk And DeleteOk
        End If

        ' Adds holidays that exist only as dated rows: every valid date now shown is collected in
        ' database form, and Feiertage rows of this calendar outside that list are read and placed
        ' into the year column matching their year.
        If CStr(Me.Tag) = "update" Then
            iStr = ""
            For iYY = 0 To lvFTag.Count - 1
                For i = 1 To 3
                    If DateCheck(lvFTag.xSubItems(iYY, i), iTest) = True Then
                        If iStr = "" Then
                            iStr = "'" & Date10ToDb(iTest) & "'"
                        Else
                            iStr = iStr & ",'" & Date10ToDb(iTest) & "'"
                        End If
                    End If
                Next
            Next
            TableFieldCount = 3
            UseFields = "Beschreibung,Datum,FTagNextYearOk"
            UseSelect = "where FTagKalenderNr=" & CStr(FTagKalenderNr) & " and not Datum in (" & iStr & ")"
            UseTotalCount = Get_Count("quadalin.Feiertage", UseSelect, 1, DbError)
            If DbError Then
                Return False
            End If

            ReDim Daten(UseTotalCount, TableFieldCount)
            UseOrder = "order by Datum"
            Success = ReadXRowsXFields("quadalin.Feiertage", UseFields, UseSelect, UseOrder, TableFieldCount, UseTotalCount, Daten, 100, RowsFetched, False, 0, 0)
            If Success = False Then
                Daten = Nothing
                Return False
            End If

            CurrYearInteger = valI(TimeX)
            For iXX = 1 To RowsFetched
                ' The stored Datum is read by position as YYYY-MM-DD: year from characters 1-4,
                ' month 6-7, day 9-10. Rows outside the current year and the next two are ignored.
                iYear = Mid(Daten(iXX, 2), 1, 4)
                If iYear = CStr(CurrYearInteger) Or iYear = CStr(CurrYearInteger + 1) Or iYear = CStr(CurrYearInteger + 2) Then
                    iTag = Mid(Daten(iXX, 2), 9, 2)
                    iMonth = Mid(Daten(iXX, 2), 6, 2)

                    iLVKey = kbF0_None & iTag & iMonth
                    ' A row with the same day and month is reused, so one fixed day stored for
                    ' several years shares one line; otherwise a new fixed row is added with the
                    ' stored description.
                    If lvFTag.ItemExists(iLVKey) Then
                        lvItem = lvFTag.Items(iLVKey)
                    Else
                        lvItem = lvFTag.Items.Add(iLVKey, Daten(iXX, 1), -1)
                    End If
                    iYY = lvItem.Index

                    ' Only the column of the row's year gets the date; empty neighbouring columns
                    ' get 10 spaces, and the current-year case also blanks the two later columns.
                    If iYear = CStr(CurrYearInteger) Then
                        lvFTag.xSubItems(iYY, 1) = DateDbToGr(Daten(iXX, 2))
                        lvFTag.xSubItems(iYY, 2) = Space(10)
                        lvFTag.xSubItems(iYY, 3) = Space(10)

                    ElseIf iYear = CStr(CurrYearInteger + 1) Then
                        If Trim(lvFTag.xSubItems(iYY, 1)) = "" Then lvFTag.xSubItems(iYY, 1) = Space(10)
                        lvFTag.xSubItems(iYY, 2) = DateDbToGr(Daten(iXX, 2))
                        lvFTag.xSubItems(iYY, 3) = Space(10)

                    ElseIf iYear = CStr(CurrYearInteger + 2) Then
                        If Trim(lvFTag.xSubItems(iYY, 1)) = "" Then lvFTag.xSubItems(iYY, 1) = Space(10)
                        If Trim(lvFTag.xSubItems(iYY, 2)) = "" Then lvFTag.xSubItems(iYY, 2) = Space(10)

                        lvFTag.xSubItems(iYY, 3) = DateDbToGr(Daten(iXX, 2))
                    End If
                    lvFTag.xSubItems(iYY, 4) = TimeX & iMonth & iTag

                    ' FTagNextYearOk "1" fills all three years with the same day and month and
                    ' marks the row as repeating; rows taken from this table are always shown
                    ' checked.
                    If Daten(iXX, 3) = "1" Then
                        lvFTag.xSubItems(iYY, 1) = iTag & "." & iMonth & "." & CStr(CurrYearInteger)
                        lvFTag.xSubItems(iYY, 2) = iTag & "." & iMonth & "." & CStr(CurrYearInteger + 1)
                        lvFTag.xSubItems(iYY, 3) = iTag & "." & iMonth & "." & CStr(CurrYearInteger + 2)
                        lvItem.Tag = "1"
                    Else
                        lvItem.Tag = "0"
                    End If
                    lvItem.Checked = True
                End If
            Next iXX
        End If

        lvItem = Nothing
        ' Sorting on the YYYYMMDD key orders the rows by current-year date; removing the key
        ' column again means the next call sees 4 columns and adds it anew.
        lvFTag.SortKey = 4
        lvFTag.Sort()
        lvFTag.SortKey = -1 : lvFTag.Columns.RemoveAt(4)

        lvFTag.Visible = True
        If lvItemToSelect IsNot Nothing Then
            xSetFocused(lvItemToSelect, True)
            lvItemToSelect = Nothing
        End If

        ' Without a matched ItemToSelect the first row is focused; lvFTagItemClick then sets New
        ' and Delete for the selection.
        If lvFTag.SelectCount = 0 Then
            xSetFocused(lvFTag.Items(0), True)
        End If
        lvFTagItemClick()
        LoadFeiertage = True
LoadFeiertage_Exit:
        Exit Function

LoadFeiertage_Error:
        Fehler = Err.Number
        ErrorText = Err.Description
        MsgBoxDbg("LoadFeiertage()" & vbNewLine & using1I(LG(772), Fehler) & vbNewLine & ErrorText, MsgBoxStyle.Exclamation, "")
        Resume LoadFeiertage_Exit
    End Function
    ' '------------------------------------------------------------------------------------------
    Private Function InsertFeiertag() As Boolean
        ' '------------------------------------------------------------------------------------------
        Dim Fehler As Integer
        Dim ErrText As String
        Dim CurrYear As Integer
        Dim ThisYear As Integer
        Dim NxtYear As Boolean
        Dim Daten As String
        Dim Dat14M As String
        Dim Dat14T As String
        Dim lvKey As String
        Dim lvDesc As String
        Dim lvItem As System.Windows.Forms.ListViewItem = Nothing
        Dim lvItemIdx As Integer
        Dim lvDiagRes As System.Windows.Forms.DialogResult

        On Error GoTo InsertFeiertag_Error

        ' Resets the feiertag values to number -2, empty text and date, and this calendar's number
        ' before feiertagF is shown in insert mode.
        feiertag.FeiertagNr = -2 : feiertag.FeiertagDesc = "" : feiertag.FeiertagDatum = ""
        feiertag.FTagKalenderNr = FTagKalenderNr

        feiertagF.Tag = "insert"
        lvDiagRes = feiertagF.ShowDialog()
        DoEvents(False)

        If lvDiagRes <> System.Windows.Forms.DialogResult.OK Then
            Return False
        End If

        ' The dialog result comes back in control Tags: chkNextYear.Tag "1" for a yearly holiday,
        ' txtEdit(1).Tag the date, txtEdit(2).Tag the description.
        NxtYear = CStr(feiertagF.chkNextYear.Tag) = "1"
        ' The key takes characters 1-2 and 4-5 of the date, the day-then-month order LoadFeiertage
        ' uses for fixed row names when the date reads DD.MM.YYYY, so an existing row for that day
        ' and month is reused.
        Dat14M = Mid(CStr(feiertagF.txtEdit(1).Tag), 1, 2)
        Dat14T = Mid(CStr(feiertagF.txtEdit(1).Tag), 4, 2)
        lvKey = kbF0_None & Dat14M & Dat14T

        lvDesc = Dat14M & "." & Dat14T & "."

        CurrYear = valI(Mid(DateString, 7, 4))
        ' A yearly holiday fills all three year columns with the same day and month and gets Tag
        ' "1".
        If NxtYear Then
            If lvFTag.ItemExists(lvKey) Then
                lvItem = lvFTag.Items(lvKey)
            Else
                lvItem = lvFTag.Items.Add(lvKey, CStr(feiertagF.txtEdit(2).Tag), -1)
            End If

            lvItemIdx = lvItem.Index
            Daten = lvDesc & CStr(CurrYear)
            lvFTag.xSubItems(lvItemIdx, 1) = Daten
            Daten = lvDesc & CStr(CurrYear + 1)
            lvFTag.xSubItems(lvItemIdx, 2) = Daten
            Daten = lvDesc & CStr(CurrYear + 2)
            lvFTag.xSubItems(lvItemIdx, 3) = Daten
            lvItem.Tag = "1"
        Else
            ' A one-off holiday takes its year from character 7 on and fills only that year's
            ' column, padding empty neighbours with 10 spaces. A year outside the current one and
            ' the next two adds nothing: lvItem stays Nothing and the function returns True
            ' without saving.
            ThisYear = valI(Mid(CStr(feiertagF.txtEdit(1).Tag), 7))
            If ThisYear = CurrYear Or ThisYear = CurrYear + 1 Or ThisYear = CurrYear + 2 Then
                If lvFTag.ItemExists(lvKey) Then
                    lvItem = lvFTag.Items(lvKey)
                Else
                    lvItem = lvFTag.Items.Add(lvKey, CStr(feiertagF.txtEdit(2).Tag), -1)
                End If

                lvItemIdx = lvItem.Index
                If ThisYear = CurrYear Then
                    Daten = lvDesc & CStr(ThisYear)
                    lvFTag.xSubItems(lvItemIdx, 1) = Daten
                    If Trim(lvFTag.xSubItems(lvItemIdx, 2)) = "" Then lvFTag.xSubItems(lvItemIdx, 2) = Space(10)
                    If Trim(lvFTag.xSubItems(lvItemIdx, 3)) = "" Then lvFTag.xSubItems(lvItemIdx, 3) = Space(10)
                ElseIf ThisYear = CurrYear + 1 Then
                    If Trim(lvFTag.xSubItems(lvItemIdx, 1)) = "" Then lvFTag.xSubItems(lvItemIdx, 1) = Space(10)

                    Daten = lvDesc & CStr(ThisYear)
                    lvFTag.xSubItems(lvItemIdx, 2) = Daten
                    If Trim(lvFTag.xSubItems(lvItemIdx, 3)) = "" Then lvFTag.xSubItems(lvItemIdx, 3) = Space(10)
                ElseIf ThisYear = CurrYear + 2 Then
                    If Trim(lvFTag.xSubItems(lvItemIdx, 1)) = "" Then lvFTag.xSubItems(lvItemIdx, 1) = Space(10)
                    If Trim(lvFTag.xSubItems(lvItemIdx, 2)) = "" Then lvFTag.xSubItems(lvItemIdx, 2) = Space(10)

                    Daten = lvDesc & CStr(ThisYear)
                    lvFTag.xSubItems(lvItemIdx, 3) = Daten
                End If
                lvItem.Tag = "0"
            End If
        End If
        ' The new row is checked and the calendar saved so its slot strings include it; a False
        ' result, which also comes back when nothing in the calendar changed, focuses the row and
        ' stops. After a reload that selects the row, the calendar is saved again; each
        ' UpdateFTagKalender call that reaches its exit path runs WriteFeiertage when both rights
        ' are held.
        If lvItem IsNot Nothing Then
            lvItem.Checked = True
            If UpdateFTagKalender() = False Then
                xSetFocused(lvItem, True)
                Return False
            End If

            If LoadFeiertage(lvItem) = False Then Return False
            UpdateFTagKalender()
        End If

        InsertFeiertag = True
InsertFeiertag_Exit:
        Exit Function

InsertFeiertag_Error:

        Fehler = Err.Number
        ErrText = Err.Description
        MsgBoxDbg("InsertFeiertag()" & vbNewLine & using1I(LG(772), Fehler) & vbNewLine & ErrText, MsgBoxStyle.Exclamation, "")
        Resume InsertFeiertag_Exit
    End Function
    ' '------------------------------------------------------------------------------------------
    Private Function InsertFerien() As Boolean
        ' '------------------------------------------------------------------------------------------
        Dim lvDiagRes As System.Windows.Forms.DialogResult
        Dim DatumVon As String
        Dim DatumBis As String

        ' The dialog gets the calendar number through its Tag and, on OK, returns the new range in
        ' the Tags of txtEdit(1) and txtEdit(2); LoadFerien then focuses the row whose "start -
        ' end" text matches them.
        ferienF.Tag = CStr(FTagKalenderNr)
        lvDiagRes = ferienF.ShowDialog()
        DoEvents(False)

        If lvDiagRes <> System.Windows.Forms.DialogResult.OK Then Return False

        DatumVon = CStr(ferienF.txtEdit(1).Tag)
        DatumBis = CStr(ferienF.txtEdit(2).Tag)
        If LoadFerien(DatumVon & " - " & DatumBis) = False Then Return False
        Return True
    End Function
    ' '------------------------------------------------------------------------------------------
    Private Function DeleteFeiertage() As Boolean
        ' '------------------------------------------------------------------------------------------
        Dim Fehler As Integer
        Dim ErrText As String
        Dim lvItem As System.Windows.Forms.ListViewItem
        Dim DbError As Boolean
        Dim lvcol1 As String = ""
        Dim iCount As Integer
        Dim AnzahlGefunden As Integer
        Dim iStr As String
        Dim iYY As Integer
        Dim lvcol0 As String = ""
        Dim UseSelect As String
        Dim Success As Boolean

        On Error GoTo DeleteFeiertage_Error

        ' A row must be selected; otherwise the method beeps and returns False.
        lvItem = lvFTag.SelectedItem
        If lvItem Is Nothing Then
            BeepZ()
            Return False
        End If
        If lvItem.Selected = False Then
            BeepZ()
            Return False
        End If

        ' Each non-blank year column gives its date twice: quoted in database form for the IN
        ' list, and as shown for the question and the log entry. Blank columns are skipped, so a
        ' row without dates deletes nothing from the table.
        iCount = 0
        For iYY = 1 To 3
            If Trim(lvItem.SubItems(iYY).Text) <> "" Then
                lvcol1 = AddByComma(lvcol1, AddHk(Date10ToDb(lvItem.SubItems(iYY).Text)))
                lvcol0 = AddByComma(lvcol0, lvItem.SubItems(iYY).Text)
            End If
        Next

        UseSelect = using2S(" where FTagKalenderNr=# and Datum in (#)", CStr(FTagKalenderNr), lvcol1)
        AnzahlGefunden = Get_Count("quadalin.Feiertage", UseSelect, 0, DbError)
        If DbError Then Return False
        ' Only when stored rows match is the user asked, with No as the default button, and the
        ' delete run; a row with no stored dates is just taken out of the list.
        If AnzahlGefunden > 0 Then
            iStr = using1S(LG(466), lvcol0)
            If MsgBox1(iStr, CType(MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, MsgBoxStyle), "") <> MsgBoxResult.Yes Then
                Return False
            End If

            Success = SQL_ExecDeleteStatement(TBL_FEIERTAG, "", lvcol0, "DELETE FROM quadalin.Feiertage" & UseSelect, 100, DbError, bediener, iCount, False)
            If Not Success Then Return False
        End If

        ' The row leaves the list before the calendar is saved, so the stored slots are rebuilt
        ' without it. Its False also means nothing in the calendar changed (a row without a slot),
        ' so the reload and the "FE" below, whose commit takes the delete, still run.
        lvFTag.Items.RemoveAt(lvItem.Index)
        UpdateFTagKalender()
        If LoadFeiertage(Nothing) = False Then Return False
        ' The main form lists are refreshed only when the name of tv1's selected node gives a
        ' second part through tvlv_SplitX.
        If AnzahlGefunden > 0 Then
            iStr = els4F.tv1.SelectedNode.Name
            If tvlv_SplitX(iStr, 1) <> "" Then
                Get_FtageShort_lv1(els4F.lv1, iStr)
                Get_Ftage_lv2(FTagKalenderNr, els4F.lv2, -1, True)
            End If
            Send_OnlineCmd("FE", 0, 0, "null", True, 0, False)
        End If
        DeleteFeiertage = True
DeleteFeiertage_Exit:
        Exit Function
DeleteFeiertage_Error:

        Fehler = Err.Number
        ErrText = Err.Description
        MsgBoxDbg("DeleteFeiertage()" & vbNewLine & using1I(LG(772), Fehler) & vbNewLine & ErrText, MsgBoxStyle.Exclamation, "")
        Resume DeleteFeiertage_Exit
    End Function
    ' '------------------------------------------------------------------------------------------
    Private Function DeleteFerien() As Boolean
        ' '------------------------------------------------------------------------------------------
        Dim Fehler As Integer
        Dim ErrText As String
        Dim lvItem As System.Windows.Forms.ListViewItem
        Dim DbError As Boolean
        Dim AnzahlGefunden As Integer
        Dim MSGText As String
        Dim FerienNr As Integer
        Dim UseSelect As String
        Dim iCount As Integer
        Dim Success As Boolean

        On Error GoTo DeleteFerien_Error

        lvItem = lvFerien.SelectedItem
        If lvItem Is Nothing Then
            BeepZ()
            Return False
        End If
        If lvItem.Selected = False Then
            BeepZ()
            Return False
        End If
        Dim Desc As String
        iCount = 0
        ' The vacation number comes from the key after "FNNR-"; the first 23 characters of the
        ' item text are the range shown in the question and the log, two 10-character dates joined
        ' by " - ".
        FerienNr = valI(Mid(lvItem.Name, 6))

        Desc = Mid(lvItem.Text, 1, 23)
        UseSelect = using2S(" where FTagKalenderNr=# and FerienNr=#", CStr(FTagKalenderNr), CStr(FerienNr))
        AnzahlGefunden = Get_Count("quadalin.Ferientage", UseSelect, 0, DbError)
        If DbError Then Return False
        ' Only a range still present in the table is confirmed and deleted; the user can decline,
        ' with No as the default button.
        If AnzahlGefunden > 0 Then
            MSGText = using1S(LG(1231), Desc)
            If MsgBox1(MSGText, CType(MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, MsgBoxStyle), "") <> MsgBoxResult.Yes Then
                Return False
            End If

            Success = SQL_ExecDeleteStatement(TBL_FERIEN, "", Desc, "DELETE FROM quadalin.Ferientage" & UseSelect, 100, DbError, bediener, iCount, False)
            If Not Success Then Return False
        End If

        ' The item is removed and the list reloaded from the table; "FN" is sent only when a row
        ' was actually deleted.
        lvFerien.Items.RemoveAt(lvItem.Index)
        If LoadFerien() = False Then Return False

        If AnzahlGefunden > 0 Then
            Send_OnlineCmd("FN", 0, 0, "null", True, 0, False)
        End If
        DeleteFerien = True
DeleteFerien_Exit:
        Exit Function
DeleteFerien_Error:

        Fehler = Err.Number
        ErrText = Err.Description
        MsgBoxDbg("DeleteFerien()" & vbNewLine & using1I(LG(772), Fehler) & vbNewLine & ErrText, MsgBoxStyle.Exclamation, "")
        Resume DeleteFerien_Exit
    End Function
    ' '------------------------------------------------------------------------------------------
    Private Function WriteFeiertage() As Boolean
        ' '------------------------------------------------------------------------------------------
        Dim AnzahlGefunden As Integer
        Dim Fehler As Integer
        Dim ErrText As String
        Dim iStr As String
        Dim CurrInteger As Integer
        Dim iYY As Integer
        Dim iDbZeile As Integer
        Dim iUpd As Integer
        Dim iErr As Integer
        Dim DbError As Boolean
        Dim sqlTxt As String
        Dim Datum10 As String
        Dim Desc14T As String
        Dim Desc14UT As String
        Dim ChgDate As String
        Dim DatumDb As String
        Dim FTagNextY As String
        Dim FerienOK As String
        Dim UseSelect As String
        Dim UpdateOk As Boolean
        Dim DelOk As Boolean
        Dim TestField As String
        Dim Success As Boolean
        Dim HE As Integer = 0

        On Error GoTo WriteFeiertage_Error

        ' Brings quadalin.Feiertage in line with the three year columns of lvFTag. First all rows
        ' of this calendar dated before today are deleted; AnzahlGefunden keeps that count and
        ' then adds later deletions, so the closing message counts both.
        UseSelect = " where FTagKalenderNr=" & CStr(FTagKalenderNr) & " and Datum < date(now(*))"
        AnzahlGefunden = Get_Count("quadalin.Feiertage", UseSelect, 0, DbError)
        If DbError Then Return False
        If AnzahlGefunden > 0 Then
            Success = SQL_ExecDeleteStatement(TBL_FEIERTAG, "", LG(335) & " < " & DateIntegerToGr(DateToInteger()), "delete from quadalin.Feiertage" & UseSelect, 100, DbError, bediener, HE, False)
            If Not Success Then Return False
        End If

        CurrInteger = DateToInteger()
        For iUpd = 1 To 3
            For iDbZeile = 0 To lvFTag.Items.Count - 1
                Desc14T = CheckSql(lvFTag.Items(iDbZeile).Text, True)
                FerienOK = CStr(lvFTag.Items(iDbZeile).Tag)
                ChgDate = lvFTag.Items(iDbZeile).SubItems(iUpd).Text
                ' Only dates from today on are written; earlier ones were removed above.
                If Date10ToInteger(ChgDate) >= CurrInteger Then
                    Datum10 = AddHk(Date10ToDb(ChgDate))
                    TestField = "FeiertagsNr"
                    UseSelect = "where FTagKalenderNr=" & CStr(FTagKalenderNr) & " and Datum=" & Datum10
                    ' The FeiertagsNr of a stored row for this calendar and date decides the
                    ' action: none and checked inserts; found and checked updates description and
                    ' repeat flag where they differ; found and unchecked deletes by number. An
                    ' unchecked row with nothing stored is left alone.
                    FTagNextY = Get_Field("quadalin.Feiertage", TestField, UseSelect, DbError, False)
                    If DbError Then Return False

                    If FTagNextY = "" Then
                        If lvFTag.Items(iDbZeile).Checked Then
                            ' With MSSQL the value list starts at the description; otherwise a
                            ' leading null fills the first column.
                            If USE_MSSQL Then
                                sqlTxt = ""
                            Else
                                sqlTxt = "null,"
                            End If

                            sqlTxt = sqlTxt & AddHk(Desc14T) & ","
                            sqlTxt = sqlTxt & Datum10 & ","
                            ' The row's Tag, "1" or "0", is written as the repeat flag; the last
                            ' value is HE, which starts at 0.
                            sqlTxt = sqlTxt & CStr(FTagKalenderNr) & "," & FerienOK & ",now(*),'" & bediener & "',"
                            sqlTxt = sqlTxt & CStr(HE)
                            iStr = using2S("insert into # values(#)", "quadalin.Feiertage", sqlTxt)

                            DatumDb = Format2(ChgDate, Desc14T)
                            UpdateOk = SQL_ExecInsertStatement(TBL_FEIERTAG, "", DatumDb, iStr, -196, DbError, bediener, HE, False)

                            If Not UpdateOk Then Return False
                            ' iErr counts inserts, iYY updates and AnzahlGefunden deletes; all
                            ' three appear in the closing message.
                            iErr = iErr + 1
                        End If

                    Else
                        If lvFTag.Items(iDbZeile).Checked Then
                            TestField = "Beschreibung"
                            Desc14UT = Get_Field("quadalin.Feiertage", TestField, UseSelect, DbError, False)
                            If DbError Then Return False

                            TestField = "FTagNextYearOk"
                            FTagNextY = Get_Field("quadalin.Feiertage", TestField, UseSelect, DbError, False)
                            If DbError Then Return False
                            ' Equal description and flag leave the stored row as it is.
                            If Desc14UT = Desc14T And FTagNextY = FerienOK Then
                            Else
                                ' DatumDb collects a readable "date : old -> new" text for the log
                                ' entry of this update.
                                DatumDb = ChgDate & " : "
                                TestField = ""
                                If Desc14UT <> Desc14T Then
                                    TestField = "Beschreibung='" & Desc14T & "',"
                                    DatumDb = AddByComma(DatumDb, using2S("# -> #", Desc14UT, Desc14T))
                                End If
                                If FTagNextY <> FerienOK Then
                                    TestField = TestField & "FTagNextYearOk=" & FerienOK & ","
                                    DatumDb = AddByComma(DatumDb, using2S("#=#", feiertagF.chkNextYear.Text, FerienOK))
                                End If
                                TestField = TestField & "letzteaenderung_am=now(*), "
                                TestField = TestField & using1S("letzteaenderung_von='#'", bediener)

                                iStr = using2S("update # set # ", "quadalin.Feiertage", TestField) & UseSelect
                                UpdateOk = SQL_ExecUpdateStatement(TBL_FEIERTAG, "", DatumDb, iStr, 0, DbError, bediener, HE, False)
                                If Not UpdateOk Then Return False
                                iYY = iYY + 1
                            End If
                        Else
                            ' UseSelect is replaced by the row number for the delete; the next
                            ' pass builds it again from the date.
                            UseSelect = "where FeiertagsNr=" & FTagNextY
                            iStr = using2S("DELETE FROM # #", "quadalin.Feiertage", UseSelect)

                            DatumDb = Format2(ChgDate, Desc14T)
                            DelOk = SQL_ExecDeleteStatement(TBL_FEIERTAG, "", DatumDb, iStr, 100, DbError, bediener, HE, False)
                            If Not DelOk Then Return False
                            AnzahlGefunden = AnzahlGefunden + 1
                        End If
                    End If
                End If
            Next
        Next
        ' With nothing inserted, updated or deleted, no commit is made and False is returned.
        cmdWrite.Enabled = False
        If iErr = 0 And AnzahlGefunden = 0 And iYY = 0 Then Return False

        ' All statements above become durable through one Commit; a failed commit is rolled back
        ' and the method fails.
        If Commit() = False Then
            Rollback()
            Return False
        End If

        ' When tv1's selection has a second part, the main form lists are reloaded for this
        ' calendar; "FE" is sent in any case.
        ChgDate = els4F.tv1.SelectedNode.Name
        If tvlv_SplitX(ChgDate, 1) <> "" Then 'Kalendertage
            ChgDate = "tvlv-ftagkl_" & CStr(FTagKalenderNr)
            Get_FtageShort_lv1(els4F.lv1, ChgDate)
            Get_Ftage_lv2(FTagKalenderNr, els4F.lv2, -1, True)
        End If
        Send_OnlineCmd("FE", 0, 0, "null", True, 0, False)

        sqlTxt = LG(335) & vbNewLine & StringS("_", 15) & Space(10) & vbNewLine & vbNewLine
        sqlTxt = sqlTxt & LG(427) & ": " & CStr(iErr) & vbNewLine
        sqlTxt = sqlTxt & LG(428) & ": " & CStr(iYY) & vbNewLine
        sqlTxt = sqlTxt & LG(429) & ": " & CStr(AnzahlGefunden)
        MsgBox1(sqlTxt, MsgBoxStyle.Information, "")
        WriteFeiertage = True
WriteFeiertage_Exit:
        Exit Function
WriteFeiertage_Error:

        Fehler = Err.Number
        ErrText = Err.Description
        sqlTxt = "WriteFeiertage()" & vbNewLine & using1I(LG(772), Fehler) & vbNewLine & ErrText
        MsgBoxDbg(sqlTxt, MsgBoxStyle.Exclamation, "")
        Resume WriteFeiertage_Exit
    End Function
    ' '------------------------------------------------------------------------------------------
    Private Sub Init_Ftag_lv()
        ' '------------------------------------------------------------------------------------------
        Dim iStr As String
        Dim Fehler As Integer
        Dim ErrText As String
        Dim CurrInteger As Integer
        Dim iZaehler As Integer
        Dim iFeiertagNr As Integer
        Dim iDesc10E As String = ""
        Dim iDesc14D As String = ""
        Dim iDesc39D As String = ""
        Dim iDesc40D As String = ""
        Dim iDesc49D As String = ""
        Dim iDat39D As String = ""

        On Error GoTo Init_Ftag_lv_Error

        ' Fills an empty lvFTag with 17 default rows whose texts come from LG(1206) to LG(1222).
        ' Row positions matter: the dates, checks and names below address rows 0 to 16 by index.
        With lvFTag.Items
            .Add(LG(1206))
            .Add(LG(1207))
            .Add(LG(1208))
            .Add(LG(1209))
            .Add(LG(1210))
            .Add(LG(1211))
            .Add(LG(1212))
            .Add(LG(1213))
            .Add(LG(1214))
            .Add(LG(1215))
            .Add(LG(1216))
            .Add(LG(1217))
            .Add(LG(1218))
            .Add(LG(1219))
            .Add(LG(1220))
            .Add(LG(1221))
            .Add(LG(1222))
        End With

        With lvFTag
            ' For each of the three years, starting with the current one, fixed rows get DD.MM.
            ' plus that year, and rows 2, 3, 5, 6, 7 and 12 get the dates BeweglicheFeiertage
            ' returns for the year.
            CurrInteger = valI(Mid(DateString, 7, 4))
            For iFeiertagNr = 1 To 3
                BeweglicheFeiertage(CurrInteger, iDesc10E, iDesc14D, iDesc39D, iDesc40D, iDesc49D, iDat39D)
                .xSubItems(0, iFeiertagNr) = "01.01." & CStr(CurrInteger)
                .xSubItems(1, iFeiertagNr) = "06.01." & CStr(CurrInteger)
                .xSubItems(2, iFeiertagNr) = iDesc10E
                .xSubItems(3, iFeiertagNr) = iDesc14D
                .xSubItems(4, iFeiertagNr) = "01.05." & CStr(CurrInteger)
                .xSubItems(5, iFeiertagNr) = iDesc39D
                .xSubItems(6, iFeiertagNr) = iDesc40D
                .xSubItems(7, iFeiertagNr) = iDesc49D
                .xSubItems(8, iFeiertagNr) = "15.08." & CStr(CurrInteger)
                .xSubItems(9, iFeiertagNr) = "03.10." & CStr(CurrInteger)
                .xSubItems(10, iFeiertagNr) = "31.10." & CStr(CurrInteger)
                .xSubItems(11, iFeiertagNr) = "01.11." & CStr(CurrInteger)
                .xSubItems(12, iFeiertagNr) = iDat39D

                .xSubItems(13, iFeiertagNr) = "24.12." & CStr(CurrInteger)
                .xSubItems(14, iFeiertagNr) = "25.12." & CStr(CurrInteger)
                .xSubItems(15, iFeiertagNr) = "26.12." & CStr(CurrInteger)
                .xSubItems(16, iFeiertagNr) = "31.12." & CStr(CurrInteger)
                CurrInteger = CurrInteger + 1
            Next
            ' Rows 0, 2, 3, 4, 5, 6, 9, 14 and 15 start checked; the others are listed but
            ' inactive until the user checks them.
            .ListItems(0).Checked = True 'NeuJahr
            .ListItems(2).Checked = True 'KarFreitag
            .ListItems(3).Checked = True 'OstMontag
            .ListItems(4).Checked = True
            .ListItems(5).Checked = True 'ChristiHim
            .ListItems(6).Checked = True 'Pfingstmontag
            .ListItems(9).Checked = True
            .ListItems(14).Checked = True
            .ListItems(15).Checked = True

            ' Names follow the kbFTag scheme: fixed rows carry their day and month, the six others
            ' the kind constants, so LoadFeiertage and UpdateFTagKalender tell them apart by
            ' character 8.
            .ListItems(0).Name = "kbFTag_0_0101"  'NewYear
            .ListItems(1).Name = "kbFTag_0_0601"  'DreiKönig
            .ListItems(2).Name = kbF1_KarFre
            .ListItems(3).Name = kbF2_OstMon
            .ListItems(4).Name = "kbFTag_0_0105" 'Tag der Arbeit
            .ListItems(5).Name = kbF3_ChrHim
            .ListItems(6).Name = kbF4_PfiMon
            .ListItems(7).Name = kbF5_FroLei
            .ListItems(8).Name = "kbFTag_0_1508" 'Mariä
            .ListItems(9).Name = "kbFTag_0_0310" 'Deutsche Einheit
            .ListItems(10).Name = "kbFTag_0_3110" 'Reformationstag
            .ListItems(11).Name = "kbFTag_0_0111" 'Allerheiligen
            .ListItems(12).Name = kbF6_BetTag  'BettTag
            .ListItems(13).Name = "kbFTag_0_2412" 'Heilig Abend
            .ListItems(14).Name = "kbFTag_0_2512" '1.Wehnachtstag
            .ListItems(15).Name = "kbFTag_0_2612" '2. Wehnachtstag
            .ListItems(16).Name = "kbFTag_0_3112" 'Sylvester

            ' Column 4 gets the sort key from the current-year date, and each row is marked as
            ' repeating yearly with Tag "1".
            For iZaehler = 0 To 16
                .xSubItems(iZaehler, 4) = CStr(Date10ToInteger(.xSubItems(iZaehler, 1)))
                .ListItems(iZaehler).Tag = "1"
            Next
        End With
Init_Ftag_lv_Exit:
        Exit Sub
Init_Ftag_lv_Error:

        Fehler = Err.Number
        ErrText = Err.Description
        iStr = "Init_FTag_lv()" & vbNewLine & using1I(LG(772), Fehler) & vbNewLine & ErrText
        MsgBoxDbg(iStr, MsgBoxStyle.Exclamation, "")
        Resume Init_Ftag_lv_Exit
    End Sub

    ' '------------------------------------------------------------------------------------------
    Private Sub cbSelect_ClickX() Handles cbSelect.ClickX
        ' '------------------------------------------------------------------------------------------
        Static InsWriteBut As Boolean
        ' The Static values keep the Write and OK states of the holiday view while the vacation
        ' view, which has no save step, disables both; switching back restores them.
        Static ButOk As Boolean

        ' "Key_nothing" is set around index changes made by Load and Unload so they do not switch
        ' views.
        If CStr(cbSelect.Tag) = "Key_nothing" Then Return

        If cbSelect.ListIndex = 0 Then
            lvFTag.Visible = True
            lvFerien.Visible = False
            cmdWrite.Enabled = InsWriteBut
            cmdOk.Enabled = ButOk
            lvFTagItemClick()
            UseFerien = False
            ' Help context follows the visible list: 4410 for holidays, 4420 for vacations.
            HelpContextID = 4410
        Else
            lvFerien.Visible = True
            lvFTag.Visible = False
            InsWriteBut = cmdWrite.Enabled
            ButOk = cmdOk.Enabled
            cmdWrite.Enabled = False
            cmdOk.Enabled = False
            lvFerienItemClick()
            UseFerien = True
            HelpContextID = 4420
        End If
    End Sub
    ' '------------------------------------------------------------------------------------------
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
    ' '------------------------------------------------------------------------------------------

        If MousePointer <> 0 Then Return
        ' Every button handler follows this pattern: return while busy, show the wait cursor, run
        ' the action, reset to 0; a False result from the action is not acted on here.
        MousePointer = 11

        If UseFerien Then
            DeleteFerien()
        Else
            DeleteFeiertage()
        End If
        MousePointer = 0
    End Sub

    ' '------------------------------------------------------------------------------------------
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
    ' '------------------------------------------------------------------------------------------

        If LabelEditActive Then
            ' While a label edit is active, Esc ends it by tabbing away and refocusing the list;
            ' DialogResult None keeps the form open.
            LabelEditActive = False
            SendKeys.SendWait("{Tab}")
            xSetFocus(Me.lvFTag, False)

            Me.DialogResult = System.Windows.Forms.DialogResult.None
            Return
        End If
        ' While busy the form stays open.
        If MousePointer <> 0 Then
            BeepZ()
            Me.DialogResult = System.Windows.Forms.DialogResult.None
            Return
        End If

        ' An enabled OK means unsaved changes; the user may save them through cmdOk_Click before
        ' the form closes with Cancel.
        If cmdOk.Enabled Then
            If MsgBox1(LG(1198), CType(MsgBoxStyle.YesNo + MsgBoxStyle.Question, MsgBoxStyle), "") = MsgBoxResult.Yes Then
                cmdOk_Click(cmdOk, New System.EventArgs())
            End If
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ' '------------------------------------------------------------------------------------------
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
    ' '------------------------------------------------------------------------------------------

        If MousePointer <> 0 Then Return
        MousePointer = 11

        If UseFerien Then
            InsertFerien()
        Else
            InsertFeiertag()
        End If
        MousePointer = 0
    End Sub

    ' '------------------------------------------------------------------------------------------
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
    ' '------------------------------------------------------------------------------------------

        If MousePointer <> 0 Then Return
        ' Saves the calendar with the wait cursor; the exit path of UpdateFTagKalender also writes
        ' the dated rows when both rights are held.
        MousePointer = 11
        UpdateFTagKalender()
        MousePointer = 0
    End Sub

    ' '------------------------------------------------------------------------------------------
    Private Function UpdateFTagKalender() As Boolean
        ' '------------------------------------------------------------------------------------------
        Dim ValX As String
        Dim ThisData As String
        Dim MoveData As String
        Dim NextYearData As String
        Dim sErg As String
        Dim i As Integer
        Dim Y As Integer
        Dim iFld As Integer
        Dim iPos As Integer
        Dim Fehler As Integer
        Dim ErrText As String
        Dim iStr As String
        Dim ItemChk As String
        Dim FTagMove As String
        Dim FTagNextY As String
        Dim TestField As String
        Dim DB_ChgDate As String
        Dim DB_ChgUser As String
        Dim FTagKLDesc As String
        Dim iCountZ As Integer
        Dim iYZ As Integer
        Dim iYY As Integer
        Dim DbRecAdded As Boolean
        Dim DoWriteFields As Boolean
        Dim Success As Boolean
        Dim DatSelect As String
        Dim TempTreeNode As System.Windows.Forms.TreeNode
        Dim TempListView As System.Windows.Forms.ListViewItem

        Dim Ftage As Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString
        Dim FtageYW(4) As Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString
        Dim ChgKey As Boolean
        Dim ChgSelect As Boolean
        Dim ChgDays As Boolean, ChgMove As Boolean, ChgYW As Boolean

        ' Packs the list into the calendar row and saves it: an insert in insert mode, otherwise
        ' an update of only the changed columns. Slots come from rows with a current-year date, in
        ' list order; each slot adds 40 characters of description and one character or four digits
        ' to each flag string. On success ar takes the new values, the main form is refreshed, and
        ' the exit path runs WriteFeiertage when both rights are held.
        On Error GoTo UpdateFTagKalender_Error

        ' Each FixedLengthString holds 400 space-padded characters, so a Mid assignment can
        ' overwrite one 40-character slot in place.
        For i = 1 To 4
            FtageYW(i) = New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(FTAGLEN10, " ")
        Next

        Ftage = New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(FTAGLEN, " ")

        For i = 1 To 1
            ' The name passes through CheckSql and is written back to the box; an empty name
            ' beeps, focuses the box and fails without reaching the exit path.
            iStr = DATABASE.CheckSql(txtEdit(i).Text, True)
            txtEdit(i).Text = iStr
        Next

        For i = 1 To 1
            iStr = txtEdit(i).Text
            If iStr = "" Then
                BeepZ()
                xSetFocus(txtEdit(i), False)
                Return False
            End If
        Next

        ' Starting from the stored fields means unchanged slots compare equal, so DoWriteFields
        ' only turns True when a slot text differs.
        For i = 1 To 4
            FtageYW(i).Value = ar(i + 2)
        Next

        ThisData = ""
        DB_ChgDate = ""
        MoveData = ""
        NextYearData = ""

        iCountZ = 0
        iYZ = 0
        For i = 1 To 4
            For Y = 0 To 9
                iCountZ = iCountZ + 1
                ' iCountZ walks the list rows while iYZ counts only rows that get a slot, so rows
                ' whose current-year column is 10 spaces are skipped and the slots stay packed. At
                ' the end of the list the next slot is blanked if it held text, then both loops
                ' stop.
                If iCountZ > lvFTag.Items.Count Or iCountZ > FTAGLEN Then
                    If iCountZ < FTAGLEN Then
                        iFld = iYZ \ 10 + 1
                        iPos = iYZ Mod 10
                        iStr = Mid(FtageYW(iFld).Value, iPos * FTAGLEN + 1, FTAGLEN)
                        If iStr <> Space(FTAGLEN) Then
                            Mid(FtageYW(iFld).Value, iPos * FTAGLEN + 1, FTAGLEN) = Space(FTAGLEN)
                            DoWriteFields = True
                        End If
                    End If
                    i = 4 : Exit For
                Else
                    If lvFTag.Items(iCountZ - 1).SubItems(1).Text <> Space(10) Then
                        ' Slot address example: iYZ 13 gives field 13 \ 10 + 1 = 2 and position 3,
                        ' so characters 121 to 160 of the second field.
                        iFld = iYZ \ 10 + 1
                        iPos = iYZ Mod 10

                        iYZ = iYZ + 1
                        iStr = Mid(FtageYW(iFld).Value, iPos * FTAGLEN + 1, FTAGLEN)
                        Ftage.Value = DATABASE.CheckSql(lvFTag.Items(iCountZ - 1).Text, False)
                        If Ftage.Value <> iStr Then
                            Mid(FtageYW(iFld).Value, iPos * FTAGLEN + 1, FTAGLEN) = Ftage.Value
                            DoWriteFields = True
                        End If

                        ' After the increment iYZ is the 1-based slot number, so characters
                        ' (iYZ-1)*4+1 to +4 of ar(8) are the stored day and month; the row's day
                        ' and month come from characters 1-2 and 4-5 of its current-year date.
                        iStr = Mid(ar(8), (iYZ - 1) * 4 + 1, 4)
                        ItemChk = Mid(lvFTag.Items(iCountZ - 1).SubItems(1).Text, 1, 2) & Mid(lvFTag.Items(iCountZ - 1).SubItems(1).Text, 4, 2)
                        DB_ChgDate = DB_ChgDate & ItemChk
                        If ChgDays = False Then
                            ChgDays = ItemChk <> iStr
                        End If

                        ' A checked row gives "1", an unchecked one "0", compared with the stored
                        ' character of FeiertageOk.
                        FTagNextY = Mid(ar(7), iYZ, 1)
                        If lvFTag.Items.Item(iCountZ - 1).Checked Then
                            sErg = "1"
                        Else
                            sErg = "0"
                        End If
                        ThisData = ThisData & sErg
                        If ChgSelect = False Then
                            ChgSelect = sErg <> FTagNextY
                        End If

                        ' The kind digit from the item name is compared with the stored character
                        ' of FTagBewegNr.
                        FTagMove = Mid(ar(9), iYZ, 1)
                        DB_ChgUser = Mid(lvFTag.Items(iCountZ - 1).Name, 8, 1)
                        MoveData = MoveData & DB_ChgUser
                        If ChgMove = False Then
                            ChgMove = DB_ChgUser <> FTagMove
                        End If

                        TestField = Mid(ar(10), iYZ, 1)
                        ' The repeat flag is "1" only when both later year columns hold a date;
                        ' one blank column makes it "0".
                        If Trim(lvFTag.Items(iCountZ - 1).SubItems(2).Text) = "" Or Trim(lvFTag.Items(iCountZ - 1).SubItems(3).Text) = "" Then
                            ValX = "0"
                        Else
                            ValX = "1"
                        End If
                        NextYearData = NextYearData & ValX
                        If ChgYW = False Then ChgYW = ValX <> TestField
                    End If
                End If
            Next
        Next

        ' Character comparisons miss a string that merely got longer or shorter; comparing lengths
        ' catches added or removed slots, such as 12 rows against 13 stored flags.
        If ChgSelect = False Then
            ChgSelect = Len(ThisData) <> Len(ar(7))
        End If
        If ChgDays = False Then
            ChgDays = Len(DB_ChgDate) <> Len(ar(8))
        End If
        If ChgMove = False Then
            ChgMove = Len(MoveData) <> Len(ar(9))
        End If
        If ChgYW = False Then
            ChgYW = Len(NextYearData) <> Len(ar(10))
        End If

        iYY = 0
        Select Case CStr(Me.Tag)
            Case "update"
                ' Update mode builds a SET list from only the changed columns and always stamps
                ' the change time and user; with nothing changed it jumps straight to the exit
                ' path, leaving the result False.
                FTagKalenderNr = valI(txtEdit(0).Text)
                ChgKey = txtEdit(1).Text <> ar(2)
                If Not (ChgKey Or DoWriteFields Or ChgSelect Or ChgDays Or ChgMove Or ChgYW) Then GoTo UpdateFTagKalender_Exit

                iStr = using1S("update # ", ftklTable)
                DatSelect = "" : FTagKLDesc = ar(2)
                If ChgKey Then
                    DatSelect = DatSelect & "Beschreibung='" & txtEdit(1).Text & "', "
                End If
                If DoWriteFields Then
                    DatSelect = DatSelect & "FeiertageDesc1='" & RTrim(FtageYW(1).Value) & "',"
                    DatSelect = DatSelect & "FeiertageDesc2='" & RTrim(FtageYW(2).Value) & "',"
                    DatSelect = DatSelect & "FeiertageDesc3='" & RTrim(FtageYW(3).Value) & "',"
                    DatSelect = DatSelect & "FeiertageDesc4='" & RTrim(FtageYW(4).Value) & "',"
                End If
                If ChgSelect Then
                    DatSelect = DatSelect & "FeiertageOk='" & ThisData & "',"
                End If
                If ChgDays Then
                    DatSelect = DatSelect & "TagMonat='" & DB_ChgDate & "',"
                End If
                If ChgMove Then
                    DatSelect = DatSelect & "FTagBewegNr='" & MoveData & "',"
                End If
                If ChgYW Then
                    DatSelect = DatSelect & "FTagNextYearOk='" & NextYearData & "',"
                End If
                DatSelect = DatSelect & "letzteaenderung_am=now(*),"
                DatSelect = DatSelect & using1S("letzteaenderung_von='#'", bediener)

                sErg = using2S("set # where FTagKalenderNr=#", DatSelect, txtEdit(0).Text)
                DatSelect = iStr & sErg

                Success = SQL_ExecUpdateStatement(TBL_FTAGKALENDER, "", FTagKLDesc, DatSelect, 0, DbRecAdded, bediener, iYY, True)
                If Success = False Then Return False

            Case Else
                ' Insert mode takes the first free number, with DbRecAdded reporting a failed
                ' lookup; the values follow the table's column order and end with change time,
                ' user and iYY, which is 0.
                FTagKalenderNr = Get_FirstFree_FTagKalenderNr(DbRecAdded)
                If DbRecAdded Then Return False

                sErg = CStr(FTagKalenderNr) & ",'"
                sErg = sErg & txtEdit(1).Text & "','"
                sErg = sErg & RTrim(FtageYW(1).Value) & "','"
                sErg = sErg & RTrim(FtageYW(2).Value) & "','"
                sErg = sErg & RTrim(FtageYW(3).Value) & "','"
                sErg = sErg & RTrim(FtageYW(4).Value) & "','"
                sErg = sErg & ThisData & "','"
                sErg = sErg & DB_ChgDate & "','"
                sErg = sErg & MoveData & "','"
                sErg = sErg & NextYearData & "',"
                sErg = sErg & "now(*),'" & bediener & "',"
                sErg = sErg & CStr(iYY)

                DatSelect = using2S("insert into # values(#)", ftklTable, sErg)
                FTagKLDesc = txtEdit(1).Text

                Success = SQL_ExecInsertStatement(TBL_FTAGKALENDER, "", FTagKLDesc, DatSelect, -196, DbRecAdded, bediener, iYY, True)
                If Success = False Then Return False

                ' ar and the number box get the new number so later saves update this row.
                ar(1) = CStr(FTagKalenderNr)
                txtEdit(0).Text = ar(1)
        End Select

        ' ar now holds what was saved, so the next call compares against it.
        ar(2) = txtEdit(1).Text
        ar(3) = FtageYW(1).Value
        ar(4) = FtageYW(2).Value
        ar(5) = FtageYW(3).Value
        ar(6) = FtageYW(4).Value

        ar(7) = ThisData
        ar(8) = DB_ChgDate
        ar(9) = MoveData
        ar(10) = NextYearData

        ' A renamed calendar gets its new text in tv1, lv1 and lv2 of the main form, found by keys
        ' built from the 3-digit padded number; a new calendar reloads those lists and the tree,
        ' and the form switches to update mode.
        If CStr(Me.Tag) = "update" Then
            If ChgKey Then
                iStr = "FTKL-" & str0(FTagKalenderNr, 3)
                FTagNextY = tvlvFTagKlKey(iStr)

                If els4F.tv1.NodeExists(FTagNextY) Then
                    TempTreeNode = els4F.tv1.FindNode(FTagNextY)
                    If TempTreeNode IsNot Nothing Then
                        TempTreeNode.Text = txtEdit(1).Text
                        TempTreeNode = Nothing
                    End If
                End If
                If els4F.lv1.ItemExists(FTagNextY) Then
                    TempListView = els4F.lv1.ListItems.Item(FTagNextY)
                    TempListView.Text = txtEdit(1).Text
                    TempListView = Nothing
                End If
                If els4F.lv2.ItemExists(iStr) Then
                    TempListView = els4F.lv2.ListItems.Item(iStr)
                    TempListView.Text = txtEdit(1).Text
                    TempListView = Nothing
                End If
            End If
        Else
            Get_FTagKalenderShort_lv1(els4F.lv1)
            Get_FTagKalender_lv2(FTagKalenderNr, els4F.lv2, True)
            NodeUnExpand(els4F.tv1.SelectedNode)
            els4F.Refresh_tv1(True, False, True)
            Me.Tag = "update"
        End If
        UpdateFTagKalender = True

UpdateFTagKalender_Exit:
        ' Reached on success and when nothing changed: OK is disabled and, with both rights,
        ' WriteFeiertage writes the dated rows. Errors jump past this to the end label.
        cmdWrite.Enabled = InsertOk And DeleteOk
        cmdOk.Enabled = False

        If cmdWrite.Enabled Then
            WriteFeiertage()
        End If
UpdateFTagKalender_End:
        Exit Function
UpdateFTagKalender_Error:

        Fehler = Err.Number
        ErrText = Err.Description
        iStr = "UpdateFTagKalender()" & vbNewLine
        iStr = iStr & using1I(LG(772), Fehler) & vbNewLine
        iStr = iStr & ErrText

        MsgBoxDbg(iStr, MsgBoxStyle.Exclamation, "")
        Resume UpdateFTagKalender_End
    End Function
    ' '------------------------------------------------------------------------------------------
    Private Sub cmdWrite_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdWrite.Click
        ' '------------------------------------------------------------------------------------------
        If MousePointer <> 0 Then Return
        MousePointer = 11
        WriteFeiertage()

        MousePointer = 0
    End Sub

    ' '------------------------------------------------------------------------------------------
    Private Sub ftagkalenderF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' '------------------------------------------------------------------------------------------
        Dim KeyCode As Short = eventArgs.KeyCode
        ' KeyData divided by &H10000 leaves the modifier bits, so 0 means no Shift, Ctrl or Alt;
        ' only a plain F1 opens help for the current context.
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If Shift = 0 Then
            If KeyCode = System.Windows.Forms.Keys.F1 Then els4F.ShowHelpContextID(HelpContextID)
        End If
    End Sub

    ' '------------------------------------------------------------------------------------------
    Private Sub ftagkalenderF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' '------------------------------------------------------------------------------------------

        Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
        Select Case KeyAscii
            ' Enter is turned into Tab so it moves to the next control, and Handled stops further
            ' processing of the key.
            Case System.Windows.Forms.Keys.Return
                SendKeys.SendWait("{Tab}")
                eventArgs.Handled = True
        End Select
    End Sub

    ' '------------------------------------------------------------------------------------------
    Private Sub ftagkalenderF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        ' '------------------------------------------------------------------------------------------

        Dim DbError As Boolean

        ' Loads both lists once the form is visible, with the wait cursor. cbSelect, and with it
        ' the vacation view, is only enabled when OEM_BUT_ACM_PRO_DeviceExists returns True. Any
        ' load failure closes the form with Abort.
        If MousePointer <> 0 Then Return
        MousePointer = 11
        Me.Refresh()

        cbSelect.Enabled = OEM_BUT_ACM_PRO_DeviceExists(DbError)

        If DbError Then GoTo LoadFeiertageError

        If LoadFeiertage(Nothing) = False Then GoTo LoadFeiertageError

        If LoadFerien() = False Then GoTo LoadFeiertageError

        MousePointer = 0
        ' A caller can set cmdNew.Tag to "insert" to open the New dialog right after showing; the
        ' 10 ms one-shot timer lets Shown finish first.
        If CStr(cmdNew.Tag) = "insert" Then
            cmdNew.Tag = ""
            TimerNew.Interval = 10
            TimerNew.Enabled = True
        End If
        xSetFocus(txtEdit(1), False)

        UnloadMode = CONSTS.UnloadModeEnum.ulUser
        Exit Sub

LoadFeiertageError:
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Abort
    End Sub

    ' '------------------------------------------------------------------------------------------
    Private Sub ftagkalenderF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' '------------------------------------------------------------------------------------------

        Dim YYYY As Short
        Dim YY As Short

        ' Runs once until Disposed clears FormLoaded; ulLoading is not ulUser, so FormClosing does
        ' not veto during setup.
        If FormLoaded Then Return
        FormLoaded = True

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        Me.CenterToParent()

        Me.Text = ELS4_INFO & LG(1191)
        Frame1.Text = ""
        Frame2.Text = " " & LG(335) & " "
        lblAction.Text = ""
        lblChanged.Text = LG(117) & " :" & vbNewLine & LG(118) & " :"
        lblLastChanged.Text = ""

        lblEdit(0).Text = LG(1192) & " :"
        lblEdit(1).Text = LG(120) & " :"

        For YY = 0 To 1
            txtEdit(YY).Text = ""
        Next YY

        ftklTable = "quadalin.FTagKalender"

        ' The three year columns are labelled with the current year and the next two, matching the
        ' date columns 1 to 3.
        YYYY = valI16(Mid(DateString, 7, 4))
        lvFTag.Columns.Add(LG(133), 188)
        For YY = YYYY To YYYY + 2
            lvFTag.Columns.Add(LG(452) & " (" & CStr(YY) & ")", 80)
        Next
        ' lvFerien takes lvFTag's bounds so both lists occupy the same place and cbSelect swaps
        ' them by visibility.
        lvFerien.Left = lvFTag.Left
        lvFerien.Top = lvFTag.Top
        lvFerien.Width = lvFTag.Width
        lvFerien.Height = lvFTag.Height

        lvFerien.Columns.Add(LG(1224), 200)
        lvFerien.Columns.Add(LG(120), 228)

        ' Each right is True when its bit is set in ZUGRIFFSRECHT(4): value 2 for insert, 8 for
        ' delete. A value of 10 grants both, a value of 1 grants neither.
        InsertOk = ((USER1.ZUGRIFFSRECHT(4) And 2) = 0) = False
        DeleteOk = ((USER1.ZUGRIFFSRECHT(4) And 8) = 0) = False

        cmdWrite.Enabled = False
        cmdOk.Enabled = False

        cmdNew.Text = LG(22)
        cmdDelete.Text = LG(27)
        cbSelect.Items.Add(LG(335))
        cbSelect.Items.Add(LG(1224))
        ' The "Key_nothing" tag keeps cbSelect_ClickX from reacting to the initial index; "ok"
        ' enables it afterwards.
        cbSelect.Tag = "Key_nothing"
        cbSelect.SelectedIndex = 0
        cbSelect.Tag = "ok"

        cmdWrite.Text = LG(92)
        cmdOk.Text = LG(1167)
        cmdEsc.Text = LG(379)

        ' cmdOk ends up with the caption of LG(92) and cmdWrite is hidden, so saving runs through
        ' OK alone.
        cmdOk.Text = LG(92)
        cmdWrite.Visible = False
        HelpContextID = 4410
    End Sub
    ' '------------------------------------------------------------------------------------------
    Private Sub ftagkalenderF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' '------------------------------------------------------------------------------------------

        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            ' Only closes marked ulUser are checked: while busy the close is cancelled with a
            ' beep. Closes from Unload, cmdEsc or a failed Shown carry another mode and pass.
            If MousePointer = 0 Then Return
            BeepZ()
            eventArgs.Cancel = True
        End If
    End Sub
    ' '------------------------------------------------------------------------------------------
    Private Sub ftagkalenderF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        ' '------------------------------------------------------------------------------------------
        FormLoaded = False
    End Sub

    ' '------------------------------------------------------------------------------------------
    Private Sub lvFTag_AfterLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs) Handles lvFTag.AfterLabelEdit
        ' '------------------------------------------------------------------------------------------
        cmdWrite.Enabled = False
        ' A renamed row marks the calendar as changed: OK is enabled and Write held back until the
        ' calendar is saved.
        cmdOk.Enabled = True
    End Sub

    ' '------------------------------------------------------------------------------------------
    Private Sub lvFTag_BeforeLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs) Handles lvFTag.BeforeLabelEdit
    ' '------------------------------------------------------------------------------------------
        LabelEditActive = True
    End Sub

    ' '------------------------------------------------------------------------------------------
    Private Sub lvFTag_ColumnClickX(ByRef SortOk As Boolean) Handles lvFTag.ColumnClickX
    ' '------------------------------------------------------------------------------------------

        BeepZ()
        ' Header sorting is refused: the date order set by LoadFeiertage is the slot order
        ' UpdateFTagKalender saves.
        SortOk = False
    End Sub

    ' ''------------------------------------------------------------------------------------------
    Private Sub lvFTag_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lvFTag.ItemCheck
    ' ''------------------------------------------------------------------------------------------

        cmdWrite.Enabled = False
        ' Checking or unchecking a row marks the calendar as changed, like a rename.
        cmdOk.Enabled = True
    End Sub

    ' ''------------------------------------------------------------------------------------------
    Private Sub lvFTagItemClick()
        ' ''------------------------------------------------------------------------------------------
        If lvFTag.SelectedItem Is Nothing Then Return
        ' New and Delete are only offered in update mode; Delete also needs the delete right and a
        ' fixed row (kind digit "0"), so rows of kinds 1 to 6 cannot be deleted.
        If CStr(Me.Tag) = "update" Then
            cmdNew.Enabled = InsertOk
            cmdDelete.Enabled = DeleteOk And Mid(lvFTag.SelectedItem.Name, 8, 1) = "0"
            If cmdDelete.Enabled Then
                cmdDelete.Enabled = lvFTag.SelectedItem.Selected
            End If
        End If
    End Sub
    ' ''------------------------------------------------------------------------------------------
    Private Sub lvFTag_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lvFTag.ItemSelectionChanged
        ' ''------------------------------------------------------------------------------------------
        lvFTagItemClick()
    End Sub

    ' '------------------------------------------------------------------------------------------
    Private Sub lvFTag_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lvFTag.KeyUp
        ' '------------------------------------------------------------------------------------------
        LabelEditActive = False
    End Sub

    ' ''------------------------------------------------------------------------------------------
    Private Sub lvFerienItemClick()
        ' ''------------------------------------------------------------------------------------------
        If lvFerien.SelectedItem Is Nothing Then Return
        ' Same rule for the vacation list, without the kind check.
        If CStr(Me.Tag) = "update" Then
            cmdNew.Enabled = InsertOk
            cmdDelete.Enabled = DeleteOk And lvFerien.SelectedItem.Selected
        End If
    End Sub
    ' ''------------------------------------------------------------------------------------------
    Private Sub lvFerien_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lvFerien.ItemSelectionChanged
        ' ''------------------------------------------------------------------------------------------
        lvFerienItemClick()
    End Sub

    ' '------------------------------------------------------------------------------------------
    Private Sub TimerNew_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TimerNew.Tick
        ' '------------------------------------------------------------------------------------------
        TimerNew.Enabled = False
        ' One-shot: the timer is stopped before New runs, and New only runs if the button is
        ' enabled.
        If cmdNew.Enabled Then cmdNew_Click(cmdNew, New System.EventArgs())
    End Sub
    ' '------------------------------------------------------------------------------------------
    Private Sub txtEdit_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEdit.Enter
        ' '------------------------------------------------------------------------------------------

        Dim Index As Short = txtEdit.GetIndex(eventSender)
        ' The number box does not keep focus; entering it passes focus on to the name box.
        Select Case Index
            Case 0
                xSetFocus(Me._txtEdit_1, False)
        End Select
    End Sub
    ' '------------------------------------------------------------------------------------------
    Private Sub txtEdit_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtEdit.KeyUp
        ' '------------------------------------------------------------------------------------------
        If cmdOk.Enabled Then Return
        ' Once OK is enabled it stays so; until then it follows whether the name differs from the
        ' loaded text kept in txtEdit(1).Tag, and Write gets the opposite state because the second
        ' = is a comparison.
        cmdOk.Enabled = CStr(txtEdit(1).Text) <> CStr(txtEdit(1).Tag)
        cmdWrite.Enabled = cmdOk.Enabled = False
    End Sub

End Class
